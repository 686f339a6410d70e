' Defines two data holders for shift scheduling. ShiftCalendar names a calendar, links it to one
' shift by ShiftId, and keeps a from/to range, a date list, a shift type and a status, all as
' unchecked values. Scheduler pairs a shift name with a date, both as text that starts as "". No
' member converts dates or checks that FromDate comes before ToDate.
Namespace Data.Master

    Public Class ShiftCalendar

        ''' <summary>
        ''' Unlike in Scheduler, the string fields here have no initializer, so they read Nothing
        ''' until assigned.
        ''' </summary>
        Private mShiftCalendarFullName As String
        Public Property ShiftCalendarFullName() As String
            Get
                Return mShiftCalendarFullName
            End Get
            Set(ByVal value As String)
                mShiftCalendarFullName = value
            End Set
        End Property

        Private mShiftCalendarShortName As String
        Public Property ShiftCalendarShortName() As String
            Get
                Return mShiftCalendarShortName
            End Get
            Set(ByVal value As String)
                mShiftCalendarShortName = value
            End Set
        End Property

        Private mShiftId As Integer
        Public Property ShiftId() As Integer
            Get
                Return mShiftId
            End Get
            Set(ByVal value As Integer)
                mShiftId = value
            End Set
        End Property

        Private mShiftCalendarId As Integer
        Public Property ShiftCalendarId() As Integer
            Get
                Return mShiftCalendarId
            End Get
            Set(ByVal value As Integer)
                mShiftCalendarId = value
            End Set
        End Property



        ''' <summary>
        ''' FromDate and ToDate are plain strings, so their format and order rest with the caller;
        ''' an unset value reads as Nothing.
        ''' </summary>
        Private mFromDate As String
        Public Property FromDate() As String
            Get
                Return mFromDate
            End Get
            Set(ByVal value As String)
                mFromDate = value
            End Set
        End Property

        Private mToDate As String
        Public Property ToDate() As String
            Get
                Return mToDate
            End Get
            Set(ByVal value As String)
                mToDate = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the whole date list in one string; any separator or layout is set by the code that
        ''' builds it, not here.
        ''' </summary>
        Private mShiftdatelist As String
        Public Property Shiftdatelist() As String
            Get
                Return mShiftdatelist
            End Get
            Set(ByVal value As String)
                mShiftdatelist = value
            End Set
        End Property

        Private m_ShiftType As String
        Public Property ShiftType() As String
            Get
                Return m_ShiftType
            End Get
            Set(ByVal value As String)
                m_ShiftType = value
            End Set
        End Property


        ''' <summary>
        ''' An Integer with no range check; a new object starts at 0.
        ''' </summary>
        Private mRecordStatus As Integer
        Public Property RecordStatus() As Integer
            Get
                Return mRecordStatus
            End Get
            Set(ByVal value As Integer)
                mRecordStatus = value
            End Set
        End Property
    End Class


    ''' <summary>
    ''' Each instance pairs one shift name with one date, both kept as text; the "" initializers
    ''' mean a new object never reads Nothing.
    ''' </summary>
    Public Class Scheduler
        Private mShiftCalendarShiftName As String = ""
        Public Property ShiftCalendarShiftName() As String
            Get
                Return mShiftCalendarShiftName
            End Get
            Set(ByVal value As String)
                mShiftCalendarShiftName = value
            End Set
        End Property
        Private mShiftCalendarShiftDate As String = ""
        Public Property ShiftCalendarShiftDate() As String
            Get
                Return mShiftCalendarShiftDate
            End Get
            Set(ByVal value As String)
                mShiftCalendarShiftDate = value
            End Set
        End Property
    End Class

End Namespace
