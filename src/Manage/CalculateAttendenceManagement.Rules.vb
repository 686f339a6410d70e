Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    Partial Public Class CalculateAttendenceManagement
        Inherits DatabaseConnection

#Region "Attendance rules"

        ''' <summary>
        ''' Sets up the day's attendance record before its punches are processed: the employee's
        ''' details, the assigned shift, holiday, weekly off (from the category), leave and outdoor
        ''' entry, and whether the day before was absent. A day with no punch on its date keeps
        ''' FirstPunch at 1900-01-01.
        ''' </summary>
        Public Shared Sub IntialializeAttendanceLogs(ByRef objAttendanceLog As AttendenceLogs, ByVal GlobalDataSet As DataSet, ByVal LocalDataset As DataSet, ByVal GlobalAttendanceLogsDataset As DataSet)
            Dim drEmployee As DataRow = LocalDataset.Tables("Employee&CategoryDetails").Rows(0)
            Dim datEmpty As Date = CDate("1900-01-01")
            Dim strDate As String = objAttendanceLog.AttendanceDate.ToString("yyyy-MM-dd")

            objAttendanceLog.InTime = datEmpty
            objAttendanceLog.OutTime = datEmpty
            objAttendanceLog.FirstPunch = datEmpty
            objAttendanceLog.lastPunch = datEmpty
            objAttendanceLog.LastLogRecord = datEmpty
            objAttendanceLog.InDeviceId = ""
            objAttendanceLog.OutDeviceId = ""
            objAttendanceLog.LastLogRecordDevice = ""
            objAttendanceLog.Duration = 0
            objAttendanceLog.LateBy = 0
            objAttendanceLog.EarlyBy = 0
            objAttendanceLog.EarlyComingBy = 0
            objAttendanceLog.IsOnLeave = 0
            objAttendanceLog.LeaveTypeId = 0
            objAttendanceLog.LeaveType = ""
            objAttendanceLog.LeaveDuration = 0
            objAttendanceLog.LeaveRemarks = ""
            objAttendanceLog.PunchRecords = ""
            objAttendanceLog.Status = ""
            objAttendanceLog.StatusCode = ""
            objAttendanceLog.P1Status = ""
            objAttendanceLog.P2Status = ""
            objAttendanceLog.P3Status = ""
            objAttendanceLog.IsonSpecialOff = 0
            objAttendanceLog.SpecialOffType = ""
            objAttendanceLog.SpecialOffRemark = ""
            objAttendanceLog.SpecialOffDuration = 0
            objAttendanceLog.OverTime = 0
            ' -1: no overtime entered by hand.
            objAttendanceLog.OverTimeE = -1
            objAttendanceLog.Holiday = 0
            objAttendanceLog.WeeklyOff = 0
            objAttendanceLog.Present = 0
            objAttendanceLog.Absent = 0
            objAttendanceLog.LossOfHours = 0
            ' Cleared again by ProcessAttendanceLogs when the category does not ask for it.
            objAttendanceLog.IsPreDayMarkAsAbsent = True

            objAttendanceLog.EmployeeDeviceCode = CStr(drEmployee("EmployeeCodeInDevice"))
            objAttendanceLog.CompanyId = CStr(drEmployee("CompanyId"))
            objAttendanceLog.DepartmentId = CStr(drEmployee("DepartmentId"))
            objAttendanceLog.EmployeeStatus = Convert.ToString(drEmployee("Status"))
            If Not IsDBNull(drEmployee("HolidayGroup")) Then objAttendanceLog.HolidayGroup = CInt(drEmployee("HolidayGroup"))
            If Not IsDBNull(drEmployee("ShiftGroupId")) Then objAttendanceLog.ShiftGroupId = CInt(drEmployee("ShiftGroupId"))
            ' No joining date counts from any date, and no leaving date to any date.
            objAttendanceLog.DOJ = Date.MinValue
            If Not IsDBNull(drEmployee("DOJ")) Then objAttendanceLog.DOJ = CDate(drEmployee("DOJ")).Date
            objAttendanceLog.DOR = Date.MaxValue
            If Not IsDBNull(drEmployee("DOR")) Then objAttendanceLog.DOR = CDate(drEmployee("DOR")).Date

            ' Shift of the day, and whether it is flexible.
            objAttendanceLog.ShiftId = GetEmployeeAssignedShift(GlobalDataSet, LocalDataset, strDate, objAttendanceLog.EmployeeId)
            objAttendanceLog.IsFlexyShift = 0
            Dim drShifts() As DataRow = GlobalDataSet.Tables("ShiftDetails").Select("ShiftId = " & objAttendanceLog.ShiftId)
            If drShifts.Length > 0 AndAlso Not IsDBNull(drShifts(0)("IsFlexibleShift")) Then
                objAttendanceLog.IsFlexyShift = CInt(drShifts(0)("IsFlexibleShift"))
            End If

            ' First punch on the day's date.
            Dim drPunches() As DataRow = LocalDataset.Tables("LogRecords").Select("LogDate >= #" & strDate & " 00:00# and LogDate <= #" & strDate & " 23:59:59#", "LogDate")
            If drPunches.Length > 0 Then
                objAttendanceLog.FirstPunch = CDate(drPunches(0)("LogDate"))
            End If

            ' A holiday of the employee's company (or of all companies, CompanyId 0) and, when it
            ' names holiday groups, of the employee's group.
            For Each drHoliday As DataRow In LocalDataset.Tables("HolidayDetails").Rows
                Dim strCompanyId As String = Convert.ToString(drHoliday("CompanyId")).Trim
                If strCompanyId = "" OrElse strCompanyId = "0" OrElse strCompanyId = objAttendanceLog.CompanyId.Trim Then
                    Dim strGroups As String = Convert.ToString(drHoliday("HolidayGroups")).Trim
                    If strGroups = "" OrElse Array.IndexOf(strGroups.Replace(" ", "").Split(","c), CStr(objAttendanceLog.HolidayGroup)) >= 0 Then
                        objAttendanceLog.Holiday = 1
                    End If
                End If
            Next

            ' Weekly offs of the category: the first on day WeeklyOff1 (Sunday unless set) when
            ' SundayWeeklyOff is on, the second on day WeeklyOff2 (Saturday unless set) when
            ' SaturdayWeeklyOff is on, in the weeks of the month WhichSaturday names ("All" or
            ' blank for every week, else for example "1,3" or "2nd,4th").
            Dim objCategory As New Category
            objCategory.WeeklyOff1 = Convert.ToString(drEmployee("WeeklyOff1"))
            objCategory.WeeklyOff2 = Convert.ToString(drEmployee("WeeklyOff2"))
            objCategory.WhichSaturday = Convert.ToString(drEmployee("WhichSaturday"))
            Dim intDayOfWeek As Integer = objAttendanceLog.AttendanceDate.DayOfWeek
            If CBool(drEmployee("SundayWeeklyOff")) AndAlso intDayOfWeek = CInt(objCategory.WeeklyOff1) Then
                objAttendanceLog.WeeklyOff = 1
            End If
            If CBool(drEmployee("SaturdayWeeklyOff")) AndAlso intDayOfWeek = CInt(objCategory.WeeklyOff2) Then
                Dim strWeeks As String = objCategory.WhichSaturday.Trim
                Dim strWeek As String = CStr((objAttendanceLog.AttendanceDate.Day - 1) \ 7 + 1)
                If strWeeks = "" OrElse strWeeks.ToLower = "all" Then
                    objAttendanceLog.WeeklyOff = 1
                Else
                    For Each strItem As String In strWeeks.Split(","c, ";"c, " "c)
                        If System.Text.RegularExpressions.Regex.Replace(strItem, "[^0-9]", "") = strWeek Then
                            objAttendanceLog.WeeklyOff = 1
                        End If
                    Next
                End If
            End If

            ' Approved leave covering the day, for its duration (a whole day unless stored).
            For Each drLeave As DataRow In LocalDataset.Tables("LeaveEntriesDetails").Rows
                If Not IsDBNull(drLeave("IsApproved")) AndAlso CBool(drLeave("IsApproved")) Then
                    objAttendanceLog.IsOnLeave = 1
                    objAttendanceLog.LeaveTypeId = CInt(drLeave("LeaveTypeId"))
                    objAttendanceLog.LeaveType = Convert.ToString(drLeave("LeaveTypeSName"))
                    objAttendanceLog.LeaveRemarks = Convert.ToString(drLeave("Remarks"))
                    objAttendanceLog.LeaveDuration = 1
                    If Not IsDBNull(drLeave("LeaveDuration")) AndAlso CDbl(drLeave("LeaveDuration")) > 0 Then
                        objAttendanceLog.LeaveDuration = CDbl(drLeave("LeaveDuration"))
                    End If
                    Exit For
                End If
            Next

            ' Approved outdoor (special) entry covering the day; its periods were already added as
            ' punches by LoadLocalDataSet.
            If LocalDataset.Tables("SpecialEntriesDetails").Rows.Count > 0 Then
                Dim drSpecial As DataRow = LocalDataset.Tables("SpecialEntriesDetails").Rows(0)
                If Not IsDBNull(drSpecial("IsApproved")) AndAlso CBool(drSpecial("IsApproved")) Then
                    objAttendanceLog.IsonSpecialOff = 1
                    objAttendanceLog.SpecialOffType = Convert.ToString(drSpecial("SpecialType"))
                    objAttendanceLog.SpecialOffRemark = Convert.ToString(drSpecial("Remarks"))
                    objAttendanceLog.SpecialOffDuration = CInt(Val(Convert.ToString(drSpecial("Duration"))))
                End If
            End If

            ' The day before, as already worked out in this run, was absent with nothing present.
            objAttendanceLog.PrevdayIsAbsent = False
            Dim drPrevious As DataRow = GetAttendanceDetail(objAttendanceLog.AttendanceDate.AddDays(-1).ToString("yyyy-MM-dd"), GlobalAttendanceLogsDataset.Tables(0), objAttendanceLog.EmployeeId.ToString)
            If Not drPrevious Is Nothing Then
                If CDbl(drPrevious("Absent")) > 0 And CDbl(drPrevious("Present")) = 0 Then
                    objAttendanceLog.PrevdayIsAbsent = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' The window of punches that belong to the day: from PunchBeginDuration minutes before the
        ''' shift begins (from the first punch for a flexible shift) to one minute short of a day
        ''' later. ProcessAttendanceLogs moves the end when the shift has its own end duration.
        ''' </summary>
        Public Shared Sub GetDayBeginAndEndTime(ByVal GlobalDataSet As DataSet, ByVal LocalDataset As DataSet, ByVal ObjAttendanceLog As AttendenceLogs, ByRef BeginTime As Date, ByRef EndTime As Date, ByVal PunchBeginDuration As Integer, ByVal ObjShift As Shift)
            BeginTime = DateAdd(DateInterval.Minute, -PunchBeginDuration, ObjShift.ShiftBeginDateTime)
            If ObjAttendanceLog.IsFlexyShift = 1 AndAlso ObjAttendanceLog.FirstPunch > CDate("1900-01-01") Then
                BeginTime = ObjAttendanceLog.FirstPunch
            End If
            EndTime = DateAdd(DateInterval.Minute, -1, DateAdd(DateInterval.Day, 1, BeginTime))
        End Sub

        ''' <summary>
        ''' Late arrival, early going and early coming against the shift, and the status of each
        ''' period of the shift (P1 up to the first break, P2 between the breaks, P3 after the
        ''' second break): "P" when an in-out pair overlaps it, else "A".
        ''' </summary>
        Public Shared Sub CalcultatePeriodStatus(ByRef ObjAttendanceLog As AttendenceLogs, ByVal ObjShift As Shift, ByVal ObjCategory As Category)
            ObjAttendanceLog.LateBy = 0
            ObjAttendanceLog.EarlyBy = 0
            ObjAttendanceLog.EarlyComingBy = 0
            If ObjAttendanceLog.LogRecords Is Nothing OrElse ObjAttendanceLog.LogRecords.Count = 0 Then Exit Sub

            Dim datShiftBegin As Date = MinuteOf(ObjShift.ShiftBeginDateTime)
            Dim datShiftEnd As Date = MinuteOf(ObjShift.ShiftEndDateTime)
            Dim datIn As Date = MinuteOf(ObjAttendanceLog.InTime)
            Dim datOut As Date = MinuteOf(ObjAttendanceLog.OutTime)

            ' The shift's own grace time, when it has one, replaces the category's.
            Dim intGrace As Integer = CInt(Val(ObjCategory.GraceTime))
            If ObjShift.IsGraceTimeApplicable Then intGrace = CInt(Val(ObjShift.GraceTime))

            Dim intEarlyComing As Integer = DateDiff(DateInterval.Minute, datIn, datShiftBegin)
            If intEarlyComing > 0 Then ObjAttendanceLog.EarlyComingBy = intEarlyComing

            ' A flexible shift has no fixed begin or end to be late or early against.
            If ObjShift.FlexibleShift <> 1 Then
                Dim intLate As Integer = DateDiff(DateInterval.Minute, datShiftBegin, datIn)
                If intLate > intGrace Then ObjAttendanceLog.LateBy = intLate
                Dim intEarly As Integer = DateDiff(DateInterval.Minute, datOut, datShiftEnd)
                If intEarly > CInt(Val(ObjCategory.EarlyGoingGraceTime)) Then ObjAttendanceLog.EarlyBy = intEarly
            End If

            ' Periods of the shift, split at its breaks.
            Dim datP1End As Date = datShiftEnd
            Dim datP2Begin As Date = datShiftEnd
            Dim datP2End As Date = datShiftEnd
            If ObjShift.Break1 Then
                datP1End = ObjShift.Break1BeginDateTime
                datP2Begin = ObjShift.Break1EndDateTime
            End If
            If ObjShift.Break2 Then
                If Not ObjShift.Break1 Then datP1End = ObjShift.Break2BeginDateTime
                datP2End = ObjShift.Break2BeginDateTime
            End If
            ObjAttendanceLog.P1Status = PeriodStatus(ObjAttendanceLog.LogRecords, datShiftBegin, datP1End)
            If ObjShift.Break1 Then ObjAttendanceLog.P2Status = PeriodStatus(ObjAttendanceLog.LogRecords, datP2Begin, datP2End)
            If ObjShift.Break2 Then ObjAttendanceLog.P3Status = PeriodStatus(ObjAttendanceLog.LogRecords, ObjShift.Break2EndDateTime, datShiftEnd)
        End Sub

        ''' <summary>"P" when an in punch and the out after it overlap the period, else "A".</summary>
        Private Shared Function PeriodStatus(ByVal LogRecords As ArrayList, ByVal PeriodBegin As Date, ByVal PeriodEnd As Date) As String
            For k As Integer = 0 To LogRecords.Count - 2
                Dim objIn As logs = LogRecords(k)
                Dim objOut As logs = LogRecords(k + 1)
                If objIn.Direction = "in" And objOut.Direction = "out" Then
                    If objIn.LogDate < PeriodEnd And objOut.LogDate > PeriodBegin Then Return "P"
                End If
            Next
            Return "A"
        End Function

        Private Shared Function MinuteOf(ByVal Value As Date) As Date
            Return New Date(Value.Year, Value.Month, Value.Day, Value.Hour, Value.Minute, 0)
        End Function

        ''' <summary>
        ''' Fits the worked duration to the category: time before the shift begins counts only
        ''' with ConsiderEarlyPunch, time after it ends only with ConsiderLatePunch, and with
        ''' DeductBreakHours a break inside first and last punch is taken off when the breaks were
        ''' not punched (first and last punch only, or no more than two punches).
        ''' </summary>
        Public Shared Sub AdjustDurationAccordingToShiftDetails(ByRef ObjAttendanceLog As AttendenceLogs, ByVal ObjShift As Shift, ByVal ObjCategory As Category)
            Dim datShiftBegin As Date = MinuteOf(ObjShift.ShiftBeginDateTime)
            Dim datShiftEnd As Date = MinuteOf(ObjShift.ShiftEndDateTime)
            Dim datIn As Date = MinuteOf(ObjAttendanceLog.InTime)
            Dim datOut As Date = MinuteOf(ObjAttendanceLog.OutTime)

            ObjAttendanceLog.DurationBeforeShiftBegintime = Math.Max(0, CInt(DateDiff(DateInterval.Minute, datIn, datShiftBegin)))
            ObjAttendanceLog.DurationAfterShiftEndtime = Math.Max(0, CInt(DateDiff(DateInterval.Minute, datShiftEnd, datOut)))

            Dim intDuration As Integer = ObjAttendanceLog.Duration
            If Not CBool(ObjCategory.ConsiderEarlyPunch) Then intDuration -= ObjAttendanceLog.DurationBeforeShiftBegintime
            If Not CBool(ObjCategory.ConsiderLatePunch) Then intDuration -= ObjAttendanceLog.DurationAfterShiftEndtime

            If CBool(ObjCategory.DeductBreakHours) And (CBool(ObjCategory.ConsiderFirstLastPunch) Or ObjAttendanceLog.LogRecords.Count <= 2) Then
                If ObjShift.Break1 AndAlso datIn <= ObjShift.Break1BeginDateTime AndAlso datOut >= ObjShift.Break1EndDateTime Then
                    intDuration -= Math.Abs(DateDiff(DateInterval.Minute, ObjShift.Break1BeginDateTime, ObjShift.Break1EndDateTime))
                End If
                If ObjShift.Break2 AndAlso datIn <= ObjShift.Break2BeginDateTime AndAlso datOut >= ObjShift.Break2EndDateTime Then
                    intDuration -= Math.Abs(DateDiff(DateInterval.Minute, ObjShift.Break2BeginDateTime, ObjShift.Break2EndDateTime))
                End If
            End If
            ObjAttendanceLog.Duration = Math.Max(0, intDuration)
        End Sub

        ''' <summary>
        ''' Overtime by the category's formula: "OT Not Applicable" none, "Total Duration - Shift
        ''' Hours" the duration beyond the shift's hours (less its breaks with DeductBreakHours),
        ''' "Early Coming + Late Going" the minutes before the shift begins and after it ends, any
        ''' other the minutes after it ends. Below MinOT it is none; MaxOT, when set, caps it.
        ''' </summary>
        Public Shared Sub CalculateOT(ByRef ObjAttendanceLog As AttendenceLogs, ByVal ObjShift As Shift, ByVal ObjCategory As Category)
            Dim intOverTime As Integer = 0
            Select Case ObjCategory.OvertimeFormula
                Case "OT Not Applicable"
                    intOverTime = 0
                Case "Total Duration - Shift Hours"
                    Dim intShiftMinutes As Integer = Math.Abs(DateDiff(DateInterval.Minute, MinuteOf(ObjShift.ShiftBeginDateTime), MinuteOf(ObjShift.ShiftEndDateTime)))
                    If CBool(ObjCategory.DeductBreakHours) Then
                        If ObjShift.Break1 Then intShiftMinutes -= Math.Abs(DateDiff(DateInterval.Minute, ObjShift.Break1BeginDateTime, ObjShift.Break1EndDateTime))
                        If ObjShift.Break2 Then intShiftMinutes -= Math.Abs(DateDiff(DateInterval.Minute, ObjShift.Break2BeginDateTime, ObjShift.Break2EndDateTime))
                    End If
                    intOverTime = ObjAttendanceLog.Duration - intShiftMinutes
                Case "Early Coming + Late Going"
                    intOverTime = ObjAttendanceLog.DurationBeforeShiftBegintime + ObjAttendanceLog.DurationAfterShiftEndtime
                Case Else
                    intOverTime = ObjAttendanceLog.DurationAfterShiftEndtime
            End Select
            If intOverTime < CInt(Val(ObjCategory.MinOT)) Or intOverTime < 0 Then intOverTime = 0
            If CInt(Val(ObjCategory.MaxOT)) > 0 AndAlso intOverTime > CInt(Val(ObjCategory.MaxOT)) Then intOverTime = CInt(Val(ObjCategory.MaxOT))
            ObjAttendanceLog.OverTime = intOverTime
        End Sub

        ''' <summary>
        ''' The day's status from its punches and the category's thresholds: worked less than
        ''' AbsentDayMins is Absent and less than HalfDayMins half present (when the category
        ''' calculates them), else "Present "; no punch is Absent. A holiday or weekly off is
        ''' never absent ("Holiday"/"WeeklyOff", or "Holiday Present"/"WeeklyOff Present" when
        ''' worked); leave takes its share off the absence; an outdoor entry is marked "(On OD)".
        ''' A late present working day counts towards continuous late days.
        ''' </summary>
        Public Shared Sub CalculateStatus(ByRef ObjAttendanceLog As AttendenceLogs, ByVal ObjCategory As Category)
            Dim blnPunched As Boolean = Not ObjAttendanceLog.LogRecords Is Nothing AndAlso ObjAttendanceLog.LogRecords.Count > 0
            If blnPunched Then
                ObjAttendanceLog.Present = 1
                ObjAttendanceLog.Absent = 0
                If CBool(ObjCategory.CalculateAbsentDay) AndAlso ObjAttendanceLog.Duration < CInt(Val(ObjCategory.AbsentDayMins)) Then
                    ObjAttendanceLog.Present = 0
                    ObjAttendanceLog.Absent = 1
                ElseIf CBool(ObjCategory.CalculateHalfDay) AndAlso ObjAttendanceLog.Duration < CInt(Val(ObjCategory.HalfDayMins)) Then
                    ObjAttendanceLog.Present = 0.5
                    ObjAttendanceLog.Absent = 0.5
                End If
            Else
                ObjAttendanceLog.Present = 0
                ObjAttendanceLog.Absent = 1
            End If

            If ObjAttendanceLog.Present = 1 Then
                ObjAttendanceLog.Status = "Present "
                ObjAttendanceLog.StatusCode = "P"
            ElseIf ObjAttendanceLog.Present = 0.5 Then
                ObjAttendanceLog.Status = ChrW(189) + "Present"
                ObjAttendanceLog.StatusCode = ChrW(189) + "P"
            Else
                ObjAttendanceLog.Status = "Absent"
                ObjAttendanceLog.StatusCode = "A"
            End If

            If ObjAttendanceLog.Holiday = 1 Or ObjAttendanceLog.WeeklyOff = 1 Then
                ObjAttendanceLog.Absent = 0
                If ObjAttendanceLog.Holiday = 1 Then
                    ObjAttendanceLog.Status = "Holiday"
                    ObjAttendanceLog.StatusCode = "H"
                Else
                    ObjAttendanceLog.Status = "WeeklyOff"
                    ObjAttendanceLog.StatusCode = "WO"
                End If
                If ObjAttendanceLog.Present > 0 Then
                    ObjAttendanceLog.Status &= " Present"
                    ObjAttendanceLog.StatusCode &= "P"
                End If
            ElseIf CBool(ObjAttendanceLog.IsOnLeave) Then
                ObjAttendanceLog.Absent = Math.Max(0, ObjAttendanceLog.Absent - ObjAttendanceLog.LeaveDuration)
                Dim strLeave As String = IIf(ObjAttendanceLog.LeaveType = "", "L", ObjAttendanceLog.LeaveType)
                If ObjAttendanceLog.Present = 0 Then
                    ObjAttendanceLog.Status = "On Leave"
                    ObjAttendanceLog.StatusCode = strLeave
                Else
                    ObjAttendanceLog.Status &= " On Leave"
                    ObjAttendanceLog.StatusCode &= "/" & strLeave
                End If
            ElseIf ObjAttendanceLog.Present > 0 AndAlso ObjAttendanceLog.LateBy > 0 Then
                ContinousLateCount += 1
            End If

            If CBool(ObjAttendanceLog.IsonSpecialOff) AndAlso ObjAttendanceLog.Present > 0 Then
                ObjAttendanceLog.Status &= "(On OD)"
                ObjAttendanceLog.StatusCode &= "(OD)"
            End If
        End Sub

#End Region

#Region "Duplicates and date filters"

        ''' <summary>
        ''' Removes repeated AttendanceLogs rows (same employee and date) among those the filter
        ''' selects, keeping the first stored.
        ''' </summary>
        Public Shared Sub DeleteDuplicateAttendanceLogs(ByVal FilterExpression As String, ByRef objError As ErrorObj)
            Dim objConnection As OleDbConnection = Nothing
            Try
                setupDB(objConnection)
                Dim objCommand As New OleDbCommand("Delete from AttendanceLogs where " & FilterExpression & " and AttendanceLogId not in (select min(AttendanceLogId) from AttendanceLogs where " & FilterExpression & " group by EmployeeId, AttendanceDate)")
                MyExecuteNonQuery(objCommand, objConnection)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Try
                    objConnection.Close()
                    objConnection.Dispose()
                Catch ex As Exception
                End Try
            End Try
        End Sub

        ''' <summary>
        ''' Removes repeated punches (same user and time) among those the filter selects, keeping
        ''' the first stored, in DeviceLogs and in each monthly table from FromDate to ToDate. A
        ''' month with no table is passed over.
        ''' </summary>
        Public Shared Sub DeleteDuplicateDeviceLogs(ByVal FilterExpression As String, ByRef objError As ErrorObj, ByVal FromDate As Date, ByVal ToDate As Date)
            Dim objConnection As OleDbConnection = Nothing
            Try
                setupDB(objConnection)
                Dim strStatement As String = "Delete from DeviceLogs where " & FilterExpression & " and DeviceLogId not in (select min(DeviceLogId) from DeviceLogs where " & FilterExpression & " group by UserId, LogDate)"
                MyExecuteNonQuery(New OleDbCommand(strStatement), objConnection)
                Dim datMonth As Date = New Date(FromDate.Year, FromDate.Month, 1)
                While datMonth <= ToDate
                    Try
                        MyExecuteNonQuery(New OleDbCommand(strStatement.Replace("DeviceLogs", "DeviceLogs_" & datMonth.Month & "_" & datMonth.Year)), objConnection)
                    Catch ex As Exception
                    End Try
                    datMonth = datMonth.AddMonths(1)
                End While
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Try
                    objConnection.Close()
                    objConnection.Dispose()
                Catch ex As Exception
                End Try
            End Try
        End Sub

        ''' <summary>" and " the filter (when given) and AttendanceDate from FromDate to ToDate.</summary>
        Public Shared Function DatewiseFilterExpressionwithAttdate(ByVal FilterExpression As String, ByVal FromDate As Date, ByVal ToDate As Date) As String
            If FilterExpression <> "" Then FilterExpression = " and " & FilterExpression
            Return FilterExpression & " and AttendanceDate >= #" & FromDate.ToString("yyyy-MM-dd") & "# and AttendanceDate <= #" & ToDate.ToString("yyyy-MM-dd") & "#"
        End Function

        ''' <summary>" and " the filter (when given) and LogDate within FromDate to ToDate, whole days.</summary>
        Public Shared Function DatewiseFilterExpressionwithLogdate(ByVal FilterExpression As String, ByVal FromDate As Date, ByVal ToDate As Date) As String
            If FilterExpression <> "" Then FilterExpression = " and " & FilterExpression
            Return FilterExpression & " and LogDate >= #" & FromDate.ToString("yyyy-MM-dd") & " 00:00# and LogDate <= #" & ToDate.ToString("yyyy-MM-dd") & " 23:59:59#"
        End Function

#End Region

    End Class
End Namespace
