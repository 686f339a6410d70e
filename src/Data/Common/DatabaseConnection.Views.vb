Namespace Data.Common
    Partial Public Class DatabaseConnection
        ' The vw_ SELECTs that callers nest as "( vw_X ) a", one section an area.

        ' Views: organisation, leave
        Public Shared vw_CompanyDepartmentShifts As String = "SELECT CompanyDepartmentShifts.CompanyDepartmentShiftId, CompanyDepartmentShifts.CompanyId, CompanyDepartmentShifts.DepartmentId, CompanyDepartmentShifts.ShiftId, CompanyDepartmentShifts.ShiftType, CompanyDepartmentShifts.FromDate, CompanyDepartmentShifts.ToDate, CompanyDepartmentShifts.LastModifiedDate, Companies.CompanySName, Companies.CompanyIsVisible, Departments.DepartmentSName, Departments.DepartmentFName, Shifts.ShiftSName, Shifts.ShiftFName " & _
            "FROM ((CompanyDepartmentShifts INNER JOIN Companies ON CompanyDepartmentShifts.CompanyId = Companies.CompanyId) INNER JOIN Departments ON CompanyDepartmentShifts.DepartmentId = Departments.DepartmentId) LEFT JOIN Shifts ON CompanyDepartmentShifts.ShiftId = Shifts.ShiftId"
        ''' <summary>
        ''' Both joins are INNER, so a leave entry is listed only while its LeaveTypeId matches a
        ''' LeaveTypes row and its EmployeeId matches an Employees row; an entry whose type or
        ''' employee is gone drops out. There is no Companies join, so only the employee's
        ''' CompanyId, DepartmentId and CategoryId come through, for callers to filter on the outer
        ''' alias. Jet needs the first join parenthesised before the third table can join.
        ''' </summary>
        Public Shared vw_LeaveEntries As String = "SELECT LeaveEntries.LeaveEntryId, LeaveEntries.LeaveTypeId, LeaveEntries.EmployeeId, LeaveEntries.FromDate, LeaveEntries.ToDate, LeaveEntries.LeaveDuration, LeaveEntries.LeaveStatus, LeaveEntries.IsApproved, LeaveEntries.ApprovedBy, LeaveEntries.Remarks, LeaveEntries.LastModifiedBy, LeaveEntries.CreatedDate, LeaveEntries.LastModifiedDate, LeaveTypes.LeaveTypeFName, LeaveTypes.LeaveTypeSName, LeaveTypes.MarkedAs, LeaveTypes.ConsiderWeeklyOff, LeaveTypes.ConsiderHoliday, " & _
            "Employees.EmployeeName, Employees.EmployeeCode, Employees.StringCode, Employees.NumericCode, Employees.CompanyId, Employees.DepartmentId, Employees.CategoryId, Employees.RecordStatus " & _
            "FROM (LeaveEntries INNER JOIN LeaveTypes ON LeaveEntries.LeaveTypeId = LeaveTypes.LeaveTypeId) INNER JOIN Employees ON LeaveEntries.EmployeeId = Employees.EmployeeId"
        ' End of views: organisation, leave

        ' Views: shifts
        Public Shared vw_ShiftCalendarShifts As String = "SELECT ShiftCalendarShifts.ShiftCalendarShiftId, ShiftCalendarShifts.ShiftCalendarId, ShiftCalendarShifts.ShiftId, ShiftCalendarShifts.ShiftDate, Shifts.ShiftSName, Shifts.ShiftFName, Shifts.BeginTime, Shifts.EndTime " & _
            "FROM ShiftCalendarShifts INNER JOIN Shifts ON ShiftCalendarShifts.ShiftId = Shifts.ShiftId"
        ''' <summary>
        ''' Employees and Companies are INNER joins, so an assignment disappears when its employee
        ''' or that employee's company is missing, while Departments and Shifts are LEFT joins: a
        ''' missing department or a ShiftId with no Shifts row keeps the row with DepartmentSName,
        ''' ShiftSName and ShiftFName null. Each added table wraps the joins before it in another
        ''' pair of parentheses, the nesting Jet requires for more than two tables.
        ''' </summary>
        Public Shared vw_EmployeeShiftDetails As String = "SELECT EmployeeShift.EmployeeShiftId, EmployeeShift.EmployeeId, EmployeeShift.ShiftId, EmployeeShift.FromDate, EmployeeShift.ToDate, EmployeeShift.ShiftType, EmployeeShift.LastModifiedBy, Employees.EmployeeName, Employees.EmployeeCode, Employees.StringCode, Employees.NumericCode, Employees.EmployeeCodeInDevice, Employees.CompanyId, Employees.DepartmentId, Employees.CategoryId, Employees.RecordStatus, " & _
            "Companies.CompanySName, Companies.CompanyIsVisible, Departments.DepartmentSName, Shifts.ShiftSName, Shifts.ShiftFName " & _
            "FROM (((EmployeeShift INNER JOIN Employees ON EmployeeShift.EmployeeId = Employees.EmployeeId) INNER JOIN Companies ON Employees.CompanyId = Companies.CompanyId) LEFT JOIN Departments ON Employees.DepartmentId = Departments.DepartmentId) LEFT JOIN Shifts ON EmployeeShift.ShiftId = Shifts.ShiftId"
        ''' <summary>
        ''' Employees and Companies are joined twice: once for the employee who worked the extra
        ''' shift, once, as Employees_1 and Companies_1, for the employee it was worked on behalf
        ''' of. The second copy's columns are renamed with an OnBehalf prefix so the two sets do not
        ''' collide. All four joins are INNER, so a row needs both employees and both companies; an
        ''' OnBehalfEmployeeId that is null matches nothing and drops the row.
        ''' </summary>
        Public Shared vw_MultiShiftDetails As String = "SELECT ExtraHourShift.ExtraHourShiftId, ExtraHourShift.EmployeeId, ExtraHourShift.MultiShiftdate, ExtraHourShift.OnBehalfEmployeeId, ExtraHourShift.Remarks, ExtraHourShift.IsCompensated, ExtraHourShift.CompensatedDate, " & _
            "Employees.EmployeeName, Employees.EmployeeCode, Employees.StringCode, Employees.NumericCode, Employees.CompanyId, Employees.DepartmentId, Employees.CategoryId, Companies.CompanySName, Companies.CompanyIsVisible, " & _
            "Employees_1.EmployeeName AS OnBehalfEmployeeName, Employees_1.EmployeeCode AS OnBehalfEmployeeCode, Employees_1.CompanyId AS OnBehalfCompanyId, Companies_1.CompanySName AS OnBehalfCompanySName, Companies_1.CompanyIsVisible AS OnBehalfCompanyIsVisible " & _
            "FROM (((ExtraHourShift INNER JOIN Employees ON ExtraHourShift.EmployeeId = Employees.EmployeeId) INNER JOIN Companies ON Employees.CompanyId = Companies.CompanyId) INNER JOIN Employees AS Employees_1 ON ExtraHourShift.OnBehalfEmployeeId = Employees_1.EmployeeId) INNER JOIN Companies AS Companies_1 ON Employees_1.CompanyId = Companies_1.CompanyId"
        ' End of views: shifts

        ' Views: employees
        Public Shared vw_EmployeeAndCategoryDetails As String = "SELECT Employees.*, Categories.CategoryFName, Categories.CategorySName, " & _
            "Categories.OTFormula, Categories.MinOT, Categories.MaxOT, Categories.GraceTime, " & _
            "Categories.EarlyGoingGraceTime, Categories.ConsiderFirstLastPunch, " & _
            "Categories.ConsiderEarlyPunch, Categories.ConsiderLatePunch, " & _
            "Categories.SundayWeeklyOff, Categories.SaturdayWeeklyOff, " & _
            "Categories.WhichSaturday, Categories.CalculateHalfDay, Categories.HalfDayMins, " & _
            "Categories.CalculateAbsentDay, Categories.AbsentDayMins, " & _
            "Categories.PCalculateHalfDay, Categories.PHalfDayMins, " & _
            "Categories.PCalculateAbsentDay, Categories.PAbsentDayMins, " & _
            "Categories.DeductBreakHours, Categories.TransferHPintoCompOff, " & _
            "Categories.TransferWOPintoCompOff, Categories.ForMissedPunch, " & _
            "Categories.WeeklyOff1, Categories.WeeklyOff2, Categories.MarkWOandHAsAbsent, " & _
            "Categories.MarkAsAbsentForLate, Categories.ContiousLateDay, " & _
            "Categories.AbsentDayType, Categories.MarkWOandHAsPreDayAbsent, " & _
            "Categories.MarkWOandHAsBothDayAbsent, Categories.MarkHalfDayForLate, " & _
            "Categories.MarkHalfDayForEarlyGoing, Categories.HalfDayLateByMins, " & _
            "Categories.HalfDayEarlyGoingMins FROM Employees INNER JOIN Categories ON " & _
            "Employees.CategoryId = Categories.CategoryId"
        ''' <summary>
        ''' Same shape as the payroll views below: EmployeePayDetails.* plus employee, company and
        ''' department columns. Employees.EmployeeId is not listed, so the employee id comes only
        ''' from the base table's own columns and no duplicate name arises. The employee join is
        ''' INNER, so pay details of an employee no longer in Employees are left out; Companies and
        ''' Departments are LEFT joins, keeping the row with null names when either is missing.
        ''' </summary>
        Public Shared vw_EmployeePayDetails As String = "SELECT EmployeePayDetails.*, Employees.EmployeeCode, Employees.EmployeeName, " & _
            "Employees.EmployeeCodeInDevice, Employees.Designation, Employees.CompanyId, " & _
            "Employees.DepartmentId, Employees.CategoryId, Employees.Status, " & _
            "Employees.StringCode, Employees.NumericCode, Employees.RecordStatus, " & _
            "Companies.CompanyFName, Companies.CompanySName, Departments.DepartmentFName, " & _
            "Departments.DepartmentSName FROM ((EmployeePayDetails INNER JOIN Employees ON " & _
            "EmployeePayDetails.EmployeeId = Employees.EmployeeId) LEFT JOIN Companies ON " & _
            "Employees.CompanyId = Companies.CompanyId) LEFT JOIN Departments ON " & _
            "Employees.DepartmentId = Departments.DepartmentId"
        ' End of views: employees

        ' Views: devices and punches
        Public Shared vw_DeviceLogList As String = "SELECT DeviceLogs.DeviceLogId, DeviceLogs.DeviceId, DeviceLogs.UserId, DeviceLogs.LogDate, DeviceLogs.Direction, DeviceLogs.AttDirection, DeviceLogs.C1, DeviceLogs.WorkCode, DeviceLogs.IsApproved, Devices.DeviceFName, Devices.DeviceSName, Employees.EmployeeId, Employees.EmployeeCode, Employees.EmployeeName, Employees.StringCode, Employees.NumericCode, Employees.CompanyId, Employees.DepartmentId, Employees.CategoryId, Employees.Status, Employees.RecordStatus, Companies.CompanySName, Departments.DepartmentSName, Categories.CategorySName FROM ((((DeviceLogs INNER JOIN Employees ON DeviceLogs.UserId = Employees.EmployeeCodeInDevice) LEFT JOIN Devices ON DeviceLogs.DeviceId = Devices.DeviceId) LEFT JOIN Companies ON Employees.CompanyId = Companies.CompanyId) LEFT JOIN Departments ON Employees.DepartmentId = Departments.DepartmentId) LEFT JOIN Categories ON Employees.CategoryId = Categories.CategoryId"
        ''' <summary>
        ''' The same columns and joins as vw_DeviceLogList plus WorKCodeName from a fifth, LEFT join
        ''' on DeviceLogs.WorkCode. A punch is matched to its employee only through UserId =
        ''' EmployeeCodeInDevice, and that join is INNER, so punches with no employee of that device
        ''' code are not listed. A punch whose work code has no WorkCodes row keeps a null name, and
        ''' a code found in more than one WorkCodes row repeats the punch once per match.
        ''' </summary>
        Public Shared vw_DevicelogsWorkcodeWise As String = "SELECT DeviceLogs.DeviceLogId, DeviceLogs.DeviceId, DeviceLogs.UserId, DeviceLogs.LogDate, DeviceLogs.Direction, DeviceLogs.AttDirection, DeviceLogs.C1, DeviceLogs.WorkCode, DeviceLogs.IsApproved, Devices.DeviceFName, Devices.DeviceSName, Employees.EmployeeId, Employees.EmployeeCode, Employees.EmployeeName, Employees.StringCode, Employees.NumericCode, Employees.CompanyId, Employees.DepartmentId, Employees.CategoryId, Employees.Status, Employees.RecordStatus, Companies.CompanySName, Departments.DepartmentSName, Categories.CategorySName, WorkCodes.WorKCodeName FROM (((((DeviceLogs INNER JOIN Employees ON DeviceLogs.UserId = Employees.EmployeeCodeInDevice) LEFT JOIN Devices ON DeviceLogs.DeviceId = Devices.DeviceId) LEFT JOIN Companies ON Employees.CompanyId = Companies.CompanyId) LEFT JOIN Departments ON Employees.DepartmentId = Departments.DepartmentId) LEFT JOIN Categories ON Employees.CategoryId = Categories.CategoryId) LEFT JOIN WorkCodes ON DeviceLogs.WorkCode = WorkCodes.WorkCode"
        ''' <summary>
        ''' Reads the same DeviceLogs.WorkCode column as vw_DevicelogsWorkcodeWise, but matches it
        ''' against CanteenItems.CanteenItemCode, giving the item's names and the employee and
        ''' employer contributions for each punch. The join is LEFT, so a punch whose code matches
        ''' no item still appears with the item columns null, and callers wanting only canteen
        ''' punches must filter on CanteenItemId themselves.
        ''' </summary>
        Public Shared vw_DevicelogsCanteenItemcodeWise As String = "SELECT DeviceLogs.DeviceLogId, DeviceLogs.DeviceId, DeviceLogs.UserId, DeviceLogs.LogDate, DeviceLogs.Direction, DeviceLogs.AttDirection, DeviceLogs.C1, DeviceLogs.WorkCode, DeviceLogs.IsApproved, Devices.DeviceFName, Devices.DeviceSName, Employees.EmployeeId, Employees.EmployeeCode, Employees.EmployeeName, Employees.StringCode, Employees.NumericCode, Employees.CompanyId, Employees.DepartmentId, Employees.CategoryId, Employees.Status, Employees.RecordStatus, Companies.CompanySName, Departments.DepartmentSName, Categories.CategorySName, CanteenItems.CanteenItemId, CanteenItems.CanteenItemName, CanteenItems.CanteenItemSName, CanteenItems.EmployeeContribution, CanteenItems.EmployerContribution FROM (((((DeviceLogs INNER JOIN Employees ON DeviceLogs.UserId = Employees.EmployeeCodeInDevice) LEFT JOIN Devices ON DeviceLogs.DeviceId = Devices.DeviceId) LEFT JOIN Companies ON Employees.CompanyId = Companies.CompanyId) LEFT JOIN Departments ON Employees.DepartmentId = Departments.DepartmentId) LEFT JOIN Categories ON Employees.CategoryId = Categories.CategoryId) LEFT JOIN CanteenItems ON DeviceLogs.WorkCode = CanteenItems.CanteenItemCode"
        ' End of views: devices and punches

        ' Views: attendance
        Public Shared vw_LogRecords As String = "SELECT DeviceLogs.*, Devices.DeviceFName, Devices.DeviceSName, Devices.DeviceType, Devices.SerialNumber FROM DeviceLogs INNER JOIN Devices ON DeviceLogs.DeviceId = Devices.DeviceId"
        ''' <summary>
        ''' One INNER join to Employees, so update records of an employee no longer present drop
        ''' out. Only the employee's CompanyId, DepartmentId and CategoryId are given, not company
        ''' or department names. Employees.Status comes through under that name here, while
        ''' vw_AttendanceLogs and vw_SpecialEntries rename it EmployeeStatus, so a filter written
        ''' against one of these views does not carry over unchanged.
        ''' </summary>
        Public Shared vw_AttendanceUpdatedLogs As String = "SELECT AttendanceLogUpdateDetails.*, Employees.EmployeeCode, Employees.EmployeeName, Employees.EmployeeCodeInDevice, Employees.StringCode, Employees.NumericCode, Employees.CompanyId, Employees.DepartmentId, Employees.CategoryId, Employees.Designation, Employees.EmployementType, Employees.Location, Employees.Grade, Employees.Team, Employees.RecordStatus, Employees.Status FROM AttendanceLogUpdateDetails INNER JOIN Employees ON AttendanceLogUpdateDetails.EmployeeId = Employees.EmployeeId"
        ''' <summary>
        ''' The widest attendance view: one row per AttendanceLogs row with the employee's details,
        ''' company, department, category and the full shift timing, so a report needs no further
        ''' lookups. Employees and Companies are INNER joins, so a record whose employee or company
        ''' is missing is left out; Departments, Categories and Shifts are LEFT joins, so a ShiftId
        ''' with no Shifts row keeps the record with all shift columns null. Employees.Status is
        ''' renamed EmployeeStatus to keep it apart from the columns AttendanceLogs.* supplies.
        ''' </summary>
        Public Shared vw_AttendanceLogs As String = "SELECT AttendanceLogs.*, Employees.EmployeeCode, Employees.EmployeeName, Employees.EmployeeCodeInDevice, Employees.StringCode, Employees.NumericCode, Employees.CompanyId, Employees.DepartmentId, Employees.CategoryId, Employees.Designation, Employees.EmployementType, Employees.Location, Employees.Grade, Employees.Team, Employees.RecordStatus, Employees.DOB, Employees.Gender, Employees.ContactNo, Employees.PermanentAddress, Employees.Status AS EmployeeStatus, Companies.CompanyFName, Companies.CompanySName, Companies.CompanyAddress, Companies.CompanyIsVisible, Companies.Logo, Departments.DepartmentFName, Departments.DepartmentSName, Categories.CategoryFName, Categories.CategorySName, Shifts.ShiftFName, Shifts.ShiftSName, Shifts.BeginTime, Shifts.EndTime, Shifts.Break1BeginTime, Shifts.Break1EndTime, Shifts.Break2BeginTime, Shifts.Break2EndTime, Shifts.ShiftDuration, Shifts.Break1Duration, Shifts.Break2Duration, Shifts.IsPartialDayApplicable, Shifts.PartialDay, Shifts.PartialDayBeginTime, Shifts.PartialDayEndTime FROM ((((AttendanceLogs INNER JOIN Employees ON AttendanceLogs.EmployeeId = Employees.EmployeeId) INNER JOIN Companies ON Employees.CompanyId = Companies.CompanyId) LEFT JOIN Departments ON Employees.DepartmentId = Departments.DepartmentId) LEFT JOIN Categories ON Employees.CategoryId = Categories.CategoryId) LEFT JOIN Shifts ON AttendanceLogs.ShiftId = Shifts.ShiftId"
        ''' <summary>
        ''' One INNER join to Employees, giving the same employee columns as
        ''' vw_AttendanceUpdatedLogs, but with the employee's status renamed EmployeeStatus as in
        ''' vw_AttendanceLogs, apart from the columns SpecialEntries.* brings.
        ''' </summary>
        Public Shared vw_SpecialEntries As String = "SELECT SpecialEntries.*, Employees.EmployeeCode, Employees.EmployeeName, Employees.EmployeeCodeInDevice, Employees.StringCode, Employees.NumericCode, Employees.CompanyId, Employees.DepartmentId, Employees.CategoryId, Employees.Designation, Employees.EmployementType, Employees.Location, Employees.Grade, Employees.Team, Employees.RecordStatus, Employees.Status AS EmployeeStatus FROM SpecialEntries INNER JOIN Employees ON SpecialEntries.EmployeeId = Employees.EmployeeId"
        ' End of views: attendance

        ' Views: reports
        Public Shared vw_VehicleLogs As String = "select * from (SELECT VehicleLogs.*, Vehicles.VehicleNumber, Vehicles.VehicleBrand, Vehicles.VehicleModel, Vehicles.VehicleEdition, Vehicles.VehicleOwnerName, Vehicles.VehicleOwnerPhoneNumber, Vehicles.VehicleType, Employees.EmployeeCode, Employees.EmployeeName, Employees.CompanyId, Employees.DepartmentId FROM (VehicleLogs INNER JOIN Vehicles ON VehicleLogs.VehicleId = Vehicles.VehicleId) LEFT JOIN Employees ON VehicleLogs.ConcernPerson = Employees.EmployeeId) a"
        ' End of views: reports

        ' Views: access control
        Public Shared vw_ControllerLogs As String = "SELECT ControllerLogs.ControllerLogId, ControllerLogs.ControllerId, Controllers.ControllerName, ControllerLogs.DownloadDate, ControllerLogs.LogDate, ControllerLogs.VerifyType, ControllerLogs.InOutState, ControllerLogs.UserId, ControllerLogs.EventType, ControllerLogs.RecordStatus AS ControllerLogsRecordStatus, Controllers.RecordStatus AS ControllersRecordStatus FROM ControllerLogs INNER JOIN Controllers ON ControllerLogs.ControllerId = Controllers.ControllerId"
        ''' <summary>
        ''' Both joins are INNER, so a card-to-device link is listed only while its card and its
        ''' device both exist. Each row carries the link's own window, FromDate, Todate, BeginTime,
        ''' EndTime and TimeZoneIndex, next to the card number and the device's names and
        ''' SerialNumber; Todate keeps that spelling as the column name callers must use.
        ''' </summary>
        Public Shared vw_AccessCardDevices As String = "SELECT AccessCardDevices.AccessCardDeviceId, AccessCardDevices.AccessCardId, AccessCards.AccessCardNumber, AccessCards.AccessCardName, AccessCards.Description, AccessCardDevices.DeviceId, Devices.DeviceFName, Devices.DeviceSName, Devices.SerialNumber, AccessCardDevices.FromDate, AccessCardDevices.Todate, AccessCardDevices.BeginTime, AccessCardDevices.EndTime, AccessCardDevices.TimeZoneIndex FROM (AccessCardDevices INNER JOIN AccessCards ON AccessCardDevices.AccessCardId = AccessCards.AccessCardId) INNER JOIN Devices ON AccessCardDevices.DeviceId = Devices.DeviceId"
        ' End of views: access control

        ' Views: payroll
        Public Shared vw_SalaryStructure As String = "SELECT SalaryStructures.*, Employees.EmployeeCode, Employees.EmployeeName, " & _
            "Employees.EmployeeCodeInDevice, Employees.Designation, Employees.CompanyId, " & _
            "Employees.DepartmentId, Employees.CategoryId, Employees.Status, " & _
            "Employees.StringCode, Employees.NumericCode, Employees.RecordStatus, " & _
            "Companies.CompanyFName, Companies.CompanySName, Departments.DepartmentFName, " & _
            "Departments.DepartmentSName FROM ((SalaryStructures INNER JOIN Employees ON " & _
            "SalaryStructures.EmployeeId = Employees.EmployeeId) LEFT JOIN Companies ON " & _
            "Employees.CompanyId = Companies.CompanyId) LEFT JOIN Departments ON " & _
            "Employees.DepartmentId = Departments.DepartmentId"
        ''' <summary>
        ''' Same shape as vw_EmployeePayDetails, over PayslipRecords. For instance, a payslip whose
        ''' employee has a DepartmentId with no Departments row is still listed, with
        ''' DepartmentFName and DepartmentSName null, while a payslip whose employee has left the
        ''' Employees table is not listed at all.
        ''' </summary>
        Public Shared vw_Payslip As String = "SELECT PayslipRecords.*, Employees.EmployeeCode, Employees.EmployeeName, " & _
            "Employees.EmployeeCodeInDevice, Employees.Designation, Employees.CompanyId, " & _
            "Employees.DepartmentId, Employees.CategoryId, Employees.Status, " & _
            "Employees.StringCode, Employees.NumericCode, Employees.RecordStatus, " & _
            "Companies.CompanyFName, Companies.CompanySName, Departments.DepartmentFName, " & _
            "Departments.DepartmentSName FROM ((PayslipRecords INNER JOIN Employees ON " & _
            "PayslipRecords.EmployeeId = Employees.EmployeeId) LEFT JOIN Companies ON " & _
            "Employees.CompanyId = Companies.CompanyId) LEFT JOIN Departments ON " & _
            "Employees.DepartmentId = Departments.DepartmentId"
        ''' <summary>
        ''' Same shape as vw_EmployeePayDetails, over LoanDetails. vw_LoanRepayment reaches the
        ''' employee through LoanDetails in the same way, joining on LoanId.
        ''' </summary>
        Public Shared vw_LoanDetails As String = "SELECT LoanDetails.*, Employees.EmployeeCode, Employees.EmployeeName, " & _
            "Employees.EmployeeCodeInDevice, Employees.Designation, Employees.CompanyId, " & _
            "Employees.DepartmentId, Employees.CategoryId, Employees.Status, " & _
            "Employees.StringCode, Employees.NumericCode, Employees.RecordStatus, " & _
            "Companies.CompanyFName, Companies.CompanySName, Departments.DepartmentFName, " & _
            "Departments.DepartmentSName FROM ((LoanDetails INNER JOIN Employees ON " & _
            "LoanDetails.EmployeeId = Employees.EmployeeId) LEFT JOIN Companies ON " & _
            "Employees.CompanyId = Companies.CompanyId) LEFT JOIN Departments ON " & _
            "Employees.DepartmentId = Departments.DepartmentId"
        ''' <summary>
        ''' The employee is reached through the loan: LoanRepayments to LoanDetails on LoanId, then
        ''' LoanDetails.EmployeeId to Employees, both INNER, so a repayment whose loan or whose
        ''' loan's employee is gone drops out. Only the listed loan fields are taken from
        ''' LoanDetails, not LoanDetails.*, so its other columns cannot clash with those of
        ''' LoanRepayments.*. Companies and Departments stay LEFT joins as in the other payroll
        ''' views.
        ''' </summary>
        Public Shared vw_LoanRepayment As String = "SELECT LoanRepayments.*, LoanDetails.EmployeeId, LoanDetails.LoanDate, " & _
            "LoanDetails.LoanType, LoanDetails.LoanAmount, LoanDetails.InterestRate, " & _
            "LoanDetails.IsSalaryAdvance, Employees.EmployeeCode, Employees.EmployeeName, " & _
            "Employees.EmployeeCodeInDevice, Employees.Designation, Employees.CompanyId, " & _
            "Employees.DepartmentId, Employees.CategoryId, Employees.Status, " & _
            "Employees.StringCode, Employees.NumericCode, Employees.RecordStatus, " & _
            "Companies.CompanyFName, Companies.CompanySName, Departments.DepartmentFName, " & _
            "Departments.DepartmentSName FROM (((LoanRepayments INNER JOIN LoanDetails ON " & _
            "LoanRepayments.LoanId = LoanDetails.LoanId) INNER JOIN Employees ON " & _
            "LoanDetails.EmployeeId = Employees.EmployeeId) LEFT JOIN Companies ON " & _
            "Employees.CompanyId = Companies.CompanyId) LEFT JOIN Departments ON " & _
            "Employees.DepartmentId = Departments.DepartmentId"
        ''' <summary>
        ''' Same shape as vw_EmployeePayDetails, over Reimbursements: INNER to Employees, LEFT to
        ''' Companies and Departments.
        ''' </summary>
        Public Shared vw_Reimbursement As String = "SELECT Reimbursements.*, Employees.EmployeeCode, Employees.EmployeeName, " & _
            "Employees.EmployeeCodeInDevice, Employees.Designation, Employees.CompanyId, " & _
            "Employees.DepartmentId, Employees.CategoryId, Employees.Status, " & _
            "Employees.StringCode, Employees.NumericCode, Employees.RecordStatus, " & _
            "Companies.CompanyFName, Companies.CompanySName, Departments.DepartmentFName, " & _
            "Departments.DepartmentSName FROM ((Reimbursements INNER JOIN Employees ON " & _
            "Reimbursements.EmployeeId = Employees.EmployeeId) LEFT JOIN Companies ON " & _
            "Employees.CompanyId = Companies.CompanyId) LEFT JOIN Departments ON " & _
            "Employees.DepartmentId = Departments.DepartmentId"
        ' End of views: payroll

    End Class
End Namespace
