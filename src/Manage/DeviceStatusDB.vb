' Creates and maintains two tables for device monitoring: a Settings key/value table that holds
' mail and notification settings, and DMDeviceStatus, which records offline intervals for each
' device. EmailSetting and NotificationSetting act as key lists. Their constructors set each
' property to its own name. The update methods reflect over the property names to upsert one
' Settings row per key, while readers index a loaded dictionary by an instance's property values.
' CreateORUpdateDeviceStatus opens or extends offline rows as status reports arrive,
' GetOfflineCount counts closed intervals for a day and a 30-day window, and Sendmail reads the
' mail settings back to send over SMTP.
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Utilities
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.HttpContext
Imports System.Net.Mail
Imports System.Net
Imports System.Web
Imports System.Web.UI.WebControls


Namespace Manage
    ''' <summary>
    ''' All members are Shared. Apart from AddTablesToDB, each database method opens with setupDB
    ''' and releases with UnloadDB in a Finally block, so callers need no instance and no prior
    ''' connection setup.
    ''' </summary>
    Public Class DeviceStatusMonitorManagement
        Inherits DatabaseConnection

        ''' <summary>
        ''' Each group of statements is in its own Try. A failure, such as the table already
        ''' existing, does not stop the Settings table from being attempted, and calling this again
        ''' has no effect beyond swallowed errors.
        ''' </summary>
        Public Shared Sub AddTablesToDB()
            Call setupDB()
            Dim cmd As OleDbCommand
            Dim sSql As String = ""
            Dim Cmd1, Cmd2 As String
            Cmd1 = ""
            cmd = New OleDbCommand()
            Cmd2 = ""
            ' DBTypeCode picks the DDL dialect. A code that matches none of the three cases
            ' creates nothing and raises no error.
            Select Case DBTypeCode
                Case "123"
                    Try
                        ' This branch has no auto-increment column type, so the trigger created
                        ' next supplies DMDeviceStatusId, and the named constraint makes it the
                        ' primary key.
                        Cmd2 = "CREATE TABLE DMDeviceStatus(DMDeviceStatusId NUMBER(10,0) NOT NULL ENABLE, DeviceId NUMBER(10,0), Status VARCHAR2(50),FromDate DATE,ToDate DATE,Constraint DMDeviceStatus_PK Primary Key (DMDeviceStatusId))"
                        cmd.CommandText = Cmd2
                        MyExecuteNonQuery(cmd)
                        ' The trigger fills the id only when an insert leaves it null, using the
                        ' current maximum plus one. NVL turns an empty table's null maximum into
                        ' 0, so the first row gets 1. The inserts in CreateORUpdateDeviceStatus
                        ' omit the id and depend on this.
                        Cmd2 = "CREATE OR REPLACE TRIGGER TGR_DMDeviceStatus BEFORE insert on DMDeviceStatus for each row WHEN (new.DMDeviceStatusId IS NULL) begin SELECT (SELECT NVL(MAX(DMDeviceStatusId),0)+1 FROM DMDeviceStatus) INTO :new.DMDeviceStatusId FROM dual; end;"
                        cmd.CommandText = Cmd2
                        MyExecuteNonQuery(cmd)
                        Cmd2 = "ALTER TRIGGER TGR_DMDeviceStatus ENABLE"
                        cmd.CommandText = Cmd2
                        MyExecuteNonQuery(cmd)
                    Catch exp As Exception
                    End Try
                    ' Settings has no key constraint. One row per DataFieldName is kept only by
                    ' the select-then-update-or-insert loops in the update methods.
                    Try
                        Cmd2 = "CREATE TABLE Settings(DataFieldName VARCHAR2(255),DataFieldValue CLOB)"
                        cmd.CommandText = Cmd2
                        MyExecuteNonQuery(cmd)
                    Catch exp As Exception
                    End Try

                Case "789"
                    Try
                        ' identity(1,1) numbers rows from 1 in steps of 1. The primary key is
                        ' added by a second statement in the same Try, so if CREATE fails because
                        ' the table exists, the ALTER is skipped as well.
                        cmd.CommandText = "CREATE TABLE DMDeviceStatus ( DMDeviceStatusId  Int identity(1,1),DeviceId int NULL,Status nvarchar(50), FromDate datetime,ToDate datetime)"
                        MyExecuteNonQuery(cmd)
                        cmd.CommandText = "ALTER TABLE DMDeviceStatus ADD PRIMARY KEY (DMDeviceStatusId)"
                        MyExecuteNonQuery(cmd)
                    Catch exp As Exception
                    End Try
                    Try
                        cmd.CommandText = "CREATE TABLE Settings ( DataFieldName  nvarchar(255),DataFieldValue ntext)"
                        MyExecuteNonQuery(cmd)
                    Catch exp As Exception
                    End Try

                Case "319"
                    Try
                        ' AUTOINCREMENT with an inline primary key gives this branch its ids in a
                        ' single statement, and Memo allows setting values longer than 255
                        ' characters.
                        cmd.CommandText = "CREATE TABLE DMDeviceStatus ( DMDeviceStatusId AUTOINCREMENT Not Null Primary key, DeviceId Number, Status Text(50), FromDate Datetime, ToDate Datetime)"
                        MyExecuteNonQuery(cmd)
                    Catch exp As Exception
                    End Try
                    Try
                        cmd.CommandText = "CREATE TABLE Settings ( DataFieldName Text(255), DataFieldValue Memo)"
                        MyExecuteNonQuery(cmd)
                    Catch exp As Exception
                    End Try

            End Select
        End Sub
        ''' <summary>
        ''' Fills the caller's table with every Settings row, both mail and notification keys. On
        ''' failure objError is replaced by a new ErrorObj holding the exception message; on success
        ''' objError is left exactly as passed.
        ''' </summary>
        Public Shared Sub GetSettings(ByRef dtResult As DataTable, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim cmd As New OleDbCommand
                cmd.CommandText = "select * from Settings"
                MyTableFill(cmd, dtResult)
            Catch exp As Exception
                objError = New ErrorObj
                objError.Message = exp.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Validation runs first and returns before any database work when it yields a message.
        ''' After that, one Settings row is upserted for each EmailSetting property name, using the
        ''' matching dictionary value.
        ''' </summary>
        Public Shared Sub UpdateEMailDetails(ByRef dictionaryDeviceStatusEmailSetting As Dictionary(Of String, String), ByRef objError As ErrorObj)
            ' objError must already be an instance on entry, because its Message is assigned here
            ' before any New.
            objError.Message = ValidateMailSettings(dictionaryDeviceStatusEmailSetting)
            If objError.Message <> "" Then Exit Sub
            Try
                setupDB()

                Dim cmd As OleDbCommand
                cmd = New OleDbCommand
                Dim Index As Integer = 0
                Dim myInfo() As System.Reflection.PropertyInfo
                Dim myType As Type
                ' Reflection yields EmailSetting's seven property names, which match its
                ' constructor values and so are the Settings keys. Adding a property adds a key
                ' here, and the dictionary must then contain it, or the lookup throws
                ' KeyNotFoundException, which the Catch turns into objError.
                myType = GetType(EmailSetting)
                myInfo = myType.GetProperties
                While (Index < myInfo.Length)

                    Dim DataFieldValue As String
                    DataFieldValue = myInfo(Index).Name.ToString
                    ' The key comes from a property name rather than from input, so only the value
                    ' side doubles single quotes.
                    cmd.CommandText = "select * from Settings where DataFieldName='" & DataFieldValue & "'"
                    Dim dtResult As New DataTable
                    MyTableFill(cmd, dtResult)
                    ' If a row exists it is updated, otherwise one is inserted, so repeated saves
                    ' keep a single row per key. cmd is replaced by a new command, and the next
                    ' pass reassigns its CommandText for the select.
                    If dtResult.Rows.Count > 0 Then
                        ' The value is trimmed and its quotes are doubled, so " O'Brien " is
                        ' stored through the literal 'O''Brien'.
                        cmd = New OleDb.OleDbCommand("Update Settings set DataFieldValue='" & Replace(Trim(dictionaryDeviceStatusEmailSetting(DataFieldValue)), "'", "''") & "' where DataFieldName='" & DataFieldValue & "' ")
                        MyExecuteNonQuery(cmd)
                    Else
                        cmd = New OleDb.OleDbCommand("Insert into Settings(DataFieldName,DataFieldValue) values('" & Trim(DataFieldValue) & "','" & Replace(Trim(dictionaryDeviceStatusEmailSetting(DataFieldValue)), "'", "''") & "')")
                        MyExecuteNonQuery(cmd)
                    End If
                    Index += 1
                End While
            Catch exp As Exception
                ' Keys written before the failing one keep their new values; only the remaining
                ' keys are left unchanged.
                objError = New ErrorObj
                objError.Message = exp.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Returns the first failing rule's message, or "" when every rule passes. The checks run
        ''' in order: sender present and well formed, server present and length, port present and
        ''' integer, user name present and length, password length. Keys are read through an
        ''' EmailSetting instance whose properties hold the key names, so a missing key throws
        ''' instead of returning a message. DMEnableSSL and DMReceiverEmails are not checked, and an
        ''' empty password passes.
        ''' </summary>
        Public Shared Function ValidateMailSettings(ByRef dictionaryDeviceStatusEmailSetting As Dictionary(Of String, String))
            Dim emailSetting As New EmailSetting
            ' Presence checks trim first, so a value of only spaces counts as empty.
            If Trim(dictionaryDeviceStatusEmailSetting(emailSetting.DMSenderEmail).ToString) = "" Then
                Return "Please Enter Sender eMail."
            ElseIf Not CommonFunctions.IsValidEMailAddress(Trim(dictionaryDeviceStatusEmailSetting(emailSetting.DMSenderEmail).ToString)) Then
                Return "Please Enter Valid Sender eMail."
            ElseIf Trim(dictionaryDeviceStatusEmailSetting(emailSetting.DMSMTPServer).ToString) = "" Then
                Return "Please Enter SMTP Server Name."
            ElseIf Len(dictionaryDeviceStatusEmailSetting(emailSetting.DMSMTPServer).ToString) > 50 Then
                Return "Please Enter SMTP Server Name with less than 50 characters."
            ElseIf Trim(dictionaryDeviceStatusEmailSetting(emailSetting.DMPort).ToString) = "" Then
                Return "Please Enter Port Number."
            ElseIf Not CommonFunctions.ValidateInteger(dictionaryDeviceStatusEmailSetting(emailSetting.DMPort).ToString) Then
                Return "Please Enter Valid Port Number."
            ElseIf Trim(dictionaryDeviceStatusEmailSetting(emailSetting.DMSMTPUserName).ToString) = "" Then
                Return "Please Enter User Name."
            ElseIf Len(dictionaryDeviceStatusEmailSetting(emailSetting.DMSMTPUserName).ToString) > 50 Then
                Return "Please Enter UserName with less than 50 characters."
            ElseIf Len(dictionaryDeviceStatusEmailSetting(emailSetting.DMSMTPPassword).ToString) > 50 Then
                Return "Please Enter Password with less than 50 characters."
            Else
                Return ""
            End If
        End Function
        ''' <summary>
        ''' Returns "" after a successful send, or the exception message when building or sending
        ''' the mail fails. Settings come from GetSettings, whose objError is not inspected. With no
        ''' rows, every value stays "" and SSL stays off, so the SMTP or message constructors fail
        ''' inside the Try and their message is returned.
        ''' </summary>
        Public Shared Function Sendmail(ByVal toMail As String, ByVal subject As String, ByVal Content As String, Optional ByVal IsHTML As Boolean = True, Optional ByVal IsHighPriority As Boolean = False) As String
            Dim errorStr As String = ""
            Dim mailMessage As System.Net.Mail.MailMessage = Nothing
            Dim objError As ErrorObj
            objError = New ErrorObj()
            Dim dtResult As New DataTable()
            GetSettings(dtResult, objError)

            Dim emailSettings As New EmailSetting
            Dim senderMail As String = ""
            Dim smtpServerName As String = ""
            Dim port As String = ""
            Dim enableSSL As Boolean = False
            Dim userName As String = ""
            Dim password As String = ""
            Dim receiverEmails As String = ""
            If dtResult.Rows.Count > 0 Then
                ' ToDictionary throws on duplicate or null DataFieldName values. This line and the
                ' lookups below run outside the Try, so such errors reach the caller rather than
                ' the returned string.
                Dim dictionaryDeviceStatusEmailSetting As Dictionary(Of String, String) = dtResult.AsEnumerable.ToDictionary(Of String, String)(Function(row) row.Field(Of String)("DataFieldName"), Function(row) row.Field(Of String)("DataFieldValue"))
                ' A key that was never saved throws KeyNotFoundException here, also outside the
                ' Try.
                senderMail = dictionaryDeviceStatusEmailSetting(emailSettings.DMSenderEmail).ToString()
                smtpServerName = dictionaryDeviceStatusEmailSetting(emailSettings.DMSMTPServer).ToString()
                port = dictionaryDeviceStatusEmailSetting(emailSettings.DMPort).ToString()
                ' CBool accepts "True"/"False" and numeric text ("0" is False, any other number is
                ' True). Any other text throws InvalidCastException to the caller.
                enableSSL = CBool(dictionaryDeviceStatusEmailSetting(emailSettings.DMEnableSSL).ToString())
                userName = dictionaryDeviceStatusEmailSetting(emailSettings.DMSMTPUserName).ToString()
                password = dictionaryDeviceStatusEmailSetting(emailSettings.DMSMTPPassword).ToString()
                receiverEmails = dictionaryDeviceStatusEmailSetting(emailSettings.DMReceiverEmails).ToString()
            End If

            Try
                Dim smtpClient As System.Net.Mail.SmtpClient
                ' port is a String passed where an Integer is expected, so VB converts it
                ' implicitly. Non-numeric text throws here and is caught below.
                smtpClient = New System.Net.Mail.SmtpClient(smtpServerName, port)
                If enableSSL Then
                    smtpClient.EnableSsl = True
                Else
                    smtpClient.EnableSsl = False
                End If
                Dim networkCredential As NetworkCredential
                ' The stored password is decrypted with Encryption64.Decrypt and a fixed key
                ' literal before it becomes the credential. UpdateEMailDetails stores values as
                ' given, so whoever fills its dictionary must supply the password already
                ' encrypted with that key.
                networkCredential = New NetworkCredential(userName, Encryption64.Decrypt(password, "ENCRYPTION_KEY_PLACEHOLDER"))
                smtpClient.Credentials = networkCredential
                mailMessage = New System.Net.Mail.MailMessage(senderMail, toMail)
                With mailMessage
                    .Subject = subject
                    .Body = Content
                    .IsBodyHtml = IsHTML
                    If IsHighPriority Then
                        .Priority = Net.Mail.MailPriority.High
                    Else
                        .Priority = Net.Mail.MailPriority.Normal
                    End If
                End With
                smtpClient.Send(mailMessage)
                ' The message is disposed after sending. The Catch disposes it only if it was
                ' constructed, since a failure at the client or credential step leaves it Nothing.
                mailMessage.Dispose()
            Catch exp As Exception
                If mailMessage IsNot Nothing Then mailMessage.Dispose()
                errorStr = exp.Message
                Return errorStr
            End Try
            Return errorStr
        End Function
        ''' <summary>
        ''' Uses the same upsert loop as UpdateEMailDetails, keyed by NotificationSetting's five
        ''' property names, but with no validation, so empty values are stored. The dictionary must
        ''' hold all five keys, including DMDailyMailSentDate, which UpdateMailSentDate also writes.
        ''' </summary>
        Public Shared Sub UpdateNotificationDetails(ByRef dictionaryNotificationSetting As Dictionary(Of String, String), ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim cmd As OleDbCommand
                cmd = New OleDbCommand
                Dim Index As Integer = 0
                Dim myInfo() As System.Reflection.PropertyInfo
                Dim myType As Type
                myType = GetType(NotificationSetting)
                myInfo = myType.GetProperties
                While (Index < myInfo.Length)
                    Dim DataFieldValue As String
                    DataFieldValue = myInfo(Index).Name.ToString
                    cmd.CommandText = "select * from Settings where DataFieldName='" & DataFieldValue & "'"
                    Dim dtResult As New DataTable
                    MyTableFill(cmd, dtResult)
                    If dtResult.Rows.Count > 0 Then
                        cmd = New OleDb.OleDbCommand("Update Settings set DataFieldValue='" & Replace(Trim(dictionaryNotificationSetting(DataFieldValue)), "'", "''") & "' where DataFieldName='" & DataFieldValue & "' ")
                        MyExecuteNonQuery(cmd)
                    Else
                        cmd = New OleDb.OleDbCommand("Insert into Settings(DataFieldName,DataFieldValue) values('" & Trim(DataFieldValue) & "','" & Replace(Trim(dictionaryNotificationSetting(DataFieldValue)), "'", "''") & "')")
                        MyExecuteNonQuery(cmd)
                    End If
                    Index += 1
                End While
            Catch exp As Exception
                objError = New ErrorObj
                objError.Message = exp.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Reads the device's latest row by FromDate and applies one of these transitions. Latest
        ''' Offline and report Offline: ToDate is pushed to now. Latest Offline and any other
        ''' report: the row becomes Online and ToDate is set to now. Latest Online and report
        ''' Offline: a new Offline row starts now. No row and report Offline: a new Offline row
        ''' starts. Any other case changes nothing. Each row is therefore one offline interval. The
        ''' comparison with "Offline" is case-sensitive, and all errors are discarded.
        ''' </summary>
        Public Shared Sub CreateORUpdateDeviceStatus(ByVal DeviceId As String, ByVal CurrentStatus As String)
            Try
                setupDB()
                Dim ds As DataSet
                Dim cmd As OleDbCommand
                cmd = New OleDbCommand()
                If DBTypeCode = "123" Then
                    ' ROWNUM is assigned before ORDER BY at the same query level, so the sort is
                    ' wrapped in a subquery to keep the newest row rather than an arbitrary one.
                    cmd.CommandText = "select * from (Select * FROM DMDeviceStatus where DeviceId='" & Replace(DeviceId, "'", "''") & "' order by FromDate Desc) a WHERE ROWNUM <= 1 "
                Else
                    cmd.CommandText = "select Top 1 * from DMDeviceStatus where DeviceId='" & Replace(DeviceId, "'", "''") & "' order by FromDate Desc "
                End If

                ds = New DataSet
                MyFill(cmd, ds)
                If ds.Tables(0).Rows.Count > 0 Then

                    If ds.Tables(0).Rows(0)("Status").ToString() = "Offline" Then
                        If CurrentStatus = "Offline" Then
                            ' Timestamps are embedded between # delimiters in yyyy-MM-dd HH:mm:ss
                            ' form. The row is found by its id, so only the newest interval is
                            ' extended.
                            cmd = New OleDbCommand("Update DMDeviceStatus set ToDate=#" & system.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & "# where DMDeviceStatusId=  " & ds.Tables(0).Rows(0)("DMDeviceStatusId").ToString() & "")
                        Else
                            ' Closing the interval keeps FromDate, sets ToDate to now and flips
                            ' Status. A later Offline report then sees Online and starts a new
                            ' row.
                            cmd = New OleDbCommand("Update DMDeviceStatus set Status='Online', ToDate=#" & system.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & "# where DMDeviceStatusId=  " & ds.Tables(0).Rows(0)("DMDeviceStatusId").ToString() & "")
                        End If
                        MyExecuteNonQuery(cmd)
                    ElseIf ds.Tables(0).Rows(0)("Status").ToString() = "Online" Then
                        If CurrentStatus = "Offline" Then
                            ' The new row leaves ToDate null until the next report. Its id comes
                            ' from the column's auto-numbering or from the trigger.
                            cmd = New OleDbCommand("Insert into DMDeviceStatus(DeviceId,Status,FromDate) values('" & Replace(Trim(DeviceId), "'", "''") & "','Offline',#" & system.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & "#)")
                            MyExecuteNonQuery(cmd)
                        End If
                    End If
                Else
                    ' A device whose first report is Online gets no row at all.
                    If CurrentStatus = "Offline" Then
                        cmd = New OleDbCommand("Insert into DMDeviceStatus(DeviceId,Status,FromDate) values('" & Replace(Trim(DeviceId), "'", "''") & "','Offline',#" & system.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & "#)")
                        MyExecuteNonQuery(cmd)
                    End If
                End If
            Catch exp As Exception
            Finally
                UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Counts DMDeviceStatus rows that fall entirely inside the chosen day, and inside the 30
        ''' days ending on it, using FromDate at or after the start and ToDate at or before the end.
        ''' It returns that device's Devices row with both counts, and only when at least one count
        ''' is positive. Open intervals with a null ToDate fail the comparison and are not counted.
        ''' Errors are discarded, and dtResult is then left unchanged.
        ''' </summary>
        Public Shared Sub GetOfflineCount(ByVal DeviceId As String, ByRef dtResult As DataTable, ByVal DateValue As String)
            Dim sFromDateforDailyCount As String
            Dim sToDateForDailyCount As String
            Dim sFromDateforMonthlyCount As String
            Dim sToDateForMonthlyCount As String

            ' CDate parses DateValue with the current culture. Unparsable text throws here, before
            ' the Try, so the caller sees the exception.
            sFromDateforDailyCount = CDate(DateValue).ToString("yyyy-MM-dd") & " 00:00"
            sToDateForDailyCount = CDate(DateValue).ToString("yyyy-MM-dd 23:59")
            ' For day D the monthly window runs from D minus 29 days at 00:00 through D at 23:59,
            ' which is 30 calendar days inclusive of D.
            sFromDateforMonthlyCount = CDate(DateValue).AddDays(-29).ToString("yyyy-MM-dd") & " 00:00"
            sToDateForMonthlyCount = CDate(DateValue).ToString("yyyy-MM-dd 23:59")
            Dim ds As DataSet
            Dim cmd As OleDbCommand
            Try
                setupDB()
                cmd = New OleDbCommand()
                Dim Sql As String
                ' ROW_NUMBER is computed over all devices ordered by DeviceSName before the outer
                ' filter on DeviceId, so SL_No is the device's position among all devices, not 1.
                Sql = "Select * from(select ROW_NUMBER() OVER(ORDER BY Devices.DeviceSName) SL_No,Devices.DeviceId,Devices.DeviceSName,Devices.SerialNumber,"
                ' The window bounds are passed as quoted 'yyyy-MM-dd HH:mm' text and left for the
                ' database to compare against the date columns.
                Sql += " (Select Count(1) from DMDeviceStatus where DMDeviceStatus.DeviceId=Devices.DeviceId and Fromdate>='" & sFromDateforDailyCount & "' and Todate<='" & sToDateForDailyCount & "') AS OfflineDailyCount,"
                Sql += " (Select Count(1) from DMDeviceStatus where DMDeviceStatus.DeviceId=Devices.DeviceId and Fromdate>='" & sFromDateforMonthlyCount & "'  and Todate<='" & sToDateForMonthlyCount & "') AS OfflineMonthlyCount from Devices) a where DeviceId='" & Replace(DeviceId, "'", "''") & "' and  (OfflineDailyCount > 0 OR OfflineMonthlyCount > 0) "
                cmd.CommandText = Sql
                ds = New DataSet
                MyFill(cmd, ds)
                ' dtResult is replaced by the filled table, which has zero rows when both counts
                ' are 0.
                dtResult = ds.Tables(0)
            Catch exp As Exception
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Stamps DMDailyMailSentDate with DateTime.Now.ToString(), whose format follows the
        ''' current culture. This is an update only: if that key's row was never created by
        ''' UpdateNotificationDetails, nothing changes and nothing is inserted. Errors are
        ''' discarded.
        ''' </summary>
        Public Shared Sub UpdateMailSentDate()
            Try
                Dim notificationSetting As New NotificationSetting
                setupDB()
                Dim cmd As OleDbCommand
                cmd = New OleDbCommand
                cmd = New OleDb.OleDbCommand("Update Settings set DataFieldValue='" & System.DateTime.Now.ToString() & "' where DataFieldName='" & notificationSetting.DMDailyMailSentDate & "' ")
                MyExecuteNonQuery(cmd)
            Catch exp As Exception
            Finally
                UnloadDB()
            End Try
        End Sub
    End Class
    ''' <summary>
    ''' After construction, each property holds its own name, and those strings are the Settings
    ''' keys. Writers use the property names through reflection, while readers use the values, so a
    ''' property name and its constructor string must stay equal.
    ''' </summary>
    Public Class EmailSetting
        Private _DMSenderEmail As String
        Public Property DMSenderEmail As String
            Get
                Return _DMSenderEmail
            End Get
            Set(ByVal value As String)
                _DMSenderEmail = value
            End Set
        End Property
        Private _DMSMTPServer As String
        Public Property DMSMTPServer As String
            Get
                Return _DMSMTPServer
            End Get
            Set(ByVal value As String)
                _DMSMTPServer = value
            End Set
        End Property
        Private _DMPort As String
        Public Property DMPort As String
            Get
                Return _DMPort
            End Get
            Set(ByVal value As String)
                _DMPort = value
            End Set
        End Property
        Private _DMEnableSSL As String
        Public Property DMEnableSSL As String
            Get
                Return _DMEnableSSL
            End Get
            Set(ByVal value As String)
                _DMEnableSSL = value
            End Set
        End Property
        Private _DMSMTPUserName As String
        Public Property DMSMTPUserName As String
            Get
                Return _DMSMTPUserName
            End Get
            Set(ByVal value As String)
                _DMSMTPUserName = value
            End Set
        End Property
        Private _DMSMTPPassword As String
        Public Property DMSMTPPassword As String
            Get
                Return _DMSMTPPassword
            End Get
            Set(ByVal value As String)
                _DMSMTPPassword = value
            End Set
        End Property
        Private _DMReceiverEmails As String
        Public Property DMReceiverEmails As String
            Get
                Return _DMReceiverEmails
            End Get
            Set(ByVal value As String)
                _DMReceiverEmails = value
            End Set
        End Property
        ''' <summary>
        ''' These assignments are what make each property's value equal to its key name.
        ''' </summary>
        Public Sub New()
            Dim DMSenderEmail As String = "DMSenderEmail"
            Me.DMSenderEmail = DMSenderEmail
            Dim DMSMTPServer As String = "DMSMTPServer"
            Me.DMSMTPServer = DMSMTPServer
            Dim DMPort As String = "DMPort"
            Me.DMPort = DMPort
            Dim DMEnableSSL As String = "DMEnableSSL"
            Me.DMEnableSSL = DMEnableSSL
            Dim DMSMTPUserName As String = "DMSMTPUserName"
            Me.DMSMTPUserName = DMSMTPUserName
            Dim DMSMTPPassword As String = "DMSMTPPassword"
            Me.DMSMTPPassword = DMSMTPPassword
            Dim DMReceiverEmails As String = "DMReceiverEmails"
            Me.DMReceiverEmails = DMReceiverEmails
        End Sub
    End Class
    ''' <summary>
    ''' Follows the same pattern as EmailSetting: five properties whose names and constructed values
    ''' are the notification Settings keys.
    ''' </summary>
    Public Class NotificationSetting
        Private _DMMarkDeviceOfflineMinute As String
        Public Property DMMarkDeviceOfflineMinute As String
            Get
                Return _DMMarkDeviceOfflineMinute
            End Get
            Set(ByVal value As String)
                _DMMarkDeviceOfflineMinute = value
            End Set
        End Property
        Private _DMISSendDailyMailReport As String
        Public Property DMISSendDailyMailReport As String
            Get
                Return _DMISSendDailyMailReport
            End Get
            Set(ByVal value As String)
                _DMISSendDailyMailReport = value
            End Set
        End Property
        Private _DMDailyMailSendTime As String
        Public Property DMDailyMailSendTime As String
            Get
                Return _DMDailyMailSendTime
            End Get
            Set(ByVal value As String)
                _DMDailyMailSendTime = value
            End Set
        End Property
        Private _DMDailyProcessStartDate As String
        Public Property DMDailyProcessStartDate As String
            Get
                Return _DMDailyProcessStartDate
            End Get
            Set(ByVal value As String)
                _DMDailyProcessStartDate = value
            End Set
        End Property
        Private _DMDailyMailSentDate As String
        Public Property DMDailyMailSentDate As String
            Get
                Return _DMDailyMailSentDate
            End Get
            Set(ByVal value As String)
                _DMDailyMailSentDate = value
            End Set
        End Property
        ''' <summary>
        ''' Sets every property to its own name, so indexing a settings dictionary by, for example,
        ''' DMDailyMailSentDate looks up that key.
        ''' </summary>
        Public Sub New()
            Dim DMMarkDeviceOfflineMinute As String = "DMMarkDeviceOfflineMinute"
            Me.DMMarkDeviceOfflineMinute = DMMarkDeviceOfflineMinute
            Dim DMISSendDailyMailReport As String = "DMISSendDailyMailReport"
            Me.DMISSendDailyMailReport = DMISSendDailyMailReport
            Dim DMDailyMailSendTime As String = "DMDailyMailSendTime"
            Me.DMDailyMailSendTime = DMDailyMailSendTime
            Dim DMDailyProcessStartDate As String = "DMDailyProcessStartDate"
            Me.DMDailyProcessStartDate = DMDailyProcessStartDate
            Dim DMDailyMailSentDate As String = "DMDailyMailSentDate"
            Me.DMDailyMailSentDate = DMDailyMailSentDate
        End Sub
    End Class
    ''' <summary>
    ''' Mirrors one DMDeviceStatus row, with every column held as a String, including the numeric id
    ''' and the two dates.
    ''' </summary>
    Public Class DMDeviceStatus
        Private mDMDeviceStatusId As String
        Public Property DMDeviceStatusId() As String
            Get
                Return Me.mDMDeviceStatusId
            End Get
            Set(ByVal Value As String)
                Me.mDMDeviceStatusId = Value
            End Set
        End Property
        Private mDeviceId As String
        Public Property DeviceId() As String
            Get
                Return Me.mDeviceId
            End Get
            Set(ByVal Value As String)
                Me.mDeviceId = Value
            End Set
        End Property
        Private mStatus As String
        Public Property Status() As String
            Get
                Return Me.mStatus
            End Get
            Set(ByVal Value As String)
                Me.mStatus = Value
            End Set
        End Property
        Private mFromDate As String
        Public Property FromDate() As String
            Get
                Return Me.mFromDate
            End Get
            Set(ByVal Value As String)
                Me.mFromDate = Value
            End Set
        End Property
        Private mToDate As String
        Public Property ToDate() As String
            Get
                Return Me.mToDate
            End Get
            Set(ByVal Value As String)
                Me.mToDate = Value
            End Set
        End Property
    End Class

End Namespace
