' Two shared helpers fill attendance-calculation objects from DataSets the caller has already
' loaded, without querying the database themselves. LoadCategoryDetails copies a category's
' settings from the first row of the "Employee&CategoryDetails" table. GetShiftDetails finds the
' "ShiftDetails" row for the ShiftId already set on the Shift, then anchors its clock times to the
' log's AttendanceDate. Both change the passed object in place, so the caller must set
' objShift.ShiftId and the log's AttendanceDate first. Clock times are kept as zero-padded "HH:mm"
' strings, so comparing them as text gives the same order as the clock.
Imports System.Data
Imports System.Data.SqlClient
Imports eTimeTrackLiteLibrary.DB.Manage
Imports eTimeTrackLiteLibrary.DB
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Manage.Enums
Imports eTimeTrackLiteLibrary.Data.Transaction
Imports eTimeTrackLiteLibrary.Common

Namespace Manage
Partial Public Class CalculateAttendenceManagement

#Region "Private methods"

    ''' <summary>
    ''' This methods load the basic setup info into category object.
    ''' </summary>
    Private Shared Sub LoadCategoryDetails(ByVal LocalDataset As DataSet, ByRef objCategory As Category)
        ' Only row 0 is read and any further rows are ignored; an empty table makes Rows(0) throw.
        ' Columns read here without an IsDBNull check go straight through CBool or CInt, so a
        ' DBNull in any of them throws InvalidCastException.
        objCategory.CategoryFName = LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("CategoryFName")
        objCategory.CategorySName = LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("CategorySName")
        objCategory.ConsiderEarlyPunch = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("ConsiderEarlyPunch"))
        objCategory.ConsiderFirstLastPunch = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("ConsiderFirstLastPunch"))
        objCategory.ConsiderLatePunch = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("ConsiderLatePunch"))
        objCategory.DeductBreakHours = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("DeductBreakHours"))
        objCategory.GraceTime = CInt(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("GraceTime"))
        objCategory.HalfDayMins = CInt(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("HalfDayMins"))
        ' This column is converted through its string form, so a value stored as numeric text such
        ' as "240" still converts to 240.
        objCategory.AbsentDayMins = CInt(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("AbsentDayMins").ToString)
        objCategory.MinOT = CInt(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("MinOT"))
        objCategory.SaturdayWeeklyOff = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("SaturdayWeeklyOff"))
        ' OvertimeFormula and WhichSaturday are assigned from the raw Object value, so they depend
        ' on implicit conversion to the property types.
        objCategory.OvertimeFormula = LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("OTFormula")
        objCategory.SundayWeeklyOff = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("SundayWeeklyOff"))
        objCategory.WhichSaturday = LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("WhichSaturday")
        objCategory.CalculateHalfDay = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("CalculateHalfDay"))
        objCategory.CalculateAbsentDay = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("CalculateAbsentDay"))
        objCategory.TransferHPintoCompOff = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("TransferHPintoCompOff"))
        objCategory.TransferWOPintoCompOff = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("TransferWOPintoCompOff"))
        objCategory.ForMissedPunch = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("ForMissedPunch"))
        objCategory.MarkWOandHAsAbsent = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("MarkWOandHAsAbsent"))
        objCategory.MarkWOandHAsPreDayAbsent = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("MarkWOandHAsPreDayAbsent"))
        ' From here on, optional columns are checked for DBNull first, so a missing value becomes
        ' False or 0 instead of throwing.
        If IsDBNull(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("MarkHalfDayForLate")) Then
            objCategory.ChkMarkHalfDayLate = False
        Else
            objCategory.ChkMarkHalfDayLate = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("MarkHalfDayForLate"))
        End If
        If IsDBNull(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("MarkHalfDayForEarlyGoing")) Then
            objCategory.ChkMarkEarlyGoing = False
        Else
            objCategory.ChkMarkEarlyGoing = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("MarkHalfDayForEarlyGoing"))
        End If
        objCategory.MarkHalfDayLateMins = 0
        If IsDBNull(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("HalfDayLateByMins")) Then
            objCategory.MarkHalfDayLateMins = 0
        Else
            objCategory.MarkHalfDayLateMins = CInt(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("HalfDayLateByMins"))
        End If
        If IsDBNull(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("HalfDayEarlyGoingMins")) Then
            objCategory.MarkHalfDayEarlyGoingMins = 0
        Else
            objCategory.MarkHalfDayEarlyGoingMins = CInt(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("HalfDayEarlyGoingMins"))
        End If
        If IsDBNull(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("MarkWOandHAsBothDayAbsent")) Then
            objCategory.MarkWOandHAsBothDayAbsent = False
        Else
            objCategory.MarkWOandHAsBothDayAbsent = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("MarkWOandHAsBothDayAbsent"))
        End If

        ' ContiousLateDay and AbsentDayType are read only when MarkAsAbsentForLate is true;
        ' otherwise they keep whatever values the object already held.
        objCategory.MarkAsAbsentForLate = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("MarkAsAbsentForLate"))
        If objCategory.MarkAsAbsentForLate Then
            objCategory.ContiousLateDay = CInt(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("ContiousLateDay"))
            objCategory.AbsentDayType = LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("AbsentDayType")
        End If


        ' For the P-prefixed minute fields, MaxOT and EarlyGoingGraceTime, the field is set to 0
        ' before the null check, so a DBNull column leaves it at 0.
        objCategory.PCalculateHalfDay = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("PCalculateHalfDay"))
        objCategory.PCalculateAbsentDay = CBool(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("PCalculateAbsentDay"))
        objCategory.PHalfDayMins = 0
        If Not IsDBNull(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("PHalfDayMins")) Then
            objCategory.PHalfDayMins = CInt(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("PHalfDayMins"))
        End If
        objCategory.PAbsentDayMins = 0
        If Not IsDBNull(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("PAbsentDayMins")) Then
            objCategory.PAbsentDayMins = CInt(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("PAbsentDayMins").ToString)
        End If
        objCategory.EarlyGoingGraceTime = 0
        If Not IsDBNull(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("EarlyGoingGraceTime")) Then
            objCategory.EarlyGoingGraceTime = CInt(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("EarlyGoingGraceTime"))
        End If
        objCategory.MaxOT = 0
        If Not IsDBNull(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("MaxOT")) Then
            objCategory.MaxOT = CInt(LocalDataset.Tables("Employee&CategoryDetails").Rows(0)("MaxOT"))
        End If
    End Sub

    ''' <summary>
    ''' The ShiftId is joined into the DataTable.Select filter text, for example "ShiftId = 3". Only
    ''' the first matching row is used.
    ''' </summary>
    Private Shared Sub GetShiftDetails(ByVal GlobalDataset As DataSet, ByVal objAttendanceLog As AttendenceLogs, ByRef objShift As Shift)
        Dim result() As DataRow
        result = GlobalDataset.Tables("ShiftDetails").Select("ShiftId = " & objShift.ShiftId)
        ' Any exception, including no row matching ShiftId, ends the loading here and is passed to
        ' the caller. Fields assigned before the failure keep their new values.
        Try
            ' CDate reads the stored time and "HH:mm" reduces it to a 24-hour clock string, so a
            ' stored 21:00 becomes "21:00" whatever date part it carries.
            objShift.ShiftBeginTime = CDate(result(0).Item("BeginTime")).ToString("HH:mm")
            objShift.ShiftEndTime = CDate(result(0).Item("EndTime")).ToString("HH:mm")
            objShift.Break1 = result(0).Item("Break1")
            objShift.Break2 = result(0).Item("Break2")
            objShift.punchEndDuration = CInt(result(0).Item("punchEndDuration"))
            objShift.PunchBeginDuration = CInt(result(0).Item("PunchBeginDuration"))
            ' The date and the time text are joined into one string and parsed back with CDate,
            ' which follows the current culture's date format.
            objShift.ShiftBeginDateTime = CDate(objAttendanceLog.AttendanceDate & " " & objShift.ShiftBeginTime)
            ' FlexibleShift and PreviousDay default to 0 when their columns are DBNull.
            objShift.FlexibleShift = 0
            If Not IsDBNull(result(0).Item("IsFlexibleShift")) Then
                objShift.FlexibleShift = result(0).Item("IsFlexibleShift")
            End If
            objShift.PreviousDay = 0
            If Not IsDBNull(result(0).Item("PreviousDay")) Then
                objShift.PreviousDay = result(0).Item("PreviousDay")
            End If
            ' IsGraceTimeApplicable has no null check. GraceTime stays 0 unless the flag is true
            ' and the column holds a value.
            objShift.IsGraceTimeApplicable = result(0).Item("IsGraceTimeApplicable")
            objShift.GraceTime = 0
            If objShift.IsGraceTimeApplicable = True Then
                If Not IsDBNull(result(0).Item("GraceTime")) Then
                    objShift.GraceTime = CInt(result(0).Item("GraceTime"))
                End If
            End If
            ' The PartialDay fields are set only when partial day applies; otherwise they keep
            ' their earlier values.
            objShift.IsPartialDayApplicable = result(0).Item("IsPartialDayApplicable")
            If objShift.IsPartialDayApplicable Then
                objShift.PartialDay = CInt(result(0).Item("PartialDay"))
                objShift.PartialDayBeginTime = result(0).Item("PartialDayBeginTime")
                objShift.PartialDayEndTime = result(0).Item("PartialDayEndTime")
            End If

            ' A begin time that is greater than the end time as text marks an overnight shift. For
            ' begin "22:00" and end "06:00", "22:00" > "06:00", so the end is placed at 06:00 on
            ' the day after AttendanceDate. Equal times take the same-day branch, which gives a
            ' zero-length shift.
            If (objShift.ShiftBeginTime > objShift.ShiftEndTime) Then
                objShift.ShiftEndDateTime = CDate(DateAdd(DateInterval.Day, 1, objAttendanceLog.AttendanceDate) & " " & objShift.ShiftEndTime)
            Else
                objShift.ShiftEndDateTime = CDate(objAttendanceLog.AttendanceDate & " " & objShift.ShiftEndTime)
            End If
            ' If a break time fails to parse, it falls back to "00:00" and loading continues.
            If objShift.Break1 = True Then
                Try
                    objShift.Break1BeginTime = CDate(result(0).Item("Break1BeginTime")).ToString("HH:mm")
                Catch ex As Exception
                    objShift.Break1BeginTime = "00:00"
                End Try
                Try
                    objShift.Break1EndTime = CDate(result(0).Item("Break1EndTime")).ToString("HH:mm")
                Catch ex As Exception
                    objShift.Break1EndTime = "00:00"
                End Try
                ' A break that starts after the shift begins starts on AttendanceDate. Its end
                ' moves to the next day when the end is not later than the start: for a 20:00
                ' shift with a 23:30–00:30 break, the break begins on the day and ends the next
                ' day. A break starting at or before the shift begin is placed wholly on the next
                ' day: for a 22:00 shift with a 02:00–02:30 break, both ends fall on the following
                ' day. A "00:00" fallback never compares greater, so it always lands on the next
                ' day.
                If (objShift.Break1BeginTime > objShift.ShiftBeginTime) Then
                    If objShift.Break1BeginTime < objShift.Break1EndTime Then
                        objShift.Break1BeginDateTime = CDate(objAttendanceLog.AttendanceDate & " " & objShift.Break1BeginTime)
                        objShift.Break1EndDateTime = CDate(objAttendanceLog.AttendanceDate & " " & objShift.Break1EndTime)
                    Else
                        objShift.Break1BeginDateTime = CDate(objAttendanceLog.AttendanceDate & " " & objShift.Break1BeginTime)
                        objShift.Break1EndDateTime = CDate(DateAdd(DateInterval.Day, 1, objAttendanceLog.AttendanceDate) & " " & objShift.Break1EndTime)
                    End If
                Else
                    objShift.Break1BeginDateTime = CDate(DateAdd(DateInterval.Day, 1, objAttendanceLog.AttendanceDate) & " " & objShift.Break1BeginTime)
                    objShift.Break1EndDateTime = CDate(DateAdd(DateInterval.Day, 1, objAttendanceLog.AttendanceDate) & " " & objShift.Break1EndTime)
                End If

            End If
            ' Break2 is placed with the same rules as Break1, including the "00:00" fallback and
            ' the next-day cases.
            If objShift.Break2 = True Then
                Try
                    objShift.Break2BeginTime = CDate(result(0).Item("Break2BeginTime")).ToString("HH:mm")
                Catch ex As Exception
                    objShift.Break2BeginTime = "00:00"
                End Try
                Try
                    objShift.Break2EndTime = CDate(result(0).Item("Break2EndTime")).ToString("HH:mm")
                Catch ex As Exception
                    objShift.Break2EndTime = "00:00"
                End Try
                If (objShift.Break2BeginTime > objShift.ShiftBeginTime) Then
                    If objShift.Break2BeginTime < objShift.Break2EndTime Then
                        objShift.Break2BeginDateTime = CDate(objAttendanceLog.AttendanceDate & " " & objShift.Break2BeginTime)
                        objShift.Break2EndDateTime = CDate(objAttendanceLog.AttendanceDate & " " & objShift.Break2EndTime)
                    Else
                        objShift.Break2BeginDateTime = CDate(objAttendanceLog.AttendanceDate & " " & objShift.Break2BeginTime)
                        objShift.Break2EndDateTime = CDate(DateAdd(DateInterval.Day, 1, objAttendanceLog.AttendanceDate) & " " & objShift.Break2EndTime)
                    End If
                Else
                    objShift.Break2BeginDateTime = CDate(DateAdd(DateInterval.Day, 1, objAttendanceLog.AttendanceDate) & " " & objShift.Break2BeginTime)
                    objShift.Break2EndDateTime = CDate(DateAdd(DateInterval.Day, 1, objAttendanceLog.AttendanceDate) & " " & objShift.Break2EndTime)
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
        result = Nothing
    End Sub

#End Region

End Class
End Namespace
