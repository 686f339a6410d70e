Imports eTimeTrackLiteLibrary.Data.Master

''' <summary>
''' Does what a caller of the library does: saves the DB settings, creates the database from the
''' shipped schema when the file is missing (the installer's part), then calls a few jobs and
''' prints what came back. Usage: example [database file]
''' </summary>
Module Program
    Sub Main(ByVal args() As String)
        ' With no argument the database sits in the temp folder, so a later run without arguments
        ' reuses the file an earlier run created.
        Dim strFile As String = If(args.Length > 0, args(0), Path.Combine(Path.GetTempPath(), "eTimeTrackLite-example.mdb"))
        Dim objError As New ErrorObj
        ' Checked before SaveDBSettings or any other library call, so CreateDatabase below runs
        ' only for a file that did not exist when the program started.
        Dim blnNew As Boolean = Not File.Exists(strFile)
        SettingsManagement.SaveDBSettings("MS Access", strFile, "False", "", objError)
        ' Runs after the settings are saved, since CreateDatabase executes its statements through
        ' DatabaseConnection, which builds its connection string from those settings.
        If blnNew Then CreateDatabase()
        UserManagement.AutoUpdateProductVersion(objError)
        Dim objSettings As New eTimeTrackLiteLibrary.Data.Admin.MasterSettings
        MasterSettingsManagement.GetMasterSettingsDetails(objSettings, objError)
        Console.WriteLine("Database version: " & objSettings.Version & ", licence valid: " & objSettings.IsValidLicense)

        ' The HHmmss stamp gives names that differ between runs made in different seconds; a run
        ' at 14:05:09 adds "Example Works 140509" with short name "EW140509".
        Dim objCompany As New Company With {.CompanyFName = "Example Works " & Now.ToString("HHmmss"), .CompanySName = "EW" & Now.ToString("HHmmss"),
            .Address = "1 Main Street", .IsVisible = True, .CompanyeMail = "office@example.com", .CompanyWebsite = "www.example.com"}
        CompanyManagement.AddCompany(objCompany, 1, objError)
        ' The id is read back from the object after AddCompany; the bracketed message is printed
        ' only when objError holds one.
        Console.WriteLine("AddCompany: id " & objCompany.CompanyId & If(objError.Message = "", "", " (" & objError.Message & ")"))

        Dim objUser As New eTimeTrackLiteLibrary.Data.Admin.User
        ' GetAllCompanies fills objUser.CompanyIdList, which GetCompanyDetails then takes as the
        ' companies to list into dvCompanies.
        CompanyManagement.GetAllCompanies(objUser, objError)
        Dim dvCompanies As DataView = Nothing
        CompanyManagement.GetCompanyDetails(dvCompanies, True, objUser.CompanyIdList, objError)
        For Each drvCompany As DataRowView In dvCompanies
            Console.WriteLine("Company " & drvCompany("CompanyId") & ": " & drvCompany("CompanyFName") & " (" & drvCompany("CompanySName") & ")")
        Next

        ' An employee in a new department and category, two punches on the manual-entry device and
        ' the attendance they give.
        Dim strStamp As String = Now.ToString("HHmmss")
        Dim objDepartment As New Department With {.DepartmentFullName = "Stores " & strStamp, .DepartmentShortName = "ST" & strStamp}
        DepartmentManagement.AddDepartment(objDepartment, objError)
        Dim objCategory As New Category With {.CategoryFName = "General " & strStamp, .CategorySName = "GN" & strStamp, .MinOT = "30", .MaxOT = "240",
            .GraceTime = "10", .EarlyGoingGraceTime = "5", .HalfDayMins = "240", .AbsentDayMins = "120", .ConsiderFirstLastPunch = "1",
            .MarkAsAbsentForLate = "0", .ContiousLateDay = "3", .WeeklyOff1 = "0", .WeeklyOff2 = "6", .OvertimeFormula = "Total Duration - Shift Hours",
            .ConsiderEarlyPunch = "True", .ConsiderLatePunch = "True", .SundayWeeklyOff = "True", .SaturdayWeeklyOff = "False", .WhichSaturday = "All",
            .CalculateHalfDay = "True", .CalculateAbsentDay = "True", .PCalculateHalfDay = "False", .PCalculateAbsentDay = "False", .DeductBreakHours = "False",
            .TransferHPintoCompOff = "False", .TransferWOPintoCompOff = "False", .ForMissedPunch = "False", .MarkWOandHAsAbsent = "0", .MarkWOandHAsPreDayAbsent = "0"}
        CategoryManagement.AddCategory(objCategory, objError)
        Console.WriteLine("AddCategory: id " & objCategory.CategoryId & If(objError.Message = "", "", " (" & objError.Message & ")"))
        ' DeviceCode is the same stamp the punches below carry as DeviceEmpCode, which is what
        ' ties those punches to this employee.
        Dim objEmployee As New Employee With {.EmployeeCode = "E" & strStamp, .EmployeeName = "Asha", .DeviceCode = strStamp, .Gender = "Female",
            .CompanyId = objCompany.CompanyId, .DepartmentId = objDepartment.DepartmentId, .CategoryId = objCategory.CategoryId,
            .Designation = "Clerk", .EmployementType = "Permanent", .Status = "Working", .DOJ = #1/1/2020#, .LastModifiedBy = "admin"}
        EmployeeManagement.AddEmployee(objEmployee, objError)
        Console.WriteLine("AddEmployee: id " & objEmployee.EmployeeId & If(objError.Message = "", "", " (" & objError.Message & ")"))
        ' The manual-entry device keeps the direction given with each punch: 0 in, 1 out.
        Dim strPunches() As String = {"2024-03-04 08:55:00", "2024-03-04 18:05:00"}
        ' intDirection is both the index into strPunches and the PunchDirectionId: 0 gives the
        ' 08:55 punch as in, 1 the 18:05 punch as out.
        For intDirection As Integer = 0 To 1
            ' A fresh ErrorObj per punch, so the message printed for a punch cannot be one left
            ' over from an earlier call.
            objError = New ErrorObj
            DeviceManagement.AddDeviceLogs(New DeviceLogs With {.DeviceId = 1, .DeviceEmpCode = strStamp, .LogDateInString = strPunches(intDirection), .DownloadDate = strPunches(intDirection), .PunchDirectionId = intDirection}, objError)
            Console.WriteLine("Punch " & strPunches(intDirection) & If(objError.Message = "", "", " (" & objError.Message & ")"))
        Next
        ' Attendance is calculated for 4 March 2024 only, for the one employee picked by the
        ' "EmployeeId=n" filter; the two punches span 550 minutes, 08:55 to 18:05.
        ServiceManagement.CalculateAttendanceProcess(#3/4/2024#, #3/4/2024#, "EmployeeId=" & objEmployee.EmployeeId, "", "")
        Dim dsAttendance As DataSet = Nothing
        ' The filter uses the #yyyy-MM-dd# date literal of Access SQL, and the rows are read from
        ' the first table of dsAttendance.
        ReportManagement.LoadReportData("AttendanceDate = #2024-03-04# and EmployeeId=" & objEmployee.EmployeeId, objError, dsAttendance)
        For Each drDay As DataRow In dsAttendance.Tables(0).Rows
            Console.WriteLine("Attendance " & CDate(drDay("AttendanceDate")).ToString("yyyy-MM-dd") & ": " & drDay("StatusCode") & ", " & drDay("Duration") & " minutes")
        Next
    End Sub

    ''' <summary>Runs the schema script statement by statement through the library's connection.</summary>
    Private Sub CreateDatabase()
        ' The type is looked up at run time, first in the library's assembly, where GetType
        ' returns Nothing if that assembly does not define it, then by assembly-qualified name in
        ' System.Data.
        Dim objCommandType As Type = GetType(DatabaseConnection).Assembly.GetType("System.Data.OleDb.OleDbCommand")
        If objCommandType Is Nothing Then objCommandType = Type.GetType("System.Data.OleDb.OleDbCommand, System.Data")
        Dim sbStatement As New Text.StringBuilder
        For Each strLine As String In File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Database", "eTimeTrackLite.sql"))
            ' Only whole-line comments starting with -- are skipped; a -- after code on the same
            ' line stays in the statement.
            If strLine.Trim() = "" OrElse strLine.TrimStart().StartsWith("--") Then Continue For
            ' Lines collect until one ends with a semicolon, and trailing semicolons are dropped:
            ' "CREATE TABLE T (" then "Id INT);" run as one two-line statement without the ";".
            sbStatement.AppendLine(strLine.TrimEnd().TrimEnd(";"c))
            If strLine.TrimEnd().EndsWith(";") Then
                ' No connection is passed, so each statement runs on the shared connection that
                ' setupDB opens, after PrepareCommand has passed its text through
                ' RefineQueryForWeb.
                DatabaseConnection.MyExecuteNonQuery(Activator.CreateInstance(objCommandType, sbStatement.ToString()))
                sbStatement.Clear()
            End If
        Next
        ' ForceClose closes and drops the shared connection even for the Access database type,
        ' which UnloadDB otherwise leaves open.
        DatabaseConnection.UnloadDB(True)
    End Sub
End Module
