Imports System.IO
Imports System.Text
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.BaseClass
Imports eTimeTrackLiteLibrary.BaseClass.ClsMain
Imports eTimeTrackLiteLibrary.FileManagement.BKManagement
Imports eTimeTrackLiteLibrary.FileManagement
Imports eTimeTrackLiteLibrary.Common.Common
Namespace Manage
Partial Public Class ServiceManagement

    ''' <summary>
    ''' Sends SMS alerts to employees recorded as absent, and also holds maintenance routines for
    ''' attendance logs and device enrolment. SendAbsenteeSMS reads the absence rows for a date
    ''' range and calls SMSALertForAbsentees once per row. That method fills a gateway URL template
    ''' and issues an HTTP GET. CalculateAttendanceProcess first deletes the range's logs through
    ''' DeleteAttendanceLogByFilter, then recalculates each working employee on one shared
    ''' calculation connection. The database routines get their connection from setupDB1 and pass
    ''' every SQL text through RefineQueryForWeb before running it, and ContinousLateCount is shared
    ''' state reset to zero before each employee's calculation.
    ''' </summary>
    Public Shared ContinousLateCount As Integer
    ''' <summary>
    ''' Builds the final gateway URL for one employee and requests it, passing any exception to the
    ''' caller. Placeholders in AbsentTextFormat are filled and the text is URL-escaped. Then either
    ''' the gateway's recipient and message tokens are substituted, or known recipient and message
    ''' parameters are renamed with an "old" suffix and fresh ones appended. Nothing is sent when
    ''' SMSForAbsentees is False.
    ''' </summary>
    Public Shared Sub SMSALertForAbsentees(ByVal objSMSAlertDetails As SMSDetails, ByVal EmployeeContactNo As String, ByVal EmployeeCode As String, ByVal EmployeeName As String, ByVal datAbsentLogDateTime As Date)
        Dim gateway As String
        Dim SMSTextFormat As String
        Dim CheckForGatewayURL As Boolean
        Dim CheckForSMSTextFormat As Boolean
        Dim BuildUrlBool As Boolean
        ' Without a contact number there is no one to send to, so the method returns before any
        ' settings are read.
        If EmployeeContactNo = "" Then
            Exit Sub
        End If
        Try
            gateway = objSMSAlertDetails.SMSURL
            SMSTextFormat = objSMSAlertDetails.AbsentTextFormat
            ' CheckForGatewayURL starts as the absentee on/off switch; below it is reused to mean
            ' the gateway holds the recipient token.
            CheckForGatewayURL = objSMSAlertDetails.SMSForAbsentees
            BuildUrlBool = True
            If CheckForGatewayURL = True Then
                If BuildUrlBool = True Then
                    ' Each placeholder is replaced only when the template contains it, and every
                    ' occurrence of it is replaced.
                    If SMSTextFormat.Contains("<<<EmployeeCode>>>") Then
                        SMSTextFormat = SMSTextFormat.Replace("<<<EmployeeCode>>>", EmployeeCode)
                    End If
                    If SMSTextFormat.Contains("<<<EmployeeName>>>") Then
                        SMSTextFormat = SMSTextFormat.Replace("<<<EmployeeName>>>", EmployeeName)
                    End If
                    If SMSTextFormat.Contains("<<<LogDate>>>") Then
                        ' The date is written as yyyy-MM-dd whatever the current culture is.
                        SMSTextFormat = SMSTextFormat.Replace("<<<LogDate>>>", datAbsentLogDateTime.ToString("yyyy-MM-dd"))
                    End If
                    ' Only a date is passed in, so <<<LogTime>>> is replaced by an empty string
                    ' rather than a time.
                    If SMSTextFormat.Contains("<<<LogTime>>>") Then
                        SMSTextFormat = SMSTextFormat.Replace("<<<LogTime>>>", "")
                    End If
                    ' Escaping after the substitutions makes spaces, ampersands and similar
                    ' characters in names and text fit for a query string; for example "Absent
                    ' today" becomes "Absent%20today".
                    SMSTextFormat = System.Uri.EscapeDataString(SMSTextFormat)
                    ' Both flags are recomputed from the gateway URL. Substitution happens only
                    ' when the template holds both the recipient token and $$SMSTextMessage$$.
                    ' With just one of them present, neither substitution nor the parameter
                    ' rewriting below takes place.
                    CheckForGatewayURL = False
                    CheckForSMSTextFormat = False
                    If gateway.Contains("1717171717") Then
                        CheckForGatewayURL = True
                    End If
                    If gateway.Contains("$$SMSTextMessage$$") Then
                        CheckForSMSTextFormat = True
                    End If
                    If CheckForGatewayURL And CheckForSMSTextFormat Then
                        gateway = gateway.Replace("1717171717", EmployeeContactNo)
                        gateway = gateway.Replace("$$SMSTextMessage$$", SMSTextFormat)
                    End If
                    Dim NewUrl As String = gateway
                    ' The Uri constructor throws for a relative or malformed URL, and the rethrow
                    ' below hands that to the caller. The query is then split on & into name=value
                    ' pieces.
                    Dim uri As New System.Uri(NewUrl)
                    Dim querystring As String = uri.Query
                    querystring = querystring.TrimStart("?")
                    Dim queries() As String = querystring.Split(New [Char]() {"&"c})
                    ' Parameter rewriting runs only for gateways without either token. For example
                    ' "?to=123&text=hi" becomes
                    ' "?toold=123&textold=hi&to=<contact>&text=<message>". The loop walks the
                    ' pieces of the original query, so appended parameters are never revisited.
                    If CheckForGatewayURL = False And CheckForSMSTextFormat = False Then
                        ' Branches are tested in order and only the first match applies, so longer
                        ' names come before names they contain: destinationaddr before
                        ' destination, mobilenumber and Mobiles before mobile and Mobile, and
                        ' those before mob and Mob. Contains is case-sensitive, hence the separate
                        ' capitalised branches.
                        For i As Integer = 0 To queries.Length - 1
                            If queries(i).Contains("send_to") Then
                                ' The first piece follows "?" and later pieces follow "&", so the
                                ' index decides which separator the rename searches for.
                                If i = 0 Then
                                    gateway = gateway.Replace("?send_to", "?send_toold")
                                    gateway = gateway + "&send_to=" + EmployeeContactNo
                                Else
                                    gateway = gateway.Replace("&send_to", "&send_toold")
                                    gateway = gateway + "&send_to=" + EmployeeContactNo
                                End If

                            ElseIf queries(i).StartsWith("to=") Then
                                ' This name is matched only when the piece starts with "to=", so
                                ' longer names that merely contain "to" are not taken for it.
                                If i = 0 Then
                                    gateway = gateway.Replace("?to=", "?toold=")
                                    gateway = gateway + "&to=" + EmployeeContactNo
                                Else
                                    gateway = gateway.Replace("&to=", "&toold=")
                                    gateway = gateway + "&to=" + EmployeeContactNo
                                End If

                            ElseIf queries(i).Contains("receipientno") Then
                                If i = 0 Then
                                    gateway = gateway.Replace("?receipientno", "?receipientnoold")
                                    gateway = gateway + "&receipientno=" + EmployeeContactNo
                                Else
                                    gateway = gateway.Replace("&receipientno", "&receipientnoold")
                                    gateway = gateway + "&receipientno=" + EmployeeContactNo
                                End If

                            ElseIf queries(i).Contains("mobilenumber") Then
                                If i = 0 Then
                                    gateway = gateway.Replace("?mobilenumber", "?mobilenumberold")
                                    gateway = gateway + "&mobilenumber=" + EmployeeContactNo
                                Else
                                    gateway = gateway.Replace("&mobilenumber", "&mobilenumberold")
                                    gateway = gateway + "&mobilenumber=" + EmployeeContactNo
                                End If

                            ElseIf queries(i).Contains("dest_mobileno") Then
                                If i = 0 Then
                                    gateway = gateway.Replace("?dest_mobileno", "?dest_mobilenoold")
                                    gateway = gateway + "&dest_mobileno=" + EmployeeContactNo
                                Else
                                    gateway = gateway.Replace("&dest_mobileno", "&dest_mobilenoold")
                                    gateway = gateway + "&dest_mobileno=" + EmployeeContactNo
                                End If

                            ElseIf queries(i).Contains("MobileNo") Then
                                If i = 0 Then
                                    gateway = gateway.Replace("?MobileNo", "?MobileNoold")
                                    gateway = gateway + "&MobileNo=" + EmployeeContactNo
                                Else
                                    gateway = gateway.Replace("&MobileNo", "&MobileNoold")
                                    gateway = gateway + "&MobileNo=" + EmployeeContactNo
                                End If

                            ElseIf queries(i).Contains("Mobiles") Then
                                If i = 0 Then
                                    gateway = gateway.Replace("?Mobiles", "?Mobilesold")
                                    gateway = gateway + "&Mobiles=" + EmployeeContactNo
                                Else
                                    gateway = gateway.Replace("&Mobiles", "&Mobilesold")
                                    gateway = gateway + "&Mobiles=" + EmployeeContactNo
                                End If

                            ElseIf queries(i).Contains("mobiles") Then
                                If i = 0 Then
                                    gateway = gateway.Replace("?mobiles", "?mobilesold")
                                    gateway = gateway + "&mobiles=" + EmployeeContactNo
                                Else
                                    gateway = gateway.Replace("&mobiles", "&mobilesold")
                                    gateway = gateway + "&mobiles=" + EmployeeContactNo
                                End If

                            ElseIf queries(i).Contains("destinationaddr") Then
                                If i = 0 Then
                                    gateway = gateway.Replace("?destinationaddr", "?destinationaddrold")
                                    gateway = gateway + "&destinationaddr=" + EmployeeContactNo
                                Else
                                    gateway = gateway.Replace("&destinationaddr", "&destinationaddrold")
                                    gateway = gateway + "&destinationaddr=" + EmployeeContactNo
                                End If

                            ElseIf queries(i).Contains("destination") Then
                                If i = 0 Then
                                    gateway = gateway.Replace("?destination", "?destinationold")
                                    gateway = gateway + "&destination=" + EmployeeContactNo
                                Else
                                    gateway = gateway.Replace("&destination", "&destinationold")
                                    gateway = gateway + "&destination=" + EmployeeContactNo
                                End If

                            ElseIf queries(i).Contains("PhoneNumber") Then
                                If i = 0 Then
                                    gateway = gateway.Replace("?PhoneNumber", "?PhoneNumberold")
                                    gateway = gateway + "&PhoneNumber=" + EmployeeContactNo
                                Else
                                    gateway = gateway.Replace("&PhoneNumber", "&PhoneNumberold")
                                    gateway = gateway + "&PhoneNumber=" + EmployeeContactNo
                                End If

                            ElseIf queries(i).Contains("msisdn") Then
                                If i = 0 Then
                                    gateway = gateway.Replace("?msisdn", "?msisdnold")
                                    gateway = gateway + "&msisdn=" + EmployeeContactNo
                                Else
                                    gateway = gateway.Replace("&msisdn", "&msisdnold")
                                    gateway = gateway + "&msisdn=" + EmployeeContactNo
                                End If

                            ElseIf queries(i).Contains("mobile") Then
                                If i = 0 Then
                                    gateway = gateway.Replace("?mobile", "?mobileold")
                                    gateway = gateway + "&mobile=" + EmployeeContactNo
                                Else
                                    gateway = gateway.Replace("&mobile", "&mobileold")
                                    gateway = gateway + "&mobile=" + EmployeeContactNo
                                End If

                            ElseIf queries(i).Contains("Mobile") Then
                                If i = 0 Then
                                    gateway = gateway.Replace("?Mobile", "?Mobileold")
                                    gateway = gateway + "&Mobile=" + EmployeeContactNo
                                Else
                                    gateway = gateway.Replace("&Mobile", "&Mobileold")
                                    gateway = gateway + "&Mobile=" + EmployeeContactNo
                                End If

                            ElseIf queries(i).Contains("mob") Then
                                If i = 0 Then
                                    gateway = gateway.Replace("?mob", "?mobold")
                                    gateway = gateway + "&mob=" + EmployeeContactNo
                                Else
                                    gateway = gateway.Replace("&mob", "&mobold")
                                    gateway = gateway + "&mob=" + EmployeeContactNo
                                End If

                            ElseIf queries(i).Contains("Mob") Then
                                If i = 0 Then
                                    gateway = gateway.Replace("?Mob", "?Mobold")
                                    gateway = gateway + "&Mob=" + EmployeeContactNo
                                Else
                                    gateway = gateway.Replace("&Mob", "&Mobold")
                                    gateway = gateway + "&Mob=" + EmployeeContactNo
                                End If

                            ElseIf queries(i).Contains("ph=") Then
                                ' The test includes the equals sign, so a piece such as "phone=1"
                                ' does not match, though the rename itself searches for "?ph" or
                                ' "&ph".
                                If i = 0 Then
                                    gateway = gateway.Replace("?ph", "?phold")
                                    gateway = gateway + "&ph=" + EmployeeContactNo
                                Else
                                    gateway = gateway.Replace("&ph", "&phold")
                                    gateway = gateway + "&ph=" + EmployeeContactNo
                                End If

                            ElseIf queries(i).Contains("message") Then
                                ' Message-type parameters get the escaped SMS text appended
                                ' instead of the contact number.
                                If i = 0 Then
                                    gateway = gateway.Replace("?message", "?messageold")
                                    gateway = gateway + "&message=" + SMSTextFormat
                                Else
                                    gateway = gateway.Replace("&message", "&messageold")
                                    gateway = gateway + "&message=" + SMSTextFormat
                                End If

                            ElseIf queries(i).Contains("text=") Then
                                If i = 0 Then
                                    gateway = gateway.Replace("?text", "?textold")
                                    gateway = gateway + "&text=" + SMSTextFormat
                                Else
                                    gateway = gateway.Replace("&text", "&textold")
                                    gateway = gateway + "&text=" + SMSTextFormat
                                End If

                            ElseIf queries(i).Contains("Message") Then
                                If i = 0 Then
                                    gateway = gateway.Replace("?Message", "?Messageold")
                                    gateway = gateway + "&Message=" + SMSTextFormat
                                Else
                                    gateway = gateway.Replace("&Message", "&Messageold")
                                    gateway = gateway + "&Message=" + SMSTextFormat
                                End If
                            ElseIf queries(i).Contains("msg") And queries(i).Contains("msgtxt") = False Then
                                ' Pieces containing msgtxt are excluded here so they fall through
                                ' to the msgtxt branch below.
                                If i = 0 Then
                                    gateway = gateway.Replace("?msg", "?msgold")
                                    gateway = gateway + "&msg=" + SMSTextFormat
                                Else
                                    gateway = gateway.Replace("&msg", "&msgold")
                                    gateway = gateway + "&msg=" + SMSTextFormat
                                End If
                            ElseIf queries(i).Contains("msgtxt") Then
                                If i = 0 Then
                                    gateway = gateway.Replace("?msgtxt", "?msgtxtold")
                                    gateway = gateway + "&msgtxt=" + SMSTextFormat
                                Else
                                    gateway = gateway.Replace("&msgtxt", "&msgtxtold")
                                    gateway = gateway + "&msgtxt=" + SMSTextFormat
                                End If
                            ElseIf queries(i).Contains("text") Then
                                ' Pieces containing "text=" were caught earlier; this branch takes
                                ' those that contain "text" without a following equals sign.
                                If i = 0 Then
                                    gateway = gateway.Replace("?text", "?textold")
                                    gateway = gateway + "&text=" + SMSTextFormat
                                Else
                                    gateway = gateway.Replace("&text", "&textold")
                                    gateway = gateway + "&text=" + SMSTextFormat
                                End If
                            End If
                        Next
                    End If

                    ' ToLower lets HTTPS in any case match. The assignment replaces the
                    ' process-wide protocol setting with TLS 1.2 alone, and that setting stays for
                    ' later requests in the process.
                    If gateway.ToLower.Contains("https") Then
                        System.Net.ServicePointManager.Expect100Continue = True
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                    End If

                    Dim request As System.Net.WebRequest = System.Net.WebRequest.Create(gateway)
                    ' GetResponse throws a WebException for error statuses, so a rejected request
                    ' reaches the caller; a successful body is read but not examined.
                    Dim response As System.Net.HttpWebResponse = request.GetResponse()
                    Dim dataStream As System.IO.Stream = response.GetResponseStream()
                    Dim reader As New System.IO.StreamReader(dataStream)
                    Dim responseFromServer As String = reader.ReadToEnd
                    response.Close()
                    dataStream.Close()
                    reader.Close()
                End If
            End If
        Catch ex As Exception
            ' Throw without an argument keeps the original stack trace.
            Throw
        End Try


    End Sub
    ''' <summary>
    ''' Sends an absentee SMS for every absence row between FromDate and ToDate, then records the
    ''' run date. Failures end up in objError.Message instead of being thrown. Any failed send skips
    ''' the LastRunTime update.
    ''' </summary>
    Public Shared Sub SendAbsenteeSMS(ByRef objError As ErrorObj, ByRef objSMSAlertDetails As SMSDetails, ByVal sSource As String, ByVal sPreviousPage As String, ByVal FromDate As String, ByVal ToDate As String)
        Dim Index As Integer
        Dim Query As String
        Dim objOleDbConnection As OleDbConnection = Nothing
        Dim objOleDbCommand As OleDbCommand
        Dim objOleDbDataAdapter As OleDbDataAdapter
        Dim objDataSet As DataSet
        Dim strDateStringTransfer As String
        Dim strEmployeeCode As String
        Dim strEmployeeName As String
        Dim strContactNo As String
        Dim strSendError As String = ""
        ' Cleared up front so a caller sees an empty message on success.
        objError.Message = ""
        Try
            Call setupDB1(objOleDbConnection, sSource, sPreviousPage)
            objOleDbConnection.Open()
            objDataSet = New DataSet

            ' Joins logs to active, working employees with Absent greater than zero. The range
            ' runs from midnight of FromDate to 23:59:59 of ToDate, so the whole last day counts.
            ' Both strings must parse with CDate, or the Catch reports the conversion error.
            Query = "Select * from AttendanceLogs,Employees " & _
            " where AttendanceLogs.EmployeeId=Employees.EmployeeId and Employees.RecordStatus=1 and Employees.status='Working' and Absent > 0 and  " & _
            " AttendanceDate >= #" & CDate(FromDate).ToString("yyyy-MM-dd") & " 00:00# and AttendanceDate <= #" & CDate(ToDate).ToString("yyyy-MM-dd") & " 23:59:59#  "
            objOleDbCommand = New OleDbCommand
            objOleDbCommand.Connection = objOleDbConnection
            objOleDbCommand.CommandText = RefineQueryForWeb(Query, objOleDbConnection)
            objOleDbCommand.CommandType = CommandType.Text
            objOleDbDataAdapter = New OleDbDataAdapter
            objOleDbDataAdapter.SelectCommand = objOleDbCommand
            objOleDbDataAdapter.Fill(objDataSet)
            objOleDbCommand.Dispose()
            objOleDbDataAdapter.Dispose()
            ' Sends one message per absence row, so an employee absent on three days of the range
            ' gets three messages; rows with an empty ContactNo are skipped inside
            ' SMSALertForAbsentees.
            For Index = 0 To (objDataSet.Tables(0).Rows.Count - 1)
                strEmployeeCode = objDataSet.Tables(0).Rows(Index).Item("EmployeeCode").ToString
                strEmployeeName = objDataSet.Tables(0).Rows(Index).Item("EmployeeName").ToString
                strContactNo = objDataSet.Tables(0).Rows(Index).Item("ContactNo").ToString
                ' Going through a yyyy-MM-dd string drops the time of day before the date reaches
                ' the alert text.
                strDateStringTransfer = CDate((objDataSet.Tables(0).Rows(Index).Item("AttendanceDate").ToString)).ToString("yyyy-MM-dd")
                ' A failed send does not stop the loop. Only the most recent error message is
                ' kept, and it is thrown once every row has been tried.
                Try
                    Call SMSALertForAbsentees(objSMSAlertDetails, strContactNo, strEmployeeCode, strEmployeeName, CDate(strDateStringTransfer))
                Catch ex As Exception
                    strSendError = ex.Message
                End Try
            Next
            If strSendError <> "" Then Throw New Exception(strSendError)

            objOleDbCommand = New OleDbCommand
            objOleDbCommand.Connection = objOleDbConnection
            ' Stores the date only, so several runs on one day leave the same value; every
            ' SMSSettings row is updated.
            objOleDbCommand.CommandText = RefineQueryForWeb("Update SMSSettings set LastRunTime='" & Now.ToString("yyyy-MM-dd") & "'", objOleDbConnection)
            objOleDbCommand.CommandType = CommandType.Text
            objOleDbCommand.ExecuteNonQuery()
            objOleDbCommand.Dispose()
            ' Settings are reloaded into a new SMSDetails that is not handed back. objError is
            ' passed, so whatever GetSMSDetails writes there reaches the caller. Exceptions from
            ' the reload are ignored.
            Try
                Dim objErrorDuplicate As New ErrorObj
                Dim objSMSDetailsDuplicate As New SMSDetails
                Call GetSMSDetails(objError, objSMSDetailsDuplicate, sSource, sPreviousPage)
            Catch ex As Exception

            End Try

        Catch ex As Exception
            ' Replaces the caller's error object with a new one that carries the message.
            objError = New ErrorObj
            objError.Message = ex.Message
        Finally
            If objOleDbConnection.State <> ConnectionState.Closed Then
                objOleDbConnection.Close()
            End If
            objOleDbConnection.Dispose()
            objOleDbConnection = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds attendance for every active, working employee over FromDate to ToDate. It loads
    ''' their ids, deletes the range's existing logs, then recalculates each employee. Every
    ''' exception is swallowed, so the caller gets no signal of failure.
    ''' </summary>
    Public Shared Sub CalculateAttendanceProcess(ByVal FromDate As Date, ByVal ToDate As Date, ByVal FilterExpression As String, ByVal sSource As String, ByVal sPreviousPage As String)
        Dim objOleDbConnection As OleDbConnection = Nothing
        Try
            Call setupDB1(objOleDbConnection, sSource, sPreviousPage)
            objOleDbConnection.Open()
            Dim objOleDbCommand As OleDbCommand
            Dim objOleDbDataAdapter As OleDbDataAdapter
            Dim objDataSet As New DataSet
            Dim Query As String
            Dim Counter As Integer = 0
            Dim ResultDataset As DataSet = Nothing
            Dim objError As ErrorObj

            Query = "select EmployeeId from Employees " & _
            " where RecordStatus=1 and status='Working' "
            objOleDbCommand = New OleDbCommand
            objOleDbCommand.Connection = objOleDbConnection
            objOleDbCommand.CommandText = RefineQueryForWeb(Query, objOleDbConnection)
            objOleDbCommand.CommandType = CommandType.Text
            objOleDbDataAdapter = New OleDbDataAdapter
            objOleDbDataAdapter.SelectCommand = objOleDbCommand
            objOleDbDataAdapter.Fill(objDataSet)
            objOleDbCommand.Dispose()
            objOleDbDataAdapter.Dispose()
            Dim Employees As Integer = 0
            ' FilterExpression is cleared before use, so the deletion always covers every working
            ' employee whatever the caller passed.
            FilterExpression = ""

            objError = New ErrorObj
            ' Existing logs go first so recalculation starts from an empty range. A delete failure
            ' ends the sub before any calculation; the Finally still closes the connection.
            DeleteAttendanceLogByFilter(FilterExpression, FromDate, ToDate, objError, sSource, sPreviousPage)
            If objError.Message <> "" Then
                Exit Sub
            End If

            ' One calculation connection is opened once, reused for every employee and closed
            ' after the loop.
            Dim objOleDbConnectionCalcAttendance As OleDbConnection = CalculateAttendenceManagement.OpenCalculateEmployeeAttendanceConnection()
            Dim Index As Integer = 0
            For Index = 0 To objDataSet.Tables(0).Rows.Count - 1
                Dim objErrorString As String = ""
                ' Reset before each employee so no count carries over from the previous one.
                ContinousLateCount = 0
                ' An error string returned for one employee does not stop the loop; the next
                ' employee is still processed.
                objErrorString = CalculateAttendenceManagement.CalculateEmployeeAttendance(objDataSet.Tables(0).Rows(Index).Item("EmployeeId").ToString, FromDate, ToDate, ResultDataset, "EmployeeId>0", objOleDbConnectionCalcAttendance, True, False)

                If objErrorString <> "" Then


                End If
            Next

            CalculateAttendenceManagement.CloseCalculateEmployeeAttendanceConnection(objOleDbConnectionCalcAttendance)

        Catch ex As Exception

        Finally
            If objOleDbConnection.State <> ConnectionState.Closed Then
                objOleDbConnection.Close()
            End If
            objOleDbConnection.Dispose()
            objOleDbConnection = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Deletes attendance logs of active, working employees whose AttendanceDate lies between the
    ''' two dates. Errors are written to objError.Message, so the caller must pass an existing
    ''' ErrorObj.
    ''' </summary>
    Public Shared Sub DeleteAttendanceLogByFilter(ByVal FilterExperession As String, ByVal FromDate As Date, ByVal ToDate As Date, ByRef objError As ErrorObj, ByVal sSource As String, ByVal sPreviousPage As String)
        Dim objOleDbConnection As OleDbConnection = Nothing
        Dim objOleDbCommand As OleDbCommand
        Dim Query As String = ""
        Try
            Call setupDB1(objOleDbConnection, sSource, sPreviousPage)
            objOleDbConnection.Open()
            Query = ""
            Query = "select EmployeeId from Employees " & _
            " where RecordStatus=1 and status='Working'"
            ' The filter is added verbatim as an extra AND condition; an empty string adds
            ' nothing.
            If FilterExperession <> "" Then
                Query = Query & " and " & FilterExperession
            End If

            objOleDbCommand = New OleDbCommand
            objOleDbCommand.Connection = objOleDbConnection
            ' The dates go into # delimiters as yyyy-MM-dd with no time part.
            objOleDbCommand.CommandText = RefineQueryForWeb("Delete  from AttendanceLogs where  EmployeeId in (" & Query & ") and AttendanceDate >= #" & FromDate.ToString("yyyy-MM-dd") & "# and AttendanceDate <= #" & ToDate.ToString("yyyy-MM-dd") & "# ", objOleDbConnection)
            objOleDbCommand.CommandType = CommandType.Text
            objOleDbCommand.ExecuteNonQuery()

        Catch ex As Exception
            objError.Message = ex.Message

        Finally
            If objOleDbConnection.State <> ConnectionState.Closed Then
                objOleDbConnection.Close()
            End If
            objOleDbConnection.Dispose()
            objOleDbConnection = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Fills the caller's table through a fresh adapter on the caller's connection. CommandTimeout
    ''' 0 removes the time limit, so long queries are not cut off. Fill opens a closed connection
    ''' and closes it again afterwards.
    ''' </summary>
    Private Shared Sub MyTableFillData(ByVal objOleDbCommand As OleDbCommand, ByVal objOleDbConnection As OleDbConnection, ByRef objDataTable As DataTable)
        objOleDbCommand.CommandText = RefineQueryForWeb(objOleDbCommand.CommandText, objOleDbConnection)
        objOleDbCommand.Connection = objOleDbConnection
        objOleDbCommand.CommandTimeout = 0
        Dim objOleDbDataAdapter As New OleDbDataAdapter
        objOleDbDataAdapter.SelectCommand = objOleDbCommand
        objOleDbDataAdapter.Fill(objDataTable)
    End Sub

    ''' <summary>
    ''' Links an employee to a device in DeviceUsers unless that pair already exists. When DeviceId
    ''' is numeric it also records the device and enrolment time on the employee. objError is
    ''' replaced with a fresh object at the start, and main failures are reported in its Message.
    ''' </summary>
    Public Shared Sub InsertToDeviceUsers(ByVal sSource As String, ByVal DeviceId As String, ByVal EmployeeId As Integer, ByVal GroupId As String, ByRef objError As ErrorObj, ByVal sPreviousPage As String)
        objError = New ErrorObj
        objError.Message = ""
        Dim objOleDbConnection As OleDbConnection = Nothing
        Dim objOleDbCommand As OleDbCommand
        Dim objOleDbDataReader As OleDbDataReader
        Try
            Call setupDB1(objOleDbConnection, sSource, sPreviousPage)
            objOleDbConnection.Open()
            objOleDbCommand = New OleDbCommand("Select * From DeviceUsers Where DeviceId='" & Replace(Trim(DeviceId), "'", "''") & "'  and EmployeeId='" & Trim(EmployeeId) & "'", objOleDbConnection)
            objOleDbCommand.CommandType = CommandType.Text
            objOleDbCommand.Connection = objOleDbConnection
            objOleDbCommand.CommandText = RefineQueryForWeb(objOleDbCommand.CommandText, objOleDbConnection)
            objOleDbDataReader = objOleDbCommand.ExecuteReader
            Dim Present As Boolean = False
            ' One row is enough to prove the pair exists. The reader is closed before further
            ' commands because an OleDb connection allows only one open reader.
            If objOleDbDataReader.Read Then
                Present = True
            End If
            objOleDbDataReader.Close()

            If Present = False Then
                ' DeviceId and GroupId are trimmed with single quotes doubled; EmployeeId is
                ' written as quoted text.
                Dim Query As String = "Insert into DeviceUsers(DeviceId,EmployeeId,GroupId) values('" & Replace(Trim(DeviceId), "'", "''") & "','" & Trim(EmployeeId) & "','" & Replace(Trim(GroupId), "'", "''") & "')"
                Dim objOledbCommandUpdate As New OleDbCommand
                objOledbCommandUpdate.Connection = objOleDbConnection
                objOledbCommandUpdate.CommandText = RefineQueryForWeb(Query, objOleDbConnection)
                objOledbCommandUpdate.ExecuteNonQuery()
                objOledbCommandUpdate.Dispose()
            End If
            Try
                ' Employees.DeviceId is written unquoted, so only numeric ids are used. A failure
                ' here is ignored and the DeviceUsers insert stays in place.
                If IsNumeric(Trim(DeviceId)) Then
                    Dim Query As String = "Update Employees set DeviceId=" & Trim(DeviceId) & ",EnrolledDate='" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "' where EmployeeId=" & Trim(EmployeeId) & ""
                    Dim objOledbCommandUpdate As New OleDbCommand
                    objOledbCommandUpdate.Connection = objOleDbConnection
                    objOledbCommandUpdate.CommandText = RefineQueryForWeb(Query, objOleDbConnection)
                    objOledbCommandUpdate.ExecuteNonQuery()
                    objOledbCommandUpdate.Dispose()
                End If
            Catch ex As Exception

            End Try

            objOleDbCommand.Dispose()
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            If objOleDbConnection.State <> ConnectionState.Closed Then
                objOleDbConnection.Close()
            End If
            objOleDbConnection.Dispose()
            objOleDbConnection = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Derives a 13-character code from a serial number by summing its ASCII bytes, reversing the
    ''' sum's digits and writing them into every second slot from the template's second-last
    ''' character backward. For "AB": 65+66=131, reversed "131", written at indexes 11, 9 and 7,
    ''' giving "1020304153617". A sum longer than six digits reaches index -1 and throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public Shared Sub GetActualDeviceActivationCode(ByVal SerialNumber As String, ByRef ActualDeviceActivationCode As String)
        ' The ByRef string doubles as the accumulator. It starts as "0", CInt turns it back into a
        ' number on each pass, and the sum is stored as decimal text.
        ActualDeviceActivationCode = 0
        Dim SerialNumberByte() As Byte = System.Text.Encoding.ASCII.GetBytes(SerialNumber)
        Dim ByteCharacter As Byte
        For Each ByteCharacter In SerialNumberByte
            ActualDeviceActivationCode = CInt(ActualDeviceActivationCode) + ByteCharacter
        Next
        Dim StringArray() As Char = {"1"c, "0"c, "2"c, "0"c, "3"c, "0"c, "4"c, "0"c, "5"c, "0"c, "6"c, "0"c, "7"c}

        Dim SerialNumberReverce As String
        SerialNumberReverce = StrReverse(ActualDeviceActivationCode)
        Dim Index1 As Integer
        Dim NextIndex As Integer = 2
        Dim c As Char

        ' With NextIndex stepping by two, digits land at indexes 11, 9, 7 and so on, and the even
        ' indexes keep their template characters.
        For Index1 = 0 To SerialNumberReverce.Length - 1
            c = SerialNumberReverce(Index1)
            StringArray(StringArray.Length - NextIndex) = CChar(c.ToString)
            NextIndex = NextIndex + 2
        Next
        ' Converting the char array to a string yields the 13-character code.
        ActualDeviceActivationCode = StringArray

    End Sub

    ''' <summary>
    ''' Writes Status into column C3 of the Devices rows matching the serial, with quotes doubled. A
    ''' serial with no match changes nothing, and errors are swallowed, so the caller cannot tell
    ''' whether the update happened.
    ''' </summary>
    Public Shared Sub UpdateDeviceValidActivationStaus(ByVal SerialNumber As String, ByVal Status As String, ByVal sSource As String, ByVal sPreviousPage As String)

        Dim objOleDbConnection As OleDbConnection = Nothing
        Dim objOleDbCommand As OleDbCommand
        Try
            Call setupDB1(objOleDbConnection, sSource, sPreviousPage)
            objOleDbConnection.Open()
            objOleDbCommand = New OleDbCommand
            objOleDbCommand.CommandType = CommandType.Text
            objOleDbCommand.Connection = objOleDbConnection
            objOleDbCommand.CommandText = "Update Devices set C3='" & Replace(Status, "'", "''") & "' where SerialNumber= '" & Replace(SerialNumber, "'", "''") & "'"
            objOleDbCommand.CommandText = RefineQueryForWeb(objOleDbCommand.CommandText, objOleDbConnection)
            objOleDbCommand.ExecuteNonQuery()
            objOleDbCommand.Dispose()

        Catch ex As Exception

        Finally
            If objOleDbConnection.State <> ConnectionState.Closed Then
                objOleDbConnection.Close()
            End If
            objOleDbConnection.Dispose()
            objOleDbConnection = Nothing
        End Try
    End Sub

End Class
End Namespace
