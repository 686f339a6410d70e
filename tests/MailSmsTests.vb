Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Utilities

' Mail settings and sending; SMS settings, absentee SMS and the punch SMS.
Public Class MailSmsTests
    ''' <summary>
    ''' Builds mail settings that point at a local SMTP host on the given port with SSL off. The
    ''' password is stored encrypted with Encryption64 under the same key the tests later decrypt
    ''' with, so the stored value can be checked by a round trip.
    ''' </summary>
    Private Shared Function NewMailDetails(ByVal intPort As Integer) As MailDetails
        Dim objMail As New MailDetails
        objMail.email = "attendance@acme.example"
        objMail.SMTPHost = "127.0.0.1"
        objMail.Port = intPort
        objMail.EnableSSL = False
        objMail.SMTPUserName = "attendance"
        objMail.SMTPPassword = Encryption64.Encrypt("s3cret", "YOUR_ENCRYPTION_KEY")
        Return objMail
    End Function

    ''' <summary>
    ''' Saves the settings, reads them back into a fresh object, then sends one message through the
    ''' SmtpSink listener. The captured SMTP transcript shows that the recipient and the subject
    ''' reached the wire.
    ''' </summary>
    <Fact>
    Public Sub StoresMailSettingsAndSendsThroughThem()
        NewDatabase()
        Using objSink As New SmtpSink
            Dim objError As New ErrorObj
            ' The sink's own port is stored, so the later Sendmail call reaches the sink only if
            ' it sends with the stored settings.
            MailManagement.UpdateMailDetails(NewMailDetails(objSink.Port), objError)
            Assert.Equal("", objError.Message)
            Dim objRead As New MailDetails
            MailManagement.GetMailDetails(objRead, objError)
            Assert.Equal("attendance@acme.example", objRead.email)
            Assert.Equal(objSink.Port, objRead.Port)
            Assert.Equal("attendance", objRead.SMTPUserName)
            ' The read hands back the password still encrypted; decrypting it with the key used
            ' when building it must give the plain text again.
            Assert.Equal("s3cret", Encryption64.Decrypt(objRead.SMTPPassword, "YOUR_ENCRYPTION_KEY"))

            ' An empty string from Sendmail is taken as success, and exactly one captured message
            ' must follow it.
            Assert.Equal("", MailManagement.Sendmail("manager@acme.example", "Absentee report", "<b>2 absent</b>"))
            Assert.Single(objSink.Messages)
            ' The recipient is checked in the SMTP envelope (RCPT TO), not only in a header, so
            ' the address argument must be used to route the message.
            Assert.Contains("RCPT TO:<manager@acme.example>", objSink.Messages(0))
            Assert.Contains("Subject: Absentee report", objSink.Messages(0))
        End Using
    End Sub

    ''' <summary>
    ''' An address without an @ fails validation; the update must report the message and leave the
    ''' stored settings as a new database has them.
    ''' </summary>
    <Fact>
    Public Sub RefusesAnInvalidMailAddressAndKeepsTheStoredSettings()
        NewDatabase()
        Dim objError As New ErrorObj
        Dim objMail As MailDetails = NewMailDetails(25)
        objMail.email = "attendance.acme.example"
        MailManagement.UpdateMailDetails(objMail, objError)
        Assert.Equal("Please Enter Valid email.", objError.Message)
        Dim objRead As New MailDetails
        MailManagement.GetMailDetails(objRead, objError)
        ' This is the address a new database holds, so reading it back shows the refused update
        ' wrote nothing.
        Assert.Equal("a@a.com", objRead.email)
    End Sub

    ''' <summary>
    ''' SMS settings with both the single-punch alert and the absentee alert switched on. The text
    ''' formats use triple-angle placeholders that the senders fill with the employee's name, code,
    ''' log time and date, and the absentee window runs from 10:00 to 11:00.
    ''' </summary>
    Private Shared Function NewSMSDetails(ByVal strUrl As String) As SMSDetails
        Dim objSMS As New SMSDetails
        objSMS.SMSEnable = True
        objSMS.SMSURL = strUrl
        objSMS.SMSTextFormat = "<<<EmployeeName>>> punched at <<<LogTime>>> on <<<LogDate>>>"
        objSMS.NewLogDiffTimeinHr = 2
        objSMS.SMSForSinglePunch = True
        objSMS.SMSForAbsentees = True
        objSMS.AbsentTextFormat = "<<<EmployeeName>>> (<<<EmployeeCode>>>) absent on <<<LogDate>>>"
        objSMS.AbsentBeginTime = "10:00"
        objSMS.AbsentEndTime = "11:00"
        Return objSMS
    End Function

    ''' <summary>
    ''' Two saves in a row must overwrite one SMSSettings row rather than add a second one, and the
    ''' values of the second save must win. An enabled SMS with no URL is refused both by validation
    ''' and by the update.
    ''' </summary>
    <Fact>
    Public Sub StoresSMSSettingsInOneRowAndRefusesAnEnabledSMSWithoutURL()
        NewDatabase()
        Dim objError As New ErrorObj
        SMSManagement.UpdateSMSDetails(NewSMSDetails("http://127.0.0.1:1/send?to=1717171717&text=$$SMSTextMessage$$"), objError)
        Dim objChanged As SMSDetails = NewSMSDetails("http://127.0.0.1:2/send?to=1717171717&text=$$SMSTextMessage$$")
        objChanged.SMSForAbsentees = False
        SMSManagement.UpdateSMSDetails(objChanged, objError)
        Assert.Equal("", objError.Message)
        ' One row after two saves shows that the update replaces the stored settings instead of
        ' inserting new ones.
        Assert.Equal(1, Query("select * from SMSSettings").Rows.Count)

        Dim objRead As New SMSDetails
        SMSManagement.GetSMSDetails(objRead, objError)
        Assert.True(objRead.SMSLoaded)
        Assert.True(objRead.SMSEnable)
        Assert.Equal("http://127.0.0.1:2/send?to=1717171717&text=$$SMSTextMessage$$", objRead.SMSURL)
        Assert.Equal(2, objRead.NewLogDiffTimeinHr)
        Assert.False(objRead.SMSForAbsentees)
        Assert.Equal("10:00", objRead.AbsentBeginTime)
        Dim objService As New SMSDetails
        ' The service-side reader, given empty extra arguments, must return the same absentee
        ' format as the library reader, because both read the same row.
        ServiceManagement.GetSMSDetails(objError, objService, "", "")
        Assert.Equal(objRead.AbsentTextFormat, objService.AbsentTextFormat)

        Dim objEmpty As SMSDetails = NewSMSDetails("")
        Assert.Equal("Please Enter URL.", SMSManagement.ValidateMailSettings(objEmpty))
        SMSManagement.UpdateSMSDetails(objEmpty, objError)
        Assert.Equal("Please Enter URL.", objError.Message)
    End Sub

    ''' <summary>Two working employees absent on the day, one present, one absent without a number.</summary>
    Private Shared Sub AddAbsentees(ByVal strDay As String)
        ' Four working employees are set up. Only those marked absent who have a contact number
        ' should get an absentee message.
        Execute("INSERT INTO Employees (EmployeeId, EmployeeCode, EmployeeName, ContactNo, Status, RecordStatus) VALUES (1, 'E1', 'Ann', '9000000001', 'Working', 1)")
        Execute("INSERT INTO Employees (EmployeeId, EmployeeCode, EmployeeName, ContactNo, Status, RecordStatus) VALUES (2, 'E2', 'Bob', '9000000002', 'Working', 1)")
        Execute("INSERT INTO Employees (EmployeeId, EmployeeCode, EmployeeName, ContactNo, Status, RecordStatus) VALUES (3, 'E3', 'Cy', '9000000003', 'Working', 1)")
        ' The fourth employee has an empty contact number, so the absentee senders must skip them.
        Execute("INSERT INTO Employees (EmployeeId, EmployeeCode, EmployeeName, ContactNo, Status, RecordStatus) VALUES (4, 'E4', 'Di', '', 'Working', 1)")
        ' Each employee gets an attendance row for the day, with Absent 1 for everyone except
        ' employee 3, who gets 0. The day is written between # signs, the date-literal form these
        ' queries use.
        For intEmployee As Integer = 1 To 4
            Execute("INSERT INTO AttendanceLogs (AttendanceDate, EmployeeId, Absent) VALUES (#" & strDay & "#, " & intEmployee & ", " & If(intEmployee = 3, 0, 1) & ")")
        Next
    End Sub

    ''' <summary>
    ''' Absentee SMS goes only to absent employees who have a number. It is sent once through the
    ''' library sender and once through the service sender, and nothing goes out once
    ''' SMSForAbsentees is off.
    ''' </summary>
    <Fact>
    Public Sub SendsAbsenteeSMSToTheGatewayOnlyWhenAbsenteeSMSIsOn()
        NewDatabase()
        AddAbsentees("2024-03-05")
        Using objGateway As New GatewaySink
            Dim objError As New ErrorObj
            ' In this URL the number after to= is replaced by each employee's contact number, and
            ' $$SMSTextMessage$$ is replaced by the filled AbsentTextFormat. For employee E1 the
            ' text becomes the name, then "(E1) absent on 2024-03-05".
            Dim objSMS As SMSDetails = NewSMSDetails(objGateway.Url & "/send?to=1717171717&text=$$SMSTextMessage$$")
            SMSManagement.UpdateSMSDetails(objSMS, objError)
            SMSManagement.SendAbsenteeSMS(objError, objSMS, "2024-03-05", "2024-03-05")
            Assert.Equal("", objError.Message)
            ' The requests are sorted before comparing because the send order is not part of the
            ' check. There are exactly two requests: employee 3 was present and employee 4 has no
            ' number.
            Assert.Equal({"/send?to=9000000001&text=Ann (E1) absent on 2024-03-05", "/send?to=9000000002&text=Bob (E2) absent on 2024-03-05"}, objGateway.Requests.OrderBy(Function(s) s).ToArray())
            ' The sender records the run on the passed settings object, and LastRunDate must start
            ' with today's date.
            Assert.StartsWith(Now.ToString("yyyy-MM-dd"), objSMS.LastRunDate)

            ' The service's sender, with a gateway URL without placeholders: the number and the
            ' text are appended under the URL's own parameter names.
            objGateway.Requests.Clear()
            ' This URL has no placeholders. As the next assertion shows, the service renames the
            ' URL's existing mobile and msgtxt parameters with an "old" suffix and appends fresh
            ' ones carrying the number and the text: "mobile=0&msgtxt=x" becomes
            ' "mobileold=0&msgtxtold=x&mobile=<number>&msgtxt=<text>".
            objSMS.SMSURL = objGateway.Url & "/api?user=acme&mobile=0&msgtxt=x"
            ' The service sender is given the whole of March, but only 5 March has absentees, so
            ' the count stays at two.
            ServiceManagement.SendAbsenteeSMS(objError, objSMS, "", "", "2024-03-01", "2024-03-31")
            Assert.Equal("", objError.Message)
            Assert.Contains("/api?user=acme&mobileold=0&msgtxtold=x&mobile=9000000001&msgtxt=Ann (E1) absent on 2024-03-05", objGateway.Requests)
            Assert.Equal(2, objGateway.Requests.Count)

            objGateway.Requests.Clear()
            objSMS.SMSForAbsentees = False
            ' With SMSForAbsentees off, neither the single-employee alert nor the library's
            ' date-range sender may call the gateway.
            ServiceManagement.SMSALertForAbsentees(objSMS, "9000000001", "E1", "Ann", #3/5/2024#)
            SMSManagement.SendAbsenteeSMS(objError, objSMS, "2024-03-05", "2024-03-05")
            Assert.Empty(objGateway.Requests)
        End Using
    End Sub

    ''' <summary>
    ''' Builds an "in" punch from device 1 for device code 101, with both times formatted as
    ''' yyyy-MM-dd HH:mm:ss. The code matches the EmployeeCodeInDevice given to the employee in the
    ''' punch test, which is how the log finds its employee.
    ''' </summary>
    Private Shared Function NewPunch(ByVal datLog As Date) As DeviceLogs
        Dim objLog As New DeviceLogs
        objLog.DeviceId = 1
        objLog.DeviceEmpCode = "101"
        objLog.LogDateInString = datLog.ToString("yyyy-MM-dd HH:mm:ss")
        objLog.DownloadDate = Now.ToString("yyyy-MM-dd HH:mm:ss")
        objLog.DeviceDirection = "in"
        Return objLog
    End Function

    ''' <summary>
    ''' Adding a device log triggers the punch SMS. The day's first punch sends one message, with
    ''' LogTime filled as HH:mm and LogDate as yyyy-MM-dd. Later punches send nothing, and neither
    ''' does a punch made after SMS is switched off.
    ''' </summary>
    <Fact>
    Public Sub SendsThePunchSMSForTheDaysFirstPunchOnlyWithSMSOn()
        NewDatabase()
        Execute("INSERT INTO Employees (EmployeeCode, EmployeeName, EmployeeCodeInDevice, ContactNo, Status) VALUES ('E101', 'Ann', '101', '9000000101', 'Working')")
        Using objGateway As New GatewaySink
            Dim objError As New ErrorObj
            Dim objSMS As SMSDetails = NewSMSDetails(objGateway.Url & "/send?to=1717171717&text=$$SMSTextMessage$$")
            SMSManagement.UpdateSMSDetails(objSMS, objError)
            ' The punches are 30, 20 and 10 seconds in the past, in ascending order, so each new
            ' log comes after the one before it.
            Dim datFirst As Date = Now.AddSeconds(-30)
            DeviceManagement.AddDeviceLogs(NewPunch(datFirst), objError)
            Assert.Equal("", objError.Message)
            ' The expected text is the SMSTextFormat with the name, the HH:mm time and the
            ' yyyy-MM-dd date of the first punch filled in.
            Assert.Equal({"/send?to=9000000101&text=Ann punched at " & datFirst.ToString("HH:mm") & " on " & datFirst.ToString("yyyy-MM-dd")}, objGateway.Requests.ToArray())

            ' Only the day's single punch is alerted: the second punch of the day sends nothing.
            DeviceManagement.AddDeviceLogs(NewPunch(Now.AddSeconds(-20)), objError)
            Assert.Single(objGateway.Requests)

            ' Both switches are turned off and saved before the third punch. AddDeviceLogs must
            ' still succeed, and the request count must stay at one.
            objSMS.SMSEnable = False
            objSMS.SMSForSinglePunch = False
            SMSManagement.UpdateSMSDetails(objSMS, objError)
            DeviceManagement.AddDeviceLogs(NewPunch(Now.AddSeconds(-10)), objError)
            Assert.Equal("", objError.Message)
            Assert.Single(objGateway.Requests)
        End Using
    End Sub
End Class
