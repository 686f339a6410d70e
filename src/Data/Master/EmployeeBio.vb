' Holds one biometric record for an employee as plain get/set storage, with no validation, calls
' or shared state. Text fields start as empty strings, so they read back as "" rather than Nothing
' before they are set.
Namespace Data.Master
    Public Class EmployeeBio
        Private mEmployeeId As Integer
        Private mEmployeeCodeInDevice As String = ""
        Private mBioType As String = ""
        Private mBioVersion As String = ""
        Private mBioId As Integer
        Private mCompanyId As Integer
        Private mBio As String = ""
        Private mGroup As String = ""

        ''' <summary>
        ''' EmployeeId, CompanyId and BioId each keep an Integer behind a String property, so every
        ''' set converts the text. Setting "42" stores 42 and reads back "42", and "007" reads back
        ''' "7". Text such as "" or "abc" raises InvalidCastException instead of being stored, and
        ''' an unset value reads back "0".
        ''' </summary>
        Public Property EmployeeId() As String
            Get
                Return mEmployeeId
            End Get
            Set(ByVal Value As String)
                mEmployeeId = Value
            End Set
        End Property
        Public Property CompanyId() As String
            Get
                Return mCompanyId
            End Get
            Set(ByVal Value As String)
                mCompanyId = Value
            End Set
        End Property
        Public Property EmployeeCodeInDevice() As String
            Get
                Return mEmployeeCodeInDevice
            End Get
            Set(ByVal Value As String)
                mEmployeeCodeInDevice = Value
            End Set
        End Property
        Public Property BioType() As String
            Get
                Return mBioType
            End Get
            Set(ByVal Value As String)
                mBioType = Value
            End Set
        End Property
        Public Property BioVersion() As String
            Get
                Return mBioVersion
            End Get
            Set(ByVal Value As String)
                mBioVersion = Value
            End Set
        End Property
        ''' <summary>
        ''' Bio keeps whatever string the caller supplies; no length or format rule is applied.
        ''' </summary>
        Public Property Bio() As String
            Get
                Return mBio
            End Get
            Set(ByVal Value As String)
                mBio = Value
            End Set
        End Property
        Public Property BioId() As String
            Get
                Return mBioId
            End Get
            Set(ByVal Value As String)
                mBioId = Value
            End Set
        End Property
        Public Property Group() As String
            Get
                Return mGroup
            End Get
            Set(ByVal Value As String)
                mGroup = Value
            End Set
        End Property

    End Class
End Namespace
