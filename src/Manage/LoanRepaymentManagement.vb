Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data.Common
Imports System.Data.OleDb
Imports System.Data
Imports eTimeTrackLiteLibrary.Utilities

Namespace Manage
    ''' <summary>
    ''' Repayment rows are managed with the same Shared pattern as loans: setupDB, the inherited
    ''' command helpers, errors written into objError.Message, and UnloadDB(False) in every Finally
    ''' block.
    ''' </summary>
    Public Class LoanRepaymentManagement
        Inherits DatabaseConnection

        ''' <summary>
        ''' Only the amount is validated before the insert. Afterwards the new key is read back into
        ''' objLoanRepayment.LoanRepaymentId.
        ''' </summary>
        Public Shared Sub AddLoanRepayment(ByRef objLoanRepayment As LoanRepayment, ByRef objError As ErrorObj)
            objError.Message = ValidateLoanRepayment(objLoanRepayment)
            If objError.Message <> "" Then Exit Sub
            Try
                Call setupDB()
                ' Month, year and IsAutoDeduct go through CInt, so non-numeric month or year text
                ' throws and comes back in objError. TotalAmount uses CDbl with default string
                ' conversion instead of the invariant formatting used for loans, so its decimal
                ' separator follows the current culture.
                Dim ObjCmd As New OleDbCommand("Insert into LoanRepayments(LoanId,RepaymentMonth,RepaymentYear,TotalAmount,IsAutoDeduct,Remarks) values(" & objLoanRepayment.LoanId & "," & CInt(objLoanRepayment.RepaymentMonth) & "," & CInt(objLoanRepayment.RepaymentYear) & "," & CDbl(objLoanRepayment.TotalAmount) & "," & CInt(objLoanRepayment.IsAutoDeduct) & ",'" & Replace(objLoanRepayment.Remarks, "'", "''") & "')")
                Call MyExecuteNonQuery(ObjCmd)
                Dim ObjTable As DataTable
                ' The new key is taken as the largest LoanRepaymentId among the repayments of the
                ' same loan.
                Dim ObjCmdForId As New OleDbCommand("Select max(LoanRepaymentId) as LoanRepaymentId From LoanRepayments where LoanId=" & objLoanRepayment.LoanId)
                ObjTable = New DataTable
                Call MyTableFill(ObjCmdForId, ObjTable)
                If ObjTable.Rows.Count > 0 Then
                    objLoanRepayment.LoanRepaymentId = CInt(ObjTable.Rows(0).Item("LoanRepaymentId"))
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Call UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' The row is matched by LoanRepaymentId. LoanId is rewritten as well, so an update can
        ''' move a repayment to another loan.
        ''' </summary>
        Public Shared Sub UpdateLoanRepayment(ByRef objLoanRepayment As LoanRepayment, ByRef objError As ErrorObj)
            objError.Message = ValidateLoanRepayment(objLoanRepayment)
            If objError.Message <> "" Then Exit Sub
            Try
                Call setupDB()
                Dim ObjCmd As New OleDbCommand("Update LoanRepayments set LoanId=  " & objLoanRepayment.LoanId & ",RepaymentMonth=" & CInt(objLoanRepayment.RepaymentMonth) & ",RepaymentYear=" & CInt(objLoanRepayment.RepaymentYear) & ",TotalAmount=" & CDbl(objLoanRepayment.TotalAmount) & ",IsAutoDeduct=" & CInt(objLoanRepayment.IsAutoDeduct) & ",Remarks='" & Replace(objLoanRepayment.Remarks, "'", "''") & "'where LoanRepaymentId=" & objLoanRepayment.LoanRepaymentId)
                Call MyExecuteNonQuery(ObjCmd)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Call UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Only the one repayment row is removed; the parent loan is not touched.
        ''' </summary>
        Public Shared Sub DeleteLoanRepayment(ByRef LoanRepaymentId As Integer, ByRef objError As ErrorObj)
            Try
                Call setupDB()
                Dim ObjCmd As New OleDbCommand("Delete from LoanRepayments where LoanRepaymentId=" & LoanRepaymentId)
                Call MyExecuteNonQuery(ObjCmd)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Call UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' All repayments of the loan are returned straight from the table, not from
        ''' vw_LoanRepayment, with no ORDER BY.
        ''' </summary>
        Public Shared Sub GetLoanRepaymentsByLoanId(ByVal LoanId As Integer, ByRef ObjDataview As DataView, ByRef objError As ErrorObj)
            Try
                Call setupDB()
                Dim ObjCmd As New OleDbCommand
                ObjCmd.CommandText = "select * from LoanRepayments where LoanId=" & LoanId
                Dim ObjDataset As New DataSet
                Call MyFill(ObjCmd, ObjDataset)
                ObjDataview = ObjDataset.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Call UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' The lookup fills the object in place. If no row matches, the object is left unchanged
        ''' and no error is set.
        ''' </summary>
        Public Shared Sub GetLoanRepaymentDetailsById(ByRef ObjLoanRepayment As LoanRepayment, ByRef objError As ErrorObj)
            Try
                Call setupDB()
                Dim ObjCmd As New OleDbCommand
                ObjCmd.CommandText = "select * from LoanRepayments where LoanRepaymentId= " & ObjLoanRepayment.LoanRepaymentId
                Dim DTab As New DataTable
                Call MyTableFill(ObjCmd, DTab)
                If DTab.Rows.Count > 0 Then
                    ObjLoanRepayment.LoanId = CStr(DTab.Rows(0).Item("LoanId"))
                    ObjLoanRepayment.Remarks = CStr(DTab.Rows(0).Item("Remarks"))
                    ' TotalAmount is assigned through CDbl, while LoanId, month and year are
                    ' assigned through CStr.
                    ObjLoanRepayment.TotalAmount = CDbl(DTab.Rows(0).Item("TotalAmount"))
                    ObjLoanRepayment.RepaymentMonth = CStr(DTab.Rows(0).Item("RepaymentMonth"))
                    ObjLoanRepayment.RepaymentYear = CStr(DTab.Rows(0).Item("RepaymentYear"))
                    ObjLoanRepayment.IsAutoDeduct = CBool(DTab.Rows(0).Item("IsAutoDeduct"))
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Call UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Only TotalAmount is checked, first for blank and then for numeric. LoanId, month and
        ''' year are not checked here.
        ''' </summary>
        Public Shared Function ValidateLoanRepayment(ByVal objLoanRepayment As LoanRepayment) As String
            If objLoanRepayment.TotalAmount = "" Then
                Return ("Please enter LoanRepayment Amount.")
            End If
            If Not (CommonFunctions.ValidateNumeric(objLoanRepayment.TotalAmount)) Then
                Return ("LoanRepayment Amount should be Numeric only.")
            End If
            Return ("")
        End Function

        ''' <summary>
        ''' FilterExpression forms the whole WHERE condition, so it must not be empty. No company or
        ''' RecordStatus filter is added, unlike the loan list.
        ''' </summary>
        Public Shared Sub GetLoanRepaymentsWithFilterExpression(ByRef ObjDataview As DataView, ByVal FilterExpression As String, ByRef objError As ErrorObj)
            Try
                Call setupDB()
                Dim ObjCmd As New OleDbCommand
                ObjCmd.CommandText = "select *  From ( " & vw_LoanRepayment & " )  a where " & FilterExpression
                Dim ObjDataset As New DataSet
                Call MyFill(ObjCmd, ObjDataset)
                ' The caller receives the first table's default view and can refine it further; on
                ' failure ObjDataview keeps its earlier value.
                ObjDataview = ObjDataset.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Call UnloadDB(False)
            End Try
        End Sub

    End Class
End Namespace
