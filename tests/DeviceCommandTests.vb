Imports eTimeTrackLiteLibrary.Data.Master

' Device command queue.
Public Class DeviceCommandTests
    ''' <summary>
    ''' Inserts a device by concatenated SQL, quoting every value except MasterId. MasterId 0 leaves
    ''' the device without a master, and the highest DeviceId is taken as the new one.
    ''' </summary>
    Friend Shared Function AddDevice(ByVal strName As String, ByVal strSerial As String, Optional ByVal intMasterId As Integer = 0, Optional ByVal strFaceType As String = "Normal") As Integer
        Execute("insert into Devices (DeviceFName, DeviceSName, SerialNumber, DeviceType, FaceDeviceType, DeviceActivationCode, MasterId) values ('" & strName & "', '" & strName & "', '" & strSerial & "', 'Attendance', '" & strFaceType & "', '0', " & intMasterId & ")")
        Return CInt(Query("select max(DeviceId) from Devices").Rows(0)(0))
    End Function

    Private Shared Function NewCommand(ByVal strTitle As String, ByVal strText As String) As DeviceCommand
        Return New DeviceCommand With {.Title = strTitle, .Type = strTitle, .DeviceCommand = strText}
    End Function

    ''' <summary>
    ''' Fetches at most intTop pending commands for one serial and fails the test on any error
    ''' message. The ArrayList is converted for typed assertions.
    ''' </summary>
    Private Shared Function Pending(ByVal strSerial As String, Optional ByVal intTop As Integer = 25) As List(Of DeviceCommand)
        Dim lstCommands As New ArrayList
        Dim objError As New ErrorObj
        DeviceManagement.GetDeviceCommandsBySerialNumber(strSerial, lstCommands, objError, intTop)
        Assert.Equal("", objError.Message)
        Return lstCommands.Cast(Of DeviceCommand)().ToList()
    End Function

    ''' <summary>
    ''' The where argument is a master device id as text, and 0 lists the devices with no master.
    ''' </summary>
    Private Shared Function Devices(ByVal strWhere As String) As DataView
        Dim dv As DataView = Nothing
        Dim objError As New ErrorObj
        ServiceManagement.GetSlaveDeviceListByMaster(dv, strWhere, objError, "", "")
        Return dv
    End Function

    <Fact>
    Public Sub QueuesListsInOrderAndCompletesCommands()
        NewDatabase()
        AddDevice("Front", "SN200")
        Dim objError As New ErrorObj
        Dim intFirst, intSecond As Integer
        ' Each call passes the new command id back by reference, and the ids are asserted to be
        ' consecutive.
        DeviceManagement.AddDeviceCommand("SN200", NewCommand("Reboot", "C:1:REBOOT"), "2023-03-01 10:00:00", "1900-01-01", objError, intFirst)
        DeviceManagement.AddDeviceCommand("SN200", NewCommand("Clear Log", "C:2:CLEAR LOG"), "2023-03-01 10:01:00", "1900-01-01", objError, intSecond)
        DeviceManagement.AddDeviceCommand("SN200", NewCommand("Info", "C:3:INFO"), "2023-03-01 10:02:00", "1900-01-01", objError)
        ' This command is queued for another serial, so it never appears in the SN200 list.
        DeviceManagement.AddDeviceCommand("SN999", NewCommand("Info", "C:4:INFO"), "2023-03-01 10:03:00", "1900-01-01", objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(intFirst + 1, intSecond)

        ' With a limit of 2, only the two oldest commands come back, in creation order.
        Dim lstCommands As List(Of DeviceCommand) = Pending("SN200", 2)
        Assert.Equal(New String() {"C:1:REBOOT", "C:2:CLEAR LOG"}, lstCommands.Select(Function(c) c.DeviceCommand).ToArray())
        Assert.Equal(intFirst, lstCommands(0).DeviceCommandId)
        Assert.Equal("Reboot", lstCommands(0).Title)

        ' Marking a command Success takes it out of the pending list, and its row keeps the new
        ' status.
        DeviceManagement.UpdateDeviceCommandStatus(intFirst, "Success", "2023-03-01 10:05:00", objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(New String() {"Clear Log", "Info"}, Pending("SN200").Select(Function(c) c.Title).ToArray())
        Assert.Equal("Success", Query("select Status from DeviceCommands where DeviceCommandId=" & intFirst).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub ADoneDeleteUserCommandRemovesTheDeviceUser()
        NewDatabase()
        Dim intDeviceId As Integer = AddDevice("Front", "SN200")
        Execute("insert into Employees (EmployeeName, EmployeeCode, EmployeeCodeInDevice, RecordStatus) values ('Asha', '101', '101', 1)")
        Dim intEmployeeId As Integer = CInt(Query("select EmployeeId from Employees").Rows(0)(0))
        Dim objError As New ErrorObj
        ' The identical second call adds no second DeviceUsers row. The call also stamps the
        ' employee with the device id and today's enrolment date.
        ServiceManagement.InsertToDeviceUsers("", CStr(intDeviceId), intEmployeeId, "1", objError, "")
        ServiceManagement.InsertToDeviceUsers("", CStr(intDeviceId), intEmployeeId, "1", objError, "")
        Assert.Equal("", objError.Message)
        Assert.Equal(1, Query("select * from DeviceUsers").Rows.Count)
        Dim dt As DataTable = Query("select DeviceId, EnrolledDate from Employees")
        Assert.Equal(intDeviceId, CInt(dt.Rows(0)("DeviceId")))
        Assert.Equal(Today, CDate(dt.Rows(0)("EnrolledDate")).Date)

        Dim intCommandId As Integer
        DeviceManagement.AddDeviceCommand("SN200", NewCommand("Delete User 101", "C:1:DATA DELETE USERINFO PIN=101"), "2023-03-01", "1900-01-01", objError, intCommandId)
        ' A failed delete-user command leaves the device user in place, and only Success removes
        ' it.
        DeviceManagement.UpdateDeviceCommandStatus(intCommandId, "Failed", "2023-03-01", objError)
        Assert.Equal(1, Query("select * from DeviceUsers").Rows.Count)
        DeviceManagement.UpdateDeviceCommandStatus(intCommandId, "Success", "2023-03-01", objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(0, Query("select * from DeviceUsers").Rows.Count)
    End Sub

    <Fact>
    Public Sub QueuesAStoredUserOnceAPendingTitleButTemplatesEveryTime()
        NewDatabase()
        AddDevice("Front", "SN200")
        AddDevice("Rear", "SN201")
        ' These employee columns feed the fields of the generated user command checked below.
        Execute("insert into Employees (EmployeeName, EmployeeCode, EmployeeCodeInDevice, RecordStatus, C7, EmployeeDevicePassword, EmployeeRFIDNumber, EmployeeDeviceGroup, VerificationType, DeviceExpiryRule, DeviceExpiryStartDate, DeviceExpiryEndDate) " &
                "values ('Asha', '101', '101', 1, '14', '1234', '55501', '1', '15', 1, #2023-01-01#, #2023-12-31#)")
        Dim dvDevices As DataView = Devices("0")
        Assert.True(ServiceManagement.ExecuteDeviceCommands_AddUser("101", dvDevices, "", ""))
        ' The repeat queues no second Add User 101, as the single entry in the list shows. The
        ' fingerprint command given twice below is queued twice.
        Assert.True(ServiceManagement.ExecuteDeviceCommands_AddUser("101", dvDevices, "", ""))
        Dim objError As New ErrorObj
        ServiceManagement.AddDeviceCommand("SN200", NewCommand("Add User 101 Fingerprint 0", "C:1:DATA FP"), "2000-01-01", "1900-01-01", objError, "", "")
        ServiceManagement.AddDeviceCommand("SN200", NewCommand("Add User 101 Fingerprint 0", "C:1:DATA FP"), "2000-01-01", "1900-01-01", objError, "", "")
        Assert.Equal("", objError.Message)

        Dim lstCommands As List(Of DeviceCommand) = Pending("SN200")
        Assert.Equal(New String() {"Add User 101", "Add User 101 Fingerprint 0", "Add User 101 Fingerprint 0"}, lstCommands.Select(Function(c) c.Title).ToArray())
        ' The user command is tab-separated, ends with a line feed and keeps UniqueId where a
        ' number would go.
        Assert.Equal("C:UniqueId:DATA USER PIN=101" & vbTab & "Name=Asha" & vbTab & "Pri=14" & vbTab & "Passwd=1234" & vbTab & "Card=55501" & vbTab & "Grp=1" & vbTab & "Verify=15" & vbTab &
                     "Expires=1" & vbTab & "StartDatetime=2023-01-01" & vbTab & "EndDatetime=2023-12-31" & vbLf, lstCommands(0).DeviceCommand)
        ' Type is Add User even though the title also carries the code.
        Assert.Equal("Add User", Pending("SN201").Single().Type)
        ' The caller's creation date is replaced by the time of queuing.
        Assert.Equal(Today, CDate(lstCommands(1).CreationDate).Date)
    End Sub

    <Fact>
    Public Sub TemplateFacePictureAndBioDataCommandsGoToTheStoredDevices()
        NewDatabase()
        AddDevice("Front", "SN200")
        AddDevice("Android", "SN201", 0, "Android")
        ' The final check shows no command is ever queued for this device with an empty serial.
        AddDevice("Empty", "")
        Dim dvDevices As DataView = Devices("0")
        ' There are six devices: the three the schema seeds and the three added here.
        Assert.Equal(6, dvDevices.Count)

        ServiceManagement.ExecuteDeviceCommands_AddUserFingerPrint("101", "6", "FPDATA", dvDevices, "", "")
        ServiceManagement.ExecuteDeviceCommands_AddUserFace("101", "0", "FACEDATA", dvDevices, "", "")
        ' Face 121 is queued only for the Android device, and face 0 only for the normal one.
        ServiceManagement.ExecuteDeviceCommands_AddUserFace("101", "121", "PHOTO", dvDevices, "", "")
        ServiceManagement.ExecuteDeviceCommands_AddUserPic("101", "PICDATA", dvDevices, "", "")
        ' The second argument lands differently by kind: the palm's 3 becomes Index with No=0, and
        ' the face's 2 becomes No with Index=0. Version text 12.0 splits into MajorVer 12 and
        ' MinorVer 0.
        ServiceManagement.ExecuteDeviceCommands_AddUserBioData("101", "3", "PALMDATA", "12.0", dvDevices, "", "", "8", "Palm")
        ServiceManagement.ExecuteDeviceCommands_AddUserBioData("101", "2", "FACEBIO", "39.0", dvDevices, "", "", "1", "Face")
        ' The Live Face record reaches neither device's list.
        ServiceManagement.ExecuteDeviceCommands_AddUserBioData("101", "0", "LIVE", "1", dvDevices, "", "", "9", "Live Face")

        ' Size follows the data length, 6 for FPDATA and 7 for PICDATA, but the face line's SIZE
        ' does not. The picture's file name is the PIN plus .jpg.
        Assert.Equal(New String() {
            "C:UniqueId:DATA FP PIN=101" & vbTab & "FID=6" & vbTab & "Valid=1" & vbTab & "Size=6" & vbTab & "TMP=FPDATA" & vbLf,
            "C:UniqueId:DATA UPDATE FACE PIN=101" & vbTab & "FID=0" & vbTab & "SIZE=1648" & vbTab & "Valid=1" & vbTab & "TMP=FACEDATA" & vbLf,
            "C:UniqueId:DATA UPDATE USERPIC PIN=101" & vbTab & "FileName=101.jpg" & vbTab & "SIZE=7" & vbTab & "Content=PICDATA" & vbLf,
            "C:UniqueId:DATA UPDATE BIODATA Pin=101" & vbTab & "No=0" & vbTab & "Index=3" & vbTab & "Valid=1" & vbTab & "Duress=0" & vbTab & "Type=8" & vbTab & "MajorVer=12" & vbTab & "MinorVer=0" & vbTab & "Format=0" & vbTab & "Tmp=PALMDATA" & vbLf},
            Pending("SN200").Select(Function(c) c.DeviceCommand).ToArray())
        ' Palm bio data reaches both devices, but face bio data reaches only the Android one.
        Assert.Equal(New String() {"Add User 101 Fingerprint 6", "Add User 101 Face 121", "Add User Pic 101", "Add User 101 Palm 3", "Add User 101 Face 2"},
            Pending("SN201").Select(Function(c) c.Title).ToArray())
        Assert.Equal("C:UniqueId:DATA UPDATE BIODATA Pin=101" & vbTab & "No=2" & vbTab & "Index=0" & vbTab & "Valid=1" & vbTab & "Duress=0" & vbTab & "Type=1" & vbTab & "MajorVer=39" & vbTab & "MinorVer=0" & vbTab & "Format=0" & vbTab & "Tmp=FACEBIO" & vbLf,
            Pending("SN201")(4).DeviceCommand)
        Assert.Equal(0, Query("select * from DeviceCommands where SerialNumber=''").Rows.Count)
    End Sub

    <Fact>
    Public Sub CopiesACommandToTheSlavesOfAMaster()
        NewDatabase()
        Dim intMaster As Integer = AddDevice("Master", "SN300")
        AddDevice("Slave A", "SN301", intMaster)
        AddDevice("Slave B", "SN302", intMaster)
        AddDevice("Other", "SN303")
        Dim dvSlaves As DataView = Devices(CStr(intMaster))
        Assert.Equal(2, dvSlaves.Count)

        Dim objCommand As DeviceCommand = NewCommand("Add User 101", "C:1:DATA USER PIN=101")
        ' SSOurce and SPrevPage get empty text before the command is copied.
        objCommand.SSOurce = ""
        objCommand.SPrevPage = ""
        Dim objError As New ErrorObj
        For Each row As DataRowView In dvSlaves
            ' The same command object is queued for each slave serial read from the view.
            ServiceManagement.AddCommandToSlaveDevice(row("SerialNumber"), objCommand, "2023-03-01 10:00:00", "1900-01-01", objError)
        Next
        Assert.Equal("", objError.Message)
        Assert.Equal("C:1:DATA USER PIN=101", Pending("SN301").Single().DeviceCommand)
        Assert.Equal("Add User 101", Pending("SN302").Single().Title)
        ' A device under no master receives none of the copies.
        Assert.Empty(Pending("SN303"))

        ' A creation date that cannot be read leaves a message in objError.
        ServiceManagement.AddCommandToSlaveDevice("SN301", objCommand, "not a date", "1900-01-01", objError)
        Assert.NotEqual("", objError.Message)
    End Sub

    <Fact>
    Public Sub FindsTheMobileDeviceAndStoresTheActivationStatus()
        NewDatabase()
        ' The schema holds the Mobile device the upgrade seeds, after the manual-entry devices.
        Dim strDeviceId As String = Nothing
        ServiceManagement.GetMobileDeviceId(strDeviceId, "", "")
        ' The id comes back as text.
        Assert.Equal("3", strDeviceId)
        Dim intMobile As Integer = 3
        ' Gives the device a serial so it can be found by serial number.
        Execute("update Devices set SerialNumber='SN400' where DeviceId=" & intMobile)

        ' The code a device must carry: its serial's character sum, reversed, into "1020304050607".
        Dim strCode As String = Nothing
        ServiceManagement.GetActualDeviceActivationCode("SN400", strCode)
        Assert.Equal("1020304350697", strCode)
        ' Stores the matching code and clears the master before the lookup.
        Execute("update Devices set DeviceActivationCode='1020304350697', MasterId=0 where DeviceId=" & intMobile)
        Dim intDeviceId As Integer, strMasterId As String = "", strFaceType As String = "", strStoredCode As String = ""
        Dim objError As New ErrorObj
        ' Fills the id, master id, face type and stored activation code through its by-reference
        ' arguments.
        DeviceManagement.GetDeviceIdBySerialNumber("SN400", intDeviceId, strMasterId, strFaceType, objError, strStoredCode)
        Assert.Equal("", objError.Message)
        Assert.Equal(intMobile, intDeviceId)
        Assert.Equal(strCode, strStoredCode)
        ' The activation status is written to the device's C3 column.
        ServiceManagement.UpdateDeviceValidActivationStaus("SN400", "Valid", "", "")
        Assert.Equal("Valid", Query("select C3 from Devices where DeviceId=" & intMobile).Rows(0)(0))
        Execute("delete from Devices where DeviceId=" & intMobile)
        ServiceManagement.GetMobileDeviceId(strDeviceId, "", "")
        ' With the device gone, the lookup reports 0.
        Assert.Equal("0", strDeviceId)
    End Sub
End Class
