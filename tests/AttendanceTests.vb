Imports eTimeTrackLiteLibrary.Data.Master

' Attendance calculation.
Public Class AttendanceTests
    ''' <summary>
    ''' A company with a holiday on Friday 2024-03-08, a category (grace 10, half day under 240,
    ''' absent under 120, Sunday weekly off, overtime = duration - shift hours from 30 minutes),
    ''' the fixed 09:00-18:00 shift, one employee (device code 101) and punches stored through
    ''' AddDeviceLogs. Returns the employee id.
    ''' </summary>
    Friend Shared Function NewEmployeeWithPunches(Optional ByVal strCode As String = "101") As Integer
        ' Fixed-shift mode gives every employee shift 2. The last test here shows this when
        ' GetEmployeeAssignedShift returns 2 once IsFixedShift is 1.
        Execute("update MasterSettings set IsFixedShift=1, PunchBeginDuration=240, MinDiffBetweenTwoPunch=5")
        ' Shift 2 runs 540 minutes, and overtime is measured against that figure: a 660-minute day
        ' gives 660 - 540 = 120.
        Execute("update Shifts set BeginTime='09:00', EndTime='18:00', ShiftDuration=540, PunchBeginDuration=0, PunchEndDuration=0 where ShiftId=2")
        ' Seeding runs only while Companies is empty, so a later call in the same database adds
        ' just another employee and reuses company, department and category 1 and gate device 4.
        If Query("select * from Companies").Rows.Count = 0 Then
            Execute("insert into Companies (CompanyFName, CompanySName) values ('Acme Limited', 'Acme')")
            Execute("insert into Departments (DepartmentFName, DepartmentSName) values ('Stores', 'ST')")
            ' The category as a caller saves it: its Yes/No rules given as text.
            Dim objError As New ErrorObj
            ' AddCategory reports its outcome through objError, and an empty Message afterwards is
            ' the success signal.
            CategoryManagement.AddCategory(New Category With {.CategoryFName = "General", .CategorySName = "GEN", .OvertimeFormula = "Total Duration - Shift Hours",
                .MinOT = "30", .MaxOT = "0", .GraceTime = "10", .EarlyGoingGraceTime = "0", .ConsiderFirstLastPunch = "0", .ConsiderEarlyPunch = "True",
                .ConsiderLatePunch = "True", .SundayWeeklyOff = "True", .SaturdayWeeklyOff = "False", .WhichSaturday = "All", .CalculateHalfDay = "True",
                .HalfDayMins = "240", .CalculateAbsentDay = "True", .AbsentDayMins = "120", .PCalculateHalfDay = "False", .PCalculateAbsentDay = "False",
                .DeductBreakHours = "False", .TransferHPintoCompOff = "False", .TransferWOPintoCompOff = "False", .ForMissedPunch = "False", .WeeklyOff1 = "0",
                .WeeklyOff2 = "6", .MarkWOandHAsAbsent = "0", .MarkAsAbsentForLate = "0", .ContiousLateDay = "0", .MarkWOandHAsPreDayAbsent = "0",
                .MarkWOandHAsBothDayAbsent = "0"}, objError)
            Assert.Equal("", objError.Message)
            ' Devices 1 to 3 are the manual-entry and Mobile devices, so the gate is 4.
            Execute("insert into Devices (DeviceFName, DeviceSName, SerialNumber, DeviceDirection, DeviceType) values ('Gate', 'G1', 'SN1', 'altinout', 'Attendance')")
            ' The holiday has company 1 and empty HolidayGroups, and the test later expects that
            ' day's status to be H.
            Execute("insert into Holidays (HolidayName, CompanyId, HolidayDate, HolidayGroups) values ('Founders Day', 1, '2024-03-08', '')")
        End If
        ' strCode is spliced into the SQL unquoted as NumericCode, so it must be numeric. It also
        ' becomes EmployeeCodeInDevice, the value each punch below carries as DeviceEmpCode.
        Execute("insert into Employees (EmployeeName, EmployeeCode, EmployeeCodeInDevice, StringCode, NumericCode, CompanyId, DepartmentId, CategoryId, Status, DOJ, DOR, RecordStatus) values ('Asha " & strCode & "', 'E" & strCode & "', '" & strCode & "', 'E', " & strCode & ", 1, 1, 1, 'Working', '2020-01-01', '3000-01-01', 1)")
        ' Takes the highest EmployeeId as the row just inserted.
        Dim intEmployeeId As Integer = CInt(Query("select max(EmployeeId) from Employees").Rows(0)(0))
        ' Mon 4th on time; Tue 5th late; Wed 6th none; Thu 7th until 20:00; Fri 8th holiday;
        ' Sat 9th none; Sun 10th weekly off.
        For Each strPunch As String In {"2024-03-04 08:55:00", "2024-03-04 18:05:00", "2024-03-05 09:40:00", "2024-03-05 18:00:00", "2024-03-07 09:00:00", "2024-03-07 20:00:00"}
            ' Each punch goes to gate device 4 with its time as text, and AddDeviceLogs must leave
            ' objError empty.
            Dim objLog As New DeviceLogs With {.DeviceId = 4, .DeviceEmpCode = strCode, .LogDateInString = strPunch, .DownloadDate = "2024-03-11 10:00:00"}
            Dim objError As New ErrorObj
            DeviceManagement.AddDeviceLogs(objLog, objError)
            Assert.Equal("", objError.Message)
        Next
        Return intEmployeeId
    End Function

    ''' <summary>
    ''' Runs the calculation for one employee over Monday to Sunday of the test week inside an
    ''' opened connection. An empty returned string means success.
    ''' </summary>
    Friend Shared Sub Calculate(ByVal intEmployeeId As Integer)
        Dim objConnection = CalculateAttendenceManagement.OpenCalculateEmployeeAttendanceConnection()
        Dim dsGlobal As DataSet = Nothing
        Assert.Equal("", CalculateAttendenceManagement.CalculateEmployeeAttendance(intEmployeeId, #3/4/2024#, #3/10/2024#, dsGlobal, "EmployeeId=" & intEmployeeId, objConnection))
        CalculateAttendenceManagement.CloseCalculateEmployeeAttendanceConnection(objConnection)
    End Sub

    Private Shared Function Days(ByVal intEmployeeId As Integer) As DataTable
        ' The #...# literal is MS Access date syntax. Ordering by date makes row 0 Monday and row
        ' 6 Sunday, which every index-based assertion relies on.
        Return Query("select * from AttendanceLogs where EmployeeId=" & intEmployeeId & " and AttendanceDate >= #2024-03-04# order by AttendanceDate")
    End Function

    <Fact>
    Public Sub CalculatesPresentLateAbsentHolidayWeeklyOffAndOvertime()
        NewDatabase()
        Dim intEmployeeId As Integer = NewEmployeeWithPunches()
        Calculate(intEmployeeId)
        Dim dt As DataTable = Days(intEmployeeId)
        ' Seven rows means one per calendar day, including the Wednesday and Saturday with no
        ' punches.
        Assert.Equal(7, dt.Rows.Count)
        Dim strStatus As String = String.Join("|", dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("StatusCode"))))
        ' Tuesday stays P because 09:40 to 18:00 is 500 minutes, above the 240-minute half-day
        ' limit. Saturday is A because the category keeps Saturday as a working day.
        Assert.Equal("P|P|A|P|H|A|WO", strStatus)
        ' 08:55 to 18:05 is 550 minutes. 550 - 540 = 10 is below the 30-minute overtime minimum,
        ' so overtime stays 0.
        Assert.Equal(550, CInt(dt.Rows(0)("Duration")))
        Assert.Equal(0, CInt(dt.Rows(0)("LateBy")))
        Assert.Equal(0, CInt(dt.Rows(0)("OverTime")))
        ' A 09:40 arrival against the 09:00 start is 40 minutes late, and the 10-minute grace is
        ' not subtracted from the figure.
        Assert.Equal(40, CInt(dt.Rows(1)("LateBy")))
        Assert.Equal(1.0, CDbl(dt.Rows(2)("Absent")))
        ' 09:00 to 20:00 is 660 minutes. 660 - 540 = 120 is above the 30-minute minimum, so all of
        ' it counts as overtime.
        Assert.Equal(660, CInt(dt.Rows(3)("Duration")))
        Assert.Equal(120, CInt(dt.Rows(3)("OverTime")))
        ' The holiday counts no absence even though nobody punched that day.
        Assert.Equal(0.0, CDbl(dt.Rows(4)("Absent")))

        ' A second calculation replaces the rows; the service's calculation gives the same ones.
        Calculate(intEmployeeId)
        Assert.Equal(7, Days(intEmployeeId).Rows.Count)
        ' The service path gets empty strings for its remaining arguments and must give the same
        ' statuses and Thursday overtime.
        ServiceManagement.CalculateAttendanceProcess(#3/4/2024#, #3/10/2024#, "", "", "")
        Dim dtService As DataTable = Days(intEmployeeId)
        Assert.Equal(7, dtService.Rows.Count)
        Assert.Equal(strStatus, String.Join("|", dtService.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("StatusCode")))))
        Assert.Equal(120, CInt(dtService.Rows(3)("OverTime")))

        ' GetAttendanceDetail finds a day by employee and date.
        dt.PrimaryKey = {dt.Columns("EmployeeId"), dt.Columns("AttendanceDate")}
        ' The lookup goes through the primary key set just above, with date and employee id passed
        ' as text. Tuesday's row carries the 40 late minutes.
        Assert.Equal(40, CInt(CalculateAttendenceManagement.GetAttendanceDetail("2024-03-05", dt, CStr(intEmployeeId))("LateBy")))
        ' A date outside the table yields Nothing.
        Assert.Null(CalculateAttendenceManagement.GetAttendanceDetail("2024-02-05", dt, CStr(intEmployeeId)))

        ' The category's Sunday weekly off reads back on, and a worked Sunday is a weekly off worked.
        Dim objCategory As New Category With {.CategoryId = 1}
        CategoryManagement.GetCategoryDetailsById(objCategory, New ErrorObj)
        ' SundayWeeklyOff comes back as text, which CBool turns into True.
        Assert.True(CBool(objCategory.SundayWeeklyOff))
        For Each strPunch As String In {"2024-03-10 10:00:00", "2024-03-10 14:00:00"}
            DeviceManagement.AddDeviceLogs(New DeviceLogs With {.DeviceId = 4, .DeviceEmpCode = "101", .LogDateInString = strPunch, .DownloadDate = strPunch}, New ErrorObj)
        Next
        Calculate(intEmployeeId)
        Dim drSunday As DataRow = Days(intEmployeeId).Rows(6)
        Assert.Equal("WOP", drSunday("StatusCode"))
        ' A worked weekly off keeps WeeklyOff at 1 while the status becomes WOP.
        Assert.Equal(1, CInt(drSunday("WeeklyOff")))
    End Sub

    <Fact>
    Public Sub KeepsCorrectedOvertimeAndRefusesUnknownEmployee()
        NewDatabase()
        Dim intEmployeeId As Integer = NewEmployeeWithPunches()
        ' This is a stored correction for Thursday, with overtime and preserved overtime both
        ' saved as the text 45, plus a remark.
        Execute("insert into AttendanceLogUpdateDetails (EmployeeId, AttendanceDate, AttendanceRemarks, AttendanceOverTime, OTPreserved) values (" & intEmployeeId & ", '2024-03-07', 'Approved by HR', '45', '45')")
        Calculate(intEmployeeId)
        Dim drThursday As DataRow = Days(intEmployeeId).Rows(3)
        ' The correction wins over the 120 minutes the punches would give, and its remark is
        ' copied onto the day.
        Assert.Equal(45, CInt(drThursday("OverTime")))
        Assert.Equal("Approved by HR", CStr(drThursday("Remarks")))
        ' The calculation finds the correction by employee and date, as GetAttendanceDetail does.
        Dim dtUpdated As DataTable = Query("select * from ( " & DatabaseConnection.vw_AttendanceUpdatedLogs & " ) a")
        dtUpdated.PrimaryKey = {dtUpdated.Columns("EmployeeId"), dtUpdated.Columns("AttendanceDate")}
        ' OTPreserved comes back as text, hence the comparison with a string.
        Assert.Equal("45", CalculateAttendenceManagement.GetAttendanceUpdatedDetail("2024-03-07", dtUpdated, CStr(intEmployeeId))("OTPreserved"))
        Assert.Null(CalculateAttendenceManagement.GetAttendanceUpdatedDetail("2024-03-06", dtUpdated, CStr(intEmployeeId)))

        Dim objConnection = CalculateAttendenceManagement.OpenCalculateEmployeeAttendanceConnection()
        ' An id 50 past the only employee has no Employees row. The calculation must return a
        ' message even with Nothing passed as the dataset.
        Assert.NotEqual("", CalculateAttendenceManagement.CalculateEmployeeAttendance(intEmployeeId + 50, #3/4/2024#, #3/10/2024#, Nothing, "EmployeeId=" & intEmployeeId + 50, objConnection))
        CalculateAttendenceManagement.CloseCalculateEmployeeAttendanceConnection(objConnection)
        ' The refused calculation writes no attendance rows for that id.
        Assert.Equal(0, Query("select * from AttendanceLogs where EmployeeId=" & intEmployeeId + 50).Rows.Count)
    End Sub

    <Fact>
    Public Sub AssignedShiftFollowsFixedSettingThenScheduleThenEmployeeShift()
        ' These hand-built tables involve no database. IsFixedShift starts at 0, and each shift
        ' table holds only a ShiftId column.
        Dim dsGlobal As New DataSet
        dsGlobal.Tables.Add("MasterSettings").Columns.Add("IsFixedShift", GetType(Integer))
        dsGlobal.Tables("MasterSettings").Rows.Add(0)
        dsGlobal.Tables.Add("EmpShiftFromRosters").Columns.Add("ShiftId", GetType(Integer))
        dsGlobal.Tables.Add("ShiftDetails").Columns.Add("ShiftId", GetType(Integer))
        dsGlobal.Tables("ShiftDetails").Columns.Add("ShiftType")
        Dim dsLocal As New DataSet
        For Each strTable As String In {"EmpShiftFromRosters", "EmployeeShift", "DepartmentShift", "EmployeeShiftSchedule"}
            dsLocal.Tables.Add(strTable).Columns.Add("ShiftId", GetType(Integer))
        Next
        ' With only an employee shift present, its shift 5 is returned.
        dsLocal.Tables("EmployeeShift").Rows.Add(5)
        Assert.Equal(5, CalculateAttendenceManagement.GetEmployeeAssignedShift(dsGlobal, dsLocal, "2024-03-04", 1))
        ' A schedule row takes precedence over the employee shift, giving 7.
        dsLocal.Tables("EmployeeShiftSchedule").Rows.Add(7)
        Assert.Equal(7, CalculateAttendenceManagement.GetEmployeeAssignedShift(dsGlobal, dsLocal, "2024-03-04", 1))
        ' Turning on the fixed setting overrides both tables and yields shift 2.
        dsGlobal.Tables("MasterSettings").Rows(0)("IsFixedShift") = 1
        Assert.Equal(2, CalculateAttendenceManagement.GetEmployeeAssignedShift(dsGlobal, dsLocal, "2024-03-04", 1))
    End Sub
End Class
