Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Utilities
Imports eTimeTrackLiteLibrary.Data


Namespace Manage
    ''' <summary>
    ''' Shared methods store payslips for an OLE DB database: a header row in PayslipRecords plus
    ''' earning lines in PaySlipEarnings and deduction lines in PaySlipDeductions, all linked by
    ''' PaySlipRecordId. Each method follows the same cycle: setupDB opens the connection, the SQL
    ''' text is built by string concatenation and run through the inherited MyExecuteNonQuery,
    ''' MyTableFill or MyFill helpers, and UnloadDB in Finally closes it. Failures are not thrown to
    ''' the caller; they are written into objError.Message, so an empty message after the call means
    ''' success. Add and Update methods validate first and return before any connection is opened
    ''' when validation fails. Add methods read back the new identity and store it on the ByRef
    ''' object, and callers need that PaySlipRecordId before adding earning or deduction lines.
    ''' </summary>
    Public Class PayslipManagement : Inherits DatabaseConnection
        Public Shared Sub AddPayslip(ByRef objPayslip As Data.Master.PaySlip, ByRef objError As Data.Common.ErrorObj)
            ' ValidatePayslip returns an empty string when the payslip passes, so any non-empty
            ' message both reports the problem and stops the insert.
            objError.Message = ValidatePayslip(objPayslip)
            If objError.Message <> "" Then Exit Sub
            Dim cmd As OleDbCommand
            Dim tempDt As DataTable
            Try

                setupDB()
                ' Numeric fields go through CDbl so they are written as unquoted numeric literals,
                ' and IsFreezed goes through CInt, which gives -1 for True and 0 for False.
                ' PaySlipDate and OTHours are written as quoted text, with each single quote
                ' doubled so it stays inside the literal: a value of 2'5 becomes '2''5'.
                cmd = New OleDbCommand("Insert into PayslipRecords(EmployeeId,IsFreezed, PaySlipDate, Basic, HRA, DA, Conveyance, TDS,  PF, ESIC, PT,OTHours,OTPerHour,TotalOT,AbsentDays,LWOPDays,LOPPerDay,TotalLOP,PFEmployerContribution,ESICEmployerContribution) " + _
                    "values(" & objPayslip.EmployeeId & "," & CInt(objPayslip.IsFreezed) & ",'" & Replace(objPayslip.PaySlipDate, "'", "''") & "'," & CDbl(objPayslip.Basic) & "," & CDbl(objPayslip.HRA) & "," & CDbl(objPayslip.DA) & "," & CDbl(objPayslip.Conveyance) & "," & _
                     CDbl(objPayslip.TDS) & "," & CDbl(objPayslip.PF) & "," & CDbl(objPayslip.ESIC) & "," & CDbl(objPayslip.PT) & " , '" & Replace(objPayslip.OTHours, "'", "''") & "'," & CDbl(objPayslip.OTPerHour) & "," & CDbl(objPayslip.TotalOT) & "," & CDbl(objPayslip.AbsentDays) & "," & CDbl(objPayslip.LWOPDays) & "," & CDbl(objPayslip.LOPPerDay) & "," & CDbl(objPayslip.TotalLOP) & "," & CDbl(objPayslip.PFEmployerContribution) & "," & CDbl(objPayslip.ESICEmployerContribution) & ")")

                MyExecuteNonQuery(cmd)

                ' The new record's id is taken as the highest PaySlipRecordId in the table, on the
                ' assumption that the row just inserted holds the largest id.
                cmd = New OleDbCommand("Select max(PaySlipRecordId) as PaySlipRecordId From PayslipRecords")
                tempDt = New DataTable
                MyTableFill(cmd, tempDt)
                ' The row-count check guards the assignment; if no row comes back, PaySlipRecordId
                ' on the object keeps whatever value it had before.
                If tempDt.Rows.Count > 0 Then
                    objPayslip.PaySlipRecordId = tempDt.Rows(0).Item("PaySlipRecordId")
                End If

            Catch Ex As Exception
                ' The exception is turned into a message rather than rethrown, so the caller must
                ' inspect objError.Message to know that the insert or the id lookup failed.
                objError.Message = Ex.Message
            Finally
                ' Runs on success, on validation-free failure and after the Catch, so the
                ' connection opened by setupDB is closed on every path that opened it.
                UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Rewrites every column of one existing header, matched by PaySlipRecordId, which must
        ''' already be set on the object, for example by AddPayslip or GetPayslipDetailsById.
        ''' </summary>
        Public Shared Sub UpdatePayslip(ByRef objPayslip As Data.Master.PaySlip, ByRef objError As Data.Common.ErrorObj)
            objError.Message = ValidatePayslip(objPayslip)
            If objError.Message <> "" Then Exit Sub
            Dim cmd As OleDbCommand
            Try

                setupDB()

                ' EmployeeId and IsFreezed are overwritten along with the amounts, so the caller
                ' must load the full record first or those values are replaced by whatever the
                ' object currently holds. Quoting and numeric conversion follow the same rules as
                ' the insert.
                cmd = New OleDbCommand("Update PayslipRecords Set EmployeeId=" & objPayslip.EmployeeId & ",IsFreezed=" & CInt(objPayslip.IsFreezed) & ",PaySlipDate='" & Replace(objPayslip.PaySlipDate, "'", "''") & "', Basic=" & CDbl(objPayslip.Basic) & ", HRA=" & CDbl(objPayslip.HRA) & ", DA=" & CDbl(objPayslip.DA) & ", Conveyance=" & CDbl(objPayslip.Conveyance) & ", TDS=" & _
                                         CDbl(objPayslip.TDS) & ", PF=" & CDbl(objPayslip.PF) & ", ESIC=" & CDbl(objPayslip.ESIC) & ",PT=" & CDbl(objPayslip.PT) & ", OTHours= '" & Replace(objPayslip.OTHours, "'", "''") & "', OTPerHour= " & CDbl(objPayslip.OTPerHour) & " , TotalOT= " & CDbl(objPayslip.TotalOT) & ", AbsentDays=" & CDbl(objPayslip.AbsentDays) & " , LWOPDays=" & CDbl(objPayslip.LWOPDays) & " , LOPPerDay=" & CDbl(objPayslip.LOPPerDay) & " , TotalLOP=" & CDbl(objPayslip.TotalLOP) & ", PFEmployerContribution=" & CDbl(objPayslip.PFEmployerContribution) & ", ESICEmployerContribution=" & CDbl(objPayslip.ESICEmployerContribution) & "  where PaySlipRecordId=  " & objPayslip.PaySlipRecordId)

                MyExecuteNonQuery(cmd)


            Catch Ex As Exception
                objError.Message = Ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' PaySlipRecordId is declared ByRef but is only read; the method removes the header and
        ''' then every earning and deduction line that points to it.
        ''' </summary>
        Public Shared Sub DeletePayslip(ByRef PaySlipRecordId As Integer, ByRef objError As Data.Common.ErrorObj)
            Try
                Dim cmd As OleDbCommand

                setupDB()
                ' The three deletes are separate statements with no shared transaction in this
                ' method, so an exception after the first one leaves the header removed while
                ' child lines remain, and only the message records it.
                cmd = New OleDbCommand("delete  From PayslipRecords where PaySlipRecordId= " & PaySlipRecordId & "")
                MyExecuteNonQuery(cmd)

                cmd = New OleDbCommand("delete  From PayslipEarnings where PaySlipRecordId= " & PaySlipRecordId & "")
                MyExecuteNonQuery(cmd)
                cmd = New OleDbCommand("delete  From PayslipDeductions where PaySlipRecordId= " & PaySlipRecordId & "")
                MyExecuteNonQuery(cmd)


            Catch Ex As Exception
                objError.Message = Ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Fills the ByRef payslip from the row whose PayslipRecordId matches the id already on the
        ''' object; every other field is overwritten from the database.
        ''' </summary>
        Public Shared Sub GetPayslipDetailsById(ByRef ObjPayslip As Data.Master.PaySlip, ByRef objError As Data.Common.ErrorObj)
            Try

                setupDB()
                Dim cmd As OleDbCommand
                cmd = New OleDbCommand()
                ' vw_Payslip supplies a query text that is wrapped as a derived table aliased a,
                ' so it can be filtered by id here and by company and status in the list method.
                cmd.CommandText = "select * from ( " & vw_Payslip & " )  a where PayslipRecordId= " & ObjPayslip.PaySlipRecordId
                Dim tempDT As New DataTable()
                MyTableFill(cmd, tempDT)
                ' When no row matches, the object is left as it was and no error message is set,
                ' so the caller cannot tell a missing id from a successful read by the message
                ' alone.
                If tempDT.Rows.Count > 0 Then

                    ' The display form joins code and name with a colon: code 100 and name X give
                    ' 100:X.
                    ObjPayslip.Employee = CStr(tempDT.Rows(0).Item("EmployeeCode")) & ":" & CStr(tempDT.Rows(0).Item("EmployeeName"))
                    ObjPayslip.EmployeeId = tempDT.Rows(0).Item("EmployeeId")
                    ObjPayslip.Basic = CDbl(tempDT.Rows(0).Item("Basic"))
                    ObjPayslip.HRA = CDbl(tempDT.Rows(0).Item("HRA"))
                    ObjPayslip.DA = CDbl(tempDT.Rows(0).Item("DA"))
                    ObjPayslip.Conveyance = CDbl(tempDT.Rows(0).Item("Conveyance"))
                    ' CDate parses the stored value; a value that cannot be read as a date raises
                    ' an exception that ends up in objError.Message, leaving fields after this
                    ' point unfilled.
                    ObjPayslip.PaySlipDate = CDate(tempDT.Rows(0).Item("PaySlipDate"))

                    ObjPayslip.ESIC = CDbl(tempDT.Rows(0).Item("ESIC"))
                    ObjPayslip.TDS = CDbl(tempDT.Rows(0).Item("TDS"))
                    ObjPayslip.PF = CDbl(tempDT.Rows(0).Item("PF"))
                    ObjPayslip.PT = CDbl(tempDT.Rows(0).Item("PT"))
                    ObjPayslip.OTHours = tempDT.Rows(0).Item("OTHours")
                    ObjPayslip.OTPerHour = CDbl(tempDT.Rows(0).Item("OTPerHour"))
                    ObjPayslip.TotalOT = CDbl(tempDT.Rows(0).Item("TotalOT"))
                    ObjPayslip.LWOPDays = CDbl(tempDT.Rows(0).Item("LWOPDays"))
                    ObjPayslip.AbsentDays = CDbl(tempDT.Rows(0).Item("AbsentDays"))
                    ObjPayslip.LOPPerDay = CDbl(tempDT.Rows(0).Item("LOPPerDay"))
                    ObjPayslip.TotalLOP = CDbl(tempDT.Rows(0).Item("TotalLOP"))
                    ObjPayslip.IsFreezed = tempDT.Rows(0).Item("IsFreezed")
                    ObjPayslip.PFEmployerContribution = CDbl(tempDT.Rows(0).Item("PFEmployerContribution"))
                    ObjPayslip.ESICEmployerContribution = CDbl(tempDT.Rows(0).Item("ESICEmployerContribution"))

                End If

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Returns the matching payslips as a DataView through the ByRef parameter; on failure
        ''' ObjDataview keeps its previous value and only the message changes.
        ''' </summary>
        Public Shared Sub GetPayslipListwithFilterExpression(ByRef ObjDataview As DataView, ByVal FilterExpression As String, ByVal ObjCompanyIdList As String, ByRef objError As Data.Common.ErrorObj)
            Dim ds As DataSet
            Dim cmd As OleDbCommand

            Try
                setupDB()
                cmd = New OleDb.OleDbCommand()
                ' ObjCompanyIdList and FilterExpression are pasted into the SQL as they are, so
                ' the caller must pass valid SQL fragments: a list of 1,2 gives CompanyId In(1,2).
                ' FilterExpression cannot be empty, because the text would then read "and  and"; a
                ' caller wanting no filter must pass a condition that is always true, such as 1=1.
                ' Only rows with RecordStatus=1 are returned, ordered by StringCode and then
                ' NumericCode.
                cmd.CommandText = "select * from  ( " & vw_Payslip & " )  a where CompanyId In(" & ObjCompanyIdList & ")and " & FilterExpression & " and RecordStatus=1  order by StringCode,NumericCode"
                ds = New DataSet
                MyFill(cmd, ds)
                ' The view is the default view of the first table filled by MyFill.
                ObjDataview = ds.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Checks run in a fixed order and the first failure wins, so the caller sees one message
        ''' at a time. Basic and AbsentDays are required and must be numeric, while HRA, DA and
        ''' Conveyance may be left blank.
        ''' </summary>
        Public Shared Function ValidatePayslip(ByVal objPayslip As Data.Master.PaySlip) As String


            ' Comparing with Nothing tests for the type's default value, so an EmployeeId of 0, or
            ' an empty string if the property is text, counts as no employee selected.
            If objPayslip.EmployeeId = Nothing Then
                ValidatePayslip = "Please Select Employee."
                Exit Function
            End If

            ' The blank check comes before the numeric check so an empty Basic gets the "please
            ' enter" message instead of the "numeric only" one.
            If objPayslip.Basic = "" Then
                ValidatePayslip = "Please enter employee basic salary."
                Exit Function
            End If
            If Not CommonFunctions.ValidateNumeric(objPayslip.Basic) Then
                ValidatePayslip = "Basic salary should be Numeric only."
                Exit Function
            End If
            If objPayslip.AbsentDays = "" Then
                ValidatePayslip = "Please enter Absent Days."
                Exit Function
            End If
            If Not CommonFunctions.ValidateNumeric(objPayslip.AbsentDays) Then
                ValidatePayslip = "AbsentDays  should be Numeric only."
                Exit Function
            End If
            ' And evaluates both sides, and the branches cover three cases: 12a is rejected, an
            ' empty value becomes 0, and 1500 is kept unchanged. Setting blanks to 0 lets the
            ' later CDbl calls in the insert and update succeed.
            If Not CommonFunctions.ValidateNumeric(objPayslip.HRA) And objPayslip.HRA <> "" Then
                ValidatePayslip = "HRA should be Numeric only."
                Exit Function
            ElseIf objPayslip.HRA = "" Then

                objPayslip.HRA = 0
            End If

            If Not CommonFunctions.ValidateNumeric(objPayslip.DA) And objPayslip.DA <> "" Then
                ValidatePayslip = "DA should be Numeric only."
                Exit Function
            ElseIf objPayslip.DA = "" Then

                objPayslip.DA = 0
            End If


            If Not CommonFunctions.ValidateNumeric(objPayslip.Conveyance) And objPayslip.Conveyance <> "" Then
                ValidatePayslip = "Conveyance should be Numeric only."
                Exit Function
            ElseIf objPayslip.Conveyance = "" Then

                objPayslip.Conveyance = 0

            End If
            ' Early exits return the message assigned to the function name; reaching this line
            ' means every check passed.
            Return ""

        End Function


        ''' <summary>
        ''' Adds one deduction line under the payslip identified by
        ''' objDeductableDetails.PaySlipRecordId, following the same validate, insert and read-back
        ''' pattern as AddPayslip.
        ''' </summary>
        Public Shared Sub AddPaySlipDeductable(ByRef objDeductableDetails As Data.Master.DeductableDetails, ByRef objError As Data.Common.ErrorObj)
            objError.Message = ValidatePaySlipDeductionDetails(objDeductableDetails)
            If objError.Message <> "" Then Exit Sub
            Dim cmd As OleDbCommand
            Dim tempDT As DataTable
            Try


                setupDB()
                ' CType(IsTaxable, Integer) stores -1 for True and 0 for False, and DeductionType
                ' and Remarks have their single quotes doubled before being quoted.
                cmd = New OleDbCommand("Insert into PaySlipDeductions( PaySlipRecordId, DeductionType, Amount, Remarks,IsTaxable ) " + _
                        "values(" & objDeductableDetails.PaySlipRecordId & ",'" & Replace(objDeductableDetails.DeductionType, "'", "''") & "'," & CDbl(objDeductableDetails.Amount) & ",'" & Replace(objDeductableDetails.Remarks, "'", "''") & "'," & CType(objDeductableDetails.IsTaxable, Integer) & ")")


                MyExecuteNonQuery(cmd)

                ' The new line's id is taken as the highest PaySlipDeductionId in the table, on
                ' the same assumption as the payslip insert.
                cmd = New OleDbCommand("Select max(PaySlipDeductionId) as PaySlipDeductionId From PaySlipDeductions")
                tempDT = New DataTable
                MyTableFill(cmd, tempDT)
                If tempDT.Rows.Count > 0 Then
                    objDeductableDetails.PaySlipDeductionId = tempDT.Rows(0).Item("PaySlipDeductionId")
                End If

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Matches on PaySlipDeductionId and also rewrites PaySlipRecordId, so changing that value
        ''' on the object moves the line to a different payslip.
        ''' </summary>
        Public Shared Sub UpdatePaySlipDeductable(ByRef objDeductableDetails As Data.Master.DeductableDetails, ByRef objError As Data.Common.ErrorObj)
            objError.Message = ValidatePaySlipDeductionDetails(objDeductableDetails)
            If objError.Message <> "" Then Exit Sub
            Dim cmd As OleDbCommand
            Try


                setupDB()

                cmd = New OleDbCommand("Update PaySlipDeductions Set PaySlipRecordId=" & objDeductableDetails.PaySlipRecordId & ",DeductionType='" & Replace(objDeductableDetails.DeductionType, "'", "''") & "', Amount=" & CDbl(objDeductableDetails.Amount) & ",Remarks='" & Replace(objDeductableDetails.Remarks, "'", "''") & "' ,IsTaxable=" & CType(objDeductableDetails.IsTaxable, Integer) & " where PaySlipDeductionId=  " & objDeductableDetails.PaySlipDeductionId)

                MyExecuteNonQuery(cmd)

            Catch Ex As Exception
                objError.Message = Ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Removes a single deduction line by its own id; the header and other lines are untouched.
        ''' </summary>
        Public Shared Sub DeletePaySlipDeductable(ByRef PaySlipDeductionId As Integer, ByRef objError As Data.Common.ErrorObj)
            Try
                Dim cmd As OleDbCommand
                setupDB()

                cmd = New OleDbCommand("delete  From PaySlipDeductions where PaySlipDeductionId= " & PaySlipDeductionId & "")

                MyExecuteNonQuery(cmd)

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub


        ''' <summary>
        ''' Removes every deduction line of one payslip while leaving the header in place, for
        ''' example before the lines are written again.
        ''' </summary>
        Public Shared Sub DeletePaySlipDeductableByPaySlipRecordId(ByVal PaySlipRecordId As Integer, ByRef objError As Data.Common.ErrorObj)
            Try
                Dim cmd As OleDbCommand
                setupDB()
                cmd = New OleDbCommand("delete  From PaySlipDeductions where PayslipRecordId= " & PaySlipRecordId & "")

                MyExecuteNonQuery(cmd)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Counterpart for earnings: clears all earning lines of one payslip but keeps the header.
        ''' </summary>
        Public Shared Sub DeletePaySlipEarningByPaySlipRecordId(ByVal PaySlipRecordId As Integer, ByRef objError As Data.Common.ErrorObj)
            Try
                Dim cmd As OleDbCommand
                setupDB()
                cmd = New OleDbCommand("delete  From PaySlipEarnings where PayslipRecordId= " & PaySlipRecordId & "")
                MyExecuteNonQuery(cmd)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Loads one deduction line by the PaySlipDeductionId already on the object; if no row
        ''' matches, the object is left unchanged and no error is set.
        ''' </summary>
        Public Shared Sub GetPayslipDeductableDetailsById(ByRef objDeductableDetails As Data.Master.DeductableDetails, ByRef objError As Data.Common.ErrorObj)
            Try


                setupDB()
                Dim cmd As OleDbCommand

                cmd = New OleDbCommand()
                cmd.CommandText = "select * from PaySlipDeductions where PaySlipDeductionId= " & objDeductableDetails.PaySlipDeductionId


                Dim tempDT As New DataTable()

                MyTableFill(cmd, tempDT)
                If tempDT.Rows.Count > 0 Then
                    objDeductableDetails.PaySlipRecordId = tempDT.Rows(0).Item("PaySlipRecordId")
                    objDeductableDetails.DeductionType = tempDT.Rows(0).Item("DeductionType")
                    objDeductableDetails.Amount = CDbl(tempDT.Rows(0).Item("Amount"))
                    objDeductableDetails.Remarks = tempDT.Rows(0).Item("Remarks")
                    ' IsTaxable is assigned from the stored integer; -1 and 0 convert to True and
                    ' False if the property is Boolean.
                    objDeductableDetails.IsTaxable = tempDT.Rows(0).Item("IsTaxable")
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Adds one earning line under objEarningsDetails.PaySlipRecordId and writes the new
        ''' PaySlipEarningId back to the object.
        ''' </summary>
        Public Shared Sub AddPaySlipEarning(ByRef objEarningsDetails As Data.Master.EarningDetails, ByRef objError As Data.Common.ErrorObj)
            objError.Message = ValidatePaySlipEarningDetails(objEarningsDetails)
            If objError.Message <> "" Then Exit Sub
            Dim cmd As OleDbCommand
            Dim tempDT As DataTable
            Try


                setupDB()
                ' CInt(IsTaxable) writes -1 or 0, and EarningType and Remarks are quoted with
                ' single quotes doubled.
                cmd = New OleDbCommand("Insert into PaySlipEarnings( PaySlipRecordId, EarningType, Amount,Remarks,IsTaxable ) " + _
                        "values(" & objEarningsDetails.PaySlipRecordId & ",'" & Replace(objEarningsDetails.EarningType, "'", "''") & "'," & CDbl(objEarningsDetails.Amount) & ",'" & Replace(objEarningsDetails.Remarks, "'", "''") & "'," & CInt(objEarningsDetails.IsTaxable) & ")")

                MyExecuteNonQuery(cmd)

                cmd = New OleDbCommand("Select max(PaySlipEarningId) as PaySlipEarningId From PaySlipEarnings")
                tempDT = New DataTable
                MyTableFill(cmd, tempDT)
                If tempDT.Rows.Count > 0 Then
                    objEarningsDetails.PaySlipEarningId = tempDT.Rows(0).Item("PaySlipEarningId")
                End If

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Rewrites every field of one earning line matched by PaySlipEarningId, including the
        ''' parent PaySlipRecordId.
        ''' </summary>
        Public Shared Sub UpdatePaySlipEarnings(ByRef objEarningsDetails As Data.Master.EarningDetails, ByRef objError As Data.Common.ErrorObj)
            objError.Message = ValidatePaySlipEarningDetails(objEarningsDetails)
            If objError.Message <> "" Then Exit Sub
            Dim cmd As OleDbCommand
            Try


                setupDB()

                cmd = New OleDbCommand("Update PaySlipEarnings Set PaySlipRecordId=" & objEarningsDetails.PaySlipRecordId & ",EarningType='" & Replace(objEarningsDetails.EarningType, "'", "''") & "', Amount=" & CDbl(objEarningsDetails.Amount) & ",Remarks='" & Replace(objEarningsDetails.Remarks, "'", "''") & "' ,IsTaxable=" & CInt(objEarningsDetails.IsTaxable) & " where PaySlipEarningId=  " & objEarningsDetails.PaySlipEarningId)

                MyExecuteNonQuery(cmd)

            Catch Ex As Exception
                objError.Message = Ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' PaySlipEarningId is ByRef but only read; exactly the earning line with that id is
        ''' removed.
        ''' </summary>
        Public Shared Sub DeletePaySlipEarning(ByRef PaySlipEarningId As Integer, ByRef objError As Data.Common.ErrorObj)
            Try
                Dim cmd As OleDbCommand
                setupDB()

                cmd = New OleDbCommand("delete  From PaySlipEarnings where PaySlipEarningId= " & PaySlipEarningId & "")

                MyExecuteNonQuery(cmd)

            Catch Ex As Exception
                objError.Message = Ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Unlike the deduction reader, this one also copies the id back from the row, and CBool
        ''' turns the stored -1 or 0 into True or False.
        ''' </summary>
        Public Shared Sub GetPaySlipEarningDetailsById(ByRef objEarningDetails As Data.Master.EarningDetails, ByRef objError As Data.Common.ErrorObj)
            Try


                setupDB()
                Dim cmd As OleDbCommand

                cmd = New OleDbCommand()
                cmd.CommandText = "select * from PaySlipEarnings where PaySlipEarningId= " & objEarningDetails.PaySlipEarningId


                Dim tempDT As New DataTable()

                MyTableFill(cmd, tempDT)
                If tempDT.Rows.Count > 0 Then
                    objEarningDetails.PaySlipRecordId = tempDT.Rows(0).Item("PaySlipRecordId")
                    objEarningDetails.PaySlipEarningId = tempDT.Rows(0).Item("PaySlipEarningId")
                    objEarningDetails.EarningType = tempDT.Rows(0).Item("EarningType")
                    objEarningDetails.Amount = CDbl(tempDT.Rows(0).Item("Amount"))
                    objEarningDetails.Remarks = tempDT.Rows(0).Item("Remarks")
                    objEarningDetails.IsTaxable = CBool(tempDT.Rows(0).Item("IsTaxable"))
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Checks the type first, then that the amount is present, then that it is numeric, so a
        ''' blank amount gets the "please enter" message rather than the numeric one.
        ''' </summary>
        Private Shared Function ValidatePaySlipEarningDetails(ByRef objEarningDetails As Data.Master.EarningDetails) As String

            If objEarningDetails.EarningType = "" Then
                ValidatePaySlipEarningDetails = "Please enter Earning Type."
                Exit Function
            End If
            If objEarningDetails.Amount = "" Then
                ValidatePaySlipEarningDetails = "Please enter Earning Amount."
                Exit Function
            End If
            If Not CommonFunctions.ValidateNumeric(objEarningDetails.Amount) Then
                ValidatePaySlipEarningDetails = "Earning Amount should be Numeric only."
                Exit Function
            End If
            Return ""
        End Function
        ''' <summary>
        ''' Same three checks in the same order as the earning validator, applied to a deduction
        ''' line.
        ''' </summary>
        Private Shared Function ValidatePaySlipDeductionDetails(ByRef objDeductableDetails As Data.Master.DeductableDetails) As String

            If objDeductableDetails.DeductionType = "" Then
                ValidatePaySlipDeductionDetails = "Please enter Deductable Type."
                Exit Function
            End If
            If objDeductableDetails.Amount = "" Then
                ValidatePaySlipDeductionDetails = "Please enter Deductable Amount."
                Exit Function
            End If
            If Not CommonFunctions.ValidateNumeric(objDeductableDetails.Amount) Then
                ValidatePaySlipDeductionDetails = "Deductable Amount should be Numeric only."
                Exit Function
            End If
            Return ""
        End Function


        ''' <summary>
        ''' Returns all columns of every earning line for one payslip, in whatever order the
        ''' database returns them, since the query has no ORDER BY.
        ''' </summary>
        Public Shared Sub GetPaySlipEarningListByPaySlipId(ByRef ObjDataview As DataView, ByVal PaySlipRecordId As Integer, ByRef objError As Data.Common.ErrorObj)
            Dim ds As DataSet
            Dim cmd As OleDbCommand

            Try
                setupDB()
                cmd = New OleDb.OleDbCommand()
                cmd.CommandText = "select * from  PaySlipEarnings where PaySlipRecordId=" & PaySlipRecordId


                ds = New DataSet
                MyFill(cmd, ds)
                ObjDataview = ds.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Deduction counterpart of the earning list; an id with no lines gives an empty view
        ''' rather than an error.
        ''' </summary>
        Public Shared Sub GetPaySlipDeductableListByPaySlipId(ByRef ObjDataview As DataView, ByVal PaySlipRecordId As Integer, ByRef objError As Data.Common.ErrorObj)
            Dim ds As DataSet
            Dim cmd As OleDbCommand

            Try
                setupDB()
                cmd = New OleDb.OleDbCommand()
                cmd.CommandText = "select * from  PaySlipDeductions where PaySlipRecordId=" & PaySlipRecordId


                ds = New DataSet
                MyFill(cmd, ds)
                ObjDataview = ds.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Sets or clears IsFreezed on several payslips in one statement. PaySlipRecordIdList is
        ''' inserted as it is, so 3,7,9 gives in (3,7,9), and the caller must pass at least one id
        ''' or the in list is left empty.
        ''' </summary>
        Public Shared Sub UpdatePayslipStatus(ByVal IsFreezed As Boolean, ByVal PaySlipRecordIdList As String, ByRef objError As Data.Common.ErrorObj)
            Try
                Dim cmd As OleDbCommand
                setupDB()
                cmd = New OleDbCommand("Update PayslipRecords set IsFreezed=" & CInt(IsFreezed) & "  where PaySlipRecordId in (" & PaySlipRecordIdList & ")")

                MyExecuteNonQuery(cmd)

            Catch Ex As Exception
                objError.Message = Ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub

    End Class
End Namespace
