' Records one visit. It holds the visitor's id, name, company, address and mobile number, and the
' employee visited with company, department, designation, workplace and extension. It also holds
' gate, purpose, location, in/out times, badge, material, vehicle, group size, status and an
' access card id. Each property holds one field and none derives its value from another, so the
' visitor and employee text sits alongside VisitorId and EmployeeId rather than being looked up.
' EmployeeWorkPlace and EmployeeExtensionNo add an IsDBNull test before returning, while the rest
' return their field as is.
Namespace Data.Master
Public Class VisitorLogs

#Region "Private Member Variables"
    Private mVisitorLogId As Integer
    Private mVisitorId As Integer
    Private mEmployeeId As Integer
    Private mPurpose As String = ""
    Private mLocation As String = ""
    Private mVisitorCompany As String = ""
    Private mVisitorAddress As String = ""
    Private mVisitorMobileNo As String = ""
    Private mVisitorName As String = ""
    Private mEmployeeCompany As String = ""
    Private mEmployeeDepartment As String = ""
    Private mGateNo As String = ""
    ''' <summary>
    ''' IsAlone is a separate Boolean that starts False; nothing keeps it consistent with
    ''' NoofPeople.
    ''' </summary>
    Private mIsAlone As Boolean
    Private mVehicleType As String = ""
    Private mVechileRegNo As String = ""
    ''' <summary>
    ''' In and out times default to Date.MinValue and are set independently, with no ordering check.
    ''' </summary>
    Private mVisitorIntime As Date
    Private mVisitorOutTime As Date
    Private mVisitorLogRemarks As String = ""
    Private mBadgeValidity As String = ""
    Private mMaterialCarried As String = ""
    Private mVisitorStatus As String = ""
    Private mIdCard As String = ""
    ''' <summary>
    ''' NoofPeople is kept as text, so a count must be parsed by the caller; an unset value is the
    ''' empty string, not 0.
    ''' </summary>
    Private mNoofPeople As String = ""
    Private mEmployeeName As String = ""
    Private mEmployeeDesignation As String = ""
    Private mEmployeeWorkPlace As String = ""
    Private mEmployeeExtensionNo As String = ""
    ''' <summary>
    ''' AccessCardId is an Integer that defaults to 0, separate from the text IdCard field.
    ''' </summary>
    Private mAccessCardId As Integer
#End Region

#Region "Constructor"
    Public Sub New()
    End Sub
#End Region

#Region "Methods/Functions"
    Public Property VisitorLogId() As Integer
        Get
            Return Me.mVisitorLogId
        End Get
        Set(ByVal Value As Integer)
            Me.mVisitorLogId = Value
        End Set
    End Property

    Public Property AccessCardId() As Integer
        Get
            Return Me.mAccessCardId
        End Get
        Set(ByVal Value As Integer)
            Me.mAccessCardId = Value
        End Set
    End Property
    Public Property VisitorId() As Integer
        Get
            Return Me.mVisitorId
        End Get
        Set(ByVal Value As Integer)
            Me.mVisitorId = Value
        End Set
    End Property
    Public Property EmployeeId() As Integer
        Get
            Return Me.mEmployeeId
        End Get
        Set(ByVal Value As Integer)
            Me.mEmployeeId = Value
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
    ''' <summary>
    ''' The getter returns an empty string when IsDBNull reports DBNull for the field. IsDBNull is
    ''' False for Nothing, so a Nothing assigned through the setter comes back as Nothing.
    ''' </summary>
    Public Property EmployeeWorkPlace() As String
        Get
            If (IsDBNull(Me.mEmployeeWorkPlace)) Then
                Return ""
            End If
            Return Me.mEmployeeWorkPlace
        End Get
        Set(ByVal Value As String)
            Me.mEmployeeWorkPlace = Value
        End Set
    End Property
    ''' <summary>
    ''' Same guard as EmployeeWorkPlace: an empty string for DBNull, otherwise the stored value,
    ''' which may be Nothing if Nothing was assigned.
    ''' </summary>
    Public Property EmployeeExtensionNo() As String
        Get
            If (IsDBNull(Me.mEmployeeExtensionNo)) Then
                Return ""
            End If
            Return Me.mEmployeeExtensionNo
        End Get
        Set(ByVal Value As String)
            Me.mEmployeeExtensionNo = Value
        End Set
    End Property
    Public Property Location() As String
        Get
            Return Me.mLocation
        End Get
        Set(ByVal Value As String)
            Me.mLocation = Value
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
    Public Property EmployeeCompany() As String
        Get
            Return Me.mEmployeeCompany
        End Get
        Set(ByVal Value As String)
            Me.mEmployeeCompany = Value
        End Set
    End Property
    Public Property EmployeeDesignation() As String
        Get
            Return Me.mEmployeeDesignation
        End Get
        Set(ByVal Value As String)
            Me.mEmployeeDesignation = Value
        End Set
    End Property
    Public Property EmployeeDepartment() As String
        Get
            Return Me.mEmployeeDepartment
        End Get
        Set(ByVal Value As String)
            Me.mEmployeeDepartment = Value
        End Set
    End Property
    Public Property Purpose() As String
        Get
            Return Me.mPurpose
        End Get
        Set(ByVal Value As String)
            Me.mPurpose = Value
        End Set
    End Property
    Public Property VisitorIntime() As Date
        Get
            Return Me.mVisitorIntime
        End Get
        Set(ByVal Value As Date)
            Me.mVisitorIntime = Value
        End Set
    End Property
    Public Property VisitorOutTime() As Date
        Get
            Return Me.mVisitorOutTime
        End Get
        Set(ByVal Value As Date)
            Me.mVisitorOutTime = Value
        End Set
    End Property
    Public Property GateNo() As String
        Get
            Return Me.mGateNo
        End Get
        Set(ByVal Value As String)
            Me.mGateNo = Value
        End Set
    End Property
    Public Property IsAlone() As Boolean
        Get
            Return Me.mIsAlone
        End Get
        Set(ByVal Value As Boolean)
            Me.mIsAlone = Value
        End Set
    End Property
    Public Property MaterialCarried() As String
        Get
            Return Me.mMaterialCarried
        End Get
        Set(ByVal Value As String)
            Me.mMaterialCarried = Value
        End Set
    End Property
    ''' <summary>
    ''' BadgeValidity is text, not a date, so an expiry check needs parsing by the caller.
    ''' </summary>
    Public Property BadgeValidity() As String
        Get
            Return Me.mBadgeValidity
        End Get
        Set(ByVal Value As String)
            Me.mBadgeValidity = Value
        End Set
    End Property
    ''' <summary>
    ''' VehicleType and VechileRegNo are free text stored on the log itself, apart from any Vehicle
    ''' object.
    ''' </summary>
    Public Property VehicleType() As String
        Get
            Return Me.mVehicleType
        End Get
        Set(ByVal Value As String)
            Me.mVehicleType = Value
        End Set
    End Property
    Public Property VechileRegNo() As String
        Get
            Return Me.mVechileRegNo
        End Get
        Set(ByVal Value As String)
            Me.mVechileRegNo = Value
        End Set
    End Property
    Public Property VisitorLogRemarks() As String
        Get
            Return Me.mVisitorLogRemarks
        End Get
        Set(ByVal Value As String)
            Me.mVisitorLogRemarks = Value
        End Set
    End Property
    ''' <summary>
    ''' VisitorStatus is free text; the class enforces no set of values or transitions.
    ''' </summary>
    Public Property VisitorStatus() As String
        Get
            Return Me.mVisitorStatus
        End Get
        Set(ByVal Value As String)
            Me.mVisitorStatus = Value
        End Set
    End Property
    Public Property IdCard() As String
        Get
            Return Me.mIdCard
        End Get
        Set(ByVal Value As String)
            Me.mIdCard = Value
        End Set
    End Property
    Public Property NoofPeople() As String
        Get
            Return Me.mNoofPeople
        End Get
        Set(ByVal Value As String)
            Me.mNoofPeople = Value
        End Set
    End Property
    Public Property EmployeeName() As String
        Get
            Return Me.mEmployeeName
        End Get
        Set(ByVal Value As String)
            Me.mEmployeeName = Value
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

    Public Property VisitorMobileNo() As String
        Get
            Return Me.mVisitorMobileNo
        End Get
        Set(ByVal Value As String)
            Me.mVisitorMobileNo = Value
        End Set
    End Property

#End Region

End Class
End Namespace
