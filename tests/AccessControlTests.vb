Imports eTimeTrackLiteLibrary.Data.Master

' Controllers, doors, controller logs, access cards, access groups, time zones, first
' cards, multi-card combinations, multi groups, linkage settings, geofences.
Public Class AccessControlTests
    ' A controller's address is only stored here; nothing connects to it.
    Private Shared Function NewController(ByVal strName As String, ByVal strIP As String) As Controller
        ' Builds a two-door controller that uses TCP/IP, so the serial port and baud rate stay
        ' blank. Location id 1 is set, but only the first test inserts a building location row.
        Dim objController As New Controller
        objController.ControllerName = strName
        objController.Type = "Two Door"
        objController.DoorCount = "2"
        objController.BuildingLocationId = 1
        objController.IsTCTIP = True
        objController.IPAddress = strIP
        objController.IPPortNo = "4370"
        objController.BaudRate = ""
        objController.SerialPortNo = ""
        Return objController
    End Function

    ''' <summary>
    ''' Adds the controller and fails the test at once on any error text. Callers then read
    ''' objController.ControllerId, so the add is expected to write the new id back into the same
    ''' object.
    ''' </summary>
    Private Shared Function AddController(ByVal strName As String, ByVal strIP As String) As Controller
        Dim objController As Controller = NewController(strName, strIP)
        Dim objError As New ErrorObj
        ControllerManagement.AddController(objController, objError)
        Assert.Equal("", objError.Message)
        Return objController
    End Function

    ''' <summary>
    ''' Collects door ids in the order the door list returns them. The result is an ArrayList so it
    ''' can be assigned straight to Controller.DoorIdList, and index 0 and 1 stand for the first and
    ''' second door.
    ''' </summary>
    Private Shared Function DoorIds(ByVal ControllerId As Integer) As ArrayList
        Dim arrDoors As New ArrayList, arrIds As New ArrayList
        DoorManagement.GetDoorListByControllerId(ControllerId, arrDoors, New ErrorObj)
        For Each objRecord As RecordList In arrDoors
            arrIds.Add(objRecord.Id)
        Next
        Return arrIds
    End Function

    ''' <summary>
    ''' Joins door names with commas, for example "Gate-1,Gate-2". It gives "" when the controller
    ''' has no doors, which is how the delete test checks that the doors went with their controller.
    ''' </summary>
    Private Shared Function DoorNames(ByVal ControllerId As Integer) As String
        Dim arrDoors As New ArrayList
        DoorManagement.GetDoorListByControllerId(ControllerId, arrDoors, New ErrorObj)
        Return String.Join(",", arrDoors.Cast(Of RecordList)().Select(Function(r) r.Name))
    End Function

    ''' <summary>
    ''' Inserts an active employee whose name also serves as every code, with company, department
    ''' and category ids of 1. The returned Employee carries only its id, taken as the largest
    ''' EmployeeId, so the new row must be the one with the highest id.
    ''' </summary>
    Private Shared Function NewEmployee(ByVal strName As String) As Employee
        Execute("INSERT INTO Employees (EmployeeName, EmployeeCode, StringCode, NumericCode, EmployeeCodeInDevice, CompanyId, DepartmentId, CategoryId, RecordStatus) VALUES ('" & strName & "', '" & strName & "', '" & strName & "', 0, '" & strName & "', 1, 1, 1, 1)")
        Return New Employee With {.EmployeeId = CInt(Query("SELECT max(EmployeeId) FROM Employees").Rows(0)(0))}
    End Function

    ''' <summary>
    ''' Gives the employees made by NewEmployee a company, department and category to join to. The
    ''' access-group test reads the department name back through the member listing.
    ''' </summary>
    Private Shared Sub NewOrganisation()
        Execute("INSERT INTO Companies (CompanySName) VALUES ('Acme')")
        Execute("INSERT INTO Departments (DepartmentSName) VALUES ('Sales')")
        Execute("INSERT INTO Categories (CategorySName) VALUES ('Staff')")
    End Sub

    <Fact>
    Public Sub AddsUpdatesAndDeletesControllerWithItsDoors()
        ' Gives the controller's building location id 1 a row before the controller is added.
        NewDatabase()
        Execute("INSERT INTO BuildingLocations (BuildingLocationName, RecordStatus) VALUES ('Head Office', 1)")
        Dim objError As New ErrorObj
        Dim objController As Controller = AddController("Gate", "127.0.0.1")
        ' Adding a two-door controller is expected to create one door per DoorCount, each named
        ' after the controller with "-1" and "-2" appended.
        Assert.Equal("Gate-1,Gate-2", DoorNames(objController.ControllerId))

        ' Renaming the controller is expected to rename its doors too, which the check below makes
        ' on the door list.
        objController.ControllerName = "Lobby"
        objController.IPPortNo = "5005"
        ControllerManagement.UpdateController(objController, objError)
        Assert.Equal("", objError.Message)
        ' Starts from an object holding only the id, so every value checked after the read comes
        ' from the database.
        Dim objRead As New Controller With {.ControllerId = objController.ControllerId}
        ControllerManagement.GetControllerDetailsById(objRead, objError)
        Assert.Equal("Lobby", objRead.ControllerName)
        Assert.Equal("5005", objRead.IPPortNo)
        Assert.True(objRead.IsTCTIP)
        Assert.Equal("Lobby-1,Lobby-2", DoorNames(objController.ControllerId))

        ' DeleteController is given the door ids through DoorIdList. After the delete, both the
        ' controller list and the door list for that id must be empty.
        objController.DoorIdList = DoorIds(objController.ControllerId)
        ControllerManagement.DeleteController(objController, objError)
        Assert.Equal("", objError.Message)
        Dim arrControllers As New ArrayList
        ControllerManagement.GetControllerList(arrControllers, objError)
        Assert.Empty(arrControllers)
        Assert.Equal("", DoorNames(objController.ControllerId))
    End Sub

    <Fact>
    Public Sub ValidatesTheControllerAddress()
        NewDatabase()
        Dim objController As Controller = NewController("Gate", "")
        ' Every controller must carry a valid address, TCP/IP or serial.
        Assert.Equal("Please enter valid  IPAddress.", ControllerManagement.ValidateController(objController))
        ' 300 lies outside the 0 to 255 range of an IPv4 octet, so this address fails too.
        objController.IPAddress = "127.0.0.300"
        Assert.Equal("Please enter valid  IPAddress.", ControllerManagement.ValidateController(objController))
        ' With IsTCTIP False, a serial port and baud rate make the controller valid. The address
        ' is also set to a valid one, so this check does not show whether the IP is still tested
        ' for serial controllers.
        objController.IsTCTIP = False
        objController.SerialPortNo = "COM1"
        objController.BaudRate = "9600"
        objController.IPAddress = "127.0.0.1"
        Assert.Equal("", ControllerManagement.ValidateController(objController))
    End Sub

    <Fact>
    Public Sub UpdatesOneDoorOrAllDoorsOfItsController()
        NewDatabase()
        Dim objError As New ErrorObj
        Dim objGate As Controller = AddController("Gate", "127.0.0.1")
        Dim objYard As Controller = AddController("Yard", "127.0.0.2")
        ' Only the door id and its controller are set; GetDoorDetailsById fills in the rest,
        ' including the default lock drive duration of "5" checked next.
        Dim objDoor As New Door With {.ControllerDoorId = DoorIds(objGate.ControllerId)(0), .ControllerId = objGate.ControllerId}
        DoorManagement.GetDoorDetailsById(objDoor, objError)
        Assert.Equal("5", objDoor.LockDriveDuration)
        objDoor.DoorName = "Front"
        objDoor.SensorType = "NO"
        objDoor.DoorStatusDelay = 5
        ' A sensor delay of 5 equals the lock duration of 5 and is rejected, because it must be
        ' strictly longer; 20 then passes.
        Assert.Equal("The door sensor delay must be longer than the lock driving duration.", DoorManagement.ValidateDoor(objDoor))
        objDoor.DoorStatusDelay = 20
        objDoor.PunchInterval = "3"
        objDoor.IsAttendance = False
        ' CurrentPanel is not set here, so only this door changes. Its sibling keeps the name
        ' "Gate-2".
        DoorManagement.UpdateDoor(objDoor, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal("Front,Gate-2", DoorNames(objGate.ControllerId))
        Dim objRead As New Door With {.ControllerDoorId = objDoor.ControllerDoorId}
        DoorManagement.GetDoorDetailsById(objRead, objError)
        Assert.Equal("3", objRead.PunchInterval)
        Assert.Equal("NO", objRead.SensorType)
        Assert.False(objRead.IsAttendance)

        ' The current panel's settings go to every door of that controller, not to other controllers.
        objDoor.CurrentPanel = True
        objDoor.PunchInterval = "7"
        DoorManagement.UpdateDoor(objDoor, objError)
        Assert.Equal("", objError.Message)
        ' Both Gate doors now hold PunchInterval 7, which also covers the door that was not passed
        ' in.
        Assert.Equal(2, Query("SELECT ControllerDoorId FROM ControllerDoors WHERE PunchInterval=7 AND ControllerId=" & objGate.ControllerId).Rows.Count)
        Assert.Equal(0, Query("SELECT ControllerDoorId FROM ControllerDoors WHERE PunchInterval=7 AND ControllerId=" & objYard.ControllerId).Rows.Count)
    End Sub

    <Fact>
    Public Sub AddsAndListsControllerLogsByFilter()
        NewDatabase()
        Dim objError As New ErrorObj
        Dim objGate As Controller = AddController("Gate", "127.0.0.1")
        Dim objYard As Controller = AddController("Yard", "127.0.0.2")
        ' Each entry packs the controller name and the log time, split on "|". The name prefix
        ' picks the controller, giving two Gate logs and one Yard log.
        For Each strLog As String In {"Gate|2024-05-01 08:15:42", "Gate|2024-05-02 09:00:00", "Yard|2024-05-02 10:00:00"}
            Dim objLog As New ControllerLogRecords
            objLog.ControllerId = If(strLog.StartsWith("Gate"), objGate.ControllerId, objYard.ControllerId)
            objLog.LogDateTime = strLog.Split("|"c)(1)
            objLog.DownloadDateTime = "2024-05-03 00:00:00"
            objLog.UserId = "0"
            objLog.VerifyType = "Card"
            objLog.InOutState = "In"
            objLog.EventType = "Normal Punch Open"
            ControllerManagement.AddLogRecord(objLog, objError)
            Assert.Equal("", objError.Message)
        Next

        Dim dvLogs As DataView = Nothing
        ' The filter keeps only Gate's two logs. The first row is Gate's later log, so the list is
        ' expected to come newest first.
        ControllerManagement.GetControllerLogs(dvLogs, "", "ControllerId=" & objGate.ControllerId, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(2, dvLogs.Count)
        Assert.Equal("Gate", dvLogs(0)("ControllerName"))
        Assert.Equal(New DateTime(2024, 5, 2, 9, 0, 0), CDate(dvLogs(0)("LogDate")))
        ' "TOP 1" caps the result at one row, and the filter uses a Jet date literal in # marks.
        ControllerManagement.GetControllerLogs(dvLogs, "TOP 1", "LogDate >= #2024-05-02#", objError)
        Assert.Equal(1, dvLogs.Count)
        Dim strLast As String = ""
        ' The reported value equals Gate's latest LogDateTime, not the DownloadDateTime that all
        ' three logs share.
        ControllerManagement.GetControllerLastLogDownloadDate(objGate.ControllerId, strLast, objError)
        Assert.Equal(New DateTime(2024, 5, 2, 9, 0, 0), CDate(strLast))

        ' Same controller, log time and user as the first log. That is enough for the duplicate
        ' check, even though the other fields are left unset.
        Dim objSame As New ControllerLogRecords With {.ControllerId = objGate.ControllerId, .LogDateTime = "2024-05-01 08:15:42", .UserId = "0"}
        Assert.Equal("Controller Log already exists.", ControllerManagement.ValidateControllerLogRecords(objSame))
    End Sub

    <Fact>
    Public Sub LogOfAUserMakesTheEmployeeAndOneDeviceForTheDoor()
        NewDatabase()
        ' No employee or device is set up beforehand; the logs themselves are expected to create
        ' both.
        Dim objGate As Controller = AddController("Gate", "127.0.0.1")
        ' The punch itself goes on through DeviceManagement.AddDeviceLogs.
        For Each strTime As String In {"2024-05-01 08:15:42", "2024-05-01 17:30:00"}
            Dim objLog As New ControllerLogRecords With {.ControllerId = objGate.ControllerId, .LogDateTime = strTime, .DownloadDateTime = strTime, .UserId = "7", .DoorNo = 2, .VerifyType = "Card", .InOutState = "in", .EventType = "Normal Punch Open"}
            ControllerManagement.AddLogRecord(objLog, New ErrorObj)
        Next
        ' The employee is created with the device user id "7" as its name.
        Assert.Equal("7", Query("SELECT EmployeeName FROM Employees WHERE EmployeeCodeInDevice='7'").Rows(0)(0))
        ' Devices 1 to 3 already exist, so ids above 3 are only the ones the logs made. The new
        ' device is named after door 2 ("Gate-2") and is an attendance device over TCP/IP.
        Dim dtDevices As DataTable = Query("SELECT DeviceFName, DeviceType, ConnectionType FROM Devices WHERE DeviceId > 3")
        Assert.Equal(1, dtDevices.Rows.Count)
        Assert.Equal("Gate-2|Attendance|Tcp/IP", String.Join("|", dtDevices.Rows(0).ItemArray))
    End Sub

    <Fact>
    Public Sub AddsUpdatesAndDeletesTimeZonesAndAccessCards()
        NewDatabase()
        Dim objError As New ErrorObj
        ' MondayTiming is stored as a padded "start; end;" string and must read back unchanged.
        Dim objZone As New eTimeTrackLiteLibrary.Data.Master.TimeZone With {.TimeZoneName = "Day", .Description = "Office hours", .MondayTiming = "    09:00;    18:00;"}
        TimeZoneManagement.AddTimeZone(objZone, objError)
        Assert.Equal("", objError.Message)
        ' The check is on the name alone, and the message, with its double space, must match
        ' exactly.
        Assert.Equal("TimeZone already  exists.", TimeZoneManagement.ValidateTimeZone(New eTimeTrackLiteLibrary.Data.Master.TimeZone With {.TimeZoneName = "Day"}))
        objZone.TimeZoneName = "Day shift"
        TimeZoneManagement.UpdateTimeZone(objZone, objError)
        Dim objReadZone As New eTimeTrackLiteLibrary.Data.Master.TimeZone With {.TimeZoneId = objZone.TimeZoneId}
        TimeZoneManagement.GetTimeZoneDetailsById(objReadZone, objError)
        Assert.Equal("Day shift", objReadZone.TimeZoneName)
        Assert.Equal("    09:00;    18:00;", objReadZone.MondayTiming)
        ' After the delete, only the built-in "Accessible 24 Hours" zone is left in the list.
        TimeZoneManagement.DeleteTimeZone(objZone.TimeZoneId, objError)
        Assert.Equal("", objError.Message)
        Dim arrZones As New ArrayList
        TimeZoneManagement.GetTimeZoneListWithoutNoneValue(arrZones, objError)
        Assert.Equal("Accessible 24 Hours", String.Join(",", arrZones.Cast(Of RecordList)().Select(Function(r) r.Name)))

        ' Devices 1 to 3 are the manual-entry and Mobile devices, so this one is 4.
        Execute("INSERT INTO Devices (DeviceFName, DeviceSName, SerialNumber) VALUES ('Main Entrance', 'Main', 'SN1')")
        Dim objCard As New AccessCard With {.AccessCardName = "Visitor 1", .AccessCardNumber = "1001", .Description = "Front desk"}
        AccessCardManagement.AddAccessCard(objCard, objError)
        Assert.Equal("", objError.Message)
        ' Device 4 is the Main Entrance device inserted above, given a date range and a daily time
        ' window.
        AccessCardManagement.AssignAccessCardToDevice(objCard.AccessCardId, 4, "2024-05-01", "2024-05-31", "09:00", "18:00", 2, objError)
        Dim dvDevices As DataView = Nothing
        ' The view joins the assignment to both the device and card names, which are checked next.
        AccessCardManagement.GetAccessCardDevicesWithFilterExperession(dvDevices, "AccessCardId=" & objCard.AccessCardId, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(1, dvDevices.Count)
        Assert.Equal("Main Entrance", dvDevices(0)("DeviceFName"))
        Assert.Equal("Visitor 1", dvDevices(0)("AccessCardName"))

        objCard.AccessCardNumber = "1002"
        AccessCardManagement.UpdateAccessCard(objCard, objError)
        Dim objReadCard As New AccessCard With {.AccessCardId = objCard.AccessCardId}
        AccessCardManagement.GetAccessCardDetailsById(objReadCard, objError)
        Assert.Equal("1002", objReadCard.AccessCardNumber)
        ' A card with a number but no name is rejected by validation.
        Assert.Equal("Please enter Access Card Name.", AccessCardManagement.ValidateAccessCard(New AccessCard With {.AccessCardNumber = "1003"}))
        ' Deleting the card is expected to remove its device assignments as well, so
        ' AccessCardDevices ends up empty.
        AccessCardManagement.DeleteAccessCard(objCard.AccessCardId, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(0, Query("SELECT AccessCardDeviceId FROM AccessCardDevices").Rows.Count)
        Dim arrCards As New ArrayList
        AccessCardManagement.GetAccessCardList(arrCards, objError)
        Assert.Empty(arrCards)
    End Sub

    <Fact>
    Public Sub AddsUpdatesAndDeletesAccessGroupsWithDoorsAndMembers()
        NewDatabase()
        NewOrganisation()
        Dim objError As New ErrorObj
        Dim objController As Controller = AddController("Gate", "127.0.0.1")
        Dim arrDoorIds As ArrayList = DoorIds(objController.ControllerId)
        Dim objGroup As New AccessGroup With {.AccessGroupName = "Staff", .TimeZoneId = 1}
        ' The group starts with only the first door of the controller.
        objGroup.AllowedDoorList = New ArrayList From {New Door With {.ControllerId = objController.ControllerId, .DoorId = arrDoorIds(0)}}
        AccessGroupManagement.AddAccessGroup(objGroup, objError)
        Assert.Equal("", objError.Message)
        ' Members are added twice on purpose; the count of 2 below shows that repeats are not
        ' stored again.
        objGroup.EmplyeeIdList = New ArrayList From {NewEmployee("Ann"), NewEmployee("Bob")}
        AccessGroupManagement.AddAccessGroupMembers(objGroup, objError)
        AccessGroupManagement.AddAccessGroupMembers(objGroup, objError)
        Dim dvMembers As DataView = Nothing
        AccessGroupManagement.GetAccessGroupMembers(objGroup.AccessGroupId, dvMembers, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(2, dvMembers.Count)
        ' The member view carries the department name through the employee's DepartmentId of 1.
        Assert.Equal("Sales", dvMembers(0)("DepartmentSName"))
        ' Time zone 1 is now used by a group, so validating it for deletion reports the group.
        Assert.Equal("Access Group exists for this TimeZone.", TimeZoneManagement.ValidateTimeZoneInAccessGroup(1))
        ' The same name with the same zone and doors is rejected as a duplicate.
        Assert.Equal("Access Group already exists.", AccessGroupManagement.ValidateAccessGroup(New AccessGroup With {.AccessGroupName = "Staff", .TimeZoneId = 1, .AllowedDoorList = objGroup.AllowedDoorList}))

        ' The delete of a controller is refused while its doors are in an access group.
        objController.DoorIdList = arrDoorIds
        ' The delete is refused because the first door belongs to the group. objError is replaced
        ' afterwards because it keeps this message.
        ControllerManagement.DeleteController(objController, objError)
        Assert.Equal("Controller and Doors already exists in Access Groups.", objError.Message)

        objError = New ErrorObj
        objGroup.AccessGroupName = "Day staff"
        ' Updating replaces the door list rather than adding to it. The read-back shows only the
        ' second door.
        objGroup.AllowedDoorList = New ArrayList From {New Door With {.ControllerId = objController.ControllerId, .DoorId = arrDoorIds(1)}}
        AccessGroupManagement.UpdateAccessGroup(objGroup, objError)
        Dim objRead As New AccessGroup With {.AccessGroupId = objGroup.AccessGroupId}
        AccessGroupManagement.GetAccessGroupDetailsById(objRead, objError)
        Assert.Equal("Day staff", objRead.AccessGroupName)
        Assert.Equal(1, objRead.AllowedDoorList.Count)
        Assert.Equal(CInt(arrDoorIds(1)), CType(objRead.AllowedDoorList(0), Door).DoorId)

        ' Deleting the group frees time zone 1, so its validation message becomes "".
        AccessGroupManagement.DeleteAccessGroup(objGroup.AccessGroupId, objError)
        Assert.Equal("", objError.Message)
        Dim dvGroups As DataView = Nothing
        AccessGroupManagement.GetAccessGroups(dvGroups, objError)
        Assert.Equal(0, dvGroups.Count)
        Assert.Equal("", TimeZoneManagement.ValidateTimeZoneInAccessGroup(1))
    End Sub

    <Fact>
    Public Sub AddsUpdatesAndDeletesFirstCardsAndMultiGroupsWithMembers()
        NewDatabase()
        NewOrganisation()
        Dim objError As New ErrorObj
        Dim objAnn As Employee = NewEmployee("Ann"), objBob As Employee = NewEmployee("Bob")

        ' Time zone 1 and door 1 are used without creating them.
        Dim objCard As New FirstCard With {.FirstCardName = "Opening", .TimeZoneId = 1, .DoorId = 1}
        FirstCardManagement.AddFirstCard(objCard, objError)
        Assert.Equal("", objError.Message)
        ' A different name is still rejected: the duplicate check goes by time zone and door.
        Assert.Equal("First Card already exists.", FirstCardManagement.ValidateFirstCard(New FirstCard With {.FirstCardName = "Other", .TimeZoneId = 1, .DoorId = 1}))
        objCard.EmplyeeIdList = New ArrayList From {objAnn, objBob}
        ' The middle argument receives a message, as the multi-group case below shows through
        ' strMessage.
        FirstCardManagement.AddFirstCardMembers(objCard, "", objError)
        Dim dvMembers As DataView = Nothing
        FirstCardManagement.GetFirstCardMembers(objCard.FirstCardId, dvMembers, objError)
        Assert.Equal(2, dvMembers.Count)
        objCard.FirstCardName = "Morning"
        FirstCardManagement.UpdateFirstCard(objCard, objError)
        Dim dvCards As DataView = Nothing
        FirstCardManagement.GetFirstCards(1, dvCards, objError)
        Assert.Equal("Morning", dvCards(0)("FirstCardName"))
        ' Deleting the first card also removes its members, so both listings come back empty.
        FirstCardManagement.DeleteFirstCard(objCard.FirstCardId, objError)
        FirstCardManagement.GetFirstCards(1, dvCards, objError)
        Assert.Equal(0, dvCards.Count)
        FirstCardManagement.GetFirstCardMembers(objCard.FirstCardId, dvMembers, objError)
        Assert.Equal(0, dvMembers.Count)

        Dim objGroup As New MultiGroup With {.MultiGroupName = "Managers"}
        MultiGroupManagement.AddMultiGroup(objGroup, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal("Multi Group already exists.", MultiGroupManagement.ValidateMultiGroup(New MultiGroup With {.MultiGroupName = "Managers"}))
        objGroup.EmplyeeIdList = New ArrayList From {objAnn}
        MultiGroupManagement.AddMultiGroupMembers(objGroup, "", objError)
        ' An employee already in another group is not added to a second one.
        Dim objOther As New MultiGroup With {.MultiGroupName = "Guards", .EmplyeeIdList = New ArrayList From {objAnn, objBob}}
        MultiGroupManagement.AddMultiGroup(objOther, objError)
        Dim strMessage As String = ""
        MultiGroupManagement.AddMultiGroupMembers(objOther, strMessage, objError)
        Assert.Equal("Multi Group Already assigned to some employee.", strMessage)
        MultiGroupManagement.GetMultiGroupMembers(objOther.MultiGroupId, dvMembers, objError)
        Assert.Equal(1, dvMembers.Count)
        Assert.Equal("Bob", dvMembers(0)("EmployeeName"))

        objGroup.Description = "Floor managers"
        MultiGroupManagement.UpdateMultiGroup(objGroup, objError)
        Dim objRead As New MultiGroup With {.MultiGroupId = objGroup.MultiGroupId}
        MultiGroupManagement.GetMultiGroupDetailsById(objRead, objError)
        Assert.Equal("Floor managers", objRead.Description)
        ' After "Managers" is deleted, only "Guards" remains.
        MultiGroupManagement.DeleteMultiGroup(objGroup.MultiGroupId, objError)
        Assert.Equal("", objError.Message)
        Dim dvGroups As DataView = Nothing
        MultiGroupManagement.GetMultiGroups(dvGroups, objError)
        Assert.Equal("Guards", String.Join(",", dvGroups.Cast(Of DataRowView)().Select(Function(r) CStr(r("MultiGroupName")))))
    End Sub

    <Fact>
    Public Sub AddsUpdatesAndDeletesMultiCardCombinationsAndLinkageSettings()
        NewDatabase()
        Dim objError As New ErrorObj
        Dim objController As Controller = AddController("Gate", "127.0.0.1")
        Dim objGroup As New MultiGroup With {.MultiGroupName = "Managers"}
        MultiGroupManagement.AddMultiGroup(objGroup, objError)

        ' Group1 and Group2 name the same group. TotalGroupCount 1 with PersonCount 1 fails the
        ' rule that at least two persons open the door.
        Dim objCombination As New MultiCardCombination With {.MultiCardCombinationName = "Vault", .ControllerId = objController.ControllerId, .DoorId = 1, .Group1 = objGroup.MultiGroupId, .Group2 = objGroup.MultiGroupId, .TotalGroupCount = 1, .PersonCount = 1}
        Assert.Equal("Atleast 2 Persons can open the door at the same time.", MultiCardCombinationManagement.ValidateMultiCardCombination(objCombination))
        objCombination.PersonCount = 2
        MultiCardCombinationManagement.AddMultiCardCombination(objCombination, objError)
        Assert.Equal("", objError.Message)
        ' A group used by a combination is reported, which blocks its removal.
        Assert.Equal("MultiGroup  exists in Multi Card Combinations.", MultiGroupManagement.IsMultiGroupExist(objGroup.MultiGroupId))
        objCombination.MultiCardCombinationName = "Safe"
        ' Setting Group2 to 0 clears the second group, and the read-back confirms the 0.
        objCombination.Group2 = 0
        MultiCardCombinationManagement.UpdateMultiCardCombination(objCombination, objError)
        Dim dvCombinations As DataView = Nothing
        ' The 1 matches the combination's DoorId, with the same controller.
        MultiCardCombinationManagement.GetMultiCardCombinations(dvCombinations, 1, objController.ControllerId, objError)
        Assert.Equal(1, dvCombinations.Count)
        Assert.Equal("Safe", dvCombinations(0)("MultiCardCombinationName"))
        Dim objRead As New MultiCardCombination With {.MultiCardCombinationId = objCombination.MultiCardCombinationId}
        MultiCardCombinationManagement.GetMultiCardCombinationDetailsById(objRead, objError)
        Assert.Equal(0, objRead.Group2)
        Assert.Equal(objGroup.MultiGroupId, objRead.Group1)
        MultiCardCombinationManagement.DeleteMultiCardCombination(objCombination.MultiCardCombinationId, objError)
        MultiCardCombinationManagement.GetMultiCardCombinations(dvCombinations, 1, objController.ControllerId, objError)
        Assert.Equal(0, dvCombinations.Count)

        Dim objLinkage As New LinkageSetting With {.LinkageSettingName = "Alarm", .ControllerId = objController.ControllerId, .EventType = "Forced Open", .InAddr = "1", .OutType = "Door", .OutAddr = "2", .OutTime = "10", .Reserved = ""}
        LinkageSettingManagement.AddLinkageSetting(objLinkage, objError)
        Assert.Equal("", objError.Message)
        ' A different name is still a duplicate, because controller, event type, input address,
        ' output type and output address all match.
        Dim objSame As New LinkageSetting With {.LinkageSettingName = "Siren", .ControllerId = objController.ControllerId, .EventType = "Forced Open", .InAddr = "1", .OutType = "Door", .OutAddr = "2"}
        Assert.Equal("Linkage Setting already exists.", LinkageSettingManagement.ValidateLinkageSetting(objSame))
        objLinkage.OutTime = "30"
        LinkageSettingManagement.UpdateLinkageSetting(objLinkage, objError)
        Dim objReadLinkage As New LinkageSetting With {.LinkageSettingId = objLinkage.LinkageSettingId}
        LinkageSettingManagement.GetLinkageSettingDetailsById(objReadLinkage, objError)
        Assert.Equal("Alarm", objReadLinkage.LinkageSettingName)
        Assert.Equal("30", objReadLinkage.OutTime)
        LinkageSettingManagement.DeleteLinkageSetting(objLinkage.LinkageSettingId, objError)
        Dim dvLinkages As DataView = Nothing
        LinkageSettingManagement.GetLinkageSettings(dvLinkages, objController.ControllerId, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(0, dvLinkages.Count)
    End Sub

    <Fact>
    Public Sub AddsListsUpdatesAndDeletesGeofences()
        NewDatabase()
        Dim objError As New ErrorObj
        ' Locations is stored as given, as semicolon-separated coordinate pairs, and read back
        ' unchanged.
        Dim objPlant As New Geofence With {.GeofenceName = "Plant", .Description = "Factory", .Locations = "12.97,77.59;12.98,77.60"}
        Dim objDepot As New Geofence With {.GeofenceName = "Depot", .Description = "", .Locations = "13.00,77.50"}
        GeofenceManagement.AddGeofence(objPlant, objError)
        GeofenceManagement.AddGeofence(objDepot, objError)
        Assert.Equal("", objError.Message)
        ' The hyphen in the name is rejected as a special character.
        Assert.StartsWith("Special characters", GeofenceManagement.ValidateGeofence(New Geofence With {.GeofenceName = "Plant-2"}))
        Dim arrNames As New ArrayList
        GeofenceManagement.GetGeofenceNamesList(arrNames, objError)
        ' Names come back sorted alphabetically, not in the order they were added.
        Assert.Equal("Depot,Plant", String.Join(",", arrNames.Cast(Of RecordList)().Select(Function(r) r.Name)))

        Dim objRead As New Geofence With {.GeofenceId = objPlant.GeofenceId}
        GeofenceManagement.GetGeofenceDetailsById(objRead, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal("12.97,77.59;12.98,77.60", objRead.Locations)
        objRead.Description = "Main factory"
        GeofenceManagement.UpdateGeofence(objRead, objError)
        Assert.Equal("", objError.Message)
        Dim dvGeofences As DataView = Nothing
        GeofenceManagement.GetGeofenceList(dvGeofences, objError)
        ' Index 1 is the updated Plant row only if this list is sorted by name as well.
        Assert.Equal("Main factory", dvGeofences(1)("Description"))

        ' An employee linked to the Depot geofence blocks that delete.
        Execute("INSERT INTO Employees (EmployeeName, GeofenceId, RecordStatus) VALUES ('Ann', " & objDepot.GeofenceId & ", 1)")
        GeofenceManagement.DeleteGeofence(objDepot.GeofenceId, objError)
        Assert.Equal("You Can't delete. Employee exists for selected Geofence.", objError.Message)
        ' objError keeps the last message, so it is replaced before the next call is checked.
        objError = New ErrorObj
        GeofenceManagement.DeleteGeofence(objPlant.GeofenceId, objError)
        Assert.Equal("", objError.Message)
        GeofenceManagement.GetGeofenceList(dvGeofences, objError)
        Assert.Equal(1, dvGeofences.Count)
    End Sub
End Class
