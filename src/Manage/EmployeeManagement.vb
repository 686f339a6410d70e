Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Utilities

Namespace Manage
    Partial Public Class EmployeeManagement : Inherits DatabaseConnection



#Region "Transaction"

        ''' <summary>
        ''' Reads and writes rows of the Employees table through OLE DB commands built from an
        ''' Employee object: login lookup, device-code lookup, password change, insert, full update,
        ''' registration-detail update and photo update. Each method follows the same sequence:
        ''' setupDB opens the database, SQL text is built with single quotes doubled inside string
        ''' literals, MyTableFill or MyExecuteNonQuery runs it, and a Finally block calls
        ''' UnloadDB(False). Exceptions are caught inside each method and their message is copied
        ''' into the ErrorObj argument, so callers check its Message for non-empty text. Only the
        ''' photo updates use positional ? parameters; every other value is concatenated into the
        ''' SQL text.
        ''' </summary>
        Public Shared Sub GetEmployeeLoginDetails(ByRef ObjEmployee As Data.Master.Employee, ByRef objError As Data.Common.ErrorObj)
            Try
                ' A fresh ErrorObj replaces whatever the caller passed, so the Message starts
                ' empty for this lookup and for the department call at the end.
                objError = New Data.Common.ErrorObj
                Call setupDB()
                Dim cmd As New OleDbCommand
                Dim cmdLast As OleDbCommand
                ' A row matches only when name and password both match exactly, RecordStatus is 1
                ' and Status is 'Working'; a retired or inactive login finds no row and leaves
                ' ObjEmployee unfilled.
                cmd.CommandText = "select * from Employees where LoginName= '" & Replace(ObjEmployee.LoginName, "'", "''") & "' and LoginPassword= '" & Replace(ObjEmployee.LoginPassword, "'", "''") & "' and RecordStatus = 1 and Status='Working'"
                Dim dt As New DataTable
                MyTableFill(cmd, dt)
                ' Only the first matching row is read. When nothing matches, the fields keep the
                ' caller's values and the method still goes on to the department lookup below.
                If dt.Rows.Count > 0 Then
                    ObjEmployee.EmployeeId = dt.Rows(0)("EmployeeId")
                    ObjEmployee.EmployeeName = dt.Rows(0)("EmployeeName")
                    ObjEmployee.EmployeeCode = dt.Rows(0)("EmployeeCode")
                    ObjEmployee.CompanyId = dt.Rows(0)("CompanyId")
                    ObjEmployee.Designation = dt.Rows(0)("Designation")
                    ObjEmployee.Email = dt.Rows(0)("Email")
                    ObjEmployee.DepartmentId = dt.Rows(0)("DepartmentId")
                    ' The dates go through CStr then CDate, so a DBNull in DOJ, DOR or DOB throws
                    ' here; the outer Catch then records the message and
                    ' GetEmployeeDepartmentsList is not reached.
                    ObjEmployee.DOJ = CDate(CStr(dt.Rows(0)("DOJ")))
                    ObjEmployee.DOR = CDate(CStr(dt.Rows(0)("DOR")))
                    ObjEmployee.DOB = CDate(CStr(dt.Rows(0)("DOB")))
                    ObjEmployee.DeviceCode = dt.Rows(0)("EmployeeCodeInDevice")
                    ObjEmployee.EmployementType = (dt.Rows(0)("EmployementType"))
                    ObjEmployee.Status = (dt.Rows(0)("Status"))
                    ObjEmployee.LoginName = (dt.Rows(0)("LoginName"))
                    ObjEmployee.LoginPassword = (dt.Rows(0)("LoginPassword"))
                    ' Nullable columns get fixed defaults instead of DBNull: HolidayGroup becomes
                    ' -1, C1 becomes an empty string and IsRecieveNotification becomes 0.
                    If IsDBNull(dt.Rows(0)("HolidayGroup")) = True Or dt.Rows(0)("HolidayGroup") Is Nothing Then
                        ObjEmployee.HolidayGroup = -1
                    Else
                        ObjEmployee.HolidayGroup = (dt.Rows(0)("HolidayGroup"))
                    End If
                    If IsDBNull(dt.Rows(0)("C1")) = True Or dt.Rows(0)("C1") Is Nothing Then
                        ObjEmployee.C1 = ""
                    Else
                        ObjEmployee.C1 = (dt.Rows(0)("C1"))
                    End If
                    ObjEmployee.DeviceCode = dt.Rows(0)("EmployeeCodeInDevice")
                    If IsDBNull(dt.Rows(0)("IsRecieveNotification")) = True Or dt.Rows(0)("IsRecieveNotification") Is Nothing Then
                        ObjEmployee.IsRecieveNotification = 0
                    Else
                        ObjEmployee.IsRecieveNotification = (dt.Rows(0)("IsRecieveNotification"))
                    End If
                    ' The flag is read from the object the caller passed, not from the fetched
                    ' row. When it is 0, the stored password is overwritten with LoginNewPassword
                    ' and the row is marked MigrateToOtherCryptography=1, so a later login with
                    ' the same flag set to 1 skips this step.
                    If ObjEmployee.MigrateToOtherCryptography = 0 Then
                        ' A failure of this update is swallowed on purpose, so the login result
                        ' already copied into ObjEmployee is still returned without an error
                        ' message.
                        Try
                            cmdLast = New OleDbCommand("Update Employees set  LoginPassword='" & Replace(ObjEmployee.LoginNewPassword, "'", "''") & "',MigrateToOtherCryptography=1 where EmployeeId = " & ObjEmployee.EmployeeId)
                            MyExecuteNonQuery(cmdLast)
                        Catch ex As Exception

                        End Try
                    End If
                End If
                ' Runs with the same employee and error objects after both a match and a miss, so
                ' its own errors end up in the same Message.
                Call GetEmployeeDepartmentsList(ObjEmployee, objError)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try

        End Sub

        ''' <summary>
        ''' Maps the code stored on a device to the employee's EmployeeCode. If no row matches,
        ''' EmployeeCode keeps the value the caller passed in; if several match, the first row
        ''' returned wins.
        ''' </summary>
        Public Shared Sub GetEmployeeCodeByEmployeeDeviceCode(ByVal EmployeeDeviceCode As String, ByRef EmployeeCode As String, ByRef objError As Data.Common.ErrorObj)
            Try
                objError = New Data.Common.ErrorObj
                Call setupDB()
                Dim cmd As New OleDbCommand
                cmd.CommandText = "select EmployeeCode from Employees where EmployeeCodeInDevice= '" & Replace(EmployeeDeviceCode, "'", "''") & "'"
                Dim dt As New DataTable
                MyTableFill(cmd, dt)
                If dt.Rows.Count > 0 Then
                    EmployeeCode = dt.Rows(0)("EmployeeCode")
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try

        End Sub


        ''' <summary>
        ''' Unlike the two lookups, this does not create a new ErrorObj, so the caller must pass an
        ''' existing one for the Catch to write into. An EmployeeId with no row updates nothing and
        ''' reports no error.
        ''' </summary>
        Public Shared Sub ChangePassword(ByVal EmployeeId As Integer, ByVal Password As String, ByRef objError As Data.Common.ErrorObj)
            Try
                Call setupDB()
                Dim cmd As New OleDbCommand("Update Employees set LoginPassword='" & Replace(Password, "'", "''") & "' where EmployeeId=  " & EmployeeId & "")
                Call MyExecuteNonQuery(cmd)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try

        End Sub

        ''' <summary>
        ''' Inserts a new employee row, reads back its generated EmployeeId into objEmployee, and
        ''' then stores the photo if one is set.
        ''' </summary>
        Public Shared Sub AddEmployee(ByRef objEmployee As Data.Master.Employee, ByRef objErrorObj As Data.Common.ErrorObj)
            Try
                ' Validation runs before the database is opened; a non-empty message ends the call
                ' with no insert, and the Finally block still runs.
                objErrorObj.Message = ValidateEmployee(objEmployee)
                If objErrorObj.Message <> "" Then Exit Sub

                ' EmployeeCode is handed over together with StringCode and NumericCode, which are
                ' then written into their own columns of the insert.
                Call CommonFunctions.BreakStringIntoStringandNumber(objEmployee.EmployeeCode, objEmployee.StringCode, objEmployee.NumericCode)
                Call setupDB()
                ' These properties are rewritten on the caller's object itself, so after the call
                ' they hold the doubled-quote form. The insert below embeds them with no further
                ' Replace, so removing these lines would put raw quotes into the SQL. A Nothing
                ' value in any of them throws here and ends in the outer Catch.
                objEmployee.DeviceCode = objEmployee.DeviceCode.Replace("'", "''")
                objEmployee.Designation = objEmployee.Designation.Replace("'", "''")
                objEmployee.SubDepartment = objEmployee.SubDepartment.Replace("'", "''")
                objEmployee.Division = objEmployee.Division.Replace("'", "''")
                objEmployee.VerificationType = objEmployee.VerificationType.Replace("'", "''")
                objEmployee.Grade = objEmployee.Grade.Replace("'", "''")
                objEmployee.Team = objEmployee.Team.Replace("'", "''")
                objEmployee.Location = objEmployee.Location.Replace("'", "''")
                objEmployee.EmployementType = objEmployee.EmployementType.Replace("'", "''")

                objEmployee.AadhaarNumber = objEmployee.AadhaarNumber.Replace("'", "''")
                objEmployee.EmployeeRFIDNumber = objEmployee.EmployeeRFIDNumber.Replace("'", "''")
                Dim cmd As OleDbCommand
                Dim cmd1 As OleDbCommand

                Try

                    ' Text fields go in quoted, while NumericCode, HolidayGroup, ShiftGroupId,
                    ' ShiftRosterId and DeviceExpiryRule go in unquoted as numbers. Dates are
                    ' written as yyyy-MM-dd strings, so 5 March 2024 becomes '2024-03-05'.
                    ' Privilege is stored in the C7 column.
                    cmd = New OleDbCommand("Insert into Employees(EmployeeName,EmployeeCode,Gender,CompanyId,DepartmentId,Designation,CategoryId,EmployementType,Status,DOJ,DOR,DOC,EmployeeCodeInDevice,StringCode,NumericCode,Location,Grade,Team,HolidayGroup," &
                                           "ShiftGroupId,ShiftRosterId,LastModifiedBy,AadhaarNumber,C7,EmployeeRFIDNumber,DeviceExpiryRule,DeviceExpiryStartDate,DeviceExpiryEndDate,GeofenceId,SubDepartment,Division,VerificationType) values('" & Replace(Trim(objEmployee.EmployeeName), "'", "''") & "','" & Replace(Trim(objEmployee.EmployeeCode), "'", "''") & "','" & Replace(Trim(objEmployee.Gender), "'", "''") & "','" & objEmployee.CompanyId & "','" & objEmployee.DepartmentId & "','" & objEmployee.Designation & "','" & objEmployee.CategoryId & "','" & objEmployee.EmployementType & "','" & Replace(objEmployee.Status, "'", "''") & "','" & objEmployee.DOJ.ToString("yyyy-MM-dd") & "','" & objEmployee.DOR.ToString("yyyy-MM-dd") & "','" & objEmployee.DOC.ToString("yyyy-MM-dd") & "','" & Trim(objEmployee.DeviceCode) & "','" & Replace(objEmployee.StringCode, "'", "''") & "'," & objEmployee.NumericCode & " ,'" & objEmployee.Location & "','" & objEmployee.Grade & "','" & objEmployee.Team & "'," & objEmployee.HolidayGroup & "," & objEmployee.ShiftGroupId & "," & objEmployee.ShiftRosterId & ",'" & Replace(objEmployee.LastModifiedBy, "'", "''") & "','" & Trim(objEmployee.AadhaarNumber) & "','" & Replace(objEmployee.Privilege, "'", "''") & "','" & objEmployee.EmployeeRFIDNumber & "'," & objEmployee.DeviceExpiryRule & ",'" & Replace(objEmployee.DeviceExpirySartDate, "'", "''") & "','" & Replace(objEmployee.DeviceExpiryEndDate, "'", "''") & "','" & objEmployee.GeofenceId & "','" & objEmployee.SubDepartment & "','" & objEmployee.Division & "','" & objEmployee.VerificationType & "' )")
                    Call MyExecuteNonQuery(cmd)
                    ' The new id is taken as the highest EmployeeId among rows with this code. For
                    ' example, if rows with ids 4 and 9 both carry code E01, 9 is returned, which
                    ' after the insert above is the new row.
                    cmd1 = New OleDbCommand("Select max(EmployeeId) as EmployeeId From Employees where EmployeeCode='" & Replace(Trim(objEmployee.EmployeeCode), "'", "''") & "'")
                    Dim dt As New DataTable
                    Call MyTableFill(cmd1, dt)
                    If dt.Rows.Count > 0 Then
                        objEmployee.EmployeeId = dt.Rows(0)("EmployeeId")
                        ' The photo runs in its own Try, so a photo failure sets the message while
                        ' the inserted row and the EmployeeId already stored in objEmployee
                        ' remain.
                        Try
                            If Not objEmployee.EmployeePic Is Nothing Then
                                Dim cmdUpdatePhoto As New OleDbCommand
                                ' OLE DB binds ? placeholders by position, not by name, so the two
                                ' AddWithValue calls must stay in this order; the names given to
                                ' them are not matched against the SQL.
                                cmdUpdatePhoto.CommandText = "update Employees set EmployeePhoto=? where EmployeeId=?"
                                cmdUpdatePhoto.Parameters.AddWithValue("@Logo", objEmployee.EmployeePic)
                                cmdUpdatePhoto.Parameters.AddWithValue("@CompanyId", objEmployee.EmployeeId)
                                Call MyExecuteNonQuery(cmdUpdatePhoto)
                            End If
                        Catch ex As Exception
                            objErrorObj.Message = ex.Message
                        End Try
                    End If
                Catch ex As Exception
                    objErrorObj.Message = ex.Message
                End Try
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try

        End Sub

        ''' <summary>
        ''' Overwrites every editable column of the row with this EmployeeId from objEmployee, then
        ''' stores the photo if one is set. Although the object is passed ByVal, it is a reference,
        ''' so the quote doubling below still changes the caller's object.
        ''' </summary>
        Public Shared Sub UpdateEmployeeById(ByVal objEmployee As Data.Master.Employee, ByRef objErrorObj As Data.Common.ErrorObj)
            Try
                objErrorObj.Message = ValidateEmployee(objEmployee)
                If objErrorObj.Message <> "" Then Exit Sub

                ' The split of EmployeeCode is done again here so that StringCode and NumericCode
                ' follow any change to the code.
                Call CommonFunctions.BreakStringIntoStringandNumber(objEmployee.EmployeeCode, objEmployee.StringCode, objEmployee.NumericCode)
                Call setupDB()

                ' As in AddEmployee, these values are escaped in place and then used unescaped in
                ' the UPDATE text, so the two steps must stay together.
                objEmployee.DeviceCode = objEmployee.DeviceCode.Replace("'", "''")
                objEmployee.Designation = objEmployee.Designation.Replace("'", "''")
                objEmployee.SubDepartment = objEmployee.SubDepartment.Replace("'", "''")
                objEmployee.Division = objEmployee.Division.Replace("'", "''")
                objEmployee.VerificationType = objEmployee.VerificationType.Replace("'", "''")
                objEmployee.Grade = objEmployee.Grade.Replace("'", "''")
                objEmployee.Team = objEmployee.Team.Replace("'", "''")
                objEmployee.Location = objEmployee.Location.Replace("'", "''")
                objEmployee.EmployementType = objEmployee.EmployementType.Replace("'", "''")


                objEmployee.AadhaarNumber = objEmployee.AadhaarNumber.Replace("'", "''")
                objEmployee.EmployeeRFIDNumber = objEmployee.EmployeeRFIDNumber.Replace("'", "''")


                ' An EmployeeId with no matching row updates nothing and sets no error. The column
                ' list mirrors the insert in AddEmployee, so a new column usually has to be added
                ' in both.
                Dim cmd As New OleDbCommand("Update Employees set StringCode='" & Replace(objEmployee.StringCode, "'", "''") & "', NumericCode=" & objEmployee.NumericCode & ",   EmployeeName='" & Replace(Trim(objEmployee.EmployeeName), "'", "''") & "',EmployeeCode='" & Replace(Trim(objEmployee.EmployeeCode), "'", "''") & "',Gender='" & Replace(objEmployee.Gender, "'", "''") & "',CompanyId='" & objEmployee.CompanyId & "',DepartmentId='" & objEmployee.DepartmentId & "', Designation='" & objEmployee.Designation & "',CategoryId='" & objEmployee.CategoryId & "',Status='" & Replace(objEmployee.Status, "'", "''") & "',EmployementType='" & objEmployee.EmployementType & "',DOJ='" & objEmployee.DOJ.ToString("yyyy-MM-dd") & "',DOR='" & objEmployee.DOR.ToString("yyyy-MM-dd") & "',DOC='" & objEmployee.DOC.ToString("yyyy-MM-dd") & "',EmployeeCodeInDevice='" & Trim(objEmployee.DeviceCode) & "',Location='" & objEmployee.Location & "' ,Grade='" & objEmployee.Grade & "' ,Team='" & objEmployee.Team & "',HolidayGroup=" & objEmployee.HolidayGroup & " ,ShiftGroupId=" & objEmployee.ShiftGroupId & " ,ShiftRosterId=" & objEmployee.ShiftRosterId & " ,LastModifiedBy='" & Replace(objEmployee.LastModifiedBy, "'", "''") & "',AadhaarNumber='" & objEmployee.AadhaarNumber & "',EmployeeRFIDNumber='" & objEmployee.EmployeeRFIDNumber & "',DeviceExpiryRule=" & objEmployee.DeviceExpiryRule & ",DeviceExpiryStartDate='" & Replace(objEmployee.DeviceExpirySartDate, "'", "''") & "',DeviceExpiryEndDate='" & Replace(objEmployee.DeviceExpiryEndDate, "'", "''") & "',GeofenceId='" & objEmployee.GeofenceId & "',SubDepartment='" & objEmployee.SubDepartment & "',Division='" & objEmployee.Division & "',VerificationType='" & objEmployee.VerificationType & "'  where EmployeeId=" & objEmployee.EmployeeId & "")
                Call MyExecuteNonQuery(cmd)

                ' A photo failure here only sets the message; the column update above has already
                ' been run.
                Try
                    If Not objEmployee.EmployeePic Is Nothing Then
                        Dim cmdUpdatePhoto As New OleDbCommand
                        cmdUpdatePhoto.CommandText = "update Employees set EmployeePhoto=? where EmployeeId=?"
                        cmdUpdatePhoto.Parameters.AddWithValue("@Logo", objEmployee.EmployeePic)
                        cmdUpdatePhoto.Parameters.AddWithValue("@CompanyId", objEmployee.EmployeeId)
                        Call MyExecuteNonQuery(cmdUpdatePhoto)
                    End If
                Catch ex As Exception
                    objErrorObj.Message = ex.Message
                End Try

            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try

        End Sub

        ''' <summary>
        ''' Writes only the registration columns (Reg...) of the row with this EmployeeId. It uses
        ''' its own validation, and every value is escaped inline, so the caller's object is left
        ''' unchanged.
        ''' </summary>
        Public Shared Sub UpdateEmployeeRegistrationDetailsById(ByVal objEmployee As Data.Master.Employee, ByRef objErrorObj As Data.Common.ErrorObj)
            Try
                objErrorObj.Message = ValidateEmployeeRegistrationDetails(objEmployee)
                If objErrorObj.Message <> "" Then Exit Sub
                Call setupDB()

                ' RegDate is passed as text through Replace like the other fields, so it is stored
                ' in whatever string form the object holds rather than formatted here.
                Dim cmd As New OleDbCommand("Update Employees set RegAadhaar='" & Replace(objEmployee.RegAadhaar, "'", "''") & "', RegCategory='" & Replace(objEmployee.RegCategory, "'", "''") & "', RegPosition='" & Replace(objEmployee.RegPosition, "'", "''") & "', RegDepartment='" & Replace(objEmployee.RegDepartment, "'", "''") & "', RegPosting='" & Replace(objEmployee.RegPosting, "'", "''") & "', RegDate='" & Replace(objEmployee.RegDate, "'", "''") & "', RegLocation='" & Replace(objEmployee.RegLocation, "'", "''") & "', RegOfficerName='" & Replace(objEmployee.RegOfficerName, "'", "''") & "', RegOdfficerDesignation='" & Replace(objEmployee.RegOdfficerDesignation, "'", "''") & "', RegPersonalName1='" & Replace(objEmployee.RegPersonalName1, "'", "''") & "', RegPersonalDesignation1='" & Replace(objEmployee.RegPersonalDesignation1, "'", "''") & "', RegPersonalDepartment1='" & Replace(objEmployee.RegPersonalDepartment1, "'", "''") & "', RegPersonalOrganization1='" & Replace(objEmployee.RegPersonalOrganization1, "'", "''") & "', RegPersonalName2='" & Replace(objEmployee.RegPersonalName2, "'", "''") & "', RegPersonalDesignation2='" & Replace(objEmployee.RegPersonalDesignation2, "'", "''") & "', RegPersonalDepartment2='" & Replace(objEmployee.RegPersonalDepartment2, "'", "''") & "', RegPersonalOrganization2='" & Replace(objEmployee.RegPersonalOrganization2, "'", "''") & "', RegPersonalName3='" & Replace(objEmployee.RegPersonalName3, "'", "''") & "', RegPersonalDesignation3='" & Replace(objEmployee.RegPersonalDesignation3, "'", "''") & "', RegPersonalDepartment3='" & Replace(objEmployee.RegPersonalDepartment3, "'", "''") & "', RegPersonalOrganization3='" & Replace(objEmployee.RegPersonalOrganization3, "'", "''") & "', RegPersonalName4='" & Replace(objEmployee.RegPersonalName4, "'", "''") & "', RegPersonalDesignation4='" & Replace(objEmployee.RegPersonalDesignation4, "'", "''") & "', RegPersonalDepartment4='" & Replace(objEmployee.RegPersonalDepartment4, "'", "''") & "', RegPersonalOrganization4='" & Replace(objEmployee.RegPersonalOrganization4, "'", "''") & "' where EmployeeId=" & objEmployee.EmployeeId)
                Call MyExecuteNonQuery(cmd)
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try

        End Sub

        ''' <summary>
        ''' Sets or clears the photo of an existing row. No validation runs and the ErrorObj is not
        ''' recreated, so the caller must supply one. An EmployeeId of 0 or less does nothing in
        ''' either branch.
        ''' </summary>
        Public Shared Sub UpdateEmployeePhoto(ByRef objEmployee As Data.Master.Employee, ByRef objError As Data.Common.ErrorObj)
            Try
                Call setupDB()
                If Not objEmployee.EmployeePic Is Nothing Then
                    If objEmployee.EmployeeId > 0 Then
                        Dim cmd As New OleDbCommand
                        cmd.CommandText = "update Employees set EmployeePhoto=? where EmployeeId=?"
                        cmd.Parameters.AddWithValue("@EmployeePhoto", objEmployee.EmployeePic)
                        cmd.Parameters.AddWithValue("@EmployeeId", objEmployee.EmployeeId)
                        Call MyExecuteNonQuery(cmd)
                    End If
                Else
                    If objEmployee.EmployeeId > 0 Then
                        If DBTypeCode <> "319" Then
                            Dim cmd As New OleDbCommand
                            cmd.CommandText = "update Employees set EmployeePhoto=? where EmployeeId=?"
                            ' With no picture, the column is set to NULL. The parameter is
                            ' declared as LongVarBinary because DBNull.Value carries no type of
                            ' its own from which a binary type could be inferred.
                            cmd.Parameters.Add("@EmployeePhoto", OleDbType.LongVarBinary).Value = DBNull.Value
                            cmd.Parameters.AddWithValue("@EmployeeId", objEmployee.EmployeeId)
                            Call MyExecuteNonQuery(cmd)
                        Else
                            ' When DBTypeCode is "319" the photo is left as it is, and this text
                            ' is placed in Message without any exception, so callers that treat
                            ' any non-empty Message as a failure will see it as one.
                            objError.Message = "Employee photo updated Successfully.But can't clear logo."
                        End If
                    End If
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

#End Region


    End Class

End Namespace
