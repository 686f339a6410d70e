Imports eTimeTrackLiteLibrary.Utilities

' The device status monitor.
Public Class DeviceStatusTests
    ''' <summary>
    ''' Exercises the device status monitor against a fresh database: table creation, stored
    ''' notification and mail settings, a device's offline and online periods, their daily and
    ''' monthly counts, and mail sent to a local SMTP sink. EmailSettings builds the mail settings
    ''' with an encrypted password, and SettingsRead turns the stored settings table back into a
    ''' dictionary so each written value can be compared with what is read. The calls must come in
    ''' order: tables before settings and statuses, and the sink must stay open while Sendmail runs
    ''' because its port is what goes into the stored settings.
    ''' </summary>
    Private Shared Function EmailSettings(ByVal strSender As String, ByVal intPort As Integer) As Dictionary(Of String, String)
        Dim dicSettings As New Dictionary(Of String, String)
        dicSettings("DMSenderEmail") = strSender
        dicSettings("DMSMTPServer") = "127.0.0.1"
        dicSettings("DMPort") = CStr(intPort)
        dicSettings("DMEnableSSL") = "False"
        dicSettings("DMSMTPUserName") = "monitor"
        dicSettings("DMSMTPPassword") = Encryption64.Encrypt("s3cret", "ENCRYPTION_KEY_PLACEHOLDER")
        dicSettings("DMReceiverEmails") = "it@acme.example"
        Return dicSettings
    End Function

    ''' <summary>
    ''' Folds each DataFieldName and DataFieldValue row into a dictionary; Add throws on a repeated
    ''' name, so a setting stored twice fails the test here instead of being silently overwritten.
    ''' </summary>
    Private Shared Function SettingsRead() As Dictionary(Of String, String)
        Dim dtSettings As New DataTable
        Dim objError As New ErrorObj
        DeviceStatusMonitorManagement.GetSettings(dtSettings, objError)
        Assert.Equal("", objError.Message)
        Dim dicSettings As New Dictionary(Of String, String)
        For Each drSetting As DataRow In dtSettings.Rows
            dicSettings.Add(CStr(drSetting("DataFieldName")), CStr(drSetting("DataFieldValue")))
        Next
        Return dicSettings
    End Function

    <Fact>
    Public Sub CreatesTablesStoresSettingsCountsOfflinePeriodsAndMails()
        NewDatabase()
        DeviceStatusMonitorManagement.AddTablesToDB()
        ' The second call runs on a database that already has the tables, and the test expects it
        ' to pass without disturbing them.
        DeviceStatusMonitorManagement.AddTablesToDB()
        Execute("INSERT INTO Devices (DeviceId, DeviceSName, SerialNumber) VALUES (7, 'Gate', 'SN7')")

        Dim objError As New ErrorObj
        Dim dicNotification As New Dictionary(Of String, String)
        dicNotification("DMMarkDeviceOfflineMinute") = "5"
        dicNotification("DMISSendDailyMailReport") = "True"
        dicNotification("DMDailyMailSendTime") = "18:00"
        dicNotification("DMDailyProcessStartDate") = "2024-03-01"
        dicNotification("DMDailyMailSentDate") = ""
        DeviceStatusMonitorManagement.UpdateNotificationDetails(dicNotification, objError)
        dicNotification("DMMarkDeviceOfflineMinute") = "10"
        ' Only the offline minutes change between the two updates, and the read below expects 10,
        ' so the update replaces the stored value.
        DeviceStatusMonitorManagement.UpdateNotificationDetails(dicNotification, objError)
        Using objSink As New SmtpSink
            ' The sink's port is stored as the SMTP port, which is how Sendmail later reaches this
            ' sink.
            DeviceStatusMonitorManagement.UpdateEMailDetails(EmailSettings("monitor@acme.example", objSink.Port), objError)
            Assert.Equal("", objError.Message)
            Dim dicRead As Dictionary(Of String, String) = SettingsRead()
            ' The 5 notification settings plus the 7 mail settings give 12, so the repeated
            ' notification update added no second row.
            Assert.Equal(12, dicRead.Count)
            Assert.Equal("10", dicRead("DMMarkDeviceOfflineMinute"))
            Assert.Equal("monitor@acme.example", dicRead("DMSenderEmail"))
            Assert.Equal("s3cret", Encryption64.Decrypt(dicRead("DMSMTPPassword"), "ENCRYPTION_KEY_PLACEHOLDER"))

            ' Offline then online closes one period today, also where dates are written with dots;
            ' a period ten days ago counts in the month only.
            Dim objCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
            ' The old culture is kept and restored in Finally, so a failing call cannot leave
            ' later tests running under another culture.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Try
                DeviceStatusMonitorManagement.CreateORUpdateDeviceStatus("7", "Online")
                ' An Online report for a device with no offline period writes no row at all.
                Assert.Equal(0, Query("select * from DMDeviceStatus").Rows.Count)
                DeviceStatusMonitorManagement.CreateORUpdateDeviceStatus("7", "Offline")
                ' The repeated Offline report still leaves a single row, as the count of 1 below
                ' shows.
                DeviceStatusMonitorManagement.CreateORUpdateDeviceStatus("7", "Offline")
                Assert.Equal("Offline", Query("select Status from DMDeviceStatus").Rows(0)(0))
                DeviceStatusMonitorManagement.CreateORUpdateDeviceStatus("7", "Online")
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = objCulture
            End Try
            Dim dtStatus As DataTable = Query("select Status, ToDate from DMDeviceStatus")
            Assert.Equal(1, dtStatus.Rows.Count)
            Assert.Equal("Online", dtStatus.Rows(0)("Status"))
            ' A ToDate of today shows the Online report closed the open period.
            Assert.Equal(Today, CDate(dtStatus.Rows(0)("ToDate")).Date)
            Dim strEarlier As String = Today.AddDays(-10).ToString("yyyy-MM-dd")
            ' Inserted directly so the count has one period outside today but inside the month.
            Execute("INSERT INTO DMDeviceStatus (DeviceId, Status, FromDate, ToDate) VALUES (7, 'Online', #" & strEarlier & " 10:00#, #" & strEarlier & " 11:00#)")

            Dim dtCount As New DataTable
            ' Expected: today's closed period counts 1 for the day, and with the inserted period 2
            ' for the month.
            DeviceStatusMonitorManagement.GetOfflineCount("7", dtCount, Today.ToString("yyyy-MM-dd"))
            Assert.Equal(1, dtCount.Rows.Count)
            Assert.Equal("Gate", dtCount.Rows(0)("DeviceSName"))
            Assert.Equal(1, CInt(dtCount.Rows(0)("OfflineDailyCount")))
            Assert.Equal(2, CInt(dtCount.Rows(0)("OfflineMonthlyCount")))

            ' Sendmail returns an empty string on success; the sink keeps the raw SMTP exchange,
            ' so recipient and subject can be checked in it.
            Assert.Equal("", DeviceStatusMonitorManagement.Sendmail("it@acme.example", "Device Gate offline", "Gate went offline"))
            Assert.Single(objSink.Messages)
            Assert.Contains("RCPT TO:<it@acme.example>", objSink.Messages(0))
            Assert.Contains("Subject: Device Gate offline", objSink.Messages(0))
            ' The mail sent date was stored empty above; this call sets it to today.
            DeviceStatusMonitorManagement.UpdateMailSentDate()
            Assert.Equal(Today, CDate(SettingsRead()("DMDailyMailSentDate")).Date)
        End Using
    End Sub

    <Fact>
    Public Sub RefusesAnInvalidSenderAddress()
        NewDatabase()
        DeviceStatusMonitorManagement.AddTablesToDB()
        Dim objError As New ErrorObj
        ' A sender without an @ is rejected with the message below, and the test expects no
        ' setting at all to be stored.
        DeviceStatusMonitorManagement.UpdateEMailDetails(EmailSettings("monitor at acme", 25), objError)
        Assert.Equal("Please Enter Valid Sender eMail.", objError.Message)
        Assert.Empty(SettingsRead())
    End Sub
End Class
