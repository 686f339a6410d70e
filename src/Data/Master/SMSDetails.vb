' Holds SMS settings as a plain record: a URL, message text formats, switches for single-punch and
' absentee messages, an absentee time window, a last-run value and a loaded flag. Each property
' only reads or writes its own private field, with no validation, parsing or cross-checks. Keeping
' the fields consistent, such as a begin time before an end time, is left to callers. Most string
' fields start as empty strings, but the URL starts as Nothing.
Namespace Data.Master
Public Class SMSDetails
#Region "Private variable"
    ''' <summary>
    ''' Has no initializer, so SMSURL returns Nothing until it is set, unlike the other string
    ''' fields, which start as empty strings.
    ''' </summary>
    Private mSMSURL As String
    Private mSMSTextFormat As String = ""
    Private mSMSEnable As Boolean = False
    ''' <summary>
    ''' An Integer that defaults to 0; the class applies no unit or range check to it.
    ''' </summary>
    Private mNewLogDiffTimeinHr As Integer
    Private mSMSForSinglePunch As Boolean
    Private mSMSForAbsentees As Boolean
    ''' <summary>
    ''' The begin and end times are kept as free text; nothing here parses them or checks their
    ''' order, so their format is whatever callers store.
    ''' </summary>
    Private mAbsentBeginTime As String = ""
    Private mAbsentEndTime As String = ""
    Private mAbsentTextFormat As String = ""
    ''' <summary>
    ''' Kept as a string, not a Date, so any comparison needs parsing by the caller; an unset value
    ''' is the empty string.
    ''' </summary>
    Private mLastRunDate As String = ""
    ''' <summary>
    ''' Starts False and the empty constructor leaves it so; within this class only the SMSLoaded
    ''' setter changes it.
    ''' </summary>
    Private mSMSLoaded As Boolean = False
#End Region
#Region "Constructor"
    Public Sub New()

    End Sub
#End Region
#Region "Methods/Functions"
    Public Property SMSURL() As String
        Get
            Return Me.mSMSURL
        End Get
        Set(ByVal Value As String)
            Me.mSMSURL = Value
        End Set
    End Property
    Public Property SMSEnable() As Boolean
        Get
            Return Me.mSMSEnable
        End Get
        Set(ByVal Value As Boolean)
            Me.mSMSEnable = Value
        End Set
    End Property
    Public Property SMSLoaded() As Boolean
        Get
            Return Me.mSMSLoaded
        End Get
        Set(ByVal Value As Boolean)
            Me.mSMSLoaded = Value
        End Set
    End Property

    Public Property SMSTextFormat() As String
        Get
            Return Me.mSMSTextFormat
        End Get
        Set(ByVal Value As String)
            Me.mSMSTextFormat = Value
        End Set
    End Property
    Public Property NewLogDiffTimeinHr() As Integer
        Get
            Return Me.mNewLogDiffTimeinHr
        End Get
        Set(ByVal Value As Integer)
            Me.mNewLogDiffTimeinHr = Value
        End Set
    End Property
    Public Property SMSForSinglePunch() As Boolean
        Get
            Return Me.mSMSForSinglePunch
        End Get
        Set(ByVal Value As Boolean)
            Me.mSMSForSinglePunch = Value
        End Set
    End Property
    Public Property SMSForAbsentees() As Boolean
        Get
            Return Me.mSMSForAbsentees
        End Get
        Set(ByVal Value As Boolean)
            Me.mSMSForAbsentees = Value
        End Set
    End Property
    Public Property AbsentBeginTime() As String
        Get
            Return Me.mAbsentBeginTime
        End Get
        Set(ByVal Value As String)
            Me.mAbsentBeginTime = Value
        End Set
    End Property
    Public Property AbsentEndTime() As String
        Get
            Return Me.mAbsentEndTime
        End Get
        Set(ByVal Value As String)
            Me.mAbsentEndTime = Value
        End Set
    End Property
    Public Property LastRunDate() As String
        Get
            Return Me.mLastRunDate
        End Get
        Set(ByVal Value As String)
            Me.mLastRunDate = Value
        End Set
    End Property
    Public Property AbsentTextFormat() As String
        Get
            Return Me.mAbsentTextFormat
        End Get
        Set(ByVal Value As String)
            Me.mAbsentTextFormat = Value
        End Set
    End Property
#End Region
End Class
End Namespace
