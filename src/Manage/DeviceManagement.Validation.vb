' Shared helpers on DeviceManagement check device and parallel-database settings, and look up
' employee names, fingerprints, card numbers and details in the Employees and EmployeesBio tables.
' The validators return an empty string on success or the first failing message, so callers test
' for "" and show the text. Most database methods open a connection with setupDB, fill a DataTable
' through MyTableFill and release it in a Finally with UnloadDB, so each call stands alone. The
' lookup subs report failures through the ErrorObj passed ByRef instead of throwing.
' GetEmployeeIdByEmployeeDeviceCode does neither and lets exceptions reach its caller.
Imports System.Data.OleDb


Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.General
Imports eTimeTrackLiteLibrary.Utilities

Namespace Manage
    Partial Public Class DeviceManagement
        Inherits DatabaseConnection

        ''' <summary>
        ''' Checks run in a fixed order and the first blank field decides the message. When parallel
        ''' download is off, it returns "" at once and no other field is looked at. Example:
        ''' DatabaseType "My Sql", ServerName "srv", DatabaseName "  " gives "Please Enter Database
        ''' Name." because Trim reduces the name to "".
        ''' </summary>
        Public Shared Function ValidateParallelDatabaseDetails(ByVal objParallelDatabaseDetails As eTimeTrackLiteLibrary.Data.Master.ParallelDatabaseDetails) As String
            If Not objParallelDatabaseDetails.IsParallelDatabaseDowload Then
                Return ""
            End If

            If Trim(objParallelDatabaseDetails.DatabaseType) = "" Then
                Return "Please Select Database Type."
            End If

            If Trim(objParallelDatabaseDetails.ServerName) = "" Then
                Return "Please Enter Server Name."
            End If

            If objParallelDatabaseDetails.DatabaseType = "MS SQL Server" Or _
                objParallelDatabaseDetails.DatabaseType = "My Sql" Then

                If Trim(objParallelDatabaseDetails.DatabaseName) = "" Then
                    Return "Please Enter Database Name."
                End If


            End If

            If Trim(objParallelDatabaseDetails.TableName) = "" Then
                Return "Please Enter Table Name."
            End If

            ' Each reserved field is checked only when its flag is set, and then it needs both a
            ' column name and a default value, with the name tested first.
            If objParallelDatabaseDetails.IsReservedField1 Then

                If Trim(objParallelDatabaseDetails.ReservedField1) = "" Then
                    Return "Please Enter ReservedField1 Name."
                End If

                If Trim(objParallelDatabaseDetails.ReservedField1Value) = "" Then
                    Return "Please Enter ReservedField1 Default Value."
                End If

            End If

            If objParallelDatabaseDetails.IsReservedField2 Then

                If Trim(objParallelDatabaseDetails.ReservedField2) = "" Then
                    Return "Please Enter ReservedField2 Name."
                End If

                If Trim(objParallelDatabaseDetails.ReservedField2Value) = "" Then
                    Return "Please Enter ReservedField2 value."
                End If

            End If

            Return ""

        End Function


        ''' <summary>
        ''' Checks run in order and stop at the first failure. A blank serial number is accepted
        ''' only for the short name "Mobile", and then every check in the Else branch is skipped and
        ''' only the TimeZone conversion runs. Otherwise the text checks come first, then the
        ''' connection settings, and then the database duplicate checks.
        ''' </summary>
        Public Shared Function ValidateDevice(ByVal objDevice As eTimeTrackLiteLibrary.Data.Master.Device) As String

            If Trim(objDevice.DeviceFName) = "" Then
                Return "Please Enter Device Full Name."
            End If

            ' Len counts the untrimmed text, so trailing spaces count toward the limit, and a name
            ' of exactly 250 characters passes.
            If Len(objDevice.DeviceFName) > 250 Then
                Return "Please Enter Device Full Name with less than 250 characters."
            End If

            If Trim(objDevice.DeviceSName) = "" Then
                Return "Please Enter Short Name."
            End If

            If Len(objDevice.DeviceSName) > 50 Then
                Return "Please Enter Short Name with less than 50 characters."
            End If

            ' The comparison with "Mobile" is exact and case-sensitive under the default Option
            ' Compare Binary, so "mobile" with a blank serial is rejected.
            If Trim(objDevice.SerialNumber) = "" Then
                If objDevice.DeviceSName <> "Mobile" Then
                    Return "Please Enter Device Serial Number."
                End If
            Else

                ' A True result from CheckSpecialCharacters rejects the value. All three fields
                ' share the same message, so it does not say which field failed.
                If eTimeTrackLiteLibrary.Utilities.CommonFunctions.CheckSpecialCharacters(objDevice.DeviceFName) Then
                    Return "Special characters are not allowed. [  ] ' ! @ % # + = - : ( ) / ,"
                End If

                If eTimeTrackLiteLibrary.Utilities.CommonFunctions.CheckSpecialCharacters(objDevice.DeviceSName) Then
                    Return "Special characters are not allowed. [  ] ' ! @ % # + = - : ( ) / ,"
                End If

                If eTimeTrackLiteLibrary.Utilities.CommonFunctions.CheckSpecialCharacters(objDevice.SerialNumber) Then
                    Return "Special characters are not allowed. [  ] ' ! @ % # + = - : ( ) / ,"
                End If

                ' An IP address is required only when ConnectionType is exactly "Tcp/IP". Other
                ' connection types may leave it blank.
                If Trim(objDevice.IpAddress) = "" And objDevice.ConnectionType = "Tcp/IP" Then
                    Return "Please Enter Device Ip Address."
                End If

                If eTimeTrackLiteLibrary.Utilities.CommonFunctions.ValidateInteger(objDevice.CommKey) = False Then
                    Return "Please Enter Comm Key as a numeric value."
                End If

                If Len(objDevice.DeviceLocation) > 50 Then
                    Return "Please Enter Device Location with less than 50 characters."
                End If

                ' With a serial number present, the short name "Mobile" is accepted only when
                ' TimeZone contains both "+" and "-". An accepted Mobile device skips the three
                ' duplicate checks.
                If objDevice.DeviceSName = "Mobile" Then
                    If (objDevice.TimeZone.Contains("+") And objDevice.TimeZone.Contains("-")) = False Then
                        Return "Device short name cannot be mobile."
                    End If
                Else
                    ' Each duplicate check is called a second time to get its message, so a
                    ' failing check opens the database twice. The order is full name, short name,
                    ' then serial number. A database error inside a check comes back as the
                    ' exception text and is returned like a validation message.
                    If ValidateDeviceFullName(objDevice.DeviceId, objDevice.DeviceFName) <> "" Then
                        Return ValidateDeviceFullName(objDevice.DeviceId, objDevice.DeviceFName)
                    End If
                    If ValidateDeviceShortName(objDevice.DeviceId, objDevice.DeviceSName) <> "" Then
                        Return ValidateDeviceShortName(objDevice.DeviceId, objDevice.DeviceSName)
                    End If
                    If ValidateDeviceSerialNumber(objDevice.DeviceId, objDevice.SerialNumber) <> "" Then
                        Return ValidateDeviceSerialNumber(objDevice.DeviceId, objDevice.SerialNumber)
                    End If
                End If

            End If

            ' The implicit String-to-Integer conversion only tests the value, and the result is
            ' discarded. Any exception, such as one from non-numeric text, gives the timezone
            ' message.
            Try

                Dim iTimeZone As Integer = objDevice.TimeZone
            Catch ex As Exception
                Return "Invalid TimneZone."
            End Try

            Return ""

        End Function

        ''' <summary>
        ''' Looks for any other device with the same short name. Excluding the given DeviceId lets
        ''' an edited device keep its own name. Quotes are doubled to fit the SQL literal. An
        ''' exception returns its message, so the caller still gets a non-empty string, and the
        ''' Finally runs UnloadDB on every return path.
        ''' </summary>
        Public Shared Function ValidateDeviceShortName(ByVal DeviceId As Integer, ByVal DeviceShortName As String) As String
            Try

                setupDB()

                Dim cmd As New OleDbCommand("Select DeviceId From Devices " & _
                                " Where DeviceSName=  '" & DeviceShortName.Replace("'", "''") & "' " & _
                                " and DeviceId <> " & DeviceId)
                Dim dt As New DataTable
                MyTableFill(cmd, dt)
                If dt.Rows.Count > 0 Then
                    Return "Device Short Name is Already Exists"
                End If
            Catch ex As Exception
                Return ex.Message
            Finally
                UnloadDB()
            End Try
            Return ""

        End Function

        ''' <summary>
        ''' Same query pattern and return rules as ValidateDeviceShortName, applied to SerialNumber.
        ''' </summary>
        Public Shared Function ValidateDeviceSerialNumber(ByVal DeviceId As Integer, ByVal SerialNumber As String) As String
            Try

                setupDB()

                Dim cmd As New OleDbCommand("Select DeviceId From Devices " & _
                                " Where SerialNumber=  '" & SerialNumber.Replace("'", "''") & "' " & _
                                " and DeviceId <> " & DeviceId)
                Dim dt As New DataTable
                MyTableFill(cmd, dt)
                If dt.Rows.Count > 0 Then
                    Return "Device Serial Number is Already Exists"
                End If
            Catch ex As Exception
                Return ex.Message
            Finally
                UnloadDB()
            End Try
            Return ""

        End Function

        ''' <summary>
        ''' Same query pattern and return rules as ValidateDeviceShortName, applied to DeviceFName.
        ''' </summary>
        Public Shared Function ValidateDeviceFullName(ByVal DeviceId As Integer, ByVal DeviceFullName As String) As String
            Try

                setupDB()

                Dim cmd As New OleDbCommand("Select DeviceId From Devices " & _
                                " Where DeviceFName=  '" & DeviceFullName.Replace("'", "''") & "' " & _
                                " and DeviceId <> " & DeviceId)
                Dim dt As New DataTable
                MyTableFill(cmd, dt)
                If dt.Rows.Count > 0 Then
                    Return "Device Full Name is Already Exists"
                End If
            Catch ex As Exception
                Return ex.Message
            Finally
                UnloadDB()
            End Try
            Return ""

        End Function
        ''' <summary>
        ''' EmpName is left unchanged when no employee has this device code. If several do, the
        ''' first row wins. objError must already exist, because the Catch writes to its Message
        ''' directly.
        ''' </summary>
        Public Shared Sub GetEmpNameByEmpDeviceCode(ByVal EmpDeviceCode As String, ByRef EmpName As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
            Try
                setupDB()
                Dim cmd As New OleDbCommand
                cmd.CommandText = "select EmployeeName from Employees where EmployeeCodeInDevice= '" & Replace(EmpDeviceCode, "'", "''") & "'"
                Dim dt As New DataTable
                MyTableFill(cmd, dt)
                If dt.Rows.Count > 0 Then
                    EmpName = dt.Rows(0)("EmployeeName")
                End If

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(True)
            End Try
        End Sub

        ''' <summary>
        ''' The ValidateEmpCode result overwrites objError.Message, so a valid code also replaces
        ''' any earlier message. An invalid code returns before any connection is opened.
        ''' </summary>
        Public Shared Sub GetEmpNameByEmpCode(ByVal EmpCode As String, ByRef EmpName As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
            objError.Message = ValidateEmpCode(EmpCode)
            If objError.Message <> "" Then
                Exit Sub
            End If
            Try
                setupDB()
                Dim cmd As New OleDbCommand
                cmd.CommandType = CommandType.Text
                cmd.CommandText = "select EmployeeName from Employees where EmployeeCode= '" & Replace(EmpCode, "'", "''") & "'"
                Dim dt As New DataTable
                MyTableFill(cmd, dt)
                If dt.Rows.Count > 0 Then
                    EmpName = dt.Rows(0)("EmployeeName")
                End If

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(True)
            End Try
        End Sub

        ''' <summary>
        ''' Makes two queries: first the EmployeeId for the device code, then fingerprint rows of
        ''' the given BioVersion for that id. When no employee matches, EmployeeId stays 0 and the
        ''' second query still runs with 0.
        ''' </summary>
        Public Shared Sub GetEmpFPByEmpDeviceCode(ByVal EmpDeviceCode As String, ByRef FP As String, ByRef FPID As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj, ByVal BioVersion As String)
            Dim EmployeeId As Integer
            Try

                setupDB()

                Dim cmd As New OleDbCommand("Select EmployeeId  From Employees where  EmployeeCodeInDevice='" & Replace(EmpDeviceCode, "'", "''") & "'")
                Dim dt As New DataTable
                MyTableFill(cmd, dt)
                If dt.Rows.Count > 0 Then
                    EmployeeId = dt.Rows(0)("EmployeeId")
                End If

                Dim cmd2 As New OleDbCommand("select Bio,BioId from EmployeesBio where EmployeeId= " & EmployeeId & " and BioType='FingerPrint' and BioVersion='" & Replace(BioVersion, "'", "''") & "'")
                Dim dt2 As New DataTable
                MyTableFill(cmd2, dt2)
                ' Each template and id is appended with a trailing comma to whatever FP and FPID
                ' already hold, so callers pass empty strings. Example: BioIds 3 and 7 give FPID
                ' "3,7,".
                For iCount As Integer = 0 To dt2.Rows.Count - 1 Step 1
                    FP = FP + dt2.Rows(iCount)("Bio") + ","
                    FPID = FPID & dt2.Rows(iCount)("BioId") & ","
                Next

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(True)
            End Try
        End Sub
        ''' <summary>
        ''' Looks the employee up by EmployeeId, not by device code. A null column makes the String
        ''' assignment throw, and that error is reported through objError.
        ''' </summary>
        Public Shared Sub GetEmpRFIDAndGroupByEmpId(ByVal EmpId As Integer, ByRef EmpRFID As String, _
        ByRef EmpGroup As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)

            Try
                setupDB()
                Dim cmd As New OleDbCommand
                cmd.CommandText = "SELECT EmployeeRFIDNumber,EmployeeDeviceGroup from Employees where EmployeeId= " & EmpId
                Dim dt As New DataTable
                MyTableFill(cmd, dt)
                If dt.Rows.Count > 0 Then
                    EmpRFID = dt.Rows(0)("EmployeeRFIDNumber")
                    EmpGroup = dt.Rows(0)("EmployeeDeviceGroup")

                End If

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(True)
            End Try
        End Sub

        ''' <summary>
        ''' Inner joins drop employees whose company or department row is missing, so such an
        ''' employee leaves objEmployee unchanged. Only the first row is copied.
        ''' </summary>
        Public Shared Sub GetEmpDetailsByEmpDeviceCode(ByVal EmpDeviceCode As String, ByRef objEmployee As eTimeTrackLiteLibrary.Data.Master.Employee, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)

            Try
                setupDB()
                Dim cmd As New OleDbCommand
                cmd.CommandText = "SELECT Employees.EmployeeName, Companies.CompanySName, Departments.DepartmentSname, Employees.Designation, Employees.Status FROM (Employees INNER JOIN Companies ON Employees.CompanyId = Companies.CompanyId) INNER JOIN Departments ON  Employees.DepartmentId = Departments.DepartmentId where EmployeeCodeInDevice= '" & Replace(EmpDeviceCode, "'", "''") & "'"
                Dim dt As New DataTable
                MyTableFill(cmd, dt)
                If dt.Rows.Count > 0 Then
                    objEmployee.EmployeeName = dt.Rows(0)("EmployeeName")
                    objEmployee.CompanySName = dt.Rows(0)("CompanySName")
                    objEmployee.DepartmentSName = dt.Rows(0)("DepartmentSname")
                    objEmployee.Designation = dt.Rows(0)("Designation")
                    objEmployee.Status = dt.Rows(0)("Status")
                End If

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(True)
            End Try
        End Sub

        ''' <summary>
        ''' Despite the method name, it filters on EmployeeCodeInDevice. The join with EmployeesBio
        ''' means an employee with no bio rows returns nothing. When a row is found, Privilege is
        ''' always set to "Normal User".
        ''' </summary>
        Public Shared Sub GetEmpDetailsByEmpCode(ByVal EmpDeviceCode As String, ByRef objDeviceUser As eTimeTrackLiteLibrary.Data.Master.DeviceUser, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)

            Try
                setupDB()
                Dim cmd As New OleDbCommand
                cmd.CommandText = "SELECT Employees.EmployeeCodeInDevice, Employees.EmployeeName, EmployeesBio.BioId, EmployeesBio.Bio FROM Employees INNER JOIN EmployeesBio ON Employees.EmployeeId = EmployeesBio.EmployeeId where EmployeeCodeInDevice= '" & Replace(EmpDeviceCode, "'", "''") & "'"
                Dim dt As New DataTable
                MyTableFill(cmd, dt)
                If dt.Rows.Count > 0 Then
                    objDeviceUser.UserName = dt.Rows(0)("EmployeeName")
                    objDeviceUser.UserPin = dt.Rows(0)("EmployeeCodeInDevice")
                    objDeviceUser.Privilege = "Normal User"
                End If

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(True)
            End Try
        End Sub

        ''' <summary>
        ''' Removes every FingerPrint row for the employee and keeps other BioType rows. On failure,
        ''' the Catch assigns a new ErrorObj, so the caller may pass Nothing and any object it
        ''' passed is replaced.
        ''' </summary>
        Public Shared Sub DeleteEmployeeFpByEmployeeId(ByVal EmployeeId As Integer, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
            Try

                setupDB()

                Dim cmd As New OleDbCommand("Delete From EmployeesBio where EmployeeId= " & EmployeeId & " and BioType= 'FingerPrint'")
                MyExecuteNonQuery(cmd)

            Catch ex As Exception
                objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try


        End Sub

        ''' <summary>
        ''' No Try, setupDB or UnloadDB here, so database errors reach the caller. The row is found
        ''' by the device code alone, and EmployeeId is unchanged when nothing matches.
        ''' </summary>
        Public Shared Sub GetEmployeeIdByEmployeeDeviceCode(ByVal EmployeeDeviceCode As String, ByRef EmployeeId As Integer)
            ' If several employees share the device code, only the first row's EmployeeId is used.
            Dim cmd As New OleDbCommand("Select EmployeeId  From Employees where EmployeeCodeInDevice='" & Replace(EmployeeDeviceCode, "'", "''") & "'")
            Dim dt As New DataTable
            MyTableFill(cmd, dt)
            If dt.Rows.Count > 0 Then
                EmployeeId = dt.Rows(0)("EmployeeId")
            End If
        End Sub

    End Class
End Namespace
