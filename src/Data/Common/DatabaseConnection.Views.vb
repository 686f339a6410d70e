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
        Public Shared vw_EmployeeAndCategoryDetails As String = "" ' PLACEHOLDER
        Public Shared vw_EmployeePayDetails As String = "" ' PLACEHOLDER
        ' End of views: employees (issue 8)

        ' Views: devices and punches (issue 9)
        Public Shared vw_DeviceLogList As String = "SELECT DeviceLogs.DeviceLogId, DeviceLogs.DeviceId, DeviceLogs.UserId, DeviceLogs.LogDate, DeviceLogs.Direction AS AttDirection, DeviceLogs.C1, DeviceLogs.WorkCode, DeviceLogs.IsApproved, Devices.DeviceFName, Devices.DeviceSName, Employees.EmployeeId, Employees.EmployeeCode, Employees.EmployeeName, Employees.StringCode, Employees.NumericCode, Employees.CompanyId, Employees.DepartmentId, Employees.CategoryId, Employees.Status, Employees.RecordStatus, Companies.CompanySName, Departments.DepartmentSName, Categories.CategorySName FROM ((((DeviceLogs INNER JOIN Employees ON DeviceLogs.UserId = Employees.EmployeeCodeInDevice) LEFT JOIN Devices ON DeviceLogs.DeviceId = Devices.DeviceId) LEFT JOIN Companies ON Employees.CompanyId = Companies.CompanyId) LEFT JOIN Departments ON Employees.DepartmentId = Departments.DepartmentId) LEFT JOIN Categories ON Employees.CategoryId = Categories.CategoryId"
        Public Shared vw_DevicelogsWorkcodeWise As String = "SELECT DeviceLogs.DeviceLogId, DeviceLogs.DeviceId, DeviceLogs.UserId, DeviceLogs.LogDate, DeviceLogs.Direction AS AttDirection, DeviceLogs.C1, DeviceLogs.WorkCode, DeviceLogs.IsApproved, Devices.DeviceFName, Devices.DeviceSName, Employees.EmployeeId, Employees.EmployeeCode, Employees.EmployeeName, Employees.StringCode, Employees.NumericCode, Employees.CompanyId, Employees.DepartmentId, Employees.CategoryId, Employees.Status, Employees.RecordStatus, Companies.CompanySName, Departments.DepartmentSName, Categories.CategorySName, WorkCodes.WorKCodeName FROM (((((DeviceLogs INNER JOIN Employees ON DeviceLogs.UserId = Employees.EmployeeCodeInDevice) LEFT JOIN Devices ON DeviceLogs.DeviceId = Devices.DeviceId) LEFT JOIN Companies ON Employees.CompanyId = Companies.CompanyId) LEFT JOIN Departments ON Employees.DepartmentId = Departments.DepartmentId) LEFT JOIN Categories ON Employees.CategoryId = Categories.CategoryId) LEFT JOIN WorkCodes ON DeviceLogs.WorkCode = WorkCodes.WorkCode"
        Public Shared vw_DevicelogsCanteenItemcodeWise As String = "SELECT DeviceLogs.DeviceLogId, DeviceLogs.DeviceId, DeviceLogs.UserId, DeviceLogs.LogDate, DeviceLogs.Direction AS AttDirection, DeviceLogs.C1, DeviceLogs.WorkCode, DeviceLogs.IsApproved, Devices.DeviceFName, Devices.DeviceSName, Employees.EmployeeId, Employees.EmployeeCode, Employees.EmployeeName, Employees.StringCode, Employees.NumericCode, Employees.CompanyId, Employees.DepartmentId, Employees.CategoryId, Employees.Status, Employees.RecordStatus, Companies.CompanySName, Departments.DepartmentSName, Categories.CategorySName, CanteenItems.CanteenItemId, CanteenItems.CanteenItemName, CanteenItems.CanteenItemSName, CanteenItems.EmployeeContribution, CanteenItems.EmployerContribution FROM (((((DeviceLogs INNER JOIN Employees ON DeviceLogs.UserId = Employees.EmployeeCodeInDevice) LEFT JOIN Devices ON DeviceLogs.DeviceId = Devices.DeviceId) LEFT JOIN Companies ON Employees.CompanyId = Companies.CompanyId) LEFT JOIN Departments ON Employees.DepartmentId = Departments.DepartmentId) LEFT JOIN Categories ON Employees.CategoryId = Categories.CategoryId) LEFT JOIN CanteenItems ON DeviceLogs.WorkCode = CanteenItems.CanteenItemCode"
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
        Public Shared vw_SalaryStructure As String = "" ' PLACEHOLDER
        Public Shared vw_Payslip As String = "" ' PLACEHOLDER
        Public Shared vw_LoanDetails As String = "" ' PLACEHOLDER
        Public Shared vw_LoanRepayment As String = "" ' PLACEHOLDER
        Public Shared vw_Reimbursement As String = "" ' PLACEHOLDER
        ' End of views: payroll (issue 16)

    End Class
End Namespace
