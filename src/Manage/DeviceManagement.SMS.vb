Namespace Manage
    Partial Public Class DeviceManagement
        Inherits DatabaseConnection
        ''' <summary>
        ''' Sends the punch SMS of one stored punch to the employee's number, with the SMS settings
        ''' (read on a connection of its own, so the caller's shared connection is left alone).
        ''' Nothing is sent without a number, with SMS off, for a later punch of the day when only
        ''' the day's single punch is alerted, or for a punch older than NewPunchTimeDifference
        ''' hours. The text format's placeholders are filled and the gateway URL is built and
        ''' requested as for the absentee SMS. Errors are swallowed: a punch is stored either way.
        ''' </summary>
        Public Shared Sub SMSALert(ByVal EmployeeContactNo As String, ByVal EmployeeCode As String, ByVal EmployeeName As String, ByVal objDeviceLogs As Data.Master.DeviceLogs, ByVal IsAttendanceExistForDay As Boolean, ByVal AttDirection As String)
            If EmployeeContactNo = "" Then Exit Sub
            Try
                Dim objSMSDetails As New Data.Master.SMSDetails
                Dim objError As New ErrorObj
                ServiceManagement.GetSMSDetails(objError, objSMSDetails, "", "")
                If objError.Message <> "" Or objSMSDetails.SMSLoaded = False Or objSMSDetails.SMSEnable = False Then Exit Sub
                If objSMSDetails.SMSForSinglePunch And IsAttendanceExistForDay Then Exit Sub

                Dim datLogDate As Date = CDate(objDeviceLogs.LogDateInString)
                If objSMSDetails.NewLogDiffTimeinHr > 0 Then
                    If Math.Abs(DateDiff(DateInterval.Minute, datLogDate, Now)) > objSMSDetails.NewLogDiffTimeinHr * 60 Then Exit Sub
                End If

                Dim strSMSFormat As String = objSMSDetails.SMSTextFormat
                strSMSFormat = strSMSFormat.Replace("<<<LogTime>>>", datLogDate.ToString("HH:mm"))
                strSMSFormat = strSMSFormat.Replace("<<<Direction>>>", AttDirection)

                ' The absentee sender fills the code, name and date and sends the gateway request.
                Dim objSMSAlertDetails As New Data.Master.SMSDetails
                objSMSAlertDetails.SMSURL = objSMSDetails.SMSURL
                objSMSAlertDetails.AbsentTextFormat = strSMSFormat
                objSMSAlertDetails.SMSForAbsentees = True
                SMSManagement.SMSALertForAbsentees(objSMSAlertDetails, EmployeeContactNo, EmployeeCode, EmployeeName, datLogDate)
            Catch ex As Exception
            End Try
        End Sub
    End Class
End Namespace
