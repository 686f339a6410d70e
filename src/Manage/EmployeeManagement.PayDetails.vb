Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports eTimeTrackLiteLibrary.DataConnection
Imports System.Globalization
Imports eTimeTrackLiteLibrary.Data

Namespace Manage
Partial Public Class EmployeeManagement
    Inherits DatabaseConnection

#Region "Get EmployeeId By Code"

    Public Shared Sub getEmployeeIdbyEmployeeCode(ByVal objEmployee As Data.Master.Employee, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)

        objEmployee.EmployeeId = 0
        objError = New Data.Common.ErrorObj
        objError.Message = ""
        Try
            setupDB()
            Dim cmd As OleDbCommand

            ' Single quotes in the code are doubled so the value stays inside the SQL string
            ' literal; for example, O'Neil becomes O''Neil.
            cmd = New OleDbCommand("Select EmployeeId From Employees Where EmployeeCode='" + Replace(Trim(objEmployee.EmployeeCode), "'", "''") + "'  and RecordStatus=1 ")
            Dim Tabl As New DataTable
            MyTableFill(cmd, Tabl)
            If Tabl.Rows.Count > 0 Then
                ' Only the first matching row is used if several active employees share a code.
                objEmployee.EmployeeId = Tabl.Rows(0).Item("EmployeeId")
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        End Try
        ' UnloadDB sits after the Try block rather than in a Finally block. The Catch only records
        ' the message, so UnloadDB is reached on both paths.
        UnloadDB()
    End Sub

#End Region

#Region "Get VerificationType By EmployeeCode"

    ''' <summary>
    ''' Returns the VerificationType of the active employee with this code. It returns "0" when no
    ''' row matches or the query throws, and the caller gets no message in either case.
    ''' </summary>
    Public Shared Function getVerificationTypebyEmployeeCode(ByVal EmployeeCode As String) As String

        Dim objError As New Data.Common.ErrorObj
        objError.Message = ""
        Dim VerificationType As String = "0"
        Try
            setupDB()
            Dim cmd As OleDbCommand

            cmd = New OleDbCommand("Select VerificationType From Employees Where EmployeeCode='" + Replace(EmployeeCode, "'", "''") + "'  and RecordStatus=1 ")
            Dim Tabl As New DataTable
            MyTableFill(cmd, Tabl)
            If Tabl.Rows.Count > 0 Then
                VerificationType = Tabl.Rows(0).Item("VerificationType")
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        End Try
        UnloadDB()
        Return VerificationType

    End Function

#End Region

#Region "Get Employee Email By Code"

    ''' <summary>
    ''' Returns the Email of the active employee with the trimmed code, or "" when there is no
    ''' match. objError is replaced with a new object, and its Message is set only when the query
    ''' throws.
    ''' </summary>
    Public Shared Function getEmployeeEmailbyEmployeeCode(ByVal EmployeeCode As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj) As String

        objError = New Data.Common.ErrorObj
        Dim Email As String = ""
        Try
            setupDB()
            Dim cmd As OleDbCommand

            cmd = New OleDbCommand("Select Email From Employees Where EmployeeCode='" + Replace(Trim(EmployeeCode), "'", "''") + "'  and RecordStatus=1 ")
            Dim Tabl As New DataTable
            MyTableFill(cmd, Tabl)
            If Tabl.Rows.Count > 0 Then
                Email = Tabl.Rows(0).Item("Email")
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
        Return Email

    End Function

#End Region

#Region "Employee PayDetails"

    ''' <summary>
    ''' Validates first, then inserts one EmployeePayDetails row for
    ''' objEmployeePayDetails.EmployeeId. objErrorObj must already exist, because its Message is
    ''' read and written without being created here. After the call, Message is empty on success, or
    ''' holds either the validation text or the exception message.
    ''' </summary>
    Public Shared Sub AddEmployeePayDetails(ByRef objEmployeePayDetails As Data.Master.EmployeePayDetails, ByRef objErrorObj As Data.Common.ErrorObj)
        Try
            Dim command As OleDbCommand
            objErrorObj.Message = ValidateEmployeePayDetails(objEmployeePayDetails)
            If objErrorObj.Message <> "" Then
                ' Exit Try jumps to Finally, so UnloadDB runs on this path even though setupDB has
                ' not been called.
                Exit Try
            End If
            setupDB()
            ' The doubled quotes are written back into the caller's object. After the call these
            ' fields hold the escaped text rather than what the caller passed.
            objEmployeePayDetails.BankName = objEmployeePayDetails.BankName.Replace("'", "''")
            objEmployeePayDetails.ESICNumber = objEmployeePayDetails.ESICNumber.Replace("'", "''")
            objEmployeePayDetails.PANCardNumber = objEmployeePayDetails.PANCardNumber.Replace("'", "''")
            objEmployeePayDetails.BankAccountNumber = objEmployeePayDetails.BankAccountNumber.Replace("'", "''")
            objEmployeePayDetails.PFNumber = objEmployeePayDetails.PFNumber.Replace("'", "''")
            objEmployeePayDetails.ISCECode = objEmployeePayDetails.ISCECode.Replace("'", "''")
            objEmployeePayDetails.PFScheme = objEmployeePayDetails.PFScheme.Replace("'", "''")
            ' PaymentType and PANCardNumber are trimmed here, while the other text fields go in
            ' untrimmed. EmployeeId is placed in the SQL as a bare number.
            command = New OleDbCommand("Insert into EmployeePayDetails(EmployeeId,PaymentType,PANCardNumber,BankName,BankAccountNumber,ISCECode,PFNumber,ESICNumber,PFScheme)" & _
                                       " values(" & objEmployeePayDetails.EmployeeId & ",'" & Replace(Trim(objEmployeePayDetails.PaymentType), "'", "''") & "','" & Trim(objEmployeePayDetails.PANCardNumber) & "','" & objEmployeePayDetails.BankName & "','" & objEmployeePayDetails.BankAccountNumber & "','" & _
                                       objEmployeePayDetails.ISCECode & "','" & objEmployeePayDetails.PFNumber & "','" & objEmployeePayDetails.ESICNumber & "','" & objEmployeePayDetails.PFScheme & "')")
            MyExecuteNonQuery(command)
        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same validation and quote doubling as AddEmployeePayDetails, but rewrites the
    ''' existing rows for EmployeeId. If no row exists for that id, the statement affects nothing
    ''' and no message is set, so a row has to be added first with AddEmployeePayDetails.
    ''' </summary>
    Public Shared Sub UpdateEmployeePayDetailsByEmployeeId(ByVal objEmployeePayDetails As Data.Master.EmployeePayDetails, ByRef objErrorObj As Data.Common.ErrorObj)
        Try
            Dim command As OleDbCommand
            objErrorObj.Message = ValidateEmployeePayDetails(objEmployeePayDetails)
            If objErrorObj.Message <> "" Then
                Exit Try
            End If

            setupDB()
            objEmployeePayDetails.BankName = objEmployeePayDetails.BankName.Replace("'", "''")
            objEmployeePayDetails.ESICNumber = objEmployeePayDetails.ESICNumber.Replace("'", "''")
            objEmployeePayDetails.PANCardNumber = objEmployeePayDetails.PANCardNumber.Replace("'", "''")
            objEmployeePayDetails.BankAccountNumber = objEmployeePayDetails.BankAccountNumber.Replace("'", "''")
            objEmployeePayDetails.PFNumber = objEmployeePayDetails.PFNumber.Replace("'", "''")
            objEmployeePayDetails.ISCECode = objEmployeePayDetails.ISCECode.Replace("'", "''")
            objEmployeePayDetails.PFScheme = objEmployeePayDetails.PFScheme.Replace("'", "''")

            ' Unlike the insert, no field is trimmed here.
            command = New OleDbCommand("Update EmployeePayDetails set  PaymentType='" & Replace(objEmployeePayDetails.PaymentType, "'", "''") & "',   PANCardNumber='" & objEmployeePayDetails.PANCardNumber & "',BankName='" & _
                                       objEmployeePayDetails.BankName & "',BankAccountNumber='" & objEmployeePayDetails.BankAccountNumber & "',ISCECode='" & objEmployeePayDetails.ISCECode & "', PFNumber='" & _
                                       objEmployeePayDetails.PFNumber & "',ESICNumber='" & objEmployeePayDetails.ESICNumber & "',PFScheme='" & objEmployeePayDetails.PFScheme & "' where EmployeeId=" & objEmployeePayDetails.EmployeeId & "")
            MyExecuteNonQuery(command)

        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Fills the pay fields of objEmployeePayDetails from the first EmployeePayDetails row for its
    ''' EmployeeId. When there is no row, the object keeps the values it already held and
    ''' objErrorObj.Message is untouched. A caller therefore cannot tell "no row" from success by
    ''' the message alone.
    ''' </summary>
    Public Shared Sub GetEmployeePayDetailsByEmployeeId(ByRef objEmployeePayDetails As Data.Master.EmployeePayDetails, ByRef objErrorObj As Data.Common.ErrorObj)
        Try
            setupDB()
            Dim command As OleDbCommand = New OleDbCommand("Select * From EmployeePayDetails where EmployeeId =" & objEmployeePayDetails.EmployeeId)

            Dim source As New DataTable
            MyTableFill(command, source)
            If source.Rows.Count > 0 Then
                objEmployeePayDetails.EmployeePayDetailId = source.Rows(0).Item("EmployeePayDetailId")
                objEmployeePayDetails.PaymentType = source.Rows(0).Item("PaymentType")
                objEmployeePayDetails.BankName = source.Rows(0).Item("BankName")
                objEmployeePayDetails.BankAccountNumber = source.Rows(0).Item("BankAccountNumber")
                objEmployeePayDetails.ISCECode = source.Rows(0).Item("ISCECode")
                objEmployeePayDetails.PFNumber = source.Rows(0).Item("PFNumber")
                objEmployeePayDetails.PANCardNumber = source.Rows(0).Item("PANCardNumber")
                objEmployeePayDetails.ESICNumber = source.Rows(0).Item("ESICNumber")
                objEmployeePayDetails.PFScheme = source.Rows(0).Item("PFScheme")

            End If
        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            UnloadDB()
        End Try

    End Sub

    ''' <summary>
    ''' FilterExpression and ObjCompanyIdList are inserted into the SQL as they are. The list must
    ''' be comma-separated ids; for example, "1,4" gives CompanyId In(1,4). FilterExpression must be
    ''' a complete condition, because it is joined with "and" on both sides. vw_EmployeePayDetails
    ''' is wrapped as a derived table aliased a, so the filter can use its columns.
    ''' </summary>
    Public Shared Sub GetEmployeePayDetailsListwithFilterExpression(ByRef ObjDataview As DataView, ByVal FilterExpression As String, ByVal ObjCompanyIdList As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Try
            setupDB()
            Dim command As OleDbCommand = New OleDbCommand()
            command.CommandText = "select * from  ( " & vw_EmployeePayDetails & " )  a where  CompanyId In(" & ObjCompanyIdList & ") and " & FilterExpression & " and RecordStatus=1 order by StringCode,NumericCode"
            Dim GlobalDataSet As New DataSet

            MyFill(command, GlobalDataSet)

            ' Tables(0) is the single result set filled by MyFill. Its DefaultView reflects the
            ' StringCode, NumericCode order produced by the query.
            ObjDataview = GlobalDataSet.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Appends each distinct, non-empty BankName in alphabetical order to the caller's list without
    ''' clearing it, so calling twice on the same list duplicates the entries. Rows with a NULL
    ''' BankName are also left out, since NULL &lt;&gt; '' is not true in SQL.
    ''' </summary>
    Public Shared Sub GetBankNameList(ByVal BankNameList As ArrayList, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Try
            setupDB()
            Dim command As OleDbCommand
            Dim i As Integer
            command = New OleDbCommand("Select distinct BankName from EmployeePayDetails where BankName <> '' order by BankName ")
            Dim Source As New DataTable
            MyTableFill(command, Source)
            For i = 0 To Source.Rows.Count - 1
                BankNameList.Add(CStr(Source.Rows(i).Item("BankName")))
            Next
        Catch ex As Exception
            ' Unlike the other methods, this reports ex.ToString(), which includes the exception
            ' type and stack trace as well as the message.
            objError.Message = ex.ToString()
        Finally
            UnloadDB()
        End Try

    End Sub

    ''' <summary>
    ''' Returns the first missing required field as a message, or "" when the details may be saved.
    ''' PAN is required for every payment type. Bank name and account number are required only when
    ''' the trimmed PaymentType is exactly "Bank Transfer". Example: PAN "X", PaymentType "Cash" and
    ''' no bank name gives "". The same input with "Bank Transfer" gives "Please enter Bank Name."
    ''' </summary>
    Public Shared Function ValidateEmployeePayDetails(ByVal objEmployeePayDetails As Data.Master.EmployeePayDetails) As String

        Dim strMessage As String = ""
        If Trim(objEmployeePayDetails.PANCardNumber) = "" Then
            strMessage = "Please enter Employee PAN Card Number."
        ElseIf Trim(objEmployeePayDetails.PaymentType) = "Bank Transfer" Then
            If Trim(objEmployeePayDetails.BankName) = "" Then
                strMessage = "Please enter Bank Name."
            ElseIf Trim(objEmployeePayDetails.BankAccountNumber) = "" Then
                strMessage = "Please enter Bank Account Number."
            End If
        Else
            strMessage = ""
        End If
        Return strMessage
    End Function
#End Region

#Region "Update Employee Login Section"

    ''' <summary>
    ''' Saves the login name, password and notification flag, then replaces the employee's
    ''' department list. objErrorObj.Message must be empty or Nothing on entry, because any text
    ''' already there stops the method at the check below.
    ''' </summary>
    Public Shared Sub UpdateEmployeeLoginDetailsByEmployeeId(ByVal objEmployee As Data.Master.Employee, ByRef objErrorObj As Data.Common.ErrorObj)
        Try
            Dim command As OleDbCommand
            If Trim(objEmployee.LoginName) = "" Then
                objErrorObj.Message = "Please Enter Login Name"
            ElseIf Trim(objEmployee.LoginPassword) = "" Then
                objErrorObj.Message = "Please Enter Login password"
            End If
            If objErrorObj.Message <> "" Then
                Exit Try
            End If

            setupDB()

            'Check existance of Login Name
            command = New OleDbCommand("Select LoginName From Employees Where (LoginName=  '" + Replace(Trim(objEmployee.LoginName), "'", "''") + "') and EmployeeId <> " & objEmployee.EmployeeId & " and RecordStatus=1 ")
            Dim Tabl As New DataTable
            MyTableFill(command, Tabl)
            If Tabl.Rows.Count > 0 Then
                objErrorObj.Message = "Login Name already exists."
                Exit Try
            End If

            ' CInt on a Boolean gives -1 for True and 0 for False, so IsRecieveNotification is
            ' stored as -1 or 0.
            command = New OleDbCommand("Update Employees set  LoginName='" & Replace(objEmployee.LoginName, "'", "''") & "',   LoginPassword='" & Replace(objEmployee.LoginPassword, "'", "''") & "', MigrateToOtherCryptography=1 , IsRecieveNotification=" & CInt(objEmployee.IsRecieveNotification) & " ,LastModifiedBy='" & Replace(objEmployee.LastModifiedBy, "'", "''") & "' where EmployeeId=" & objEmployee.EmployeeId & "")
            MyExecuteNonQuery(command)
            ' Departments are replaced rather than merged: all rows for the employee are deleted,
            ' then one row is inserted per id in EmployeeDepartmentList. An empty list leaves the
            ' employee with no departments. Each statement runs by itself, so an error partway
            ' through leaves the rows already written.
            command = New OleDbCommand("Delete from EmployeeDepartments  where EmployeeId=" & objEmployee.EmployeeId & "")
            MyExecuteNonQuery(command)
            Dim intCount As Integer
            For intCount = 0 To objEmployee.EmployeeDepartmentList.Count - 1
                command = New OleDbCommand("insert into EmployeeDepartments(EmployeeId,DepartmentId) values(" & objEmployee.EmployeeId & "," & CInt(objEmployee.EmployeeDepartmentList(intCount)) & ")")
                MyExecuteNonQuery(command)
            Next
        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            UnloadDB()
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds objEmployee.EmployeeDepartmentList as Integer department ids read from
    ''' EmployeeDepartments, the same form UpdateEmployeeLoginDetailsByEmployeeId writes. The list
    ''' is replaced before the query, so on failure it is empty rather than holding old ids.
    ''' </summary>
    Public Shared Sub GetEmployeeDepartmentsList(ByRef objEmployee As Data.Master.Employee, ByRef objErrorObj As Data.Common.ErrorObj)
        Try
            objEmployee.EmployeeDepartmentList = New ArrayList()
            setupDB()
            Dim intCount As Integer
            Dim command As OleDbCommand = New OleDbCommand("Select DepartmentId From EmployeeDepartments where EmployeeId =" & objEmployee.EmployeeId)

            Dim source As New DataTable
            MyTableFill(command, source)
            For intCount = 0 To source.Rows.Count - 1
                objEmployee.EmployeeDepartmentList.Add(CInt(source.Rows(intCount).Item("DepartmentId")))
            Next
        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Reads the device group, RFID number and device password of the first active employee whose
    ''' EmployeeCodeInDevice matches. The ByRef outputs are left unchanged when nothing matches.
    ''' objError is replaced with a new object and set only on an exception.
    ''' </summary>
    Public Shared Sub GetEmployeeBioInfoByEmployeeDeviceCode(ByVal EmployeeDeviceCode As String, ByRef EmployeeDeviceGroup As String, ByRef EmployeeRFIDNumber As String, ByRef EmployeeDevicePassword As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)

        Try
            objError = New Data.Common.ErrorObj
            setupDB()
            Dim command As New OleDbCommand()
            command.CommandText = "select * from Employees where EmployeeCodeInDevice= '" & Replace(EmployeeDeviceCode, "'", "''") & "' and RecordStatus = 1 "
            Dim source As New DataTable
            MyTableFill(command, source)
            If source.Rows.Count > 0 Then
                EmployeeDeviceGroup = source.Rows(0).Item("EmployeeDeviceGroup")
                EmployeeRFIDNumber = source.Rows(0).Item("EmployeeRFIDNumber")
                EmployeeDevicePassword = source.Rows(0).Item("EmployeeDevicePassword")
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try

    End Sub

    ''' <summary>
    ''' Builds a DataSet of three named tables (employee shifts, department shifts and
    ''' shift-calendar days) for the period FromDate to ToDate. Nothing here catches exceptions, so
    ''' a failing query reaches the caller instead of objError.
    ''' </summary>
    Public Shared Sub GetEmployeeShifts(ByRef GlobalDataSet As DataSet, ByVal FromDate As String, ByVal ToDate As String, ByVal EmployeeId As Integer, _
                               ByVal DepartmentId As Integer, ByVal CompanyId As Integer, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        GlobalDataSet = New DataSet()
        GlobalDataSet.Tables.Add("EmployeeShift")
        GlobalDataSet.Tables.Add("Departmentshift")
        GlobalDataSet.Tables.Add("ShiftCalendershift")
        Dim whereClause As String = ""
        ' The clause keeps any record whose range overlaps the requested one: it starts inside it,
        ' ends inside it, or covers it entirely. For a request of days 10 to 20, a record from day
        ' 5 to 12 matches the second test and one from day 1 to 31 matches the third. FromDate and
        ' ToDate go between # delimiters, so they must be text the database reads as dates.
        whereClause = whereClause & " and ((FromDate >= #" & FromDate & "# and "
        whereClause = whereClause & " FromDate <= #" & ToDate & "#) or "
        whereClause = whereClause & " (ToDate >= #" & FromDate & "# and "
        whereClause = whereClause & " ToDate <= #" & ToDate & "# ) or "
        whereClause = whereClause & " (FromDate <= #" & FromDate & "# and "
        whereClause = whereClause & " ToDate >= #" & ToDate & "# ))"
        Dim command As OleDbCommand = New OleDbCommand()
        'Employee Shifts
        command.CommandText = "select * from  ( " & vw_EmployeeShiftDetails & " )  a  where EmployeeId = " & EmployeeId & whereClause & " order By FromDate,ToDate,EmployeeCode"
        MyTableFill(command, GlobalDataSet.Tables("EmployeeShift"))

        'Department Shifts
        command.CommandText = "select * from  ( " & vw_CompanyDepartmentShifts & " )  a  where CompanyId =" & CompanyId & " and DepartmentId =" & DepartmentId & whereClause & "  order by FromDate,ToDate "
        MyTableFill(command, GlobalDataSet.Tables("Departmentshift"))

        'Shift Calendar Shifts
        command.CommandText = "Select * from  (SELECT ShiftCalendarShifts.ShiftCalendarId, ShiftCalendarShifts.ShiftId, ShiftCalendarShifts.ShiftDate, Shifts.ShiftSName " & _
        "FROM ShiftCalendarShifts INNER JOIN Shifts ON ShiftCalendarShifts.ShiftId = Shifts.ShiftId)  a where ShiftDate  >= #" & _
        CStr(DateAdd(DateInterval.Day, -1, CDate(FromDate)).ToString("yyyy-MM-dd")) & " # and ShiftDate <= #" & CStr(DateAdd(DateInterval.Day, 1, CDate(ToDate)).ToString("yyyy-MM-dd")) & "#"
        MyTableFill(command, GlobalDataSet.Tables("ShiftCalendershift"))

    End Sub

#Region "AdminDashboard"

    ''' <summary>
    ''' Counts active (RecordStatus=1) employees in the given comma-separated company ids. Returns
    ''' "0" when the query fails or returns no row.
    ''' </summary>
    Public Shared Function GetRegisteredEmployeeCount(ByVal CompanyIds As String) As String
        Dim RegisteredEmployeeCount As String = "0"
        Try
            setupDB()
            Dim command As OleDbCommand
            command = New OleDbCommand()
            command.CommandText = "select count(1) as Count1 from Employees where RecordStatus = 1 and CompanyId In(" & CompanyIds & ")"
            Dim FieldsTable As New DataTable
            MyTableFill(command, FieldsTable)
            If FieldsTable.Rows.Count > 0 Then
                RegisteredEmployeeCount = FieldsTable.Rows(0).Item("Count1")
            End If
        Catch ex As Exception
        Finally
            UnloadDB()
        End Try
        Return RegisteredEmployeeCount
    End Function
    ''' <summary>
    ''' Works the same way as GetRegisteredEmployeeCount, but counts only employees whose Status is
    ''' 'Working'.
    ''' </summary>
    Public Shared Function GetActiveEmployeeCount(ByVal CompanyIds As String) As String
        Dim ActiveEmployeeCount As String = "0"
        Try
            setupDB()
            Dim command As OleDbCommand
            command = New OleDbCommand()
            command.CommandText = "select count(1) as Count1 from Employees where RecordStatus = 1 and Status='Working'  and CompanyId In(" & CompanyIds & ") "
            Dim FieldsTable As New DataTable
            MyTableFill(command, FieldsTable)
            If FieldsTable.Rows.Count > 0 Then
                ActiveEmployeeCount = FieldsTable.Rows(0).Item("Count1")
            End If
        Catch ex As Exception
        Finally
            UnloadDB()
        End Try
        Return ActiveEmployeeCount
    End Function

    ''' <summary>
    ''' Counts distinct device user ids with an approved log today whose matching employee belongs
    ''' to one of CompanyIds. Logs are kept in one table per month, so only the current month's
    ''' table is read.
    ''' </summary>
    Public Shared Function GetPresentEmployeeCount(ByVal CompanyIds As String) As String
        Dim CurrentMonth, CurrentYear As Integer
        Dim PresentEmployeeCount As String = "0"
        CurrentMonth = Date.Now.Month
        CurrentYear = Convert.ToDateTime(Date.Now).Year
        Dim objDeviceLogs_Month_Year, FromDateTime, ToDateTime As String
        ' The table name is built from the unpadded month and the year; for example, month 3 gives
        ' DeviceLogs_3_ followed by the four-digit year. If that table does not exist, the query
        ' throws and the count comes back as "0".
        objDeviceLogs_Month_Year = CurrentMonth & "_" & CurrentYear
        objDeviceLogs_Month_Year = "DeviceLogs_" & objDeviceLogs_Month_Year
        FromDateTime = Date.Now.ToString("yyyy-MM-dd") & " 00:00"
        ToDateTime = Date.Now.ToString("yyyy-MM-dd") & " 23:59"
        Try
            setupDB()
            Dim command As OleDbCommand
            command = New OleDbCommand()
            ' IsApproved=-1 matches rows whose flag holds the VB/Access numeric True. Logs join to
            ' Employees on UserId = EmployeeCodeInDevice, so logs with no matching employee are
            ' not counted.
            command.CommandText = "select Distinct(UserId) as UserId from " & objDeviceLogs_Month_Year & " inner join Employees on " & objDeviceLogs_Month_Year & ".UserId=Employees.EmployeeCodeInDevice where IsApproved=-1 and  Logdate>=#" & FromDateTime & _
                                   "#  and LogDate<=#" & ToDateTime & "#  and CompanyId In(" & CompanyIds & ") "
            Dim GlobalDataSet As New DataSet
            MyFill(command, GlobalDataSet)
            ' The count is the number of distinct UserId rows returned.
            PresentEmployeeCount = GlobalDataSet.Tables(0).Rows.Count.ToString
        Catch ex As Exception
            ' The Integer 0 is converted to the string "0" on assignment.
            PresentEmployeeCount = 0
        Finally
            UnloadDB()
        End Try
        Return PresentEmployeeCount
    End Function
#End Region

End Class
End Namespace
