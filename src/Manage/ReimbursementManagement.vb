Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Utilities.CommonFunctions

Namespace Manage
''' <summary>
''' Create, read, update and delete operations for reimbursement rows, built on the connection
''' helpers inherited from DatabaseConnection. Each public method opens the connection with setupDB,
''' builds SQL text by joining values into the command, runs it through MyExecuteNonQuery,
''' MyTableFill or MyFill, and calls UnloadDB(False) in its Finally block. Failures are not thrown.
''' They are reported through objError.Message, so callers must check that field after each call.
''' Add and Update run ValidateReimbursement first and return before touching the database when it
''' reports a problem. Reads wrap vw_Reimbursement as a subquery aliased "a".
''' </summary>
Public Class ReimbursementManagement

    Inherits DatabaseConnection

    Public Shared Sub AddReimbursement(ByRef objReimbursement As Reimbursement, ByRef objError As ErrorObj)
        ' An empty string means the object passed validation. Any other text is the message shown
        ' to the caller, and the database is never opened in that case.
        objError.Message = ValidateReimbursement(objReimbursement)
        If (objError.Message <> "") Then Exit Sub

        Try
            setupDB()

            ' Single quotes are doubled so the text fits inside a quoted SQL literal, for example
            ' O'Neil becomes O''Neil.
            Dim strReason As String = objReimbursement.ReimbursementReason.Replace("'", "''")
            Dim strRemarks As String = objReimbursement.Remarks.Replace("'", "''")

            ' CInt of a Boolean gives -1 for True and 0 for False, so IsApproved is stored as one
            ' of those two numbers.
            Dim ocmd As New OleDbCommand("Insert into Reimbursements(EmployeeId,ReimbursementDate,ReimbursementReason,ReimbursementAmount,IsApproved,Remarks) values(" & objReimbursement.EmployeeId & ",'" & objReimbursement.ReimbursementDate.Replace("'", "''") & "','" & strReason & "'," & objReimbursement.ReimbursementAmount & "," & CInt(objReimbursement.IsApproved) & ",'" & strRemarks & "' )")
            MyExecuteNonQuery(ocmd)

            Dim Dt As New DataTable
            ' The highest ReimbursementId in the table is taken as the id of the row just
            ' inserted.
            Dim ocmd1 As New OleDbCommand("Select max(ReimbursementId) as ReimbursementId From Reimbursements")
            MyTableFill(ocmd1, Dt)

            ' If the query returns no row, ReimbursementId keeps the value it had before.
            If Dt.Rows.Count > 0 Then
                objReimbursement.ReimbursementId = CInt(Dt.Rows(0).Item("ReimbursementId"))
            End If

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub

    Public Shared Sub UpdateReimbursement(ByRef objReimbursement As Reimbursement, ByRef objError As ErrorObj)
        objError.Message = ValidateReimbursement(objReimbursement)
        If (objError.Message <> "") Then Exit Sub

        Try
            setupDB()
            Dim strReason As String = objReimbursement.ReimbursementReason.Replace("'", "''")
            Dim strRemarks As String = objReimbursement.Remarks.Replace("'", "''")
            ' If no row has this ReimbursementId, the update changes nothing and no error is
            ' reported.
            Dim ocmd As New OleDbCommand("Update Reimbursements set EmployeeId=" & objReimbursement.EmployeeId & ",ReimbursementDate='" & objReimbursement.ReimbursementDate.Replace("'", "''") & "',ReimbursementReason= '" & strReason & "',ReimbursementAmount=" & objReimbursement.ReimbursementAmount & ", IsApproved=" & CInt(objReimbursement.IsApproved) & ", Remarks='" & strRemarks & "'where ReimbursementId=" & objReimbursement.ReimbursementId)
            MyExecuteNonQuery(ocmd)

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub

    ''' <summary>
    ''' No validation is done here, and an id that matches no row is not treated as an error.
    ''' </summary>
    Public Shared Sub DeleteReimbursement(ByRef ReimbursementId As Integer, ByRef objError As ErrorObj)

        Try
            setupDB()
            Dim ocmd As New OleDbCommand("Delete from Reimbursements where ReimbursementId=" & ReimbursementId)
            MyExecuteNonQuery(ocmd)

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub

    Public Shared Sub GetReimbursementList(ByRef ObjDataview As DataView, ByVal FilterExpression As String, ByVal ObjCompanyIdList As String, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim ocmd As New OleDbCommand
            ' FilterExpression must be a complete SQL condition and ObjCompanyIdList a
            ' comma-separated id list such as "1,2", because both are inserted as they are. Only
            ' rows with RecordStatus=1 are returned.
            ocmd.CommandText = "select * From ( " & vw_Reimbursement & " )  a where CompanyId In(" & ObjCompanyIdList & ")and " & FilterExpression & " and RecordStatus=1  order by StringCode,NumericCode"
            Dim DS As New DataSet
            MyFill(ocmd, DS)
            ObjDataview = DS.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' The ArrayList is appended to and never cleared, so calling this twice with the same list
    ''' adds each reason twice.
    ''' </summary>
    Public Shared Sub GetReimbursementReasonList(ByVal ReimbursementReasonList As ArrayList, ByRef objError As ErrorObj)
        Try
            setupDB()

            Dim SqlCmd1 As New OleDbCommand("Select distinct ReimbursementReason from Reimbursements order by ReimbursementReason ")
            Dim Dt1 As New DataTable
            MyTableFill(SqlCmd1, Dt1)

            For i As Integer = 0 To Dt1.Rows.Count - 1
                ReimbursementReasonList.Add(CStr(Dt1.Rows(i).Item("ReimbursementReason")))
            Next

        Catch ex As Exception
            ' This method reports ex.ToString, including the stack trace, while the others report
            ' only ex.Message.
            objError.Message = ex.ToString
        Finally
            UnloadDB(False)
        End Try
    End Sub
    Public Shared Sub GetReimbursementDetailsById(ByRef ObjReimbursement As Reimbursement, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim SqlCmd1 As New OleDbCommand
            SqlCmd1.CommandText = "select * From ( " & vw_Reimbursement & " )  a where ReimbursementId= " & ObjReimbursement.ReimbursementId
            Dim Dt1 As New DataTable
            MyTableFill(SqlCmd1, Dt1)

            If Dt1.Rows.Count > 0 Then
                ' The fields are filled only when a row is found. Otherwise the object stays
                ' unchanged and no error is set. Employee is built as "Code:Name", for example
                ' "E01:Name".
                ObjReimbursement.EmployeeId = CInt(CStr(Dt1.Rows(0).Item("EmployeeId")))
                ObjReimbursement.Employee = CStr(Dt1.Rows(0).Item("EmployeeCode")) + ":" + CStr(Dt1.Rows(0).Item("Employeename"))
                ObjReimbursement.ReimbursementReason = CStr(Dt1.Rows(0).Item("ReimbursementReason"))
                ' The amount goes through Double before becoming text, so a stored 150.50 comes
                ' back as "150.5".
                ObjReimbursement.ReimbursementAmount = CStr(CDbl(Dt1.Rows(0).Item("ReimbursementAmount")))
                ObjReimbursement.ReimbursementDate = CStr(CDate(Dt1.Rows(0).Item("ReimbursementDate")))
                ObjReimbursement.Remarks = CStr(Dt1.Rows(0).Item("Remarks"))
                ObjReimbursement.IsApproved = CBool(CStr(Dt1.Rows(0).Item("IsApproved")))
            End If

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' The checks run in order and only the first failing message is returned. For example,
    ''' EmployeeId 0 returns the employee message even when the amount is also empty. Reason and
    ''' Remarks are not checked.
    ''' </summary>
    Public Shared Function ValidateReimbursement(ByVal objReimbursement As Reimbursement) As String

        If (objReimbursement.EmployeeId = 0) Then
            Return "Please Select Employee."
        ElseIf (objReimbursement.ReimbursementAmount = "") Then
            Return "Please enter Reimbursement Amount ."
        ElseIf Not (ValidateNumeric(objReimbursement.ReimbursementAmount)) Then
            Return "Please enter Reimbursement Amount should be Numeric only."
        End If

        Return ""
    End Function

End Class
End Namespace
