' Holds one deduction line as plain get/set properties: ids for both a salary structure deduction
' and a pay slip deduction, plus its type, amount, remarks and taxable flag as text. Each property
' stores and returns its value unchanged.
Imports Microsoft.VisualBasic

Namespace Data.Master
    Public Class DeductableDetails
        ''' <summary>
        ''' Integer ids default to 0, so an id that was never set reads as 0.
        ''' </summary>
        Private mSalaryStructureDeductionId As Integer
        Private mSalaryStructureId As Integer
        Private mPaySlipDeductionId As Integer
        Private mPaySlipRecordId As Integer
        ''' <summary>
        ''' String fields have no initialiser, so they read back as Nothing until assigned.
        ''' </summary>
        Private mDeductionType As String
        ''' <summary>
        ''' The amount is text. Converting it to a number and handling blank or non-numeric input is
        ''' up to the caller.
        ''' </summary>
        Private mAmount As String
        Private mRemarks As String
        ''' <summary>
        ''' The taxable flag is also text, not Boolean, so it holds whatever value the caller
        ''' writes.
        ''' </summary>
        Private mIsTaxable As String

        Public Property SalaryStructureDeductionId() As Integer
            Get
                Return mSalaryStructureDeductionId
            End Get
            Set(ByVal value As Integer)
                mSalaryStructureDeductionId = value
            End Set
        End Property
        Public Property SalaryStructureId() As Integer
            Get
                Return mSalaryStructureId
            End Get
            Set(ByVal value As Integer)
                mSalaryStructureId = value
            End Set
        End Property
        Public Property PaySlipDeductionId() As Integer
            Get
                Return mPaySlipDeductionId
            End Get
            Set(ByVal value As Integer)
                mPaySlipDeductionId = value
            End Set
        End Property
        Public Property PaySlipRecordId() As Integer
            Get
                Return mPaySlipRecordId
            End Get
            Set(ByVal value As Integer)
                mPaySlipRecordId = value
            End Set
        End Property
        Public Property DeductionType() As String
            Get
                Return mDeductionType
            End Get
            Set(ByVal value As String)
                mDeductionType = value
            End Set
        End Property

        Public Property IsTaxable() As String
            Get
                Return mIsTaxable
            End Get
            Set(ByVal value As String)
                mIsTaxable = value
            End Set
        End Property

        Public Property Amount() As String
            Get
                Return mAmount
            End Get
            Set(ByVal value As String)
                mAmount = value
            End Set
        End Property
        Public Property Remarks() As String
            Get
                Return mRemarks
            End Get
            Set(ByVal value As String)
                mRemarks = value
            End Set
        End Property
    End Class
End Namespace
