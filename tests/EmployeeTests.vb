Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Utilities

' Employees; employee import and export.
Public Class EmployeeTests
    ''' <summary>A company, a department and a category to put employees in; returns their ids.</summary>
    Friend Shared Sub NewOrganisation(ByRef CompanyId As Integer, ByRef DepartmentId As Integer, ByRef CategoryId As Integer)
        ' Covers employee records against a fresh database: adding, reading, updating, login, pay
        ' details and counts, refusal of empty and duplicate codes, and import from and export to
        ' comma-separated files. NewOrganisation creates one company, department and category and
        ' hands their ids back through ByRef arguments; NewEmployee builds a working employee in
        ' them whose device code is the employee code without its leading E, so E1 gets device
        ' code 1. Every test starts with NewDatabase and NewOrganisation, so ids come fresh in
        ' each.
        Dim objError As New ErrorObj
        Dim objCompany As New Company With {.CompanyFName = "Acme Limited", .CompanySName = "Acme", .Address = "", .IsVisible = True, .CompanyeMail = "info@acme.example"}
        CompanyManagement.AddCompany(objCompany, 1, objError)
        Dim objDepartment As New Department With {.DepartmentFullName = "Accounts", .DepartmentShortName = "ACC"}
        DepartmentManagement.AddDepartment(objDepartment, objError)
        Assert.Equal("", objError.Message)
        ' Categories are inserted directly and the id is read from the only row.
        Execute("insert into Categories (CategoryFName,CategorySName) values ('General','GEN')")
        CompanyId = objCompany.CompanyId
        DepartmentId = objDepartment.DepartmentId
        CategoryId = CInt(Query("select CategoryId from Categories").Rows(0)(0))
    End Sub

    Friend Shared Function NewEmployee(ByVal strCode As String, ByVal strName As String, ByVal CompanyId As Integer, ByVal DepartmentId As Integer, ByVal CategoryId As Integer) As Employee
        Dim objEmployee As New Employee
        objEmployee.EmployeeCode = strCode
        objEmployee.EmployeeName = strName
        objEmployee.DeviceCode = strCode.TrimStart("E"c)
        objEmployee.Gender = "Female"
        objEmployee.CompanyId = CompanyId
        objEmployee.DepartmentId = DepartmentId
        objEmployee.CategoryId = CategoryId
        objEmployee.Designation = "Clerk"
        objEmployee.EmployementType = "Permanent"
        objEmployee.Status = "Working"
        objEmployee.DOJ = #1/15/2020#
        objEmployee.LastModifiedBy = "admin"
        Return objEmployee
    End Function

    <Fact>
    Public Sub AddsReadsUpdatesAndCountsEmployees()
        NewDatabase()
        Dim CompanyId, DepartmentId, CategoryId As Integer
        NewOrganisation(CompanyId, DepartmentId, CategoryId)
        Dim objError As New ErrorObj
        Dim objAnna As Employee = NewEmployee("E1", "Anna", CompanyId, DepartmentId, CategoryId)
        Dim objBen As Employee = NewEmployee("E2", "Ben", CompanyId, DepartmentId, CategoryId)
        EmployeeManagement.AddEmployee(objAnna, objError)
        EmployeeManagement.AddEmployee(objBen, objError)
        Assert.Equal("", objError.Message)
        ' AddEmployee writes the new id back into the passed object, so the two ids differ.
        Assert.NotEqual(objAnna.EmployeeId, objBen.EmployeeId)

        Dim objByCode As New Employee With {.EmployeeCode = "E2"}
        ' Looking up by code fills the rest of the passed object, including device code 2 derived
        ' from E2.
        EmployeeManagement.GetEmployeeDetailsByCode(objByCode, objError)
        Assert.Equal(objBen.EmployeeId, objByCode.EmployeeId)
        Assert.Equal("Ben", objByCode.EmployeeName)
        Assert.Equal("2", objByCode.DeviceCode)
        Dim objById As New Employee With {.EmployeeId = objAnna.EmployeeId}
        EmployeeManagement.GetEmployeeDetailsById(objById, objError)
        Assert.Equal("E1", objById.EmployeeCode)
        Assert.Equal(#1/15/2020#, objById.DOJ)
        Assert.Equal(DepartmentId, objById.DepartmentId)

        ' Update, photo, registration details.
        objById.Designation = "Manager"
        objById.EmployeePic = New Byte() {1, 2, 3}
        EmployeeManagement.UpdateEmployeeById(objById, objError)
        objById.RegAadhaar = "123456789012"
        ' Registration details are stored by their own update call, separate from
        ' UpdateEmployeeById.
        EmployeeManagement.UpdateEmployeeRegistrationDetailsById(objById, objError)
        Assert.Equal("", objError.Message)
        Dim objRead As New Employee With {.EmployeeId = objAnna.EmployeeId}
        EmployeeManagement.GetEmployeeDetailsById(objRead, objError)
        Assert.Equal("Manager", objRead.Designation)
        Assert.Equal(New Byte() {1, 2, 3}, objRead.EmployeePic)
        Assert.Equal("123456789012", Query("select RegAadhaar from Employees where EmployeeId=" & objAnna.EmployeeId).Rows(0)(0))

        ' Login details, then the login with the changed password.
        objRead.LoginName = "anna"
        objRead.LoginPassword = "secret"
        objRead.IsRecieveNotification = "0"
        objRead.EmployeeDepartmentList = New ArrayList From {DepartmentId}
        EmployeeManagement.UpdateEmployeeLoginDetailsByEmployeeId(objRead, objError)
        Assert.Equal("", objError.Message)
        EmployeeManagement.ChangePassword(objAnna.EmployeeId, "changed", objError)
        Dim objLogin As New Employee With {.LoginName = "anna", .LoginPassword = "changed", .MigrateToOtherCryptography = 1}
        ' A match fills the employee id and the department list, one department here as saved with
        ' the login details.
        EmployeeManagement.GetEmployeeLoginDetails(objLogin, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(objAnna.EmployeeId, objLogin.EmployeeId)
        Assert.Equal(1, objLogin.EmployeeDepartmentList.Count)

        ' Pay details.
        Dim objPay As New EmployeePayDetails With {.EmployeeId = objBen.EmployeeId, .PaymentType = "Bank Transfer", .PANCardNumber = "ABCDE1234F", .BankName = "First Bank", .BankAccountNumber = "0042"}
        EmployeeManagement.AddEmployeePayDetails(objPay, objError)
        Assert.Equal("", objError.Message)
        Dim objPayRead As New EmployeePayDetails With {.EmployeeId = objBen.EmployeeId}
        EmployeeManagement.GetEmployeePayDetailsByEmployeeId(objPayRead, objError)
        Assert.Equal("0042", objPayRead.BankAccountNumber)
        Dim dvPay As DataView = Nothing
        ' The filter EmployeeId>0 matches every employee of the company; the first row is E2, the
        ' one with pay details.
        EmployeeManagement.GetEmployeePayDetailsListwithFilterExpression(dvPay, "EmployeeId>0", CStr(CompanyId), objError)
        Assert.Equal("", objError.Message)
        Assert.Equal("E2", dvPay(0)("EmployeeCode"))

        ' Counts: both registered, one still working.
        objByCode.Status = "Resigned"
        EmployeeManagement.UpdateEmployeeById(objByCode, objError)
        ' Counts come back as text: both employees registered, only the one still Working counted
        ' active.
        Assert.Equal("2", EmployeeManagement.GetRegisteredEmployeeCount(CStr(CompanyId)))
        Assert.Equal("1", EmployeeManagement.GetActiveEmployeeCount(CStr(CompanyId)))
    End Sub

    <Fact>
    Public Sub RefusesEmptyAndDuplicateCodes()
        NewDatabase()
        Dim CompanyId, DepartmentId, CategoryId As Integer
        NewOrganisation(CompanyId, DepartmentId, CategoryId)
        Dim objError As New ErrorObj
        ' ValidateEmployee returns the message instead of filling objError.
        Assert.Equal("Please enter Employee Code.", EmployeeManagement.ValidateEmployee(NewEmployee("", "Anna", CompanyId, DepartmentId, CategoryId)))
        EmployeeManagement.AddEmployee(NewEmployee("E1", "Anna", CompanyId, DepartmentId, CategoryId), objError)
        Dim objSecond As Employee = NewEmployee("E1", "Other", CompanyId, DepartmentId, CategoryId)
        ' A different device code leaves the repeated employee code as the only reason for
        ' refusal.
        objSecond.DeviceCode = "77"
        EmployeeManagement.AddEmployee(objSecond, objError)
        Assert.Equal("Employee Code already exists.", objError.Message)
        Assert.Equal(1, Query("select * from Employees").Rows.Count)
        ' An Employee with no id is refused with the message below.
        EmployeeManagement.UpdateEmployeeRegistrationDetailsById(New Employee, objError)
        Assert.Equal("Please Select Employee.", objError.Message)
    End Sub

    <Fact>
    Public Sub ImportsEmployeesFromDelimitedFile()
        NewDatabase()
        Dim CompanyId, DepartmentId, CategoryId As Integer
        NewOrganisation(CompanyId, DepartmentId, CategoryId)
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "import-" & Guid.NewGuid().ToString("N") & ".csv")
        ' The first line is a header; the two lines after it are the rows read back.
        File.WriteAllLines(strFile, {"Employee", "E7,Carla,7,Acme,Sales", "E8,Dan,8,Acme,Accounts"})
        Environment.SetEnvironmentVariable("PROCESSOR_ARCHITECTURE", "AMD64")
        ' Two slots for the two data rows; the header is not returned as a row, since row 0 is the
        ' first employee.
        Dim strRows(1) As String
        ExportImport.GetEmployeeDetailsForImport(strFile, strRows)
        Assert.Equal("E7,Carla,7,Acme,Sales", strRows(0))
        For Each strRow As String In strRows
            Dim strFields() As String = strRow.Split(","c)
            Dim objEmployee As New Employee With {.EmployeeCode = strFields(0), .EmployeeName = strFields(1), .DeviceCode = strFields(2),
                .CompanySName = strFields(3), .DepartmentSName = strFields(4), .CategorySName = "GEN", .Status = "Working", .Gender = "Male", .EmployementType = "Permanent"}
            ' An empty string means success; the unknown Sales department is created, while
            ' Accounts resolves to the existing department, as the checks below show.
            Assert.Equal("", EmployeeManagement.ImportEmployee(objEmployee, 1))
        Next
        Dim dtSales As DataTable = Query("select DepartmentId from Departments where DepartmentSName='Sales'")
        Assert.Equal(1, dtSales.Rows.Count)
        Dim dtEmployees As DataTable = Query("select EmployeeName, DepartmentId, CompanyId from Employees order by EmployeeCode")
        Assert.Equal(2, dtEmployees.Rows.Count)
        Assert.Equal(CInt(dtSales.Rows(0)(0)), CInt(dtEmployees.Rows(0)("DepartmentId")))
        Assert.Equal(DepartmentId, CInt(dtEmployees.Rows(1)("DepartmentId")))

        ' Importing a known code updates it and keeps what the row leaves out.
        Dim objAgain As New Employee With {.EmployeeCode = "E7", .EmployeeName = "Carla Ruiz", .DeviceCode = "7", .CompanySName = "Acme", .DepartmentSName = "Default", .CategorySName = "GEN", .Status = "Working", .Gender = "Male", .EmployementType = "Permanent"}
        Assert.Equal("", EmployeeManagement.ImportEmployee(objAgain, 1))
        dtEmployees = Query("select EmployeeName, DepartmentId from Employees where EmployeeCode='E7'")
        Assert.Equal("Carla Ruiz", dtEmployees.Rows(0)("EmployeeName"))
        ' Default given as department does not replace the Sales department from the first import.
        Assert.Equal(CInt(dtSales.Rows(0)(0)), CInt(dtEmployees.Rows(0)("DepartmentId")))

        ' The personal details of a known code.
        Assert.Equal("", EmployeeManagement.ImportEmployeeOther(New Employee With {.EmployeeCode = "E8", .FatherName = "Tom", .Email = "dan@acme.example", .DOB = #3/4/1990#}, 1))
        Dim dtOther As DataTable = Query("select EmployeeCode, FatherName, Email, DOB from Employees where EmployeeCode='E8'")
        ' The selected columns are written in order with the date in the given pattern and a
        ' trailing comma.
        Assert.Equal("E8,Tom,dan@acme.example,1990-03-04,", ExportImport.FormatEmployeeRecordOther(dtOther, 0, "yyyy-MM-dd"))
        Execute("update Employees set ResidentialAddress='12, Hill Road' where EmployeeCode='E8'")
        dtOther = Query("select EmployeeCode, ResidentialAddress, Email from Employees where EmployeeCode='E8'")
        ' A value holding a comma is wrapped in double quotes, so the field count of the record
        ' stays right.
        Assert.Equal("E8,""12, Hill Road"",dan@acme.example,", ExportImport.FormatEmployeeRecordOther(dtOther, 0, "yyyy-MM-dd"))
    End Sub

    <Fact>
    Public Sub ExportsEmployeeRowsToAFile()
        NewDatabase()
        Dim CompanyId, DepartmentId, CategoryId As Integer
        NewOrganisation(CompanyId, DepartmentId, CategoryId)
        Dim objError As New ErrorObj
        EmployeeManagement.AddEmployee(NewEmployee("E1", "Anna", CompanyId, DepartmentId, CategoryId), objError)
        EmployeeManagement.AddEmployee(NewEmployee("E2", "Ben", CompanyId, DepartmentId, CategoryId), objError)
        Dim dt As DataTable = Query("select EmployeeCode, EmployeeName, DOJ, VerificationType from Employees order by EmployeeCode")
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "export-" & Guid.NewGuid().ToString("N") & ".csv")
        ' The file holds stale text; New on the first row starts it afresh and later rows append.
        File.WriteAllText(strFile, "left over")
        For i As Integer = 0 To dt.Rows.Count - 1
            ExportImport.ExportToExcel(ExportImport.FormatEmployeeRecord(dt, i, "yyyy-MM-dd"), strFile, If(i = 0, "New", ""))
        Next
        ' VerificationType, never set by NewEmployee, is exported as Finger or Face or Card or
        ' Password.
        Assert.Equal({"E1,Anna,2020-01-15,Finger or Face or Card or Password", "E2,Ben,2020-01-15,Finger or Face or Card or Password"}, File.ReadAllLines(strFile))
        ' TrimEnd drops the trailing separators, so the desktop format compares without them.
        Assert.Equal("E1,Anna,2020-01-15", ExportImport.FormatEmployeeRecordDeskTop(dt, 0, "yyyy-MM-dd").TrimEnd(","c))
        ' An employee still working has no resignation date: it is exported empty.
        Execute("update Employees set DOR=Null")
        dt = Query("select EmployeeCode, DOR, EmployeeName from Employees order by EmployeeCode")
        ' Both record formats write the null date as an empty field between two commas.
        Assert.Equal("E1,,Anna", ExportImport.FormatEmployeeRecord(dt, 0, "yyyy-MM-dd").TrimEnd(","c))
        Assert.Equal("E1,,Anna", ExportImport.FormatEmployeeRecordDeskTop(dt, 0, "yyyy-MM-dd").TrimEnd(","c))
    End Sub
End Class
