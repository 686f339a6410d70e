' Describes one work shift: its names and type, its begin and end times with up to two breaks,
' punch windows, partial-day and grace-time settings, and status values. Times are kept twice,
' once as strings and once as DateTime values. No member here converts between the two forms or
' keeps them in step, so code that sets ShiftBeginTime must also set ShiftBeginDateTime itself if
' it needs both. The string fields start as "", except the two punch durations, which start as
' "0", and the Integer durations start at 0, so a new Shift reads as empty rather than Nothing.
Namespace Data.Master

    Public Class Shift
        Private mShiftId As Integer
        Public Property ShiftId() As Integer
            Get
                Return mShiftId
            End Get
            Set(ByVal value As Integer)
                mShiftId = value
            End Set
        End Property

        ''' <summary>
        ''' Starting at "" rather than Nothing means that Length or a comparison with "" behaves the
        ''' same on a new object as on one loaded with an empty name.
        ''' </summary>
        Private mShiftFullName As String = ""
        Public Property ShiftFullName() As String
            Get
                Return mShiftFullName
            End Get
            Set(ByVal value As String)
                mShiftFullName = value
            End Set
        End Property

        Private mShiftShortName As String = ""
        Public Property ShiftShortName() As String
            Get
                Return mShiftShortName
            End Get
            Set(ByVal value As String)
                mShiftShortName = value
            End Set
        End Property

        Private mShiftType As String = ""
        Public Property ShiftType() As String
            Get
                Return mShiftType
            End Get
            Set(ByVal value As String)
                mShiftType = value
            End Set
        End Property

        ''' <summary>
        ''' Text form of the start time; its format is not checked here, and it is independent of
        ''' ShiftBeginDateTime below.
        ''' </summary>
        Private mShiftBeginTime As String = ""
        Public Property ShiftBeginTime() As String
            Get
                Return mShiftBeginTime
            End Get
            Set(ByVal value As String)
                mShiftBeginTime = value
            End Set
        End Property

        Private mShiftEndTime As String = ""
        Public Property ShiftEndTime() As String
            Get
                Return mShiftEndTime
            End Get
            Set(ByVal value As String)
                mShiftEndTime = value
            End Set
        End Property

        ''' <summary>
        ''' Break1BeginTime belongs with the Break1 flag, but the setter does not require Break1 to
        ''' be True, and setting Break1 to False does not clear these times.
        ''' </summary>
        Private mBreak1BeginTime As String = ""
        Public Property Break1BeginTime() As String
            Get
                Return mBreak1BeginTime
            End Get
            Set(ByVal value As String)
                mBreak1BeginTime = value
            End Set
        End Property

        Private mBreak1EndTime As String = ""
        Public Property Break1EndTime() As String
            Get
                Return mBreak1EndTime
            End Get
            Set(ByVal value As String)
                mBreak1EndTime = value
            End Set
        End Property

        Private mBreak2BeginTime As String = ""
        Public Property Break2BeginTime() As String
            Get
                Return mBreak2BeginTime
            End Get
            Set(ByVal value As String)
                mBreak2BeginTime = value
            End Set
        End Property

        Private mBreak2EndTime As String = ""
        Public Property Break2EndTime() As String
            Get
                Return mBreak2EndTime
            End Get
            Set(ByVal value As String)
                mBreak2EndTime = value
            End Set
        End Property

        ''' <summary>
        ''' The break flags start False. Clearing one leaves that break's times and duration as they
        ''' were, so readers must check the flag before using those values.
        ''' </summary>
        Private mBreak1 As Boolean
        Public Property Break1() As Boolean
            Get
                Return mBreak1
            End Get
            Set(ByVal value As Boolean)
                mBreak1 = value
            End Set
        End Property

        Private mBreak2 As Boolean
        Public Property Break2() As Boolean
            Get
                Return mBreak2
            End Get
            Set(ByVal value As Boolean)
                mBreak2 = value
            End Set
        End Property

        ''' <summary>
        ''' Held as an Integer rather than a Boolean, so any value is stored as given; a new object
        ''' starts at 0.
        ''' </summary>
        Private mPreviousDay As Integer
        Public Property PreviousDay() As Integer
            Get
                Return mPreviousDay
            End Get
            Set(ByVal value As Integer)
                mPreviousDay = value
            End Set
        End Property

        ''' <summary>
        ''' A DateTime that is never set holds the type's default, midnight on 1 January of year 1.
        ''' If only one end of a span is assigned, subtracting the other gives a span of about two
        ''' thousand years for a present-day date, not an error.
        ''' </summary>
        Private mShiftBeginDateTime As DateTime
        Public Property ShiftBeginDateTime() As DateTime
            Get
                Return mShiftBeginDateTime
            End Get
            Set(ByVal value As DateTime)
                mShiftBeginDateTime = value
            End Set
        End Property

        Private mShiftEndDateTime As DateTime
        Public Property ShiftEndDateTime() As DateTime
            Get
                Return mShiftEndDateTime
            End Get
            Set(ByVal value As DateTime)
                mShiftEndDateTime = value
            End Set
        End Property

        ''' <summary>
        ''' The break DateTime fields are set apart from Break1BeginTime and Break1Duration; none of
        ''' them is filled from the others here.
        ''' </summary>
        Private mBreak1BeginDateTime As DateTime
        Public Property Break1BeginDateTime() As DateTime
            Get
                Return mBreak1BeginDateTime
            End Get
            Set(ByVal value As DateTime)
                mBreak1BeginDateTime = value
            End Set
        End Property

        Private mBreak1EndDateTime As DateTime
        Public Property Break1EndDateTime() As DateTime
            Get
                Return mBreak1EndDateTime
            End Get
            Set(ByVal value As DateTime)
                mBreak1EndDateTime = value
            End Set
        End Property

        Private mBreak2BeginDateTime As DateTime
        Public Property Break2BeginDateTime() As DateTime
            Get
                Return mBreak2BeginDateTime
            End Get
            Set(ByVal value As DateTime)
                mBreak2BeginDateTime = value
            End Set
        End Property

        Private mBreak2EndDateTime As DateTime
        Public Property Break2EndDateTime() As DateTime
            Get
                Return mBreak2EndDateTime
            End Get
            Set(ByVal value As DateTime)
                mBreak2EndDateTime = value
            End Set
        End Property

        ''' <summary>
        ''' Durations are whole Integers starting at 0; no member here computes them from the begin
        ''' and end values, so they stay 0 until a caller assigns them.
        ''' </summary>
        Private mShiftDuration As Integer = 0
        Public Property ShiftDuration() As Integer
            Get
                Return mShiftDuration
            End Get
            Set(ByVal value As Integer)
                mShiftDuration = value
            End Set
        End Property

        Private mBreak1Duration As Integer = 0
        Public Property Break1Duration() As Integer
            Get
                Return mBreak1Duration
            End Get
            Set(ByVal value As Integer)
                mBreak1Duration = value
            End Set
        End Property

        Private mBreak2Duration As Integer = 0
        Public Property Break2Duration() As Integer
            Get
                Return mBreak2Duration
            End Get
            Set(ByVal value As Integer)
                mBreak2Duration = value
            End Set
        End Property

        ''' <summary>
        ''' The Integer literal 0 is converted to the string "0" when the object is built, so unlike
        ''' the other text fields these two start as "0", not "".
        ''' </summary>
        Private mPunchBeginDuration As String = 0
        Public Property PunchBeginDuration() As String
            Get
                Return mPunchBeginDuration
            End Get
            Set(ByVal value As String)
                mPunchBeginDuration = value
            End Set
        End Property

        ''' <summary>
        ''' Starts as "0" like PunchBeginDuration; since it is a string, any text can be assigned
        ''' without a numeric check.
        ''' </summary>
        Private mpunchEndDuration As String = 0
        Public Property punchEndDuration() As String
            Get
                Return mpunchEndDuration
            End Get
            Set(ByVal value As String)
                mpunchEndDuration = value
            End Set
        End Property

        ''' <summary>
        ''' Starts False; PartialDay and its begin and end times keep their values whatever this
        ''' flag says.
        ''' </summary>
        Private mIsPartialDayApplicable As Boolean
        Public Property IsPartialDayApplicable() As Boolean
            Get
                Return mIsPartialDayApplicable
            End Get
            Set(ByVal value As Boolean)
                mIsPartialDayApplicable = value
            End Set
        End Property

        Private mPartialDay As String = ""
        Public Property PartialDay() As String
            Get
                Return mPartialDay
            End Get
            Set(ByVal value As String)
                mPartialDay = value
            End Set
        End Property

        Private mPartialDayBeginTime As String = ""
        Public Property PartialDayBeginTime() As String
            Get
                Return mPartialDayBeginTime
            End Get
            Set(ByVal value As String)
                mPartialDayBeginTime = value
            End Set
        End Property

        Private mPartialDayEndTime As String = ""
        Public Property PartialDayEndTime() As String
            Get
                Return mPartialDayEndTime
            End Get
            Set(ByVal value As String)
                mPartialDayEndTime = value
            End Set
        End Property

        ''' <summary>
        ''' Starts False; GraceTime is returned unchanged whatever this flag holds.
        ''' </summary>
        Private mIsGraceTimeApplicable As Boolean
        Public Property IsGraceTimeApplicable() As Boolean
            Get
                Return mIsGraceTimeApplicable
            End Get
            Set(ByVal value As Boolean)
                mIsGraceTimeApplicable = value
            End Set
        End Property

        ''' <summary>
        ''' GraceTime is text starting as "" with no "0" default applied, so a caller converting it
        ''' to a number must handle the empty case itself.
        ''' </summary>
        Private mGraceTime As String = ""
        Public Property GraceTime() As String
            Get
                Return mGraceTime
            End Get
            Set(ByVal value As String)
                mGraceTime = value
            End Set
        End Property

        ''' <summary>
        ''' Stored as given with no range check; a new object starts at 0.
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


        ''' <summary>
        ''' An Integer rather than a Boolean, so any value passes through unchanged; a new object
        ''' starts at 0.
        ''' </summary>
        Private mFlexibleShift As Integer
        Public Property FlexibleShift() As Integer
            Get
                Return mFlexibleShift
            End Get
            Set(ByVal value As Integer)
                mFlexibleShift = value
            End Set
        End Property
    End Class

End Namespace
