Imports System.Data.OleDb

Namespace Manage
    Partial Public Class EmployeeManagement
        Inherits DatabaseConnection

        ''' <summary>
        ''' Checks an employee before AddEmployee or UpdateEmployeeById writes it. Returns the first
        ''' message found, or "" when the employee may be saved. The duplicate checks leave out the
        ''' employee's own id, so an update may keep its codes; deleted employees do not count.
        ''' </summary>
        Public Shared Function ValidateEmployee(ByVal objEmployee As Data.Master.Employee) As String
            ' The checks run in order and the first failure is returned. A blank code is reported
            ' before its length is checked, and a trimmed code of up to 50 characters passes.
            If Trim(objEmployee.EmployeeCode) = "" Then Return "Please enter Employee Code."
            If Len(Trim(objEmployee.EmployeeCode)) > 50 Then Return "Please enter Employee Code with less than 50 characters."
            If Trim(objEmployee.EmployeeName) = "" Then Return "Please enter Employee Name."
            Try
                setupDB()
                ' OleDb binds ? placeholders by position, so the name given to AddWithValue plays
                ' no part in matching. A new employee with id 0 is compared against every active
                ' row.
                Dim cmd As New OleDbCommand("Select EmployeeId From Employees Where EmployeeCode= ? and EmployeeId <> " & objEmployee.EmployeeId & " and RecordStatus=1")
                cmd.Parameters.AddWithValue("@EmployeeCode", Trim(objEmployee.EmployeeCode))
                Dim dt As New DataTable
                ' Any row returned means another active employee already holds the code.
                MyTableFill(cmd, dt)
                If dt.Rows.Count > 0 Then Return "Employee Code already exists."
                ' A blank device code skips the device-code check. Returning inside Try still runs
                ' Finally, so UnloadDB is called.
                If Trim(objEmployee.DeviceCode) = "" Then Return ""
                cmd = New OleDbCommand("Select EmployeeId From Employees Where EmployeeCodeInDevice= ? and EmployeeId <> " & objEmployee.EmployeeId & " and RecordStatus=1")
                cmd.Parameters.AddWithValue("@EmployeeCodeInDevice", Trim(objEmployee.DeviceCode))
                dt = New DataTable
                MyTableFill(cmd, dt)
                If dt.Rows.Count > 0 Then Return "Employee Code in Device already exists."
            Catch ex As Exception
                ' A database error is returned as the message, so the caller treats it as a failed
                ' validation and does not save.
                Return ex.Message
            Finally
                UnloadDB()
            End Try
            ' Reached only when both duplicate checks find no row.
            Return ""
        End Function

        ''' <summary>
        ''' Checks the registration details before UpdateEmployeeRegistrationDetailsById writes them:
        ''' they belong to a saved employee, and a registration date, when given, is a date.
        ''' </summary>
        Public Shared Function ValidateEmployeeRegistrationDetails(ByVal objEmployee As Data.Master.Employee) As String
            If objEmployee.EmployeeId = 0 Then Return "Please Select Employee."
            ' IsDate parses with the current culture, so whether a given text is accepted depends
            ' on the machine's settings.
            If Trim(objEmployee.RegDate) <> "" AndAlso Not IsDate(objEmployee.RegDate) Then Return "Please enter valid Registration Date."
            Return ""
        End Function

        ''' <summary>
        ''' Fills objEmployee from the Employees row of its EmployeeId. Nothing changes when no row
        ''' has that id; failures come back in objError.Message.
        ''' </summary>
        Public Shared Sub GetEmployeeDetailsById(ByRef objEmployee As Data.Master.Employee, ByRef objError As Data.Common.ErrorObj)
            Try
                setupDB()
                ' The id is bound as a positional parameter, unlike the concatenated queries in
                ' the pay-details methods.
                Dim cmd As New OleDbCommand("select * from Employees where EmployeeId= ?")
                cmd.Parameters.AddWithValue("@EmployeeId", objEmployee.EmployeeId)
                Dim dt As New DataTable
                MyTableFill(cmd, dt)
                If dt.Rows.Count > 0 Then
                    Dim dr As DataRow = dt.Rows(0)
                    ' Text columns go through FieldText and integer columns through FieldNumber,
                    ' so NULLs become "" or 0 instead of failing the conversion.
                    objEmployee.EmployeeName = FieldText(dr, "EmployeeName")
                    objEmployee.EmployeeCode = FieldText(dr, "EmployeeCode")
                    objEmployee.StringCode = FieldText(dr, "StringCode")
                    objEmployee.NumericCode = FieldText(dr, "NumericCode")
                    objEmployee.Gender = FieldText(dr, "Gender")
                    objEmployee.CompanyId = FieldNumber(dr, "CompanyId")
                    objEmployee.DepartmentId = FieldNumber(dr, "DepartmentId")
                    objEmployee.CategoryId = FieldNumber(dr, "CategoryId")
                    objEmployee.Designation = FieldText(dr, "Designation")
                    objEmployee.EmployementType = FieldText(dr, "EmployementType")
                    objEmployee.Status = FieldText(dr, "Status")
                    ' A NULL date leaves the property as it was, so a reused object can keep a
                    ' date from an earlier employee.
                    If Not IsDBNull(dr("DOJ")) Then objEmployee.DOJ = CDate(dr("DOJ"))
                    If Not IsDBNull(dr("DOR")) Then objEmployee.DOR = CDate(dr("DOR"))
                    If Not IsDBNull(dr("DOC")) Then objEmployee.DOC = CDate(dr("DOC"))
                    If Not IsDBNull(dr("DOB")) Then objEmployee.DOB = CDate(dr("DOB"))
                    objEmployee.DeviceCode = FieldText(dr, "EmployeeCodeInDevice")
                    objEmployee.Location = FieldText(dr, "Location")
                    objEmployee.Grade = FieldText(dr, "Grade")
                    objEmployee.Team = FieldText(dr, "Team")
                    objEmployee.SubDepartment = FieldText(dr, "SubDepartment")
                    objEmployee.Division = FieldText(dr, "Division")
                    objEmployee.HolidayGroup = FieldNumber(dr, "HolidayGroup")
                    objEmployee.ShiftGroupId = FieldNumber(dr, "ShiftGroupId")
                    objEmployee.ShiftRosterId = FieldNumber(dr, "ShiftRosterId")
                    objEmployee.AadhaarNumber = FieldText(dr, "AadhaarNumber")
                    objEmployee.Privilege = FieldText(dr, "C7")
                    objEmployee.EmployeeRFIDNumber = FieldText(dr, "EmployeeRFIDNumber")
                    objEmployee.EmployeeDevicePassword = FieldText(dr, "EmployeeDevicePassword")
                    objEmployee.EmployeeDeviceGroup = FieldText(dr, "EmployeeDeviceGroup")
                    objEmployee.VerificationType = FieldText(dr, "VerificationType")
                    objEmployee.DeviceExpiryRule = FieldNumber(dr, "DeviceExpiryRule")
                    ' The expiry dates are stored on the object as yyyy-MM-dd text, not as Date
                    ' values.
                    If Not IsDBNull(dr("DeviceExpiryStartDate")) Then objEmployee.DeviceExpirySartDate = CDate(dr("DeviceExpiryStartDate")).ToString("yyyy-MM-dd")
                    If Not IsDBNull(dr("DeviceExpiryEndDate")) Then objEmployee.DeviceExpiryEndDate = CDate(dr("DeviceExpiryEndDate")).ToString("yyyy-MM-dd")
                    objEmployee.GeofenceId = FieldNumber(dr, "GeofenceId")
                    objEmployee.FatherName = FieldText(dr, "FatherName")
                    objEmployee.MotherName = FieldText(dr, "MotherName")
                    objEmployee.Email = FieldText(dr, "Email")
                    objEmployee.ContactNo = FieldText(dr, "ContactNo")
                    objEmployee.PlaceOfBirth = FieldText(dr, "PlaceOfBirth")
                    objEmployee.Nomenee1 = FieldText(dr, "Nomenee1")
                    objEmployee.Nomenee2 = FieldText(dr, "Nomenee2")
                    objEmployee.ResidentialAddress = FieldText(dr, "ResidentialAddress")
                    objEmployee.PermanentAddress = FieldText(dr, "PermanentAddress")
                    objEmployee.BloodGroup = FieldText(dr, "BloodGroup")
                    objEmployee.Remarks = FieldText(dr, "Remarks")
                    objEmployee.LoginName = FieldText(dr, "LoginName")
                    objEmployee.LoginPassword = FieldText(dr, "LoginPassword")
                    objEmployee.LastModifiedBy = FieldText(dr, "LastModifiedBy")
                    objEmployee.RecordStatus = FieldNumber(dr, "RecordStatus")
                    ' The photo is assigned as the raw column value and left unchanged when the
                    ' column is NULL.
                    If Not IsDBNull(dr("EmployeePhoto")) Then objEmployee.EmployeePic = dr("EmployeePhoto")
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub

        ''' <summary>Fills objEmployee from the employee whose code it carries (see GetEmployeeDetailsById).</summary>
        Public Shared Sub GetEmployeeDetailsByCode(ByRef objEmployee As Data.Master.Employee, ByRef objError As Data.Common.ErrorObj)
            ' getEmployeeIdbyEmployeeCode replaces objError and sets EmployeeId to 0 when no code
            ' matches. In that case the second query is skipped, the message stays "", and
            ' EmployeeId is the only field that has changed.
            getEmployeeIdbyEmployeeCode(objEmployee, objError)
            If objError.Message = "" AndAlso objEmployee.EmployeeId <> 0 Then GetEmployeeDetailsById(objEmployee, objError)
        End Sub

        ''' <summary>
        ''' Returns "" for a NULL column, otherwise the value converted to text.
        ''' </summary>
        Private Shared Function FieldText(ByVal dr As DataRow, ByVal strColumn As String) As String
            If IsDBNull(dr(strColumn)) Then Return ""
            Return CStr(dr(strColumn))
        End Function

        ''' <summary>
        ''' Returns 0 for NULL or empty text, otherwise CInt of the value; for example, "12" gives
        ''' 12. Text that is not a number throws, and the calling method reports it in
        ''' objError.Message.
        ''' </summary>
        Private Shared Function FieldNumber(ByVal dr As DataRow, ByVal strColumn As String) As Integer
            If IsDBNull(dr(strColumn)) OrElse CStr(dr(strColumn)) = "" Then Return 0
            Return CInt(dr(strColumn))
        End Function
    End Class
End Namespace
