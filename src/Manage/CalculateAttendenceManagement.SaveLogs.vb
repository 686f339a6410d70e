' Builds one employee-day attendance row from a calculated AttendenceLogs object and adds it to
' the first table of a shared in-memory attendance dataset. While doing so it applies absence
' rules, and some of those rules rewrite rows already stored for earlier days.
' SaveAttendanceLogNew does this work, using GetAttendanceDetail to find earlier rows by primary
' key and GetTempAttendanceDetail to find the same rows by a filter expression; the rows returned
' by the filter lookup are the ones that get edited. When RandomCheckPurpose is set, the method
' instead writes punch directions back to device log tables through the given OLE DB connection.
' GetEmployeeAssignedShift separately resolves a shift id for a date from several layered shift
' sources.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports eTimeTrackLiteLibrary.DataBaseAccess
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Data.Master
Imports System.Web.HttpContext
Namespace Manage
    Partial Public Class CalculateAttendenceManagement

        ''' <summary>
        ''' Days outside the joining-to-relieving range produce nothing. Because earlier days are
        ''' edited in place, callers must save days in ascending date order for the backward
        ''' look-ups to see rows already stored. Every exception in the body is caught here and ends
        ''' the method without adding the row.
        ''' </summary>
        Private Shared Sub SaveAttendanceLogNew(ByVal objAttendenceLogs As AttendenceLogs, ByRef EmployeeDataSet As DataSet, ByVal RandomCheckPurpose As Boolean, ByRef GlobalAttendanceLogsDataset As DataSet, ByVal objOLEAttConnection As OleDbConnection)
            Dim stLogtofile As String
            Try
                If objAttendenceLogs.AttendanceDate >= objAttendenceLogs.DOJ And objAttendenceLogs.AttendanceDate <= objAttendenceLogs.DOR Then
                    stLogtofile += vbCrLf + "SaveAttendanceLogNew setupDB Begin: " + Now.ToString("HH:mm:ss.fff")
                    ' The new row stays detached until it is added to the table at the end.
                    ' Earlier rows therefore can be edited and committed first, and lookups for
                    ' earlier days never see this row.
                    Dim TempDr As DataRow = GlobalAttendanceLogsDataset.Tables(0).NewRow()

                    Dim cmd As New OleDbCommand
                    ' A negative duration is clamped to zero on the object as well as on the row,
                    ' so the loss-of-hours check later works from the clamped value.
                    If objAttendenceLogs.Duration < 0 Then
                        objAttendenceLogs.Duration = 0
                        TempDr("Duration") = objAttendenceLogs.Duration
                    End If
                    ' An OverTimeE value of -1 means there is no entered overtime. Any other value
                    ' replaces the computed OverTime on the object, so it also flows into the
                    ' later OverTime column.
                    If objAttendenceLogs.OverTimeE <> -1 Then
                        objAttendenceLogs.OverTime = objAttendenceLogs.OverTimeE
                        TempDr("OverTime") = objAttendenceLogs.OverTimeE
                    End If

                    stLogtofile += vbCrLf + "RandomCheckPurpose  Begin: " + Now.ToString("HH:mm:ss.fff")
                    ' In this mode no status rules run. Only punch directions are written back, so
                    ' the row added at the end has at most Duration and OverTime set.
                    If RandomCheckPurpose Then
                        Dim iCount As Integer = 0
                        Dim stEmpcode As String
                        If Not objAttendenceLogs.LogRecords Is Nothing AndAlso objAttendenceLogs.LogRecords.Count > 0 Then
                            stEmpcode = objAttendenceLogs.EmployeeCode
                            While objAttendenceLogs.LogRecords.Count > iCount
                                cmd.Parameters.Clear()
                                cmd.CommandText = "update DeviceLogs set AttDirection = ? where UserId= ? and LogDate= ?"
                                ' Concatenating with an empty string turns a Nothing direction or
                                ' user id into an empty string rather than a null parameter.
                                cmd.Parameters.AddWithValue("@AttDirection", "" & objAttendenceLogs.LogRecords(iCount).direction)
                                cmd.Parameters.AddWithValue("@UserId", "" & stEmpcode)
                                ' Formatting to whole seconds and parsing back drops any
                                ' fractional seconds, so the equality in the WHERE clause matches
                                ' at second precision.
                                cmd.Parameters.Add("@LogDate", OleDbType.Date).Value = CDate(CDate(objAttendenceLogs.LogRecords(iCount).LogDate).ToString("yyyy-MM-dd HH:mm:ss"))
                                MyExecuteNonQuery(cmd, objOLEAttConnection)


                                Dim ckMonth As Integer = Convert.ToDateTime(objAttendenceLogs.LogRecords(iCount).LogDate).Month
                                Dim ckYear As Integer = Convert.ToDateTime(objAttendenceLogs.LogRecords(iCount).LogDate).Year
                                Dim MonthYear As String = ckMonth & "_" & ckYear
                                ' The monthly table name has no leading zero on the month. A March
                                ' log gives DeviceLogs_3_ followed by the four-digit year. The
                                ' same direction is written to both the main and the monthly
                                ' table.
                                Dim ckTableName As String = "DeviceLogs_" + MonthYear

                                cmd.Parameters.Clear()
                                cmd.CommandText = "update " + ckTableName + " set AttDirection = ? where UserId= ? and LogDate= ?"
                                cmd.Parameters.AddWithValue("@AttDirection", "" & objAttendenceLogs.LogRecords(iCount).direction)
                                cmd.Parameters.AddWithValue("@UserId", "" & stEmpcode)
                                cmd.Parameters.Add("@LogDate", OleDbType.Date).Value = CDate(CDate(objAttendenceLogs.LogRecords(iCount).LogDate).ToString("yyyy-MM-dd HH:mm:ss"))
                                MyExecuteNonQuery(cmd, objOLEAttConnection)

                                iCount = iCount + 1
                            End While
                        End If
                    Else
                        If objAttendenceLogs.MarkWOandHAsAbsent Then
                            ' Under the weekly-off/holiday rule, an unworked holiday or weekly off
                            ' that follows an absent day, with no leave, becomes a full absence.
                            ' Clearing Holiday and WeeklyOff keeps later checks from treating it
                            ' as an off day.
                            If objAttendenceLogs.PrevdayIsAbsent And (objAttendenceLogs.Holiday Or objAttendenceLogs.WeeklyOff) And objAttendenceLogs.Present = 0 And objAttendenceLogs.IsOnLeave = False Then
                                objAttendenceLogs.Absent = 1
                                objAttendenceLogs.Status = "Absent"
                                objAttendenceLogs.StatusCode = "A"
                                objAttendenceLogs.Holiday = 0
                                objAttendenceLogs.WeeklyOff = 0
                            End If
                        End If
                        If objAttendenceLogs.MarkAsAbsentForContiousdays And objAttendenceLogs.Holiday = 0 And objAttendenceLogs.WeeklyOff = 0 And objAttendenceLogs.IsOnLeave = False Then
                            ' ContinousLateCount is class-level state shared across calls. When it
                            ' reaches the threshold on a fully present day, the penalty applies
                            ' and the threshold is subtracted, so any surplus carries forward.
                            ' With a threshold of 3 and a count of 4, the day is penalised and the
                            ' count becomes 1.
                            If ContinousLateCount >= objAttendenceLogs.ContiousLateDays And objAttendenceLogs.Present = 1 Then
                                ' A half-day penalty moves 0.5 from Present to Absent. If
                                ' AbsentDayType is neither value, the counts stay unchanged, but
                                ' the status suffix is still appended and the counter is still
                                ' reduced.
                                If objAttendenceLogs.AbsentDayType = "Half Day" Then
                                    objAttendenceLogs.Absent = objAttendenceLogs.Absent + 0.5
                                    objAttendenceLogs.Present = objAttendenceLogs.Present - 0.5
                                    objAttendenceLogs.Status = ChrW(189) + "Present"
                                    objAttendenceLogs.StatusCode = ChrW(189) + "P"
                                ElseIf objAttendenceLogs.AbsentDayType = "Full Day" Then
                                    objAttendenceLogs.Absent = 1
                                    objAttendenceLogs.Present = 0
                                    objAttendenceLogs.StatusCode = "A"
                                    objAttendenceLogs.Status = "Absent"
                                End If
                                If objAttendenceLogs.IsonSpecialOff = True Then
                                    objAttendenceLogs.Status = objAttendenceLogs.Status + "(On OD)"
                                    objAttendenceLogs.StatusCode = objAttendenceLogs.StatusCode + "(OD)"
                                End If
                                objAttendenceLogs.Status = objAttendenceLogs.Status + "(Due to Continous Late)"
                                ContinousLateCount = ContinousLateCount - objAttendenceLogs.ContiousLateDays
                            End If
                        End If

                        ' Lateness and early-leaving figures are zeroed on leave days, so a leave
                        ' day never records minutes late or early.
                        If objAttendenceLogs.IsOnLeave Then
                            objAttendenceLogs.EarlyBy = 0
                            objAttendenceLogs.EarlyComingBy = 0
                            objAttendenceLogs.LateBy = 0
                        End If

                        If objAttendenceLogs.AttendanceDate >= objAttendenceLogs.DOJ And objAttendenceLogs.AttendanceDate <= objAttendenceLogs.DOR Then

                            Dim TempFilter As String
                            Dim TempDrs As DataRow()
                            ' A PreviousDayShift of -1 means the shift belongs to the day before.
                            ' Any rows already stored for that employee on the previous date are
                            ' deleted. AcceptChanges after each delete removes them from the table
                            ' outright, so the new row, dated the previous day, can take their
                            ' place without a duplicate key.
                            If objAttendenceLogs.PreviousDayShift = -1 Then
                                TempFilter = String.Format("AttendanceDate = #{0}# AND EmployeeId = {1}", objAttendenceLogs.AttendanceDate.AddDays(-1).ToString("yyyy-MM-dd"), objAttendenceLogs.EmployeeId)
                                TempDrs = GlobalAttendanceLogsDataset.Tables(0).Select(TempFilter)
                                For Each TempDr1 As DataRow In TempDrs
                                    TempDr1.Delete()
                                    GlobalAttendanceLogsDataset.Tables(0).AcceptChanges()
                                Next
                                TempDr("AttendanceDate") = objAttendenceLogs.AttendanceDate.AddDays(-1).ToString("yyyy-MM-dd")
                            Else
                                TempDr("AttendanceDate") = objAttendenceLogs.AttendanceDate.ToString("yyyy-MM-dd")
                            End If

                            TempDr("EmployeeId") = objAttendenceLogs.EmployeeId
                            TempDr("InTime") = objAttendenceLogs.InTime.ToString("yyyy-MM-dd HH:mm:ss")
                            TempDr("InDeviceId") = objAttendenceLogs.InDeviceId
                            TempDr("OutTime") = objAttendenceLogs.OutTime.ToString("yyyy-MM-dd HH:mm:ss")
                            TempDr("OutDeviceId") = objAttendenceLogs.OutDeviceId
                            TempDr("Duration") = objAttendenceLogs.Duration
                            TempDr("LateBy") = objAttendenceLogs.LateBy
                            TempDr("EarlyBy") = objAttendenceLogs.EarlyBy
                            TempDr("EarlyComingBy") = objAttendenceLogs.EarlyComingBy
                            ' Boolean flags are stored as integers. CInt(True) is -1 in Visual
                            ' Basic, so a true flag is stored as -1, not 1.
                            TempDr("IsOnLeave") = CInt(objAttendenceLogs.IsOnLeave)
                            TempDr("LeaveTypeId") = objAttendenceLogs.LeaveTypeId
                            TempDr("LeaveType") = objAttendenceLogs.LeaveType
                            TempDr("LeaveDuration") = objAttendenceLogs.LeaveDuration
                            TempDr("LeaveRemarks") = objAttendenceLogs.LeaveRemarks
                            TempDr("PunchRecords") = objAttendenceLogs.PunchRecords
                            TempDr("ShiftId") = objAttendenceLogs.ShiftId
                            TempDr("Status") = objAttendenceLogs.Status
                            TempDr("StatusCode") = objAttendenceLogs.StatusCode
                            TempDr("P1Status") = objAttendenceLogs.P1Status
                            TempDr("P2Status") = objAttendenceLogs.P2Status
                            TempDr("P3Status") = objAttendenceLogs.P3Status
                            TempDr("IsonSpecialOff") = CInt(objAttendenceLogs.IsonSpecialOff)
                            TempDr("SpecialOffType") = objAttendenceLogs.SpecialOffType
                            TempDr("SpecialOffRemark") = objAttendenceLogs.SpecialOffRemark
                            TempDr("SpecialOffDuration") = objAttendenceLogs.SpecialOffDuration
                            TempDr("OverTime") = objAttendenceLogs.OverTime
                            TempDr("Holiday") = objAttendenceLogs.Holiday
                            TempDr("WeeklyOff") = objAttendenceLogs.WeeklyOff
                            TempDr("Absent") = objAttendenceLogs.Absent
                            TempDr("Present") = objAttendenceLogs.Present
                            TempDr("MissedOutPunch") = CInt(objAttendenceLogs.IsMissedOutPunch)
                            TempDr("OverTimeE") = objAttendenceLogs.OverTimeE
                            Dim LossOfMins As Integer
                            LossOfMins = 0
                            ' When Duration falls short of the LossOfHours threshold, the
                            ' shortfall is stored; otherwise zero is stored. A threshold of 480
                            ' with a duration of 420 stores 60, in the same units as Duration.
                            If objAttendenceLogs.Duration < objAttendenceLogs.LossOfHours Then
                                LossOfMins = objAttendenceLogs.LossOfHours - objAttendenceLogs.Duration
                                TempDr("LossOfHours") = LossOfMins
                            Else
                                TempDr("LossOfHours") = 0
                            End If

                        End If
                    End If

                    stLogtofile += vbCrLf + "IsPreDayMarkAsAbsent  Begin: " + Now.ToString("HH:mm:ss.fff")
                    ' Under the pre-day rule, a true absence (not leave, not an off day, nothing
                    ' present) spreads backward. Each immediately preceding unworked weekly off or
                    ' holiday is turned into an absence. The walk stops at the first day that is
                    ' missing, worked, or a normal day.
                    If objAttendenceLogs.IsPreDayMarkAsAbsent And objAttendenceLogs.Absent > 0 And objAttendenceLogs.IsOnLeave = False And objAttendenceLogs.WeeklyOff = 0 And objAttendenceLogs.Holiday = 0 And objAttendenceLogs.Present <= 0 Then
                        Dim bLoopStatus As Boolean = True
                        Dim dtAttDate As Date = DateAdd(DateInterval.Day, -1, objAttendenceLogs.AttendanceDate)
                        Dim drPrevAttDetail As DataRow = Nothing
                        While bLoopStatus = True
                            drPrevAttDetail = Nothing

                            ' GetAttendanceDetail uses the table's primary key and only decides
                            ' whether to continue. The edit itself goes to the row found by
                            ' GetTempAttendanceDetail for the same date.
                            drPrevAttDetail = GetAttendanceDetail(dtAttDate.ToString("yyyy-MM-dd"), GlobalAttendanceLogsDataset.Tables(0), objAttendenceLogs.EmployeeId.ToString)
                            If drPrevAttDetail Is Nothing Then
                                bLoopStatus = False
                            ElseIf (CInt(drPrevAttDetail("Weeklyoff")) = 1 Or CInt(drPrevAttDetail("Holiday")) = 1) And CDbl(drPrevAttDetail("Present")) = 0 Then
                                Dim drPrevtempAttDetail As DataRow = Nothing
                                stLogtofile += vbCrLf + "GetTempAttendanceDetail  Begin: " + Now.ToString("HH:mm:ss.fff")
                                drPrevtempAttDetail = GetTempAttendanceDetail(dtAttDate.ToString("yyyy-MM-dd"), GlobalAttendanceLogsDataset.Tables(0), objAttendenceLogs.EmployeeId.ToString)
                                stLogtofile += vbCrLf + "GetTempAttendanceDetail  End: " + Now.ToString("HH:mm:ss.fff")
                                If drPrevtempAttDetail Is Nothing Then
                                Else
                                    drPrevtempAttDetail("Status") = "Absent"
                                    drPrevtempAttDetail("StatusCode") = "A"
                                    drPrevtempAttDetail("Absent") = 1
                                    drPrevtempAttDetail("Weeklyoff") = 0
                                    drPrevtempAttDetail("Holiday") = 0
                                End If
                                ' Stepping one day back each pass lets a run of consecutive off
                                ' days all be converted. If Monday is absent and Saturday and
                                ' Sunday are unworked weekly offs before a worked Friday, both
                                ' weekend days become Absent.
                                dtAttDate = DateAdd(DateInterval.Day, -1, dtAttDate)
                            Else
                                bLoopStatus = False
                            End If
                        End While
                    End If

                    stLogtofile += vbCrLf + "IsMarkAsAbsentIfBothPreAndSuffixDayAbsent  Begin: " + Now.ToString("HH:mm:ss.fff")
                    ' The sandwich rule runs only when neither of the other two off-day rules is
                    ' enabled, and only for a full absence of exactly 1.
                    If objAttendenceLogs.IsMarkAsAbsentIfBothPreAndSuffixDayAbsent And Not objAttendenceLogs.IsPreDayMarkAsAbsent And Not objAttendenceLogs.MarkWOandHAsAbsent Then
                        If objAttendenceLogs.Absent = 1 And objAttendenceLogs.IsOnLeave = False And objAttendenceLogs.WeeklyOff = 0 And objAttendenceLogs.Holiday = 0 Then
                            Dim bLoopStatus As Boolean = True
                            Dim dtAttDate As Date = DateAdd(DateInterval.Day, -1, objAttendenceLogs.AttendanceDate)
                            Dim dtAttDateStr As String = ""
                            Dim dtAttDateStrfinal As String = ""
                            Dim PrevdayIsAbsent As Boolean = False
                            Dim drPrevAttDetail As DataRow = Nothing
                            While bLoopStatus = True
                                drPrevAttDetail = Nothing
                                drPrevAttDetail = GetAttendanceDetail(dtAttDate.ToString("yyyy-MM-dd"), GlobalAttendanceLogsDataset.Tables(0), objAttendenceLogs.EmployeeId.ToString)
                                If drPrevAttDetail Is Nothing Then
                                    bLoopStatus = False
                                ElseIf (CInt(drPrevAttDetail("Weeklyoff")) = 1 Or CInt(drPrevAttDetail("Holiday")) = 1) Then
                                    If CDbl(drPrevAttDetail("Present")) = 0 Then
                                        dtAttDateStr = dtAttDateStr + Convert.ToDateTime(drPrevAttDetail("AttendanceDate")).ToString("yyyy-MM-dd") + ","
                                        dtAttDate = DateAdd(DateInterval.Day, -1, dtAttDate)
                                    Else
                                        bLoopStatus = False
                                    End If
                                Else
                                    ' The first normal day before the run of off days decides the
                                    ' outcome. Only if that day had nothing present and was not
                                    ' leave are the collected off days sandwiched between two
                                    ' absences.
                                    bLoopStatus = False
                                    If CDbl(drPrevAttDetail("Present")) = 0 And Not CBool(drPrevAttDetail("IsOnLeave")) Then
                                        PrevdayIsAbsent = True
                                    End If
                                End If
                            End While
                            stLogtofile += vbCrLf + "AttOldDates Begin: " + Now.ToString("HH:mm:ss.fff")
                            ' If no off days were collected, or the walk ended on a missing row,
                            ' nothing is changed. The trailing comma is trimmed before splitting,
                            ' so no empty date is looked up.
                            If dtAttDateStr <> "" And PrevdayIsAbsent Then
                                dtAttDateStrfinal = dtAttDateStr.Substring(0, dtAttDateStr.Length - 1)
                                Dim dtoldDate As String() = dtAttDateStrfinal.Split(","c)
                                ' Tuesday absent, Monday an unworked holiday, Sunday an unworked
                                ' weekly off and Saturday absent without leave collects Monday and
                                ' Sunday. Both are then rewritten as absences.
                                For i As Integer = 0 To dtoldDate.Length - 1
                                    Dim drPrevtempAttDetail As DataRow = Nothing
                                    drPrevtempAttDetail = GetTempAttendanceDetail(dtoldDate(i).ToString(), GlobalAttendanceLogsDataset.Tables(0), objAttendenceLogs.EmployeeId.ToString)
                                    If drPrevtempAttDetail Is Nothing Then
                                        Continue For
                                    Else
                                        drPrevtempAttDetail("Status") = "Absent"
                                        drPrevtempAttDetail("StatusCode") = "A"
                                        drPrevtempAttDetail("Absent") = 1
                                        drPrevtempAttDetail("Weeklyoff") = 0
                                        drPrevtempAttDetail("Holiday") = 0
                                    End If

                                Next
                            End If
                        End If
                    End If
                    Try
                        stLogtofile += vbCrLf + "GlobalAttendanceLogsDataset  AcceptChanges Begin: " + Now.ToString("HH:mm:ss.fff")
                        ' AcceptChanges commits every edit made to earlier rows above, leaving
                        ' them marked unchanged, before the new row is added.
                        GlobalAttendanceLogsDataset.Tables(0).AcceptChanges()
                        stLogtofile += vbCrLf + "GlobalAttendanceLogsDataset  Add: " + Now.ToString("HH:mm:ss.fff")
                        ' Add throws if the new row breaks a constraint, such as a duplicate
                        ' primary key. That exception is caught here, and the day is left unsaved.
                        GlobalAttendanceLogsDataset.Tables(0).Rows.Add(TempDr)
                    Catch ex As Exception

                    End Try
                End If
            Catch ex As Exception
            End Try
            stLogtofile += vbCrLf + "EmployeeDataSet  Begin: " + Now.ToString("HH:mm:ss.fff")
        End Sub
        ''' <summary>
        ''' Rows.Find needs the table's primary key to be the two columns in the order EmployeeId
        ''' then AttendanceDate, and it throws if the table has no primary key. It returns Nothing
        ''' when no row matches.
        ''' </summary>
        Public Shared Function GetAttendanceDetail(ByVal AttDate As String, ByVal dt_Att As DataTable, ByVal EmployeeId As String) As DataRow
            Dim dr As DataRow = Nothing
            dr = dt_Att.Rows.Find(New Object() {EmployeeId, AttDate})
            Return dr
        End Function
        Public Shared Function GetAttendanceUpdatedDetail(ByVal AttDate As String, ByVal dt_Att As DataTable, ByVal EmployeeId As String) As DataRow
            Return dt_Att.Rows.Find(New Object() {EmployeeId, AttDate})
        End Function

        ''' <summary>
        ''' EmployeeId is inserted unquoted, so the filter compares it numerically. AttendanceDate
        ''' is wrapped in # delimiters as a date literal. If several rows match, only the first is
        ''' returned; if none match, Nothing is returned.
        ''' </summary>
        Public Shared Function GetTempAttendanceDetail(ByVal AttDate As String, ByVal dt_Att As DataTable, ByVal EmployeeId As String) As DataRow
            Dim dr As DataRow
            Dim drs As DataRow()
            dr = Nothing
            drs = dt_Att.Select("EmployeeId=" & EmployeeId & " and AttendanceDate=#" & AttDate & "#")
            If drs.Length > 0 Then
                dr = drs(0)
            End If
            Return dr
        End Function

        ''' <summary>
        ''' Returns Assigned Shift
        ''' 2- Fixed Shift
        ''' </summary>
        ''' <param name="AttendanceDate"></param>
        ''' <param name="EmployeeId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetEmployeeAssignedShift(ByVal GlobalDataSet As DataSet, ByVal LocalDataset As DataSet, ByVal AttendanceDate As String, ByVal EmployeeId As Integer) As Integer
            ' Zero means no shift was found. The fixed-shift setting is read from the first
            ' MasterSettings row, which must exist.
            Dim ShiftId As Integer = 0
            If CBool(GlobalDataSet.Tables("MasterSettings").Rows(0)("IsFixedShift")) = True Then
                Return 2
            End If
            ' The local sources are tried in priority order: roster first, then employee shift,
            ' then department shift. Each is used only if it holds exactly one row, so a source
            ' with two or more rows is skipped as if empty.
            If LocalDataset.Tables("EmpShiftFromRosters").Rows.Count = 1 Then
                ShiftId = CInt(LocalDataset.Tables("EmpShiftFromRosters").Rows(0)("ShiftId"))
            ElseIf LocalDataset.Tables("EmployeeShift").Rows.Count = 1 Then
                ShiftId = CInt(LocalDataset.Tables("EmployeeShift").Rows(0)("ShiftId"))
            ElseIf LocalDataset.Tables("DepartmentShift").Rows.Count = 1 Then
                ShiftId = CInt(LocalDataset.Tables("DepartmentShift").Rows(0)("ShiftId"))
            End If
            If ShiftId <> 0 Then
                ' If the shift appears anywhere in the global roster table, a row for this
                ' employee, date and shift is also looked up. A single match keeps that row's
                ' ShiftId.
                Dim drGlobalEmpShiftFromRosters As DataRow() = GlobalDataSet.Tables("EmpShiftFromRosters").Select("ShiftId = " & ShiftId)
                If drGlobalEmpShiftFromRosters.Count > 0 Then
                    Dim drEmpShiftFromRosters = GlobalDataSet.Tables("EmpShiftFromRosters").Select("ShiftDate = #" & CDate(AttendanceDate).ToString("yyyy-MM-dd") & "# and ShiftId=" & ShiftId & " and EmployeeId=" & EmployeeId)
                    If drEmpShiftFromRosters.Count = 1 Then
                        ShiftId = CInt(drEmpShiftFromRosters(0)("ShiftId"))
                    End If
                End If
            End If

            If ShiftId <> 0 Then
                ' A shift of type ShiftCalendar is a calendar, not a real shift. Its id is
                ' replaced by the shift the calendar assigns for this date, but only when exactly
                ' one calendar row matches.
                Dim drGlboalShiftdetails As DataRow() = GlobalDataSet.Tables("ShiftDetails").Select("ShiftId = " & ShiftId & " and ShiftType='ShiftCalendar'")
                If drGlboalShiftdetails.Count > 0 Then
                    Dim drGlboalShiftCalendarAssign = GlobalDataSet.Tables("ShiftCalendershift").Select("ShiftDate = #" & CDate(AttendanceDate).ToString("yyyy-MM-dd") & "# and ShiftCalendarId=" & ShiftId)
                    If drGlboalShiftCalendarAssign.Count = 1 Then
                        ShiftId = CInt(drGlboalShiftCalendarAssign(0)("ShiftId"))
                    End If
                End If
            End If

            ' A single schedule row overrides every earlier result, including a calendar-resolved
            ' shift.
            If LocalDataset.Tables("EmployeeShiftSchedule").Rows.Count = 1 Then
                ShiftId = CInt(LocalDataset.Tables("EmployeeShiftSchedule").Rows(0)("ShiftId"))
            End If

            Return ShiftId
        End Function

    End Class

End Namespace
