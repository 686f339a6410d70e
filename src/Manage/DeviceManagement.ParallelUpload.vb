' Pushes one device punch into an externally configured parallel database, and resolves device
' user codes to employee rows in the application's own database. UploadLogsToParallelDatabase
' builds three things and hands them to the parallel add routines: an insert whose column list and
' value list come from the same configured column names, a matching existence probe, and a
' connection string for the configured database type. WorkCodeLiteral renders the work code for
' that insert. getEmployeeIdbyDeviceCodeForWeb finds an active employee by device code and, when
' none exists, creates a default one so unknown codes still get an id. AddDeviceOperationLogs
' records a device operation once per serial number and execution time, and both database methods
' open their own connection through setupDB1 and close it in Finally.
Imports System.Data
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Utilities
Imports System.IO.Ports
Imports System.Globalization

Namespace Manage
    Partial Public Class DeviceManagement
        Inherits DatabaseConnection

        ''' <summary>
        ''' Every configured column name is optional: a setting that is empty or a single space
        ''' leaves its column out of both the insert and the probe. The whole build and send runs in
        ''' one Try with an empty Catch, so a failure here, such as date text CDate cannot parse,
        ''' ends the upload with nothing reported to the caller.
        ''' </summary>
        Private Shared Sub UploadLogsToParallelDatabase(ByVal objDeviceLogs As DeviceLogs, ByVal oParallelDatabaseDetails As ParallelDatabaseDetails, ByVal sSerialNumb As String, ByVal sDeviceShortName As String)
            Dim SQLQuery As String = ""
            With oParallelDatabaseDetails
                Try
                    SQLQuery = "Insert Into " & .TableName & "("

                    Dim sSelectTemp As String

                    ' sSelectTemp is a probe over the key columns, the employee code and the date
                    ' and time columns. It uses the same formatted values the insert writes, so it
                    ' matches exactly the row this insert would create, and it is passed along
                    ' with the insert to the add routine.
                    sSelectTemp = "Select 1 from " & .TableName

                    'REFER THE LOGS FROM FIELS
                    Dim objError As New ErrorObj
                    'CRITERIA CLAUSE
                    'COMPULSARY
                    If .EmployeeCode <> "" And .EmployeeCode <> " " Then
                        ' Column names are appended exactly as configured and unquoted, so they
                        ' must already be valid identifiers in the target database. The employee
                        ' code column opens the WHERE clause of the probe, and the date and time
                        ' columns below extend it with AND.
                        SQLQuery += .EmployeeCode + ","
                        sSelectTemp = sSelectTemp & " where " & .EmployeeCode & "='" & Replace(objDeviceLogs.DeviceEmpCode, "'", "''") & "'"
                    End If
                    If .LogDateTime <> "" And .LogDateTime <> " " Then
                        SQLQuery += .LogDateTime + ","
                        ' CDate parses LogDateInString with the current culture and the configured
                        ' format then renders it. The same parsed value feeds LogDateTime, LogDate
                        ' and LogTime, each with its own format, so one punch can be stored as a
                        ' combined column, as split columns, or both.
                        sSelectTemp = sSelectTemp & " and " & .LogDateTime & "='" & CDate(objDeviceLogs.LogDateInString).ToString(.LogDateTimeFormat) & "'"
                    End If
                    If .LogDate <> "" And .LogDate <> " " Then
                        SQLQuery += .LogDate + ","
                        sSelectTemp = sSelectTemp & " and " & .LogDate & "='" & CDate(objDeviceLogs.LogDateInString).ToString(.LogDateFormat) & "'"
                    End If
                    If .LogTime <> "" And .LogTime <> " " Then
                        SQLQuery += .LogTime + ","
                        sSelectTemp = sSelectTemp & " and " & .LogTime & "='" & CDate(objDeviceLogs.LogDateInString).ToString(.LogTimeFormat) & "'"
                    End If
                    'NON-COMPULSARY
                    If .Direction <> "" And .Direction <> " " Then
                        SQLQuery += .Direction + ","
                    End If
                    If .WorkCode <> "" And .WorkCode <> " " Then
                        SQLQuery += .WorkCode + ","
                    End If
                    If .SerialNumb <> "" And .SerialNumb <> " " Then
                        SQLQuery += .SerialNumb + ","
                    End If
                    If .DeviceShortName <> "" And .DeviceShortName <> " " Then
                        SQLQuery += .DeviceShortName + ","
                    End If
                    'CUSTOMIZED FIELDS
                    If .IsReservedField1 <> 0 Then
                        If .ReservedField1 <> "" And .ReservedField1 <> " " Then
                            SQLQuery += .ReservedField1 + ","
                        End If
                    End If
                    If .IsReservedField2 <> 0 Then
                        If .ReservedField2 <> "" And .ReservedField2 <> " " Then
                            SQLQuery += .ReservedField2 + ","
                        End If
                    End If

                    ' Remove from the last comma drops the trailing separator. If no column was
                    ' configured there is no comma, so LastIndexOf gives -1 and Remove throws; the
                    ' outer Catch takes that, and nothing is sent.
                    SQLQuery = SQLQuery.Remove(SQLQuery.LastIndexOf(","))

                    SQLQuery += ") "

                    ' Values are appended under exactly the same conditions and in the same order
                    ' as the column names above. Changing one list without the other pairs every
                    ' later column with the wrong value.
                    SQLQuery += "Values("


                    'COMPULSARY
                    If .EmployeeCode <> "" And .EmployeeCode <> " " Then
                        SQLQuery += "'" & Replace(objDeviceLogs.DeviceEmpCode, "'", "''") & "',"
                    End If
                    If .LogDateTime <> "" And .LogDateTime <> " " Then
                        SQLQuery += "'" & CDate(objDeviceLogs.LogDateInString).ToString(.LogDateTimeFormat) & "',"
                    End If
                    If .LogDate <> "" And .LogDate <> " " Then
                        SQLQuery += "'" & CDate(objDeviceLogs.LogDateInString).ToString(.LogDateFormat) & "',"
                    End If
                    If .LogTime <> "" And .LogTime <> " " Then
                        SQLQuery += "'" & CDate(objDeviceLogs.LogDateInString).ToString(.LogTimeFormat) & "',"
                    End If
                    'NON-COMPULSARY
                    If .Direction <> "" And .Direction <> " " Then
                        Dim sDirection As String = ""
                        ' Only a DeviceDirection of "in" writes InValue; every other value,
                        ' including an empty one, writes OutValue. The parallel table therefore
                        ' receives the configured direction codes rather than the device's own
                        ' text.
                        SQLQuery += "'" & IIf(objDeviceLogs.DeviceDirection = "in", .InValue, .OutValue) & "',"
                    End If
                    If .WorkCode <> "" And .WorkCode <> " " Then
                        ' The work code goes through WorkCodeLiteral, so numeric codes land
                        ' unquoted and all others as escaped strings.
                        SQLQuery += WorkCodeLiteral(CStr(objDeviceLogs.WorkCode), .DatabaseType) & ","
                    End If
                    If .SerialNumb <> "" And .SerialNumb <> " " Then
                        ' Serial number and short name come from the method arguments, not from
                        ' objDeviceLogs, so the caller decides which device identity is written.
                        SQLQuery += "'" & Replace(sSerialNumb, "'", "''") & "',"
                    End If
                    If .DeviceShortName <> "" And .DeviceShortName <> " " Then
                        SQLQuery += "'" & Replace(sDeviceShortName, "'", "''") & "',"
                    End If
                    'CUSTOMIZED FIELDS
                    If .IsReservedField1 <> 0 Then
                        If .ReservedField1 <> "" And .ReservedField1 <> " " Then
                            ' Reserved values are appended raw, with no quotes or escaping. The
                            ' configured value must therefore already be a complete SQL literal,
                            ' for example 'X' with its own quotes, or 0.
                            SQLQuery += .ReservedField1Value & ","
                        End If
                    End If
                    If .IsReservedField2 <> 0 Then
                        If .ReservedField2 <> "" And .ReservedField2 <> " " Then
                            SQLQuery += .ReservedField2Value & ","
                        End If
                    End If

                    ' This is the same trailing-comma trim as for the column list. Because each
                    ' value branch mirrors a column branch, reaching this point means at least one
                    ' value was appended.
                    SQLQuery = SQLQuery.Remove(SQLQuery.LastIndexOf(","))

                    SQLQuery += ") "


                    Dim sConnection As String = ""
                    Dim sProvider As String = ""
                    Dim sDatabasePassword As String
                    ' The stored password is decrypted with the fixed key before any connection
                    ' string is built. This happens even when Windows Authentication is chosen
                    ' below, where the result is not used.
                    sDatabasePassword = Encryption64.Decrypt(.DatabasePassword, "YOUR_ENCRYPTION_KEY")

                    If .DatabaseType = "Oracle" Then
                        'create connection String

                        sProvider = "OraOLEDB.Oracle"
                        ' The Oracle data source is a full connect descriptor built inline from
                        ' ServerName, Port and Service rather than an alias name.
                        Dim datasource As String = "(DESCRIPTION=(ADDRESS_LIST=(ADDRESS=(PROTOCOL=TCP)(HOST=" & .ServerName & ")(PORT=" & .Port & ")))(CONNECT_DATA=(SERVICE_NAME=" & .Service & ")))"
                        sConnection = "Provider=" & sProvider & ";User ID= " & Trim(.DatabaseUserName) & ";password= " & sDatabasePassword & ";Data Source= " & datasource & ""

                    ElseIf .DatabaseType = "MS SQL Server" Then
                        Dim TypeOfAuthentication As String
                        Dim provider As String
                        ' An empty DatabaseUserName selects integrated security. Any non-empty
                        ' name, even a single space, selects SQL Server authentication with uid
                        ' and the decrypted password.
                        TypeOfAuthentication = IIf(.DatabaseUserName = "", "Windows Authentication", "SQL Server Authentication")
                        provider = "sqloledb"
                        ' The default provider name is passed to
                        ' CommonFunctions.GetSQLProviderType before it is used in either
                        ' connection string.
                        CommonFunctions.GetSQLProviderType(provider)
                        sProvider = provider
                        If TypeOfAuthentication <> "Windows Authentication" Then
                            sProvider = sProvider
                            sConnection = "Provider=" & sProvider & ";Server=" & .ServerName & ";database=" & .DatabaseName & ";uid=" & .DatabaseUserName & ";password=" & sDatabasePassword
                        Else
                            sProvider = sProvider
                            sConnection = "Provider=" & sProvider & ";Server=" & .ServerName & ";database=" & .DatabaseName & ";Integrated Security = true;Integrated Security = sspi"
                        End If
                    ElseIf .DatabaseType = "My Sql" Then
                        ' The "My Sql" type uses an ODBC driver string instead of an OLE DB
                        ' provider, and the same type test below routes it to
                        ' AddDeviceLogsToParallelMySqlDatabase. Any DatabaseType not matched here
                        ' leaves sConnection empty and still goes to
                        ' AddDeviceLogsToParallelDatabase.
                        sConnection = "DRIVER={MySQL ODBC 5.1 Driver};SERVER=" & .ServerName & ";Port=" & .Port & ";DATABASE=" & .DatabaseName & ";UID=" & .DatabaseUserName & ";PASSWORD=" & sDatabasePassword & ";"
                    End If

                    ' objError is local and is not returned, so a message set by the add routines
                    ' does not reach this method's caller.
                    objError.Message = ""
                    If .DatabaseType = "My Sql" Then
                        AddDeviceLogsToParallelMySqlDatabase(SQLQuery, sSelectTemp, sConnection, objError)
                    Else
                        AddDeviceLogsToParallelDatabase(SQLQuery, sSelectTemp, sConnection, objError)
                    End If
                Catch ex As Exception
                End Try
            End With
        End Sub
        ''' <summary>
        ''' Numeric work codes are written as bare numbers in invariant form: " 12 " becomes 12, and
        ''' "1e3" becomes 1000 because NumberStyles.Float allows exponents. Anything else becomes a
        ''' quoted string with single quotes doubled, so A'B becomes 'A''B'. For "My Sql",
        ''' backslashes are doubled first because MySQL reads a backslash as an escape in string
        ''' literals by default, so A\B becomes 'A\\B'.
        ''' </summary>
        Private Shared Function WorkCodeLiteral(ByVal sWorkCode As String, ByVal sDatabaseType As String) As String
            Dim dValue As Decimal
            If Decimal.TryParse(Trim(sWorkCode), NumberStyles.Float, CultureInfo.InvariantCulture, dValue) Then
                Return dValue.ToString(CultureInfo.InvariantCulture)
            End If
            Dim sValue As String = sWorkCode
            If sDatabaseType = "My Sql" Then
                sValue = Replace(sValue, "\", "\\")
            End If
            Return "'" & Replace(sValue, "'", "''") & "'"
        End Function
        ''' <summary>
        ''' EmployeeId is reset to 0 and stays 0 unless an employee row is found or created.
        ''' EmployeeName, CompanyId and intPrivilege are written only when an existing row is read.
        ''' For a created employee they keep the caller's values, and the caller's intPrivilege
        ''' becomes the new row's C7.
        ''' </summary>
        Public Shared Sub getEmployeeIdbyDeviceCodeForWeb(ByVal DeviceCode As String, ByVal LoginUserId As Integer, ByRef EmployeeId As Integer, ByRef objError As ErrorObj, ByRef intPrivilege As Integer, ByVal DeviceId As String, ByVal MasterId As String, Optional ByRef EmployeeName As String = "", Optional ByRef CompanyId As Integer = 0)
            EmployeeId = 0
            ' objError is replaced with a new instance, so a caller may pass Nothing.
            objError = New ErrorObj()
            objError.Message = ""
            Dim ConnPro As OleDb.OleDbConnection = Nothing

            Try
                setupDB1(ConnPro)
                ConnPro.Open()

                ' Only rows with RecordStatus=1 count. If several rows match, the first one the
                ' reader returns is used.
                Dim CmdSel As New OleDbCommand("Select EmployeeId,CompanyId, EmployeeName, C7 From Employees Where EmployeeCodeInDevice='" & Replace(Trim(DeviceCode), "'", "''") & "'  and RecordStatus=1 ")
                CmdSel.CommandType = CommandType.Text
                CmdSel.Connection = ConnPro
                CmdSel.CommandText = RefineQueryForWeb(CmdSel.CommandText, ConnPro)

                Dim DrSel As OleDbDataReader
                DrSel = CmdSel.ExecuteReader
                Dim CheckDrSel As Boolean = False
                If DrSel.Read = True Then
                    EmployeeId = DrSel.Item("EmployeeId")
                    EmployeeName = DrSel.Item("EmployeeName")
                    CompanyId = DrSel.Item("CompanyId")
                    Try
                        ' A C7 that cannot be read as a number (null) gives the privilege -1.
                        intPrivilege = DrSel.Item("C7")
                    Catch ex As Exception
                        intPrivilege = -1
                    End Try
                    CheckDrSel = True

                End If
                DrSel.Close()
                Try
                    ' When MasterId is 1 and a row was found, that employee's MasterDeviceId is
                    ' set to DeviceId. A MasterId that CDbl cannot convert throws inside this
                    ' inner Try, so only the update is skipped and the lookup result stands.
                    If CDbl(MasterId) = 1 And CheckDrSel = True Then
                        Dim cmd12 As New OleDbCommand("Update Employees set MasterDeviceId='" & Replace(DeviceId, "'", "''") & "' where EmployeeId=" & EmployeeId)
                        cmd12.CommandType = CommandType.Text
                        cmd12.Connection = ConnPro
                        cmd12.CommandText = RefineQueryForWeb(cmd12.CommandText, ConnPro)
                        cmd12.ExecuteNonQuery()

                    End If

                Catch ex As Exception

                End Try
                CmdSel.Dispose()

                ' No active employee carries this device code, so a default one is built. The
                ' device code serves as both employee code and name, and the employee is placed in
                ' company, department and category 1.
                If EmployeeId = 0 Then
                    Dim objDevices As New eTimeTrackLiteLibrary.Data.Master.Employee
                    objDevices.EmployeeCode = Trim(DeviceCode)
                    objDevices.EmployeeName = Trim(DeviceCode)
                    objDevices.DeviceCode = Trim(DeviceCode)
                    ' Fills StringCode and NumericCode from the employee code for the insert
                    ' below.
                    eTimeTrackLiteLibrary.Utilities.CommonFunctions.BreakStringIntoStringandNumber(objDevices.EmployeeCode, objDevices.StringCode, objDevices.NumericCode)
                    objDevices.CompanySName = "Default"
                    objDevices.CompanyId = 1
                    objDevices.DepartmentSName = "Default"
                    objDevices.DepartmentId = 1
                    objDevices.CategorySName = "Default"
                    objDevices.CategoryId = 1
                    objDevices.EmployementType = "Permanent"
                    objDevices.Gender = "Male"
                    objDevices.Status = "Working"
                    objDevices.Designation = ""
                    objDevices.HolidayGroup = -1
                    objDevices.Grade = ""
                    objDevices.ShiftGroupId = 0
                    objDevices.Team = ""
                    objDevices.Privilege = intPrivilege
                    objDevices.DeviceExpiryRule = 0
                    objDevices.DeviceExpirySartDate = "2000-01-01"
                    objDevices.DeviceExpiryEndDate = "2025-01-01"
                    objDevices.MasterId = 0
                    ' This CDbl runs outside the inner Try, so a non-numeric MasterId reaches the
                    ' outer Catch and is reported through objError. A MasterId of 1 also needs
                    ' DeviceId to convert with CInt.
                    If CDbl(MasterId) = 1 Then
                        objDevices.MasterId = CInt(DeviceId)
                    Else
                        objDevices.MasterId = 0
                    End If


                    ' The default record uses the device code as its employee code, so both
                    ' columns are checked. If a row matches only by employee code, nothing is
                    ' inserted and EmployeeId is that row's id.
                    Dim CmdS As OleDb.OleDbCommand = New OleDbCommand("Select EmployeeId From Employees Where ( EmployeeCode=  '" & Replace(Trim(objDevices.EmployeeCode), "'", "''") & "' or " & _
                                                                      "EmployeeCodeInDevice='" & Replace(Trim(objDevices.DeviceCode), "'", "''") & "' ) and EmployeeId <> " & objDevices.EmployeeId & " and RecordStatus=1 ", ConnPro)
                    Dim DrS As OleDb.OleDbDataReader = CmdS.ExecuteReader
                    If DrS.Read() = False Then
                        Try
                            Dim SqlStr As String
                            ' Text values taken from the device code are escaped by doubling
                            ' quotes, while the fixed defaults are written as they are.
                            ' RecordStatus is written as 1 so the new row is seen by the
                            ' active-only lookups.
                            SqlStr = "Insert into Employees(EmployeeName,EmployeeCode,Gender,CompanyId,DepartmentId,Designation," & _
                            "CategoryId,EmployementType,Status,DOJ,DOR,DOC,EmployeeCodeInDevice,StringCode,NumericCode,Location,Grade,Team,HolidayGroup,ShiftGroupId,ShiftRosterId,RecordStatus,C7,MasterDeviceId,DeviceExpiryRule,DeviceExpiryStartDate,DeviceExpiryEndDate,VerificationType) " & _
                            "values('" & Replace(Trim(objDevices.EmployeeName), "'", "''") & "','" & Replace(Trim(objDevices.EmployeeCode), "'", "''") & "','" & Trim(objDevices.Gender) & "','" & objDevices.CompanyId & "','" & objDevices.DepartmentId & "','" & objDevices.Designation & "','" & objDevices.CategoryId & "','" & objDevices.EmployementType & "','" & _
                            objDevices.Status & "','" & objDevices.DOJ.ToString("yyyy-MM-dd") & "','" & objDevices.DOR.ToString("yyyy-MM-dd") & "','" & objDevices.DOC.ToString("yyyy-MM-dd") & "','" & Replace(Trim(objDevices.DeviceCode), "'", "''") & "','" & Replace(objDevices.StringCode, "'", "''") & "','" & Replace(objDevices.NumericCode, "'", "''") & "','" & objDevices.Location & "','" & objDevices.Grade & "','" & objDevices.Team & "'," & objDevices.HolidayGroup & "," & objDevices.ShiftGroupId & "," & objDevices.ShiftRosterId & ",1,'" & objDevices.Privilege & "','" & objDevices.MasterId & "'," & objDevices.DeviceExpiryRule & ",'" & objDevices.DeviceExpirySartDate & "','" & objDevices.DeviceExpiryEndDate & "','" & objDevices.VerificationType & "')"

                            Dim cmd As OleDb.OleDbCommand = New OleDbCommand

                            cmd.Connection = ConnPro
                            cmd.CommandText = RefineQueryForWeb(SqlStr, ConnPro)
                            cmd.ExecuteNonQuery()
                            cmd.Dispose()

                            Dim sSelectID As String
                            ' The new id is read back by the device code just stored.
                            sSelectID = "Select max(EmployeeId) From Employees where EmployeeCodeInDevice=? and RecordStatus=1"
                            Dim cmdIDSelect As OleDb.OleDbCommand = New OleDbCommand
                            Dim drIDSelect As OleDb.OleDbDataReader
                            cmdIDSelect.Connection = ConnPro
                            cmdIDSelect.CommandText = RefineQueryForWeb(sSelectID, ConnPro)
                            ' OleDb binds ? markers by position, not by the @ name given here, so
                            ' this single parameter fills the only marker.
                            cmdIDSelect.Parameters.AddWithValue("@EmployeeCodeInDevice", Trim(objDevices.DeviceCode))
                            drIDSelect = cmdIDSelect.ExecuteReader
                            If drIDSelect.Read Then
                                objDevices.EmployeeId = drIDSelect.Item(0)
                            End If
                            drIDSelect.Close()
                        Catch ex As Exception
                            ' If the insert or the id read-back fails, the code lookup is
                            ' repeated. A matching active row found now supplies the id and the
                            ' exception is dropped; the exception message is reported only when no
                            ' such row exists.
                            Dim DrSCheck As OleDb.OleDbDataReader
                            Dim CmdSCheck As OleDb.OleDbCommand = New OleDb.OleDbCommand("Select EmployeeId From Employees Where ( EmployeeCode=  '" & Replace(Trim(objDevices.EmployeeCode), "'", "''") & "' or " & _
                                                                      "EmployeeCodeInDevice='" & Replace(Trim(objDevices.DeviceCode), "'", "''") & "' ) and EmployeeId <> " & objDevices.EmployeeId & " and RecordStatus=1 ", ConnPro)
                            CmdSCheck.CommandText = RefineQueryForWeb(CmdSCheck.CommandText, ConnPro)
                            DrSCheck = CmdSCheck.ExecuteReader
                            If DrSCheck.Read Then
                                objDevices.EmployeeId = DrSCheck.Item(0)
                            Else
                                objError.Message = ex.Message
                            End If
                            DrSCheck.Close()
                        End Try
                    Else
                        objDevices.EmployeeId = DrS.Item(0)
                    End If

                    ' EmployeeId takes objDevices.EmployeeId, whether that came from the probe,
                    ' the read-back or the retry lookup.
                    EmployeeId = objDevices.EmployeeId
                    DrS.Close()
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                ' Cleanup runs in its own Try, so a failure while disposing cannot replace the
                ' message already in objError.
                Try
                    objOleDBCommand.Dispose()
                    If ConnPro.State <> ConnectionState.Closed Then
                        ConnPro.Close()
                    End If
                    ConnPro.Dispose()
                Catch ex As Exception
                End Try
            End Try
        End Sub
        ''' <summary>
        ''' Records one device operation per SerialNumber and DeviceOperationLogExecutedOn pair; a
        ''' repeated pair finds the existing row, and nothing is inserted. objError is not created
        ''' here, so the caller must pass an instance, and any failure writes its message there.
        ''' </summary>
        Public Shared Sub AddDeviceOperationLogs(ByVal DeviceOperationLogCode As Integer, ByVal DeviceOperationLogExecutedOn As String, ByVal SerialNumber As String, ByRef objError As ErrorObj)
            Dim sqlConnection As OleDbConnection = Nothing

            Try
                DatabaseConnection.setupDB1(sqlConnection)
                sqlConnection.Open()
                ' DeviceOperationLogExecutedOn is compared as quoted text. The caller must
                ' therefore pass it in the same form each time for a duplicate to be detected.
                Dim cmd1 As OleDbCommand = New OleDbCommand("Select 1 from DeviceOperationLogs where SerialNumber='" & Replace(SerialNumber, "'", "''") & "' and DeviceOperationLogExecutedOn='" & Replace(DeviceOperationLogExecutedOn, "'", "''") & "'")
                cmd1.CommandType = CommandType.Text
                cmd1.Connection = sqlConnection
                cmd1.CommandText = RefineQueryForWeb(cmd1.CommandText, sqlConnection)
                Dim sdr = cmd1.ExecuteReader
                cmd1.Dispose()
                ' The insert runs only when the probe returned no row. DeviceOperationLogCode is
                ' an integer and goes in unquoted.
                If sdr.Read = False Then

                    Dim cmd As OleDbCommand = New OleDbCommand("Insert into DeviceOperationLogs(DeviceOperationLogCode, DeviceOperationLogExecutedOn, SerialNumber) " & _
                                                               "values(" & DeviceOperationLogCode & ",'" & Replace(DeviceOperationLogExecutedOn, "'", "''") & "','" & Replace(SerialNumber, "'", "''") & "')")
                    cmd.CommandType = CommandType.Text
                    cmd.Connection = sqlConnection
                    cmd.CommandText = RefineQueryForWeb(cmd.CommandText, sqlConnection)
                    cmd.ExecuteNonQuery()
                End If
                sdr.Close()
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Try
                    objOleDBCommand.Dispose()
                    If sqlConnection.State <> ConnectionState.Closed Then
                        sqlConnection.Close()
                    End If
                    sqlConnection.Dispose()
                Catch ex As Exception
                End Try
            End Try
        End Sub
    End Class
End Namespace
