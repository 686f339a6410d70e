Imports eTimeTrackLiteLibrary.Data.Master

' Shifts and shift groups, shift calendars, employee shifts and schedules, extra-hour shifts.
Public Class ShiftTests
    ''' <summary>
    ''' Adds a shift of type Shift and asserts no error; only a shift beginning at 08:00 gets a
    ''' 12:00–13:00 first break. AddShift fills ShiftId on the object, which callers read from the
    ''' returned shift.
    ''' </summary>
    Private Shared Function AddShift(ByVal strFName As String, ByVal strSName As String, ByVal strBegin As String, ByVal strEnd As String) As Shift
        Dim objShift As New Shift With {.ShiftFullName = strFName, .ShiftShortName = strSName, .ShiftBeginTime = strBegin, .ShiftEndTime = strEnd, .ShiftType = "Shift"}
        If strBegin = "08:00" Then
            objShift.Break1 = True
            objShift.Break1BeginTime = "12:00"
            objShift.Break1EndTime = "13:00"
        End If
        Dim objError As New ErrorObj
        ShiftManagement.AddShift(objShift, objError)
        Assert.Equal("", objError.Message)
        Return objShift
    End Function

    ''' <summary>
    ''' Durations come back in minutes; the names list by type also holds a WO entry this test never
    ''' adds; a shift group reads its shifts back as ids and keeps a shift it holds from being
    ''' deleted.
    ''' </summary>
    <Fact>
    Public Sub AddsShiftsWithTheirDurationsListsThemByTypeAndGroupsThem()
        NewDatabase()
        Dim objError As New ErrorObj
        Dim objDay As Shift = AddShift("Day Shift", "DS", "08:00", "17:00")
        Dim objNight As Shift = AddShift("Night Shift", "NS", "22:00", "06:00")

        Dim dvShifts As DataView = Nothing
        ShiftManagement.GetShiftDetails(dvShifts, objError)
        Assert.Equal("", objError.Message)
        ' Only the two shifts added here are listed, though the type list below also has WO.
        Assert.Equal(2, dvShifts.Count)
        Assert.Equal("DS", dvShifts(0)("ShiftSName"))
        ' 08:00 to 17:00 is 9 h = 540 minutes; the one-hour break is reported on its own as 60 and
        ' is not subtracted.
        Assert.Equal(540, CInt(dvShifts(0)("ShiftDuration")))
        Assert.Equal(60, CInt(dvShifts(0)("Break1Duration")))
        ' The night shift crosses midnight: 2 h to midnight plus 6 h after it = 480 minutes.
        Assert.Equal(480, CInt(dvShifts(1)("ShiftDuration")))

        Dim lstShifts As New ArrayList
        ShiftManagement.GetShiftNamesListByShiftType("Shift", lstShifts, objError)
        ' Names are short names; WO is present in a new database without being added here.
        Assert.Equal({"DS", "NS", "WO"}, lstShifts.Cast(Of RecordList).Select(Function(r) r.Name).ToArray())

        ' Only the id is set; the call fills the rest from the stored row.
        Dim objRead As New Shift With {.ShiftId = objDay.ShiftId}
        ShiftManagement.GetShiftDetailsById(objRead, objError)
        Assert.Equal("08:00", objRead.ShiftBeginTime)
        Assert.True(objRead.Break1)

        Dim objGroup As New ShiftGroup With {.ShiftGroupFName = "Rotating", .ShiftGroupSName = "ROT",
            .ShiftList = New ArrayList From {New RecordList With {.Id = objDay.ShiftId}, New RecordList With {.Id = objNight.ShiftId}}}
        ' ShiftGroupId is filled on objGroup and used to read the group back.
        ShiftGroupManagement.AddShiftGroup(objGroup, objError)
        Assert.Equal("", objError.Message)
        Dim objGroupRead As New ShiftGroup With {.ShiftGroupId = objGroup.ShiftGroupId}
        ShiftGroupManagement.GetShiftGroupDetailsById(objGroupRead, objError)
        Assert.Equal("Rotating", objGroupRead.ShiftGroupFName)
        ' Read back, ShiftList holds the shift ids themselves, not RecordList items.
        Assert.Equal(New Object() {objDay.ShiftId, objNight.ShiftId}, objGroupRead.ShiftList.ToArray())
        ' The list as read back holds plain ids; saving it again keeps both shifts.
        ShiftGroupManagement.UpdateShiftGroup(objGroupRead, objError)
        Assert.Equal("", objError.Message)
        ' Still two rows, not four: the update replaces the group's shift rows rather than
        ' appending to them.
        Assert.Equal(2, Query("select * from ShiftGroupShifts").Rows.Count)
        Dim lstGroups As New ArrayList
        ShiftGroupManagement.GetShiftGroupNamesList(lstGroups, objError)
        Assert.Equal("ROT", CType(lstGroups(0), RecordList).Name)

        ' A shift a group holds is not deleted.
        ShiftManagement.DeleteShift(objDay.ShiftId, objError)
        ' The refusal comes back in objError; the text is matched as produced, double space
        ' included.
        Assert.Equal("You Can't delete as Shift Group Shift exists for  selected Shift.", objError.Message)
    End Sub

    ''' <summary>
    ''' Each refusal comes back as a message, either returned by a Validate call or set in objError
    ''' by an add.
    ''' </summary>
    <Fact>
    Public Sub ShiftAndShiftGroupRefuseBadInput()
        NewDatabase()
        Dim objError As New ErrorObj
        AddShift("Day Shift", "DS", "08:00", "17:00")
        ' The short name clashes with the stored shift, so it is refused even though the full name
        ' is new.
        Assert.Equal("Shift Full Name or Shift Short Name already exists.", ShiftManagement.ValidateShift(
                     New Shift With {.ShiftFullName = "Other", .ShiftShortName = "DS", .ShiftBeginTime = "09:00", .ShiftEndTime = "18:00"}))
        Dim objBadBreak As New Shift With {.ShiftFullName = "Late Shift", .ShiftShortName = "LS", .ShiftBeginTime = "10:00", .ShiftEndTime = "19:00",
                                           .Break1 = True, .Break1BeginTime = "09:00", .Break1EndTime = "09:30"}
        ' The break lies before the shift begins.
        ShiftManagement.AddShift(objBadBreak, objError)
        Assert.Equal("Break1 Begin Time should be in between Shift time.", objError.Message)
        ' The same clock time written two ways is no shift; a second break outside the shift is refused.
        Assert.Equal("Shift End Time should be greater than shift begin time.", ShiftManagement.ValidateShift(
                     New Shift With {.ShiftFullName = "Even", .ShiftShortName = "EV", .ShiftBeginTime = "8:00", .ShiftEndTime = "08:00"}))
        ShiftManagement.AddShift(New Shift With {.ShiftFullName = "Early", .ShiftShortName = "ES", .ShiftBeginTime = "08:00", .ShiftEndTime = "17:00",
                                                .Break2 = True, .Break2BeginTime = "06:00", .Break2EndTime = "07:00"}, objError)
        ' Break1 is not set, yet the message names Break1 End Time; a Break2 starting before the
        ' shift is refused all the same.
        Assert.Equal("Break2 Begin Time  should be in between Break1 End Time and Shift End Time.", objError.Message)
        ' An empty shift list is refused.
        Assert.Equal("Please Select atleast one Shift.", ShiftGroupManagement.ValidateShiftGroup(
                     New ShiftGroup With {.ShiftGroupFName = "Empty", .ShiftGroupSName = "EMP", .ShiftList = New ArrayList}))
    End Sub

    ''' <summary>
    ''' A calendar gets shifts through date lists; the dated rows are read back all together and
    ''' then one by filter.
    ''' </summary>
    <Fact>
    Public Sub StoresReadsAndFiltersAShiftCalendar()
        NewDatabase()
        Dim objError As New ErrorObj
        Dim objDay As Shift = AddShift("Day Shift", "DS", "08:00", "17:00")
        Dim objCalendar As New ShiftCalendar With {.ShiftCalendarFullName = "Rotation A", .ShiftCalendarShortName = "ROTA", .ShiftType = "ShiftCalendar"}
        ' ShiftCalendarId is filled here and used by every later call.
        ShiftCalendarManagement.AddShiftCalendar(objCalendar, objError)
        Assert.Equal("", objError.Message)
        objCalendar.ShiftId = objDay.ShiftId
        ' Dates are comma separated with a trailing comma; the two dates here and the one below
        ' give the 3 rows read back.
        objCalendar.Shiftdatelist = "2024-01-02,2024-01-03,"
        ShiftCalendarManagement.AddShiftCalendarShifts(objCalendar, objError)
        ' A literal id for the third date, which the filter reads back unchanged.
        objCalendar.ShiftId = 1
        objCalendar.Shiftdatelist = "2024-01-04,"
        ShiftCalendarManagement.AddShiftCalendarShifts(objCalendar, objError)
        Assert.Equal("", objError.Message)

        Dim dsShifts As New DataSet
        ShiftCalendarManagement.GetShiftCalendarshifts(objCalendar.ShiftCalendarId, dsShifts, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(3, dsShifts.Tables(0).Rows.Count)
        Dim intShiftId As Integer
        ' The id of the shift on the one matching date is returned in intShiftId.
        ShiftCalendarManagement.GetShiftCalendarshiftsWithFilterExpression(intShiftId, "ShiftCalendarId=" & objCalendar.ShiftCalendarId & " and ShiftDate=#2024-01-04#", objError)
        Assert.Equal(1, intShiftId)

        Dim objRead As New ShiftCalendar With {.ShiftCalendarId = objCalendar.ShiftCalendarId}
        ShiftCalendarManagement.GetShiftCalendarDetailsById(objRead, objError)
        Assert.Equal("ROTA", objRead.ShiftCalendarShortName)
        Dim dvCalendars As DataView = Nothing
        ShiftCalendarManagement.GetShiftCalendarDetails(dvCalendars, objError)
        Assert.Equal(1, dvCalendars.Count)
        ' A calendar without a full name is refused.
        Assert.Equal("Please enter Shift Calendar  Name.", ShiftCalendarManagement.ValidateShiftCalendar(New ShiftCalendar With {.ShiftCalendarShortName = "X"}))
    End Sub

    ''' <summary>
    ''' A shift over part of another splits it; day-by-day schedule entries are then added, changed,
    ''' exported and deleted.
    ''' </summary>
    <Fact>
    Public Sub EmployeeShiftOverAnotherSplitsItAndTheMonthScheduleIsKept()
        NewDatabase()
        Dim objError As New ErrorObj
        Dim intDepartmentId As Integer
        ' Returns the company id and fills the department id.
        Dim intCompanyId As Integer = OrganisationTests.AddCompanyAndDepartment(intDepartmentId)
        Dim intEmployee As Integer = OrganisationTests.AddEmployee("101", "Ann")
        Dim objDay As Shift = AddShift("Day Shift", "DS", "08:00", "17:00")
        Dim objNight As Shift = AddShift("Night Shift", "NS", "22:00", "06:00")

        Dim objShift As New EmployeeShift With {.EmployeeList = New ArrayList From {intEmployee}, .ShiftId = objDay.ShiftId, .ShiftType = "Shift",
                                                .FromDate = #1/1/2024#, .ToDate = #1/31/2024#}
        EmployeeShiftManagement.AddEmployeeShift(objShift, objError)
        Assert.Equal("", objError.Message)
        Dim objOverlap As New EmployeeShift With {.EmployeeList = New ArrayList From {intEmployee}, .ShiftId = objNight.ShiftId, .ShiftType = "Shift",
                                                  .FromDate = #1/10/2024#, .ToDate = #1/20/2024#}
        ' The night shift over the 10th to 20th leaves the day shift in two parts.
        EmployeeShiftManagement.AddEmployeeShift(objOverlap, objError)
        Dim dvShifts As DataView = Nothing
        EmployeeShiftManagement.GetEmployeeShiftDetails(dvShifts, CStr(intCompanyId), objError)
        Assert.Equal("", objError.Message)
        ' 3 rows: 1st–9th day, 10th–20th night, 21st–31st day; the assertions read them in that
        ' order.
        Assert.Equal(3, dvShifts.Count)
        Assert.Equal(#1/9/2024#, CDate(dvShifts(0)("ToDate")))
        Assert.Equal("NS", dvShifts(1)("ShiftSName"))
        Assert.Equal(#1/21/2024#, CDate(dvShifts(2)("FromDate")))
        Assert.Equal("DS", dvShifts(2)("ShiftSName"))
        Assert.Equal("ToDate Should be greater than FromDate.", EmployeeShiftManagement.ValidateEmployeeShift(New EmployeeShift With {.FromDate = #2/1/2024#, .ToDate = #1/1/2024#}))

        ' Each item is an employee id and a date joined by an apostrophe.
        EmployeeShiftManagement.AddEmployeeShiftScheduleShifts(objDay.ShiftId, New ArrayList From {intEmployee & "'2024-01-05", intEmployee & "'2024-01-06"}, objError)
        Assert.Equal("", objError.Message)
        Dim dsSchedule As DataSet = Nothing
        ' One row per employee, with a column per day of the given date's month; January's 31 days
        ' give a column named 31.
        EmployeeShiftManagement.GetEmployeeShiftsSchedule(dsSchedule, CStr(intCompanyId), True, "1=1", objError, #1/15/2024#)
        Assert.Equal("", objError.Message)
        Dim rowSchedule As DataRow = dsSchedule.Tables(0).Rows(0)
        ' The 7th lies within the day-shift range yet shows -, so the schedule holds only the day
        ' entries added above.
        Assert.Equal(New Object() {"DS", "DS", "-"}, {rowSchedule("5"), rowSchedule("6"), rowSchedule("7")})
        Assert.True(dsSchedule.Tables(0).Columns.Contains("31"))

        ' Here each item is a shift id and a date, with the employee given on its own; the 6th
        ' moves to the night shift.
        EmployeeShiftManagement.UpdateEmployeeShiftScheduleShifts(intEmployee, New ArrayList From {objNight.ShiftId & "'2024-01-06"})
        Dim dsExport As New DataSet
        EmployeeShiftManagement.GetEmployeeShiftsScheduleToExport(dsExport, CStr(intCompanyId), True, "1=1", objError, #1/15/2024#)
        Assert.Equal("", objError.Message)
        ' Sorted by ShiftDate so the 5th comes before the 6th.
        Dim dvExport As New DataView(dsExport.Tables(0), "", "ShiftDate", DataViewRowState.CurrentRows)
        Assert.Equal(2, dvExport.Count)
        Assert.Equal("101", dvExport(0)("EmployeeCode"))
        Assert.Equal(New Object() {"DS", "NS"}, {dvExport(0)("ShiftSName"), dvExport(1)("ShiftSName")})

        ' Takes the same employee-and-date items as the add; afterwards the 5th falls back to -.
        EmployeeShiftManagement.DeleteEmployeeShiftScheduleShifts(0, New ArrayList From {intEmployee & "'2024-01-05", intEmployee & "'2024-01-06"}, objError)
        EmployeeShiftManagement.GetEmployeeShiftsSchedule(dsSchedule, CStr(intCompanyId), True, "1=1", objError, #1/15/2024#)
        Assert.Equal("-", dsSchedule.Tables(0).Rows(0)("5"))
    End Sub

    ''' <summary>
    ''' The expiry days read from MasterSettings bound how long after its date an extra-hour shift
    ''' may be compensated; an employee may have only one such shift per date.
    ''' </summary>
    <Fact>
    Public Sub ExtraHourShiftIsCompensatedOnlyWithinTheExpiryDays()
        NewDatabase()
        Dim objError As New ErrorObj
        Dim intDepartmentId As Integer
        Dim intCompanyId As Integer = OrganisationTests.AddCompanyAndDepartment(intDepartmentId)
        Dim intEmployee As Integer = OrganisationTests.AddEmployee("101", "Ann")
        Dim intBehalf As Integer = OrganisationTests.AddEmployee("102", "Bob")
        ' The settings object carries only the expiry, read from the stored default.
        Dim objSettings As New Data.Admin.MasterSettings With {.ExtraHourShiftExpires = CStr(Query("select ExtraHourShiftExpires from MasterSettings").Rows(0)(0))}
        Assert.Equal("30", objSettings.ExtraHourShiftExpires)

        Dim objExtra As New ExtraHourshift With {.EmployeeId = intEmployee, .EmployeeName = "Ann", .OnBehalfEmployeeId = intBehalf, .OnBehalfEmployeeName = "Bob",
                                                  .MultiShiftdate = "2024-01-10", .Remarks = "Covered"}
        ' Fills ExtraHourshiftId, used to read the record back.
        ExtraHourShiftManagement.AddExtraHourshiftManagement(objExtra, objSettings, objError)
        Assert.Equal("", objError.Message)
        Dim dvExtra As DataView = Nothing
        ExtraHourShiftManagement.GetExtraHourShiftDetails(dvExtra, CStr(intCompanyId), objError)
        Assert.Equal("", objError.Message)
        Assert.Equal("Bob", dvExtra(0)("OnBehalfEmployeeName"))

        objExtra.IsCompensated = 1
        objExtra.CompensatedDate = "2024-01-25"
        ' The 25th is 15 days after the 10th, within 30: accepted.
        ExtraHourShiftManagement.UpdateExtraHourShift(objExtra, objSettings, objError)
        Assert.Equal("", objError.Message)
        Dim objRead As New ExtraHourshift With {.ExtraHourshiftId = objExtra.ExtraHourshiftId}
        ExtraHourShiftManagement.GetExtraHouShiftDetailsById(objRead, objError)
        Assert.Equal(1, objRead.IsCompensated)
        Assert.Equal(#1/25/2024#, CDate(objRead.CompensatedDate))

        objExtra.CompensatedDate = "2024-02-15"
        ' The 15th of the next month is 21 + 15 = 36 days after the 10th, past 30: refused.
        ExtraHourShiftManagement.UpdateExtraHourShift(objExtra, objSettings, objError)
        Assert.Equal(" Compensated Date is not valid", objError.Message)

        ' A second shift on that date is refused, also when another shift is moved onto it.
        objError.Message = ""
        ExtraHourShiftManagement.AddExtraHourshiftManagement(New ExtraHourshift With {.EmployeeId = intEmployee, .EmployeeName = "Ann", .OnBehalfEmployeeId = intBehalf,
                                                             .OnBehalfEmployeeName = "Bob", .MultiShiftdate = "2024-01-10"}, objSettings, objError)
        Assert.Equal("Multi shift already exists on that date for Employee", objError.Message)
        Dim objOther As New ExtraHourshift With {.EmployeeId = intEmployee, .EmployeeName = "Ann", .OnBehalfEmployeeId = intBehalf, .OnBehalfEmployeeName = "Bob", .MultiShiftdate = "2024-01-11"}
        ExtraHourShiftManagement.AddExtraHourshiftManagement(objOther, objSettings, objError)
        Assert.Equal("", objError.Message)
        objOther.MultiShiftdate = "2024-01-10"
        ' Refused, although objExtra's own update kept that date; the check skips the record being
        ' updated and finds objExtra's.
        ExtraHourShiftManagement.UpdateExtraHourShift(objOther, objSettings, objError)
        Assert.Equal("Multi shift already exists on that date for Employee", objError.Message)

        ' The dates compare as dates: 12/28/2024 comes eight days before 01/05/2025.
        objError.Message = ""
        objExtra.MultiShiftdate = "12/28/2024"
        objExtra.CompensatedDate = "01/05/2025"
        ' Read as text, 01/05/2025 would sort before 12/28/2024; the update passes, so the expiry
        ' check uses real dates.
        ExtraHourShiftManagement.UpdateExtraHourShift(objExtra, objSettings, objError)
        Assert.Equal("", objError.Message)
    End Sub
End Class
