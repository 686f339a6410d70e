Imports System.Data.Odbc
Imports eTimeTrackLiteLibrary.Data.Master

' Devices, punches in, biometric templates, log and FTP record formats.
Public Class DeviceTests
    ''' <summary>
    ''' Drives the device layer against a fresh database: adding, validating, updating and deleting
    ''' devices, storing punches in per-month log tables with a direction, recording device
    ''' requests, matching device codes to employees, enrolling biometric templates and pictures,
    ''' and saving the log and FTP export formats. NewDevice, NewPunch and NewFormat build fully
    ''' filled records, so each test changes only the field it checks. Many calls hand results back
    ''' through ByRef arguments (device ids, employee ids, privileges, whole settings lists), and
    ''' later calls in a test depend on those values.
    ''' </summary>
    Friend Shared Function NewDevice(ByVal strName As String, ByVal strSerial As String, ByVal strDirection As String) As Device
        Dim objDevice As New Device
        objDevice.DeviceFName = strName & " Gate"
        objDevice.DeviceSName = strName
        objDevice.SerialNumber = strSerial
        objDevice.DeviceDirection = strDirection
        objDevice.ConnectionType = "Tcp/IP"
        objDevice.IpAddress = "127.0.0.1"
        objDevice.CommKey = "0"
        objDevice.TimeZone = "330"
        objDevice.TimeOut = "300"
        objDevice.DownLoadType = "1"
        objDevice.DeviceType = "Attendance"
        objDevice.DeviceLocation = "Hall"
        Return objDevice
    End Function

    ''' <summary>
    ''' The device code and employee code are the same string and the download date is fixed; the
    ''' log date text decides the month table, so 2023-03-15 lands in DeviceLogs_3_2023.
    ''' </summary>
    Friend Shared Function NewPunch(ByVal intDeviceId As Integer, ByVal strCode As String, ByVal strLogDate As String) As DeviceLogs
        Dim objLog As New DeviceLogs
        objLog.DeviceId = intDeviceId
        objLog.DeviceEmpCode = strCode
        objLog.EmployeeCode = strCode
        objLog.LogDateInString = strLogDate
        objLog.DownloadDate = "2023-03-20 08:00:00"
        objLog.WorkCode = "0"
        objLog.PunchDirectionId = 1
        Return objLog
    End Function

    <Fact>
    Public Sub AddsReadsUpdatesListsAndDeletesDevices()
        NewDatabase()
        Dim objError As New ErrorObj
        Dim intDeviceId As Integer
        DeviceManagement.AddDevice(intDeviceId, NewDevice("Front", "SN100", "in"), objError)
        Assert.Equal("", objError.Message)
        ' The test expects id 4 for the first device added to a fresh database, so it rests on
        ' what NewDatabase seeds.
        Assert.Equal(4, intDeviceId)

        Dim objDevice As Device = NewDevice("Rear", "SN101", "out")
        objDevice.DeviceId = intDeviceId
        ' The update keeps the id but changes names, serial and direction; the old serial SN100
        ' stops matching, as checked further down.
        DeviceManagement.UpdateDeviceById(objDevice, objError)
        Assert.Equal("", objError.Message)
        Dim dvDevices As DataView = Nothing
        DeviceManagement.GetDeviceDetails(dvDevices, objError, "DeviceSName")
        ' The Mobile device comes first.
        Assert.Equal(2, dvDevices.Count)
        Assert.Equal("Mobile", dvDevices(0)("DeviceSName"))
        Assert.Equal("Rear Gate", dvDevices(1)("DeviceFName"))
        ' The serial is read from the column SerialNumber1, and a device saved without a face type
        ' reads back as Normal.
        Assert.Equal("SN101", dvDevices(1)("SerialNumber1"))
        Assert.Equal("out", dvDevices(1)("DeviceDirection"))
        Assert.Equal("Normal", dvDevices(1)("FaceDeviceType"))

        Dim lstDevices As New ArrayList
        DeviceManagement.GetDeviceNamesList(lstDevices, objError)
        ' The names list has one entry while the view has two, so the Mobile device is left out of
        ' this list.
        Assert.Equal(1, lstDevices.Count)
        Assert.Equal("Rear", DirectCast(lstDevices(0), RecordList).Name)

        DeviceManagement.AddDeviceStatus(intDeviceId, "Online", objError)
        DeviceManagement.AddDeviceStatus(intDeviceId, "Offline", objError)
        ' Three status calls give two log rows below: a repeat of the last status adds none.
        DeviceManagement.AddDeviceStatus(intDeviceId, "Offline", objError)
        Dim dvStatus As DataView = Nothing
        ' The filter 1=1 selects every status row.
        DeviceManagement.GetDeviceStatusLogsWithFilterExpression(dvStatus, "1=1", objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(2, dvStatus.Count)

        ' The device service asks by serial number: the old one is gone with the update.
        Dim blnNew, blnOld As Boolean
        DeviceManagement.CheckExistenceOfDevice("SN101", blnNew, objError)
        DeviceManagement.CheckExistenceOfDevice("SN100", blnOld, objError)
        Assert.True(blnNew)
        Assert.False(blnOld)
        ' The stamp is found by serial number and read back unchanged as the text 4711.
        DeviceManagement.UpdateDeviceOpStampBySerialNumber("SN101", "4711", objError)
        Assert.Equal("", objError.Message)
        Assert.Equal("4711", Query("select OpStamp from Devices where DeviceId=" & intDeviceId).Rows(0)(0))

        DeviceManagement.DeleteDeviceById(intDeviceId, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(0, Query("select * from Devices where DeviceId=" & intDeviceId).Rows.Count)
    End Sub

    <Fact>
    Public Sub RefusesDuplicateSerialNumberShortNameAndEmptyName()
        NewDatabase()
        Dim objError As New ErrorObj
        Dim intDeviceId As Integer
        DeviceManagement.AddDevice(intDeviceId, NewDevice("Front", "SN100", "in"), objError)
        ' ValidateDevice returns the message text instead of filling an ErrorObj; a serial already
        ' stored is refused whatever the names.
        Assert.Equal("Device Serial Number is Already Exists", DeviceManagement.ValidateDevice(NewDevice("Other", "SN100", "in")))
        Dim objSameName As Device = NewDevice("Front", "SN200", "in")
        objSameName.DeviceFName = "Another Gate"
        ' Only the short name matches the stored device here (new serial, other full name), so
        ' short names must be unique on their own.
        Assert.Equal("Device Short Name is Already Exists", DeviceManagement.ValidateDevice(objSameName))
        ' AddDevice runs the checks too and leaves the refusal message in objError.
        DeviceManagement.AddDevice(intDeviceId, NewDevice("", "SN300", "in"), objError)
        Assert.Equal("Please Enter Short Name.", objError.Message)
    End Sub

    <Fact>
    Public Sub StoresPunchesInTheMonthTableWithTheDeviceDirection()
        NewDatabase()
        Dim objError As New ErrorObj
        Dim intInDevice, intFreeDevice As Integer
        DeviceManagement.AddDevice(intInDevice, NewDevice("Front", "SN100", "in"), objError)
        DeviceManagement.AddDevice(intFreeDevice, NewDevice("Rear", "SN101", "inout"), objError)

        ' The in device stores in for the first punch; the inout device's later punch of the same
        ' code and day is stored as out.
        DeviceManagement.AddDeviceLogs(NewPunch(intInDevice, "101", "2023-03-15 09:05:00"), objError)
        Assert.Equal("", objError.Message)
        DeviceManagement.AddDeviceLogs(NewPunch(intFreeDevice, "101", "2023-03-15 18:10:00"), objError)
        Assert.Equal("", objError.Message)
        ' Both March 2023 punches go to DeviceLogs_3_2023, the table named by month and year.
        Dim dt As DataTable = Query("select UserId, Direction, C1 from DeviceLogs_3_2023 order by LogDate")
        Assert.Equal(2, dt.Rows.Count)
        Assert.Equal("in", dt.Rows(0)("Direction"))
        Assert.Equal("out", dt.Rows(1)("Direction"))
        ' PunchTimeDetails also gets a row per punch, one of them marked in.
        Assert.Equal(1, Query("select * from PunchTimeDetails where tktno='101' and INOUT='in'").Rows.Count)

        ' Same device, code and time again is reported as duplicate, and neither table grows.
        DeviceManagement.AddDeviceLogs(NewPunch(intInDevice, "101", "2023-03-15 09:05:00"), objError)
        Assert.Equal("duplicate", objError.Message)
        Assert.Equal(2, Query("select * from DeviceLogs_3_2023").Rows.Count)
        Assert.Equal(2, Query("select * from PunchTimeDetails").Rows.Count)

        ' An April date fills DeviceLogs_4_2023, which the March punches never touched.
        DeviceManagement.AddDeviceLogsForWeb(NewPunch(intInDevice, "102", "2023-04-01 08:00:00"), objError)
        Assert.Equal("", objError.Message)
        Assert.Equal("in", Query("select Direction from DeviceLogs_4_2023 where UserId='102'").Rows(0)(0))
        ' The day's earlier punches stand in the month table only: one before 10:00 makes the next "in".
        Assert.Equal("in", DeviceManagement.GetLastDirection(#3/15/2023 10:00:00 AM#, "101", objError))

        Dim objPhoto As DeviceLogs = NewPunch(intInDevice, "101", "2023-03-15 09:05:00")
        objPhoto.FileName = "101.jpg"
        ' A new ErrorObj drops the duplicate message from above, so the check below sees only this
        ' call's result.
        objError = New ErrorObj
        ' The stored punch with the same log time gets the file name and image bytes, read back
        ' byte for byte below.
        DeviceManagement.UpdateAttendancePhoto(objPhoto, New Byte() {1, 2, 3}, New ParallelDatabaseDetails, objError)
        Assert.Equal("", objError.Message)
        dt = Query("select FileName, EmployeeImage from DeviceLogs_3_2023 where LogDate=#2023-03-15 09:05:00#")
        Assert.Equal("101.jpg", dt.Rows(0)("FileName"))
        Assert.Equal(New Byte() {1, 2, 3}, DirectCast(dt.Rows(0)("EmployeeImage"), Byte()))
    End Sub

    <Fact>
    Public Sub RecordsDeviceRequestsAndFindsOrCreatesTheEmployeeOfADeviceCode()
        NewDatabase()
        Dim objError As New ErrorObj
        Dim intDeviceId As Integer
        DeviceManagement.AddDevice(intDeviceId, NewDevice("Front", "SN100", "in"), objError)
        ' The first argument is the operation log code, read back as 4 below.
        DeviceManagement.AddDeviceOperationLogs(4, "2023-03-15 09:00:00", "SN100", objError)
        ' A second operation of the same device at the same time is dropped.
        DeviceManagement.AddDeviceOperationLogs(5, "2023-03-15 09:00:00", "SN100", objError)
        DeviceManagement.AddDeviceErrorMessage("SN100", "Bad record", "OPLOG 4", "2023-03-15 09:00:00", objError)
        ' The photo stamp is set by serial number, the same way the op stamp was set above.
        ServiceManagement.UpdateDevicePhotoStampBySerialNumber("SN100", "9999", objError, "", "")
        Assert.Equal("", objError.Message)
        ' Single fails if the second operation at the same time had been stored.
        Assert.Equal(4, Query("select DeviceOperationLogCode from DeviceOperationLogs").Rows.Cast(Of DataRow).Single()(0))
        Assert.Equal("Bad record", Query("select ErrorMessage from DeviceErrorMessages where SerialNumber='SN100'").Rows(0)(0))
        Assert.Equal("9999", Query("select AttPhotoStamp from Devices where SerialNumber='SN100'").Rows(0)(0))

        ' The employee has device code 101 and C7 set to 3; the lookup below returns privilege 3,
        ' so the privilege is read from C7.
        Execute("insert into Employees (EmployeeName, EmployeeCode, EmployeeCodeInDevice, CompanyId, RecordStatus, C7) values ('Asha', 'E101', '101', 2, 1, '3')")
        Dim intEmployeeId, intPrivilege, intCompanyId As Integer
        Dim strName As String = ""
        ' Employee id and privilege come back through ByRef arguments; name and company id are
        ' filled too but not checked.
        DeviceManagement.getEmployeeIdbyDeviceCodeForWeb("101", 1, intEmployeeId, objError, intPrivilege, CStr(intDeviceId), "1", strName, intCompanyId)
        Assert.Equal(1, intEmployeeId)
        Assert.Equal(3, intPrivilege)
        intEmployeeId = 0
        DeviceManagement.GetEmployeeIdByEmployeeDeviceCode("101", intEmployeeId)
        Assert.Equal(1, intEmployeeId)
        ' A device code that is another active employee's code gives that employee.
        ServiceManagement.getEmployeeIdbyDeviceCodeForWeb("", "E101", 1, intEmployeeId, objError, intPrivilege, "", CStr(intDeviceId), "0")
        Assert.Equal(1, intEmployeeId)
        DeviceManagement.getEmployeeIdbyDeviceCodeForWeb("E101", 1, intEmployeeId, objError, intPrivilege, CStr(intDeviceId), "0")
        Assert.Equal(1, intEmployeeId)
        ' An unknown code becomes a default employee with the device's privilege, found again later.
        intPrivilege = 14
        ' The first call with privilege 14 creates employee 2; the second starts with 0 and gets
        ' 14 back, so the privilege was stored with the new employee.
        ServiceManagement.getEmployeeIdbyDeviceCodeForWeb("", "202", 1, intEmployeeId, objError, intPrivilege, "", CStr(intDeviceId), "0")
        intPrivilege = 0
        ServiceManagement.getEmployeeIdbyDeviceCodeForWeb("", "202", 1, intEmployeeId, objError, intPrivilege, "", CStr(intDeviceId), "0")
        Assert.Equal("", objError.Message)
        Assert.Equal(2, intEmployeeId)
        Assert.Equal(14, intPrivilege)

        Dim dvDevices As DataView = Nothing
        ' The slave list for master 0 gives the devices that receive the picture command.
        ServiceManagement.GetSlaveDeviceListByMaster(dvDevices, "0", objError, "", "")
        ' The picture goes to BIOPhoto1, and a command titled with the device code 202 is queued
        ' for SN100 with the content at its end.
        ServiceManagement.SaveEmployeeBioPic("", 2, "UElD", objError, "", dvDevices, "202")
        Assert.False(IsDBNull(Query("select BIOPhoto1 from Employees where EmployeeId=2").Rows(0)(0)))
        Assert.EndsWith("Content=UElD" & vbLf, CStr(Query("select DeviceCommand from DeviceCommands where SerialNumber='SN100' and Title='Add User Pic 202'").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub EnrolsTemplatesSentByDevicesAndTheWeb()
        NewDatabase()
        Dim objError As New ErrorObj
        Dim strName As String = ""
        ' A template for a device code no employee has creates that employee; the same template
        ' again replaces the stored one.
        Dim objBio As New EmployeeBio With {.EmployeeCodeInDevice = "201", .BioType = "Fingerprint", .BioVersion = "10", .BioId = "3", .Bio = "FP3", .Group = "1"}
        ' The card number 55501 given here is read back later from EmployeeRFIDNumber.
        DeviceManagement.AddEmployeeBio(objBio, "1234", "55501", strName, objError)
        objBio.Bio = "FP3B"
        DeviceManagement.AddEmployeeBio(objBio, "1234", "55501", strName, objError)
        ' The created employee's name comes back as its device code 201.
        Assert.Equal("201", strName)
        ' Single shows the second template call reused the employee instead of adding another.
        Dim intEmployeeId As Integer = CInt(Query("select EmployeeId from Employees").Rows.Cast(Of DataRow).Single()(0))

        ' The web stores templates by their index, or one at the sensor id given; an empty card
        ' keeps the stored one.
        DeviceManagement.SaveEmployeeBioForWeb(intEmployeeId, "Ravi", "", "", 0, New ArrayList From {"W0", "W1"}, "", "10", objError)
        DeviceManagement.SaveEmployeeBioForWeb(intEmployeeId, "", "", "", 0, New ArrayList From {"W5"}, "", "10", objError, 5)
        Assert.Equal("", objError.Message)
        Assert.Equal("55501", Query("select EmployeeRFIDNumber from Employees").Rows(0)(0))
        ' Sorted by BioId: W0 and W1 at 0 and 1, the device template FP3B at 3 having replaced
        ' FP3, and W5 at 5.
        Assert.Equal("W0,W1,FP3B,W5", String.Join(",", Query("select Bio from EmployeesBio order by BioId").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0)))))

        ' Raw bytes need a parameterised command; with ODBC the ? placeholder is bound by
        ' position, so the parameter name does not decide the match.
        Dim cmdPhoto As Object = NewCommand("update Employees set BIOPhotoPic=?")
        cmdPhoto.Parameters.AddWithValue("@BIOPhotoPic", New Byte() {1, 2, 3})
        DatabaseConnection.MyExecuteNonQuery(cmdPhoto)
        Dim strCode As String = ""
        Dim bytPic As Byte() = Nothing
        ' Code and picture bytes come back through the ByRef arguments.
        DeviceManagement.GetEmployeeBioPicByEmployeeDeviceCode("201", strCode, objError, bytPic)
        Assert.Equal("201", strCode)
        Assert.Equal(New Byte() {1, 2, 3}, bytPic)
    End Sub

    <Fact>
    Public Sub XorCipherTwiceGivesTheInputBack()
        Dim strLog As String = "101" & vbTab & "2023-03-15 09:05:00"
        ' Applying the cipher once must change the text and applying it again must restore it, as
        ' XOR with the same key undoes itself.
        Dim strOnce As String = ServiceManagement.DecryptLogs_XORCipher(strLog)
        Assert.NotEqual(strLog, strOnce)
        Assert.Equal(strLog, ServiceManagement.DecryptLogs_XORCipher(strOnce))
    End Sub

    <Fact>
    Public Sub SavesReadsAndDeletesBiometricTemplates()
        NewDatabase()
        Execute("insert into Employees (EmployeeName, EmployeeCode, EmployeeCodeInDevice, Status, RecordStatus) values ('Asha', '101', '101', 'Working', 1)")
        Dim intEmployeeId As Integer = CInt(Query("select EmployeeId from Employees").Rows(0)(0))
        Dim objError As New ErrorObj
        ' FPDATA0 and FPDATA6 are stored at the ids in the last list, 0 and 6, under version 10.
        DeviceManagement.SaveEmployeeBio(intEmployeeId, "1234", "55501", 0, New ArrayList From {"FPDATA0", "FPDATA6"}, "", "10", objError, New ArrayList From {0, 6}, "")
        DeviceManagement.SaveEmployeePrivilege(intEmployeeId, "14", objError)
        Dim objPalm As New BioDataBioTemplate With {.BiodataTemplate = "PALMDATA", .BiodataIndex = 0, .Version = "1"}
        DeviceManagement.SaveEmployeePalm(intEmployeeId, New List(Of BioDataBioTemplate) From {objPalm}, objError)
        Assert.Equal("", objError.Message)

        Dim strFP As String = "", strFPID As String = ""
        ' Templates and ids each come back comma-joined with a trailing comma after every item, so
        ' two templates give FPDATA0,FPDATA6, and 0,6,.
        DeviceManagement.GetEmpFPByEmpDeviceCode("101", strFP, strFPID, objError, "10")
        Assert.Equal("FPDATA0,FPDATA6,", strFP)
        Assert.Equal("0,6,", strFPID)
        Dim dt As DataTable = Query("select C7, EmployeeDevicePassword, EmployeeRFIDNumber from Employees")
        ' SaveEmployeePrivilege stored the privilege 14 in C7.
        Assert.Equal("14", dt.Rows(0)("C7"))
        Assert.Equal("55501", dt.Rows(0)("EmployeeRFIDNumber"))
        Assert.Equal("PALMDATA", Query("select Bio from EmployeesBio where BioType='Palm'").Rows(0)(0))

        DeviceManagement.DeleteEmployeeFpByEmployeeId(intEmployeeId, objError)
        Dim lstBio As New ArrayList
        DeviceManagement.GetEmployeeBioDetailsByEmployeeId(lstBio, intEmployeeId, objError)
        Assert.Equal("", objError.Message)
        ' Only the fingerprints go; the palm template stays.
        Assert.Equal(1, lstBio.Count)
        Assert.Equal("Palm", DirectCast(lstBio(0), EmployeeBio).BioType)
    End Sub

    ''' <summary>
    ''' A custom comma-separated format with three fields, code, punch time and direction; tests
    ''' change one value at a time to hit a single validation rule.
    ''' </summary>
    Private Shared Function NewFormat() As FormatSettings
        Dim objFormat As New FormatSettings
        objFormat.UploadlogToTxtFile = True
        objFormat.FileName = "yyyyMMdd"
        objFormat.PrefixFileName = "LOG"
        objFormat.FileExtenstion = "txt"
        objFormat.FieldSeperator = "Comma"
        objFormat.Field_1_Name = "Employee code"
        objFormat.Field_2_Name = "Punch DateTime"
        objFormat.Field_3_Name = "Direction"
        objFormat.Field_2_Format = "yyyy-MM-dd HH:mm"
        objFormat.In_Dir_txtbox_Value = "I"
        objFormat.Out_Dir_txtbox_Value = "O"
        objFormat.FTPReportType = "Custom"
        objFormat.HostName = "127.0.0.1"
        objFormat.Port = "21"
        ' The FTP form hands on every one of its text boxes (an empty one as "").
        objFormat.EnableFTPSettings = "True"
        objFormat.SettingsType = "FTP"
        objFormat.UserName = "ftpuser"
        objFormat.UserPassword = ""
        objFormat.Directory = "/logs"
        objFormat.EnableProxy = "False"
        objFormat.ProxyAddress = ""
        objFormat.ProxyUserName = ""
        objFormat.ProxyPassword = ""
        objFormat.DailyRunTime = "23:00"
        objFormat.LastRunTime = ""
        Return objFormat
    End Function

    <Fact>
    Public Sub SavesAndReadsLogAndFtpRecordFormats()
        NewDatabase()
        Dim objError As New ErrorObj
        DeviceManagement.SaveFormatSettings(NewFormat(), objError)
        Assert.Equal("", objError.Message)
        Dim blnStatus, blnSql, blnAccess, blnOracle As Boolean
        ' The 28 ByRef strings are filled by position into slots 0 to 27: s(1) is the prefix, s(3)
        ' the separator, s(5) the second field name, s(14) its format and s(24) the in-direction
        ' text.
        Dim s(27) As String
        DeviceManagement.GetLogRecordsFormatSettings(blnStatus, s(0), s(1), s(2), s(3), s(4), s(5), s(6), s(7), s(8), s(9), s(10), s(11), s(12), s(13), s(14), s(15), s(16), s(17), s(18), s(19), s(20), s(21), s(22), s(23), s(24), s(25), s(26), s(27), blnSql, blnAccess, blnOracle, objError)
        Assert.Equal("", objError.Message)
        Assert.True(blnStatus)
        Assert.Equal("LOG", s(1))
        Assert.Equal("Comma", s(3))
        Assert.Equal("Punch DateTime", s(5))
        Assert.Equal("yyyy-MM-dd HH:mm", s(14))
        Assert.Equal("I", s(24))

        DeviceManagement.SaveFTPFormatSettings(NewFormat(), objError)
        Assert.Equal("", objError.Message)
        ' f holds 42 strings: 28 come before the three Boolean flags and 14 after; the read also
        ' fills objRead, checked here for the first field name.
        Dim f(41) As String
        Dim objRead As New FormatSettings
        DeviceManagement.GetFTPRecordsFormatSettings(blnStatus, f(0), f(1), f(2), f(3), f(4), f(5), f(6), f(7), f(8), f(9), f(10), f(11), f(12), f(13), f(14), f(15), f(16), f(17), f(18), f(19), f(20), f(21), f(22), f(23), f(24), f(25), f(26), f(27), blnSql, blnAccess, blnOracle, f(28), f(29), f(30), f(31), f(32), f(33), f(34), f(35), f(36), f(37), f(38), f(39), f(40), f(41), objError, objRead)
        Assert.Equal("", objError.Message)
        Assert.Equal("127.0.0.1", f(30))
        Assert.Equal("Custom", f(40))
        Assert.Equal("Employee code", objRead.Field_1_Name)

        Dim objRepeated As FormatSettings = NewFormat()
        objRepeated.Field_4_Name = "Direction"
        ' Direction named as both third and fourth field is refused, with the message left in
        ' objError.
        Assert.False(DeviceManagement.Validation(objRepeated, objError))
        Assert.Equal("Please Select  distinct DIRECTION Data field.", objError.Message)
        ' The FTP form's extension rules hold only for the custom report.
        objRepeated = NewFormat()
        objRepeated.FileExtenstion = "text"
        ' The four-letter extension breaks the three-character limit; with the report type Daily
        ' the same settings pass.
        Assert.False(DeviceManagement.ValidationFTP(objRepeated, objError))
        Assert.Equal("File Extension Length must not be greater than 3", objError.Message)
        objRepeated.FTPReportType = "Daily"
        Assert.True(DeviceManagement.ValidationFTP(objRepeated, objError))

        ' LastRunTime was stored empty by NewFormat; this call stamps the current time into it.
        ServiceManagement.UpdateFTPUploadSettings(objError, "", "")
        Assert.Equal("", objError.Message)
        Assert.StartsWith(Now.ToString("yyyy-MM-dd"), CStr(Query("select LastRunTime from FTPRecordFormat").Rows(0)(0)))

        ' Both files are read where the code looks for them, beside the application.
        Dim strTableFile As String = AppDomain.CurrentDomain.BaseDirectory & "\TableName.txt"
        Dim strMdbFile As String = AppDomain.CurrentDomain.BaseDirectory & "MDBDatabaseSettings.txt"
        File.WriteAllText(strTableFile, "PunchLogs" & vbCrLf)
        ' The table file's first line gives the table name; the MDB file's second line gives the
        ' database file name.
        File.WriteAllText(strMdbFile, "True" & vbCrLf & "Logs.mdb" & vbCrLf)
        Dim strTable As String = "", strMdb As String = ""
        Try
            DeviceManagement.GetTableName(strTable)
            DeviceManagement.GetMDBFileLocation(strMdb)
        Finally
            ' Deleting in Finally keeps a failed read from leaving these files in the application
            ' directory for later runs.
            File.Delete(strTableFile)
            File.Delete(strMdbFile)
        End Try
        Assert.Equal("PunchLogs", strTable)
        Assert.Equal("Logs.mdb", strMdb)
    End Sub

End Class
