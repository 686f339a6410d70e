#Region "Import namespaces"
Imports eTimeTrackLiteLibrary.DatabaseConnection
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Utilities.CommonFunctions
#End Region

Namespace Manage
''' <summary>
''' Shared data-access routines for salary structures and for the earning and deduction lines
''' attached to each structure. Most routines open the connection with setupDB, build their SQL as
''' text, run it through the inherited MyExecuteNonQuery, MyTableFill or MyFill helpers, and close
''' the connection with UnloadDB in a Finally block. Failures are reported through the ErrorObj
''' message or a returned string rather than thrown.
''' </summary>
Public Class SalaryStructureManagement
    Inherits DatabaseConnection

#Region "SalaryStructure Operations"

    ''' <summary>
    ''' Validation runs first and must return an empty string. Otherwise its message is handed back
    ''' in objError and nothing is written. On success, the key of the new row is read back into
    ''' objSalaryStructure.SalaryStructureId.
    ''' </summary>
    Public Shared Sub AddSalaryStructure(ByRef objSalaryStructure As SalaryStructure, ByRef objError As ErrorObj)
        ' ValidateSalaryStructure opens and closes its own connection for the duplicate check, so
        ' it finishes before the setupDB call below. It also turns blank optional amounts and the
        ' amounts of non-applicable components into 0.
        objError.Message = ValidateSalaryStructure(objSalaryStructure)
        If objError.Message <> "" Then Return
        Try
            setupDB()
            ' The column list and the value list are matched by position, 24 entries each, so
            ' adding a column means adding its value at the same place. Flags pass through CInt,
            ' which gives -1 for True and 0 for False. Amounts pass through CDbl. EffectiveDate
            ' and the two employer-contribution fields are written as quoted text with single
            ' quotes doubled. LOPPerHour is stored in the LOP column.
            Dim objOleCmd As New OleDbCommand("Insert into SalaryStructures(EmployeeId, " & _
                                 "EffectiveDate, Basic, HRA, DA, Conveyance , TDSApplicable, TDS , ESICApplicable," & _
                                 "ESIC,ESICEmployerContribution,PFApplicable, PF, " & _
                                 " PFEmployerContribution , PTApplicable, PT, OTApplicable, OTPerHour  ," & _
                                 " LOPApplicable , LOP,IsLOPFixed,IsPFFloating,IsESICFloating,IsPTFloating) " & _
                                 "values(" & objSalaryStructure.EmployeeId & ",'" & Replace(objSalaryStructure.EffectiveDate, "'", "''") & "'," & _
                                  CDbl(objSalaryStructure.Basic) & "," & CDbl(objSalaryStructure.HRA) & "," & _
                                  CDbl(objSalaryStructure.DA) & "," & CDbl(objSalaryStructure.Conveyance) & "," & CInt(objSalaryStructure.TDSApplicable) & "," & CDbl(objSalaryStructure.TDS) & "," & _
                                  CInt(objSalaryStructure.ESICApplicable) & "," & CDbl(objSalaryStructure.ESIC) & ",'" & Replace(objSalaryStructure.ESICEmployerContribution, "'", "''") & "'," & _
                                  CInt(objSalaryStructure.PFApplicable) & "," & CDbl(objSalaryStructure.PF) & ",'" & Replace(objSalaryStructure.PFEmployerContribution, "'", "''") & "'," & _
                                  CInt(objSalaryStructure.PTApplicable) & "," & CDbl(objSalaryStructure.PT) & "," & _
                                   CInt(objSalaryStructure.OTApplicable) & "," & CDbl(objSalaryStructure.OTPerHour) & "," & _
                                    CInt(objSalaryStructure.LOPApplicable) & "," & CDbl(objSalaryStructure.LOPPerHour) & "," & _
                                    CInt(objSalaryStructure.IsLOPFixed) & "," & CInt(objSalaryStructure.IsPFFloating) & "," & CInt(objSalaryStructure.IsESICFloating) & "," & CInt(objSalaryStructure.IsPTFloating) & ")")
            MyExecuteNonQuery(objOleCmd)
            ' The key is recovered as the largest SalaryStructureId for this employee and date.
            ' Validation has just refused a second row for the same pair, so this normally finds
            ' the row just inserted.
            Dim objOleCmdselect As New OleDbCommand("Select max(SalaryStructureId) as SalaryStructureId From SalaryStructures Where " & _
                                              "EmployeeId=  " & objSalaryStructure.EmployeeId & " and EffectiveDate= ?")
            ' The date is bound as an OleDbType.Date parameter, so CDate must parse EffectiveDate.
            ' If it fails, the Catch reports it, but the insert above has already run.
            objOleCmdselect.Parameters.Add("@EffectiveDate", OleDbType.Date).Value = CDate(objSalaryStructure.EffectiveDate)
            Dim objDataTable As New DataTable
            MyTableFill(objOleCmdselect, objDataTable)
            ' With no matching row, SalaryStructureId keeps its previous value.
            If objDataTable.Rows.Count > 0 Then
                objSalaryStructure.SalaryStructureId = objDataTable.Rows(0)("SalaryStructureId")
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try

    End Sub

    ''' <summary>
    ''' Applies the same validation as the add routine. The duplicate check excludes this record's
    ''' own SalaryStructureId, so saving a record without changing its date is not treated as a
    ''' clash. Every column is rewritten, EmployeeId included, so the object should be fully loaded,
    ''' for example by GetSalaryStructureDetailsById, before it is passed in.
    ''' </summary>
    Public Shared Sub UpdateSalaryStructure(ByRef objSalaryStructure As SalaryStructure, ByRef objError As ErrorObj)
        objError.Message = ValidateSalaryStructure(objSalaryStructure)
        If objError.Message <> "" Then Return
        Try
            setupDB()
            ' Uses the same encoding rules as the insert: CInt flags, CDbl amounts and
            ' quote-doubled text. Columns are named here, so their order is free. Nothing in this
            ' routine checks how many rows the WHERE on SalaryStructureId matched.
            Dim objOleCmd As New OleDbCommand("Update SalaryStructures Set " & _
                             "EmployeeId=" & objSalaryStructure.EmployeeId & ",EffectiveDate='" & Replace(objSalaryStructure.EffectiveDate, "'", "''") & "', " & _
                              "Basic=" & CDbl(objSalaryStructure.Basic) & ", HRA=" & CDbl(objSalaryStructure.HRA) & ", " & _
                              "DA=" & CDbl(objSalaryStructure.DA) & ", Conveyance=" & CDbl(objSalaryStructure.Conveyance) & "," & _
                              "TDSApplicable=" & CInt(objSalaryStructure.TDSApplicable) & ", TDS=" & CDbl(objSalaryStructure.TDS) & "," & _
                              "ESICApplicable=" & CInt(objSalaryStructure.ESICApplicable) & ", PF=" & CDbl(objSalaryStructure.PF) & ", PFApplicable=" & CInt(objSalaryStructure.PFApplicable) & ", " & _
                              "ESIC=" & CDbl(objSalaryStructure.ESIC) & "," & _
                              "PTApplicable=" & CInt(objSalaryStructure.PTApplicable) & ",PT=" & CDbl(objSalaryStructure.PT) & ", " & _
                              "OTApplicable=" & CInt(objSalaryStructure.OTApplicable) & ", OTPerHour= " & CDbl(objSalaryStructure.OTPerHour) & " " & _
                              ",ESICEmployerContribution='" & Replace(objSalaryStructure.ESICEmployerContribution, "'", "''") & "', " & _
                              "PFEmployerContribution='" & Replace(objSalaryStructure.PFEmployerContribution, "'", "''") & "'," & _
                              "LOPApplicable =" & CInt(objSalaryStructure.LOPApplicable) & " , LOP = " & CDbl(objSalaryStructure.LOPPerHour) & ", " & _
                              "IsLOPFixed = " & CInt(objSalaryStructure.IsLOPFixed) & " , IsPTFloating = " & CInt(objSalaryStructure.IsPTFloating) & " , IsPFFloating = " & CInt(objSalaryStructure.IsPFFloating) & " , IsESICFloating = " & CInt(objSalaryStructure.IsESICFloating) & _
                              " where SalaryStructureId=  " & objSalaryStructure.SalaryStructureId)
            MyExecuteNonQuery(objOleCmd)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try

    End Sub

    ''' <summary>
    ''' Removes the structure row, then every earning line and deduction line carrying the same
    ''' SalaryStructureId. An exception at any step skips the remaining statements and is reported
    ''' through objError. The id is passed ByRef but is not changed.
    ''' </summary>
    Public Shared Sub DeleteSalaryStructure(ByRef SalaryStructureId As Integer, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objOleCmd As New OleDbCommand("delete  From SalaryStructures where SalaryStructureId= " & SalaryStructureId & "")
            MyExecuteNonQuery(objOleCmd)
            objOleCmd = New OleDbCommand("delete  From  SalaryStructureEarnings where SalaryStructureId= " & SalaryStructureId & "")
            MyExecuteNonQuery(objOleCmd)
            objOleCmd = New OleDbCommand("delete  From SalaryStructureDeductions where SalaryStructureId= " & SalaryStructureId & "")
            MyExecuteNonQuery(objOleCmd)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Looks the row up by the SalaryStructureId already set on the object. If no row matches, the
    ''' object is left as it was and no error is set.
    ''' </summary>
    Public Shared Sub GetSalaryStructureDetailsById(ByRef ObjSalaryStructure As SalaryStructure, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objOleCmd As New OleDbCommand
            objOleCmd.CommandText = "select * from SalaryStructures where SalaryStructureId= " & ObjSalaryStructure.SalaryStructureId
            Dim objDt As New DataTable
            MyTableFill(objOleCmd, objDt)
            If objDt.Rows.Count > 0 Then
                ObjSalaryStructure.EmployeeId = objDt.Rows(0)("EmployeeId")
                ' The date becomes yyyy-MM-dd text. That is the form the insert quotes back and
                ' the form CDate parses for the parameter queries.
                ObjSalaryStructure.EffectiveDate = CDate(objDt.Rows(0)("EffectiveDate")).ToString("yyyy-MM-dd")
                ObjSalaryStructure.Basic = CDbl(objDt.Rows(0)("Basic"))
                ObjSalaryStructure.HRA = CDbl(objDt.Rows(0)("HRA"))
                ObjSalaryStructure.DA = CDbl(objDt.Rows(0)("DA"))
                ObjSalaryStructure.Conveyance = CDbl(objDt.Rows(0)("Conveyance"))
                ' Flag columns are assigned straight from the row values and rely on implicit
                ' conversion to the property types.
                ObjSalaryStructure.IsLOPFixed = objDt.Rows(0)("IsLOPFixed")
                ObjSalaryStructure.IsESICFloating = objDt.Rows(0)("IsESICFloating")
                ObjSalaryStructure.IsPFFloating = objDt.Rows(0)("IsPFFloating")
                ObjSalaryStructure.IsPTFloating = objDt.Rows(0)("IsPTFloating")
                ObjSalaryStructure.ESICApplicable = objDt.Rows(0)("ESICApplicable")
                ' A component's amounts are copied only when its Applicable flag is True.
                ' Otherwise the object keeps whatever amounts it already held, so a reused object
                ' can carry stale values. ESICEmployerContribution is stored as text on insert but
                ' read back through CDbl, so non-numeric stored text raises an error that ends in
                ' objError.
                If ObjSalaryStructure.ESICApplicable = True Then
                    ObjSalaryStructure.ESIC = CDbl(objDt.Rows(0)("ESIC"))
                    ObjSalaryStructure.ESICEmployerContribution = CDbl(objDt.Rows(0)("ESICEmployerContribution"))
                End If
                ObjSalaryStructure.OTApplicable = objDt.Rows(0)("OTApplicable")
                If ObjSalaryStructure.OTApplicable = True Then
                    ObjSalaryStructure.OTPerHour = CDbl(objDt.Rows(0)("OTPerHour"))
                End If
                ObjSalaryStructure.LOPApplicable = objDt.Rows(0)("LOPApplicable")
                If ObjSalaryStructure.LOPApplicable = True Then
                    ObjSalaryStructure.LOPPerHour = CDbl(objDt.Rows(0)("LOP"))
                End If
                ObjSalaryStructure.TDSApplicable = objDt.Rows(0)("TDSApplicable")
                If ObjSalaryStructure.TDSApplicable = True Then
                    ObjSalaryStructure.TDS = CDbl(objDt.Rows(0)("TDS"))
                End If
                ObjSalaryStructure.PFApplicable = objDt.Rows(0)("PFApplicable")
                If ObjSalaryStructure.PFApplicable = True Then
                    ObjSalaryStructure.PF = CDbl(objDt.Rows(0)("PF"))
                    ObjSalaryStructure.PFEmployerContribution = CDbl(objDt.Rows(0)("PFEmployerContribution"))
                End If
                ObjSalaryStructure.PTApplicable = objDt.Rows(0)("PTApplicable")
                If ObjSalaryStructure.PTApplicable = True Then
                    ObjSalaryStructure.PT = CDbl(objDt.Rows(0)("PT"))
                End If
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' ObjCompanyIdList is placed inside IN(...) and FilterExpression as a complete condition; for
    ''' example "1,2" and "EmployeeCode='E01'". An empty FilterExpression leaves "and  and" in the
    ''' query, which fails and is reported in objError. Only rows with RecordStatus=1 are returned,
    ''' sorted by StringCode then NumericCode. The query text vw_SalaryStructure is wrapped as
    ''' derived table a so its columns can be filtered.
    ''' </summary>
    Public Shared Sub GetSalaryStructureListwithFilterExpression(ByRef ObjDataview As System.Data.DataView, ByVal FilterExpression As String, ByVal ObjCompanyIdList As String, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objOleCmd As New OleDbCommand
            objOleCmd.CommandText = "select * from  ( " & vw_SalaryStructure & " )  a " & _
                                    "where  CompanyId In(" & ObjCompanyIdList & ") and " & FilterExpression & " and " & _
                                    "RecordStatus=1 order by StringCode,NumericCode"
            Dim objDs As New DataSet
            MyFill(objOleCmd, objDs)
            ' The returned view is the default view of the single filled table. On an error,
            ' ObjDataview is not assigned.
            ObjDataview = objDs.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Returns every structure row of the employee straight from the table, with no RecordStatus
    ''' condition and no ordering.
    ''' </summary>
    Public Shared Sub GetSalaryStructureListByEmployeeId(ByRef ObjDataview As System.Data.DataView, ByVal EmployeeId As Integer, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objOleCmd As New OleDbCommand
            objOleCmd.CommandText = "select * from  SalaryStructures where EmployeeId=" & EmployeeId
            Dim objDs As New DataSet
            MyFill(objOleCmd, objDs)
            ObjDataview = objDs.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Adds the distinct, non-blank bank names in alphabetical order to the caller's list. Entries
    ''' already in the list are kept, so two calls on one list repeat every name.
    ''' </summary>
    Public Shared Sub GetBankNameFromSalaryStructure(ByVal BankName As ArrayList, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objOleCmd As New OleDbCommand("Select distinct BankName from SalaryStructures where BankName <> '' order by BankName ")
            Dim objDt As New DataTable
            MyTableFill(objOleCmd, objDt)
            Dim i As Integer = 0
            For i = 0 To objDt.Rows.Count - 1
                BankName.Add(CStr(objDt.Rows(i).Item("BankName")))
            Next
        Catch ex As Exception
            ' Unlike most routines here, which report only the Message, this reports ex.ToString,
            ' the full exception text including the stack trace.
            objError.Message = ex.ToString
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first failing rule's message, or an empty string when all rules pass; the order
    ''' of the checks decides which message the user sees. Basic is required and must be numeric.
    ''' HRA, DA, Conveyance and LTA are optional, and a blank becomes 0. TDS, PT, PF, ESIC,
    ''' OTPerHour and LOPPerHour are required and numeric only when their Applicable flag is True;
    ''' otherwise they are set to 0 without looking at the text.
    ''' </summary>
    Public Shared Function ValidateSalaryStructure(ByVal objSalaryStructure As SalaryStructure) As String
        ' Example: Basic "" gives "Please enter employee basic salary."; Basic "15k" fails
        ' ValidateNumeric and gives the numeric message; Basic "15000" with HRA "" passes this
        ' part and sets HRA to 0.
        If objSalaryStructure.Basic = "" Then
            Return "Please enter employee basic salary."
        ElseIf ValidateNumeric(objSalaryStructure.Basic) = False Then
            Return "Basic salary should be Numeric only."
        End If
        ' The non-numeric test comes first but only returns when the text is non-blank, so a blank
        ' value falls to the ElseIf and is defaulted instead of rejected.
        If ValidateNumeric(objSalaryStructure.HRA) = False And objSalaryStructure.HRA <> "" Then
            Return "HRA should be Numeric only."
        ElseIf objSalaryStructure.HRA = "" Then
            objSalaryStructure.HRA = 0
        End If
        If ValidateNumeric(objSalaryStructure.DA) = False And objSalaryStructure.DA <> "" Then
            Return "DA should be Numeric only."
        ElseIf objSalaryStructure.DA = "" Then
            objSalaryStructure.DA = 0
        End If
        If ValidateNumeric(objSalaryStructure.Conveyance) = False And objSalaryStructure.Conveyance <> "" Then
            Return "Conveyance should be Numeric only."
        ElseIf objSalaryStructure.Conveyance = "" Then
            objSalaryStructure.Conveyance = 0
        End If
        ' Example: TDSApplicable False with TDS "abc" passes, because TDS is simply replaced by 0.
        If objSalaryStructure.TDSApplicable = True Then
            If objSalaryStructure.TDS = "" Then
                Return "Please enter TDS."
            ElseIf ValidateNumeric(objSalaryStructure.TDS) = False Then
                Return "TDS should be Numeric only."
            End If
        Else
            objSalaryStructure.TDS = 0
        End If
        If objSalaryStructure.PTApplicable = True Then
            If objSalaryStructure.PT = "" Then
                Return "Please enter PT."
            ElseIf ValidateNumeric(objSalaryStructure.PT) = False Then
                Return "PT should be Numeric only."
            End If
        Else
            objSalaryStructure.PT = 0
        End If
        ' PFEmployerContribution is checked only when PF applies. When PF does not apply, only PF
        ' is zeroed and the employer contribution is left as given. The ESIC block below follows
        ' the same pattern.
        If objSalaryStructure.PFApplicable = True Then
            If objSalaryStructure.PF = "" Then
                Return "Please enter PF."
            ElseIf ValidateNumeric(objSalaryStructure.PF) = False Then
                Return "PF should be Numeric only."
            ElseIf ValidateNumeric(objSalaryStructure.PFEmployerContribution) = False Then
                Return "PF Employer Contribution should be Numeric only."
            End If
        Else
            objSalaryStructure.PF = 0
        End If
        If objSalaryStructure.ESICApplicable = True Then
            If objSalaryStructure.ESIC = "" Then
                Return "Please enter ESIC."
            ElseIf ValidateNumeric(objSalaryStructure.ESIC) = False Then
                Return "ESIC should be Numeric only."
            ElseIf ValidateNumeric(objSalaryStructure.ESICEmployerContribution) = False Then
                Return "ESIC employer Contibution should be Numeric only."
            End If
        Else
            objSalaryStructure.ESIC = 0
        End If
        If objSalaryStructure.OTApplicable = True Then
            If objSalaryStructure.OTPerHour = "" Then
                Return "Please enter OT Per Hour."
            ElseIf ValidateNumeric(objSalaryStructure.OTPerHour) = False Then
                Return "OTPerHour should be Numeric only."
            End If
        Else
            objSalaryStructure.OTPerHour = 0
        End If
        If objSalaryStructure.LOPApplicable = True Then
            If objSalaryStructure.LOPPerHour = "" Then
                Return "Please enter LOP Per Hour."
            ElseIf ValidateNumeric(objSalaryStructure.LOPPerHour) = False Then
                Return "LOP should be Numeric only."
            End If
        Else
            objSalaryStructure.LOPPerHour = 0
        End If
        If ValidateNumeric(objSalaryStructure.LTA) = False And objSalaryStructure.LTA <> "" Then
            Return "LTA should be Numeric only."
        ElseIf objSalaryStructure.LTA = "" Then
            objSalaryStructure.LTA = 0
        End If
        ' The duplicate rule is the same employee with exactly the same EffectiveDate under a
        ' different SalaryStructureId. The match is on the full date, so two structures a few days
        ' apart in one month both pass, despite the wording of the message.
        Try
            setupDB()
            Dim objOleCmd As New OleDbCommand("Select SalaryStructureId From SalaryStructures Where " & _
                                              "EmployeeId=  " & objSalaryStructure.EmployeeId & " and EffectiveDate= ?" & _
                                             " and SalaryStructureId <> " & objSalaryStructure.SalaryStructureId)
            objOleCmd.Parameters.Add("@EffectiveDate", OleDbType.Date).Value = CDate(objSalaryStructure.EffectiveDate)
            Dim objDt As New DataTable
            MyTableFill(objOleCmd, objDt)
            If objDt.Rows.Count > 0 Then
                Return "Salary Structure Already Exists for specified Month."
            End If
        Catch ex As Exception
            ' A database error or a date that CDate cannot parse comes back as the validation
            ' message, which stops the add or update before anything is written.
            Return ex.Message
        Finally
            UnloadDB()
        End Try

        ' An empty string is the only result the callers treat as valid.
        Return ""
    End Function
#End Region

#Region "Deduction type management"
    ''' <summary>
    ''' Validation requires a type and a numeric amount. The generated key is then read back into
    ''' SalaryStructureDeductionId.
    ''' </summary>
    Public Shared Sub AddSalaryDeductable(ByRef objDeductableDetails As DeductableDetails, ByRef objError As ErrorObj)
        objError.Message = ValidateSalaryDeductionDetails(objDeductableDetails)
        If objError.Message <> "" Then Return
        Try
            setupDB()
            ' Quotes are doubled on the object itself, so after the call it holds the escaped
            ' text, and saving the same object again doubles them again. A Nothing Remarks makes
            ' Replace throw, which the Catch reports.
            objDeductableDetails.DeductionType = objDeductableDetails.DeductionType.Replace("'", "''")
            objDeductableDetails.Remarks = objDeductableDetails.Remarks.Replace("'", "''")
            ' IsTaxable is written through CInt as -1 or 0, and Amount through CDbl.
            Dim objOleCmd As New OleDbCommand("Insert into SalaryStructureDeductions( " & _
                                 "SalaryStructureId, DeductionType, Amount, Remarks ,IsTaxable) " & _
                                 "values(" & objDeductableDetails.SalaryStructureId & ",'" & objDeductableDetails.DeductionType & "'," & _
                                  CDbl(objDeductableDetails.Amount) & ",'" & objDeductableDetails.Remarks & "'," & CInt(objDeductableDetails.IsTaxable) & ")")
            MyExecuteNonQuery(objOleCmd)
            ' The key is taken as the largest SalaryStructureDeductionId in the whole table, not
            ' only among lines of this structure.
            Dim objOleCmdselect As New OleDbCommand("Select max(SalaryStructureDeductionId) as SalaryStructureDeductionId From SalaryStructureDeductions")
            Dim objDataTable As New DataTable
            MyTableFill(objOleCmdselect, objDataTable)
            If objDataTable.Rows.Count > 0 Then
                objDeductableDetails.SalaryStructureDeductionId = objDataTable.Rows(0)("SalaryStructureDeductionId")
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites structure id, type, amount, remarks and taxable flag of the line chosen by
    ''' SalaryStructureDeductionId. The same quote-doubling side effect on the object applies.
    ''' </summary>
    Public Shared Sub UpdateSalaryDeductable(ByRef objDeductableDetails As DeductableDetails, ByRef objError As ErrorObj)
        objError.Message = ValidateSalaryDeductionDetails(objDeductableDetails)
        If objError.Message <> "" Then Return
        Try
            setupDB()
            objDeductableDetails.DeductionType = objDeductableDetails.DeductionType.Replace("'", "''")
            objDeductableDetails.Remarks = objDeductableDetails.Remarks.Replace("'", "''")
            Dim objOleCmd As New OleDbCommand("Update SalaryStructureDeductions Set " & _
                             "SalaryStructureId=" & objDeductableDetails.SalaryStructureId & ",DeductionType='" & objDeductableDetails.DeductionType & "', " & _
                              "Amount=" & CDbl(objDeductableDetails.Amount) & "," & _
                              "Remarks='" & objDeductableDetails.Remarks & "' ,IsTaxable=" & CInt(objDeductableDetails.IsTaxable) & _
                              " where SalaryStructureDeductionId=  " & objDeductableDetails.SalaryStructureDeductionId)
            MyExecuteNonQuery(objOleCmd)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes one deduction line only; the structure and its other lines are untouched.
    ''' </summary>
    Public Shared Sub DeleteSalaryDeductable(ByRef SalaryStructureDeductionId As Integer, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objOleCmd As New OleDbCommand("delete  From SalaryStructureDeductions where SalaryStructureDeductionId= " & SalaryStructureDeductionId & "")
            MyExecuteNonQuery(objOleCmd)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Returns all deduction lines of one structure, unsorted. On an error, ObjDataview is not
    ''' assigned.
    ''' </summary>
    Public Shared Sub GetSalaryDeductableListBySalaryStructureId(ByRef ObjDataview As System.Data.DataView, ByVal SalaryStructureId As Integer, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objOleCmd As New OleDbCommand
            objOleCmd.CommandText = "select * from  SalaryStructureDeductions where SalaryStructureId=" & SalaryStructureId
            Dim objDs As New DataSet
            MyFill(objOleCmd, objDs)
            ObjDataview = objDs.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Loads one deduction line by the id already set on the object. If no row matches, the object
    ''' is left unchanged. IsTaxable is assigned directly here, while the earning version converts
    ''' with CBool.
    ''' </summary>
    Public Shared Sub GetSalaryDeductableDetailsById(ByRef objDeductableDetails As DeductableDetails, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objOleCmd As New OleDbCommand
            objOleCmd.CommandText = "select * from SalaryStructureDeductions where SalaryStructureDeductionId= " & objDeductableDetails.SalaryStructureDeductionId
            Dim objDt As New DataTable
            MyTableFill(objOleCmd, objDt)
            If objDt.Rows.Count > 0 Then
                objDeductableDetails.SalaryStructureId = objDt.Rows(0)("SalaryStructureId")
                objDeductableDetails.DeductionType = objDt.Rows(0)("DeductionType")
                objDeductableDetails.Amount = CDbl(objDt.Rows(0)("Amount"))
                objDeductableDetails.Remarks = objDt.Rows(0)("Remarks")
                objDeductableDetails.IsTaxable = objDt.Rows(0)("IsTaxable")
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
#End Region

#Region "Earning type management"

    ''' <summary>
    ''' Mirrors AddSalaryDeductable for earning lines. Here the quote doubling runs before setupDB,
    ''' still inside the Try.
    ''' </summary>
    Public Shared Sub AddSalaryEarning(ByRef objEarningsDetails As EarningDetails, ByRef objError As ErrorObj)
        objError.Message = ValidateSalaryEarningDetails(objEarningsDetails)
        If objError.Message <> "" Then Return
        Try
            objEarningsDetails.EarningType = objEarningsDetails.EarningType.Replace("'", "''")
            objEarningsDetails.Remarks = objEarningsDetails.Remarks.Replace("'", "''")
            setupDB()
            Dim objOleCmd As New OleDbCommand("Insert into SalaryStructureEarnings( " & _
                                 "SalaryStructureId, EarningType, Amount,Remarks,IsTaxable ) " & _
                                 "values(" & objEarningsDetails.SalaryStructureId & ",'" & objEarningsDetails.EarningType & "'," & _
                                  CDbl(objEarningsDetails.Amount) & ",'" & objEarningsDetails.Remarks & "'," & CInt(objEarningsDetails.IsTaxable) & ")")
            MyExecuteNonQuery(objOleCmd)
            ' As with deductions, the key is the largest SalaryStructureEarningId in the whole
            ' table.
            Dim objOleCmdselect As New OleDbCommand("Select max(SalaryStructureEarningId) as SalaryStructureEarningId From SalaryStructureEarnings")
            Dim objDataTable As New DataTable
            MyTableFill(objOleCmdselect, objDataTable)
            If objDataTable.Rows.Count > 0 Then
                objEarningsDetails.SalaryStructureEarningId = objDataTable.Rows(0)("SalaryStructureEarningId")
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites every field of the earning line chosen by SalaryStructureEarningId, after the same
    ''' validation and quote doubling as the add routine.
    ''' </summary>
    Public Shared Sub UpdateSalaryEarnings(ByRef objEarningsDetails As EarningDetails, ByRef objError As ErrorObj)
        objError.Message = ValidateSalaryEarningDetails(objEarningsDetails)
        If objError.Message <> "" Then Return
        Try
            setupDB()
            objEarningsDetails.EarningType = objEarningsDetails.EarningType.Replace("'", "''")
            objEarningsDetails.Remarks = objEarningsDetails.Remarks.Replace("'", "''")
            Dim objOleCmd As New OleDbCommand("Update SalaryStructureEarnings Set " & _
                             "SalaryStructureId=" & objEarningsDetails.SalaryStructureId & ",EarningType='" & objEarningsDetails.EarningType & "', " & _
                              "Amount=" & CDbl(objEarningsDetails.Amount) & "," & _
                              "Remarks='" & objEarningsDetails.Remarks & "',IsTaxable=" & CInt(objEarningsDetails.IsTaxable) & _
                              " where SalaryStructureEarningId=  " & objEarningsDetails.SalaryStructureEarningId)
            MyExecuteNonQuery(objOleCmd)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes one earning line only.
    ''' </summary>
    Public Shared Sub DeleteSalaryEarning(ByRef SalaryStructureEarningId As Integer, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objOleCmd As New OleDbCommand("delete  From SalaryStructureEarnings where SalaryStructureEarningId= " & SalaryStructureEarningId & "")
            MyExecuteNonQuery(objOleCmd)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Returns all earning lines of one structure, unsorted.
    ''' </summary>
    Public Shared Sub GetSalaryEarningListBySalaryStructureId(ByRef ObjDataview As System.Data.DataView, ByVal SalaryStructureId As Integer, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objOleCmd As New OleDbCommand
            objOleCmd.CommandText = "select * from  SalaryStructureEarnings where SalaryStructureId=" & SalaryStructureId
            Dim objDs As New DataSet
            MyFill(objOleCmd, objDs)
            ObjDataview = objDs.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Loads one earning line by id. If no row matches, the object is left unchanged. The id column
    ''' is copied back as well, with the same value that was looked up.
    ''' </summary>
    Public Shared Sub GetSalaryEarningDetailsById(ByRef objEarningDetails As EarningDetails, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objOleCmd As New OleDbCommand
            objOleCmd.CommandText = "select * from SalaryStructureEarnings where SalaryStructureEarningId= " & objEarningDetails.SalaryStructureEarningId
            Dim objDt As New DataTable
            MyTableFill(objOleCmd, objDt)
            If objDt.Rows.Count > 0 Then
                objEarningDetails.SalaryStructureId = objDt.Rows(0)("SalaryStructureId")
                objEarningDetails.SalaryStructureEarningId = objDt.Rows(0)("SalaryStructureEarningId")
                objEarningDetails.EarningType = objDt.Rows(0)("EarningType")
                objEarningDetails.Amount = CDbl(objDt.Rows(0)("Amount"))
                objEarningDetails.Remarks = objDt.Rows(0)("Remarks")
                ' CBool turns the stored flag into a Boolean, so any non-zero value reads as True.
                objEarningDetails.IsTaxable = CBool(objDt.Rows(0)("IsTaxable"))
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Appends the distinct, non-blank deduction types already used, in alphabetical order, to the
    ''' caller's list. Existing entries stay, and errors are reported with ex.ToString.
    ''' </summary>
    Public Shared Sub GetDeductionType(ByVal DeductionTypeList As ArrayList, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objOleCmd As New OleDbCommand("Select distinct DeductionType from SalaryStructureDeductions where DeductionType <> '' order by DeductionType ")
            Dim objDt As New DataTable
            MyTableFill(objOleCmd, objDt)
            Dim i As Integer = 0
            For i = 0 To objDt.Rows.Count - 1
                DeductionTypeList.Add(CStr(objDt.Rows(i).Item("DeductionType")))
            Next
        Catch ex As Exception
            objError.Message = ex.ToString
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Same as GetDeductionType, but for earning types.
    ''' </summary>
    Public Shared Sub GetEarningType(ByVal EarningTypeList As ArrayList, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objOleCmd As New OleDbCommand("Select distinct EarningType from SalaryStructureEarnings where EarningType <> '' order by EarningType ")
            Dim objDt As New DataTable
            MyTableFill(objOleCmd, objDt)
            Dim i As Integer = 0
            For i = 0 To objDt.Rows.Count - 1
                EarningTypeList.Add(CStr(objDt.Rows(i).Item("EarningType")))
            Next
        Catch ex As Exception
            objError.Message = ex.ToString
        Finally
            UnloadDB()
        End Try
    End Sub

#End Region

#Region "PimaryFunctions"

    ''' <summary>
    ''' Checks run in order and return the first failure: type, then blank amount, then numeric
    ''' amount. Example: Amount "12a" gives "Earning Amount should be Numeric only."
    ''' </summary>
    Private Shared Function ValidateSalaryEarningDetails(ByRef objEarningDetails As EarningDetails) As String
        If objEarningDetails.EarningType = "" Then
            Return "Please enter Earning Type."
        ElseIf objEarningDetails.Amount = "" Then
            Return "Please enter Earning Amount."
        ElseIf ValidateNumeric(objEarningDetails.Amount) = False Then
            Return "Earning Amount should be Numeric only."
        End If
        Return ""

    End Function

    ''' <summary>
    ''' Same checks and order as the earning validation, with deduction wording.
    ''' </summary>
    Private Shared Function ValidateSalaryDeductionDetails(ByRef objDeductableDetails As DeductableDetails) As String
        If objDeductableDetails.DeductionType = "" Then
            Return "Please enter Deductable Type."
        ElseIf objDeductableDetails.Amount = "" Then
            Return "Please enter Deductable Amount."
        ElseIf ValidateNumeric(objDeductableDetails.Amount) = False Then
            Return "Deductable Amount should be Numeric only."
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Returns a fixed column list for export, sorted like the list screen. Unlike
    ''' GetSalaryStructureListwithFilterExpression, it adds no RecordStatus=1 condition.
    ''' ObjCompanyIdList and FilterExpression are spliced in as SQL fragments and must both be
    ''' valid.
    ''' </summary>
    Public Shared Sub GetSalaryStructureListForExport(ByRef ObjDataview As System.Data.DataView, ByVal FilterExpression As String, ByVal ObjCompanyIdList As String, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objOleCmd As New OleDbCommand
            objOleCmd.CommandText = "select EmployeeCode ,EffectiveDate, Basic, HRA, DA, Conveyance ,TDS,PF,PFEmployerContribution,ESIC,ESICEmployerContribution,PT,OTPerHour,LOP from  ( " & vw_SalaryStructure & " )  a " & _
                                    "where  CompanyId In(" & ObjCompanyIdList & ") and " & _
                                    FilterExpression & " order by StringCode,NumericCode"
            Dim objDs As New DataSet
            MyFill(objOleCmd, objDs)
            ObjDataview = objDs.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Writes one imported row. It finds the employee by code; if no structure exists for that
    ''' employee and date it adds one, and otherwise it updates the existing structure. It returns
    ''' an empty string on success or a message describing the first failure.
    ''' </summary>
    Public Shared Function ImportEmployeeSalarySturuture(ByRef objSalaryStructure As SalaryStructure) As String
        Try
            setupDB()
            Dim objError As New ErrorObj
            'Get EmployeeId
            objSalaryStructure.EmployeeId = 0
            ' The code is trimmed and its quotes doubled before lookup. EmployeeId was reset to 0
            ' just above, so a stale id on the object cannot make an unknown code look found.
            Dim oleCmd As New OleDbCommand("Select EmployeeId From Employees Where  EmployeeCode=  '" & Replace(Trim(objSalaryStructure.Employee), "'", "''") & "'")
            Dim objDt As New DataTable
            MyTableFill(oleCmd, objDt)
            If objDt.Rows.Count > 0 Then
                objSalaryStructure.EmployeeId = objDt.Rows(0)("EmployeeId")
            End If
            ' An unknown employee code skips every write and returns the message in the Else
            ' branch.
            If objSalaryStructure.EmployeeId <> 0 Then
                objError.Message = ""
                'Get Salary Structure Id associted with Employee ID
                oleCmd = New OleDbCommand("Select SalaryStructureId From SalaryStructures Where  " & _
                                                  "EmployeeId=  " & objSalaryStructure.EmployeeId & " and EffectiveDate=? ")
                ' A date that CDate cannot parse throws here and its message is returned.
                oleCmd.Parameters.Add("@EffectiveDate", OleDbType.Date).Value = CDate(objSalaryStructure.EffectiveDate)
                Dim objDt1 As New DataTable
                MyTableFill(oleCmd, objDt1)
                ' The same command object is reused below with plain CommandText. Clearing removes
                ' the date parameter so it does not travel with the update statements, which have
                ' no ? marker.
                oleCmd.Parameters.Clear()
                If objDt1.Rows.Count > 0 Then
                    objSalaryStructure.SalaryStructureId = objDt1.Rows(0)("SalaryStructureId")
                End If
                ' If the lookup found no row, SalaryStructureId keeps the value the caller passed,
                ' and only 0 leads to the insert. AddSalaryStructure runs the full validation, and
                ' its message, or an empty string, is returned at once.
                If objSalaryStructure.SalaryStructureId = 0 Then
                    Call AddSalaryStructure(objSalaryStructure, objError)
                    Return objError.Message
                End If
                ' For an existing structure, each amount is written in its own statement and only
                ' when the imported text is non-blank. Example: Basic "20000" and HRA "" change
                ' Basic and leave the stored HRA. No validation runs on this path, so non-numeric
                ' text makes CDbl throw; the message is returned, and statements already run are
                ' not reversed here.
                If objSalaryStructure.Basic <> "" Then
                    oleCmd.CommandText = "Update SalaryStructures set Basic=" & CDbl(objSalaryStructure.Basic) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                    MyExecuteNonQuery(oleCmd)
                End If
                If objSalaryStructure.HRA <> "" Then
                    oleCmd.CommandText = "Update SalaryStructures set HRA=" & CDbl(objSalaryStructure.HRA) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                    MyExecuteNonQuery(oleCmd)
                End If
                If objSalaryStructure.DA <> "" Then
                    oleCmd.CommandText = "Update SalaryStructures set DA=" & CDbl(objSalaryStructure.DA) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                    MyExecuteNonQuery(oleCmd)
                End If
                If objSalaryStructure.Conveyance <> "" Then
                    oleCmd.CommandText = "Update SalaryStructures set Conveyance=" & CDbl(objSalaryStructure.Conveyance) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                    MyExecuteNonQuery(oleCmd)
                End If
                ' Unlike the amounts, the six Applicable flags are always written from the object,
                ' as -1 or 0.
                oleCmd.CommandText = "Update SalaryStructures set ESICApplicable=" & CInt(objSalaryStructure.ESICApplicable) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                MyExecuteNonQuery(oleCmd)
                oleCmd.CommandText = "Update SalaryStructures set LOPApplicable=" & CInt(objSalaryStructure.LOPApplicable) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                MyExecuteNonQuery(oleCmd)
                oleCmd.CommandText = "Update SalaryStructures set PFApplicable=" & CInt(objSalaryStructure.PFApplicable) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                MyExecuteNonQuery(oleCmd)

                oleCmd.CommandText = "Update SalaryStructures set PTApplicable=" & CInt(objSalaryStructure.PTApplicable) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                MyExecuteNonQuery(oleCmd)

                oleCmd.CommandText = "Update SalaryStructures set TDSApplicable=" & CInt(objSalaryStructure.TDSApplicable) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                MyExecuteNonQuery(oleCmd)
                oleCmd.CommandText = "Update SalaryStructures set OTApplicable=" & CInt(objSalaryStructure.OTApplicable) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                MyExecuteNonQuery(oleCmd)
                If objSalaryStructure.ESIC <> "" Then
                    oleCmd.CommandText = "Update SalaryStructures set ESIC=" & CDbl(objSalaryStructure.ESIC) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                    MyExecuteNonQuery(oleCmd)
                End If
                If objSalaryStructure.ESICEmployerContribution <> "" Then
                    ' Here ESICEmployerContribution is written as a bare number through CDbl,
                    ' while AddSalaryStructure writes it as quoted text.
                    oleCmd.CommandText = "Update SalaryStructures set ESICEmployerContribution=" & CDbl(objSalaryStructure.ESICEmployerContribution) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                    MyExecuteNonQuery(oleCmd)
                End If
                If objSalaryStructure.LOPPerHour <> "" Then
                    oleCmd.CommandText = "Update SalaryStructures set LOP=" & CDbl(objSalaryStructure.LOPPerHour) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                    MyExecuteNonQuery(oleCmd)
                End If
                If objSalaryStructure.OTPerHour <> "" Then
                    oleCmd.CommandText = "Update SalaryStructures set OTPerHour=" & CDbl(objSalaryStructure.OTPerHour) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                    MyExecuteNonQuery(oleCmd)
                End If
                If objSalaryStructure.PF <> "" Then
                    oleCmd.CommandText = "Update SalaryStructures set PF=" & CDbl(objSalaryStructure.PF) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                    MyExecuteNonQuery(oleCmd)
                End If
                If objSalaryStructure.PFEmployerContribution <> "" Then
                    oleCmd.CommandText = "Update SalaryStructures set PFEmployerContribution=" & CDbl(objSalaryStructure.PFEmployerContribution) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                    MyExecuteNonQuery(oleCmd)
                End If
                If objSalaryStructure.PT <> "" Then
                    oleCmd.CommandText = "Update SalaryStructures set PT=" & CDbl(objSalaryStructure.PT) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                    MyExecuteNonQuery(oleCmd)
                End If
                If objSalaryStructure.TDS <> "" Then
                    oleCmd.CommandText = "Update SalaryStructures set TDS=" & CDbl(objSalaryStructure.TDS) & " where SalaryStructureId=" & objSalaryStructure.SalaryStructureId & ""
                    MyExecuteNonQuery(oleCmd)
                End If

            Else
                Return "Employee Code Does not exists."
            End If
        Catch ex As Exception
            ' Any failure in lookup, conversion or update ends the import of this row, and its
            ' message is returned.
            Return ex.Message
        Finally
            UnloadDB()
        End Try
        ' An empty string tells the caller the row was imported.
        Return ""
    End Function

#End Region

End Class
End Namespace
