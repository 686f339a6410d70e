' Holds a visitor's master details: an integer id, name, company, location, address, phone and
' mobile numbers, email, type, remarks and designation. It also holds two template strings,
' FpTemplate1 and FpTemplate2, and flags for regular and VIP visitors. Every property reads or
' writes one private field with no validation, so the formats for phone, email and templates are
' whatever callers store. A new object has id 0, both flags False and every exposed string empty.
Namespace Data.Master
Public Class Visitors
#Region " Private Member Variables "

    Private mVisitorId As Integer
    Private mVisitorName As String = ""
    Private mVisitorCompany As String = ""
    Private mVisitorLocation As String = ""
    Private mVisitorAddress As String = ""
    ''' <summary>
    ''' Phone and mobile numbers are separate fields; neither is filled from the other.
    ''' </summary>
    Private mVisitorPhoneNo As String = ""
    ''' <summary>
    ''' VisitorEmail is stored without any format check.
    ''' </summary>
    Private mVisitorEmail As String = ""
    Private mVisitorType As String = ""
    Private mVisitorRemarks As String = ""
    Private mBadgeRemarks As String = ""
    Private mVisitorMobileNo As String = ""
    ''' <summary>
    ''' The two template slots are independent strings kept exactly as given; the class does not
    ''' encode or compare them.
    ''' </summary>
    Private mFpTemplate1 As String = ""
    Private mFpTemplate2 As String = ""
    ''' <summary>
    ''' IsRegularVisitor and IsVIPVisitor are independent, and nothing here stops both being True at
    ''' once.
    ''' </summary>
    Private mIsRegularVisitor As Boolean
    Private mIsVIPVisitor As Boolean
    Private mVisitorDesignation As String = ""

#End Region

#Region " Constructors "

    Public Sub New()
    End Sub

#End Region

#Region " Public Properties "
    Public Property VisitorId() As Integer
        Get
            Return Me.mVisitorId
        End Get
        Set(ByVal Value As Integer)
            Me.mVisitorId = Value
        End Set
    End Property
    Public Property VisitorName() As String
        Get
            Return Me.mVisitorName
        End Get
        Set(ByVal Value As String)
            Me.mVisitorName = Value
        End Set
    End Property
    Public Property VisitorCompany() As String
        Get
            Return Me.mVisitorCompany
        End Get
        Set(ByVal Value As String)
            Me.mVisitorCompany = Value
        End Set
    End Property
    Public Property VisitorLocation() As String
        Get
            Return Me.mVisitorLocation
        End Get
        Set(ByVal Value As String)
            Me.mVisitorLocation = Value
        End Set
    End Property
    Public Property VisitorAddress() As String
        Get
            Return Me.mVisitorAddress
        End Get
        Set(ByVal Value As String)
            Me.mVisitorAddress = Value
        End Set
    End Property
    Public Property VisitorType() As String
        Get
            Return Me.mVisitorType
        End Get
        Set(ByVal Value As String)
            Me.mVisitorType = Value
        End Set
    End Property
    Public Property VisitorPhoneNo() As String
        Get
            Return Me.mVisitorPhoneNo
        End Get
        Set(ByVal Value As String)
            Me.mVisitorPhoneNo = Value
        End Set
    End Property
    Public Property VisitorEmail() As String
        Get
            Return Me.mVisitorEmail
        End Get
        Set(ByVal Value As String)
            Me.mVisitorEmail = Value
        End Set
    End Property
    Public Property VisitorRemarks() As String
        Get
            Return Me.mVisitorRemarks
        End Get
        Set(ByVal Value As String)
            Me.mVisitorRemarks = Value
        End Set
    End Property
    Public Property IsRegularVisitor() As Boolean
        Get
            Return Me.mIsRegularVisitor
        End Get
        Set(ByVal Value As Boolean)
            Me.mIsRegularVisitor = Value
        End Set
    End Property
    Public Property IsVIPVisitor() As Boolean
        Get
            Return Me.mIsVIPVisitor
        End Get
        Set(ByVal Value As Boolean)
            Me.mIsVIPVisitor = Value
        End Set
    End Property
    Public Property FpTemplate2() As String
        Get
            Return Me.mFpTemplate2
        End Get
        Set(ByVal Value As String)
            Me.mFpTemplate2 = Value
        End Set
    End Property
    Public Property VisitorMobileNo() As String
        Get
            Return Me.mVisitorMobileNo
        End Get
        Set(ByVal Value As String)
            Me.mVisitorMobileNo = Value
        End Set
    End Property

    Public Property FpTemplate1() As String
        Get
            Return Me.mFpTemplate1
        End Get
        Set(ByVal Value As String)
            Me.mFpTemplate1 = Value
        End Set
    End Property
    Public Property VisitorDesignation() As String
        Get
            Return Me.mVisitorDesignation
        End Get
        Set(ByVal Value As String)
            Me.mVisitorDesignation = Value
        End Set
    End Property


#End Region
End Class
End Namespace
