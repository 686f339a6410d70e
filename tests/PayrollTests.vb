Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Utilities

' Salary structures, payroll formulas, payslips, loans, reimbursements; the salary-structure
' export and import.
Public Class PayrollTests
    ''' <summary>
    ''' Set by NewEmployeeDatabase through NewOrganisation and used later as the company filter, so
    ''' each test must call NewEmployeeDatabase before relying on it.
    ''' </summary>
    Private Shared CompanyId As Integer

    ''' <summary>A fresh database with one employee, E1; returns the employee id.</summary>
    Private Shared Function NewEmployeeDatabase() As Integer
        NewDatabase()
        Dim DepartmentId, CategoryId As Integer
        EmployeeTests.NewOrganisation(CompanyId, DepartmentId, CategoryId)
        Dim objEmployee As Employee = EmployeeTests.NewEmployee("E1", "Anna", CompanyId, DepartmentId, CategoryId)
        Dim objError As New ErrorObj
        EmployeeManagement.AddEmployee(objEmployee, objError)
        Assert.Equal("", objError.Message)
        Return objEmployee.EmployeeId
    End Function

    ''' <summary>
    ''' DA is left empty; the export below shows it as 0. The amounts are strings, which
    ''' ValidateSalaryStructure checks for being numeric.
    ''' </summary>
    Private Shared Function NewSalaryStructure(ByVal EmployeeId As Integer) As SalaryStructure
        Return New SalaryStructure With {.EmployeeId = EmployeeId, .EffectiveDate = "2024-01-01", .Basic = "10000", .HRA = "2000", .DA = "", .Conveyance = "500",
            .PFApplicable = True, .PF = "1200", .PFEmployerContribution = "1300"}
    End Function

    ''' <summary>
    ''' One structure with one earning and one deduction, read back several ways, updated, then
    ''' deleted together with its children.
    ''' </summary>
    <Fact>
    Public Sub AddsReadsUpdatesAndDeletesSalaryStructures()
        Dim EmployeeId As Integer = NewEmployeeDatabase()
        Dim objError As New ErrorObj
        Dim objStructure As SalaryStructure = NewSalaryStructure(EmployeeId)
        ' The SalaryStructureId left on objStructure after the add is the key for the earning, the
        ' deduction and every read below.
        SalaryStructureManagement.AddSalaryStructure(objStructure, objError)
        Assert.Equal("", objError.Message)
        Dim objEarning As New EarningDetails With {.SalaryStructureId = objStructure.SalaryStructureId, .EarningType = "Bonus", .Amount = "300", .Remarks = "", .IsTaxable = "1"}
        SalaryStructureManagement.AddSalaryEarning(objEarning, objError)
        Dim objDeduction As New DeductableDetails With {.SalaryStructureId = objStructure.SalaryStructureId, .DeductionType = "Canteen", .Amount = "100", .Remarks = "", .IsTaxable = "0"}
        SalaryStructureManagement.AddSalaryDeductable(objDeduction, objError)
        Assert.Equal("", objError.Message)

        ' Only the id is set; the read fills the other fields, which the asserts then check.
        Dim objRead As New SalaryStructure With {.SalaryStructureId = objStructure.SalaryStructureId}
        SalaryStructureManagement.GetSalaryStructureDetailsById(objRead, objError)
        Assert.Equal(EmployeeId, objRead.EmployeeId)
        Assert.Equal("10000", objRead.Basic)
        Assert.Equal("1300", objRead.PFEmployerContribution)
        Dim dv As DataView = Nothing
        SalaryStructureManagement.GetSalaryStructureListByEmployeeId(dv, EmployeeId, objError)
        Assert.Equal(1, dv.Count)
        ' The filter expression and the company id, passed as a string, together narrow the list;
        ' the row carries the employee code E1.
        SalaryStructureManagement.GetSalaryStructureListwithFilterExpression(dv, "EmployeeId=" & EmployeeId, CStr(CompanyId), objError)
        Assert.Equal("", objError.Message)
        Assert.Equal("E1", dv(0)("EmployeeCode"))
        ' dv is reused; each list call replaces it with a new view.
        SalaryStructureManagement.GetSalaryEarningListBySalaryStructureId(dv, objStructure.SalaryStructureId, objError)
        Assert.Equal("Bonus", dv(0)("EarningType"))
        SalaryStructureManagement.GetSalaryDeductableListBySalaryStructureId(dv, objStructure.SalaryStructureId, objError)
        ' Amount is converted with CDbl, so the check holds whatever numeric type the column comes
        ' back as.
        Assert.Equal(100.0, CDbl(dv(0)("Amount")))

        ' After the update, objRead is read again by the same id and shows the new Basic of 12000.
        objStructure.Basic = "12000"
        SalaryStructureManagement.UpdateSalaryStructure(objStructure, objError)
        Assert.Equal("", objError.Message)
        SalaryStructureManagement.GetSalaryStructureDetailsById(objRead, objError)
        Assert.Equal("12000", objRead.Basic)

        ' Deleting the structure also removes its earning and deduction rows, so the three counts
        ' add up to zero.
        SalaryStructureManagement.DeleteSalaryStructure(objStructure.SalaryStructureId, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(0, Query("select * from SalaryStructures").Rows.Count + Query("select * from SalaryStructureEarnings").Rows.Count + Query("select * from SalaryStructureDeductions").Rows.Count)

        Dim objBad As SalaryStructure = NewSalaryStructure(EmployeeId)
        objBad.Basic = "ten"
        ' Validation returns a message instead of filling an ErrorObj; "ten" fails the numeric
        ' check on Basic.
        Assert.Equal("Basic salary should be Numeric only.", SalaryStructureManagement.ValidateSalaryStructure(objBad))
    End Sub

    <Fact>
    Public Sub ExportsAndImportsSalaryStructures()
        Dim EmployeeId As Integer = NewEmployeeDatabase()
        Dim objError As New ErrorObj
        SalaryStructureManagement.AddSalaryStructure(NewSalaryStructure(EmployeeId), objError)
        Dim dv As DataView = Nothing
        SalaryStructureManagement.GetSalaryStructureListForExport(dv, "EmployeeId=" & EmployeeId, CStr(CompanyId), objError)
        Assert.Equal("", objError.Message)
        ' Record for row 0: code E1, date 2024-01-01, Basic 10000, HRA 2000, the empty DA as 0,
        ' Conveyance 500, then a 0, PF 1200, employer PF 1300, five more zeros, and a trailing
        ' comma.
        Assert.Equal("E1,2024-01-01,10000,2000,0,500,0,1200,1300,0,0,0,0,0,", ExportImport.FormatEmployeeSalaryStructureRecord(dv.ToTable(), 0, "yyyy-MM-dd"))

        ' Same employee code and effective date as the existing structure. The table still has one
        ' row, now with Basic 15000, so the import updated that row rather than adding one.
        Dim objImport As New SalaryStructure With {.Employee = "E1", .EffectiveDate = "2024-01-01", .Basic = "15000", .PFApplicable = True, .PF = "1200", .PFEmployerContribution = "1300"}
        Assert.Equal("", SalaryStructureManagement.ImportEmployeeSalarySturuture(objImport))
        Dim dt As DataTable = Query("select Basic from SalaryStructures")
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal(15000.0, CDbl(dt.Rows(0)(0)))
        ' An unknown employee code is rejected with a message, and nothing is written.
        Assert.Equal("Employee Code Does not exists.", SalaryStructureManagement.ImportEmployeeSalarySturuture(New SalaryStructure With {.Employee = "X9", .EffectiveDate = "2024-01-01"}))
    End Sub

    <Fact>
    Public Sub EvaluatesExpressions()
        Dim objError As New ErrorObj
        Dim objValues As New Hashtable From {{"B", "1000"}, {"H", "250.5"}}
        ' Multiplication binds before addition: 3*4=12, plus 2 gives 14.
        Assert.Equal(14.0, PayrollFormulaManagement.EvaluateExpression("2+3*4", objValues, objError))
        Assert.Equal(20.0, PayrollFormulaManagement.EvaluateExpression("(2+3)*4", objValues, objError))
        ' Subtraction runs left to right: (8-3)-2=3, not 8-(3-2)=7.
        Assert.Equal(3.0, PayrollFormulaManagement.EvaluateExpression("8-3-2", objValues, objError))
        ' B and H are taken from objValues: 1000*10/100=100, and the bracketed 250.5*4=1002,
        ' giving 1102.
        Assert.Equal(1102.0, PayrollFormulaManagement.EvaluateExpression("B*10/100+[H*4]", objValues, objError))
        ' ! is factorial applied to the bracketed value: 4! = 24.
        Assert.Equal(24.0, PayrollFormulaManagement.EvaluateExpression("!(4)", objValues, objError))
        ' sqrt(16)=4, 7\2 is integer division giving 3, and 2%4 is the remainder 2, so 4+3-2=5.
        Assert.Equal(5.0, PayrollFormulaManagement.EvaluateExpression("sqrt(16)+7\2-2%4", objValues, objError))
        Assert.Equal("", objError.Message)
        ' An unclosed parenthesis makes the result 0 and the message name the missing close
        ' parenthesis.
        Assert.Equal(0.0, PayrollFormulaManagement.EvaluateExpression("(B+1", objValues, objError))
        Assert.Contains("Missing close parenthesis", objError.Message)
        ' A new ErrorObj before each failing case, so each check sees only that call's message.
        objError = New ErrorObj
        PayrollFormulaManagement.EvaluateExpression("(B+1))", objValues, objError)
        Assert.Contains("Too many close parentheses )", objError.Message)
        objError = New ErrorObj
        PayrollFormulaManagement.EvaluateExpression("B+x", objValues, objError)
        ' A name missing from objValues is reported as a constant that could not be evaluated,
        ' with the message starting with a line break.
        Assert.Equal(vbCrLf & "Error evaluating 'x' as a constant.", objError.Message)
        ' Factorial rejects a non-integer argument with ArgumentException.
        Assert.Throws(Of ArgumentException)(Sub() PayrollFormulaManagement.Factorial(2.5))
    End Sub

    <Fact>
    Public Sub AddsListsUpdatesAndDeletesFormulas()
        NewDatabase()
        Dim objError As New ErrorObj
        PayrollFormulaManagement.AddPayrollFormula(New PayrollFormula With {.FormulaName = "HRA", .FormulaValue = "B*40/100"}, objError)
        PayrollFormulaManagement.AddPayrollFormula(New PayrollFormula With {.FormulaName = "DA", .FormulaValue = "B*10/100"}, objError)
        PayrollFormulaManagement.UpdatePayrollFormula(New PayrollFormula With {.FormulaName = "DA", .FormulaValue = "B*12/100"}, objError)
        PayrollFormulaManagement.DeletePayrollFormula("HRA", objError)
        Dim dv As DataView = Nothing
        PayrollFormulaManagement.GetPayrollFormulaList(dv, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(1, dv.Count)
        Assert.Equal("B*12/100", dv(0)("FormulaValue"))
    End Sub

    <Fact>
    Public Sub AddsReadsFreezesAndDeletesPayslips()
        Dim EmployeeId As Integer = NewEmployeeDatabase()
        Dim objError As New ErrorObj
        ' The overtime figures agree: 02:00 hours at 100 per hour gives TotalOT 200. OTHours is
        ' given as hh:mm text.
        Dim objPayslip As New PaySlip With {.EmployeeId = EmployeeId, .PaySlipDate = "2024-02-01", .Basic = "10000", .HRA = "2000", .DA = "", .Conveyance = "500",
            .TDS = "0", .PF = "1200", .ESIC = "0", .PT = "200", .OTHours = "02:00", .OTPerHour = "100", .TotalOT = "200", .AbsentDays = "1", .LWOPDays = "0",
            .LOPPerDay = "0", .TotalLOP = "0", .PFEmployerContribution = "1300", .ESICEmployerContribution = "0"}
        ' The PaySlipRecordId left on objPayslip links the earning and deduction added next.
        PayslipManagement.AddPayslip(objPayslip, objError)
        Assert.Equal("", objError.Message)
        Dim objEarning As New EarningDetails With {.PaySlipRecordId = objPayslip.PaySlipRecordId, .EarningType = "Bonus", .Amount = "300", .Remarks = "", .IsTaxable = "1"}
        PayslipManagement.AddPaySlipEarning(objEarning, objError)
        Dim objDeduction As New DeductableDetails With {.PaySlipRecordId = objPayslip.PaySlipRecordId, .DeductionType = "Canteen", .Amount = "150", .Remarks = "", .IsTaxable = "0"}
        PayslipManagement.AddPaySlipDeductable(objDeduction, objError)
        Assert.Equal("", objError.Message)
        ' Read by the PaySlipDeductionId that the add left on objDeduction.
        Dim objDeductionRead As New DeductableDetails With {.PaySlipDeductionId = objDeduction.PaySlipDeductionId}
        PayslipManagement.GetPayslipDeductableDetailsById(objDeductionRead, objError)
        Assert.Equal("Canteen", objDeductionRead.DeductionType)

        objPayslip.PFEmployerContribution = "1400"
        PayslipManagement.UpdatePayslip(objPayslip, objError)
        Assert.Equal("", objError.Message)
        Dim objRead As New PaySlip With {.PaySlipRecordId = objPayslip.PaySlipRecordId}
        PayslipManagement.GetPayslipDetailsById(objRead, objError)
        Assert.Equal("", objError.Message)
        ' Employee comes back as code and name joined by a colon, "E1:Anna".
        Assert.Equal("E1:Anna", objRead.Employee)
        Assert.Equal("1400", objRead.PFEmployerContribution)
        Assert.Equal("10000", objRead.Basic)
        ' A new payslip starts unfrozen; UpdatePayslipStatus with True, given the id as a string,
        ' freezes it.
        Assert.False(objRead.IsFreezed)
        PayslipManagement.UpdatePayslipStatus(True, CStr(objPayslip.PaySlipRecordId), objError)
        PayslipManagement.GetPayslipDetailsById(objRead, objError)
        Assert.True(objRead.IsFreezed)
        Dim dv As DataView = Nothing
        PayslipManagement.GetPaySlipEarningListByPaySlipId(dv, objPayslip.PaySlipRecordId, objError)
        Assert.Equal(1, dv.Count)

        ' Deleting the payslip removes its earning and deduction rows as well.
        PayslipManagement.DeletePayslip(objPayslip.PaySlipRecordId, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(0, Query("select * from PayslipRecords").Rows.Count + Query("select * from PayslipEarnings").Rows.Count + Query("select * from PayslipDeductions").Rows.Count)
        ' With Basic given, an empty AbsentDays is the validation message returned.
        Assert.Equal("Please enter Absent Days.", PayslipManagement.ValidatePayslip(New PaySlip With {.EmployeeId = EmployeeId, .Basic = "1", .AbsentDays = ""}))
    End Sub

    <Fact>
    Public Sub AddsListsUpdatesAndDeletesLoansAndRepayments()
        Dim EmployeeId As Integer = NewEmployeeDatabase()
        Dim objError As New ErrorObj
        ' TotalAmount is set by the test: 5000 plus 5% interest is 5250.
        Dim objLoan As New Loan With {.EmployeeId = EmployeeId, .LoanDate = "2024-03-01", .LoanType = "Housing", .LoanAmount = "5000", .InterestRate = "5", .TotalAmount = "5250", .Remarks = ""}
        LoanManagement.AddLoan(objLoan, objError)
        Assert.Equal("", objError.Message)
        Dim objRepayment As New LoanRepayment With {.LoanId = objLoan.LoanId, .RepaymentMonth = "4", .RepaymentYear = "2024", .TotalAmount = "500", .IsAutoDeduct = True, .Remarks = "April"}
        LoanRepaymentManagement.AddLoanRepayment(objRepayment, objError)
        ' A second repayment for May, without IsAutoDeduct, so the loan has two repayments.
        LoanRepaymentManagement.AddLoanRepayment(New LoanRepayment With {.LoanId = objLoan.LoanId, .RepaymentMonth = "5", .RepaymentYear = "2024", .TotalAmount = "500", .Remarks = "May"}, objError)
        Assert.Equal("", objError.Message)

        Dim objRead As New Loan With {.LoanId = objLoan.LoanId}
        LoanManagement.GetLoanDetailsById(objRead, objError)
        Assert.Equal("E1:Anna", objRead.Employee)
        Assert.Equal("5250", objRead.TotalAmount)
        Dim dv As DataView = Nothing
        LoanManagement.GetLoanListwithFilterExpression(dv, "LoanType='Housing'", CStr(CompanyId), objError)
        Assert.Equal(1, dv.Count)
        LoanRepaymentManagement.GetLoanRepaymentsByLoanId(objLoan.LoanId, dv, objError)
        Assert.Equal(2, dv.Count)
        ' The filter joins EmployeeId and RepaymentMonth, so only the May row, with Remarks "May",
        ' matches.
        LoanRepaymentManagement.GetLoanRepaymentsWithFilterExpression(dv, "EmployeeId=" & EmployeeId & " and RepaymentMonth=5", objError)
        Assert.Equal("", objError.Message)
        Assert.Equal("May", dv(0)("Remarks"))

        ' After the update the repayment reads back as 750 and still has IsAutoDeduct True, and
        ' the loan's type reads back as "Car".
        objRepayment.TotalAmount = "750"
        LoanRepaymentManagement.UpdateLoanRepayment(objRepayment, objError)
        objLoan.LoanType = "Car"
        LoanManagement.UpdateLoan(objLoan, objError)
        Dim objRepaymentRead As New LoanRepayment With {.LoanRepaymentId = objRepayment.LoanRepaymentId}
        LoanRepaymentManagement.GetLoanRepaymentDetailsById(objRepaymentRead, objError)
        Assert.Equal("750", objRepaymentRead.TotalAmount)
        Assert.True(objRepaymentRead.IsAutoDeduct)
        LoanManagement.GetLoanDetailsById(objRead, objError)
        Assert.Equal("Car", objRead.LoanType)

        ' Deleting one repayment leaves the other in place.
        LoanRepaymentManagement.DeleteLoanRepayment(objRepayment.LoanRepaymentId, objError)
        Assert.Equal(1, Query("select * from LoanRepayments").Rows.Count)
        ' Deleting the loan also removes its remaining repayment, so both tables end empty.
        LoanManagement.DeleteLoan(objLoan.LoanId, objError)
        Assert.Equal(0, Query("select * from LoanDetails").Rows.Count + Query("select * from LoanRepayments").Rows.Count)
        ' A non-numeric repayment amount is the validation message returned.
        Assert.Equal("LoanRepayment Amount should be Numeric only.", LoanRepaymentManagement.ValidateLoanRepayment(New LoanRepayment With {.TotalAmount = "five"}))
    End Sub

    <Fact>
    Public Sub AddsListsUpdatesAndDeletesReimbursements()
        Dim EmployeeId As Integer = NewEmployeeDatabase()
        Dim objError As New ErrorObj
        ' The apostrophe in Remarks must survive the write, since the read below expects the same
        ' text back.
        Dim objTravel As New Reimbursement With {.EmployeeId = EmployeeId, .ReimbursementDate = "2024-03-05", .ReimbursementReason = "Travel", .ReimbursementAmount = "120", .Remarks = "Driver's fuel"}
        ReimbursementManagement.AddReimbursement(objTravel, objError)
        ReimbursementManagement.AddReimbursement(New Reimbursement With {.EmployeeId = EmployeeId, .ReimbursementDate = "2024-03-06", .ReimbursementReason = "Meals", .ReimbursementAmount = "30", .Remarks = ""}, objError)
        Assert.Equal("", objError.Message)
        Dim lstReasons As New ArrayList
        ReimbursementManagement.GetReimbursementReasonList(lstReasons, objError)
        ' The reasons come back as Meals then Travel, not in the order they were added.
        Assert.Equal(New ArrayList From {"Meals", "Travel"}, lstReasons)
        Dim dv As DataView = Nothing
        ReimbursementManagement.GetReimbursementList(dv, "ReimbursementReason='Travel'", CStr(CompanyId), objError)
        Assert.Equal(1, dv.Count)

        ' Approval and amount are changed in one update and both read back: 140 and IsApproved
        ' True.
        objTravel.IsApproved = True
        objTravel.ReimbursementAmount = "140"
        ReimbursementManagement.UpdateReimbursement(objTravel, objError)
        Dim objRead As New Reimbursement With {.ReimbursementId = objTravel.ReimbursementId}
        ReimbursementManagement.GetReimbursementDetailsById(objRead, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal("E1:Anna", objRead.Employee)
        Assert.Equal("140", objRead.ReimbursementAmount)
        Assert.Equal("Driver's fuel", objRead.Remarks)
        Assert.True(objRead.IsApproved)

        ' Deleting one reimbursement leaves the other row.
        ReimbursementManagement.DeleteReimbursement(objTravel.ReimbursementId, objError)
        Assert.Equal(1, Query("select * from Reimbursements").Rows.Count)
        ' An empty amount is the validation message returned for an otherwise minimal
        ' reimbursement.
        Assert.Equal("Please enter Reimbursement Amount .", ReimbursementManagement.ValidateReimbursement(New Reimbursement With {.EmployeeId = EmployeeId, .ReimbursementAmount = ""}))
    End Sub
End Class
