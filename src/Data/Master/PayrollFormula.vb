' Pairs an integer id with a formula's name and its value text, and never parses or evaluates the
' formula.
Namespace Data.Master

Public Class PayrollFormula
    ''' <summary>
    ''' The id starts at 0, and the name and value start as Nothing until set.
    ''' </summary>
    Private mPayrollFormulaId As Integer
    Private mFormulaName As String
    Private mFormulaValue As String

    Property PayrollFormulaId() As Integer
        Get
            Return mPayrollFormulaId
        End Get
        Set(ByVal value As Integer)
            mPayrollFormulaId = value
        End Set
    End Property


    Property FormulaName() As String
        Get
            Return mFormulaName
        End Get
        Set(ByVal value As String)
            mFormulaName = value
        End Set
    End Property

    Property FormulaValue() As String
        Get
            Return mFormulaValue
        End Get
        Set(ByVal value As String)
            mFormulaValue = value
        End Set
    End Property
End Class
End Namespace
