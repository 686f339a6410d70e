' Builds one attendance record's punch list for a time window from the dataset's LogRecords table.
' Rows are copied into a display list, then filtered into accepted punches with in/out directions.
' Trailing in punches are then resolved, and worked minutes are added to the record's Duration.
' GetPunchRecords reads the category's ForMissedPunch and ConsiderFirstLastPunch flags and the
' shift end time. It writes LogRecords, PunchRecords, InTime, OutTime, IsMissedOutPunch and the
' last-punch fields of the passed AttendenceLogs object. Directions decided for accepted punches
' are copied onto the display list before the PunchRecords text is built.
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data.Transaction
Imports eTimeTrackLiteLibrary.Transfer

Namespace Manage
Partial Public Class CalculateAttendenceManagement

#Region "Fill Punch Records"

    ''' <summary>
    ''' Fill attendance log from logs
    ''' </summary>
    ''' <param name="LocalDataset">Local Dataset for reference</param>
    ''' <param name="objAttendanceLog">Attendance log object refference</param>
    ''' <param name="begintime">Begin time for punch logs</param>
    ''' <param name="Endtime">End time for punch logs</param>
    ''' <param name="MinDiffBetweenTwoPunch">Minimum difference between two consucetive punches time</param>
    ''' <param name="objCategory">Category for calculate working hours</param>
    ''' <param name="objShift">Shift that assign to employee for current duration</param>
    ''' <remarks></remarks>
    Private Shared Sub GetPunchRecords(ByRef LocalDataset As DataSet, ByRef objAttendanceLog As AttendenceLogs, ByVal begintime As Date, ByVal Endtime As Date, ByVal MinDiffBetweenTwoPunch As Integer, ByVal objCategory As Category, ByVal objShift As Shift)
        Dim sqlstr As String = ""
        objAttendanceLog.LogRecords = New ArrayList
        Dim flag As Boolean
        Dim lastdirection As String = "out" 'Set the previous direction to out so that first punch is always take as in
        Dim PunchCount As Integer
        Dim DiffBetweenTwoPunch = MinDiffBetweenTwoPunch
        Dim LastLogtime As Date = CDate("1900-01-01")

        Dim Ri As Integer = 0
        Dim currectdirection As Boolean
        Dim physicallogs As ArrayList
        physicallogs = New ArrayList
        Dim ltlogs As DataTable = LocalDataset.Tables("LogRecords")
        Dim Draw() As DataRow
        ' The bounds are formatted to the minute, so seconds in begintime and Endtime are dropped
        ' from the filter, and both ends are inclusive.
        Draw = ltlogs.Select(" logDate >=#" & begintime.ToString("yyyy-MM-dd HH:mm") & "# and logDate <= #" & Endtime.ToString("yyyy-MM-dd HH:mm") & "#")
        Dim logtime As logs
        While Ri < Draw.Count
            ' A null Direction is replaced in the DataRow itself, which changes the shared
            ' dataset. This lets the CStr reads and the "out" comparison in the next loop work on
            ' strings.
            If IsDBNull(Draw(Ri)("Direction")) Then Draw(Ri)("Direction") = "" ' If Direction is null then assign an empty direction
            logtime = New Data.Master.logs
            logtime.LogDate = CDate(Draw(Ri)("Logdate"))
            logtime.DeviceId = CInt(Draw(Ri)("DeviceId"))
            logtime.Direction = CStr(Draw(Ri)("Direction"))
            logtime.DeviceSName = CStr(Draw(Ri)("DeviceSName"))
            If Ri <= 250 Then
                objAttendanceLog.PunchRecords &= logtime.LogDate.ToString("HH:mm") & ":" & logtime.Direction & "(" & logtime.DeviceSName & "),"
            End If
            physicallogs.Add(logtime)
            ' These are overwritten on every row, so after the loop they hold the last selected
            ' row's time and device. An added shift-end punch below can replace them.
            objAttendanceLog.LastLogRecord = CDate(Draw(Ri)("Logdate"))
            objAttendanceLog.LastLogRecordDevice = CStr(Draw(Ri)("DeviceSName"))
            Ri = Ri + 1
        End While

        Dim log As logs
        Dim j As Integer = 0
        ' Resetting to 1900 makes the gap test pass for the first row considered.
        LastLogtime = CDate("1900-01-01")

        While j < Draw.Count

            ' A first selected row stored as "out" is skipped entirely; later rows are always
            ' checked.
            If Not (j = 0 And Draw(j)("Direction") = "out") Then
                ' The gap is measured from the last accepted punch, not the last row. With
                ' MinDiffBetweenTwoPunch 5, punches at 09:00, 09:03 and 09:07 keep 09:00 and
                ' 09:07, because 09:03 is 180 seconds away, not above 300.
                If Math.Abs(DateDiff(DateInterval.Second, LastLogtime, CDate(Draw(j)("Logdate")))) > DiffBetweenTwoPunch * 60 Then ' If Last punch time-diff is greater than minimum punch time then change the direction in current punch
                    log = New Data.Master.logs
                    log.LogDate = CDate(Draw(j)("Logdate"))
                    log.DeviceId = CInt(Draw(j)("DeviceId"))
                    log.Direction = CStr(Draw(j)("Direction"))
                    log.DeviceSName = CStr(Draw(j)("DeviceSName"))
                    LastLogtime = CDate(Draw(j)("Logdate"))
                    ' Only blank directions are inferred, by flipping the previous accepted
                    ' direction; explicit directions are kept as read.
                    If Trim(log.Direction) = "" Then
                        If lastdirection = "in" Then
                            log.Direction = "out"
                        Else
                            log.Direction = "in"
                        End If
                    End If
                    lastdirection = log.Direction
                    objAttendanceLog.LogRecords.Add(log)
                    ' The decided direction is copied to the display entry with the same device
                    ' and time, so PunchRecords shows it. Rejected punches keep their stored
                    ' direction.
                    For i As Integer = 0 To physicallogs.Count - 1
                        If (physicallogs(i).DeviceId = log.DeviceId) And CDate(physicallogs(i).LogDate) = log.LogDate Then
                            physicallogs(i).Direction = log.Direction
                        End If
                    Next
                End If
            End If
            j = j + 1
        End While
        PunchCount = 0
        ' PunchRecords is rebuilt from the display list with at most 251 entries (indexes 0 to
        ' 250), each as "HH:mm:direction(device),".
        objAttendanceLog.PunchRecords = ""
        While physicallogs.Count > PunchCount
            If PunchCount > 250 Then Exit While
            objAttendanceLog.PunchRecords = objAttendanceLog.PunchRecords & CDate(physicallogs(PunchCount).LogDate).ToString("HH:mm") & ":" & physicallogs(PunchCount).Direction & "(" & physicallogs(PunchCount).DeviceSName & "),"
            PunchCount += 1
        End While
        flag = True
        ' When ForMissedPunch is set, trailing in punches are dropped or merged instead of being
        ' closed with an added out punch.
        currectdirection = CBool(objCategory.ForMissedPunch)
        If objAttendanceLog.LogRecords.Count > 0 Then
            ' InTime is taken before trailing punches are trimmed, and stays unset when nothing
            ' was accepted.
            objAttendanceLog.InTime = objAttendanceLog.LogRecords(0).LogDate
            objAttendanceLog.InDeviceId = objAttendanceLog.LogRecords(0).DeviceSName
        End If
        objAttendanceLog.IsMissedOutPunch = False
        ' The loop repeats while the last accepted punch is "in". Each pass either ends the loop,
        ' turns the last punch into "out", or removes the trailing in so the one before it is
        ' checked next.
        While flag And objAttendanceLog.LogRecords.Count > 0

            If CType(objAttendanceLog.LogRecords(objAttendanceLog.LogRecords.Count - 1), eTimeTrackLiteLibrary.Data.Master.logs).Direction = "in" Then
                objAttendanceLog.IsMissedOutPunch = True

                If Not currectdirection Then
                    Dim log1 As New eTimeTrackLiteLibrary.Data.Master.logs()
                    ' The added out is placed at shift end, or at the window end when the last in
                    ' is at or after shift end.
                    If CType(objAttendanceLog.LogRecords(objAttendanceLog.LogRecords.Count - 1), eTimeTrackLiteLibrary.Data.Master.logs).LogDate >= objShift.ShiftEndDateTime Then
                        log1.LogDate = Endtime
                    Else
                        log1.LogDate = objShift.ShiftEndDateTime
                    End If

                    ' With first/last punch rules and more than two punches, the second-to-last
                    ' punch is removed and the last becomes the out. For example, in 09:00, out
                    ' 13:00, in 14:00 becomes in 09:00, out 14:00.
                    If objCategory.ConsiderFirstLastPunch And objAttendanceLog.LogRecords.Count > 2 Then
                        objAttendanceLog.LogRecords.RemoveAt(objAttendanceLog.LogRecords.Count - 2)
                        CType(objAttendanceLog.LogRecords(objAttendanceLog.LogRecords.Count - 1), eTimeTrackLiteLibrary.Data.Master.logs).Direction = "out"
                        objAttendanceLog.IsMissedOutPunch = False
                    Else
                        log1.Direction = "out"
                        log1.DeviceSName = "SE"
                        objAttendanceLog.LastLogRecord = log1.LogDate
                        objAttendanceLog.LastLogRecordDevice = log1.DeviceSName
                        ' Only this branch adds the synthetic out. It goes into both LogRecords
                        ' and PunchRecords, ends the loop, and leaves IsMissedOutPunch True.
                        objAttendanceLog.LogRecords.Add(log1)
                        objAttendanceLog.PunchRecords &= log1.LogDate.ToString("HH:mm") & ":" & log1.Direction & "(SE),"
                        flag = False
                    End If
                Else
                    If objCategory.ConsiderFirstLastPunch And objAttendanceLog.LogRecords.Count > 2 Then
                        objAttendanceLog.LogRecords.RemoveAt(objAttendanceLog.LogRecords.Count - 2)
                        CType(objAttendanceLog.LogRecords(objAttendanceLog.LogRecords.Count - 1), eTimeTrackLiteLibrary.Data.Master.logs).Direction = "out"
                        objAttendanceLog.IsMissedOutPunch = False
                    Else
                        ' Dropping the trailing in leaves IsMissedOutPunch True, and can empty the
                        ' list when every remaining punch is in.
                        objAttendanceLog.LogRecords.RemoveAt(objAttendanceLog.LogRecords.Count - 1)
                    End If
                End If
            Else
                flag = False
            End If
        End While
        If objAttendanceLog.LogRecords.Count > 0 Then
            ' OutTime is the last punch after trimming, which may be the added shift-end punch.
            objAttendanceLog.OutTime = objAttendanceLog.LogRecords(objAttendanceLog.LogRecords.Count - 1).LogDate
            objAttendanceLog.OutDeviceId = objAttendanceLog.LogRecords(objAttendanceLog.LogRecords.Count - 1).DeviceSName
            objAttendanceLog.lastPunch = objAttendanceLog.OutTime
        End If
        Dim duration As Integer
        ' Minutes are added to whatever Duration the record already held on entry.
        duration = objAttendanceLog.Duration
        If objAttendanceLog.LogRecords.Count > 0 Then
            If objCategory.ConsiderFirstLastPunch Then
                ' Each time is round-tripped through a yyyy-MM-dd HH:mm string, which drops
                ' seconds, so 09:00:50 to 17:30:10 counts 510 minutes.
                duration = duration + Math.Abs(DateDiff(DateInterval.Minute, CDate(CType(objAttendanceLog.LogRecords.Item(0), eTimeTrackLiteLibrary.Data.Master.logs).LogDate.ToString("yyyy-MM-dd HH:mm")), CDate(CType(objAttendanceLog.LogRecords.Item(objAttendanceLog.LogRecords.Count - 1), eTimeTrackLiteLibrary.Data.Master.logs).LogDate.ToString("yyyy-MM-dd HH:mm"))))
            Else
                Dim k, l As Integer

                k = 0
                ' Each in is paired with the last out of the following run of outs, skipping any
                ' repeated ins between them. For example, in 09:00, in 09:10, out 12:00, out
                ' 12:05, in 13:00, out 17:00 adds 185 and then 240 minutes.
                While k < objAttendanceLog.LogRecords.Count
                    If objAttendanceLog.LogRecords.Item(k).direction = "in" Then
                        l = k + 1
                        While l < objAttendanceLog.LogRecords.Count - 1
                            If objAttendanceLog.LogRecords.Item(l).direction <> "in" Then Exit While
                            l = l + 1
                        End While
                        ' On reaching a punch that is not out, l steps back to the last out of the
                        ' run. If the scan reaches the final index, l stays there.
                        While l < objAttendanceLog.LogRecords.Count - 1
                            If objAttendanceLog.LogRecords.Item(l).direction <> "out" Then
                                l = l - 1
                                Exit While
                            End If
                            l = l + 1
                        End While
                        ' This happens only when k is the last index, so l is pulled back to k and
                        ' the pair adds zero minutes.
                        If l = objAttendanceLog.LogRecords.Count Then
                            l = l - 1
                        End If
                        duration = duration + Math.Abs(DateDiff(DateInterval.Minute, CDate(CType(objAttendanceLog.LogRecords.Item(k), eTimeTrackLiteLibrary.Data.Master.logs).LogDate.ToString("yyyy-MM-dd HH:mm")), CDate(CType(objAttendanceLog.LogRecords.Item(l), eTimeTrackLiteLibrary.Data.Master.logs).LogDate.ToString("yyyy-MM-dd HH:mm"))))
                        ' Resuming from l skips the punches already covered by this pair.
                        k = l
                    End If
                    k += 1
                End While
            End If
        End If
        objAttendanceLog.Duration = duration
    End Sub

#End Region


End Class
End Namespace
