Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Utilities
Imports System.Data.OleDb
Namespace Manage
    Public Class CategoryManagement
        Inherits DatabaseConnection

        ''' <summary>
        ''' Method to add new Category
        ''' </summary>
        Public Shared Sub AddCategory(ByVal objCategory As Category, ByRef objError As ErrorObj)
            Try
                ' Validation runs before setupDB because ValidateCategory opens and unloads the
                ' connection itself for its duplicate check. Any non-empty message means the
                ' insert is skipped, and the caller reads the same message from objError.
                objError.Message = ValidateCategory(objCategory)
                ' Exit Sub inside the Try still runs the Finally block, so UnloadDB is called here
                ' even though this method never reached setupDB.
                If objError.Message <> "" Then Exit Sub
                DatabaseConnection.setupDB()
                ' Doubling each single quote lets a value such as 5' sit inside the quoted SQL
                ' literal as the text 5'. The doubled form is written back into the properties of
                ' objCategory before the command is built.
                objCategory.MarkHalfDayLateMins = objCategory.MarkHalfDayLateMins.Replace("'", "''")
                objCategory.MarkHalfDayEarlyGoingMins = objCategory.MarkHalfDayEarlyGoingMins.Replace("'", "''")
                ' The 37 columns and the concatenated values match by position, not by name; for
                ' example, ChkMarkHalfDayLate fills MarkHalfDayForLate. Most values go in as
                ' quoted text. MarkWOandHAsAbsent, MarkAsAbsentForLate, ContiousLateDay,
                ' MarkWOandHAsPreDayAbsent and MarkWOandHAsBothDayAbsent pass through CInt
                ' unquoted; if any of them is a Boolean, CInt gives -1 for True and 0 for False.
                ' Adding a column means adding its value at the same position.
                Dim oCMD As New OleDbCommand("Insert into Categories (CategoryFName,CategorySName,OTFormula,MinOT,MaxOT,GraceTime,EarlyGoingGraceTime,ConsiderFirstLastPunch,ConsiderEarlyPunch,ConsiderLatePunch,SundayWeeklyOff,SaturdayWeeklyOff,WhichSaturday,CalculateHalfDay,HalfDayMins,CalculateAbsentDay,AbsentDayMins,PCalculateHalfDay,PHalfDayMins,PCalculateAbsentDay,PAbsentDayMins,DeductBreakHours,TransferHPintoCompOff,TransferWOPintoCompOff,ForMissedPunch,WeeklyOff1,WeeklyOff2,MarkWOandHAsAbsent,MarkAsAbsentForLate,ContiousLateDay,AbsentDayType,MarkWOandHAsPreDayAbsent,MarkWOandHAsBothDayAbsent,MarkHalfDayForLate,MarkHalfDayForEarlyGoing,HalfDayLateByMins,HalfDayEarlyGoingMins) " & _
                                         "values('" & Trim(objCategory.CategoryFName) & "','" & Trim(objCategory.CategorySName) & "','" & objCategory.OvertimeFormula & _
                                         "','" & objCategory.MinOT & "','" & objCategory.MaxOT & "','" & objCategory.GraceTime & "','" & objCategory.EarlyGoingGraceTime & "','" & objCategory.ConsiderFirstLastPunch & "','" & objCategory.ConsiderEarlyPunch & _
                                         "','" & objCategory.ConsiderLatePunch & "','" & objCategory.SundayWeeklyOff & _
                                         "','" & objCategory.SaturdayWeeklyOff & "','" & objCategory.WhichSaturday & "','" & objCategory.CalculateHalfDay & "','" & _
                                         objCategory.HalfDayMins & "','" & objCategory.CalculateAbsentDay & "','" & objCategory.AbsentDayMins & "','" & objCategory.PCalculateHalfDay & "','" & _
                                         objCategory.PHalfDayMins & _
                                         "','" & objCategory.PCalculateAbsentDay & "','" & objCategory.PAbsentDayMins & "','" & objCategory.DeductBreakHours & "','" & _
                                         objCategory.TransferHPintoCompOff & "','" & objCategory.TransferWOPintoCompOff & "','" & objCategory.ForMissedPunch & "','" & _
                                         objCategory.WeeklyOff1 & "','" & objCategory.WeeklyOff2 & "', " & _
                                         CInt(objCategory.MarkWOandHAsAbsent) & ", " & CInt(objCategory.MarkAsAbsentForLate) & " , " & CInt(objCategory.ContiousLateDay) & ", '" & objCategory.AbsentDayType & "', " & _
                                         CInt(objCategory.MarkWOandHAsPreDayAbsent) & ", " & CInt(objCategory.MarkWOandHAsBothDayAbsent) & ",'" & _
                                         objCategory.ChkMarkHalfDayLate & "','" & objCategory.ChkMarkEarlyGoing & "','" & objCategory.MarkHalfDayLateMins & "','" & objCategory.MarkHalfDayEarlyGoingMins & "'" & _
                                         ")")
                DatabaseConnection.MyExecuteNonQuery(oCMD)
                ' The new row's id is taken as the largest CategoryId in the table and copied into
                ' objCategory.CategoryId, so the caller can use the id without another query.
                Dim oCat As New OleDbCommand("Select max(CategoryId) as CategoryId From Categories")
                Dim oCatTable As DataTable
                oCatTable = New DataTable
                DatabaseConnection.MyTableFill(oCat, oCatTable)
                ' Rows(0) is read only when the query returned a row.
                If oCatTable.Rows.Count > 0 Then
                    objCategory.CategoryId = CInt(oCatTable.Rows(0)("CategoryId"))
                End If
            Catch ex As Exception
                ' Database and conversion errors come back as message text in the same field that
                ' validation uses, so callers treat any non-empty Message as failure.
                objError.Message = ex.Message
            Finally
                ' This runs after success, after an error, and after the early Exit Sub.
                DatabaseConnection.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Method to Update Category
        ''' </summary>
        Public Shared Sub UpdateCategoryById(ByVal objCategory As Category, ByRef objErrorObj As ErrorObj)
            Try
                ' Validation gets the object with its current CategoryId, and the duplicate-name
                ' query excludes that id, so keeping a category's own names does not count as a
                ' clash.
                objErrorObj.Message = ValidateCategory(objCategory)
                If objErrorObj.Message <> "" Then Exit Sub
                DatabaseConnection.setupDB()
                ' Quotes are doubled here the same way as in AddCategory, and the doubled form is
                ' written back into these two properties of objCategory.
                objCategory.MarkHalfDayLateMins = objCategory.MarkHalfDayLateMins.Replace("'", "''")
                objCategory.MarkHalfDayEarlyGoingMins = objCategory.MarkHalfDayEarlyGoingMins.Replace("'", "''")
                Dim oCMD As OleDbCommand
                ' The SET list names each column, so order does not matter here as it does for the
                ' insert. Unlike the insert, ContiousLateDay, MarkWOandHAsPreDayAbsent and
                ' MarkWOandHAsBothDayAbsent are written inside quotes, and the last two skip CInt,
                ' so the database receives them as text. The WHERE clause matches on CategoryId
                ' alone and does not check RecordStatus.
                oCMD = New OleDbCommand("Update Categories set CategoryFName='" & Trim(objCategory.CategoryFName) & _
                "',CategorySName='" & Trim(objCategory.CategorySName) & _
                "',OTFormula='" & objCategory.OvertimeFormula & _
                "',MinOT='" & objCategory.MinOT & _
                "',MaxOT='" & objCategory.MaxOT & _
                "',GraceTime='" & objCategory.GraceTime & _
                "',EarlyGoingGraceTime='" & objCategory.EarlyGoingGraceTime & _
                "',ConsiderFirstLastPunch='" & objCategory.ConsiderFirstLastPunch & _
                "',ConsiderEarlyPunch='" & objCategory.ConsiderEarlyPunch & _
                "',ConsiderLatePunch='" & objCategory.ConsiderLatePunch & _
                "',SundayWeeklyOff='" & objCategory.SundayWeeklyOff & _
                "',SaturdayWeeklyOff='" & objCategory.SaturdayWeeklyOff & _
                "',WhichSaturday='" & objCategory.WhichSaturday & _
                "',CalculateHalfDay='" & objCategory.CalculateHalfDay & _
                "',HalfDayMins='" & objCategory.HalfDayMins & _
                "',CalculateAbsentDay='" & objCategory.CalculateAbsentDay & _
                "',AbsentDayMins='" & objCategory.AbsentDayMins & _
                "',PCalculateHalfDay='" & objCategory.PCalculateHalfDay & _
                "',PHalfDayMins='" & objCategory.PHalfDayMins & _
                "',PCalculateAbsentDay='" & objCategory.PCalculateAbsentDay & _
                "',PAbsentDayMins='" & objCategory.PAbsentDayMins & _
                "',DeductBreakHours='" & objCategory.DeductBreakHours & _
                "' , TransferHPintoCompOff='" & objCategory.TransferHPintoCompOff & _
                "', TransferWOPintoCompOff ='" & objCategory.TransferWOPintoCompOff & _
                "', ForMissedPunch='" & objCategory.ForMissedPunch & _
                "', WeeklyOff1='" & objCategory.WeeklyOff1 & _
                "', WeeklyOff2='" & objCategory.WeeklyOff2 & _
                "', MarkWOandHAsAbsent=" & CInt(objCategory.MarkWOandHAsAbsent) & _
                ", MarkAsAbsentForLate=" & CInt(objCategory.MarkAsAbsentForLate) & _
                " , AbsentDayType='" & objCategory.AbsentDayType & _
                "' , ContiousLateDay='" & CInt(objCategory.ContiousLateDay) & _
                "' ,MarkWOandHAsPreDayAbsent='" & objCategory.MarkWOandHAsPreDayAbsent & _
                "' ,MarkWOandHAsBothDayAbsent='" & objCategory.MarkWOandHAsBothDayAbsent & _
                "',MarkHalfDayForLate='" & objCategory.ChkMarkHalfDayLate & _
                "',MarkHalfDayForEarlyGoing='" & objCategory.ChkMarkEarlyGoing & _
                "',HalfDayLateByMins='" & objCategory.MarkHalfDayLateMins & _
                "',HalfDayEarlyGoingMins='" & objCategory.MarkHalfDayEarlyGoingMins & _
                "' where CategoryId=" & objCategory.CategoryId & "")

                ' An id that matches no row changes nothing, and this method sets no message for
                ' that case.
                DatabaseConnection.MyExecuteNonQuery(oCMD)
            Catch ex As Exception
                ' Message is set on the object the caller passed in, so objError must not be
                ' Nothing here.
                objErrorObj.Message = ex.Message
            Finally
                DatabaseConnection.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Method to Delete Category By Id
        ''' </summary>
        Public Shared Sub DeleteCategoryById(ByVal CategoryId As Integer, ByRef objError As ErrorObj)
            ' Deletion is refused while any active employee (RecordStatus=1) still refers to the
            ' category. Otherwise the row is only marked inactive, not removed.
            Try
                DatabaseConnection.setupDB()
                Dim myCmd As OleDbCommand
                Dim myTable As DataTable
                ' Only the presence of a row matters here, so the query returns a constant instead
                ' of employee columns.
                myCmd = New OleDbCommand("select 1 as EmployeeStatus From Employees where CategoryId= " & CategoryId & " and RecordStatus=1 ")
                myTable = New DataTable
                DatabaseConnection.MyTableFill(myCmd, myTable)
                ' One matching employee is enough to block the delete. The Finally block still
                ' runs after Exit Sub.
                If myTable.Rows.Count > 0 Then
                    objError.Message = "You Can't delete. Employee exists for selected Category."
                    Exit Sub
                End If
                ' Setting RecordStatus=0 hides the row from every read and from the duplicate
                ' check in this class, since each of them filters on RecordStatus=1. Both names
                ' also get a prefix, so Staff becomes del_Staff.
                Dim oCMD As New OleDbCommand("Update Categories set RecordStatus=0, CategoryFName= 'del_'+ CategoryFName, CategorySName= 'del_'+ CategorySName where CategoryId= " & CategoryId & "")
                DatabaseConnection.MyExecuteNonQuery(oCMD)
            Catch ex As Exception
                objError = New Data.Common.ErrorObj
                objError.Message = ex.Message
            Finally
                DatabaseConnection.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Method to Get Category Details By Id
        ''' </summary>
        Public Shared Sub GetCategoryDetailsById(ByRef objCategory As Category, ByRef objError As ErrorObj)
            Try
                DatabaseConnection.setupDB()
                Dim oCmd As New OleDbCommand
                ' The lookup uses the CategoryId already set on objCategory. A soft-deleted row is
                ' not found.
                oCmd.CommandText = "select * from Categories where CategoryId= " & objCategory.CategoryId & " and RecordStatus=1 "
                Dim oTable As DataTable
                oTable = New DataTable
                DatabaseConnection.MyTableFill(oCmd, oTable)
                ' When no active row matches, objCategory keeps the values it came in with and no
                ' message is set.
                If oTable.Rows.Count > 0 Then
                    ' Each column is assigned from an Object through late-bound implicit
                    ' conversion. A DBNull in a column read without ToString raises an error,
                    ' which the Catch turns into a message. Fields assigned before that point keep
                    ' their new values.
                    objCategory.CategoryFName = oTable.Rows(0)("CategoryFName")
                    objCategory.CategorySName = oTable.Rows(0)("CategorySName")
                    objCategory.ConsiderEarlyPunch = oTable.Rows(0)("ConsiderEarlyPunch")
                    objCategory.ConsiderFirstLastPunch = oTable.Rows(0)("ConsiderFirstLastPunch")
                    objCategory.ConsiderLatePunch = oTable.Rows(0)("ConsiderLatePunch")
                    objCategory.DeductBreakHours = oTable.Rows(0)("DeductBreakHours")
                    objCategory.GraceTime = oTable.Rows(0)("GraceTime")
                    objCategory.EarlyGoingGraceTime = oTable.Rows(0)("EarlyGoingGraceTime")
                    objCategory.HalfDayMins = oTable.Rows(0)("HalfDayMins")
                    ' ToString turns a DBNull in this column into an empty string instead of
                    ' raising an error. The same is done for PAbsentDayMins.
                    objCategory.AbsentDayMins = oTable.Rows(0)("AbsentDayMins").ToString
                    objCategory.PHalfDayMins = oTable.Rows(0)("PHalfDayMins")
                    objCategory.PAbsentDayMins = oTable.Rows(0)("PAbsentDayMins").ToString
                    objCategory.MinOT = oTable.Rows(0)("MinOT")
                    objCategory.MaxOT = oTable.Rows(0)("MaxOT")
                    objCategory.SaturdayWeeklyOff = oTable.Rows(0)("SaturdayWeeklyOff")
                    ' The column OTFormula maps to the OvertimeFormula property, the same pairing
                    ' used when writing.
                    objCategory.OvertimeFormula = oTable.Rows(0)("OTFormula")
                    objCategory.SundayWeeklyOff = oTable.Rows(0)("SundayWeeklyOff")
                    objCategory.WhichSaturday = oTable.Rows(0)("WhichSaturday")
                    objCategory.CalculateHalfDay = oTable.Rows(0)("CalculateHalfDay")
                    objCategory.CalculateAbsentDay = oTable.Rows(0)("CalculateAbsentDay")
                    objCategory.PCalculateHalfDay = oTable.Rows(0)("PCalculateHalfDay")
                    objCategory.PCalculateAbsentDay = oTable.Rows(0)("PCalculateAbsentDay")
                    objCategory.TransferHPintoCompOff = oTable.Rows(0)("TransferHPintoCompOff")
                    objCategory.TransferWOPintoCompOff = oTable.Rows(0)("TransferWOPintoCompOff")
                    objCategory.ForMissedPunch = oTable.Rows(0)("ForMissedPunch")
                    objCategory.WeeklyOff1 = oTable.Rows(0)("WeeklyOff1")
                    objCategory.WeeklyOff2 = oTable.Rows(0)("WeeklyOff2")
                    objCategory.MarkWOandHAsAbsent = oTable.Rows(0)("MarkWOandHAsAbsent")
                    objCategory.MarkAsAbsentForLate = oTable.Rows(0)("MarkAsAbsentForLate")
                    objCategory.ContiousLateDay = oTable.Rows(0)("ContiousLateDay")
                    objCategory.AbsentDayType = oTable.Rows(0)("AbsentDayType")
                    objCategory.MarkWOandHAsPreDayAbsent = oTable.Rows(0)("MarkWOandHAsPreDayAbsent")
                    objCategory.MarkWOandHAsBothDayAbsent = oTable.Rows(0)("MarkWOandHAsBothDayAbsent")
                    ' These four columns map back to the Chk and Mark properties that the insert
                    ' and update write them from.
                    objCategory.ChkMarkHalfDayLate = oTable.Rows(0)("MarkHalfDayForLate")
                    objCategory.ChkMarkEarlyGoing = oTable.Rows(0)("MarkHalfDayForEarlyGoing")
                    objCategory.MarkHalfDayLateMins = oTable.Rows(0)("HalfDayLateByMins")
                    objCategory.MarkHalfDayEarlyGoingMins = oTable.Rows(0)("HalfDayEarlyGoingMins")
                End If
            Catch ex As Exception
                ' An error here leaves objCategory partly filled, and the caller has to check
                ' Message.
                objError.Message = ex.Message
            Finally
                DatabaseConnection.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Method to Get Category Details
        ''' </summary>
        Public Shared Sub GetCategoryDetails(ByRef objdataview As DataView, ByRef objError As ErrorObj)
            Try
                DatabaseConnection.setupDB()
                Dim oCmd As New OleDbCommand
                ' Only active categories are returned, sorted by short name. The returned view
                ' keeps that order until the caller sorts it differently.
                oCmd.CommandText = "select * from Categories where RecordStatus=1 order by CategorySName"
                Dim ds As New DataSet
                DatabaseConnection.MyFill(oCmd, ds)
                ' DefaultView is bound to the filled table, so the caller can filter or re-sort it
                ' in memory without another query.
                objdataview = ds.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                DatabaseConnection.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Method to Get Category Name Lists
        ''' </summary>
        Public Shared Sub GetCategoryNamesList(ByRef objCategoryList As ArrayList, ByRef objError As ErrorObj)
            Try
                DatabaseConnection.setupDB()
                Dim oCmd As New OleDbCommand
                ' Every column is selected, but only CategoryId and CategorySName are used below.
                oCmd.CommandText = "select * from Categories where RecordStatus=1  order by CategorySname"
                Dim oTable As New DataTable
                DatabaseConnection.MyTableFill(oCmd, oTable)
                Dim i As Integer
                ' Rows are appended to the caller's list, and items already in it are kept. The
                ' list must exist before the call. An empty table adds nothing and sets no
                ' message.
                For i = 0 To oTable.Rows.Count - 1
                    Dim oRecordList As New RecordList
                    oRecordList.Id = oTable.Rows(i)("CategoryId")
                    ' The short name, not the full name, becomes the display name of each entry.
                    oRecordList.Name = oTable.Rows(i)("CategorySName")
                    objCategoryList.Add(oRecordList)
                    ' This only clears the local variable; the list still holds the object.
                    oRecordList = Nothing
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                DatabaseConnection.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Method to Validate Category
        ''' </summary>
        Public Shared Function ValidateCategory(ByVal objCategory As Category) As String
            ' The checks run in a fixed order, and the first failure returns its message. For
            ' example, an empty full name returns the first message even when the short name is
            ' also empty.
            If Trim(objCategory.CategoryFName) = "" Then
                Return "Please enter Category Name."
            ElseIf Len(objCategory.CategoryFName) > 250 Then
                Return "Please enter Category Name with less than 250 characters."
            ElseIf Trim(objCategory.CategorySName) = "" Then
                Return "Please enter Short Name."
            ElseIf CommonFunctions.CheckSpecialCharacters(objCategory.CategoryFName) Then
                Return "Special characters are not allowed. [  ] ' ! @ % # + = - : ( ) / ,"
            ElseIf CommonFunctions.CheckSpecialCharacters(objCategory.CategorySName) Then
                Return "Special characters are not allowed. [  ] ' ! @ % # + = - : ( ) / ,"
            ElseIf Len(objCategory.CategorySName) > 50 Then
                Return "Please enter Short Name with less than 50 characters."
            ElseIf CommonFunctions.ValidateNumeric(objCategory.MinOT) = False Then
                Return "Please enter Minimum Over Time Minutes as a Numeric value."
            ElseIf CommonFunctions.ValidateNumeric(objCategory.MaxOT) = False Then
                Return "Please enter Maximum Over Time Minutes as a Numeric value."
            ElseIf CommonFunctions.ValidateNumeric(objCategory.GraceTime) = False Then
                Return "Please enter Grace Time as a Numeric value."
            ElseIf CommonFunctions.ValidateNumeric(objCategory.EarlyGoingGraceTime) = False Then
                ' EarlyGoingGraceTime shares the Grace Time message, so the text does not say
                ' which of the two fields failed.
                Return "Please enter Grace Time as a Numeric value."
            ElseIf CommonFunctions.ValidateNumeric(objCategory.HalfDayMins) = False Then
                Return "Please enter Half Day Work Duration in Numeric value."
            ElseIf CommonFunctions.ValidateNumeric(objCategory.AbsentDayMins) = False Then
                Return "Please enter Absent Day Work Duration in Numeric value."
            ElseIf CommonFunctions.ValidateNumeric(objCategory.PHalfDayMins) = False Then
                Return "Please enter On Partial Day Half Day Work Duration in Numeric value."
            ElseIf CommonFunctions.ValidateNumeric(objCategory.PAbsentDayMins) = False Then
                Return "Please enter On Partial Day Absent Day Work Duration in Numeric value."
            Else
                Try
                    ' Only this last check touches the database. It opens its own connection,
                    ' which is why callers run validation before calling setupDB.
                    DatabaseConnection.setupDB()
                    Dim oCmd As New OleDbCommand
                    ' A clash is any active row, other than this category, whose full name or
                    ' short name equals the trimmed input. For example, updating category 5 with
                    ' the short name Staff is rejected only if another active category already
                    ' uses Staff as either name.
                    oCmd.CommandText = "Select CategoryId From Categories " & _
                                        " Where (CategoryFName=  '" & Trim(objCategory.CategoryFName) & "'" & _
                                        " or CategorySName=  '" & Trim(objCategory.CategorySName) & _
                                        "') and CategoryId <> " & objCategory.CategoryId & _
                                        " and RecordStatus=1 "
                    Dim oRowsFieldValidate As New DataTable
                    DatabaseConnection.MyTableFill(oCmd, oRowsFieldValidate)
                    If oRowsFieldValidate.Rows.Count > 0 Then
                        Return "Category Full Name or Category Short Name already exists"
                    End If
                Catch ex As Exception
                    ' A database error is returned as the validation text, so the calling method
                    ' stops before writing anything.
                    Return ex.Message
                Finally
                    ' The connection is released after the return value has been set, on every
                    ' path through the Try.
                    DatabaseConnection.UnloadDB()
                End Try
                ' An empty string means the category passed every check; callers test for it with
                ' <> "".
                Return ""
            End If
        End Function

    End Class
End Namespace
