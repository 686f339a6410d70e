' Represents one vehicle log entry: in and out times, purpose, gate, status, badge fields,
' material carried, and the person linked by employee id, code and name. It also carries its own
' vehicle details such as number, brand and owner. These are separate storage from the Vehicle
' class, so changing a Vehicle object does not change a VehicleLogs object, or the reverse. Every
' property just stores and returns its field, with no check that the out-time follows the in-time
' or that ids agree with names.
Namespace Data.Master
Public Class VehicleLogs

#Region "Private Member Variables"
    Private mVehicleLogId As Integer
    Private mPurpose As String = ""
    Private mToMeetName As String = ""
    Private mToMeetDepartment As String = ""
    Private mToMeetCompany As String = ""
    ''' <summary>
    ''' Both times default to Date.MinValue, so an out-time that was never set reads as that value
    ''' rather than Nothing; callers need an explicit check to tell it from a real time.
    ''' </summary>
    Private mVehicleIntime As Date
    Private mVehicleOutTime As Date
    Private mVehicleRemarks As String = ""
    ''' <summary>
    ''' EmployeeCode is text held alongside the integer EmployeeId; the class does not derive one
    ''' from the other.
    ''' </summary>
    Private mEmployeeCode As String = ""
    ''' <summary>
    ''' The template is stored as a string exactly as given; the class does not encode, decode or
    ''' check it.
    ''' </summary>
    Private mFPTemplate As String = ""
    Private mVehicleId As Integer
    Private mVehicleNumber As String = ""
    Private mVehicleBrand As String = ""
    Private mVehicleModel As String = ""
    Private mVisitorPhoneNo As String = ""
    Private mVehicleEdition As String = ""
    Private mVehicleOwnerName As String = ""
    Private mVehicleOwnerPhoneNumber As String = ""
    Private mVehicleType As String = ""
    ''' <summary>
    ''' GateNumber is text, so values such as leading zeros are kept as entered.
    ''' </summary>
    Private mGateNumber As String = ""
    Private mEmployeeId As Integer
    Private mMaterialCarriedInside As String = ""
    ''' <summary>
    ''' DepartmentSName and CompanySName are stored text carried with the log, independent of
    ''' EmployeeId.
    ''' </summary>
    Private mDepartmentSName As String = ""
    Private mCompanySName As String = ""
    ''' <summary>
    ''' Status is free text; no set of values or order of transitions is enforced here.
    ''' </summary>
    Private mStatus As String = ""
    ''' <summary>
    ''' Badge validity is held as a string, not a date or number, so any expiry test needs parsing
    ''' by the caller.
    ''' </summary>
    Private mBadgeValidity As String = ""
    Private mBadgeRemarks As String = ""
    Private mEmployeeName As String = ""
#End Region

#Region "Constructor"
    Public Sub New()
    End Sub
#End Region

#Region "Public Methods/Functions"
    Public Property Status() As String
        Get
            Return Me.mStatus
        End Get
        Set(ByVal Value As String)
            Me.mStatus = Value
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
    Public Property DepartmentSName() As String
        Get
            Return Me.mDepartmentSName
        End Get
        Set(ByVal Value As String)
            Me.mDepartmentSName = Value
        End Set
    End Property
    Public Property CompanySName() As String
        Get
            Return Me.mCompanySName
        End Get
        Set(ByVal Value As String)
            Me.mCompanySName = Value
        End Set
    End Property
    Public Property MaterialCarriedInside() As String
        Get
            Return Me.mMaterialCarriedInside
        End Get
        Set(ByVal Value As String)
            Me.mMaterialCarriedInside = Value
        End Set
    End Property
    Public Property GateNumber() As String
        Get
            Return Me.mGateNumber
        End Get
        Set(ByVal Value As String)
            Me.mGateNumber = Value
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
    Public Property VehicleId() As Integer
        Get
            Return Me.mVehicleId
        End Get
        Set(ByVal Value As Integer)
            Me.mVehicleId = Value
        End Set
    End Property
    Public Property VehicleNumber() As String
        Get
            Return Me.mVehicleNumber
        End Get
        Set(ByVal Value As String)
            Me.mVehicleNumber = Value
        End Set
    End Property
    Public Property VehicleBrand() As String
        Get
            Return Me.mVehicleBrand
        End Get
        Set(ByVal Value As String)
            Me.mVehicleBrand = Value
        End Set
    End Property
    Public Property VehicleModel() As String
        Get
            Return Me.mVehicleModel
        End Get
        Set(ByVal Value As String)
            Me.mVehicleModel = Value
        End Set
    End Property
    Public Property VehicleEdition() As String
        Get
            Return Me.mVehicleEdition
        End Get
        Set(ByVal Value As String)
            Me.mVehicleEdition = Value
        End Set
    End Property
    Public Property VehicleOwnerName() As String
        Get
            Return Me.mVehicleOwnerName
        End Get
        Set(ByVal Value As String)
            Me.mVehicleOwnerName = Value
        End Set
    End Property
    Public Property VehicleOwnerPhoneNumber() As String
        Get
            Return Me.mVehicleOwnerPhoneNumber
        End Get
        Set(ByVal Value As String)
            Me.mVehicleOwnerPhoneNumber = Value
        End Set
    End Property
    Public Property VehicleType() As String
        Get
            Return Me.mVehicleType
        End Get
        Set(ByVal Value As String)
            Me.mVehicleType = Value
        End Set
    End Property
    Public Property VehicleLogId() As Integer
        Get
            Return Me.mVehicleLogId
        End Get
        Set(ByVal Value As Integer)
            Me.mVehicleLogId = Value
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
    ''' <summary>
    ''' VehicleIntime and VehicleOutTime are assigned independently; nothing here rejects an
    ''' out-time earlier than the in-time.
    ''' </summary>
    Public Property VehicleIntime() As Date
        Get
            Return Me.mVehicleIntime
        End Get
        Set(ByVal Value As Date)
            Me.mVehicleIntime = Value
        End Set
    End Property
    Public Property VehicleOutTime() As Date
        Get
            Return Me.mVehicleOutTime
        End Get
        Set(ByVal Value As Date)
            Me.mVehicleOutTime = Value
        End Set
    End Property
    Public Property VehicleRemarks() As String
        Get
            Return Me.mVehicleRemarks
        End Get
        Set(ByVal Value As String)
            Me.mVehicleRemarks = Value
        End Set
    End Property
    Public Property BadgeRemarks() As String
        Get
            Return Me.mBadgeRemarks
        End Get
        Set(ByVal Value As String)
            Me.mBadgeRemarks = Value
        End Set
    End Property
    Public Property BadgeValidity() As String
        Get
            Return Me.mBadgeValidity
        End Get
        Set(ByVal Value As String)
            Me.mBadgeValidity = Value
        End Set
    End Property
    Public Property EmployeeCode() As String
        Get
            Return Me.mEmployeeCode
        End Get
        Set(ByVal Value As String)
            Me.mEmployeeCode = Value
        End Set
    End Property
    Public Property FPTemplate() As String
        Get
            Return Me.mFPTemplate
        End Get
        Set(ByVal Value As String)
            Me.mFPTemplate = Value
        End Set
    End Property
#End Region
End Class
End Namespace
