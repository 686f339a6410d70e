' Carries one employee's payment and statutory account details as a flat set of properties.
' EmployeeId ties the record to an employee, and EmployeePayDetailId identifies the record itself.
' Nothing is checked or formatted here: every text field starts as an empty string and returns
' what was last assigned.
Namespace Data.Master
    ''' <summary>
    ''' Class represent Employee PayDetails
    ''' </summary>
    Public Class EmployeePayDetails

        ''' <summary>
        ''' The two Integer keys default to 0 until assigned, so a record that was never given ids
        ''' reads back 0 for both.
        ''' </summary>
        Private mEmployeePayDetailId As Integer
        Private mEmployeeId As Integer
        ''' <summary>
        ''' Text fields are initialised to "", so callers can compare or concatenate them without
        ''' first testing for Nothing.
        ''' </summary>
        Private mPaymentType As String = ""
        Private mPANCardNumber As String = ""
        Private mBankName As String = ""
        Private mBankAccountNumber As String = ""
        Private mESICNumber As String = ""
        Private mPFNumber As String = ""
        Private mISCECode As String = ""
        Private mPFScheme As String = ""

        Public Property EmployeePayDetailId() As Integer
            Get
                Return Me.mEmployeePayDetailId
            End Get
            Set(ByVal value As Integer)
                Me.mEmployeePayDetailId = value
            End Set
        End Property

        Public Property EmployeeId() As Integer
            Get
                Return Me.mEmployeeId
            End Get
            Set(ByVal value As Integer)
                Me.mEmployeeId = value
            End Set
        End Property

        ''' <summary>
        ''' PaymentType is free text; no list of allowed values is enforced here.
        ''' </summary>
        Public Property PaymentType() As String
            Get
                Return Me.mPaymentType
            End Get
            Set(ByVal value As String)
                Me.mPaymentType = value
            End Set
        End Property

        ''' <summary>
        ''' Identity and account numbers are held as strings, so leading zeros and letters are kept
        ''' exactly as given and no numeric range applies.
        ''' </summary>
        Public Property PANCardNumber() As String
            Get
                Return Me.mPANCardNumber
            End Get
            Set(ByVal value As String)
                Me.mPANCardNumber = value
            End Set
        End Property

        Public Property BankName() As String
            Get
                Return Me.mBankName
            End Get
            Set(ByVal value As String)
                Me.mBankName = value
            End Set
        End Property

        Public Property BankAccountNumber() As String
            Get
                Return Me.mBankAccountNumber
            End Get
            Set(ByVal value As String)
                Me.mBankAccountNumber = value
            End Set
        End Property

        Public Property ESICNumber() As String
            Get
                Return Me.mESICNumber
            End Get
            Set(ByVal value As String)
                Me.mESICNumber = value
            End Set
        End Property

        Public Property PFNumber() As String
            Get
                Return Me.mPFNumber
            End Get
            Set(ByVal value As String)
                Me.mPFNumber = value
            End Set
        End Property

        Public Property ISCECode() As String
            Get
                Return Me.mISCECode
            End Get
            Set(ByVal value As String)
                Me.mISCECode = value
            End Set
        End Property

        ''' <summary>
        ''' PFScheme, like the other fields, accepts any string and stores it unchanged.
        ''' </summary>
        Public Property PFScheme() As String
            Get
                Return Me.mPFScheme
            End Get
            Set(ByVal value As String)
                Me.mPFScheme = value
            End Set
        End Property


    End Class
End Namespace
