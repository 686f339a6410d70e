Imports eTimeTrackLiteLibrary.Data.Master

' Categories, departments and company-department shifts, holidays, leave types and the leave
' summary.
Public Class OrganisationTests
    ''' <summary>
    ''' Builds a category whose settings are all given as strings: overtime from 30 to 240, grace
    ''' times, half-day and absent-day minutes, a late-day count, and the weekly offs 0 and 6. The
    ''' tests read some of these back as strings, and ConsiderFirstLastPunch through CBool.
    ''' </summary>
    Private Shared Function NewCategory(ByVal strFName As String, ByVal strSName As String) As Category
        Dim objCategory As New Category
        objCategory.CategoryFName = strFName
        objCategory.CategorySName = strSName
        objCategory.MinOT = "30"
        objCategory.MaxOT = "240"
        objCategory.GraceTime = "10"
        objCategory.EarlyGoingGraceTime = "5"
        objCategory.HalfDayMins = "240"
        objCategory.AbsentDayMins = "120"
        objCategory.ConsiderFirstLastPunch = "1"
        objCategory.MarkAsAbsentForLate = "0"
        objCategory.ContiousLateDay = "3"
        objCategory.WeeklyOff1 = "0"
        objCategory.WeeklyOff2 = "6"
        Return objCategory
    End Function

    ''' <summary>A company with one department and one category; returns the company id.</summary>
    Friend Shared Function AddCompanyAndDepartment(ByRef intDepartmentId As Integer) As Integer
        ' The company and the category are inserted with plain SQL. The department goes through
        ' DepartmentManagement so that its new id comes back on the object.
        Execute("insert into Companies (CompanyFName, CompanySName) values ('Acme Limited', 'Acme')")
        Dim objDepartment As New Department With {.DepartmentFullName = "Sales Department", .DepartmentShortName = "Sales"}
        Dim objError As New ErrorObj
        DepartmentManagement.AddDepartment(objDepartment, objError)
        Assert.Equal("", objError.Message)
        ' The department id is returned through the ByRef parameter, and the function's own result
        ' is the company id.
        intDepartmentId = objDepartment.DepartmentId
        Execute("insert into Categories (CategoryFName, CategorySName) values ('Staff', 'Staff')")
        ' max(CompanyId) is the row just inserted, since the database is new and this is its only
        ' company insert.
        Return CInt(Query("select max(CompanyId) from Companies").Rows(0)(0))
    End Function

    ''' <summary>An employee of the company, department and category AddCompanyAndDepartment made.</summary>
    Friend Shared Function AddEmployee(ByVal strCode As String, ByVal strName As String) As Integer
        ' Company, department and category are fixed at id 1, which matches the first rows
        ' AddCompanyAndDepartment makes on a new database. The code also goes into NumericCode
        ' unquoted, so callers must pass digits only.
        Execute("insert into Employees (EmployeeName, EmployeeCode, StringCode, NumericCode, EmployeeCodeInDevice, CompanyId, DepartmentId, CategoryId) " &
                "values ('" & strName & "', '" & strCode & "', '', " & strCode & ", '" & strCode & "', 1, 1, 1)")
        ' max(EmployeeId) gives the id of the row just inserted.
        Return CInt(Query("select max(EmployeeId) from Employees").Rows(0)(0))
    End Function

    ''' <summary>
    ''' Adds two categories, reads one by id, updates it, deletes the other and lists what remains.
    ''' </summary>
    <Fact>
    Public Sub AddsReadsUpdatesDeletesAndListsCategories()
        NewDatabase()
        Dim objError As New ErrorObj
        Dim objFirst As Category = NewCategory("General Staff", "GEN")
        Dim objSecond As Category = NewCategory("Night Staff", "NGT")
        CategoryManagement.AddCategory(objFirst, objError)
        CategoryManagement.AddCategory(objSecond, objError)
        Assert.Equal("", objError.Message)
        ' AddCategory writes the new id onto the object it is given, so the two adds must end up
        ' with different ids.
        Assert.NotEqual(objFirst.CategoryId, objSecond.CategoryId)

        Dim objRead As New Category With {.CategoryId = objFirst.CategoryId}
        CategoryManagement.GetCategoryDetailsById(objRead, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal("General Staff", objRead.CategoryFName)
        Assert.Equal("10", objRead.GraceTime)
        Assert.Equal("240", objRead.MaxOT)
        Assert.Equal("3", objRead.ContiousLateDay)
        ' The flag is read back in a form CBool takes as True.
        Assert.True(CBool(objRead.ConsiderFirstLastPunch))

        ' The form sets the flags from its check boxes before it saves.
        objRead.MarkWOandHAsAbsent = "0"
        objRead.MarkAsAbsentForLate = "0"
        objRead.GraceTime = "15"
        CategoryManagement.UpdateCategoryById(objRead, objError)
        Assert.Equal("", objError.Message)
        ' A fresh object is read again so that the new grace time is shown to come from the
        ' database and not from the object that was saved.
        objRead = New Category With {.CategoryId = objFirst.CategoryId}
        CategoryManagement.GetCategoryDetailsById(objRead, objError)
        Assert.Equal("15", objRead.GraceTime)

        CategoryManagement.DeleteCategoryById(objSecond.CategoryId, objError)
        Assert.Equal("", objError.Message)
        Dim lstNames As New ArrayList
        ' The names list holds the short names, and after the delete only the first category's GEN
        ' remains.
        CategoryManagement.GetCategoryNamesList(lstNames, objError)
        Assert.Equal(1, lstNames.Count)
        Assert.Equal("GEN", CType(lstNames(0), RecordList).Name)
    End Sub

    <Fact>
    Public Sub CategoryRefusesEmptyAndDuplicateNamesAndDeletionWhileUsed()
        NewDatabase()
        Dim objError As New ErrorObj
        ' An empty full name is refused by validation alone, without touching the database.
        Assert.Equal("Please enter Category Name.", CategoryManagement.ValidateCategory(NewCategory("", "GEN")))
        Dim objCategory As Category = NewCategory("General Staff", "GEN")
        CategoryManagement.AddCategory(objCategory, objError)
        ' A different full name with the same short name is still refused, so a match on either
        ' name is enough.
        CategoryManagement.AddCategory(NewCategory("Other Staff", "GEN"), objError)
        Assert.Equal("Category Full Name or Category Short Name already exists", objError.Message)
        ' An employee row that points at the category blocks its deletion.
        Execute("insert into Employees (EmployeeName, CategoryId) values ('Ann', " & objCategory.CategoryId & ")")
        ' The message is cleared so the next check reflects only the delete call.
        objError.Message = ""
        CategoryManagement.DeleteCategoryById(objCategory.CategoryId, objError)
        Assert.Equal("You Can't delete. Employee exists for selected Category.", objError.Message)
    End Sub

    ''' <summary>
    ''' Adds a company-department shift, lists it with the department and shift short names joined
    ''' in, extends it, reads it by id and then deletes it.
    ''' </summary>
    <Fact>
    Public Sub AddsListsUpdatesAndDeletesCompanyDepartmentShifts()
        NewDatabase()
        Dim objError As New ErrorObj
        Dim intDepartmentId As Integer
        Dim intCompanyId As Integer = AddCompanyAndDepartment(intDepartmentId)
        ' As the list below shows, shift 2 is reported with the short name GS on a new database.
        Dim objAssignment As New CompanyDepartmentShift With {.CompanyId = intCompanyId, .DepartmentId = intDepartmentId, .ShiftId = 2, .ShiftType = "Shift",
                                                               .FromDate = #1/1/2024#, .ToDate = #1/31/2024#}
        CompanyDepartmentShiftManagement.AddCompanyDepartmentShift(objAssignment, objError)
        Assert.Equal("", objError.Message)
        Assert.True(objAssignment.CompanyDepartmentShiftId > 0)

        Dim dvList As DataView = Nothing
        ' The list is filtered by the company id, passed as a string.
        CompanyDepartmentShiftManagement.GetCompanyDepartmentShiftList(dvList, CStr(intCompanyId), objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(1, dvList.Count)
        Assert.Equal("Sales", dvList(0)("DepartmentSName"))
        Assert.Equal("GS", dvList(0)("ShiftSName"))

        ' The assignment is extended to 29 February, a date that exists only because 2024 is a
        ' leap year.
        objAssignment.ToDate = #2/29/2024#
        CompanyDepartmentShiftManagement.UpdateCompanyDepartmentShift(objAssignment, objError)
        Dim objRead As New CompanyDepartmentShift With {.CompanyDepartmentShiftId = objAssignment.CompanyDepartmentShiftId}
        CompanyDepartmentShiftManagement.GetCompanyDepartmentShiftDetailsById(objRead, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(#1/1/2024#, objRead.FromDate)
        Assert.Equal(#2/29/2024#, objRead.ToDate)
        Assert.Equal(intDepartmentId, objRead.DepartmentId)

        ' Deletion takes an ArrayList of ids, so several assignments can be removed in one call.
        CompanyDepartmentShiftManagement.DeleteCompanyDepartmentShift(New ArrayList From {objAssignment.CompanyDepartmentShiftId}, objError)
        CompanyDepartmentShiftManagement.GetCompanyDepartmentShiftList(dvList, CStr(intCompanyId), objError)
        Assert.Equal(0, dvList.Count)
    End Sub

    ''' <summary>
    ''' Adding 10–20 January with shift 1 inside an existing 1–31 January shift 2 assignment splits
    ''' the old one. The list then holds 1–9 January with GS, 10–20 January with the new shift
    ''' (listed as WO), and 21–31 January with GS again.
    ''' </summary>
    <Fact>
    Public Sub AssignmentInsideAnotherSplitsItAndBadInputIsRefused()
        NewDatabase()
        Dim objError As New ErrorObj
        Dim intDepartmentId As Integer
        Dim intCompanyId As Integer = AddCompanyAndDepartment(intDepartmentId)
        CompanyDepartmentShiftManagement.AddCompanyDepartmentShift(New CompanyDepartmentShift With {.CompanyId = intCompanyId, .DepartmentId = intDepartmentId, .ShiftId = 2,
                                                                   .ShiftType = "Shift", .FromDate = #1/1/2024#, .ToDate = #1/31/2024#}, objError)
        CompanyDepartmentShiftManagement.AddCompanyDepartmentShift(New CompanyDepartmentShift With {.CompanyId = intCompanyId, .DepartmentId = intDepartmentId, .ShiftId = 1,
                                                                   .ShiftType = "Shift", .FromDate = #1/10/2024#, .ToDate = #1/20/2024#}, objError)
        Assert.Equal("", objError.Message)
        Dim dvList As DataView = Nothing
        CompanyDepartmentShiftManagement.GetCompanyDepartmentShiftList(dvList, CStr(intCompanyId), objError)
        ' The assertions rely on the rows coming back in date order: the first ends on 9 January
        ' and the last starts on 21 January.
        Assert.Equal(3, dvList.Count)
        Assert.Equal(#1/9/2024#, CDate(dvList(0)("ToDate")))
        Assert.Equal("WO", dvList(1)("ShiftSName"))
        Assert.Equal(#1/21/2024#, CDate(dvList(2)("FromDate")))
        Assert.Equal("GS", dvList(2)("ShiftSName"))

        ' A ToDate earlier than the FromDate is refused by validation.
        Assert.Equal("ToDate Should be greater than FromDate.", CompanyDepartmentShiftManagement.ValidateCompanyDepartmentShift(
                     New CompanyDepartmentShift With {.CompanyId = intCompanyId, .DepartmentId = intDepartmentId, .FromDate = #2/1/2024#, .ToDate = #1/1/2024#}))
        Dim objDepartment As New Department With {.DepartmentFullName = "", .DepartmentShortName = "X"}
        DepartmentManagement.AddDepartment(objDepartment, objError)
        Assert.Equal("Please enter Department Name.", objError.Message)
        objError.Message = ""
        ' The short name Sales is already taken by AddCompanyAndDepartment, so a new full name
        ' still clashes.
        DepartmentManagement.AddDepartment(New Department With {.DepartmentFullName = "Retail", .DepartmentShortName = "Sales"}, objError)
        Assert.Equal("Department Full Name or Department Short Name already exists", objError.Message)
    End Sub

    ''' <summary>
    ''' Adds two holidays for the company, lists them with the company short name joined in, filters
    ''' them, renames one and deletes both by two different routes.
    ''' </summary>
    <Fact>
    Public Sub AddsListsUpdatesAndDeletesHolidays()
        NewDatabase()
        Dim objError As New ErrorObj
        Dim intDepartmentId As Integer
        Dim intCompanyId As Integer = AddCompanyAndDepartment(intDepartmentId)
        ' HolidayDate is given as a yyyy-MM-dd string, and the read-back further down converts it
        ' with CDate.
        Dim objFirst As New Holiday With {.HolidayName = "Republic Day", .CompanyId = intCompanyId, .HolidayDate = "2024-01-26", .Description = "National"}
        Dim objSecond As New Holiday With {.HolidayName = "Independence Day", .CompanyId = intCompanyId, .HolidayDate = "2024-08-15"}
        HolidayManagement.AddHoliday(objFirst, objError)
        HolidayManagement.AddHoliday(objSecond, objError)
        Assert.Equal("", objError.Message)

        Dim dvHolidays As DataView = Nothing
        HolidayManagement.GetHolidayDetails(dvHolidays, CStr(intCompanyId), objError)
        Assert.Equal(2, dvHolidays.Count)
        Assert.Equal("Acme", dvHolidays(0)("CompanySName"))
        ' The filter is an SQL condition passed as text: names starting with Rep for this company,
        ' with the table-qualified CompanyId. Only the first holiday matches, and the company name
        ' is still joined in.
        HolidayManagement.GetHolidayDetailsWithFilterExperession(dvHolidays, True, CStr(intCompanyId), "HolidayName like 'Rep%' and Holidays.CompanyId=" & intCompanyId, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(1, dvHolidays.Count)
        Assert.Equal("Acme", dvHolidays(0)("CompanySName"))

        Dim objRead As New Holiday With {.HolidayId = objFirst.HolidayId}
        HolidayManagement.GetHolidayDetailsById(objRead, objError)
        Assert.Equal("Republic Day", objRead.HolidayName)
        Assert.Equal(#1/26/2024#, CDate(objRead.HolidayDate))
        objRead.HolidayName = "Republic Day Holiday"
        HolidayManagement.UpdateHoliday(objRead, objError)
        Assert.Equal("", objError.Message)
        ' The rename is checked straight in the table rather than through the reader.
        Assert.Equal("Republic Day Holiday", Query("select HolidayName from Holidays where HolidayId=" & objFirst.HolidayId).Rows(0)(0))

        ' One holiday is deleted by id and the other through the whole object, which matches on
        ' its date and company.
        HolidayManagement.DeleteHoliday(objFirst.HolidayId, objError)
        HolidayManagement.DeleteHolidayByDateAndCompanyId(objSecond, objError)
        Assert.Equal("", objError.Message)
        HolidayManagement.GetHolidayDetails(dvHolidays, CStr(intCompanyId), objError)
        Assert.Equal(0, dvHolidays.Count)
    End Sub

    <Fact>
    Public Sub HolidayRefusesEmptyNameAndSecondHolidayOnADate()
        NewDatabase()
        Dim objError As New ErrorObj
        Assert.Equal("Please enter Holiday  Name.", HolidayManagement.ValidateHoliday(New Holiday With {.HolidayDate = "2024-01-26"}))
        HolidayManagement.AddHoliday(New Holiday With {.HolidayName = "Republic Day", .CompanyId = 1, .HolidayDate = "2024-01-26"}, objError)
        ' A second holiday on the same date for the same company is refused even with a different
        ' name.
        HolidayManagement.AddHoliday(New Holiday With {.HolidayName = "Other", .CompanyId = 1, .HolidayDate = "2024-01-26"}, objError)
        Assert.Equal("Holiday already exists on that date for that Company ", objError.Message)
    End Sub

    ''' <summary>
    ''' Builds a leave type for all genders, marked as Leave, with a yearly limit of 12 and a
    ''' carry-forward limit of 5 given as strings.
    ''' </summary>
    Private Shared Function NewLeaveType(ByVal strFName As String, ByVal strSName As String) As LeaveType
        Return New LeaveType With {.LeaveTypeFName = strFName, .LeaveTypeSName = strSName, .Gender = "All", .MarkedAs = "Leave",
                                   .YearlyLimit = "12", .CarryforwardLimit = "5", .ConsiderWeeklyOff = 1, .Description = ""}
    End Function

    <Fact>
    Public Sub AddsListsUpdatesAndDeletesLeaveTypes()
        NewDatabase()
        Dim objError As New ErrorObj
        Dim objFirst As LeaveType = NewLeaveType("Casual Leave", "CL")
        Dim objSecond As LeaveType = NewLeaveType("Sick Leave", "SL")
        LeaveTypeManagement.AddLeaveType(objFirst, objError)
        LeaveTypeManagement.AddLeaveType(objSecond, objError)
        Assert.Equal("", objError.Message)

        Dim objRead As New LeaveType With {.LeaveTypeId = objSecond.LeaveTypeId}
        LeaveTypeManagement.GetLeaveTypeDetailsById(objRead, objError)
        Assert.Equal("Sick Leave", objRead.LeaveTypeFName)
        ' The limits are compared through CDbl, so the check holds whatever numeric text form the
        ' read returns.
        Assert.Equal(12, CDbl(objRead.YearlyLimit))
        Assert.Equal(5, CDbl(objRead.CarryforwardLimit))
        objRead.YearlyLimit = "10"
        LeaveTypeManagement.UpdateLeaveType(objRead, objError)
        Assert.Equal("", objError.Message)
        objRead = New LeaveType With {.LeaveTypeId = objSecond.LeaveTypeId}
        LeaveTypeManagement.GetLeaveTypeDetailsById(objRead, objError)
        Assert.Equal(10, CDbl(objRead.YearlyLimit))
        Assert.Equal("Leave", objRead.MarkedAs)

        ' A leave type with no leave entries can be deleted.
        LeaveTypeManagement.DeleteLeaveType(objFirst.LeaveTypeId, objError)
        Assert.Equal("", objError.Message)
        Dim lstNames As New ArrayList
        LeaveTypeManagement.GetLeaveTypeNamesList(lstNames, objError)
        Assert.Equal(1, lstNames.Count)
        Assert.Equal("SL", CType(lstNames(0), RecordList).Name)

        ' A leave type that leave entries use stays.
        Execute("insert into LeaveEntries (LeaveTypeId, EmployeeId) values (" & objSecond.LeaveTypeId & ", 1)")
        ' The entry added above points at this leave type, so the delete is refused.
        LeaveTypeManagement.DeleteLeaveType(objSecond.LeaveTypeId, objError)
        Assert.Equal("You Can't delete.LeaveEntries exists for  selected LeaveType.", objError.Message)
        ' A slash in the full name is refused as a special character.
        Assert.StartsWith("Special characters", LeaveTypeManagement.ValidateLeaveType(NewLeaveType("Sick/Leave", "SL2")))
    End Sub

    ''' <summary>
    ''' The current employee has three Casual Leave entries: 30 December of last year to 2 January
    ''' of this year (IsApproved -1), 10–11 March (-1) and 2 April (0). The other employee has one
    ''' entry for 10–11 March (-1). The summary returns two rows, with the first start clipped to 1
    ''' January.
    ''' </summary>
    <Fact>
    Public Sub LeaveSummaryHoldsTheApprovedLeavesOfTheYearClippedToIt()
        NewDatabase()
        Dim objError As New ErrorObj
        Dim intDepartmentId As Integer
        AddCompanyAndDepartment(intDepartmentId)
        Dim intEmployee As Integer = AddEmployee("101", "Ann")
        Dim intOther As Integer = AddEmployee("102", "Bob")
        Dim objType As LeaveType = NewLeaveType("Casual Leave", "CL")
        LeaveTypeManagement.AddLeaveType(objType, objError)
        ' The entries are dated from the current year, so the test gives the same result whenever
        ' it runs.
        Dim intYear As Integer = Now.Year
        Dim strInsert As String = "insert into LeaveEntries (LeaveTypeId, EmployeeId, FromDate, ToDate, LeaveDuration, IsApproved) values (" & objType.LeaveTypeId & ", "
        Execute(strInsert & intEmployee & ", #" & (intYear - 1) & "-12-30#, #" & intYear & "-01-02#, 4, -1)")
        Execute(strInsert & intEmployee & ", #" & intYear & "-03-10#, #" & intYear & "-03-11#, 2, -1)")
        Execute(strInsert & intEmployee & ", #" & intYear & "-04-02#, #" & intYear & "-04-02#, 1, 0)")
        Execute(strInsert & intOther & ", #" & intYear & "-03-10#, #" & intYear & "-03-11#, 2, -1)")

        Dim dvSummary As DataView = Nothing
        EmployeeLeaveManagement.GetLeaveSummary(intEmployee, CStr(intYear), dvSummary, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(2, dvSummary.Count)
        ' The rows are sorted by FromDate before indexing, so the checks do not depend on the
        ' order the summary returns.
        dvSummary.Sort = "FromDate"
        Assert.Equal(New Date(intYear, 1, 1), CDate(dvSummary(0)("FromDate")))
        Assert.Equal("CL", dvSummary(0)("LeaveTypeSName"))
        Assert.Equal(New Date(intYear, 3, 10), CDate(dvSummary(1)("FromDate")))

        ' After actual leaves of 12 are stored for the employee, leave type and year, the limit
        ' lookup for the same three keys must return 12.
        EmployeeLeaveManagement.UpdateActualLeavesByEmployeeIdAndYear(intEmployee, objType.LeaveTypeId, CStr(intYear), 12, objError)
        Assert.Equal(12, EmployeeLeaveManagement.GetEmployeeLeaveLimitByLeaveTypeID(intEmployee, objType.LeaveTypeId, CStr(intYear), objError))
    End Sub
End Class
