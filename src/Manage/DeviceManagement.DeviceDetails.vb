Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data.Common

Namespace Manage
    Partial Public Class DeviceManagement
        Inherits DatabaseConnection

#Region "Variables"

#End Region

#Region "Update Records"

        ''' <summary>
        ''' Static data-access routines for devices, device logs and employee device data. Each one
        ''' opens the shared connection with setupDB, builds OleDb SQL by string concatenation and
        ''' runs it through MyExecuteNonQuery, MyFill, MyTableFill or MyExecuteScalar, then closes
        ''' in Finally with UnloadDB. Failures are reported through the caller's ErrorObj.Message
        ''' rather than thrown, and text values are quoted by doubling single quotes. Changing a
        ''' device's direction also rewrites Direction in DeviceLogs and in every table whose name
        ''' contains "DeviceLogs_", found through the connection schema. Deletion is refused while
        ''' any of those tables still has rows for the device, and most readers leave out DeviceId 1
        ''' and 2, several of them also the device named 'Mobile'.
        ''' </summary>
        Public Shared Sub UpdateDeviceById(ByVal objDevice As Device, ByRef objErrorObj As Data.Common.ErrorObj)
            Try
                Try
                    ' An empty FaceDeviceType becomes "Normal". The inner Catch falls back to the
                    ' same default if reading the property fails, so the UPDATE below receives a
                    ' value whenever objDevice exists.
                    If String.IsNullOrEmpty(objDevice.FaceDeviceType) Then
                        objDevice.FaceDeviceType = "Normal"
                    End If
                Catch ex As Exception
                    objDevice.FaceDeviceType = "Normal"
                End Try

                ' A non-empty message from ValidateDevice ends the method before any SQL runs; the
                ' Finally block still calls UnloadDB.
                objErrorObj.Message = ValidateDevice(objDevice)
                If objErrorObj.Message <> "" Then
                    Exit Sub
                End If

                setupDB()

                ' Quotes are doubled in place on the caller's object, so the passed Device holds
                ' the escaped text afterwards. These eight fields are concatenated directly into
                ' the Devices UPDATE, while the other fields are escaped inline there. A Nothing
                ' field here throws NullReferenceException, which the outer Catch turns into the
                ' error message.
                objDevice.SerialNumber = objDevice.SerialNumber.Replace("'", "''")
                objDevice.IpAddress = objDevice.IpAddress.Replace("'", "''")
                objDevice.DeviceLocation = objDevice.DeviceLocation.Replace("'", "''")
                objDevice.TimeZone = objDevice.TimeZone.Replace("'", "''")
                objDevice.TimeOut = objDevice.TimeOut.Replace("'", "''")
                objDevice.C5 = objDevice.C5.Replace("'", "''")
                objDevice.C6 = objDevice.C6.Replace("'", "''")
                objDevice.C7 = objDevice.C7.Replace("'", "''")

                Dim IsAlterdevice As String = ""

                ' Maps the stored direction to the value written into the logs: "in" and "out"
                ' pass through, "altinout" becomes an empty string and "inout" becomes the "-"
                ' marker. Any other value leaves the empty string, so it is treated like
                ' "altinout".
                Select Case objDevice.DeviceDirection
                    Case "in"
                        IsAlterdevice = "in"
                    Case "out"
                        IsAlterdevice = "out"
                    Case "altinout"
                        IsAlterdevice = ""
                    Case "inout"
                        IsAlterdevice = "-"
                End Select

                Dim Cmd As OleDbCommand

                ' The "-" marker means each log row copies its own C1 column into Direction
                ' instead of receiving a literal. For example, a device set to "inout" runs "set
                ' Direction = C1" on DeviceLogs and on every matching archive table.
                If IsAlterdevice = "-" Then
                    Cmd = New OleDbCommand("Update DeviceLogs set Direction = C1 where DeviceId=" & objDevice.DeviceId)
                    MyExecuteNonQuery(Cmd)
                    ' The Tables schema collection takes restrictions in the order catalog,
                    ' schema, table name, table type; leaving the first three Nothing and setting
                    ' the type to "TABLE" lists every user table and skips views and system
                    ' tables.
                    Dim restrictions(3) As String
                    restrictions(0) = Nothing
                    restrictions(1) = Nothing
                    restrictions(2) = Nothing
                    restrictions(3) = "TABLE"

                    Dim dt_tabel As DataTable = objOLEConnection.GetSchema("tables", restrictions)
                    Dim dv_Table As New DataView
                    ' In a DataView filter only % and * are wildcards, so the underscore is
                    ' literal. The pattern matches names containing "DeviceLogs_" but not plain
                    ' DeviceLogs, which is why DeviceLogs is updated on its own just above.
                    dv_Table = New DataView(dt_tabel, "TABLE_NAME like  '%DeviceLogs_%'", "", DataViewRowState.CurrentRows)
                    ' When no table matches, the count is 0, the loop runs zero times and only
                    ' DeviceLogs is updated.
                    For f As Integer = 0 To ((dv_Table.ToTable.Rows.Count) - 1)
                        Cmd = New OleDbCommand("Update " & dv_Table.ToTable.Rows(f).Item("TABLE_NAME") & " set Direction = C1 where DeviceId=" & objDevice.DeviceId)
                        MyExecuteNonQuery(Cmd)

                    Next
                Else
                    ' For "in", "out" and "altinout" the literal is written into every log row of
                    ' the device; "altinout" sets Direction to an empty string.
                    Cmd = New OleDbCommand("Update DeviceLogs set Direction = '" & IsAlterdevice & "' where DeviceId=" & objDevice.DeviceId)
                    MyExecuteNonQuery(Cmd)
                    Dim restrictions(3) As String
                    restrictions(0) = Nothing
                    restrictions(1) = Nothing
                    restrictions(2) = Nothing
                    restrictions(3) = "TABLE"

                    Dim dt_tabel As DataTable = objOLEConnection.GetSchema("tables", restrictions)
                    Dim dv_Table As New DataView
                    dv_Table = New DataView(dt_tabel, "TABLE_NAME like  '%DeviceLogs_%'", "", DataViewRowState.CurrentRows)
                    For f As Integer = 0 To ((dv_Table.ToTable.Rows.Count) - 1)
                        Cmd = New OleDbCommand("Update " & dv_Table.ToTable.Rows(f).Item("TABLE_NAME") & "  set Direction = '" & IsAlterdevice & "' where DeviceId=" & objDevice.DeviceId)
                        MyExecuteNonQuery(Cmd)

                    Next
                End If

                ' DeviceId goes into the statement unquoted because it is numeric. The log tables
                ' are already updated by this point, so a failure in this UPDATE leaves the logs
                ' changed while the Devices row keeps its old values.
                Dim Command As OleDbCommand = New OleDbCommand("Update Devices set DeviceFName='" + Replace(objDevice.DeviceFName, "'", "''") + "',DeviceSName='" + Replace(objDevice.DeviceSName, "'", "''") + "',SerialNumber='" + objDevice.SerialNumber + "',DeviceDirection='" + Replace(objDevice.DeviceDirection, "'", "''") + "',ConnectionType='" + Replace(objDevice.ConnectionType, "'", "''") + "',IpAddress='" + objDevice.IpAddress + "',BaudRate='" + Replace(objDevice.BaudRate, "'", "''") + "',ComPort='" + Replace(objDevice.ComPort, "'", "''") + "', CommKey='" + Replace(objDevice.CommKey, "'", "''") + "', DeviceType='" + Replace(objDevice.DeviceType, "'", "''") + "',TimeZone='" + objDevice.TimeZone + "',DeviceLocation='" + objDevice.DeviceLocation + "',TimeOut='" + objDevice.TimeOut + "',C5='" + objDevice.C5 + "',C6='" + objDevice.C6 + "',C7='" + objDevice.C7 + "',FaceDeviceType='" + Replace(objDevice.FaceDeviceType, "'", "''") + "'  where DeviceId= " & objDevice.DeviceId)
                MyExecuteNonQuery(Command)

            Catch ex As Exception
                ' Any exception from the validation, the log updates or the device update lands
                ' here. Statements that already ran stay applied, because nothing in this method
                ' rolls them back.
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(True)
            End Try
        End Sub
        ''' <summary>
        ''' Stores the check state as text in the C1 column of the Devices row, doubling its quotes
        ''' first.
        ''' </summary>
        Public Shared Sub UpdateDeviceCheckStateById(ByVal IsChecked As String, ByVal DeviceId As Integer, ByRef objErrorObj As Data.Common.ErrorObj)
            Try
                setupDB()
                Dim Command As OleDbCommand = New OleDbCommand("Update Devices set C1='" + Replace(IsChecked, "'", "''") + "' where DeviceId= " & DeviceId)
                MyExecuteNonQuery(Command)
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(True)
            End Try
        End Sub

#End Region

#Region "Delete Records"

        ''' <summary>
        ''' Deletes a device only when neither DeviceLogs nor any "DeviceLogs_" table holds a row
        ''' for it; otherwise the message explains why and nothing is removed.
        ''' </summary>
        Public Shared Sub DeleteDeviceById(ByVal DeviceId As Integer, ByRef objError As Data.Common.ErrorObj)
            Try
                setupDB()
                Dim Cmd As OleDbCommand = New OleDbCommand()
                ' Returns one row per log entry, so a single log row is enough to block the
                ' delete.
                Cmd.CommandText = "Select 1 from DeviceLogs where DeviceId= " & DeviceId
                Dim dt As DataTable = New DataTable()
                MyTableFill(Cmd, dt)
                If dt.Rows.Count > 0 Then
                    objError.Message = "Log records exists for this device."
                    Exit Sub
                End If
                Dim restrictions(3) As String
                restrictions(0) = Nothing
                restrictions(1) = Nothing
                restrictions(2) = Nothing
                restrictions(3) = "TABLE"

                Dim dt_tabel As DataTable = objOLEConnection.GetSchema("tables", restrictions)
                Dim dv_Table As DataView = New DataView()
                dv_Table = New DataView(dt_tabel, "TABLE_NAME like  '%DeviceLogs_%'", "", DataViewRowState.CurrentRows)
                Dim f As Integer = 0
                Dim Exists As Boolean = False
                While (f <= (dv_Table.ToTable.Rows.Count - 1))
                    ' Exists is reset on each pass so the result from the previous table cannot
                    ' carry over to the next check.
                    Exists = False
                    Cmd.CommandText = "Select count(1) from " & dv_Table.ToTable.Rows(f).Item("TABLE_NAME") & " where DeviceId= " & DeviceId
                    ' The count for this table is written into Exists through MyExecuteScalar; a
                    ' true value stops the loop and the method at the first table with logs.
                    MyExecuteScalar(Cmd, Exists)
                    If Exists Then
                        objError.Message = "Log records exists for this device."
                        Exit Sub
                    End If
                    f += 1
                End While

                ' The message is cleared only on the path that reaches the delete, so an earlier
                ' message left in objError survives the blocked paths.
                objError.Message = ""
                Cmd.CommandText = "Delete from Devices where DeviceId= " & DeviceId
                MyExecuteNonQuery(Cmd)
            Catch ex As Exception
                ' The caller's ErrorObj is replaced by a new instance here, while the update
                ' methods set Message on the object they were given.
                objError = New Data.Common.ErrorObj()
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

#End Region

#Region "Update User RFID"

        ''' <summary>
        ''' Writes an employee's RFID card number. ValidateEmpRFID rejects an empty value before the
        ''' connection is opened.
        ''' </summary>
        Public Shared Sub UpdateEmployeeRFIDById(ByVal EmployeeId As Integer, ByVal RFID As String, ByRef objErrorObj As Data.Common.ErrorObj)
            Try
                objErrorObj.Message = ValidateEmpRFID(RFID)
                If objErrorObj.Message <> "" Then
                    Exit Sub
                End If
                setupDB()
                Dim Command As OleDbCommand = New OleDbCommand("Update Employees set EmployeeRFIDNumber='" + Replace(RFID, "'", "''") + "' where EmployeeId=" & EmployeeId & "")
                MyExecuteNonQuery(Command)

            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(True)
            End Try
        End Sub

#End Region

#Region "Update Employees Group"

        ''' <summary>
        ''' Writes the employee's device group. The group text is checked with ValidateEmpRFID, so
        ''' an empty group returns the RFID card message.
        ''' </summary>
        Public Shared Sub UpdateEmployeeGroupById(ByVal EmployeeId As Integer, ByVal Group As String, ByRef objErrorObj As Data.Common.ErrorObj)
            Try
                objErrorObj.Message = ValidateEmpRFID(Group)
                If objErrorObj.Message <> "" Then
                    Exit Sub
                End If
                setupDB()
                Dim Command As OleDbCommand = New OleDbCommand("Update Employees set EmployeeDeviceGroup='" + Replace(Group, "'", "''") + "' where EmployeeId=" & EmployeeId & "")
                MyExecuteNonQuery(Command)

            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                UnloadDB(True)
            End Try
        End Sub

#End Region

#Region "Get Records"

        Public Shared Sub GetEmployeeBioDetails(ByRef objdataview As DataView, ByRef objError As Data.Common.ErrorObj)
            Try
                setupDB()
                Dim cmd As OleDbCommand = New OleDbCommand()
                ' The inner join with EmployeesBio keeps only employees that have at least one
                ' biometric row, and DISTINCT collapses their several bio rows into one row per
                ' employee. The joins to Companies and Departments also drop employees with no
                ' matching company or department.
                cmd.CommandText = "SELECT distinct Employees.EmployeeId ,Employees.EmployeeCodeInDevice, Employees.EmployeeName, Employees.EmployeeCode,Employees.EmployeeRFIDNumber,Employees.EmployeeDevicePassword,Employees.EmployeeDeviceGroup, Companies.CompanySName, Departments.DepartmentSName FROM ((EmployeesBio INNER JOIN Employees ON EmployeesBio.EmployeeId = Employees.EmployeeId) INNER JOIN Companies ON Employees.CompanyId = Companies.CompanyId) INNER JOIN Departments ON Employees.DepartmentId = Departments.DepartmentId where Status='Working' and Employees.RecordStatus=1"
                Dim ds As DataSet = New DataSet()
                MyFill(cmd, ds)
                objdataview = ds.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(True)
            End Try
        End Sub
        ''' <summary>
        ''' Appends one EmployeeBio per EmployeesBio row of the employee to the caller's list
        ''' without clearing it first, so objArraylist must already exist.
        ''' </summary>
        Public Shared Sub GetEmployeeBioDetailsByEmployeeId(ByRef objArraylist As ArrayList, ByVal EmployeeId As Integer, ByRef objError As Data.Common.ErrorObj)
            Try
                setupDB()

                Dim cmd As OleDbCommand = New OleDbCommand()
                cmd.CommandText = "select * from  EmployeesBio where EmployeeId=" & EmployeeId
                Dim Dt As DataTable = New DataTable()

                MyTableFill(cmd, Dt)
                Dim objEmployeeBio As EmployeeBio
                For i As Integer = 0 To Dt.Rows.Count - 1
                    objEmployeeBio = New EmployeeBio()
                    objEmployeeBio.Bio = Dt.Rows(i)("Bio")
                    objEmployeeBio.BioId = Dt.Rows(i)("BioId")
                    objEmployeeBio.BioType = Dt.Rows(i)("BioType")
                    objEmployeeBio.BioVersion = Dt.Rows(i)("BioVersion")
                    objArraylist.Add(objEmployeeBio)
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(True)
            End Try
        End Sub

        Public Shared Sub GetDeviceDetails(ByRef objdataview As DataView, ByRef objError As Data.Common.ErrorObj, ByVal strSortBy As String, Optional ByVal FilterExpression As String = "")
            Try
                setupDB()
                Dim cmd As OleDbCommand = New OleDbCommand()
                ' FilterExpression is appended verbatim after "and", and strSortBy after "Order
                ' By". For example, a filter of "DeviceType='X'" adds that condition to the
                ' DeviceId and DownLoadType=1 restrictions.
                If FilterExpression <> "" Then
                    ' SerialNumber is returned a second time under the alias SerialNumber1
                    ' alongside all the Devices columns.
                    cmd.CommandText = "Select Devices.*,Devices.SerialNumber as SerialNumber1 From Devices where DeviceId not in (1,2) and DownLoadType=1 and " & FilterExpression
                Else
                    cmd.CommandText = "Select Devices.*,Devices.SerialNumber as SerialNumber1 From Devices where DeviceId not in (1,2) and DownLoadType=1"
                End If
                If strSortBy <> "" Then
                    cmd.CommandText += " Order By " + strSortBy + ""
                End If
                Dim ds As DataSet = New DataSet()
                MyFill(cmd, ds)
                objdataview = ds.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(True)
            End Try
        End Sub

        Public Shared Sub GetDeviceStatusLogsWithFilterExpression(ByRef objdataview As DataView, ByVal FilterExpression As String, ByRef objError As Data.Common.ErrorObj)
            Try
                setupDB()
                Dim cmd As OleDbCommand = New OleDbCommand()
                ' The RIGHT JOIN starts from DevicesStatus, but the WHERE test on Devices.DeviceId
                ' drops status rows with no matching device, because a null DeviceId fails NOT IN.
                ' FilterExpression is appended as raw SQL.
                cmd.CommandText = "SELECT Devices.DeviceId, Devices.DeviceFName, Devices.DeviceDirection, Devices.DeviceSName, Devices.SerialNumber, Devices.ConnectionType, Devices.IpAddress, Devices.BaudRate, Devices.ComPort, Devices.LastLogDownloadDate, Devices.CommKey, Devices.TransactionStamp, Devices.LastPing, Devices.DeviceType, Devices.OpStamp, DevicesStatus.DeviceStatus, DevicesStatus.LastDeviceStatusOn,Devices.AttPhotoStamp FROM Devices RIGHT JOIN DevicesStatus ON Devices.DeviceId = DevicesStatus.DeviceId where Devices.DeviceId not in (1,2) and " & FilterExpression
                Dim ds As DataSet = New DataSet()
                MyFill(cmd, ds)
                objdataview = ds.Tables(0).DefaultView
                Dim dTable As DataTable = New DataTable()
                dTable = objdataview.ToTable()
                Try
                    ' Select returns every row named 'Mobile' and only the first is taken. When
                    ' there is none, indexing (0) throws and the empty Catch keeps the table
                    ' unchanged. The row is removed only when its index is above 0, so a 'Mobile'
                    ' row in the first position stays.
                    Dim DeletedRow As DataRow = dTable.Select("DeviceSName='Mobile'")(0)
                    Dim index As Integer = dTable.Rows.IndexOf(DeletedRow)
                    If index > 0 Then dTable.Rows.RemoveAt(index)
                Catch ex As Exception
                End Try
                ' The returned view now sits over the copied table rather than the filled DataSet.
                objdataview = dTable.DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(True)
            End Try
        End Sub
        Public Shared Sub GetDeviceConnectivityLogStatusWithFilterExpression(ByRef objdataview As DataView, ByVal FilterExpression As String, ByRef objError As Data.Common.ErrorObj)
            Try
                setupDB()
                Dim cmd As OleDbCommand = New OleDbCommand()
                ' Returns the same device columns joined to DeviceConnectivityLogs, giving one row
                ' per connectivity entry. Unlike the status query, no 'Mobile' row is removed.
                cmd.CommandText = "SELECT Devices.DeviceId, Devices.DeviceFName, Devices.DeviceDirection, Devices.DeviceSName, Devices.SerialNumber, Devices.ConnectionType, Devices.IpAddress, Devices.BaudRate, Devices.ComPort, Devices.LastLogDownloadDate, Devices.CommKey, Devices.TransactionStamp, Devices.LastPing, Devices.DeviceType, Devices.OpStamp, DeviceConnectivityLogs.Status, DeviceConnectivityLogs.StatusDateTime,Devices.AttPhotoStamp FROM Devices RIGHT JOIN DeviceConnectivityLogs ON Devices.DeviceId = DeviceConnectivityLogs.DeviceId where Devices.DeviceId not in (1,2) and " & FilterExpression
                Dim ds As DataSet = New DataSet()
                MyFill(cmd, ds)
                objdataview = ds.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(True)
            End Try
        End Sub

        Public Shared Sub GetTCPIPDeviceDetails(ByRef objdataview As DataView, ByRef objError As Data.Common.ErrorObj)
            ' The caller's error object is replaced at entry, so an empty Message on return means
            ' the query succeeded.
            objError = New Data.Common.ErrorObj()
            objError.Message = ""
            Try
                setupDB()
                Dim cmd As OleDbCommand = New OleDbCommand()
                Dim mobileid As Integer = 0
                Try
                    ' Looks up the id of the device named 'Mobile'. Any failure here is swallowed
                    ' and leaves mobileid at 0.
                    cmd.CommandText = "select DeviceId from Devices where DeviceSName='Mobile'"
                    Dim dt As DataTable = New DataTable()
                    MyTableFill(cmd, dt)
                    If dt.Rows.Count > 0 Then
                        mobileid = CInt(dt.Rows(0)("DeviceId"))
                    End If
                Catch ex As Exception
                End Try
                ' With a 'Mobile' device whose id is 7, the query excludes (1,2,7); without one,
                ' only 1 and 2 are excluded. Only devices whose ConnectionType is exactly 'Tcp/IP'
                ' are returned.
                If mobileid > 0 Then
                    cmd.CommandText = "select * from Devices where DeviceId Not in (1,2," & mobileid & ") and ConnectionType='Tcp/IP'"
                Else
                    cmd.CommandText = "Select * From Devices where DeviceId not in (1,2) and ConnectionType='Tcp/IP'"
                End If
                Dim ds As DataSet = New DataSet()
                MyFill(cmd, ds)
                objdataview = ds.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(True)
            End Try
        End Sub

        ''' <summary>
        ''' Builds an id and short-name list of devices, skipping 1, 2 and the one named 'Mobile'. A
        ''' null DeviceSName makes CStr throw, which ends the loop and leaves the list partly
        ''' filled, with the reason in the message.
        ''' </summary>
        Public Shared Sub GetDeviceNamesList(ByRef objDeviceList As ArrayList, ByRef objError As Data.Common.ErrorObj)
            objError = New Data.Common.ErrorObj()
            objError.Message = ""
            Try
                setupDB()
                Dim cmd As OleDbCommand = New OleDbCommand()
                cmd.CommandText = "select * from Devices where DeviceId not in(1,2)"
                Dim dt As DataTable = New DataTable()
                MyTableFill(cmd, dt)
                For i As Integer = 0 To dt.Rows.Count - 1
                    Dim objrec As New RecordList()
                    objrec.Id = CInt(dt.Rows(i)("DeviceId"))
                    objrec.Name = CStr(dt.Rows(i)("DeviceSName"))
                    If objrec.Name = "Mobile" Then
                        Continue For
                    Else
                        objDeviceList.Add(objrec)
                        objrec = Nothing
                    End If
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(True)
            End Try
        End Sub

        ''' <summary>
        ''' Fills a code-to-name dictionary from VerificationMode and, when a list is passed,
        ''' matching RecordList entries. With no list, the inner Add throws on each row and is
        ''' ignored, so the dictionary still fills. A duplicate code makes the dictionary Add throw;
        ''' the empty outer Catch then stops loading without reporting anything.
        ''' </summary>
        Public Shared Sub GetVerificationMode(ByRef objDict As Dictionary(Of String, String), Optional ByRef objVerifyModeList As ArrayList = Nothing)
            Try
                setupDB()
                Dim cmd As OleDbCommand = New OleDbCommand()
                cmd.CommandText = "select * from VerificationMode"
                Dim dt As DataTable = New DataTable()
                MyTableFill(cmd, dt)
                For i As Integer = 0 To dt.Rows.Count - 1
                    objDict.Add(CStr(dt.Rows(i)("VerifyMethodCode")), CStr(dt.Rows(i)("VerifyMethodName")))
                    Try
                        Dim objrec As New RecordList()
                        objrec.Id = CInt(dt.Rows(i)("VerifyMethodCode"))
                        objrec.Name = CStr(dt.Rows(i)("VerifyMethodName"))
                        objVerifyModeList.Add(objrec)
                        objrec = Nothing
                    Catch ex As Exception
                    End Try

                Next
            Catch ex As Exception
            Finally
                UnloadDB(True)
            End Try
        End Sub

        ''' <summary>
        ''' Fills a code-to-name dictionary from AttendanceStates. Errors are swallowed, so a
        ''' duplicate code or a failed query leaves the dictionary partly filled or empty and the
        ''' caller is not told.
        ''' </summary>
        Public Shared Sub GetAttendanceStates(ByRef objDict As Dictionary(Of String, String))
            Try
                setupDB()
                Dim cmd As OleDbCommand = New OleDbCommand()
                cmd.CommandText = "select * from AttendanceStates"
                Dim dt As DataTable = New DataTable()
                MyTableFill(cmd, dt)
                For i As Integer = 0 To dt.Rows.Count - 1
                    objDict.Add(CStr(dt.Rows(i)("AttStateCode")), CStr(dt.Rows(i)("AttStateName")))
                Next
            Catch ex As Exception
            Finally
                UnloadDB(True)
            End Try
        End Sub

        ''' <summary>
        ''' Only an exactly empty value is rejected; Nothing also compares equal to "" in VB, but a
        ''' value of spaces passes.
        ''' </summary>
        Private Shared Function ValidateEmpRFID(RFID As String) As String
            If RFID = "" Then Return "Please Enter RFID Card Number."
            Return ""
        End Function

#End Region

        ''' <summary>
        ''' Trim makes a code made only of spaces count as empty, and Trim of Nothing returns "", so
        ''' Nothing is rejected too.
        ''' </summary>
        Public Shared Function ValidateEmpCode(EmpCode As String) As String
            If Trim(EmpCode) = "" Then Return "Please Enter Employee Code."
            Return ""
        End Function


    End Class
End Namespace
