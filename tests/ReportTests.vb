Imports eTimeTrackLiteLibrary.Data.Master

' Reports; import from another database.
Public Class ReportTests
    ''' <summary>
    ''' Two employees with calculated punches feed every report loader here; the counts follow from
    ''' the seven-day range in strWeek, which gives one calculated row per employee per day.
    ''' </summary>
    <Fact>
    Public Sub ReportsReturnTheCalculatedAndStoredRows()
        ' The counts below assume the database holds only the rows this test adds.
        NewDatabase()
        ' Each call returns the new employee's id, which the report filters below use; the code
        ' passed in is also the UserId the punch reports filter on further down.
        Dim intFirst As Integer = AttendanceTests.NewEmployeeWithPunches("101")
        Dim intSecond As Integer = AttendanceTests.NewEmployeeWithPunches("102")
        ' Reports read the rows the calculation stores, so both employees are calculated before
        ' any report is loaded.
        AttendanceTests.Calculate(intFirst)
        AttendanceTests.Calculate(intSecond)
        Dim objError As New ErrorObj
        ' A filter in DataTable expression syntax, with dates between # signs; its range spans
        ' seven days, so one employee gives 7 rows and two give 14.
        Dim strWeek As String = "AttendanceDate >= #2024-03-04# and AttendanceDate <= #2024-03-10#"

        ' ds starts as Nothing and is read right after the call, so the loader must hand back a
        ' filled DataSet.
        Dim ds As DataSet = Nothing
        ReportManagement.LoadReportData(strWeek & " and EmployeeId=" & intFirst, objError, ds)
        Assert.Equal("", objError.Message)
        Assert.Equal(7, ds.Tables(0).Rows.Count)
        ' Each row belongs to the filtered employee and also carries the company short name, so
        ' the report joins employee and company data onto the attendance rows.
        Assert.True(ds.Tables(0).Rows.Cast(Of DataRow).All(Function(r) CInt(r("EmployeeId")) = intFirst AndAlso CStr(r("CompanySName")) = "Acme"))
        ' Two employees over the same seven days: 2 × 7 = 14 rows.
        ReportManagement.LoadReportDataForMatrix(strWeek & " and EmployeeId in (" & intFirst & "," & intSecond & ")", objError, ds)
        Assert.Equal(14, ds.Tables(0).Rows.Count)
        ReportManagement.LoadReportDataForYearlySummary(strWeek & " and EmployeeId=" & intSecond, objError, ds)
        Assert.Equal(7, ds.Tables(0).Rows.Count)
        ' A range with no stored rows gives an empty table and leaves the error message blank, so
        ' no data is not treated as an error.
        ReportManagement.LoadReportData("AttendanceDate >= #2023-03-04# and AttendanceDate <= #2023-03-10#", objError, ds)
        Assert.Equal(0, ds.Tables(0).Rows.Count)
        Assert.Equal("", objError.Message)

        ' Manual entries are the punches of the manual-entry device (1); a punch is found again by
        ' user and time.
        DeviceManagement.AddDeviceLogs(New DeviceLogs With {.DeviceId = 1, .DeviceEmpCode = "101", .LogDateInString = "2024-03-09 10:00:00", .DownloadDate = "2024-03-09 10:00:00"}, objError)
        ' A new DataSet, so Tables(0) below is the table this call fills.
        ds = New DataSet
        ' Besides the filter, the call takes the date range as strings; of the first employee's
        ' punches that week, only the one just added through device 1 counts.
        ReportManagement.GetManualEntryDetailsWithFilterExperession("UserId='101'", objError, ds, "2024-03-04", "2024-03-10")
        Assert.Equal(1, ds.Tables(0).Rows.Count)
        ' The duplicate lookup matches the time string and the user id against the table just
        ' loaded.
        Assert.NotNull(ReportManagement.GetDuplicateLogDetail("2024-03-09 10:00:00", ds.Tables(0), "101"))

        ' Leave and outdoor lists.
        Execute("insert into LeaveTypes (LeaveTypeFName, LeaveTypeSName) values ('Casual Leave', 'CL')")
        ' IsApproved -1 is True as Access stores it; LeaveTypeId 1 expects the leave type inserted
        ' just above to be the first row of its table.
        Execute("insert into LeaveEntries (LeaveTypeId, EmployeeId, FromDate, ToDate, LeaveDuration, LeaveStatus, IsApproved, Remarks) values (1, " & intFirst & ", '2024-03-06', '2024-03-06', 1, 'Approved', -1, 'Family')")
        ' Duration '480' matches the span given: 17:00 − 09:00 = 8 h = 480 minutes.
        Execute("insert into SpecialEntries (EmployeeId, FromDate, ToDate, SpecialType, Duration, BeginTime, EndTime, IsApproved, Remarks) values (" & intSecond & ", '2024-03-09', '2024-03-09', 'OD', '480', '09:00', '17:00', -1, 'Site visit')")
        ds = New DataSet
        ReportManagement.GetLeaveEntryDetailsWithFilterExperession("EmployeeId=" & intFirst, objError, ds)
        ' The leave list carries the leave type's short name, joined through LeaveTypeId.
        Assert.Equal("CL", ds.Tables(0).Rows(0)("LeaveTypeSName"))
        ds = New DataSet
        ReportManagement.GetOutDoorEntryDetailsWithFilterExperession("EmployeeId=" & intSecond, objError, ds)
        ' The outdoor list returns the entry's remarks under the column name
        ' SpecialEntriesRemarks.
        Assert.Equal("Site visit", ds.Tables(0).Rows(0)("SpecialEntriesRemarks"))
        Assert.Equal("", objError.Message)

        ' Recalculated, the leave and outdoor entries show on their days.
        AttendanceTests.Calculate(intFirst)
        AttendanceTests.Calculate(intSecond)
        ' The leave day's status takes the leave type's short name.
        Assert.Equal("CL", Query("select StatusCode from AttendanceLogs where EmployeeId=" & intFirst & " and AttendanceDate=#2024-03-06#").Rows(0)(0))
        Assert.Equal("P(OD)", Query("select StatusCode from AttendanceLogs where EmployeeId=" & intSecond & " and AttendanceDate=#2024-03-09#").Rows(0)(0))

        ' Vehicle logs and custom OT settings.
        Execute("insert into Vehicles (VehicleNumber, VehicleType) values ('KA01', 'Truck')")
        ' ConcernPerson holds the employee id, not a name.
        Execute("insert into VehicleLogs (VehicleId, ConcernPerson, PurposeOfEntry, VehicleInTime, VehicleOutTime) values (1, " & intFirst & ", 'Delivery', '2024-03-05 10:00:00', '2024-03-05 11:00:00')")
        ReportManagement.LoadReportDataForVehicleLogs("VehicleNumber='KA01'", objError, ds)
        ' EmployeeName is looked up through the ConcernPerson id.
        Assert.Equal("Asha 101", ds.Tables(0).Rows(0)("EmployeeName"))
        ReportManagement.UpdateCustomOTSettings("WD", "NOT", "HOT", "WOT", "1.5", "2", "2", objError)
        ' Saved twice with a different normal multiplier; the read below finds one row holding the
        ' later value, so the update overwrites a single settings row instead of adding one.
        ReportManagement.UpdateCustomOTSettings("WD", "NOT", "HOT", "WOT", "1.25", "2", "2", objError)
        ReportManagement.GetCustomOTSettings(objError, ds)
        Assert.Equal(1, ds.Tables(0).Rows.Count)
        Assert.Equal("1.25", ds.Tables(0).Rows(0)("NormalOTMultiplyBy"))
        Assert.Equal("", objError.Message)

        ' Log, canteen and random-check reports read DeviceLogs (an older version's punches) and
        ' each month's table; a punch held in both shows once, with the direction it was stored with.
        Execute("update CanteenItems set EmployeeContribution='10', EmployerContribution='30' where CanteenItemCode='2'")
        Execute("insert into WorkCodes (WorkCode, WorKCodeName) values ('2', 'Lunch')")
        ' Written straight into DeviceLogs, not through AddDeviceLogs, with its direction given.
        Execute("insert into DeviceLogs (DeviceId, UserId, LogDate, Direction, IsApproved) values (4, '101', '2024-03-07 20:00:00', 'out', -1)")
        ' One punch in March and one in April, so the reports below must read more than one
        ' month's table.
        For Each strPunch As String In {"2024-03-09 13:00:00", "2024-04-02 13:00:00"}
            DeviceManagement.AddDeviceLogs(New DeviceLogs With {.DeviceId = 4, .DeviceEmpCode = "101", .LogDateInString = strPunch, .DownloadDate = strPunch, .WorkCode = "2"}, objError)
        Next
        ds = New DataSet
        ' The range covers both months; from the 7th on, user 101 has two punches on the 7th, two
        ' on the 9th and one in April, giving 5 rows.
        ReportManagement.GetEmployeeLogDetailsByDatasset(ds, "UserId='101' and LogDate >= #2024-03-07#", objError, "2024-03-01", "2024-04-30")
        Assert.Equal(5, ds.Tables(0).Rows.Count)
        ' The punch written into DeviceLogs keeps the direction stored with it.
        Assert.Equal("out", ds.Tables(0).Select("LogDate = #2024-03-07 20:00:00#")(0)("Direction"))
        ds = New DataSet
        ReportManagement.GetEmployeeCanteenLogsInDatasset(ds, "CanteenItemSName='LN'", objError, "2024-03-01", "2024-04-30")
        ' Both work-code-2 punches show the employer contribution set above, read back as a
        ' string.
        Assert.Equal({"30", "30"}, ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("EmployerContribution"))).ToArray())
        ds = New DataSet
        ReportManagement.GetEmployeeCanteenWorkCodeLogsInDatasset(ds, "WorkCode='2'", objError, "2024-03-01", "2024-04-30")
        ' The work-code report joins the work code's name onto each of the same two punches.
        Assert.Equal({"Lunch", "Lunch"}, ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("WorKCodeName"))).ToArray())
        ' The random check works out the directions of the alternating gate's punches, and its
        ' report shows them.
        Dim objConnection = CalculateAttendenceManagement.OpenCalculateEmployeeAttendanceConnection()
        ' Covers the same seven days for the first employee only, filtered by its id.
        CalculateAttendenceManagement.CalculateEmployeeAttendance(intFirst, #3/4/2024#, #3/10/2024#, Nothing, "EmployeeId=" & intFirst, objConnection, True, True)
        CalculateAttendenceManagement.CloseCalculateEmployeeAttendanceConnection(objConnection)
        ds = New DataSet
        ' Up to the 10th the April punch is left out; the eight March punches alternate in and out
        ' within each day, and the 20:00 punch stored as out stays out.
        ReportManagement.LoadRandomCheckReportData(ds, #3/10/2024#, objError)
        Assert.Equal("04 08:55 in,04 18:05 out,05 09:40 in,05 18:00 out,07 09:00 in,07 20:00 out,09 10:00 in,09 13:00 out",
                     String.Join(",", ds.Tables(0).Rows.Cast(Of DataRow).OrderBy(Function(r) CDate(r("LogDate"))).Select(Function(r) CDate(r("LogDate")).ToString("dd HH:mm") & " " & CStr(r("AttDirection")))))
        Assert.Equal("", objError.Message)

        ' Payslip, loan and reimbursement records as their managers store them.
        PayslipManagement.AddPayslip(New PaySlip With {.EmployeeId = intFirst, .PaySlipDate = "2024-03-31", .Basic = "10000", .HRA = "0", .DA = "0", .Conveyance = "0", .TDS = "0", .PF = "0", .ESIC = "0", .PT = "0",
            .OTHours = "00:00", .OTPerHour = "0", .TotalOT = "0", .AbsentDays = "0", .LWOPDays = "0", .LOPPerDay = "0", .TotalLOP = "0", .PFEmployerContribution = "0", .ESICEmployerContribution = "0"}, objError)
        ' TotalAmount is passed in, not computed: 5000 plus 5% interest, 250, gives 5250.
        LoanManagement.AddLoan(New Loan With {.EmployeeId = intFirst, .LoanDate = "2024-03-01", .LoanType = "Housing", .LoanAmount = "5000", .InterestRate = "5", .TotalAmount = "5250", .Remarks = ""}, objError)
        ReimbursementManagement.AddReimbursement(New Reimbursement With {.EmployeeId = intFirst, .ReimbursementDate = "2024-03-05", .ReimbursementReason = "Travel", .ReimbursementAmount = "120", .Remarks = ""}, objError)
        Assert.Equal("", objError.Message)
        ' Each record kind gets its own DataSet, so the tables read below cannot mix.
        Dim dsPayslip As New DataSet, dsLoan As New DataSet, dsReimbursement As New DataSet, dsNone As New DataSet
        ReportManagement.GetEmployeePaySlipRecordInDatasset(dsPayslip, "EmployeeId=" & intFirst, objError)
        ReportManagement.GetEmployeeLoanRecordInDatasset(dsLoan, "EmployeeId=" & intFirst, objError)
        ReportManagement.GetEmployeeReimbursementRecordInDatasset(dsReimbursement, "EmployeeId=" & intFirst, objError)
        ' The second employee has no payslip: the table comes back empty, with no error.
        ReportManagement.GetEmployeePaySlipRecordInDatasset(dsNone, "EmployeeId=" & intSecond, objError)
        ' Basic went in as the string 10000; CDbl reads it back whatever type the column holds.
        Assert.Equal(10000.0, CDbl(dsPayslip.Tables(0).Rows(0)("Basic")))
        Assert.Equal("Housing", dsLoan.Tables(0).Rows(0)("LoanType"))
        ' Reimbursement rows carry the company short name, joined through the employee.
        Assert.Equal("Acme", dsReimbursement.Tables(0).Rows(0)("CompanySName"))
        Assert.Equal(0, dsNone.Tables(0).Rows.Count)
        Assert.Equal("", objError.Message)
    End Sub

    ''' <summary>
    ''' A source database is built and set aside, then a second one becomes current; each import
    ''' reads the source through an OLE DB connection string, while each exists check looks at the
    ''' current database.
    ''' </summary>
    <Fact>
    Public Sub ImportsFromAnotherDatabase()
        ' NewDatabase returns the file path, kept as the source for the imports.
        Dim strOther As String = NewDatabase()
        Execute("insert into Companies (CompanyFName, CompanySName) values ('Acme Limited', 'Acme')")
        Execute("insert into Companies (CompanyFName, CompanySName) values ('Globex Limited', 'Globex')")
        Execute("insert into Departments (DepartmentFName, DepartmentSName) values ('Stores', 'ST')")
        Execute("insert into Devices (DeviceFName, DeviceSName, SerialNumber, DeviceDirection, DeviceType) values ('Gate', 'G1', 'SN1', 'in', 'Attendance')")
        Execute("insert into Employees (EmployeeName, EmployeeCode, EmployeeCodeInDevice, CompanyId, Status) values ('Ravi', 'E7', '7', 1, 'Working')")
        Execute("insert into EmployeesBio (EmployeeId, BioType, BioVersion, BioId, Bio) values (1, 'Fingerprint', '10', 0, 'TPL')")
        Dim objError As New ErrorObj
        ' Stored through AddDeviceLogs in March, the punch is later read from the source's
        ' DeviceLogs_3_2024 table.
        DeviceManagement.AddDeviceLogs(New DeviceLogs With {.DeviceId = 4, .DeviceEmpCode = "7", .LogDateInString = "2024-03-05 09:00:00", .DownloadDate = "2024-03-05 09:00:00"}, objError)
        ' The source is unloaded before the next NewDatabase; from here on its file is reached
        ' only through strConnection.
        DatabaseConnection.UnloadDB(True)

        ' The target repeats the first company, the device and the employee but has no second
        ' company and no department, so the exists checks below come out both ways.
        NewDatabase()
        Execute("insert into Companies (CompanyFName, CompanySName) values ('Acme Limited', 'Acme')")
        Execute("insert into Devices (DeviceFName, DeviceSName, SerialNumber, DeviceDirection, DeviceType) values ('Gate', 'G1', 'SN1', 'in', 'Attendance')")
        Execute("insert into Employees (EmployeeName, EmployeeCode, EmployeeCodeInDevice, CompanyId, Status) values ('Ravi', 'E7', '7', 1, 'Working')")
        Dim strConnection As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & strOther

        Dim dv As DataView = Nothing, dvBio As DataView = Nothing
        OtherDBManagement.ImportCompaniesFromOtherDB(strConnection, dv, objError)
        ' Both source companies come back, in the order they were inserted there.
        Assert.Equal(2, dv.Count)
        Dim blnExists As Boolean
        ' The first company's full name is also in the current database; the second is not.
        OtherDBManagement.CheckCompanyExists(CStr(dv(0)("CompanyFName")), blnExists)
        Assert.True(blnExists)
        OtherDBManagement.CheckCompanyExists(CStr(dv(1)("CompanyFName")), blnExists)
        Assert.False(blnExists)
        OtherDBManagement.ImportDepartmentsFromOtherDB(strConnection, dv, objError)
        OtherDBManagement.CheckDepartmentExists(CStr(dv(0)("DepartmentFName")), blnExists)
        Assert.False(blnExists)
        OtherDBManagement.ImportEmployeesFromOtherDB(strConnection, dv, dvBio, objError)
        Assert.Equal("Ravi", dv(0)("EmployeeName"))
        Assert.Equal("TPL", dvBio(0)("Bio"))
        ' UserId holds the device code the punch was stored under.
        OtherDBManagement.GetDeviceLogsOtherDB(strConnection, dv, "DeviceLogs_3_2024", objError)
        Assert.Equal("7", dv(0)("UserId"))
        Assert.Equal("", objError.Message)

        ' A device of the other database whose names are taken here is stored under new names.
        OtherDBManagement.ImportDevicesFromOtherDB(strConnection, dv, objError)
        dv.RowFilter = "SerialNumber='SN1'"
        ' The source device's full name is already taken in the current database.
        OtherDBManagement.CheckDeviceExists(CStr(dv(0)("DeviceFName")), blnExists)
        Assert.True(blnExists)
        ' Built from the source row, with the connection fields supplied here.
        Dim objDevice As New Device With {.DeviceFName = CStr(dv(0)("DeviceFName")), .DeviceSName = CStr(dv(0)("DeviceSName")), .SerialNumber = CStr(dv(0)("SerialNumber")), .DeviceDirection = "in", .ConnectionType = "USB", .CommKey = "0", .DeviceType = "Attendance"}
        Dim intDeviceId As Integer
        ' intDeviceId receives the new device's id, which the query below uses.
        OtherDBManagement.AddDeviceOtherDB(intDeviceId, objDevice, objError)
        Assert.Equal("", objError.Message)
        ' The stored full name differs from the taken one.
        Assert.Equal("GateTest11", Query("select DeviceFName from Devices where DeviceId=" & intDeviceId).Rows(0)(0))

        ' For employee 1, the second argument lands in EmployeeDevicePassword and the template
        ' list's item in EmployeesBio.Bio, with the version list passed alongside.
        OtherDBManagement.SaveEmployeeBioOtherDB(1, "1234", "", 0, New ArrayList From {"TPL"}, "", New ArrayList From {"10"}, "", objError)
        Assert.Equal("1234", Query("select EmployeeDevicePassword from Employees where EmployeeId=1").Rows(0)(0))
        Assert.Equal("TPL", Query("select Bio from EmployeesBio where EmployeeId=1").Rows(0)(0))
    End Sub
End Class
