Imports System
Imports System.Data
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Net.Mail

Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Utilities

Namespace Manage
''' <summary>
''' Stores, changes, deletes, reads and lists rows of the Holidays table. Each database method opens
''' the shared connection with setupDB, runs SQL built by string concatenation, and releases the
''' connection with UnloadDB in a Finally block. Errors are not thrown; they are passed back in
''' objError.Message (or, in ValidateHoliday, as the returned string), so callers must check for a
''' non-empty message. AddHoliday and UpdateHoliday first call ValidateHoliday, which opens and
''' unloads its own connection, and they open theirs only after it returns. A CompanyId of 0 marks a
''' holiday for all companies: saving one deletes the other holidays on that date, and both grid
''' queries add 0 to the allowed companies and show those rows as "All".
''' </summary>
Public Class HolidayManagement
    Inherits DatabaseConnection
    ''''''''''''''''''' add a Holiday

    Public Shared Sub AddHoliday(ByRef objHoliday As Holiday, ByRef objError As ErrorObj)
        ' Validation runs before the Try, so a failed check returns with no database write and no
        ' UnloadDB call, since nothing was opened here.
        objError.Message = ValidateHoliday(objHoliday)
        If objError.Message <> "" Then Return

        Try

            DatabaseConnection.setupDB()
            ' Doubling single quotes keeps them inside the quoted SQL literal; for example, New
            ' Year's becomes New Year''s.
            Dim strDescription As String = objHoliday.Description.Replace("'", "''")
            ' An all-company holiday replaces every existing holiday on that date, whatever its
            ' company, before the new row is inserted.
            If objHoliday.CompanyId = 0 Then

                Dim DelObjOleDbCommand As New OleDbCommand("delete From Holidays where HolidayDate = #" + CDate(objHoliday.HolidayDate).ToString("yyyy-MM-dd") + "#")
                DatabaseConnection.MyExecuteNonQuery((DelObjOleDbCommand))

            End If
            Dim objOleDbCommand As New OleDbCommand( _
            "Insert into Holidays(HolidayName,CompanyId,HolidayDate,Description,HolidayGroups) values('" + Trim(objHoliday.HolidayName) + "','" + CStr(objHoliday.CompanyId) + "','" + CDate(objHoliday.HolidayDate).ToString("yyyy-MM-dd") + "','" + Trim(strDescription) + "','" + Replace(Trim(objHoliday.HolidayGroups), "'", "''") + "')")
            DatabaseConnection.MyExecuteNonQuery((objOleDbCommand))

            ' The new id is read back as the largest HolidayId and written into the ByRef
            ' objHoliday, so the caller sees it after the call.
            Dim objOleDbCommand2 As New OleDbCommand("Select max(HolidayId) as HolidayId From Holidays")

            Dim objdataTable As DataTable = New DataTable
            DatabaseConnection.MyTableFill((objOleDbCommand2), objdataTable)
            ' If no row comes back, objHoliday.HolidayId keeps the value it had on entry.
            If objdataTable.Rows.Count > 0 Then
                objHoliday.HolidayId = objdataTable.Rows(0)("HolidayId")
            End If

        Catch ex As Exception

            objError.Message = ex.Message

        Finally
            DatabaseConnection.UnloadDB()
        End Try
    End Sub
    'end of  Holiday addeing 

    '' Update  exisitng Holiday
    Public Shared Sub UpdateHoliday(ByRef objHoliday As Holiday, ByRef objError As ErrorObj)
        ' ValidateHoliday excludes this record's own HolidayId, so saving it again on its current
        ' date does not count as a duplicate.
        objError.Message = ValidateHoliday(objHoliday)
        If objError.Message <> "" Then Return

        Try

            DatabaseConnection.setupDB()
            Dim strDescription As String = objHoliday.Description.Replace("'", "''")

            If objHoliday.CompanyId = 0 Then

                ' Same replacement rule as in AddHoliday, but the row being updated is spared so
                ' the Update below still finds it.
                Dim DelObjOleDbCommand As New OleDbCommand("delete From Holidays where HolidayDate = #" + CDate(objHoliday.HolidayDate).ToString("yyyy-MM-dd") + "# and HolidayId<>" + CStr(objHoliday.HolidayId))
                DatabaseConnection.MyExecuteNonQuery((DelObjOleDbCommand))

            End If

            ' Every field is rewritten, keyed on HolidayId; if no row has that id, nothing changes
            ' and no error is reported.
            Dim objOleDbCommand1 As New OleDbCommand(
            "Update  Holidays set HolidayName='" + Trim(objHoliday.HolidayName) + "',CompanyId='" + CStr(objHoliday.CompanyId) + "', HolidayDate='" + CDate(objHoliday.HolidayDate).ToString("yyyy-MM-dd") + "',Description= '" + Trim(strDescription) + "' ,HolidayGroups= '" + Replace(Trim(objHoliday.HolidayGroups), "'", "''") + "' where HolidayId=  " + CStr(objHoliday.HolidayId) + "")

            DatabaseConnection.MyExecuteNonQuery(objOleDbCommand1)


        Catch ex As Exception

            objError.Message = ex.Message
        Finally
            DatabaseConnection.UnloadDB()
        End Try


    End Sub
    'end of Updating a Holiday

    '' Deleting a Holiday
    Public Shared Sub DeleteHoliday(ByRef HolidayId As Integer, ByRef objError As ErrorObj)
        Try

            DatabaseConnection.setupDB()
            ' A HolidayId with no matching row deletes nothing and leaves objError.Message
            ' untouched.
            Dim objOleDbCommand As New OleDbCommand("Delete  From Holidays where HolidayId= " + CStr(HolidayId) + "")

            DatabaseConnection.MyExecuteNonQuery((objOleDbCommand))
        Catch ex As Exception

            objError.Message = ex.Message

        Finally
            DatabaseConnection.UnloadDB()
        End Try
    End Sub
    '' Deleting a Holiday by Date and CompanyId
    Public Shared Sub DeleteHolidayByDateAndCompanyId(ByVal objHoliday As Holiday, ByRef objError As ErrorObj)
        Try

            DatabaseConnection.setupDB()
            ' The date goes through VB's string conversion rather than the yyyy-MM-dd format the
            ' other methods use. CompanyId must match exactly, so passing 0 removes only
            ' all-company holidays on that date.
            Dim objOleDbCommand As New OleDbCommand("Delete  From Holidays where HolidayDate= '" + Replace(objHoliday.HolidayDate, "'", "''") + "' and CompanyId=" + CStr(objHoliday.CompanyId) + "")

            DatabaseConnection.MyExecuteNonQuery((objOleDbCommand))
        Catch ex As Exception

            objError.Message = ex.Message

        Finally
            DatabaseConnection.UnloadDB()
        End Try
    End Sub

    ''''' get  Holiday details 
    Public Shared Sub GetHolidayDetailsById(ByRef objHoliday As Holiday, ByRef objError As ErrorObj)
        Try
            DatabaseConnection.setupDB()
            Dim objOleDbCommand As New OleDbCommand()
            ' Only the first matching row is copied. If there is none, objHoliday is left as it
            ' was and no error is set.
            objOleDbCommand.CommandText = "select * from Holidays where HolidayId= " + CStr(objHoliday.HolidayId) + ""
            Dim objDataTable As DataTable = New DataTable()

            DatabaseConnection.MyTableFill(objOleDbCommand, objDataTable) 'Fils the table with selected rows  

            If objDataTable.Rows.Count > 0 Then
                objHoliday.HolidayName = objDataTable.Rows(0)("HolidayName")
                objHoliday.CompanyId = objDataTable.Rows(0)("CompanyId")
                objHoliday.HolidayDate = objDataTable.Rows(0)("HolidayDate")
                objHoliday.Description = objDataTable.Rows(0)("Description")
                objHoliday.HolidayGroups = objDataTable.Rows(0)("HolidayGroups")

            End If

        Catch ex As Exception
            objError.Message = ex.Message

        Finally
            DatabaseConnection.UnloadDB()
        End Try


    End Sub
    'end of getting  Holiday details

    ''' for  getting   Holiday details by objDataview
    Public Shared Sub GetHolidayDetails(ByRef objdataView As DataView, ByVal CompaniesAllowedList As String, ByRef objError As ErrorObj)
        Try
            DatabaseConnection.setupDB()
            Dim objDataSet As DataSet
            Dim cnt As Integer
            cnt = 0
            Dim objOleDbCommand As New OleDbCommand()
            ' Adding 0 brings in all-company holidays; for example, "3,5" becomes "3,5,0".
            CompaniesAllowedList = CompaniesAllowedList + "," + CStr(0)
            objOleDbCommand.CommandType = CommandType.Text
            objOleDbCommand.CommandText = "select * from Holidays where CompanyId in(" + CompaniesAllowedList + ") order by HolidayDate"

            objDataSet = New DataSet
            DatabaseConnection.MyFill(objOleDbCommand, objDataSet)
            ' This extra column is filled row by row in the loop below; it is not part of the
            ' Holidays table.
            objDataSet.Tables(0).Columns.Add("CompanySName")
            objdataView = objDataSet.Tables(0).DefaultView ' passing datatable ro dataview 

            ' The loop walks the underlying table by index, running one Companies query per row
            ' whose company is not 0. The view has no filter, so its count equals the table's row
            ' count.
            While (Not (objdataView.Count = cnt))
                Dim objOleDbCommand1 As New OleDbCommand()
                objOleDbCommand.CommandType = CommandType.Text
                Dim CompanyId As Integer
                ' Each lookup reuses the first command object by replacing its CommandText.
                CompanyId = CInt(objdataView.Table.Rows(cnt)("CompanyId"))
                If CompanyId <> 0 Then
                    objOleDbCommand.CommandText = "select CompanySName from Companies where CompanyId= " + CompanyId.ToString
                    Dim objDataTable As DataTable = New DataTable()
                    DatabaseConnection.MyTableFill(objOleDbCommand, objDataTable) 'Fils the table with selected rows  

                    ' If a non-zero CompanyId has no match in Companies, that row's CompanySName
                    ' stays empty.
                    If objDataTable.Rows.Count > 0 Then
                        objdataView.Table.Rows(cnt)("CompanySName") = CStr(objDataTable.Rows(0)("CompanySName"))
                    End If

                Else
                    objdataView.Table.Rows(cnt)("CompanySName") = "All"
                End If
                cnt = cnt + 1
            End While


        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            DatabaseConnection.UnloadDB()
        End Try


    End Sub 'end of getting  Holiday details

    ''' <summary>
    ''' This does in one LEFT JOIN query what GetHolidayDetails does with a query per row.
    ''' FilterExperession is inserted verbatim after "and" as an SQL condition, so it must be a
    ''' complete, non-empty condition.
    ''' </summary>
    Public Shared Sub GetHolidayDetailsWithFilterExperession(ByRef objdataview As DataView, ByVal AccessI As Boolean, ByVal CompaniesAllowedList As String, ByVal FilterExperession As String, ByRef objError As ErrorObj)

        Dim objDataSet As DataSet
        Try
            DatabaseConnection.setupDB()

            Dim cnt As Integer
            cnt = 0
            Dim objoledbcommand As New OleDbCommand()
            Dim objoledbadapter As New OleDbDataAdapter()
            CompaniesAllowedList = CompaniesAllowedList + "," + CStr(0)
            Dim str As String
            ' Whatever str holds after GetSQLProviderType is compared with the open connection's
            ' Provider to choose the SQL dialect.
            str = "sqloledb"
            Utilities.CommonFunctions.GetSQLProviderType(str)
            Dim SQLProviderString As String
            SQLProviderString = str


            objoledbcommand.CommandType = CommandType.Text
            ' The default text uses IIF/IsNull; the SQL Server and Oracle branches swap in IsNull
            ' with two arguments and NVL. Each version gives 'All' when no company matches, which
            ' includes CompanyId 0.
            objoledbcommand.CommandText = "SELECT Holidays.HolidayName, Holidays.HolidayId, HolidayDate,Holidays.CompanyId,Holidays.HolidayGroups,Holidays.Description, IIF(IsNull( Companies.CompanySName),'All',Companies.CompanySName) AS CompanySName FROM Holidays LEFT JOIN Companies ON Holidays.CompanyId = Companies.CompanyId where Holidays.CompanyId in(" + CompaniesAllowedList + ") and " + FilterExperession + " order by HolidayDate"
            If (DatabaseConnection.objOLEConnection.Provider = SQLProviderString) Then
                objoledbcommand.CommandText = "SELECT Holidays.HolidayName, Holidays.HolidayId, HolidayDate,Holidays.CompanyId,Holidays.HolidayGroups,Holidays.Description, IsNull( Companies.CompanySName,'All') AS CompanySName FROM Holidays LEFT JOIN Companies ON Holidays.CompanyId = Companies.CompanyId where Holidays.CompanyId in(" + CompaniesAllowedList + ") and " + FilterExperession + " order by HolidayDate"
            ElseIf (DatabaseConnection.objOLEConnection.Provider = "OraOLEDB.Oracle") Then
                objoledbcommand.CommandText = "SELECT Holidays.HolidayName, Holidays.HolidayId, HolidayDate,Holidays.CompanyId,Holidays.HolidayGroups,Holidays.Description, NVL( Companies.CompanySName,'All') AS CompanySName FROM Holidays LEFT JOIN Companies ON Holidays.CompanyId = Companies.CompanyId where Holidays.CompanyId in(" + CompaniesAllowedList + ") and " + FilterExperession + " order by HolidayDate"
            End If

            objoledbadapter.SelectCommand = objoledbcommand


            objDataSet = New DataSet

            DatabaseConnection.MyFill(objoledbcommand, objDataSet) 'FIll the dataset with selected rows and assinged to the dataview

            ' The caller receives the DefaultView of the first result table. On an exception,
            ' objdataview keeps its previous value.
            objdataview = objDataSet.Tables(0).DefaultView ' passing datatable ro dataview 


        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            DatabaseConnection.UnloadDB()
        End Try


    End Sub

    ' get the list of Holiday 
    Public Shared Sub GetHolidayNamesList(ByRef objHolidayList As ArrayList, ByRef objError As ErrorObj)
        Try
            DatabaseConnection.setupDB()
            Dim objDataTable As DataTable
            Dim intCount As Integer

            Dim objOleDbCommand As New OleDbCommand()
            ' Every holiday is listed, regardless of company, sorted by name.
            objOleDbCommand.CommandText = "select * from Holidays order by HolidayName"
            objDataTable = New DataTable

            DatabaseConnection.MyTableFill(objOleDbCommand, objDataTable) 'Fils the table with selected rows  

            ' Items are appended to the caller's list without clearing it first, so repeated calls
            ' accumulate entries.
            For intCount = 0 To objDataTable.Rows.Count - 1
                Dim objRecordList As New RecordList
                objRecordList.Id = objDataTable.Rows(intCount)("HolidayId")
                ' The display text is the name followed by the date in parentheses as
                ' day-month-year; the "yyy" specifier still prints a four-digit year in full.
                objRecordList.Name = CStr(objDataTable.Rows(intCount)("HolidayName")) + " (" + CDate(objDataTable.Rows(intCount)("HolidayDate")).ToString("dd-MM-yyy") + ")"
                objHolidayList.Add(objRecordList)
                objRecordList = Nothing
            Next

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            DatabaseConnection.UnloadDB()
        End Try
    End Sub 'end of getting the list of Holidays

    '' for validating all objHoliday  inputs
    Public Shared Function ValidateHoliday(ByVal objHoliday As Holiday) As String
        Dim objDataTable As DataTable
        Dim objOleDbCommand As OleDbCommand
        ' The checks run in order and the first failure's message is returned; only the
        ' duplicate-date check needs the database.
        If Trim(objHoliday.HolidayName) = "" Then
            Return "Please enter Holiday  Name."
        End If

        ' A name of exactly 250 characters passes; 251 characters fail.
        If Len(objHoliday.HolidayName) > 250 Then
            Return "Please enter Holiday Name with less than 250 characters."
        End If


        If CommonFunctions.CheckSpecialCharacters(objHoliday.HolidayName) = True Then
            Return "Special characters are not allowed. [  ] ' ! @ % # + = - : ( ) / ,"
        End If

        Try
            DatabaseConnection.setupDB()
            ' A conflict is the same date and the same CompanyId under a different HolidayId.
            ' Clashes with all-company holidays are not checked here; AddHoliday and UpdateHoliday
            ' handle them by deleting.
            objOleDbCommand = New OleDbCommand("Select HolidayId From Holidays Where HolidayDate=  #" + CDate(objHoliday.HolidayDate).ToString("yyyy-MM-dd") + "# and CompanyId = " + (CStr(objHoliday.CompanyId)) + " and HolidayId<> " + CStr(objHoliday.HolidayId) + "")
            objDataTable = New DataTable

            DatabaseConnection.MyTableFill(objOleDbCommand, objDataTable)

            If objDataTable.Rows.Count > 0 Then
                Return "Holiday already exists on that date for that Company "
            End If


        Catch ex As Exception
            ' A database error becomes the validation message, so AddHoliday and UpdateHoliday
            ' stop without writing.
            Return ex.Message
        Finally
            DatabaseConnection.UnloadDB()
        End Try


        ' An empty string is the only result that lets AddHoliday and UpdateHoliday continue.
        Return ""
    End Function
End Class
End Namespace
