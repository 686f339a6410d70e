Imports System.Data.OleDb

Namespace Manage
    ''' <summary>
    ''' Shared methods that keep per-employee shift date ranges in EmployeeShift and per-day shift
    ''' assignments in EmployeeShiftSchedule. They work through the inherited helpers setupDB,
    ''' UnloadDB, MyExecuteNonQuery, MyTableFill and MyFill. Most public methods open the connection
    ''' themselves and release it in a Finally block with UnloadDB(False). CheckEmployeeShift and
    ''' DeleteEmployeeShiftByEmployeeIdandDate do not open it, so they expect a caller to have
    ''' already called setupDB.
    ''' </summary>
    Public Class EmployeeShiftManagement
        Inherits DatabaseConnection

        '// Force Close the MS Access Connection of PC which is collected on DB file.
        Public Shared Sub ForceCloseConnectionMsAccess()

            Try
                ' UnloadDB(True) runs only when the inherited DBTypeCode equals "319". Any
                ' exception is swallowed, so callers get no sign of failure.
                If DBTypeCode = "319" Then
                    UnloadDB(True)
                End If
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Assigns one shift range to every id in EmployeeList, one employee at a time. Before each
        ''' insert, CheckEmployeeShift trims, splits or deletes that employee's existing ranges that
        ''' overlap the new one. After the loop, the highest EmployeeShiftId in the table is written
        ''' back into the object. The outcome is reported only through objErrorObj.Message, which is
        ''' empty on success.
        ''' </summary>
        Public Shared Sub AddEmployeeShift(ByVal objEmployeeShift As eTimeTrackLiteLibrary.Data.Master.EmployeeShift, ByRef objErrorObj As eTimeTrackLiteLibrary.Data.Common.ErrorObj)


            Try


                ' Validation runs before setupDB, so a bad range never touches the database. Exit
                ' Sub still goes through the Finally block, so UnloadDB(False) is called even
                ' though nothing was opened.
                objErrorObj.Message = ValidateEmployeeShift(objEmployeeShift)
                If objErrorObj.Message <> "" Then
                    Exit Sub
                End If
                setupDB()
                Dim ctr As Integer

                ' ctr starts at the Integer default of 0. An empty EmployeeList therefore skips
                ' the loop and goes straight to the max-id query.
                While objEmployeeShift.EmployeeList.Count <> ctr
                    ' True when ctr is 0, 100, 200 and so on, so the connection is dropped and
                    ' reopened once per hundred employees. For example, 250 employees cause
                    ' reconnects before items 0, 100 and 200. This includes a reconnect right
                    ' after the setupDB call above.
                    If ctr Mod 100 = 0 Then
                        UnloadDB(True)
                        setupDB()
                    End If
                    ' CheckEmployeeShift filters by objEmployeeShift.EmployeeId, so the current
                    ' list entry must be copied here before the check runs. It also excludes rows
                    ' whose id equals objEmployeeShift.EmployeeShiftId.
                    objEmployeeShift.EmployeeId = objEmployeeShift.EmployeeList(ctr)
                    objErrorObj.Message = CheckEmployeeShift(objEmployeeShift)
                    If objErrorObj.Message = "" Then
                        Dim objoledbcommand1 As OleDbCommand
                        ' OleDb binds "?" markers by position, not by name. The two AddWithValue
                        ' calls must therefore stay in the same order as ShiftType and
                        ' LastModifiedBy in the column list. Appending "" turns a Nothing value
                        ' into an empty string.
                        objoledbcommand1 = New OleDbCommand("Insert into EmployeeShift(ShiftId,EmployeeId,FromDate,ToDate,ShiftType,LastModifiedBy) values('" & "" & objEmployeeShift.ShiftId & "" & "','" & objEmployeeShift.EmployeeList(ctr) & "" & "','" & objEmployeeShift.FromDate.ToString("yyyy-MM-dd") & "" & "','" & objEmployeeShift.ToDate.ToString("yyyy-MM-dd") & "" & "',?,?)")
                        objoledbcommand1.Parameters.AddWithValue("@ShiftType", objEmployeeShift.ShiftType & "")
                        objoledbcommand1.Parameters.AddWithValue("@LastModifiedBy", objEmployeeShift.LastModifiedBy & "")
                        MyExecuteNonQuery(objoledbcommand1)
                    Else
                        ' A non-empty check message stops the whole batch. Employees inserted on
                        ' earlier passes stay in the table, and the max-id lookup below is
                        ' skipped.
                        Exit Sub
                    End If
                    ctr = ctr + 1
                End While

                Dim objoledbcommand As OleDbCommand
                ' Takes the largest EmployeeShiftId in the whole table, not one tied to the rows
                ' inserted above. That id is copied into the object.
                objoledbcommand = New OleDbCommand("Select max(EmployeeShiftId) as EmployeeShiftId From EmployeeShift")
                Dim objdatatable As New DataTable
                MyTableFill(objoledbcommand, objdatatable)
                If objdatatable.Rows.Count > 0 Then
                    objEmployeeShift.EmployeeShiftId = objdatatable.Rows(0).Item("EmployeeShiftId")
                End If
            Catch ex As Exception
                ' An exception replaces any message set earlier. Inserts that already ran stay in
                ' place.
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try

        End Sub

        ''' <summary>
        ''' Rewrites one EmployeeShift row identified by objEmployeeShift.EmployeeShiftId. The
        ''' object's own id is excluded by CheckEmployeeShift, so only other ranges of the same
        ''' employee are adjusted to make room for the new dates.
        ''' </summary>
        Public Shared Sub UpdateEmployeeShiftById(ByVal objEmployeeShift As eTimeTrackLiteLibrary.Data.Master.EmployeeShift, ByRef objErrorObj As eTimeTrackLiteLibrary.Data.Common.ErrorObj)

            Try

                objErrorObj.Message = ValidateEmployeeShift(objEmployeeShift)
                If objErrorObj.Message <> "" Then
                    Exit Sub
                End If
                setupDB()
                ' This must run before the Update. It reshapes the neighbouring rows using the new
                ' FromDate and ToDate, and any message it returns stops the update entirely.
                objErrorObj.Message = CheckEmployeeShift(objEmployeeShift)
                If objErrorObj.Message <> "" Then
                    Exit Sub
                End If
                Dim objoledbcommand As OleDbCommand
                ' EmployeeShiftId is concatenated into the WHERE clause. ShiftType and
                ' LastModifiedBy are the two positional "?" parameters bound on the next lines.
                objoledbcommand = New OleDbCommand("Update EmployeeShift set ShiftId='" & objEmployeeShift.ShiftId & "',EmployeeId='" & objEmployeeShift.EmployeeId & "',FromDate='" & objEmployeeShift.FromDate.ToString("yyyy-MM-dd") & "',ToDate='" & objEmployeeShift.ToDate.ToString("yyyy-MM-dd") & "',ShiftType=?,LastModifiedBy=? where EmployeeShiftId=" & objEmployeeShift.EmployeeShiftId)
                objoledbcommand.Parameters.AddWithValue("@ShiftType", objEmployeeShift.ShiftType & "")
                objoledbcommand.Parameters.AddWithValue("@LastModifiedBy", objEmployeeShift.LastModifiedBy & "")

                MyExecuteNonQuery(objoledbcommand)
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try

        End Sub

        ''' <summary>
        ''' Each item of arrEmployeeShiftId is concatenated into its own Delete statement. An empty
        ''' list deletes nothing.
        ''' </summary>
        Public Shared Sub DeleteEmployeeShiftById(ByVal arrEmployeeShiftId As ArrayList, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
            Try

                setupDB()
                Dim ctr As Integer
                ' A failing delete ends the loop. Ids before it are already deleted and later ids
                ' are left untouched.
                While arrEmployeeShiftId.Count > ctr
                    Dim objoledbcommand = New OleDbCommand("Delete  From EmployeeShift where EmployeeShiftId= " & arrEmployeeShiftId(ctr) & "")
                    MyExecuteNonQuery(objoledbcommand)
                    ctr = ctr + 1
                End While
            Catch ex As Exception
                ' Replaces the caller's ErrorObj with a new instance, because objError is ByRef,
                ' before setting the message.
                objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try

        End Sub

        ' to get data from database and fill into a form
        Public Shared Sub GetEmployeeShiftDetailsById(ByRef objEmployeeShift As eTimeTrackLiteLibrary.Data.Master.EmployeeShift, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)

            ' EmployeeShiftId must be set on the object before the call. The remaining fields are
            ' loaded from the first matching row.
            Try

                setupDB()
                Dim objoledbcommand As New OleDbCommand
                objoledbcommand.CommandText = "select * from EmployeeShift where EmployeeShiftId= " & objEmployeeShift.EmployeeShiftId & ""
                Dim objdatatable As New DataTable
                MyTableFill(objoledbcommand, objdatatable)
                ' When no row matches, the object is left unchanged and no error message is set.
                ' Callers cannot tell a missing id from a found one by objError alone.
                If objdatatable.Rows.Count > 0 Then


                    ' Only EmployeeId, FromDate, ToDate, ShiftId and ShiftType are copied.
                    ' LastModifiedBy keeps whatever value the object already had.
                    objEmployeeShift.EmployeeId = objdatatable.Rows(0).Item("EmployeeId")
                    objEmployeeShift.FromDate = objdatatable.Rows(0).Item("FromDate")
                    objEmployeeShift.ToDate = objdatatable.Rows(0).Item("ToDate")
                    objEmployeeShift.ShiftId = objdatatable.Rows(0).Item("ShiftId")
                    objEmployeeShift.ShiftType = objdatatable.Rows(0).Item("ShiftType")
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try

        End Sub

        Public Shared Sub GetEmployeeShiftDetails(ByRef objdataview As DataView, ByVal ObjCompanyIdList As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)

            Try

                ' Returns every shift range for the given companies as the default view of the
                ' first result table. On an exception, objdataview keeps the value it had before
                ' the call.
                setupDB()
                Dim objoledbcommand As New OleDbCommand
                ' vw_EmployeeShiftDetails is query text inherited from the base class, wrapped as
                ' the subquery "a". ObjCompanyIdList is pasted inside In(...), so it must be a
                ' non-empty list such as "1,2", which gives "CompanyId In(1,2)".
                objoledbcommand.CommandText = "select * from  ( " & vw_EmployeeShiftDetails & " )  a  where CompanyId In(" & ObjCompanyIdList & ") order By FromDate,ToDate,EmployeeCode"
                Dim objdataset As New DataSet
                MyFill(objoledbcommand, objdataset)
                objdataview = objdataset.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try

        End Sub

        Public Shared Sub GetEmployeeShiftDetailsWithFilterExperession(ByRef objdataview As DataView, ByVal ObjCompanyIdList As String, ByVal AccessI As Boolean, ByVal FilterExperession As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj, Optional ByVal AscDesc As String = " ASC")

            ' FilterExperession is raw SQL joined with "and". It must be a complete condition,
            ' such as "1=1" when nothing should be filtered. AscDesc is pasted straight after
            ' StringCode, so the default " ASC" needs its leading space: " DESC" gives "StringCode
            ' DESC", while "DESC" would give "StringCodeDESC".
            Try

                setupDB()
                Dim objoledbcommand As New OleDbCommand
                If AccessI = False Then
                    ' In VB, CInt(False) is 0, so this branch adds "CompanyIsVisible<>0". The
                    ' other branch applies no visibility condition at all.
                    objoledbcommand.CommandText = "select * from  ( " & vw_EmployeeShiftDetails & " )  a  where CompanyId In(" & ObjCompanyIdList & ") and CompanyIsVisible<>" & CInt(AccessI) & " and " & FilterExperession & " order by  FromDate Desc, Todate Desc,StringCode" & AscDesc & " ,NumericCode " & AscDesc & ""
                Else
                    objoledbcommand.CommandText = "select * from  ( " & vw_EmployeeShiftDetails & " )  a  where CompanyId In(" & ObjCompanyIdList & ") and " & FilterExperession & " order by FromDate Desc, Todate Desc,StringCode" & AscDesc & " ,NumericCode " & AscDesc & ""
                End If

                Dim objdataset As New DataSet
                MyFill(objoledbcommand, objdataset)
                objdataview = objdataset.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try

        End Sub

        ''' <summary>
        ''' Only rejects ranges where ToDate comes before FromDate. Equal dates pass, so a one-day
        ''' range is allowed. Callers treat the empty string as success.
        ''' </summary>
        Public Shared Function ValidateEmployeeShift(ByVal objEmployeeShift As eTimeTrackLiteLibrary.Data.Master.EmployeeShift) As String

            If objEmployeeShift.ToDate < objEmployeeShift.FromDate Then
                Return "ToDate Should be greater than FromDate."
            End If

            Return ""

        End Function

        ''' <summary>
        ''' Makes room for the range FromDate..ToDate of objEmployeeShift.EmployeeId by changing
        ''' that employee's other rows in four passes, always excluding the object's own
        ''' EmployeeShiftId. No setupDB is called here, so the connection must already be open. Each
        ''' pass changes rows so that later passes no longer match them. For example, a row 10-30
        ''' with a new range 10-20 becomes 21-30 in pass three, and pass four then skips it.
        ''' </summary>
        Public Shared Function CheckEmployeeShift(ByVal objEmployeeShift As eTimeTrackLiteLibrary.Data.Master.EmployeeShift) As String
            Try
                Dim ctr As Integer = 0
                ' Pass one finds rows lying wholly inside the new range. With a new range from day
                ' 10 to day 20, rows 10-20 and 12-18 are matched and deleted below.
                Dim objoledbcommand = New OleDbCommand("Select EmployeeShiftId From EmployeeShift Where FromDate  >= #" & objEmployeeShift.FromDate.ToString("yyyy-MM-dd") & "# and ToDate  <=#" & objEmployeeShift.ToDate.ToString("yyyy-MM-dd") & "# and EmployeeId=" & objEmployeeShift.EmployeeId & " and EmployeeShiftId<>" & objEmployeeShift.EmployeeShiftId & "")
                Dim objdatatable = New DataTable
                MyTableFill(objoledbcommand, objdatatable)
                Dim ctr1 As Integer = 0
                While (ctr1 < objdatatable.Rows.Count)

                    'delete the others shift with from and to date of this shift
                    Dim objoledbcommand1 As New OleDbCommand("Delete From EmployeeShift Where EmployeeShiftId=" & CInt(objdatatable.Rows(ctr1).Item("EmployeeShiftId")))
                    MyExecuteNonQuery(objoledbcommand1)
                    ctr1 = ctr1 + 1
                End While

                'Trying to update the existing shift 
                Dim objoledbcommand3 = New OleDbCommand("Select EmployeeShiftId From EmployeeShift Where ToDate  >= #" & objEmployeeShift.FromDate.ToString("yyyy-MM-dd") & "# and FromDate  <=#" & objEmployeeShift.FromDate.ToString("yyyy-MM-dd") & "# and ToDate  <= #" & objEmployeeShift.ToDate.ToString("yyyy-MM-dd") & "# and EmployeeId=" & objEmployeeShift.EmployeeId & " and EmployeeShiftId<>" & objEmployeeShift.EmployeeShiftId & "")
                Dim objdatatable3 = New DataTable
                MyTableFill(objoledbcommand3, objdatatable3)
                Dim ctr3 As Integer = 0
                While (ctr3 < objdatatable3.Rows.Count)

                    'update the others shift to date with given form date
                    Dim objoledbcommand1 As New OleDbCommand("Update EmployeeShift set ToDate= '" & DateAdd(DateInterval.Day, -1, objEmployeeShift.FromDate).ToString("yyyy-MM-dd") & "' Where EmployeeShiftId=" & CInt(objdatatable3.Rows(ctr3).Item("EmployeeShiftId")))
                    MyExecuteNonQuery(objoledbcommand1)
                    ctr3 = ctr3 + 1
                End While

                'Here we have handle the Condition if the ToDate of the New Shift 
                'is equal or > than any shift previously assigned and its fromDate is < from the New Shift FromDate
                Dim objoledbcommand4 = New OleDbCommand("Select EmployeeShiftId From EmployeeShift Where FromDate  >= #" & objEmployeeShift.FromDate.ToString("yyyy-MM-dd") & "# and FromDate  <=#" & objEmployeeShift.ToDate.ToString("yyyy-MM-dd") & "#  and EmployeeId=" & objEmployeeShift.EmployeeId & " and EmployeeShiftId<>" & objEmployeeShift.EmployeeShiftId & "")
                Dim objdatatable4 = New DataTable
                MyTableFill(objoledbcommand4, objdatatable4)
                Dim ctr4 As Integer = 0
                While (ctr4 < objdatatable4.Rows.Count)

                    'Then Change the FromDate of Previous Shift
                    Dim objoledbcommand1 As New OleDbCommand("Update EmployeeShift set FromDate= '" & DateAdd(DateInterval.Day, 1, objEmployeeShift.ToDate).ToString("yyyy-MM-dd") & "' Where EmployeeShiftId=" & CInt(objdatatable4.Rows(ctr4).Item("EmployeeShiftId")))
                    MyExecuteNonQuery(objoledbcommand1)
                    ctr4 = ctr4 + 1
                End While

                'Here we have handle the Condition if a previously assigned shift starts on or before the New Shift FromDate and ends on or after the New Shift ToDate
                Dim objoledbcommand2 = New OleDbCommand("Select EmployeeShiftId,ToDate,ShiftId,ShiftType From EmployeeShift Where FromDate  <= #" & objEmployeeShift.FromDate.ToString("yyyy-MM-dd") & "# and ToDate  >=#" & objEmployeeShift.ToDate.ToString("yyyy-MM-dd") & "#  and EmployeeId=" & objEmployeeShift.EmployeeId & " and EmployeeShiftId<>" & objEmployeeShift.EmployeeShiftId & "")
                Dim objdatatable2 = New DataTable
                MyTableFill(objoledbcommand2, objdatatable2)
                Dim ctr2 As Integer = 0
                While (ctr2 < objdatatable2.Rows.Count)

                    'Then Insert a New Shift with the Previous Shift ShiftID,ToDate and ShiftType
                    Dim lstrtodate As String = CDate(objdatatable2.Rows(ctr2).Item("ToDate")).ToString("yyyy-MM-dd")
                    ' The tail piece copies ShiftId and ShiftType from the old row and starts the
                    ' day after the new ToDate. LastModifiedBy is not set on this inserted row.
                    Dim objoledbcommand5 As New OleDbCommand("Insert into EmployeeShift(ShiftId,EmployeeId,FromDate,ToDate,ShiftType) values('" & objdatatable2.Rows(ctr2).Item("ShiftId") & "','" & objEmployeeShift.EmployeeId & "','" & DateAdd(DateInterval.Day, 1, objEmployeeShift.ToDate).ToString("yyyy-MM-dd") & "','" & lstrtodate & "',?)")
                    objoledbcommand5.Parameters.AddWithValue("@ShiftType", objdatatable2.Rows(ctr2).Item("ShiftType") & "")
                    MyExecuteNonQuery(objoledbcommand5)

                    'Then Change the ToDate of Previous Shift
                    Dim objoledbcommand1 As New OleDbCommand("Update EmployeeShift set ToDate= '" & DateAdd(DateInterval.Day, -1, objEmployeeShift.FromDate).ToString("yyyy-MM-dd") & "' Where EmployeeShiftId=" & CInt(objdatatable2.Rows(ctr2).Item("EmployeeShiftId")))
                    ' The old row is cut back only after the tail is inserted. Both statements use
                    ' the dates of the new range, not the old row's dates.
                    MyExecuteNonQuery(objoledbcommand1)

                    ctr2 = ctr2 + 1
                End While
            Catch ex As Exception
                ' Errors come back as text rather than being thrown. Deletes and updates from
                ' earlier passes are not undone here.
                Return ex.Message
            End Try
            Return ""

        End Function
        ''' <summary>
        ''' Removes a single day, ShiftDate, from whichever EmployeeShift range of this employee
        ''' covers it. Only the first matching row is used. The method never calls setupDB or
        ''' UnloadDB and has no Try block, so it relies on an open connection, and failures surface
        ''' as exceptions.
        ''' </summary>
        Public Shared Sub DeleteEmployeeShiftByEmployeeIdandDate(ByVal EmployeeId As Integer, ByVal ShiftDate As Date, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
            Dim objoledbcommand = New OleDbCommand("select * from EmployeeShift where EmployeeId= " & EmployeeId & " and FromDate <= #" & ShiftDate.ToString("yyyy-MM-dd") & "# and ToDate >= # " & ShiftDate.ToString("yyyy-MM-dd") & "#")
            Dim objdatatable As New DataTable
            MyTableFill(objoledbcommand, objdatatable)

            Dim objEmployeeShift As New eTimeTrackLiteLibrary.Data.Master.EmployeeShift
            If objdatatable.Rows.Count > 0 Then


                objEmployeeShift.EmployeeShiftId = objdatatable.Rows(0).Item("EmployeeShiftId")
                objEmployeeShift.FromDate = objdatatable.Rows(0).Item("FromDate")
                objEmployeeShift.ToDate = objdatatable.Rows(0).Item("ToDate")
                objEmployeeShift.ShiftId = objdatatable.Rows(0).Item("ShiftId")
                objEmployeeShift.ShiftType = objdatatable.Rows(0).Item("ShiftType")
                objEmployeeShift.EmployeeId = EmployeeId
                ' Each date is formatted as yyyy-MM-dd and converted back with CDate, which drops
                ' the time part before comparing. When the range is exactly the one day, the row
                ' is deleted.
                If CDate(objEmployeeShift.ToDate.ToString("yyyy-MM-dd")) = CDate(ShiftDate.ToString("yyyy-MM-dd")) And CDate(objEmployeeShift.FromDate.ToString("yyyy-MM-dd")) = CDate(ShiftDate.ToString("yyyy-MM-dd")) Then
                    Dim objoledbcommand1 As New OleDbCommand("Delete  From EmployeeShift where EmployeeShiftId= " & objEmployeeShift.EmployeeShiftId & "")
                    MyExecuteNonQuery(objoledbcommand1)
                ElseIf CDate(objEmployeeShift.FromDate.ToString("yyyy-MM-dd")) = CDate(ShiftDate.ToString("yyyy-MM-dd")) Then
                    ' The day is the range start, so the range now begins the next day. For
                    ' example, 1-10 minus day 1 becomes 2-10.
                    Dim objoledbcommand2 As New OleDbCommand("Update EmployeeShift set FromDate= '" & DateAdd(DateInterval.Day, 1, ShiftDate).ToString("yyyy-MM-dd") & "' Where EmployeeShiftId=" & objEmployeeShift.EmployeeShiftId & "")
                    MyExecuteNonQuery(objoledbcommand2)
                ElseIf CDate(objEmployeeShift.ToDate.ToString("yyyy-MM-dd")) = CDate(ShiftDate.ToString("yyyy-MM-dd")) Then
                    ' The day is the range end, so the range now ends the day before. For example,
                    ' 1-10 minus day 10 becomes 1-9.
                    Dim objoledbcommand3 As New OleDbCommand("Update EmployeeShift set ToDate= '" & DateAdd(DateInterval.Day, -1, ShiftDate).ToString("yyyy-MM-dd") & "' Where EmployeeShiftId=" & objEmployeeShift.EmployeeShiftId & "")
                    MyExecuteNonQuery(objoledbcommand3)
                ElseIf CDate(objEmployeeShift.FromDate.ToString("yyyy-MM-dd")) < CDate(ShiftDate.ToString("yyyy-MM-dd")) Then
                    Dim objoledbcommand4 As New OleDbCommand("Update EmployeeShift set FromDate= '" & DateAdd(DateInterval.Day, 1, ShiftDate).ToString("yyyy-MM-dd") & "' Where EmployeeShiftId=" & objEmployeeShift.EmployeeShiftId & "")
                    MyExecuteNonQuery(objoledbcommand4)

                    ' Splits around the removed day. For example, 1-10 minus day 4 updates the row
                    ' to 5-10 and inserts 1-3 using the FromDate held in memory.
                    Dim objoledbcommand1 As New OleDbCommand("Insert into EmployeeShift(ShiftId,EmployeeId,FromDate,ToDate,ShiftType) values('" & objEmployeeShift.ShiftId & "','" & objEmployeeShift.EmployeeId & "','" & objEmployeeShift.FromDate.ToString("yyyy-MM-dd") & "','" & DateAdd(DateInterval.Day, -1, ShiftDate).ToString("yyyy-MM-dd") & "',?)")
                    objoledbcommand1.Parameters.AddWithValue("@ShiftType", objEmployeeShift.ShiftType & "")
                    MyExecuteNonQuery(objoledbcommand1)

                End If
            Else
                ' Set when no range of this employee covers ShiftDate. Nothing is changed in that
                ' case.
                objError.Message = "You can't Delete this Shift because either it's belong to department or shift Calendar."
                Exit Sub
            End If

        End Sub

        '------------------------------------------------------------------------------------------------------------------------------------------------------------
        'EmployeeShiftSchedule
        Public Shared Function GetEmployeeShiftsSchedule(ByRef varDataSet As DataSet, ByVal ObjCompanyIdList As String, ByVal AccessI As Boolean, ByVal FilterExperession As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj, ByVal varDate As Date)

            ' Builds a month grid in varDataSet. It has one row per active employee
            ' (RecordStatus=1) of the listed companies and one column per day named "1" to the
            ' month's last day. Each cell holds a shift's ShiftSName, or "-" when nothing is
            ' scheduled. The result is the error text, or an empty string on success.
            Try

                setupDB()
                ' The caller's filter is extended with another "and" condition. FilterExperession
                ' must therefore already be a valid condition on its own.
                FilterExperession = FilterExperession & " and Employees.EmployeeCodeInDevice not in('T1','T2','T3')"
                Dim objoledbcommand As New OleDbCommand
                Dim executestring As String = ""


                If AccessI = False Then

                    ' The four query texts differ only by provider and by AccessI. Only the Oracle
                    ' branches leave out "top 9999999", and AccessI False adds
                    ' "CompanyIsVisible<>0".
                    If objOLEConnection.Provider = "OraOLEDB.Oracle" Then
                        executestring = " SELECT  Employees.EmployeeId, Employees.EmployeeName, Employees.EmployeeCode FROM ((Employees INNER JOIN Companies ON Employees.CompanyId = Companies.CompanyId) INNER JOIN Departments ON Employees.DepartmentId = Departments.DepartmentId) INNER JOIN Categories ON Employees.CategoryId = Categories.CategoryId where Employees.RecordStatus=1 and Companies.CompanyId In(" & ObjCompanyIdList & ") and CompanyIsVisible<>" & CInt(AccessI) & " and " & FilterExperession

                    Else
                        executestring = " SELECT top 9999999 Employees.EmployeeId, Employees.EmployeeName, Employees.EmployeeCode FROM ((Employees INNER JOIN Companies ON Employees.CompanyId = Companies.CompanyId) INNER JOIN Departments ON Employees.DepartmentId = Departments.DepartmentId) INNER JOIN Categories ON Employees.CategoryId = Categories.CategoryId where Employees.RecordStatus=1 and Companies.CompanyId In(" & ObjCompanyIdList & ") and CompanyIsVisible<>" & CInt(AccessI) & " and " & FilterExperession

                    End If

                Else
                    If objOLEConnection.Provider = "OraOLEDB.Oracle" Then
                        executestring = " SELECT   Employees.EmployeeId, Employees.EmployeeName, Employees.EmployeeCode FROM ((Employees INNER JOIN Companies ON Employees.CompanyId = Companies.CompanyId) INNER JOIN Departments ON Employees.DepartmentId = Departments.DepartmentId) INNER JOIN Categories ON Employees.CategoryId = Categories.CategoryId where Employees.RecordStatus=1 and Companies.CompanyId In (" + ObjCompanyIdList + ") and " & FilterExperession
                    Else
                        executestring = " SELECT  top 9999999 Employees.EmployeeId, Employees.EmployeeName, Employees.EmployeeCode FROM ((Employees INNER JOIN Companies ON Employees.CompanyId = Companies.CompanyId) INNER JOIN Departments ON Employees.DepartmentId = Departments.DepartmentId) INNER JOIN Categories ON Employees.CategoryId = Categories.CategoryId where Employees.RecordStatus=1 and Companies.CompanyId In (" + ObjCompanyIdList + ") and " & FilterExperession
                    End If

                End If

                ' The employee query is wrapped as the subquery "a" with its ORDER BY inside. Rows
                ' come back sorted by StringCode, then NumericCode.
                objoledbcommand.CommandText = "select * from (" & executestring & "  order by StringCode Asc ,NumericCode Asc ) a"
                Dim objdataset As New DataSet
                MyFill(objoledbcommand, objdataset)



                varDataSet = objdataset
                Dim lctr As Integer = 0
                ' Moves varDate to the last day of its month: take day 01, add one month, subtract
                ' one day. Any day in a 30-day month gives Day = 30. February of a non-leap year
                ' gives 28.
                varDate = CDate(varDate.ToString("yyyy-MM-01")).AddMonths(1).AddDays(-1)


                ' Adds day columns "1" through varDate.Day as string-named columns. Both loops
                ' below and the ShiftDate.Day lookup depend on these names.
                While lctr < varDate.Day
                    varDataSet.Tables(0).Columns.Add(CStr(lctr + 1))
                    lctr = lctr + 1
                End While

                lctr = 0
                Dim lctr1 As Integer = 0
                While lctr < varDataSet.Tables(0).Rows.Count
                    lctr1 = 1
                    ' Every day cell starts as "-". Days with no schedule row keep that
                    ' placeholder.
                    While lctr1 <= varDate.Day
                        varDataSet.Tables(0).Rows(lctr).Item(CStr(lctr1)) = "-"
                        lctr1 = lctr1 + 1
                    End While
                    lctr = lctr + 1
                End While
                Dim executestring1 As String = "Select EmployeeShiftSchedule.*, Shifts.* from EmployeeShiftSchedule INNER JOIN   Shifts ON EmployeeShiftSchedule.ShiftId = Shifts.ShiftId"

                objoledbcommand = New OleDbCommand
                ' Loads every schedule row of the month, from the first day at 00:00:00 to the
                ' last day at 23:59:59, in one query. The join with Shifts provides ShiftSName.
                objoledbcommand.CommandText = executestring1 & " where ShiftDate>=#" & varDate.ToString("yyyy-MM-01 00:00:00") & "# and ShiftDate<=#" & varDate.ToString("yyyy-MM-dd 23:59:59") & "# "


                Dim objDataSet1 As New DataSet
                MyFill(objoledbcommand, objDataSet1)
                lctr = 0
                While lctr < varDataSet.Tables(0).Rows.Count
                    ' Filters the month's schedule rows in memory to the current grid employee.
                    ' Schedule rows for employees not in the grid are never placed.
                    Dim varDataView As New DataView(objDataSet1.Tables(0), " EmployeeId =" & varDataSet.Tables(0).Rows(lctr).Item("EmployeeId") & " ", "", DataViewRowState.CurrentRows)
                    lctr1 = 0
                    While lctr1 < varDataView.Count
                        Dim lShiftDate As Date = varDataView.Item(lctr1).Item("ShiftDate")
                        ' The day number of ShiftDate picks the column. If one employee has two
                        ' rows on the same day, the later row in the view overwrites the earlier
                        ' one.
                        varDataSet.Tables(0).Rows(lctr).Item(CStr(lShiftDate.Day)) = varDataView.Item(lctr1).Item("ShiftSName")
                        lctr1 = lctr1 + 1
                    End While
                    lctr = lctr + 1
                End While

            Catch ex As Exception
                objError.Message = ex.Message
                Return objError.Message
            Finally
                UnloadDB(False)
            End Try
            Return ""

        End Function

        ''' <summary>
        ''' Long.Parse throws on text that is not a whole number or is out of range. The exception
        ''' reaches the calling method's Catch block.
        ''' </summary>
        Private Shared Function ParseScheduleId(ByVal value As String) As Long
            Return Long.Parse(value)
        End Function

        ''' <summary>
        ''' Date.TryParse only checks that the text reads as a date. The parsed value is discarded,
        ''' and the original text is returned unchanged for use in the SQL.
        ''' </summary>
        Private Shared Function ScheduleDateText(ByVal value As String) As String
            Dim parsed As Date
            If Not Date.TryParse(value, parsed) Then
                Throw New FormatException("Invalid shift date: " & value)
            End If
            Return value
        End Function

        ''' <summary>
        ''' Each list entry is text of the form "EmployeeId'ShiftDate", split on the apostrophe. For
        ''' every entry, the existing schedule row for that employee and day is deleted. When
        ''' Shiftid is not 0, a new row pointing to Shiftid is inserted, so Shiftid 0 just clears
        ''' those days.
        ''' </summary>
        Public Shared Sub AddEmployeeShiftScheduleShifts(ByVal Shiftid As Integer, ByVal arrEmployeeShift As ArrayList, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
            Try

                setupDB()

                For ctr As Integer = 0 To arrEmployeeShift.Count - 1
                    Dim strArr() As String

                    ' An entry without an apostrophe yields one part. strArr(1) then throws, which
                    ' ends the loop through the Catch block.
                    strArr = arrEmployeeShift(ctr).ToString.Split("'")

                    Dim lEmployeeId As Long = ParseScheduleId(strArr(0))
                    Dim lShiftDate As String = ScheduleDateText(strArr(1))

                    Dim objoledbcommand As OleDbCommand
                    ' Deleting first means the day holds at most the single row inserted next,
                    ' even if the call is repeated.
                    objoledbcommand = New OleDbCommand("Delete  From EmployeeShiftSchedule where EmployeeId=" & lEmployeeId & " and ShiftDate=#" & lShiftDate & "# ")
                    MyExecuteNonQuery(objoledbcommand)
                    If Shiftid <> 0 Then

                        Dim objoledbcommand1 As OleDbCommand
                        ' The date goes in as quoted text here, while the Delete above uses a
                        ' #-delimited literal. Both use the same lShiftDate text.
                        objoledbcommand1 = New OleDbCommand("Insert into EmployeeShiftSchedule (EmployeeId, ShiftId, ShiftDate) values (" & lEmployeeId & ", " & Shiftid & ", '" & lShiftDate & "') ")

                        MyExecuteNonQuery(objoledbcommand1)
                    End If
                Next

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try

        End Sub

        ''' <summary>
        ''' Takes entries in the same "EmployeeId'ShiftDate" form and deletes the matching
        ''' EmployeeShiftSchedule rows without inserting anything. A malformed entry ends the loop
        ''' with the exception message in objError. Entries already handled stay deleted.
        ''' </summary>
        Public Shared Sub DeleteEmployeeShiftScheduleShifts(ByVal Shiftid As Integer, ByVal arrEmployeeShift As ArrayList, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
            Try

                setupDB()

                For ctr As Integer = 0 To arrEmployeeShift.Count - 1
                    Dim strArr() As String

                    strArr = arrEmployeeShift(ctr).ToString.Split("'")

                    Dim objoledbcommand As OleDbCommand
                    objoledbcommand = New OleDbCommand("Delete  From EmployeeShiftSchedule where EmployeeId=" & ParseScheduleId(strArr(0)) & " and ShiftDate=#" & ScheduleDateText(strArr(1)) & "# ")
                    MyExecuteNonQuery(objoledbcommand)

                Next

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try

        End Sub

        ''' <summary>
        ''' Entries here have the form "ShiftId'ShiftDate", and all of them apply to the one
        ''' EmployeeId argument. Each day is cleared first, and a row is re-inserted when the shift
        ''' part is not 0.
        ''' </summary>
        Public Shared Sub UpdateEmployeeShiftScheduleShifts(ByVal EmployeeId As Integer, ByVal arrEmployeeShift As ArrayList)
            Try

                setupDB()

                For ctr As Integer = 0 To arrEmployeeShift.Count - 1
                    Dim strArr() As String

                    strArr = arrEmployeeShift(ctr).ToString.Split("'")

                    Dim lShiftDate As String = ScheduleDateText(strArr(1))

                    Dim objoledbcommand As OleDbCommand
                    objoledbcommand = New OleDbCommand("delete from EmployeeShiftSchedule where EmployeeId=" & EmployeeId & " and ShiftDate=#" & lShiftDate & "# ")
                    MyExecuteNonQuery(objoledbcommand)
                    ' The string strArr(0) is compared with the number 0 through VB's implicit
                    ' conversion. An entry such as "0'..." only clears the day.
                    If strArr(0) <> 0 Then

                        Dim objoledbcommand1 As OleDbCommand
                        objoledbcommand1 = New OleDbCommand("Insert into EmployeeShiftSchedule (EmployeeId, ShiftId, ShiftDate) values (" & EmployeeId & ", " & ParseScheduleId(strArr(0)) & ", '" & lShiftDate & "') ")

                        MyExecuteNonQuery(objoledbcommand1)
                    End If
                Next

            Catch ex As Exception
            Finally
                UnloadDB(False)
            End Try

        End Sub

        Public Shared Function GetEmployeeShiftsScheduleToExport(ByRef varDataSet As DataSet, ByVal ObjCompanyIdList As String, ByVal AccessI As Boolean, ByVal FilterExperession As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj, ByVal varDate As Date)

            ' Returns a flat list, rather than a grid, of the month's schedule rows for active
            ' employees of the listed companies. Each row is joined to its shift, employee,
            ' department, company and category. Rows are filled into the caller's varDataSet, and
            ' the result is the error text, or an empty string on success.
            Try

                setupDB()
                ' Adds the same EmployeeCodeInDevice exclusion as GetEmployeeShiftsSchedule. The
                ' filter must again be a complete condition.
                FilterExperession = FilterExperession & " and Employees.EmployeeCodeInDevice not in('T1','T2','T3')"
                Dim objoledbcommand As New OleDbCommand
                Dim executestring As String = ""


                If AccessI = False Then

                    If objOLEConnection.Provider = "OraOLEDB.Oracle" Then
                        executestring = " Select EmployeeShiftSchedule.*, Shifts.*,Employees.EmployeeCode,Employees.EmployeeCode as EmployeeCode1 from ((((EmployeeShiftSchedule INNER JOIN   Shifts ON EmployeeShiftSchedule.ShiftId = Shifts.ShiftId) INNER JOIN Employees ON EmployeeShiftSchedule.EmployeeId = Employees.EmployeeId) INNER JOIN Departments ON Departments.DepartmentId = Employees.DepartmentId) INNER JOIN Companies ON Employees.CompanyId = Companies.CompanyId) INNER JOIN Categories ON Employees.CategoryId = Categories.CategoryId where Employees.RecordStatus=1 and Companies.CompanyId In(" & ObjCompanyIdList & ") and CompanyIsVisible<>" & CInt(AccessI) & " and " & FilterExperession
                    Else
                        executestring = " Select EmployeeShiftSchedule.*, Shifts.*,Employees.EmployeeCode,Employees.EmployeeCode as EmployeeCode1 from ((((EmployeeShiftSchedule INNER JOIN   Shifts ON EmployeeShiftSchedule.ShiftId = Shifts.ShiftId) INNER JOIN Employees ON EmployeeShiftSchedule.EmployeeId = Employees.EmployeeId) INNER JOIN Departments ON Departments.DepartmentId = Employees.DepartmentId) INNER JOIN Companies ON Employees.CompanyId = Companies.CompanyId) INNER JOIN Categories ON Employees.CategoryId = Categories.CategoryId where Employees.RecordStatus=1 and Companies.CompanyId In(" & ObjCompanyIdList & ") and CompanyIsVisible<>" & CInt(AccessI) & " and " & FilterExperession
                    End If

                Else
                    If objOLEConnection.Provider = "OraOLEDB.Oracle" Then
                        executestring = " Select EmployeeShiftSchedule.*, Shifts.*,Employees.EmployeeCode,Employees.EmployeeCode as EmployeeCode1 from ((((EmployeeShiftSchedule INNER JOIN   Shifts ON EmployeeShiftSchedule.ShiftId = Shifts.ShiftId) INNER JOIN Employees ON EmployeeShiftSchedule.EmployeeId = Employees.EmployeeId) INNER JOIN Departments ON Departments.DepartmentId = Employees.DepartmentId) INNER JOIN Companies ON Employees.CompanyId = Companies.CompanyId) INNER JOIN Categories ON Employees.CategoryId = Categories.CategoryId where Employees.RecordStatus=1 and Companies.CompanyId In(" + ObjCompanyIdList + ")  And " & FilterExperession
                    Else
                        executestring = " Select  EmployeeShiftSchedule.*, Shifts.*,Employees.EmployeeCode,Employees.EmployeeCode as EmployeeCode1 from ((((EmployeeShiftSchedule INNER JOIN   Shifts ON EmployeeShiftSchedule.ShiftId = Shifts.ShiftId) INNER JOIN Employees ON EmployeeShiftSchedule.EmployeeId = Employees.EmployeeId) INNER JOIN Departments ON Departments.DepartmentId = Employees.DepartmentId) INNER JOIN Companies ON Employees.CompanyId = Companies.CompanyId) INNER JOIN Categories ON Employees.CategoryId = Categories.CategoryId where Employees.RecordStatus=1 and Companies.CompanyId In(" + ObjCompanyIdList + ")  And " & FilterExperession
                    End If

                End If

                ' Same last-day-of-month step as in GetEmployeeShiftsSchedule, so the range below
                ' covers the whole month of the date passed in.
                varDate = CDate(varDate.ToString("yyyy-MM-01")).AddMonths(1).AddDays(-1)

                Dim strsql As String = executestring
                objoledbcommand = New OleDbCommand
                ' Every query text above ends with the filter condition. That lets the month range
                ' be appended here with a plain "and".
                objoledbcommand.CommandText = strsql & " and  ShiftDate>=#" & varDate.ToString("yyyy-MM-01 00:00:00") & "# and ShiftDate<=#" & varDate.ToString("yyyy-MM-dd 23:59:59") & "# "

                MyFill(objoledbcommand, varDataSet)

            Catch ex As Exception
                objError.Message = ex.Message
                Return objError.Message
            Finally
                UnloadDB(False)
            End Try
            Return ""

        End Function

    End Class
End Namespace
