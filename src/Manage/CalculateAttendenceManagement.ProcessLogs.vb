' ProcessAttendanceLogs works out one employee's attendance for one day by changing the ByRef
' AttendenceLogs object in place. It loads the category rules and copies the absent-marking flags
' onto the log. If the day has a first punch, it loads the shift, sets the punch window, reads the
' punches and works out the period status, then break adjustment and overtime. After that it sets
' the status, applies the half-day late or early rules, moves holiday or weekly-off duration into
' overtime and works out LossOfHours from the shift length. ObjCategory and ObjShift are shared by
' the helpers and changed between calls, so the order of steps matters.
Imports System.Data.SqlClient
Imports System.Web.HttpServerUtility
Imports eTimeTrackLiteLibrary.DataBase
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Common.CommonManage
Imports CalculateHoursNameSpace.Hours
Imports System.Data.SqlClient.SqlDataAdapter


Namespace Manage
    Partial Public Class CalculateAttendenceManagement

        ' Process Attendance Logs - Step 4 ( For Actual Log - Daily Attendance )
        Public Shared Sub ProcessAttendanceLogs(ByRef ObjAttendanceLog As eTimeTrackLiteLibrary.Data.Master.AttendenceLogs, ByVal GlobalDataSet As DataSet, ByVal LocalDataset As DataSet)

            ' BeginTime and EndTime set the window of punches that GetPunchRecords reads. They are
            ' passed to GetDayBeginAndEndTime first, and EndTime can be replaced afterwards from
            ' the shift end.
            Dim BeginTime As Date
            Dim EndTime As Date
            Dim ValidTimePunch As Integer


            ' Declare Instances ( Category and Shift Class

            Dim ObjCategory As New eTimeTrackLiteLibrary.Data.Master.Category
            Dim ObjShift As New eTimeTrackLiteLibrary.Data.Master.Shift
            ' SQLPart collects a timestamped begin/end line around each helper call, giving a
            ' timing trace in HH:mm:ss.fff.
            Dim SQLPart As String

            ' ++++++++++++++++++++++++++ Update Load Shift based on Fetched Login Id from Final Daily Attendance
            ObjShift.ShiftId = ObjAttendanceLog.ShiftId
            SQLPart = SQLPart + vbNewLine + "LoadCategoryDetails Begin: " & Now.ToString("HH:mm:ss.fff")
            ' The category must be loaded before the flexy override and the flag copying below,
            ' because both read from ObjCategory.
            LoadCategoryDetails(LocalDataset, ObjCategory)
            SQLPart = SQLPart + vbNewLine + "LoadCategoryDetails End: " & Now.ToString("HH:mm:ss.fff")
            ' Flexy shift: overtime is total duration minus shift hours
            Try
                ' The formula change is made on ObjCategory itself, so CalculateOT later sees it.
                ' Categories whose formula is "OT Not Applicable" keep it.
                If Not ObjCategory.OvertimeFormula = "OT Not Applicable" Then
                    If ObjAttendanceLog.IsFlexyShift = 1 Then
                        ObjCategory.OvertimeFormula = "Total Duration - Shift Hours"

                    End If

                End If
            Catch ex As Exception

            End Try
            ' These rules are copied onto the log so the later status logic can read them from the
            ' log alone.
            ObjAttendanceLog.IsMarkAsAbsentIfBothPreAndSuffixDayAbsent = ObjCategory.MarkWOandHAsBothDayAbsent
            ObjAttendanceLog.MarkWOandHAsAbsent = ObjCategory.MarkWOandHAsAbsent

            ObjAttendanceLog.MarkAsAbsentForContiousdays = ObjCategory.MarkAsAbsentForLate
            ' This can only clear IsPreDayMarkAsAbsent. When the category allows the rule, the log
            ' keeps whatever value it already had.
            If Not CBool(ObjCategory.MarkWOandHAsPreDayAbsent) Then
                ObjAttendanceLog.IsPreDayMarkAsAbsent = False
            End If
            ' The continuous-late settings are copied only when that rule is on; otherwise the log
            ' keeps its existing values.
            If ObjCategory.MarkAsAbsentForLate Then
                ObjAttendanceLog.ContiousLateDays = ObjCategory.ContiousLateDay
                ObjAttendanceLog.AbsentDayType = ObjCategory.AbsentDayType
            End If

            Dim TempValidTimePunch As Integer

            ' A first punch of "1900-01-01" means there are no punches, so all punch processing is
            ' skipped and the log goes straight to CalculateStatus with Present unchanged.
            If ObjAttendanceLog.FirstPunch <> "1900-01-01" Then
                Try
                    ' Check for Shift Details ( Load Shift Details based on Shift id in Final Daily Attendance Records)
                    SQLPart = SQLPart + vbNewLine + "GetShiftDetails Begin: " & Now.ToString("HH:mm:ss.fff")
                    ' GetShiftDetails fills ObjShift from GlobalDataSet. If anything in this block
                    ' throws, the catch lets processing go on with whatever shift values were
                    ' already set.
                    GetShiftDetails(GlobalDataSet, ObjAttendanceLog, ObjShift)
                    SQLPart = SQLPart + vbNewLine + "GetShiftDetails End: " & Now.ToString("HH:mm:ss.fff")
                    ' -------------------------------- If Shift is Partial Day Then
                    If ObjShift.IsPartialDayApplicable Then
                        ' ---------------------------------- Assign Value to Half Day Calculation, Absent Calculation, Break Hours Deduction, Absent Mins and half Mins
                        If ObjAttendanceLog.AttendanceDate.DayOfWeek = ObjShift.PartialDay Then
                            ' On the shift's partial weekday, the half-day and absent thresholds
                            ' are replaced by the P-prefixed values and break deduction is turned
                            ' off. These changes stay on ObjCategory for CalculateOT,
                            ' CalculateStatus and the loss-of-hours step.
                            ObjCategory.CalculateHalfDay = ObjCategory.PCalculateHalfDay
                            ObjCategory.CalculateAbsentDay = ObjCategory.PCalculateAbsentDay
                            ObjCategory.DeductBreakHours = False
                            ObjCategory.AbsentDayMins = ObjCategory.PAbsentDayMins
                            ObjCategory.HalfDayMins = ObjCategory.PHalfDayMins
                            ' --------------------------------- Load Shift Begin Time based on Date.........
                            ObjShift.ShiftBeginDateTime = ObjAttendanceLog.AttendanceDate & " " & ObjShift.PartialDayBeginTime
                            ' If the partial day begins later than it ends, for example 22:00 to
                            ' 06:00, the end is placed on the next calendar day.
                            If ObjShift.PartialDayBeginTime > ObjShift.PartialDayEndTime Then
                                ObjShift.ShiftEndDateTime = DateAdd(DateInterval.Day, 1, ObjAttendanceLog.AttendanceDate) & " " & ObjShift.PartialDayEndTime
                            Else
                                ObjShift.ShiftEndDateTime = ObjAttendanceLog.AttendanceDate & " " & ObjShift.PartialDayEndTime
                            End If
                        End If


                    End If
                Catch ex As Exception
                    ValidTimePunch = 0
                End Try

                ' Any day with a first punch starts as fully present. CalculateStatus and the
                ' half-day rules may lower this later.
                ObjAttendanceLog.Present = 1

                ' ---------------------------------- Adding Punch Begin Duration and punch end Duration

                ' --------------------------------------- Load Begin and End Time for the Same day
                Dim PunchBeginDurationTime As Integer

                ' A nonzero punch begin duration on the shift takes priority; zero falls back to
                ' the global value in row 0 of MasterSettings.
                If ObjShift.PunchBeginDuration <> 0 Then
                    PunchBeginDurationTime = ObjShift.PunchBeginDuration
                Else
                    PunchBeginDurationTime = GlobalDataSet.Tables("MasterSettings").Rows(0).Item("PunchBeginDuration")
                End If

                SQLPart = SQLPart + vbNewLine + "GetDayBeginAndEndTime Begin: " & Now.ToString("HH:mm:ss.fff")
                GetDayBeginAndEndTime(GlobalDataSet, LocalDataset, ObjAttendanceLog, BeginTime, EndTime, PunchBeginDurationTime, ObjShift)
                SQLPart = SQLPart + vbNewLine + "GetDayBeginAndEndTime End: " & Now.ToString("HH:mm:ss.fff")

                ' Adding End Duration
                If ObjShift.punchEndDuration <> 0 Then
                    ' A nonzero punchEndDuration replaces the end of the window with the shift end
                    ' plus that many minutes. For example, a shift ending at 18:00 with 120 gives
                    ' 20:00.
                    EndTime = DateAdd(DateInterval.Minute, CInt(ObjShift.punchEndDuration), ObjShift.ShiftEndDateTime)
                End If

                ' This is read outside any Try, so a MasterSettings table with no rows throws
                ' straight out of this method.
                TempValidTimePunch = GlobalDataSet.Tables("MasterSettings").Rows(0).Item("MinDiffBetweenTwoPunch")

                ' -------------------------------------- Get Punch Records of the Employee
                GetPunchRecords(LocalDataset, ObjAttendanceLog, BeginTime, EndTime, TempValidTimePunch, ObjCategory, ObjShift)

                ' --------------------------------------------- Calculate Period Status
                CalcultatePeriodStatus(ObjAttendanceLog, ObjShift, ObjCategory)

                ' Break adjustment and overtime run only when punches were loaded and the day is
                ' neither a holiday nor a weekly off. Those off days get their overtime further
                ' down instead.
                If ObjAttendanceLog.LogRecords.Count > 0 Then 'CASE 5247..IF COPY SHIFT APPLY.... THEN NOT CALCULATE OT...BUT LOADLOG
                    If Not (ObjAttendanceLog.Holiday = 1 Or ObjAttendanceLog.WeeklyOff = 1) Then
                        ' ------------------------------- Calculate Break Hours Not Coming in Duration In Case of Only FP and LP 
                        AdjustDurationAccordingToShiftDetails(ObjAttendanceLog, ObjShift, ObjCategory)
                        ' ----------------------------------- Calculate OT
                        CalculateOT(ObjAttendanceLog, ObjShift, ObjCategory) ' Calculate OverTime and Shortage
                    End If
                End If
            End If


            ' The previous-day flag is copied even when no punches were processed, so it then
            ' holds whatever the new Shift instance starts with.
            ObjAttendanceLog.PreviousDayShift = ObjShift.PreviousDay
            SQLPart = SQLPart + vbNewLine + "CalculateStatus Begin: " & Now.ToString("HH:mm:ss.fff")
            CalculateStatus(ObjAttendanceLog, ObjCategory)
            SQLPart = SQLPart + vbNewLine + "CalculateStatus End: " & Now.ToString("HH:mm:ss.fff")
            ' Mark as Half Day Late Coming 
            If ObjAttendanceLog.Status = "Present " Then
                If ObjCategory.ChkMarkHalfDayLate = True Then
                    ' For example, LateBy 45 with a limit of 30 moves half a day from Present to
                    ' Absent. Values beyond the Int16 range make Convert.ToInt16 throw.
                    If (Convert.ToInt16(ObjAttendanceLog.LateBy) > Convert.ToInt16(ObjCategory.MarkHalfDayLateMins)) Then
                        ObjAttendanceLog.Absent = ObjAttendanceLog.Absent + 0.5
                        ObjAttendanceLog.Present = ObjAttendanceLog.Present - 0.5
                        ObjAttendanceLog.Status = "½Present"
                        ObjAttendanceLog.StatusCode = "½P"
                    End If
                End If
            End If

            ' Mark as Half Day Early Going
            If ObjAttendanceLog.Status = "Present " Then
                If ObjCategory.ChkMarkEarlyGoing = True Then
                    If (Convert.ToInt16(ObjAttendanceLog.EarlyBy) > Convert.ToInt16(ObjCategory.MarkHalfDayEarlyGoingMins)) Then
                        ObjAttendanceLog.Absent = ObjAttendanceLog.Absent + 0.5
                        ObjAttendanceLog.Present = ObjAttendanceLog.Present - 0.5
                        ObjAttendanceLog.Status = "½Present"
                        ObjAttendanceLog.StatusCode = "½P"
                    End If
                End If
            End If


            Dim OTFormula As String
            ' On a holiday or weekly off, unless the category has "OT Not Applicable", all worked
            ' time becomes overtime. For example, a Duration of 480 becomes OverTime 480 and
            ' Duration 0.
            If ObjAttendanceLog.Holiday = 1 Or ObjAttendanceLog.WeeklyOff = 1 Then
                OTFormula = ObjCategory.OvertimeFormula
                Select Case OTFormula
                    Case "OT Not Applicable"
                        ObjAttendanceLog.OverTime = 0
                    Case Else
                        If ObjAttendanceLog.IsFlexyShift = 0 Then
                            OTFormula = "Total Duration - Shift Hours"
                        End If

                        ObjAttendanceLog.OverTime = ObjAttendanceLog.Duration

                        ObjAttendanceLog.Duration = 0

                End Select
            End If

            ' ----------------------------------- If Shift is closed
            If ObjAttendanceLog.ShiftId = 0 Then
                ' A ShiftId of 0 is replaced with 3, the id noted here as Leave.
                ObjAttendanceLog.ShiftId = 3 ' Leave
            End If

            ' If the out time is earlier than the last log record, it is moved forward to that
            ' record and its device, so OutTime is never earlier than the final punch.
            If ObjAttendanceLog.OutTime < ObjAttendanceLog.LastLogRecord Then
                ObjAttendanceLog.OutTime = ObjAttendanceLog.LastLogRecord
                ObjAttendanceLog.OutDeviceId = ObjAttendanceLog.LastLogRecordDevice
            End If

            ' LossOfHours is reset here and computed only for shift ids other than 1, 3 and 4;
            ' those three keep 0.
            ObjAttendanceLog.LossOfHours = 0
            'ADD GO, LEAVE CASE:3574
            If (Not ObjAttendanceLog.ShiftId = 1) And (Not ObjAttendanceLog.ShiftId = 3) And (Not ObjAttendanceLog.ShiftId = 4) Then
                Try
                    Dim lossOfHours As Integer = 0
                    ' A new Shift instance is loaded for the log's current ShiftId, and the
                    ' partial-day override is applied to it again so its begin and end times match
                    ' that day.
                    Dim ObjShift1 As New eTimeTrackLiteLibrary.Data.Master.Shift
                    ' Replace by Shift Id
                    ObjShift1.ShiftId = ObjAttendanceLog.ShiftId
                    SQLPart = SQLPart + vbNewLine + "GetShiftDetails  Begin: " & Now.ToString("HH:mm:ss.fff")
                    GetShiftDetails(GlobalDataSet, ObjAttendanceLog, ObjShift1)
                    SQLPart = SQLPart + vbNewLine + "GetShiftDetails  End: " & Now.ToString("HH:mm:ss.fff")

                    ' -------------------------------- If Shift is Partial Day Then
                    If ObjShift1.IsPartialDayApplicable Then
                        ' ---------------------------------- Assign Value to Half Day Calculation, Absent Calculation, Break Hours Deduction, Absent Mins and half Mins
                        If ObjAttendanceLog.AttendanceDate.DayOfWeek = ObjShift1.PartialDay Then
                            ObjCategory.CalculateHalfDay = ObjCategory.PCalculateHalfDay
                            ObjCategory.CalculateAbsentDay = ObjCategory.PCalculateAbsentDay
                            ObjCategory.DeductBreakHours = False
                            ObjCategory.AbsentDayMins = ObjCategory.PAbsentDayMins
                            ObjCategory.HalfDayMins = ObjCategory.PHalfDayMins
                            ' --------------------------------- Load Shift Begin Time based on Date.........
                            ObjShift1.ShiftBeginDateTime = ObjAttendanceLog.AttendanceDate & " " & ObjShift1.PartialDayBeginTime
                            If ObjShift1.PartialDayBeginTime > ObjShift1.PartialDayEndTime Then
                                ObjShift1.ShiftEndDateTime = DateAdd(DateInterval.Day, 1, ObjAttendanceLog.AttendanceDate) & " " & ObjShift1.PartialDayEndTime
                            Else
                                ObjShift1.ShiftEndDateTime = ObjAttendanceLog.AttendanceDate & " " & ObjShift1.PartialDayEndTime
                            End If
                        End If
                    End If
                    SQLPart = SQLPart + vbNewLine + "lossOfHours  End: " & Now.ToString("HH:mm:ss.fff")
                    ' The shift length is counted in whole minutes, with seconds dropped by the
                    ' format. For example, 09:00 to 18:00 gives 540, and Abs keeps the result
                    ' positive.
                    lossOfHours = Math.Abs(DateDiff(DateInterval.Minute, CType(ObjShift1.ShiftBeginDateTime.ToString("yyyy-MM-dd HH:mm"), Date), CType(ObjShift1.ShiftEndDateTime.ToString("yyyy-MM-dd HH:mm"), Date)))
                    ObjAttendanceLog.LossOfHours = lossOfHours


                    ' Each break is subtracted only if the last punch comes after that break ends.
                    ' For example, 540 minus a 60-minute break gives 480. On a partial day
                    ' DeductBreakHours is false, so nothing is subtracted.
                    If ObjCategory.DeductBreakHours = True Then

                        If ObjShift1.Break1 _
                        AndAlso ObjAttendanceLog.lastPunch > ObjShift1.Break1EndDateTime _
                        Then
                            ObjAttendanceLog.LossOfHours = ObjAttendanceLog.LossOfHours - Math.Abs(DateDiff(DateInterval.Minute, ObjShift1.Break1BeginDateTime, ObjShift1.Break1EndDateTime))
                        End If

                        ' ------------------ Break 2
                        If ObjShift1.Break2 _
                        AndAlso ObjAttendanceLog.lastPunch > ObjShift1.Break2EndDateTime _
                        Then
                            ' ---------------- Deduct Break Time
                            ObjAttendanceLog.LossOfHours = ObjAttendanceLog.LossOfHours - Math.Abs(DateDiff(DateInterval.Minute, ObjShift1.Break2BeginDateTime, ObjShift1.Break2EndDateTime))
                        End If
                    End If
                    ' If anything in this block throws, the catch leaves LossOfHours at whatever
                    ' value it held when the error happened.
                    ObjShift1 = Nothing
                Catch ex As Exception

                End Try
            End If
            ' ObjCategory and ObjShift were created in this method and are cleared here before it
            ' returns.
            ObjCategory = Nothing
            ObjShift = Nothing

        End Sub


    End Class
End Namespace
