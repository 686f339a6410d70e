' Holds one employee's salary structure: component amounts, flags that say which deductions or
' extras apply, and an effective date. Every amount is stored as text, and most amount getters
' turn an empty or never-set value into "0" and write that back into the field, so later reads and
' callers converting to a number see zero instead of Nothing. LTA, LTAType and PFScheme get no
' such default. No member links a flag to its amount, so PF, for example, still returns its stored
' or defaulted value whether PFApplicable is True or False.
Namespace Data.Master

    Public Class SalaryStructure

        Private mSalaryStructureId As Integer
        Public Property SalaryStructureId() As Integer
            Get
                Return mSalaryStructureId
            End Get
            Set(ByVal value As Integer)
                mSalaryStructureId = value
            End Set
        End Property

        Private mEmployeeId As Integer
        Public Property EmployeeId() As Integer
            Get
                Return mEmployeeId
            End Get
            Set(ByVal value As Integer)
                mEmployeeId = value
            End Set
        End Property

        ''' <summary>
        ''' The effective date is plain text that is not parsed here, so its format is whatever the
        ''' caller supplies.
        ''' </summary>
        Private mEffectiveDate As String
        Public Property EffectiveDate() As String
            Get
                Return mEffectiveDate
            End Get
            Set(ByVal value As String)
                mEffectiveDate = value
            End Set
        End Property
        Private mEmployee As String
        Public Property Employee() As String
            Get
                Return mEmployee
            End Get
            Set(ByVal value As String)
                mEmployee = value
            End Set
        End Property

        Private mBasic As String
        Public Property Basic() As String
            Get
                ' VB's = on strings treats Nothing as equal to "", so this branch fires both for a
                ' never-set field and for an explicit empty string; a value such as " " or "abc"
                ' does not match and is returned unchanged.
                If (mBasic = "") Then
                    ' Assigning the Integer 0 to a String field uses implicit conversion, so the
                    ' field ends up holding "0". Because the getter writes back, a new object's
                    ' mBasic is Nothing before the first read and "0" after it. For example,
                    ' reading Basic on a new object gives Nothing = "" as True, which sets mBasic
                    ' to "0" and returns "0".
                    mBasic = 0
                End If
                Return mBasic
            End Get
            Set(ByVal value As String)
                mBasic = value
            End Set
        End Property

        Private mHRA As String
        Public Property HRA() As String
            Get
                ' Same empty-to-"0" rule as Basic: HRA set to "" returns "0", and HRA set to
                ' "2500" returns "2500".
                If (mHRA = "") Then
                    mHRA = 0
                End If
                Return mHRA
            End Get
            Set(ByVal value As String)
                mHRA = value
            End Set
        End Property

        Private mDA As String
        Public Property DA() As String
            Get
                If (mDA = "") Then
                    mDA = 0
                End If

                Return mDA
            End Get
            Set(ByVal value As String)
                mDA = value
            End Set
        End Property

        Private mConveyance As String
        Public Property Conveyance() As String
            Get
                If (mConveyance = "") Then
                    mConveyance = 0
                End If
                Return mConveyance
            End Get
            Set(ByVal value As String)
                mConveyance = value
            End Set
        End Property

        Private mLTA As String
        ''' <summary>
        ''' Unlike the neighbouring amounts, LTA has no empty check, so an unset value reads back as
        ''' Nothing and an empty string stays empty; callers converting it to a number must handle
        ''' both cases.
        ''' </summary>
        Public Property LTA() As String
            Get
                Return mLTA
            End Get
            Set(ByVal value As String)
                mLTA = value
            End Set
        End Property

        ''' <summary>
        ''' Free text with no default; nothing here limits it to a fixed set of values.
        ''' </summary>
        Private mLTAType As String
        Public Property LTAType() As String
            Get
                Return mLTAType
            End Get
            Set(ByVal value As String)
                mLTAType = value
            End Set
        End Property

        ''' <summary>
        ''' Starts False; the PF getter below does not consult this flag.
        ''' </summary>
        Private mPFApplicable As Boolean
        Public Property PFApplicable() As Boolean
            Get
                Return mPFApplicable
            End Get
            Set(ByVal value As Boolean)
                mPFApplicable = value
            End Set
        End Property

        Private mPF As String
        Public Property PF() As String
            Get
                ' Same empty-to-"0" rule; the stored PF value is returned regardless of
                ' PFApplicable or IsPFFloating.
                If (mPF = "") Then
                    mPF = 0
                End If
                Return mPF
            End Get
            Set(ByVal value As String)
                mPF = value
            End Set
        End Property

        Private mPFScheme As String
        Public Property PFScheme() As String
            Get
                Return mPFScheme
            End Get
            Set(ByVal value As String)
                mPFScheme = value
            End Set
        End Property

        Private mPFEmployerContribution As String
        Public Property PFEmployerContribution() As String
            Get
                ' Defaults to "0" when empty, independently of the employee-side PF amount; no
                ' code here derives one from the other.
                If (mPFEmployerContribution = "") Then
                    mPFEmployerContribution = 0
                End If
                Return mPFEmployerContribution
            End Get
            Set(ByVal value As String)
                mPFEmployerContribution = value
            End Set
        End Property

        Private mTDSApplicable As Boolean
        Public Property TDSApplicable() As Boolean
            Get
                Return mTDSApplicable
            End Get
            Set(ByVal value As Boolean)
                mTDSApplicable = value
            End Set
        End Property

        Private mTDS As String
        Public Property TDS() As String
            Get
                ' TDS follows the same empty-to-"0" rule whether or not TDSApplicable is set.
                If (mTDS = "") Then
                    mTDS = 0
                End If
                Return mTDS
            End Get
            Set(ByVal value As String)
                mTDS = value
            End Set
        End Property

        Private mPTApplicable As Boolean
        Public Property PTApplicable() As Boolean
            Get
                Return mPTApplicable
            End Get
            Set(ByVal value As Boolean)
                mPTApplicable = value
            End Set
        End Property

        Private mPT As String
        Public Property PT() As String
            Get
                If (mPT = "") Then
                    mPT = 0
                End If
                Return mPT
            End Get
            Set(ByVal value As String)
                mPT = value
            End Set
        End Property

        Private mESICApplicable As Boolean
        Public Property ESICApplicable() As Boolean
            Get
                Return mESICApplicable
            End Get
            Set(ByVal value As Boolean)
                mESICApplicable = value
            End Set
        End Property

        Private mESIC As String
        Public Property ESIC() As String
            Get
                ' Same rule; ESIC and ESICEmployerContribution default separately, so setting one
                ' leaves the other reading "0" until it is assigned.
                If (mESIC = "") Then
                    mESIC = 0
                End If
                Return mESIC
            End Get
            Set(ByVal value As String)
                mESIC = value
            End Set
        End Property

        Private mESICEmployerContribution As String
        Public Property ESICEmployerContribution() As String
            Get
                If (mESICEmployerContribution = "") Then
                    mESICEmployerContribution = 0
                End If
                Return mESICEmployerContribution
            End Get
            Set(ByVal value As String)
                mESICEmployerContribution = value
            End Set
        End Property

        Private mOTApplicable As Boolean
        Public Property OTApplicable() As Boolean
            Get
                Return mOTApplicable
            End Get
            Set(ByVal value As Boolean)
                mOTApplicable = value
            End Set
        End Property

        Private mOTPerHour As String
        Public Property OTPerHour() As String
            Get
                ' OTPerHour defaults to "0" when empty, so a caller multiplying it by an hour
                ' count gets 0 × hours = 0.
                If (mOTPerHour = "") Then
                    mOTPerHour = 0
                End If
                Return mOTPerHour
            End Get
            Set(ByVal value As String)
                mOTPerHour = value
            End Set
        End Property

        Private mLOPApplicable As Boolean
        Public Property LOPApplicable() As Boolean
            Get
                Return mLOPApplicable
            End Get
            Set(ByVal value As Boolean)
                mLOPApplicable = value
            End Set
        End Property

        ''' <summary>
        ''' A plain flag starting False; no member here chooses between LOPPerHour and any fixed
        ''' amount based on it.
        ''' </summary>
        Private mIsLOPFixed As Boolean
        Public Property IsLOPFixed() As Boolean
            Get
                Return mIsLOPFixed
            End Get
            Set(ByVal value As Boolean)
                mIsLOPFixed = value
            End Set
        End Property

        ''' <summary>
        ''' The three floating flags are stored independently and start False; nothing in this class
        ''' reads them.
        ''' </summary>
        Private mIsPFFloating As Boolean
        Public Property IsPFFloating() As Boolean
            Get
                Return mIsPFFloating
            End Get
            Set(ByVal value As Boolean)
                mIsPFFloating = value
            End Set
        End Property

        Private mIsESICFloating As Boolean
        Public Property IsESICFloating() As Boolean
            Get
                Return mIsESICFloating
            End Get
            Set(ByVal value As Boolean)
                mIsESICFloating = value
            End Set
        End Property

        Private mIsPTFloating As Boolean
        Public Property IsPTFloating() As Boolean
            Get
                Return mIsPTFloating
            End Get
            Set(ByVal value As Boolean)
                mIsPTFloating = value
            End Set
        End Property

        Private mLOPPerHour As String
        Public Property LOPPerHour() As String
            Get
                ' Same empty-to-"0" rule; LOPPerHour is returned as stored even when LOPApplicable
                ' is False.
                If (mLOPPerHour = "") Then
                    mLOPPerHour = 0
                End If
                Return mLOPPerHour
            End Get
            Set(ByVal value As String)
                mLOPPerHour = value
            End Set
        End Property
    End Class

End Namespace
