Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data.Common
Imports System.Data.OleDb
Imports System.Data
Imports eTimeTrackLiteLibrary.Utilities

Namespace Manage
    ''' <summary>
    ''' Every public member is Shared and works the same way. It opens the connection with setupDB
    ''' and runs commands through the inherited helpers. Any exception text goes into
    ''' objError.Message. UnloadDB(False) in the Finally block closes the connection, so callers
    ''' check objError.Message instead of catching exceptions.
    ''' </summary>
    Public Class LoanManagement
        Inherits DatabaseConnection

        ''' <summary>
        ''' Validation runs before any connection is opened, and a failed check returns with its
        ''' message in objError. On success the row is inserted and its new key is written back into
        ''' objLoan.LoanId.
        ''' </summary>
        Public Shared Sub AddLoan(ByRef objLoan As Loan, ByRef objError As ErrorObj)
            objError.Message = ValidateLoan(objLoan)
            If objError.Message <> "" Then Exit Sub
            Try
                Call setupDB()

                ' Each text value has its single quotes doubled so it stays inside its SQL
                ' literal. The three amounts pass through CDbl and invariant-culture formatting,
                ' so the decimal separator is always a dot; for example, "1500,5" entered under a
                ' comma-decimal culture is written as 1500.5. IsSalaryAdvance goes through CInt,
                ' so True is written as -1 and False as 0.
                Dim ObjCmd As New OleDbCommand("Insert into LoanDetails(EmployeeId,LoanDate,LoanType, LoanAmount,InterestRate, TotalAmount , Remarks,IsSalaryAdvance) values(" & objLoan.EmployeeId & ",'" & Replace(objLoan.LoanDate, "'", "''") & "','" & objLoan.LoanType.Replace("'", "''") & "'," & CDbl(objLoan.LoanAmount).ToString(System.Globalization.CultureInfo.InvariantCulture) & " ," & CDbl(objLoan.InterestRate).ToString(System.Globalization.CultureInfo.InvariantCulture) & " ," & CDbl(objLoan.TotalAmount).ToString(System.Globalization.CultureInfo.InvariantCulture) & ",'" & objLoan.Remarks.Replace("'", "''") & "'," & CInt(objLoan.IsSalaryAdvance) & ")")
                Call MyExecuteNonQuery(ObjCmd)
                Dim ObjTable As DataTable
                ' The key of the row just inserted is taken as the largest LoanId in the table. It
                ' is read on the same open connection, before UnloadDB runs.
                Dim ObjCmdForId As New OleDbCommand("Select max(LoanId) as LoanId  From LoanDetails")
                ObjTable = New DataTable
                Call MyTableFill(ObjCmdForId, ObjTable)
                If ObjTable.Rows.Count > 0 Then
                    objLoan.LoanId = ObjTable.Rows(0).Item("LoanId")
                End If

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Call UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' This method has the same validation gate as AddLoan. The row is chosen by
        ''' objLoan.LoanId, so the caller must have loaded it first, and every listed column is
        ''' overwritten from objLoan.
        ''' </summary>
        Public Shared Sub UpdateLoan(ByRef objLoan As Loan, ByRef objError As ErrorObj)
            objError.Message = ValidateLoan(objLoan)
            If objError.Message <> "" Then Exit Sub
            Try
                Call setupDB()

                ' Quote doubling and invariant number formatting match the insert, so values are
                ' stored the same way whichever method wrote them.
                Dim ObjCmd As New OleDbCommand("Update LoanDetails set EmployeeId=" & objLoan.EmployeeId & ",IsSalaryAdvance=" & CInt(objLoan.IsSalaryAdvance) & ", LoanDate='" & Replace(objLoan.LoanDate, "'", "''") & "',LoanType='" & objLoan.LoanType.Replace("'", "''") & "',LoanAmount=" & CDbl(objLoan.LoanAmount).ToString(System.Globalization.CultureInfo.InvariantCulture) & ",InterestRate=" & CDbl(objLoan.InterestRate).ToString(System.Globalization.CultureInfo.InvariantCulture) & ",TotalAmount=" & CDbl(objLoan.TotalAmount).ToString(System.Globalization.CultureInfo.InvariantCulture) & " , Remarks='" & objLoan.Remarks.Replace("'", "''") & "'where LoanId =" & objLoan.LoanId)
                Call MyExecuteNonQuery(ObjCmd)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Call UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' The loan row is removed first, then every repayment row with the same LoanId, as two
        ''' separate commands. Neither command raises an error when no row matches.
        ''' </summary>
        Public Shared Sub DeleteLoan(ByRef LoanId As Integer, ByRef objError As ErrorObj)
            Try
                Call setupDB()
                Dim ObjCmd As New OleDbCommand("Delete from LoanDetails where LoanId=" & LoanId)
                Call MyExecuteNonQuery(ObjCmd)
                ObjCmd = New OleDbCommand("Delete from LoanRepayments where LoanId=" & LoanId)
                Call MyExecuteNonQuery(ObjCmd)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Call UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' FilterExpression and ObjCompanyIdList are placed into the SQL text as given, so the
        ''' caller must pass a valid condition and a comma-separated id list. The vw_LoanDetails
        ''' query text is wrapped as a derived table. Only rows with RecordStatus=1 are kept, sorted
        ''' by StringCode and then NumericCode.
        ''' </summary>
        Public Shared Sub GetLoanListwithFilterExpression(ByRef ObjDataview As DataView, ByVal FilterExpression As String, ByVal ObjCompanyIdList As String, ByRef objError As ErrorObj)
            Try
                Call setupDB()
                Dim ObjCmd As New OleDbCommand
                ObjCmd.CommandText = "select *  From ( " & vw_LoanDetails & " )  a where  CompanyId In(" & ObjCompanyIdList & ")and " & FilterExpression & " and RecordStatus=1 order by StringCode,NumericCode"
                Dim ObjDataset As New DataSet
                Call MyFill(ObjCmd, ObjDataset)
                ' The caller receives the default view of the first table, so it can sort or
                ' filter further without a new query. On failure ObjDataview keeps whatever it
                ' held before.
                ObjDataview = ObjDataset.Tables(0).DefaultView

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Call UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' The lookup uses ObjLoan.LoanId and fills the other fields of the same object. If no row
        ''' matches, the object is left as it was and no error is set.
        ''' </summary>
        Public Shared Sub GetLoanDetailsById(ByRef ObjLoan As Loan, ByRef objError As ErrorObj)
            Try
                Call setupDB()
                Dim ObjCmd As New OleDbCommand
                ObjCmd.CommandText = "select *  From ( " & vw_LoanDetails & " )  a where LoanId= " & ObjLoan.LoanId
                Dim DTab As New DataTable
                Call MyTableFill(ObjCmd, DTab)
                If DTab.Rows.Count > 0 Then
                    ObjLoan.EmployeeId = CStr(DTab.Rows(0).Item("EmployeeId"))
                    ' Employee is built as the employee code, a colon, then the employee name.
                    ObjLoan.Employee = CStr(DTab.Rows(0).Item("EmployeeCode")) & ":" & CStr(DTab.Rows(0).Item("Employeename"))
                    ObjLoan.LoanAmount = DTab.Rows(0).Item("LoanAmount")
                    ObjLoan.LoanDate = CDate(DTab.Rows(0).Item("LoanDate"))
                    ' CStr throws on a DBNull column, so a null Remarks or LoanType comes back as
                    ' an error message and the remaining fields stay unfilled.
                    ObjLoan.Remarks = CStr(DTab.Rows(0).Item("Remarks"))
                    ObjLoan.LoanType = CStr(DTab.Rows(0).Item("LoanType"))
                    ' InterestRate and TotalAmount are read back as text, the same form
                    ' ValidateLoan checks.
                    ObjLoan.InterestRate = CStr(DTab.Rows(0).Item("InterestRate"))
                    ObjLoan.TotalAmount = CStr(DTab.Rows(0).Item("TotalAmount"))
                    ObjLoan.IsSalaryAdvance = CBool(DTab.Rows(0).Item("IsSalaryAdvance"))
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Call UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Results are appended to the caller's list rather than replacing it, so calling twice
        ''' with one list repeats the entries. Blank types are excluded, and the rest are distinct
        ''' and sorted.
        ''' </summary>
        Public Shared Sub GetLoanTypeList(ByVal LoanTypeList As ArrayList, ByRef objError As ErrorObj)
            Try
                Call setupDB()
                Dim ObjCmd As New OleDbCommand("Select distinct LoanType from LoanDetails where LoanType <> '' order by LoanType ")
                Dim DTab As New DataTable
                Call MyTableFill(ObjCmd, DTab)
                Dim i As Integer
                For i = 0 To DTab.Rows.Count - 1
                    LoanTypeList.Add(CStr(DTab.Rows(i).Item("LoanType")))
                Next

            Catch ex As Exception
                ' This method returns ex.ToString(), which includes the stack trace, while the
                ' other methods return only ex.Message.
                objError.Message = ex.ToString()
            Finally
                Call UnloadDB(False)
            End Try

        End Sub

        ''' <summary>
        ''' The checks run in order: employee, amount, interest rate, then total. Each amount is
        ''' tested first for blank and then for numeric, and the first failure's message is
        ''' returned. An empty string means every check passed, which is what the callers test for.
        ''' </summary>
        Public Shared Function ValidateLoan(ByVal objLoan As Loan) As String
            If objLoan.EmployeeId = 0 Then
                Return ("Please Select Employee.")
            End If
            If objLoan.LoanAmount = "" Then
                Return ("Please enter Loan Amount .")
            End If
            If Not (CommonFunctions.ValidateNumeric(objLoan.LoanAmount)) Then
                Return ("Loan Amount should be Numeric only.")
            End If
            If objLoan.InterestRate = "" Then
                Return ("Please enter Loan Interest Rate .")
            End If
            If Not (CommonFunctions.ValidateNumeric(objLoan.InterestRate)) Then
                Return ("Loan Interest Rate should be Numeric only.")
            End If
            If objLoan.TotalAmount = "" Then
                Return ("Please enter Loan Total Amount .")
            End If
            If Not (CommonFunctions.ValidateNumeric(objLoan.TotalAmount)) Then
                Return ("Loan Total Amount should be Numeric only.")
            End If

            Return ("")
        End Function

    End Class
End Namespace
