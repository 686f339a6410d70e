Namespace Data.Common
    Partial Public Class DatabaseConnection
        ' The vw_ SELECTs that callers nest as "( vw_X ) a", one section an area.

        ' Views: organisation, leave (issue 6)
        Public Shared vw_CompanyDepartmentShifts As String = "" ' PLACEHOLDER
        Public Shared vw_LeaveEntries As String = "" ' PLACEHOLDER
        ' End of views: organisation, leave (issue 6)

        ' Views: shifts (issue 7)
        Public Shared vw_ShiftCalendarShifts As String = "" ' PLACEHOLDER
        Public Shared vw_EmployeeShiftDetails As String = "" ' PLACEHOLDER
        Public Shared vw_MultiShiftDetails As String = "" ' PLACEHOLDER
        ' End of views: shifts (issue 7)

        ' Views: employees (issue 8)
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
        Public Shared vw_EmployeePayDetails As String = "SELECT EmployeePayDetails.*, Employees.EmployeeCode, Employees.EmployeeName, " & _
            "Employees.EmployeeCodeInDevice, Employees.Designation, Employees.CompanyId, " & _
            "Employees.DepartmentId, Employees.CategoryId, Employees.Status, " & _
            "Employees.StringCode, Employees.NumericCode, Employees.RecordStatus, " & _
            "Companies.CompanyFName, Companies.CompanySName, Departments.DepartmentFName, " & _
            "Departments.DepartmentSName FROM ((EmployeePayDetails INNER JOIN Employees ON " & _
            "EmployeePayDetails.EmployeeId = Employees.EmployeeId) LEFT JOIN Companies ON " & _
            "Employees.CompanyId = Companies.CompanyId) LEFT JOIN Departments ON " & _
            "Employees.DepartmentId = Departments.DepartmentId"
        ' End of views: employees (issue 8)

        ' Views: devices and punches (issue 9)
        Public Shared vw_DeviceLogList As String = "" ' PLACEHOLDER
        Public Shared vw_DevicelogsWorkcodeWise As String = "" ' PLACEHOLDER
        Public Shared vw_DevicelogsCanteenItemcodeWise As String = "" ' PLACEHOLDER
        ' End of views: devices and punches (issue 9)

        ' Views: attendance (issue 12)
        Public Shared vw_LogRecords As String = "" ' PLACEHOLDER
        Public Shared vw_AttendanceUpdatedLogs As String = "" ' PLACEHOLDER
        Public Shared vw_AttendanceLogs As String = "" ' PLACEHOLDER
        Public Shared vw_SpecialEntries As String = "" ' PLACEHOLDER
        ' End of views: attendance (issue 12)

        ' Views: reports (issue 13)
        Public Shared vw_VehicleLogs As String = "" ' PLACEHOLDER
        ' End of views: reports (issue 13)

        ' Views: access control (issue 15)
        Public Shared vw_ControllerLogs As String = "" ' PLACEHOLDER
        Public Shared vw_AccessCardDevices As String = "" ' PLACEHOLDER
        ' End of views: access control (issue 15)

        ' Views: payroll (issue 16)
        Public Shared vw_SalaryStructure As String = "SELECT SalaryStructures.*, Employees.EmployeeCode, Employees.EmployeeName, " & _
            "Employees.EmployeeCodeInDevice, Employees.Designation, Employees.CompanyId, " & _
            "Employees.DepartmentId, Employees.CategoryId, Employees.Status, " & _
            "Employees.StringCode, Employees.NumericCode, Employees.RecordStatus, " & _
            "Companies.CompanyFName, Companies.CompanySName, Departments.DepartmentFName, " & _
            "Departments.DepartmentSName FROM ((SalaryStructures INNER JOIN Employees ON " & _
            "SalaryStructures.EmployeeId = Employees.EmployeeId) LEFT JOIN Companies ON " & _
            "Employees.CompanyId = Companies.CompanyId) LEFT JOIN Departments ON " & _
            "Employees.DepartmentId = Departments.DepartmentId"
        Public Shared vw_Payslip As String = "SELECT PayslipRecords.*, Employees.EmployeeCode, Employees.EmployeeName, " & _
            "Employees.EmployeeCodeInDevice, Employees.Designation, Employees.CompanyId, " & _
            "Employees.DepartmentId, Employees.CategoryId, Employees.Status, " & _
            "Employees.StringCode, Employees.NumericCode, Employees.RecordStatus, " & _
            "Companies.CompanyFName, Companies.CompanySName, Departments.DepartmentFName, " & _
            "Departments.DepartmentSName FROM ((PayslipRecords INNER JOIN Employees ON " & _
            "PayslipRecords.EmployeeId = Employees.EmployeeId) LEFT JOIN Companies ON " & _
            "Employees.CompanyId = Companies.CompanyId) LEFT JOIN Departments ON " & _
            "Employees.DepartmentId = Departments.DepartmentId"
        Public Shared vw_LoanDetails As String = "SELECT LoanDetails.*, Employees.EmployeeCode, Employees.EmployeeName, " & _
            "Employees.EmployeeCodeInDevice, Employees.Designation, Employees.CompanyId, " & _
            "Employees.DepartmentId, Employees.CategoryId, Employees.Status, " & _
            "Employees.StringCode, Employees.NumericCode, Employees.RecordStatus, " & _
            "Companies.CompanyFName, Companies.CompanySName, Departments.DepartmentFName, " & _
            "Departments.DepartmentSName FROM ((LoanDetails INNER JOIN Employees ON " & _
            "LoanDetails.EmployeeId = Employees.EmployeeId) LEFT JOIN Companies ON " & _
            "Employees.CompanyId = Companies.CompanyId) LEFT JOIN Departments ON " & _
            "Employees.DepartmentId = Departments.DepartmentId"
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
        Public Shared vw_Reimbursement As String = "SELECT Reimbursements.*, Employees.EmployeeCode, Employees.EmployeeName, " & _
            "Employees.EmployeeCodeInDevice, Employees.Designation, Employees.CompanyId, " & _
            "Employees.DepartmentId, Employees.CategoryId, Employees.Status, " & _
            "Employees.StringCode, Employees.NumericCode, Employees.RecordStatus, " & _
            "Companies.CompanyFName, Companies.CompanySName, Departments.DepartmentFName, " & _
            "Departments.DepartmentSName FROM ((Reimbursements INNER JOIN Employees ON " & _
            "Reimbursements.EmployeeId = Employees.EmployeeId) LEFT JOIN Companies ON " & _
            "Employees.CompanyId = Companies.CompanyId) LEFT JOIN Departments ON " & _
            "Employees.DepartmentId = Departments.DepartmentId"
        ' End of views: payroll (issue 16)

    End Class
End Namespace
