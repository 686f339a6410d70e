' Stores device records, device status history and employee credentials and biometric templates
' through OleDb commands against the Employees, EmployeesBio, Devices and DevicesStatus tables.
' Each public method opens the connection with setupDB, runs its statements through
' MyExecuteNonQuery or MyTableFill, and copies any exception message into the caller's ErrorObj
' instead of throwing; most also close the connection with UnloadDB in Finally. Biometric saves
' either delete then insert, or select then update or insert. Either way the row is keyed by
' employee, bio type, version and bio id, so saving again replaces a template rather than
' duplicating it. String values pass through TextOrEmpty before being bound as positional "?"
' parameters, whose order must match the placeholders in each SQL text.
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.DataBaseUtilities

Imports eTimeTrackLiteLibrary.Data.Master


Imports eTimeTrackLiteLibrary.Data.Common

Namespace Manage
Partial Public Class DeviceManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Returns an empty string for Nothing and the value unchanged otherwise, so every string bound
    ''' through it carries a real string rather than a null reference.
    ''' </summary>
    Private Shared Function TextOrEmpty(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Return value
    End Function

    ''' <summary>
    ''' Password and card are written only when they are neither "" nor "0", and group only when it
    ''' is not 0. Each fingerprint in arrFP is then replaced under the bio id at the same index of
    ''' arrFPID, so arrFPID needs at least as many elements as arrFP. A non-empty Face replaces all
    ''' face rows for BioVer with a single row. A failure outside the inner Try blocks stops the
    ''' method, and statements already run stay applied.
    ''' </summary>
    Public Shared Sub SaveEmployeeBio(ByVal EmployeeId As Integer, ByVal Password As String, ByVal Card As String, ByVal Group As Integer, ByVal arrFP As ArrayList, ByVal Face As String, ByVal BioVer As String, ByRef objErrorObj As ErrorObj, ByVal arrFPID As ArrayList, ByVal FaceBioId As String, Optional ByVal FromSensorId As Integer = -1)
        Try
            Dim strCommand As OleDbCommand

            Dim FPId As Integer

            Call setupDB()
            ' VB string comparison treats Nothing as "", so Nothing, "" and "0" all leave the
            ' stored password untouched; for example, Password "0" skips this update.
            If Password <> "" And Password <> "0" Then
                strCommand = New OleDbCommand("Update Employees set EmployeeDevicePassword=? where EmployeeId=" & EmployeeId)
                strCommand.Parameters.AddWithValue("?", TextOrEmpty(Password))
                MyExecuteNonQuery(strCommand)
            End If
            If Card <> "" And Card <> "0" Then
                strCommand = New OleDbCommand("Update Employees set EmployeeRFIDNumber=? where EmployeeId=" & EmployeeId)
                strCommand.Parameters.AddWithValue("?", TextOrEmpty(Card))
                MyExecuteNonQuery(strCommand)
            End If
            ' The group number is concatenated into the SQL as a quoted literal rather than bound
            ' as a parameter.
            If Group <> 0 Then
                strCommand = New OleDbCommand("Update Employees set EmployeeDeviceGroup='" & Group & "' where EmployeeId=" & EmployeeId)
                MyExecuteNonQuery(strCommand)
            End If

            Dim i As Integer
            If arrFP.Count > 0 Then
                i = 0
                FPId = FromSensorId
                While (i < arrFP.Count)
                    If FromSensorId = -1 Then
                        FPId = i
                    End If
                    ' The bio id is read from the parallel arrFPID list, so for example arrFP(2)
                    ' is stored under BioId arrFPID(2).
                    FPId = arrFPID(i)

                    ' Deleting the matching row first means the insert below replaces an existing
                    ' template instead of adding a second row with the same id and version.
                    strCommand = New OleDbCommand("Delete from EmployeesBio where EmployeeId=" & EmployeeId & " and BioType='Fingerprint' and BioVersion=? and BioId=" & FPId)
                    strCommand.Parameters.AddWithValue("?", TextOrEmpty(BioVer))
                    MyExecuteNonQuery(strCommand)

                    Dim strCommand1 As OleDbCommand
                    strCommand1 = New OleDbCommand("Insert into EmployeesBio(EmployeeId,BioType,BioVersion,BioId,Bio) values(" & EmployeeId & ",'Fingerprint',?," & FPId & ",?)")
                    strCommand1.Parameters.AddWithValue("?", TextOrEmpty(BioVer))
                    strCommand1.Parameters.AddWithValue("?", TextOrEmpty(CStr(arrFP(i))))
                    ' An insert failure is swallowed here, so the loop moves on to the next
                    ' fingerprint and nothing is reported in objErrorObj; the delete above has
                    ' already run.
                    Try
                        MyExecuteNonQuery(strCommand1)
                    Catch ex As Exception

                    End Try
                    i = i + 1
                    ' When a sensor id is supplied, the loop stops after its first pass, so only
                    ' arrFP(0) is saved.
                    If FromSensorId <> -1 Then
                        Exit While
                    End If

                End While
            End If
            If Face <> "" Then

                ' All face rows for this employee and version are removed whatever their BioId,
                ' leaving at most the one row inserted below.
                strCommand = New OleDbCommand("Delete  from EmployeesBio where EmployeeId=" & EmployeeId & " and BioType='Face' and BioVersion=?")
                strCommand.Parameters.AddWithValue("?", TextOrEmpty(BioVer))
                MyExecuteNonQuery(strCommand)
                Dim strCommand1 As OleDbCommand
                strCommand1 = New OleDbCommand("Insert into EmployeesBio(EmployeeId,BioType,BioVersion,BioId,Bio) values(" & EmployeeId & ",'Face',?,?,?)")
                strCommand1.Parameters.AddWithValue("?", TextOrEmpty(BioVer))
                strCommand1.Parameters.AddWithValue("?", TextOrEmpty(FaceBioId))
                strCommand1.Parameters.AddWithValue("?", TextOrEmpty(Face))
                Try
                    ' When DBTypeCode is "123", the face is written through MyExecuteOracleQuery
                    ' with the raw values and strCommand1 is never executed.
                    If DBTypeCode = "123" Then
                        MyExecuteOracleQuery(EmployeeId, "Face", BioVer, FaceBioId, Face)
                    Else
                        MyExecuteNonQuery(strCommand1)
                    End If


                Catch ex As Exception

                End Try
            End If

        Catch ex As Exception
            ' Only the message is kept; statements that already succeeded are not rolled back.
            objErrorObj.Message = ex.Message
        Finally
            Call UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' Stores the privilege text in the Employees column C7 for the given employee; the value is
    ''' bound as a string.
    ''' </summary>
    Public Shared Sub SaveEmployeePrivilege(ByVal EmployeeId As Integer, ByVal intPrivilege As String, ByRef objErrorObj As ErrorObj)
        Try
            Dim strCommand As OleDbCommand

            Call setupDB()
            strCommand = New OleDbCommand("Update Employees set C7=? where EmployeeId=" & EmployeeId)
            strCommand.Parameters.AddWithValue("?", TextOrEmpty(intPrivilege))
            MyExecuteNonQuery(strCommand)

        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            Call UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' For each palm template, the row matching its Version and BiodataIndex is deleted and then
    ''' reinserted with the new template. An empty list only opens and closes the connection.
    ''' </summary>
    Public Shared Sub SaveEmployeePalm(ByVal EmployeeId As Integer, ByVal lstpalmBioTemplate As List(Of BioDataBioTemplate), ByRef objErrorObj As ErrorObj)

        Try
            Dim strCommand As OleDbCommand

            Call setupDB()
            If lstpalmBioTemplate.Count > 0 Then

                For Each objBioDataBioTemplate As BioDataBioTemplate In lstpalmBioTemplate
                    strCommand = New OleDbCommand("Delete from EmployeesBio where EmployeeId=" & EmployeeId & " and BioType='Palm' and BioVersion=? and BioId=?")
                    strCommand.Parameters.AddWithValue("?", TextOrEmpty(objBioDataBioTemplate.Version))
                    strCommand.Parameters.AddWithValue("?", objBioDataBioTemplate.BiodataIndex)
                    MyExecuteNonQuery(strCommand)

                    Dim strCommand1 As OleDbCommand
                    strCommand1 = New OleDbCommand("Insert into EmployeesBio(EmployeeId,BioType,BioVersion,BioId,Bio) values(" & EmployeeId & ",'Palm',?,?,?)")
                    strCommand1.Parameters.AddWithValue("?", TextOrEmpty(objBioDataBioTemplate.Version))
                    strCommand1.Parameters.AddWithValue("?", objBioDataBioTemplate.BiodataIndex)
                    strCommand1.Parameters.AddWithValue("?", TextOrEmpty(objBioDataBioTemplate.BiodataTemplate))
                    ' As in the fingerprint loop, a failed insert is ignored and the next template
                    ' is still processed.
                    Try
                        MyExecuteNonQuery(strCommand1)
                    Catch ex As Exception

                    End Try

                Next
            End If

        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            Call UnloadDB(True)
        End Try
    End Sub
    ''' <summary>
    ''' Keeps a status history per device: a new row is added only when the status changes,
    ''' otherwise the latest row's LastDeviceStatusOn is refreshed. For example, if the latest row
    ''' is "Online", a call with "Online" updates its time and a call with "Offline" inserts a new
    ''' row.
    ''' </summary>
    Public Shared Sub AddDeviceStatus(ByVal DeviceId As Integer, ByVal DeviceStatus As String, ByRef objError As ErrorObj)
        Try
            Call setupDB()
            Dim command As OleDbCommand
            ' Sorting by DeviceStatusId descending puts the row with the highest id in Rows(0),
            ' which is the one compared against and updated.
            command = New OleDbCommand(" select * from DevicesStatus where DeviceId=" & DeviceId & " order by DeviceStatusId desc")
            Dim datatableDeviceStatus As New DataTable
            Call MyTableFill(command, datatableDeviceStatus)
            If datatableDeviceStatus.Rows.Count > 0 Then
                If datatableDeviceStatus.Rows(0)("DeviceStatus") <> DeviceStatus Then
                    Dim command1 As OleDbCommand
                    ' The timestamp is the local time formatted as "yyyy-MM-dd HH:mm:ss" and
                    ' embedded as a quoted literal.
                    command1 = New OleDbCommand(" insert into DevicesStatus(DeviceId,DeviceStatus,LastDeviceStatusOn) values(" & DeviceId & ",?,'" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "')")
                    command1.Parameters.AddWithValue("?", TextOrEmpty(DeviceStatus))
                    Call MyExecuteNonQuery(command1)
                    command1.Dispose()
                Else
                    Dim command2 As OleDbCommand
                    command2 = New OleDbCommand(" Update DevicesStatus set LastDeviceStatusOn='" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "' where DeviceStatusId=" & datatableDeviceStatus.Rows(0)("DeviceStatusId"))
                    Call MyExecuteNonQuery(command2)
                    command2.Dispose()
                End If
            Else
                ' A device with no status rows yet always gets its first row inserted.
                Dim command3 As OleDbCommand
                command3 = New OleDbCommand(" insert into DevicesStatus(DeviceId,DeviceStatus,LastDeviceStatusOn) values(" & DeviceId & ",?,'" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "')")
                command3.Parameters.AddWithValue("?", TextOrEmpty(DeviceStatus))
                Call MyExecuteNonQuery(command3)
                command3.Dispose()
            End If
            command.Dispose()

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            Call UnloadDB(True)
        End Try
    End Sub
    ''' <summary>
    ''' Validates the device, inserts it with fixed starting values (stamps '0', LastPing
    ''' 1900-01-01, activation code '0') and returns the new DeviceId through LastAddedDeviceId. A
    ''' validation message returns early, before setupDB is called, but the Finally block still runs
    ''' UnloadDB(True).
    ''' </summary>
    Public Shared Sub AddDevice(ByRef LastAddedDeviceId As Integer, objDevice As Device, ByRef objError As ErrorObj)

        Try
            Dim cmdAddDevice As OleDbCommand
            Try
                ' A missing or empty FaceDeviceType is stored as "Normal".
                If String.IsNullOrEmpty(objDevice.FaceDeviceType) Then
                    objDevice.FaceDeviceType = "Normal"
                End If
            Catch ee As Exception
                objDevice.FaceDeviceType = "Normal"
            End Try

            objError.Message = ValidateDevice(objDevice)
            If objError.Message <> "" Then
                Return
            End If
            Call setupDB()
            ' The 17 "?" placeholders map in order to the 17 AddWithValue calls below.
            ' DownLoadType is embedded as an integer literal between DeviceType and TimeZone, so
            ' it takes no parameter.
            cmdAddDevice = New OleDbCommand("Insert into Devices(DeviceFName,DeviceSName,SerialNumber,DeviceDirection,ConnectionType,IpAddress,BaudRate,ComPort,CommKey,TransactionStamp,OpStamp,AttPhotoStamp,LastPing,DeviceType,DownLoadType,TimeZone,DeviceLocation,TimeOut,C5,C6,C7,FaceDeviceType,DeviceActivationCode) values(?,?,?,?,?,?,?,?,?,'0','0','0','1900-01-01',?," & CInt(objDevice.DownLoadType) & ",?,?,?,?,?,?,?,'0')")
            cmdAddDevice.Parameters.AddWithValue("?", TextOrEmpty(objDevice.DeviceFName))
            cmdAddDevice.Parameters.AddWithValue("?", TextOrEmpty(objDevice.DeviceSName))
            cmdAddDevice.Parameters.AddWithValue("?", TextOrEmpty(objDevice.SerialNumber))
            cmdAddDevice.Parameters.AddWithValue("?", TextOrEmpty(objDevice.DeviceDirection))
            cmdAddDevice.Parameters.AddWithValue("?", TextOrEmpty(objDevice.ConnectionType))
            cmdAddDevice.Parameters.AddWithValue("?", TextOrEmpty(objDevice.IpAddress))
            cmdAddDevice.Parameters.AddWithValue("?", TextOrEmpty(objDevice.BaudRate))
            cmdAddDevice.Parameters.AddWithValue("?", TextOrEmpty(objDevice.ComPort))
            cmdAddDevice.Parameters.AddWithValue("?", TextOrEmpty(objDevice.CommKey))
            cmdAddDevice.Parameters.AddWithValue("?", TextOrEmpty(objDevice.DeviceType))
            cmdAddDevice.Parameters.AddWithValue("?", TextOrEmpty(objDevice.TimeZone))
            cmdAddDevice.Parameters.AddWithValue("?", TextOrEmpty(objDevice.DeviceLocation))
            cmdAddDevice.Parameters.AddWithValue("?", TextOrEmpty(objDevice.TimeOut))
            cmdAddDevice.Parameters.AddWithValue("?", TextOrEmpty(objDevice.C5))
            cmdAddDevice.Parameters.AddWithValue("?", TextOrEmpty(objDevice.C6))
            cmdAddDevice.Parameters.AddWithValue("?", TextOrEmpty(objDevice.C7))
            cmdAddDevice.Parameters.AddWithValue("?", TextOrEmpty(objDevice.FaceDeviceType))
            MyExecuteNonQuery(cmdAddDevice)

            Dim cmdLastAddedDeviceId As OleDbCommand
            ' The new id is taken as the largest DeviceId in Devices after the insert.
            cmdLastAddedDeviceId = New OleDbCommand("Select max(DeviceId) as DeviceId From Devices")
            Dim datatableEmployeeId As New DataTable
            Call MyTableFill(cmdLastAddedDeviceId, datatableEmployeeId)
            If datatableEmployeeId.Rows.Count > 0 Then
                LastAddedDeviceId = datatableEmployeeId.Rows(0)("DeviceId")
            End If

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            Call UnloadDB(True)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the active employee whose device code matches, or creates a placeholder employee when
    ''' none exists. It then overwrites that employee's password, card and group and stores the bio
    ''' row, updating it if the same type, version and id already exist and inserting it otherwise.
    ''' EmployeeName is returned only when an existing employee is found; in the other branch it
    ''' keeps the caller's value.
    ''' </summary>
    Public Shared Sub AddEmployeeBio(ByVal objEmployeeBio As EmployeeBio, ByVal Password As String, ByVal RFIDCardNumber As String, ByRef EmployeeName As String, ByRef objError As ErrorObj)
        Try
            Dim cmdCheckEmployeeDate As OleDbCommand
            Call setupDB()
            cmdCheckEmployeeDate = New OleDbCommand("select EmployeeId,EmployeeName from Employees Where EmployeeCodeInDevice=? and RecordStatus=1")
            cmdCheckEmployeeDate.Parameters.AddWithValue("?", TextOrEmpty(objEmployeeBio.EmployeeCodeInDevice))
            Dim datatableEmployee As New DataTable
            Call MyTableFill(cmdCheckEmployeeDate, datatableEmployee)

            ' If several active employees share the device code, the first row returned is used.
            If datatableEmployee.Rows.Count > 0 Then
                objEmployeeBio.EmployeeId = CInt(datatableEmployee.Rows(0)("EmployeeId"))
                EmployeeName = CStr(datatableEmployee.Rows(0)("EmployeeName"))
            Else
                'USe Add Employee Function
                Dim objEmployee As New Employee
                ' Errors from AddEmployee are collected in this local object and are not copied to
                ' objError.
                Dim objErrorObj As New ErrorObj
                ' The placeholder employee gets fixed ids of 1, the device code as both code and
                ' name, and dates of 1900-01-01 for joining and 3000-01-01 for leaving.
                objEmployee.CompanyId = 1
                objEmployee.DepartmentId = 1
                objEmployee.CategoryId = 1
                objEmployee.Designation = ""
                objEmployee.EmployementType = "Permanent"
                objEmployee.Status = "Working"
                objEmployee.EmployeeCode = objEmployeeBio.EmployeeCodeInDevice
                objEmployee.EmployeeName = objEmployeeBio.EmployeeCodeInDevice
                objEmployee.DeviceCode = objEmployeeBio.EmployeeCodeInDevice
                objEmployee.Gender = "Male"
                objEmployee.DOJ = "1900-01-01"
                objEmployee.DOC = "1900-01-01"
                objEmployee.DOR = "3000-01-01"
                EmployeeManagement.AddEmployee(objEmployee, objErrorObj)
                Call setupDB()
                Dim cmdLastAddedEmployeeId As OleDbCommand
                ' The newly created employee is taken to be the active employee with the largest
                ' EmployeeId.
                cmdLastAddedEmployeeId = New OleDbCommand("Select max(EmployeeId) as EmployeeId From Employees where  RecordStatus=1")
                Dim datatableEmployeeId As New DataTable
                Call MyTableFill(cmdLastAddedEmployeeId, datatableEmployeeId)
                If datatableEmployeeId.Rows.Count > 0 Then
                    objEmployeeBio.EmployeeId = datatableEmployeeId.Rows(0)("EmployeeId")
                End If

            End If



            Dim cmdUpdateEmployeesPassword As OleDbCommand
            ' Unlike SaveEmployeeBio, these three updates always run, so an empty or Nothing
            ' password or card is stored as "".
            cmdUpdateEmployeesPassword = New OleDbCommand("update Employees set EmployeeDevicePassword=? where EmployeeId=" & objEmployeeBio.EmployeeId & "  and RecordStatus=1")
            cmdUpdateEmployeesPassword.Parameters.AddWithValue("?", TextOrEmpty(Password))
            MyExecuteNonQuery(cmdUpdateEmployeesPassword)

            Dim cmdUpdateEmployeesRFID As OleDbCommand
            cmdUpdateEmployeesRFID = New OleDbCommand("update Employees set EmployeeRFIDNumber=? where EmployeeId=" & objEmployeeBio.EmployeeId & "   and RecordStatus=1")
            cmdUpdateEmployeesRFID.Parameters.AddWithValue("?", TextOrEmpty(RFIDCardNumber))
            MyExecuteNonQuery(cmdUpdateEmployeesRFID)

            Dim cmdUpdateEmployeesFPGroup As OleDbCommand
            cmdUpdateEmployeesFPGroup = New OleDbCommand("update Employees set EmployeeDeviceGroup=? where EmployeeId=" & objEmployeeBio.EmployeeId & "   and RecordStatus=1")
            cmdUpdateEmployeesFPGroup.Parameters.AddWithValue("?", objEmployeeBio.Group)
            MyExecuteNonQuery(cmdUpdateEmployeesFPGroup)

            Dim cmdSearchEmployeeBioId As OleDbCommand
            ' The existence check decides below whether the bio row is updated or inserted.
            cmdSearchEmployeeBioId = New OleDbCommand("select 1 from EmployeesBio where EmployeeId= " & objEmployeeBio.EmployeeId & " and BioType=? and BioVersion=? and BioId=?")
            cmdSearchEmployeeBioId.Parameters.AddWithValue("?", TextOrEmpty(objEmployeeBio.BioType))
            cmdSearchEmployeeBioId.Parameters.AddWithValue("?", TextOrEmpty(objEmployeeBio.BioVersion))
            cmdSearchEmployeeBioId.Parameters.AddWithValue("?", objEmployeeBio.BioId)
            datatableEmployee = New DataTable
            Call MyTableFill(cmdSearchEmployeeBioId, datatableEmployee)
            Dim tmpBio As String = ""
            ' Only the exact BioType "Face" is encrypted with Encryption64.Encrypt before storage;
            ' every other type is stored as received.
            If objEmployeeBio.BioType = "Face" Then
                Dim enc As New Utilities.Encryption64
                tmpBio = eTimeTrackLiteLibrary.Utilities.Encryption64.Encrypt(objEmployeeBio.Bio, "<ENCRYPTION_KEY>")
            Else
                tmpBio = objEmployeeBio.bio
            End If
            If datatableEmployee.Rows.Count > 0 Then
                Dim cmdUpdateEmployeeBio As OleDbCommand
                ' The parameters are added in the order Bio, BioId, BioType, BioVersion to match
                ' the positional placeholders, because OleDb ignores parameter names.
                cmdUpdateEmployeeBio = New OleDbCommand("Update EmployeesBio set Bio=? where EmployeeId=" & objEmployeeBio.EmployeeId & " and BioId=? and BioType=? and BioVersion=?")
                cmdUpdateEmployeeBio.Parameters.AddWithValue("?", TextOrEmpty(tmpBio))
                cmdUpdateEmployeeBio.Parameters.AddWithValue("?", objEmployeeBio.BioId)
                cmdUpdateEmployeeBio.Parameters.AddWithValue("?", TextOrEmpty(objEmployeeBio.BioType))
                cmdUpdateEmployeeBio.Parameters.AddWithValue("?", TextOrEmpty(objEmployeeBio.BioVersion))
                MyExecuteNonQuery(cmdUpdateEmployeeBio)
            Else
                Dim cmdUpdateEmployeeBio As OleDbCommand
                cmdUpdateEmployeeBio = New OleDbCommand
                cmdUpdateEmployeeBio.CommandText = "Insert into EmployeesBio(EmployeeId,BioType,BioVersion,BioId,Bio) values(" & objEmployeeBio.EmployeeId & ",?,?,?,?)"
                cmdUpdateEmployeeBio.Parameters.AddWithValue("?", TextOrEmpty(objEmployeeBio.BioType))
                cmdUpdateEmployeeBio.Parameters.AddWithValue("?", TextOrEmpty(objEmployeeBio.BioVersion))
                cmdUpdateEmployeeBio.Parameters.AddWithValue("?", objEmployeeBio.BioId)
                cmdUpdateEmployeeBio.Parameters.AddWithValue("?", TextOrEmpty(tmpBio))
                ' A failed insert is swallowed, so the caller sees no error for it.
                Try
                    MyExecuteNonQuery(cmdUpdateEmployeeBio)
                Catch ex As Exception

                End Try


            End If


        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            Call UnloadDB(True)
        End Try
    End Sub
    ''' <summary>
    ''' Overwrites only the IpAddress of the device with this id; if no row has that id, nothing
    ''' changes and no error is raised.
    ''' </summary>
    Public Shared Sub UpdateDeviceIpAddressById(ByVal IpAddress As String, ByVal DeviceId As Integer, ByRef objErrorObj As ErrorObj)
        Try
            Call setupDB()
            Dim strCommand2 As OleDbCommand
            strCommand2 = New OleDbCommand("Update Devices set IpAddress=? where DeviceId=" & DeviceId)
            strCommand2.Parameters.AddWithValue("?", TextOrEmpty(IpAddress))
            MyExecuteNonQuery(strCommand2)
        Catch ex As Exception
            objErrorObj.Message = ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Overwrites only the SerialNumber of the device with this id, following the same pattern as
    ''' the IP address update.
    ''' </summary>
    Public Shared Sub UpdateDeviceSerialNumberById(ByVal SerialNumber As String, ByVal DeviceId As Integer, ByRef objErrorObj As ErrorObj)
        Try
            Call setupDB()
            Dim strCommand2 As OleDbCommand
            strCommand2 = New OleDbCommand("Update Devices set SerialNumber=? where DeviceId=" & DeviceId)
            strCommand2.Parameters.AddWithValue("?", TextOrEmpty(SerialNumber))
            MyExecuteNonQuery(strCommand2)
        Catch ex As Exception
            objErrorObj.Message = ex.Message
        End Try
    End Sub

End Class
End Namespace
