' Stores the SMS gateway settings in the SMSSettings table and sends absentee alerts through that
' gateway as HTTP GET requests. UpdateSMSDetails validates an SMSDetails object and writes it.
' GetSMSDetails reads the first settings row back into one. SendAbsenteeSMS finds absent working
' employees in a date range, calls SMSALertForAbsentees once per attendance row, then stamps
' LastRunTime and reloads the settings. Each database method opens with setupDB and calls
' UnloadDB(False) in a Finally block, and reports failures through the Message of a ByRef
' ErrorObj; SMSALertForAbsentees rethrows instead.
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Imports System.Data.SqlClient
Imports System
Imports System.Web.Mail
Imports System.Net
Imports System.IO


Namespace Manage
''' <summary>
''' All members are Shared and keep no state between calls, so the settings travel only in the
''' SMSDetails object the caller passes in and gets back.
''' </summary>
Public Class SMSManagement
    Inherits DatabaseConnection


    ''' <summary>
    ''' Validation runs before any database work, so a rejected object never opens a connection.
    ''' objError must already exist on entry, because its Message is set at once. An empty Message
    ''' afterwards means the row was written. On an exception the caller's reference is replaced by
    ''' a new ErrorObj.
    ''' </summary>
    Public Shared Sub UpdateSMSDetails(ByRef ObjSMSDetails As eTimeTrackLiteLibrary.Data.Master.SMSDetails, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)

        objError.Message = ValidateMailSettings(ObjSMSDetails)

        If objError.Message <> "" Then
            Exit Sub
        End If


        Try

            ' setupDB sits inside the Try so the Finally block still unloads the database when
            ' opening it fails.
            setupDB()

            Dim cmd As New OleDb.OleDbCommand

            cmd.CommandText = "select * from SMSSettings"

            Dim DtSMS As New DataTable

            ' The row count decides between update and insert. An empty table gets one new row and
            ' a non-empty one is rewritten, so this method never adds a second row.
            MyTableFill(cmd, DtSMS)

            If DtSMS.Rows.Count > 0 Then
                ' With no WHERE clause every row is overwritten. The three flags are written
                ' inline as CInt values, which in VB are -1 for True and 0 for False. OleDb binds
                ' ? by position, not by name, so the AddWithValue calls must keep the order of the
                ' seven ? marks: URL, text format, punch time difference, absent text, absent
                ' begin, absent end, last run.
                Dim CmdUpdate As New OleDb.OleDbCommand("Update SMSSettings set SMSUrl=?,IsEnableSMS=" & CInt(ObjSMSDetails.SMSEnable) & ",SMSTextFormat=?,NewPunchTimeDifference=?,IsSMSForSinglePunch='" & CInt(ObjSMSDetails.SMSForSinglePunch) & "',IsAbsentSMS='" & CInt(ObjSMSDetails.SMSForAbsentees) & "',AbsentTextFormat=?,AbsentBeginTime=?,AbsentEndTime=?,LastRunTime=?")
                CmdUpdate.Parameters.AddWithValue("?", Trim(ObjSMSDetails.SMSURL))
                CmdUpdate.Parameters.AddWithValue("?", Trim(ObjSMSDetails.SMSTextFormat))
                CmdUpdate.Parameters.AddWithValue("?", Trim(ObjSMSDetails.NewLogDiffTimeinHr))
                ' SettingText turns Nothing or DBNull into an empty string, so these four columns
                ' are stored as "" when the object holds no value.
                CmdUpdate.Parameters.AddWithValue("?", SettingText(ObjSMSDetails.AbsentTextFormat))
                CmdUpdate.Parameters.AddWithValue("?", SettingText(ObjSMSDetails.AbsentBeginTime))
                CmdUpdate.Parameters.AddWithValue("?", SettingText(ObjSMSDetails.AbsentEndTime))
                CmdUpdate.Parameters.AddWithValue("?", SettingText(ObjSMSDetails.LastRunDate))
                MyExecuteNonQuery(CmdUpdate)

            Else
                ' The seven ? marks bind in the same order as the update, to SMSUrl,
                ' SMSTextFormat, NewPunchTimeDifference, AbsentTextFormat, AbsentBeginTime,
                ' AbsentEndTime and LastRunTime, with the flags written inline as -1 or 0 between
                ' them.
                Dim cmdmailinsert As New OleDb.OleDbCommand("Insert into SMSSettings(SMSUrl,IsEnableSMS,SMSTextFormat,NewPunchTimeDifference,IsSMSForSinglePunch,IsAbsentSMS,AbsentTextFormat,AbsentBeginTime,AbsentEndTime,LastRunTime)values(?,'" & CInt(ObjSMSDetails.SMSEnable) & "',?,?,'" & CInt(ObjSMSDetails.SMSForSinglePunch) & "','" & CInt(ObjSMSDetails.SMSForAbsentees) & "',?,?,?,?)")
                cmdmailinsert.Parameters.AddWithValue("?", Trim(ObjSMSDetails.SMSURL))
                cmdmailinsert.Parameters.AddWithValue("?", Trim(ObjSMSDetails.SMSTextFormat))
                cmdmailinsert.Parameters.AddWithValue("?", Trim(ObjSMSDetails.NewLogDiffTimeinHr))
                cmdmailinsert.Parameters.AddWithValue("?", SettingText(ObjSMSDetails.AbsentTextFormat))
                cmdmailinsert.Parameters.AddWithValue("?", SettingText(ObjSMSDetails.AbsentBeginTime))
                cmdmailinsert.Parameters.AddWithValue("?", SettingText(ObjSMSDetails.AbsentEndTime))
                cmdmailinsert.Parameters.AddWithValue("?", SettingText(ObjSMSDetails.LastRunDate))
                MyExecuteNonQuery(cmdmailinsert)
            End If

        Catch ex As Exception
            objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub

    ''' <summary>
    ''' Only the first row is read, and any others are ignored. Failures are caught here and replace
    ''' objError with a new ErrorObj, so a successful call leaves the caller's objError untouched.
    ''' </summary>
    Public Shared Sub GetSMSDetails(ByRef ObjSMSDetails As eTimeTrackLiteLibrary.Data.Master.SMSDetails, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Dim cmd As OleDb.OleDbCommand

        Try
            setupDB()

            cmd = New OleDb.OleDbCommand

            cmd.CommandText = "select * from SMSSettings"

            Dim DtSMS As New DataTable
            MyTableFill(cmd, DtSMS)
            ' This is cleared before the read so that an empty table returns SMSLoaded False. The
            ' object's other fields keep the values the caller gave them.
            ObjSMSDetails.SMSLoaded = False
            If DtSMS.Rows.Count > 0 Then

                ObjSMSDetails.SMSURL = DtSMS.Rows(0).Item("SMSUrl")
                ObjSMSDetails.SMSEnable = DtSMS.Rows(0).Item("IsEnableSMS")
                ObjSMSDetails.SMSTextFormat = DtSMS.Rows(0).Item("SMSTextFormat")
                ObjSMSDetails.NewLogDiffTimeinHr = DtSMS.Rows(0).Item("NewPunchTimeDifference")
                ObjSMSDetails.SMSForSinglePunch = DtSMS.Rows(0).Item("IsSMSForSinglePunch")


                ' SMSLoaded is set after the first five columns but before the absentee columns.
                ' If one of the five reads below throws, the object ends with SMSLoaded True and,
                ' from the catch, SMSEnable False.
                ObjSMSDetails.SMSLoaded = True
                ObjSMSDetails.SMSForAbsentees = DtSMS.Rows(0).Item("IsAbsentSMS")
                ObjSMSDetails.AbsentTextFormat = DtSMS.Rows(0).Item("AbsentTextFormat")
                ObjSMSDetails.AbsentBeginTime = DtSMS.Rows(0).Item("AbsentBeginTime")
                ObjSMSDetails.AbsentEndTime = DtSMS.Rows(0).Item("AbsentEndTime")
                ObjSMSDetails.LastRunDate = DtSMS.Rows(0).Item("LastRunTime")

            End If


        Catch ex As Exception
            objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
            objError.Message = ex.Message
            ' A failed load always leaves sending switched off on the returned object, whatever
            ' was read before the exception.
            ObjSMSDetails.SMSEnable = False

        Finally
            UnloadDB(False)
        End Try

    End Sub

    Private Shared Function SettingText(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then
            Return ""
        End If
        Return CStr(value)
    End Function

    ''' <summary>
    ''' Returns the first problem found, or "" when the settings pass, and always as a String
    ''' despite the Object type. A blank URL with SMSEnable True gives the URL message. A blank URL
    ''' with SMSEnable False gives "" without checking the text format, because that check sits in
    ''' the ElseIf. A URL with a blank SMSTextFormat gives the format message. The absentee fields
    ''' are not checked.
    ''' </summary>
    Public Shared Function ValidateMailSettings(ByRef ObjSMSDetails As eTimeTrackLiteLibrary.Data.Master.SMSDetails) As Object
        If Trim(ObjSMSDetails.SMSURL) = "" Then
            If ObjSMSDetails.SMSEnable Then
                Return "Please Enter URL."
            End If
        ElseIf Trim(ObjSMSDetails.SMSTextFormat) = "" Then
            Return "Please Enter SMS text format."
        End If
        Return ""
    End Function
    ''' <summary>
    ''' objError must not be Nothing on entry, since its Message is cleared first. FromDate and
    ''' ToDate go through CDate, which parses by the current culture.
    ''' </summary>
    Public Shared Sub SendAbsenteeSMS(ByRef objError As ErrorObj, ByRef objSMSAlertDetails As SMSDetails, ByVal FromDate As String, ByVal ToDate As String)

        objError.Message = ""
        Try
            setupDB()

            Dim dtFromDate As DateTime
            dtFromDate = CDate(FromDate)


            Dim strSql As String
            ' Both ends are inclusive: FromDate from 00:00 and ToDate through 23:59:59, written as
            ' #...# date literals in the Jet/Access SQL syntax used through OleDb. Only employees
            ' with RecordStatus 1, status 'Working' and Absent above zero are selected.
            strSql = "Select * from AttendanceLogs,Employees  where AttendanceLogs.EmployeeId=Employees.EmployeeId and Employees.RecordStatus=1 and Employees.status='Working' and Absent > 0 and  " &
                     " AttendanceDate >= #" + CDate(FromDate).ToString("yyyy-MM-dd") + " 00:00# and AttendanceDate <= #" & CDate(ToDate).ToString("yyyy-MM-dd") & " 23:59:59# "

            Dim Cmd As New OleDb.OleDbCommand
            Cmd.CommandText = strSql

            Dim ds As New DataSet()
            MyFill(Cmd, ds)

            Dim i As Integer
            Dim strAttenDate As String
            Dim strContactNo As String
            Dim strEmpCode As String
            Dim strEmpName As String
            Dim strSendError As String = ""
            ' One message goes out per attendance row, so an employee absent on three days in the
            ' range gets three messages. A failed send does not stop the loop, and each failure
            ' overwrites strSendError, so only the last error's text survives.
            For i = 0 To ds.Tables(0).Rows.Count - 1
                strEmpCode = ds.Tables(0).Rows(i).Item("EmployeeCode").ToString()
                strEmpName = ds.Tables(0).Rows(i).Item("EmployeeName").ToString()
                strContactNo = ds.Tables(0).Rows(i).Item("ContactNo").ToString()
                ' The round trip through yyyy-MM-dd text and CDate drops the time of day, so
                ' <<<LogDate>>> receives just the day.
                strAttenDate = CDate(ds.Tables(0).Rows(i).Item("AttendanceDate").ToString()).ToString("yyyy-MM-dd")
                Try
                    SMSALertForAbsentees(objSMSAlertDetails, strContactNo, strEmpCode, strEmpName, CDate(strAttenDate))
                Catch ex As Exception
                    strSendError = ex.Message
                End Try
            Next
            ' Throwing here skips both the LastRunTime update and the reload below. The outer
            ' catch then replaces objError with one holding the last failure's message.
            If strSendError <> "" Then Throw New Exception(strSendError)

            Cmd = New OleDb.OleDbCommand
            ' This records today's date only when every send succeeded. A failed send is
            ' reported in objError after the other employees are tried.
            Cmd.CommandText = "Update SMSSettings set LastRunTime='" & Now.ToString("yyyy-MM-dd") & "'"
            ' This is local date text with no time part, and it is written to every row because
            ' there is no WHERE clause.
            MyExecuteNonQuery(Cmd)

            ' A fresh SMSDetails replaces the caller's ByRef object and is filled from the table,
            ' so it carries the LastRunTime just written. GetSMSDetails reports its own failures
            ' through objError and opens and unloads the database itself, before the outer Finally
            ' calls UnloadDB again.
            Try
                Dim objSMSError As ErrorObj
                objSMSError = New ErrorObj
                objSMSAlertDetails = New SMSDetails
                GetSMSDetails(objSMSAlertDetails, objError)
            Catch ex As Exception

            End Try
        Catch ex As Exception
            ' This catch takes a rethrown send error, a CDate failure on the range or a query
            ' error alike.
            objError = New ErrorObj
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' A blank contact number returns without sending. Nothing is sent unless SMSForAbsentees is
    ''' True, because bIsSMSEnableforAbsentess is always set True below; SMSEnable is not consulted
    ''' here.
    ''' </summary>
    Public Shared Sub SMSALertForAbsentees(ByVal objSMSAlertDetails As SMSDetails, ByVal EmployeeContactNo As String, ByVal EmployeeCode As String, ByVal EmployeeName As String, ByVal datAbsentLogDateTime As Date)
        If EmployeeContactNo <> "" Then
            Dim strURL As String
            Dim strSMSFormat As String
            Dim bAbsentees As Boolean
            Dim bIsSMSEnableforAbsentess As Boolean
            Try

                strURL = objSMSAlertDetails.SMSURL
                strSMSFormat = objSMSAlertDetails.AbsentTextFormat
                bAbsentees = objSMSAlertDetails.SMSForAbsentees


                bIsSMSEnableforAbsentess = True
                If bAbsentees Then
                    If bIsSMSEnableforAbsentess Then
                        ' Tokens are matched case-sensitively. For example, "<<<EmployeeCode>>>
                        ' absent on <<<LogDate>>> <<<LogTime>>>" with code E01 becomes "E01 absent
                        ' on " followed by the yyyy-MM-dd day and a trailing space, since
                        ' <<<LogTime>>> becomes empty.
                        If strSMSFormat.Contains("<<<EmployeeCode>>>") Then
                            strSMSFormat = strSMSFormat.Replace("<<<EmployeeCode>>>", EmployeeCode)
                        End If
                        If strSMSFormat.Contains("<<<EmployeeName>>>") Then
                            strSMSFormat = strSMSFormat.Replace("<<<EmployeeName>>>", EmployeeName)
                        End If
                        If strSMSFormat.Contains("<<<LogDate>>>") Then
                            strSMSFormat = strSMSFormat.Replace("<<<LogDate>>>", datAbsentLogDateTime.ToString("yyyy-MM-dd"))
                        End If
                        If strSMSFormat.Contains("<<<LogTime>>>") Then
                            strSMSFormat = strSMSFormat.Replace("<<<LogTime>>>", "")
                        End If
                        ' The text is percent-encoded once, here: "E01 absent" becomes
                        ' "E01%20absent", and an & in the text becomes %26, so the message cannot
                        ' split into extra query parameters.
                        strSMSFormat = Uri.EscapeDataString(strSMSFormat)

                        Dim bURLPredefined As Boolean
                        bURLPredefined = False

                        Dim bURLWithMessage As Boolean
                        bURLWithMessage = False
                        ' When the URL holds both 1717171717 and $$SMSTextMessage$$, they are
                        ' replaced by the number and the encoded message. When it holds neither,
                        ' the loop below edits the query instead. When it holds only one, neither
                        ' step runs and the URL is requested as configured.
                        If strURL.Contains("1717171717") Then
                            bURLPredefined = True
                        End If
                        If strURL.Contains("$$SMSTextMessage$$") Then
                            bURLWithMessage = True
                        End If


                        If bURLPredefined = True And bURLWithMessage = True Then
                            strURL = strURL.Replace("1717171717", EmployeeContactNo)
                            strURL = strURL.Replace("$$SMSTextMessage$$", strSMSFormat)
                        End If

                        'START Fixed parameters url
                        Dim objUri As New Uri(strURL)
                        Dim getparameters As String
                        ' Uri throws on a URL it cannot parse. That exception, like an HTTP error
                        ' from GetResponse, lands in the catch at the end, which passes it on to
                        ' the caller.
                        getparameters = objUri.Query
                        ' After the leading ? is trimmed, the query is split on &, so
                        ' "?user=u&to=999" gives "user=u" and "to=999". The array comes from the
                        ' URL as configured, so parameters the loop appends are never revisited.
                        ' An empty query yields one empty element that matches no branch.
                        getparameters = getparameters.TrimStart(New [Char]() {"?"c})
                        Dim paras As String()
                        paras = getparameters.Split(New [Char]() {"&"c})
                        ' Each recipient or message key has "old" added to its name, and a new key
                        ' carrying the number or the text is appended. "?user=u&to=999&text=hi"
                        ' becomes "?user=u&toold=999&text=hi&to=N", then
                        ' "?user=u&toold=999&textold=hi&to=N&text=M". Index 0 is matched with a ?
                        ' prefix and the others with &. The tests read the whole key=value text,
                        ' and the first match wins, so "destinationaddr" comes before
                        ' "destination" and "mobile" before "mob".
                        If bURLPredefined = False And bURLWithMessage = False Then
                            For i As Integer = 0 To (paras.Length - 1)
                                If paras(i).Contains("send_to") = True Then
                                    If i = 0 Then
                                        strURL = strURL.Replace("?send_to", "?send_toold")
                                        strURL = strURL + "&send_to=" + EmployeeContactNo + ""
                                    Else
                                        strURL = strURL.Replace("&send_to", "&send_toold")
                                        strURL = strURL + "&send_to=" + EmployeeContactNo + ""
                                    End If

                                ElseIf paras(i).StartsWith("to=") = True Then
                                    If i = 0 Then
                                        strURL = strURL.Replace("?to=", "?toold=")
                                        strURL = strURL + "&to=" + EmployeeContactNo + ""
                                    Else
                                        strURL = strURL.Replace("&to=", "&toold=")
                                        strURL = strURL + "&to=" + EmployeeContactNo + ""
                                    End If
                                ElseIf paras(i).Contains("receipientno") = True Then
                                    If i = 0 Then
                                        strURL = strURL.Replace("?receipientno", "?receipientnoold")
                                        strURL = strURL + "&receipientno=" + EmployeeContactNo + ""
                                    Else
                                        strURL = strURL.Replace("&receipientno", "&receipientnoold")
                                        strURL = strURL + "&receipientno=" + EmployeeContactNo + ""
                                    End If
                                ElseIf paras(i).Contains("mobilenumber") = True Then
                                    If i = 0 Then
                                        strURL = strURL.Replace("?mobilenumber", "?mobilenumberold")
                                        strURL = strURL + "&mobilenumber=" + EmployeeContactNo + ""
                                    Else
                                        strURL = strURL.Replace("&mobilenumber", "&mobilenumberold")
                                        strURL = strURL + "&mobilenumber=" + EmployeeContactNo + ""
                                    End If
                                ElseIf paras(i).Contains("dest_mobileno") = True Then
                                    If i = 0 Then
                                        strURL = strURL.Replace("?dest_mobileno", "?dest_mobilenoold")
                                        strURL = strURL + "&dest_mobileno=" + EmployeeContactNo + ""
                                    Else
                                        strURL = strURL.Replace("&dest_mobileno", "&dest_mobilenoold")
                                        strURL = strURL + "&dest_mobileno=" + EmployeeContactNo + ""
                                    End If
                                ElseIf paras(i).Contains("MobileNo") = True Then
                                    If i = 0 Then
                                        strURL = strURL.Replace("?MobileNo", "?MobileNoold")
                                        strURL = strURL + "&MobileNo=" + EmployeeContactNo + ""
                                    Else
                                        strURL = strURL.Replace("&MobileNo", "&MobileNoold")
                                        strURL = strURL + "&MobileNo=" + EmployeeContactNo + ""
                                    End If
                                ElseIf paras(i).Contains("Mobiles") = True Then
                                    If i = 0 Then
                                        strURL = strURL.Replace("?Mobiles", "?Mobilesold")
                                        strURL = strURL + "&Mobiles=" + EmployeeContactNo + ""
                                    Else
                                        strURL = strURL.Replace("&Mobiles", "&Mobilesold")
                                        strURL = strURL + "&Mobiles=" + EmployeeContactNo + ""
                                    End If
                                ElseIf paras(i).Contains("mobiles") = True Then
                                    If i = 0 Then
                                        strURL = strURL.Replace("?mobiles", "?mobilesold")
                                        strURL = strURL + "&mobiles=" + EmployeeContactNo + ""
                                    Else
                                        strURL = strURL.Replace("&mobiles", "&mobilesold")
                                        strURL = strURL + "&mobiles=" + EmployeeContactNo + ""
                                    End If
                                ElseIf paras(i).Contains("destinationaddr") = True Then
                                    If i = 0 Then
                                        strURL = strURL.Replace("?destinationaddr", "?destinationaddrold")
                                        strURL = strURL + "&destinationaddr=" + EmployeeContactNo + ""
                                    Else
                                        strURL = strURL.Replace("&destinationaddr", "&destinationaddrold")
                                        strURL = strURL + "&destinationaddr=" + EmployeeContactNo + ""
                                    End If
                                ElseIf paras(i).Contains("destination") = True Then
                                    If i = 0 Then
                                        strURL = strURL.Replace("?destination", "?destinationold")
                                        strURL = strURL + "&destination=" + EmployeeContactNo + ""
                                    Else
                                        strURL = strURL.Replace("&destination", "&destinationold")
                                        strURL = strURL + "&destination=" + EmployeeContactNo + ""
                                    End If
                                ElseIf paras(i).Contains("PhoneNumber") = True Then
                                    If i = 0 Then
                                        strURL = strURL.Replace("?PhoneNumber", "?PhoneNumberold")
                                        strURL = strURL + "&PhoneNumber=" + EmployeeContactNo + ""
                                    Else
                                        strURL = strURL.Replace("&PhoneNumber", "&PhoneNumberold")
                                        strURL = strURL + "&PhoneNumber=" + EmployeeContactNo + ""
                                    End If
                                ElseIf paras(i).Contains("msisdn") = True Then
                                    If i = 0 Then
                                        strURL = strURL.Replace("?msisdn", "?msisdnold")
                                        strURL = strURL + "&msisdn=" + EmployeeContactNo + ""
                                    Else
                                        strURL = strURL.Replace("&msisdn", "&msisdnold")
                                        strURL = strURL + "&msisdn=" + EmployeeContactNo + ""
                                    End If
                                ElseIf paras(i).Contains("mobile") = True Then
                                    If i = 0 Then
                                        strURL = strURL.Replace("?mobile", "?mobileold")
                                        strURL = strURL + "&mobile=" + EmployeeContactNo + ""
                                    Else
                                        strURL = strURL.Replace("&mobile", "&mobileold")
                                        strURL = strURL + "&mobile=" + EmployeeContactNo + ""
                                    End If
                                ElseIf paras(i).Contains("Mobile") = True Then
                                    If i = 0 Then
                                        strURL = strURL.Replace("?Mobile", "?Mobileold")
                                        strURL = strURL + "&Mobile=" + EmployeeContactNo + ""
                                    Else
                                        strURL = strURL.Replace("&Mobile", "&Mobileold")
                                        strURL = strURL + "&Mobile=" + EmployeeContactNo + ""
                                    End If
                                ElseIf paras(i).Contains("mob") = True Then
                                    If i = 0 Then
                                        strURL = strURL.Replace("?mob", "?mobold")
                                        strURL = strURL + "&mob=" + EmployeeContactNo + ""
                                    Else
                                        strURL = strURL.Replace("&mob", "&mobold")
                                        strURL = strURL + "&mob=" + EmployeeContactNo + ""
                                    End If
                                ElseIf paras(i).Contains("Mob") = True Then
                                    If i = 0 Then
                                        strURL = strURL.Replace("?Mob", "?Mobold")
                                        strURL = strURL + "&Mob=" + EmployeeContactNo + ""
                                    Else
                                        strURL = strURL.Replace("&Mob", "&Mobold")
                                        strURL = strURL + "&Mob=" + EmployeeContactNo + ""
                                    End If
                                ElseIf paras(i).Contains("ph=") = True Then
                                    If i = 0 Then
                                        strURL = strURL.Replace("?ph", "?phold")
                                        strURL = strURL + "&ph=" + EmployeeContactNo + ""
                                    Else
                                        strURL = strURL.Replace("&ph", "&phold")
                                        strURL = strURL + "&ph=" + EmployeeContactNo + ""
                                    End If
                                ElseIf paras(i).Contains("message") = True Then
                                    If i = 0 Then
                                        strURL = strURL.Replace("?message", "?messageold")
                                        strURL = strURL + "&message=" + strSMSFormat + ""
                                    Else
                                        strURL = strURL.Replace("&message", "&messageold")
                                        strURL = strURL + "&message=" + strSMSFormat + ""
                                    End If
                                ElseIf paras(i).Contains("text=") = True Then
                                    If i = 0 Then
                                        strURL = strURL.Replace("?text", "?textold")
                                        strURL = strURL + "&text=" + strSMSFormat + ""
                                    Else
                                        strURL = strURL.Replace("&text", "&textold")
                                        strURL = strURL + "&text=" + strSMSFormat + ""
                                    End If
                                ElseIf paras(i).Contains("Message") = True Then
                                    If i = 0 Then
                                        strURL = strURL.Replace("?Message", "?Messageold")
                                        strURL = strURL + "&Message=" + strSMSFormat + ""
                                    Else
                                        strURL = strURL.Replace("&Message", "&Messageold")
                                        strURL = strURL + "&Message=" + strSMSFormat + ""
                                    End If
                                ElseIf paras(i).Contains("msg") = True And paras(i).Contains("msgtxt") = False Then
                                    If i = 0 Then
                                        strURL = strURL.Replace("?msg", "?msgold")
                                        strURL = strURL + "&msg=" + strSMSFormat + ""
                                    Else
                                        strURL = strURL.Replace("&msg", "&msgold")
                                        strURL = strURL + "&msg=" + strSMSFormat + ""
                                    End If
                                ElseIf paras(i).Contains("msgtxt") = True Then
                                    If i = 0 Then
                                        strURL = strURL.Replace("?msgtxt", "?msgtxtold")
                                        strURL = strURL + "&msgtxt=" + strSMSFormat + ""
                                    Else
                                        strURL = strURL.Replace("&msgtxt", "&msgtxtold")
                                        strURL = strURL + "&msgtxt=" + strSMSFormat + ""
                                    End If
                                ElseIf paras(i).Contains("text") = True Then
                                    If i = 0 Then
                                        strURL = strURL.Replace("?text", "?textold")
                                        strURL = strURL + "&text=" + strSMSFormat + ""
                                    Else
                                        strURL = strURL.Replace("&text", "&textold")
                                        strURL = strURL + "&text=" + strSMSFormat + ""
                                    End If
                                End If
                            Next
                        End If

                        ' This is a substring test on the lower-cased URL. ServicePointManager
                        ' settings are process-wide, so assigning Tls12 here also applies to every
                        ' later request in the process.
                        If strURL.ToLower.Contains("https") Then
                            ServicePointManager.Expect100Continue = True
                            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                        End If
                        'END Fixed parameters url 


                        Dim objrequest As WebRequest = WebRequest.Create(strURL)
                        Dim responsestream As Stream
                        ' GetResponse sends a GET by default and throws a WebException on a
                        ' non-success HTTP status. The body is read and then discarded, so a
                        ' gateway that returns HTTP success while reporting an error in its body
                        ' counts as sent.
                        Dim objresponse As HttpWebResponse = CType(objrequest.GetResponse(), HttpWebResponse)
                        responsestream = objresponse.GetResponseStream()
                        Dim responsestreamreader As StreamReader = New StreamReader(responsestream)
                        Dim responsehtml As String = responsestreamreader.ReadToEnd()
                        objresponse.Close()
                        responsestream.Close()
                        responsestreamreader.Close()

                    End If
                End If

            Catch ex As Exception
                ' Throw with no argument keeps the original stack trace. SendAbsenteeSMS catches
                ' it per employee and moves on.
                Throw
            End Try
        End If
    End Sub

End Class
End Namespace
