Imports System.Web
Imports eTimeTrackLiteLibrary.Data.Master

' Device web API. The host's part: the request whose URL the members read, and the
' PROCESSOR_ARCHITECTURE variable that Windows sets and the MS Access branch reads.
Public Class WebApiTests
    Private Shared Sub NewRequest()
        NewDatabase()
        ' The request has an empty file name and query string. The response writes to a throwaway
        ' StringWriter.
        HttpContext.Current = New HttpContext(New HttpRequest("", "http://localhost/api/", ""), New HttpResponse(New StringWriter()))
        ' This sets the variable for the whole process, so it stays set for the tests that run
        ' after this one.
        Environment.SetEnvironmentVariable("PROCESSOR_ARCHITECTURE", "AMD64")
    End Sub

    <Fact>
    Public Sub AcceptsOnlyAWebApiUserWithTheRightPassword()
        NewRequest()
        ' IsWebAPI -1 is the Access form of true, and 0 marks the clerk as not a web API user.
        ' Passwords are stored exactly as the test later passes them.
        Execute("insert into Users (LoginName, LoginPassword, RecordStatus, IsWebAPI) values ('api', 'secret', 1, -1)")
        Execute("insert into Users (LoginName, LoginPassword, RecordStatus, IsWebAPI) values ('clerk', 'secret', 1, 0)")
        Dim intApiId As Integer = CInt(Query("select UserId from Users where LoginName='api'").Rows(0)(0))
        Dim objError As New ErrorObj
        Dim blnValid As Boolean
        Dim intLoginId As Integer
        ' On success, intLoginId receives the matching UserId. The later calls leave this optional
        ' argument out.
        WebAPIServiceManagement.CheckAuthorisedUser(blnValid, "api", "secret", objError, intLoginId)
        Assert.Equal("", objError.Message)
        Assert.True(blnValid)
        Assert.Equal(intApiId, intLoginId)

        WebAPIServiceManagement.CheckAuthorisedUser(blnValid, "api", "wrong", objError)
        Assert.False(blnValid)
        WebAPIServiceManagement.CheckAuthorisedUser(blnValid, "clerk", "secret", objError)
        Assert.False(blnValid)
        ' A quote in the name is escaped, not an error.
        WebAPIServiceManagement.CheckAuthorisedUser(blnValid, "o'api", "secret", objError)
        Assert.False(blnValid)
        Assert.Equal("", objError.Message)
    End Sub

    <Fact>
    Public Sub ReturnsTheStatusOfAQueuedCommand()
        NewRequest()
        ' The helper from DeviceCommandTests adds a device with serial SN200.
        DeviceCommandTests.AddDevice("Front", "SN200")
        Dim objError As New ErrorObj
        Dim intCommandId As Integer
        ' The new command's id comes back in intCommandId.
        DeviceManagement.AddDeviceCommand("SN200", New DeviceCommand With {.Title = "Reboot", .Type = "Reboot", .DeviceCommand = "C:1:REBOOT"}, "2023-03-01", "1900-01-01", objError, intCommandId)
        Dim strStatus As String = ""
        WebAPIServiceManagement.GetDeviceCommandStatus(intCommandId, strStatus, objError)
        Assert.Equal("", objError.Message)
        ' A newly queued command reads as Pending until its status is updated.
        Assert.Equal("Pending", strStatus)
        DeviceManagement.UpdateDeviceCommandStatus(intCommandId, "Success", "2023-03-01", objError)
        WebAPIServiceManagement.GetDeviceCommandStatus(intCommandId, strStatus, objError)
        Assert.Equal("Success", strStatus)
    End Sub

    <Fact>
    Public Sub ReturnsTheDevicesPunchesOfADateRangeOnce()
        NewRequest()
        Dim objError As New ErrorObj
        Dim intFront, intRear As Integer
        DeviceManagement.AddDevice(intFront, DeviceTests.NewDevice("Front", "SN200", "in"), objError)
        DeviceManagement.AddDevice(intRear, DeviceTests.NewDevice("Rear", "SN201", "in"), objError)
        ' Front gets three punches: the first falls before the start of the queried range, and the
        ' other two fall inside it.
        For Each strPunch As String In {"2023-03-10 09:00:00", "2023-03-15 09:05:00", "2023-04-02 18:10:00"}
            DeviceManagement.AddDeviceLogs(DeviceTests.NewPunch(intFront, "101", strPunch), objError)
        Next
        ' Rear's punch falls inside the range but belongs to another serial number, so it must not
        ' be returned.
        DeviceManagement.AddDeviceLogs(DeviceTests.NewPunch(intRear, "102", "2023-03-16 09:00:00"), objError)
        Assert.Equal("", objError.Message)
        ' A punch also kept in the main log table comes back once.
        Execute("insert into DeviceLogs (DeviceId, UserId, LogDate, Direction) values (" & intFront & ", '101', #2023-03-15 09:05:00#, 'in')")

        Dim dsPunches As New DataSet
        ' The range runs from the day of Front's second punch to the end of the month of its
        ' third. Only those two come back, and the copy in DeviceLogs does not add a row.
        WebAPIServiceManagement.GetPunchLogs("SN200", #3/15/2023#, #4/30/2023#, dsPunches, objError)
        Assert.Equal("", objError.Message)
        Dim dtPunches As DataTable = dsPunches.Tables(0)
        ' Row order is not asserted, so the dates are sorted before comparing.
        Assert.Equal(New Date() {#3/15/2023 9:05:00 AM#, #4/2/2023 6:10:00 PM#}, dtPunches.Rows.Cast(Of DataRow)().Select(Function(r) CDate(r("LogDate"))).OrderBy(Function(d) d).ToArray())
        Assert.True(dtPunches.Rows.Cast(Of DataRow)().All(Function(r) CStr(r("UserId")) = "101" AndAlso CStr(r("SerialNumber")) = "SN200"))

        ' GetDuplicateLogDetail finds a row of the given table with the same time and user. One
        ' minute later matches nothing and returns Nothing.
        Assert.NotNull(WebAPIServiceManagement.GetDuplicateLogDetail(CStr(#3/15/2023 9:05:00 AM#), dtPunches, "101"))
        Assert.Null(WebAPIServiceManagement.GetDuplicateLogDetail(CStr(#3/15/2023 9:06:00 AM#), dtPunches, "101"))
    End Sub
End Class
