Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.DataBase.DatabaseConnection
Imports eTimeTrackLiteLibrary.Data

Namespace Manage
''' <summary>
''' Shared data-access methods. Each one opens with setupDB and calls UnloadDB(False) in Finally, so
''' the call runs on success and on failure. Failures are reported through objError.Message, not by
''' throwing.
''' </summary>
Public Class PayrollFormulaManagement
    Inherits DatabaseConnection
    ''' <summary>
    ''' '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' Function Name:  AddPayrollFormula
    ''' Parameters: Data.Master.PayrollFormula,ErrorObj
    ''' Returns: Void
    ''' Description: For Adding Payroll 
    ''' <Date>9-May-2011</Date>
    ''' '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' </summary>
    ''' <param name="objPayrollFormula"></param>
    ''' <param name="objError"></param>
    ''' <remarks></remarks>
    Public Shared Sub AddPayrollFormula(ByRef objPayrollFormula As eTimeTrackLiteLibrary.Data.Master.PayrollFormula, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Dim objCommand As OleDbCommand
        ' Add does nothing when objError already carries a message. Update, delete and list do not
        ' check this. Under VB string comparison a Nothing message counts as empty.
        If objError.Message <> "" Then Exit Sub
        Try
            setupDB()
            objCommand = New OleDbCommand("Insert into PayrollFormulas(FormulaName,FormulaValue) values(?,?)")
            ' OleDb binds ? placeholders by position and ignores parameter names, so the
            ' AddWithValue order must match the placeholder order.
            objCommand.Parameters.AddWithValue("@FormulaName", Trim(objPayrollFormula.FormulaName))
            objCommand.Parameters.AddWithValue("@FormulaValue", Trim(objPayrollFormula.FormulaValue))
            MyExecuteNonQuery(objCommand)
        Catch ex As Exception
            ' The Catch replaces any earlier message rather than appending to it.
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' Function Name:  UpdatePayrollFormula
    ''' Parameters: ByRef objPayrollFormula As eTimeTrackLiteLibrary.Data.Master.PayrollFormula, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj
    ''' Returns: Void
    ''' Description: For Updating Payroll 
    ''' <Date>9-May-2011</Date>
    ''' '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' </summary>
    ''' <param name="objPayrollFormula"></param>
    ''' <param name="objError"></param>
    ''' <remarks></remarks>
    Public Shared Sub UpdatePayrollFormula(ByRef objPayrollFormula As eTimeTrackLiteLibrary.Data.Master.PayrollFormula, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Dim objCommand As OleDbCommand

        Try
            setupDB()
            objCommand = New OleDbCommand("Update PayrollFormulas set FormulaName=?,FormulaValue=? where FormulaName=?")
            objCommand.Parameters.AddWithValue("@NewFormulaName", Trim(objPayrollFormula.FormulaName))
            objCommand.Parameters.AddWithValue("@FormulaValue", Trim(objPayrollFormula.FormulaValue))
            ' The third placeholder is the WHERE value. A Nothing name is passed as an empty
            ' string.
            objCommand.Parameters.AddWithValue("@FormulaName", If(objPayrollFormula.FormulaName, ""))
            MyExecuteNonQuery(objCommand)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' Function Name:  DeletePayrollFormula
    ''' Parameters: ByRef FormulaName As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj
    ''' Returns: Void
    ''' Description: For Deleting Payroll 
    ''' <Date>9-May-2011</Date>
    ''' '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' </summary>
    ''' <param name="FormulaName"></param>
    ''' <param name="objError"></param>
    ''' <remarks></remarks>
    Public Shared Sub DeletePayrollFormula(ByRef FormulaName As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Dim objCommand As OleDbCommand
        Try
            setupDB()
            objCommand = New OleDbCommand("Delete From PayrollFormulas  where FormulaName= ?")
            objCommand.Parameters.AddWithValue("@FormulaName", Trim(FormulaName))
            MyExecuteNonQuery(objCommand)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' Function Name:  GetPayrollFormulaList
    ''' Parameters: ByRef ObjDataview As System.Data.DataView, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj
    ''' Returns: Void
    ''' Description: For Getting List Of Payroll 
    ''' <Date>9-May-2011</Date>
    ''' '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' </summary>
    ''' <param name="ObjDataview"></param>
    ''' <param name="objError"></param>
    ''' <remarks></remarks>
    Public Shared Sub GetPayrollFormulaList(ByRef ObjDataview As System.Data.DataView, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)

        Try
            setupDB()
            Dim objCommand As New OleDbCommand
            Dim objDataset As DataSet
            objCommand.CommandText = "select * from PayrollFormulas "

            objDataset = New DataSet
            MyFill(objCommand, objDataset)
            ' Only the first table of the result is returned. On any failure ObjDataview keeps the
            ' value it came in with.
            ObjDataview = objDataset.Tables(0).DefaultView

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub

#Region "Basic formula"



#End Region

#Region "MathBox Expression Parser"
    ' Evaluator of math expressions, with support for variables and constants.
    ' Description: 
    '     A Math-Expressions evaluator. The class parses and evaluates string-encoded mathematical expressions.
    ' The class works also with variables and constants. The evaluator supports the following operators:
    '  ^ (highest precedence, elevation to power) 
    '  * (multiplication) 
    '  / (division, same precedence as *) 
    '  \ (lower than * and /, integer division of the rounded operands) 
    '  % (lower than \, modulus or remainder) 
    '  + (lowest precedence, addition); 
    '  - (lowest precedence, subtraction); 
    ' 
    ' Spaces are ignored in the expression. 
    ' () - indicates multiple actions priority 
    '      Actions within parentheses will be evaluated first. 
    ' {} and [] - used for clarity only (the parser treat them as parentheses) 
    ' Prefix operators: 
    ' - sets reverse sign to the variable or the next open parenthesis '-(...)' 
    ' + added for clarity, does nothing 
    ' Functions: 
    '  sqrt(expression) - square root 
    '  sin(expression) - sin 
    '  cos(expression) - cosine 
    '  tan(expression) - tan 
    '  !(expression) - factorial (4!=1*2*3*4=24;3!=1*2*3=6;2!=1*2=2;1!=1) 
    ' 
    ' Variables are looked up by name in the primitives table passed to the evaluator.
    ' Every result is rounded to 2 decimals.
    ' 
    ''' <summary>
    ''' Evaluates an expression and returns the result.
    ''' '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' Function Name:  EvaluateExpression
    ''' Parameters: expression As String, m_Primatives As System.Collections.Hashtable, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj
    ''' Returns: double
    ''' Description: Math expression encoded in a string. Spaces are ignored.
    ''' <returns>Expression's result as double.</returns>
    ''' <Date>9-May-2011</Date>
    ''' '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' </summary>
    ''' <param name="expression">The expression to evaluate.</param>
    ''' <param name="m_Primatives"></param>
    ''' <param name="objError"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function EvaluateExpression(expression As String, m_Primatives As System.Collections.Hashtable, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj) As Double
        ' Recursive evaluator. It splits at the lowest-precedence operator outside all brackets
        ' and evaluates each side the same way. With no such operator, it handles brackets, a
        ' leading sign, a function call, a variable or a number, in that order. The left side is
        ' always evaluated before the right, so messages collect in that order.
        Dim tokenPos As Integer
        Dim retVal As Double
        Dim openParens As Integer, openBraces As Integer, openBrackets As Integer
        Dim lowestPrecedence As Precedence
        Dim token As String

        ' Remove spaces
        Dim expr As String
        expr = expression.Replace(" ", "")

        ' Quick exit if the string is empty
        Dim exprLen As Integer = Len(expr)
        ' An empty string counts as zero, which also covers a missing operand. Example: 5+
        ' evaluates as 5+0, and a lone - gives -0, with no message added.
        If exprLen = 0 Then
            Return 0.0
        End If

        ' First pass to find the binary operator with lowest precedence
        Dim prevWasOperator As Boolean = True
        ' None has the largest value, so any operator found lowers it, and a value below None
        ' afterwards means a split point exists.
        lowestPrecedence = Precedence.None


        For i As Integer = 0 To exprLen - 1
            token = expr.Substring(i, 1)
            Dim isOperator As Boolean = False

            If token = " " Then
                ' Ignore spaces.
            ElseIf token = "(" Then
                openParens += 1
                isOperator = True
            ElseIf token = ")" Then
                openParens -= 1
                isOperator = False
            ElseIf token = "{" Then
                openBraces += 1
                isOperator = True
            ElseIf token = "}" Then
                openBraces -= 1
                isOperator = False
            ElseIf token = "[" Then
                openBrackets += 1
                isOperator = True
            ElseIf token = "]" Then
                openBrackets -= 1
                isOperator = False
            ElseIf openParens = 0 And openBraces = 0 And openBrackets = 0 AndAlso
                    (token = "^" Or token = "*" Or token = "/" Or token = "\" Or token = "%" Or token = "+" Or token = "-") Then
                ' This token is an operator.  Is it any lower-precedence then what we've encountered so far?
                isOperator = True

                Select Case token
                    ' The caret ignores prevWasOperator, so a leading sign binds tighter than
                    ' power. Example: -2^2 splits at the caret with left side -2 and gives 4.
                    Case "^"
                        ' Using >= lets a later operator of the same level replace an earlier one,
                        ' so the split falls at the rightmost one and each level groups left to
                        ' right. Example: 8-3-2 splits at the second minus, giving (8-3)-2 = 3,
                        ' and 2^3^2 gives (2^3)^2 = 64.
                        If lowestPrecedence >= Precedence.Power Then
                            lowestPrecedence = Precedence.Power
                            tokenPos = i
                        End If
                        Exit Select
                    Case "*", "/"
                        ' Slash is ranked as Times, so star and slash share one level and the
                        ' rightmost of them is the split point.
                        If lowestPrecedence >= Precedence.Times Then
                            lowestPrecedence = Precedence.Times
                            tokenPos = i
                        End If
                        Exit Select
                    Case "\"
                        If lowestPrecedence >= Precedence.IntDiv Then
                            lowestPrecedence = Precedence.IntDiv
                            tokenPos = i
                        End If
                        Exit Select
                    Case "%"
                        If lowestPrecedence >= Precedence.Modulus Then
                            lowestPrecedence = Precedence.Modulus
                            tokenPos = i
                        End If
                        Exit Select
                    Case "+", "-"
                        ' A plus or minus at the start, or right after another operator or an
                        ' opening bracket, is a sign, not a split point. Example: 2*-3 splits only
                        ' at the star and gives -6, and 2--3 gives 2-(-3) = 5.
                        If (Not prevWasOperator) And lowestPrecedence >= Precedence.Plus Then
                            lowestPrecedence = Precedence.Plus
                            tokenPos = i
                        End If
                        Exit Select
                    Case Else
                        Exit Select
                End Select
            End If

            If openParens < 0 Then
                objError.Message &= vbCrLf & "Too many close parentheses ) in '" & expression.Replace("B", "Basic").Replace("H", "HRA").Replace("D", "DA").Replace("C", "Conveyance") & "'"
                Return 0
            End If
            If openBraces < 0 Then
                objError.Message &= vbCrLf & "Too many close parentheses } in '" & expression.Replace("B", "Basic").Replace("H", "HRA").Replace("D", "DA").Replace("C", "Conveyance") & "'"
                Return 0
            End If
            If openBrackets < 0 Then
                objError.Message &= vbCrLf & "Too many close parentheses ] in '" & expression.Replace("B", "Basic").Replace("H", "HRA").Replace("D", "DA").Replace("C", "Conveyance") & "'"
                Return 0
            End If
            prevWasOperator = isOperator
        Next

        ' Check for unbalanced parenthese
        If openParens <> 0 Then
            ' Errors are appended to objError.Message after a line break and 0 is returned, so one
            ' evaluation can collect several messages. Callers must check the message, not the
            ' result.
            objError.Message &= vbCrLf & "Missing close parenthesis "")""in '" & expression.Replace("B", "Basic").Replace("H", "HRA").Replace("D", "DA").Replace("C", "Conveyance") & "'"
            Return 0
        End If
        If openBraces <> 0 Then
            objError.Message &= vbCrLf & "Missing close parenthesis in ""}""'" & expression.Replace("B", "Basic").Replace("H", "HRA").Replace("D", "DA").Replace("C", "Conveyance") & "'"
            Return 0
        End If
        If openBrackets <> 0 Then
            objError.Message &= vbCrLf & "Missing close parenthesis in ""]""'" & expression.Replace("B", "Basic").Replace("H", "HRA").Replace("D", "DA").Replace("C", "Conveyance") & "'"
            Return 0
        End If

        ' Was an operator found?  If so evaluate the operation
        If lowestPrecedence < Precedence.None Then
            ' Split the expression into left and right at the operator's token pos.
            Dim leftStr As String = expr.Substring(0, tokenPos)
            ' Every partial result is rounded to two decimals before it is used again, so rounding
            ' compounds. Example: 1/3*3 splits at the star, 1/3 becomes 0.33 and the result is
            ' 0.99, not 1.
            Dim rightStr As String = expr.Substring(tokenPos + 1)

            ' Evaluate both sides and apply the operator.
            Select Case expr.Substring(tokenPos, 1)
                Case "^"
                    retVal = Math.Pow(EvaluateExpression(leftStr, m_Primatives, objError), EvaluateExpression(rightStr, m_Primatives, objError))
                    Return (Math.Round(retVal, 2))
                    Exit Select
                Case "*"
                    retVal = EvaluateExpression(leftStr, m_Primatives, objError) * EvaluateExpression(rightStr, m_Primatives, objError)
                    Return (Math.Round(retVal, 2))
                    Exit Select
                Case "/"
                    ' Double division by zero does not throw. It yields infinity or NaN, which
                    ' rounding leaves unchanged.
                    retVal = EvaluateExpression(leftStr, m_Primatives, objError) / EvaluateExpression(rightStr, m_Primatives, objError)
                    Return (Math.Round(retVal, 2))
                    Exit Select
                Case "\"
                    ' Both sides become whole numbers through CLng, which rounds half to even,
                    ' before dividing. Example: 7.5\2 becomes 8\2 = 4. A right side that rounds to
                    ' zero throws DivideByZeroException, which is not caught here.
                    Return Convert.ToDouble(Math.Round(CLng(EvaluateExpression(leftStr, m_Primatives, objError)) \ CLng(EvaluateExpression(rightStr, m_Primatives, objError)), 2))
                    Exit Select
                Case "%"
                    ' Mod works on the doubles and keeps the sign of the left side. Example: 7.5%2
                    ' = 1.5 and -7%3 = -1.
                    retVal = EvaluateExpression(leftStr, m_Primatives, objError) Mod EvaluateExpression(rightStr, m_Primatives, objError)
                    Return (Math.Round(retVal, 2))
                    Exit Select
                Case "+"
                    retVal = EvaluateExpression(leftStr, m_Primatives, objError) + EvaluateExpression(rightStr, m_Primatives, objError)
                    Return (Math.Round(retVal, 2))
                    Exit Select
                Case "-"
                    retVal = EvaluateExpression(leftStr, m_Primatives, objError) - EvaluateExpression(rightStr, m_Primatives, objError)
                    Return (Math.Round(retVal, 2))
                    Exit Select
            End Select
        End If

        ' No Operator was found.  Is there a (...) expression?
        If expr.StartsWith("(") And expr.EndsWith(")") Then
            retVal = EvaluateExpression(expr.Substring(1, exprLen - 2), m_Primatives, objError)
            Return (Math.Round(retVal, 2))
        ElseIf expr.StartsWith("{") And expr.EndsWith("}") Then
            retVal = EvaluateExpression(expr.Substring(1, exprLen - 2), m_Primatives, objError)
            Return (Math.Round(retVal, 2))
        ElseIf expr.StartsWith("[") And expr.EndsWith("]") Then
            retVal = EvaluateExpression(expr.Substring(1, exprLen - 2), m_Primatives, objError)
            Return (Math.Round(retVal, 2))
        ElseIf expr.StartsWith("-") Then
            ' Is there a leading unary minus?
            retVal = EvaluateExpression(expr.Substring(1), m_Primatives, objError)
            ' No binary operator sits at depth zero here, so the sign applies to the whole rest of
            ' the text.
            Return -(Math.Round(retVal, 2))
        ElseIf expr.StartsWith("+") Then
            ' Leading unary plus (does nothing but added for clarity).
            retVal = EvaluateExpression(expr.Substring(1), m_Primatives, objError)
            Return (Math.Round(retVal, 2))
        ElseIf exprLen > 3 And expr.EndsWith(")") Then
            ' The expression must be a function call?
            Dim argPos As Integer = expr.IndexOf("(")
            If argPos > 0 Then
                Dim funcName As String = expr.Substring(0, argPos)
                ' The argument is everything between the first opening bracket and the final
                ' character. An unknown name falls through to the lookup below.
                Dim funcArg As String = expr.Substring(argPos + 1, exprLen - argPos - 2)

                ' Function names are matched case-insensitively.
                Select Case funcName.ToLower()
                    Case "sin"
                        retVal = Math.Sin(EvaluateExpression(funcArg, m_Primatives, objError))
                        Return (Math.Round(retVal, 2))
                        Exit Select
                    Case "cos"
                        retVal = Math.Cos(EvaluateExpression(funcArg, m_Primatives, objError))
                        Return (Math.Round(retVal, 2))
                        Exit Select
                    Case "tan"
                        retVal = Math.Tan(EvaluateExpression(funcArg, m_Primatives, objError))
                        Return (Math.Round(retVal, 2))
                        Exit Select
                    Case "sqrt"
                        retVal = Math.Sqrt(EvaluateExpression(funcArg, m_Primatives, objError))
                        Return (Math.Round(retVal, 2))
                        Exit Select
                    Case "!"
                        ' Factorial throws for a non-integer argument, and that exception is not
                        ' caught here, so it reaches the caller.
                        retVal = Factorial(EvaluateExpression(funcArg, m_Primatives, objError))
                        Return (Math.Round(retVal, 2))
                        Exit Select
                End Select
            End If
        End If

        ' No function name found, must be either a variable name or a numerical constant
        If m_Primatives.Contains(expr) Then
            Try
                ' A value that fails to parse adds a message and leaves retVal at 0.
                Dim val As Double = Double.Parse(m_Primatives(expr).ToString())
                retVal = Math.Round(val, 2)
            Catch ex As Exception
                objError.Message &= vbCrLf & "Primative '" & expr.Replace("B", "Basic").Replace("H", "HRA").Replace("D", "DA").Replace("C", "Conveyance") & "' has value '" & m_Primatives(expr).ToString() & "' which is not a Double."
            End Try
        Else
            ' Attempt to read it as a constant.  Report an error if it fails.
            Try
                ' Double.Parse follows the current culture's number format.
                Dim val As Double = Double.Parse(expr)
                retVal = Math.Round(val, 2)
            Catch ex As Exception
                objError.Message &= vbCrLf & "Error evaluating '" & expression.Replace("B", "Basic").Replace("H", "HRA").Replace("D", "DA").Replace("C", "Conveyance") & "' as a constant."
            End Try
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' Function Name:  Factorial
    ''' Parameters: ByVal value As Double
    ''' Returns: Double
    ''' Description: For Getting Factorial 
    ''' <Date>9-May-2011</Date>
    ''' '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' </summary>
    ''' <param name="value">The value for which to find the factorial.</param>
    ''' <returns>A double value holding the result.</returns>
    ''' <remarks></remarks>
    Public Shared Function Factorial(ByVal value As Double) As Double
        ' Only whole numbers are accepted
        If CLng(value) <> value Then
            Throw New ArgumentException("Parameter to Factorial function must be an integer in Factorial(" & Format(value) & ")")
        End If

        ' Compute the factorial
        Dim result As Double = 1.0
        ' Zero and negative whole numbers skip the loop and return 1. Example: 4 gives 4*3*2 = 24,
        ' and the loop stops at 1.
        While value > 1
            result *= value
            value -= 1.0
        End While

        Return result
    End Function

#Region "Helper Class and Enumerators"
    ''' <summary>Defines ascending int-weights for the operators and describes their prevalence.</summary>
    Private Enum Precedence
        ''' <summary>No operator.</summary>
        None = 11
        ''' <summary>Unary operators.</summary>
        Unary = 10
        ''' <summary>  ^  </summary>
        Power = 9
        ''' <summary>  *  </summary>
        Times = 8
        ''' <summary>  /  </summary>
        Div = 7
        ''' <summary>  \  </summary>
        IntDiv = 6
        ''' <summary>  %  </summary>
        Modulus = 5
        ''' <summary>  +  </summary>
        Plus = 4
    End Enum
#End Region
#End Region
End Class
End Namespace
