' Carries one special entry record: an id, type and status text, one employee id or a list of
' employees, a from/to date range, two begin/end time pairs, approval text, remarks and audit
' fields. The constructor is empty, so a new object holds the field defaults: zero ids, empty
' strings, Date.MinValue for dates, and Nothing for the employee list and IsApproved. Each
' property stores exactly what it is given. Nothing checks that FromDate is on or before ToDate,
' that the times parse, or that EmployeeId agrees with EmployeeList.
Namespace Data.Master
Public Class SpecialEntry

#Region "Private variable"
    Private mSpecialEntryId As Integer
    Private mSpecialType As String = ""
    Private mEmployeeId As Integer
    ''' <summary>
    ''' Has no initializer, so EmployeeList is Nothing until assigned; callers should test for
    ''' Nothing before iterating or adding to it.
    ''' </summary>
    Private mEmployeeList As ArrayList
    Private mSpecialStatus As String = ""
    ''' <summary>
    ''' FromDate and ToDate default to Date.MinValue, so an unset date can only be told from a real
    ''' one by checking for that value.
    ''' </summary>
    Private mFromDate As Date
    Private mToDate As Date
    ''' <summary>
    ''' Unlike the neighbouring strings this has no initializer, so IsApproved returns Nothing
    ''' rather than an empty string until set.
    ''' </summary>
    Private mIsApproved As String
    ''' <summary>
    ''' Duration is held as text and is not computed from FromDate, ToDate or the times; setting
    ''' those leaves it unchanged.
    ''' </summary>
    Private mDuration As String = ""
    Private mApprovedBy As String = ""
    Private mRemarks As String = ""
    Private mEmployeeName As String = ""
    Private mBeginTime As String = ""
    Private mEndTime As String = ""
    ''' <summary>
    ''' The second begin/end pair is storage separate from BeginTime and EndTime; neither pair is
    ''' parsed or validated here.
    ''' </summary>
    Private mBeginTime2 As String = ""
    Private mEndTime2 As String = ""
    Private mLastModifiedBy As String = ""
    Private mCreatedDate As Date
    Private mLastModifiedDate As Date
#End Region

#Region "Constructor"
    Public Sub New()

    End Sub
#End Region

#Region "Methods/Functions"
    Public Property SpecialEntryId() As Integer
        Get
            Return Me.mSpecialEntryId
        End Get
        Set(ByVal Value As Integer)
            Me.mSpecialEntryId = Value
        End Set
    End Property
    Public Property BeginTime2() As String
        Get
            Return Me.mBeginTime2
        End Get
        Set(ByVal Value As String)
            Me.mBeginTime2 = Value
        End Set
    End Property
    Public Property EndTime2() As String
        Get
            Return Me.mEndTime2
        End Get
        Set(ByVal Value As String)
            Me.mEndTime2 = Value
        End Set
    End Property
    Public Property BeginTime() As String
        Get
            Return Me.mBeginTime
        End Get
        Set(ByVal Value As String)
            Me.mBeginTime = Value
        End Set
    End Property
    Public Property EndTime() As String
        Get
            Return Me.mEndTime
        End Get
        Set(ByVal Value As String)
            Me.mEndTime = Value
        End Set
    End Property
    Public Property SpecialType() As String
        Get
            Return Me.mSpecialType
        End Get
        Set(ByVal Value As String)
            Me.mSpecialType = Value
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
    ''' <summary>
    ''' Returns the stored ArrayList reference itself, so items a caller adds or removes show up in
    ''' this object. The setter likewise keeps the caller's list, not a copy.
    ''' </summary>
    Public Property EmployeeList() As ArrayList
        Get
            Return Me.mEmployeeList
        End Get
        Set(ByVal Value As ArrayList)
            Me.mEmployeeList = Value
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
    Public Property SpecialStatus() As String
        Get
            Return Me.mSpecialStatus
        End Get
        Set(ByVal Value As String)
            Me.mSpecialStatus = Value
        End Set
    End Property
    Public Property FromDate() As Date
        Get
            Return Me.mFromDate
        End Get
        Set(ByVal Value As Date)
            Me.mFromDate = Value
        End Set
    End Property
    Public Property ToDate() As Date
        Get
            Return Me.mToDate
        End Get
        Set(ByVal Value As Date)
            Me.mToDate = Value
        End Set
    End Property
    Public Property Duration() As String
        Get
            Return Me.mDuration
        End Get
        Set(ByVal Value As String)
            Me.mDuration = Value
        End Set
    End Property
    ''' <summary>
    ''' Typed as String rather than Boolean, so the accepted values are whatever callers write; the
    ''' getter returns Nothing until a value is set.
    ''' </summary>
    Public Property IsApproved() As String
        Get
            Return Me.mIsApproved
        End Get
        Set(ByVal Value As String)
            Me.mIsApproved = Value
        End Set
    End Property
    Public Property ApprovedBy() As String
        Get
            Return Me.mApprovedBy
        End Get
        Set(ByVal Value As String)
            Me.mApprovedBy = Value
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Return Me.mRemarks
        End Get
        Set(ByVal Value As String)
            Me.mRemarks = Value
        End Set
    End Property
    Public Property LastModifiedBy() As String
        Get
            Return Me.mLastModifiedBy
        End Get
        Set(ByVal Value As String)
            Me.mLastModifiedBy = Value
        End Set
    End Property
    ''' <summary>
    ''' CreatedDate and LastModifiedDate are plain stored values; nothing here stamps them when
    ''' other properties change.
    ''' </summary>
    Public Property CreatedDate() As Date
        Get
            Return Me.mCreatedDate
        End Get
        Set(ByVal Value As Date)
            Me.mCreatedDate = Value
        End Set
    End Property
    Public Property LastModifiedDate() As Date
        Get
            Return Me.mLastModifiedDate
        End Get
        Set(ByVal Value As Date)
            Me.mLastModifiedDate = Value
        End Set
    End Property
#End Region
End Class
End Namespace
