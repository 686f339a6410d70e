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
        Public Shared vw_ControllerLogs As String = "SELECT ControllerLogs.ControllerLogId, ControllerLogs.ControllerId, Controllers.ControllerName, ControllerLogs.DownloadDate, ControllerLogs.LogDate, ControllerLogs.VerifyType, ControllerLogs.InOutState, ControllerLogs.UserId, ControllerLogs.EventType, ControllerLogs.RecordStatus AS ControllerLogsRecordStatus, Controllers.RecordStatus AS ControllersRecordStatus FROM ControllerLogs INNER JOIN Controllers ON ControllerLogs.ControllerId = Controllers.ControllerId"
        Public Shared vw_AccessCardDevices As String = "SELECT AccessCardDevices.AccessCardDeviceId, AccessCardDevices.AccessCardId, AccessCards.AccessCardNumber, AccessCards.AccessCardName, AccessCards.Description, AccessCardDevices.DeviceId, Devices.DeviceFName, Devices.DeviceSName, Devices.SerialNumber, AccessCardDevices.FromDate, AccessCardDevices.Todate, AccessCardDevices.BeginTime, AccessCardDevices.EndTime, AccessCardDevices.TimeZoneIndex FROM (AccessCardDevices INNER JOIN AccessCards ON AccessCardDevices.AccessCardId = AccessCards.AccessCardId) INNER JOIN Devices ON AccessCardDevices.DeviceId = Devices.DeviceId"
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
