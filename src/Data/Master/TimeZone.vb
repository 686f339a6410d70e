' Describes a time zone record as an id, a name, a description, one timing string per weekday and
' three holiday-type timing strings. Every timing is opaque text that the class neither parses nor
' checks. Each starts as an empty string, so an unset day reads as empty rather than Nothing. The
' properties are independent, and setting one day's timing never affects another.
Namespace Data.Master
''' <summary>
''' The name matches System.TimeZone, so code that imports both System and this namespace may need
''' to qualify it.
''' </summary>
Public Class TimeZone

#Region "Private variable"
    Private m_TimeZoneId As Integer
    Private m_TimeZoneName As String = ""
    Private m_Description As String = ""
    ''' <summary>
    ''' Seven weekday fields, one per day, hold timing text in whatever format callers store; the
    ''' Wednesday and Saturday members are named WeddayTiming and SatdayTiming.
    ''' </summary>
    Private m_SundayTiming As String = ""
    Private m_MondayTiming As String = ""
    Private m_TuesdayTiming As String = ""
    Private m_WeddayTiming As String = ""
    Private m_ThursdayTiming As String = ""
    Private m_FridayTiming As String = ""
    Private m_SatdayTiming As String = ""
    ''' <summary>
    ''' Three holiday timing slots; nothing in this class decides which of them applies on a given
    ''' day.
    ''' </summary>
    Private m_HoliDayType1Timing As String = ""
    Private m_HoliDayType2Timing As String = ""
    Private m_HoliDayType3Timing As String = ""
#End Region

#Region "Constructor"
    Public Sub New()

    End Sub
#End Region

#Region "Methods/Functions"
    ''' <summary>
    ''' TimeZoneId defaults to 0 until set; the class does not assign ids itself.
    ''' </summary>
    Public Property TimeZoneId() As Integer
        Get
            Return Me.m_TimeZoneId
        End Get
        Set(ByVal Value As Integer)
            Me.m_TimeZoneId = Value
        End Set
    End Property
    Public Property TimeZoneName() As String
        Get
            Return Me.m_TimeZoneName
        End Get
        Set(ByVal Value As String)
            Me.m_TimeZoneName = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return Me.m_Description
        End Get
        Set(ByVal Value As String)
            Me.m_Description = Value
        End Set
    End Property
    ''' <summary>
    ''' The weekday setters assign the field without Me, which has the same effect as the
    ''' Me-qualified setters above.
    ''' </summary>
    Public Property SundayTiming() As String
        Get
            Return Me.m_SundayTiming
        End Get
        Set(ByVal value As String)
            m_SundayTiming = value
        End Set
    End Property
    Public Property MondayTiming() As String
        Get
            Return Me.m_MondayTiming
        End Get
        Set(ByVal value As String)
            m_MondayTiming = value
        End Set
    End Property

    Public Property TuesdayTiming() As String
        Get
            Return Me.m_TuesdayTiming
        End Get
        Set(ByVal value As String)
            m_TuesdayTiming = value
        End Set
    End Property
    Public Property WeddayTiming() As String
        Get
            Return Me.m_WeddayTiming
        End Get
        Set(ByVal value As String)
            m_WeddayTiming = value
        End Set
    End Property
    Public Property ThursdayTiming() As String
        Get
            Return Me.m_ThursdayTiming
        End Get
        Set(ByVal value As String)
            m_ThursdayTiming = value
        End Set
    End Property
    Public Property FridayTiming() As String
        Get
            Return Me.m_FridayTiming
        End Get
        Set(ByVal value As String)
            m_FridayTiming = value
        End Set
    End Property
    Public Property SatdayTiming() As String
        Get
            Return Me.m_SatdayTiming
        End Get
        Set(ByVal value As String)
            m_SatdayTiming = value
        End Set
    End Property
    Public Property HoliDayType1Timing() As String
        Get
            Return Me.m_HoliDayType1Timing
        End Get
        Set(ByVal value As String)
            m_HoliDayType1Timing = value
        End Set
    End Property
    Public Property HoliDayType2Timing() As String
        Get
            Return Me.m_HoliDayType2Timing
        End Get
        Set(ByVal value As String)
            m_HoliDayType2Timing = value
        End Set
    End Property
    Public Property HoliDayType3Timing() As String
        Get
            Return Me.m_HoliDayType3Timing
        End Get
        Set(ByVal value As String)
            m_HoliDayType3Timing = value
        End Set
    End Property
#End Region
End Class
End Namespace
