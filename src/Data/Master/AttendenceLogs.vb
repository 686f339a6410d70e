Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace Data.Master
    ''' <summary>
    ''' One employee's attendance result for one date: punches, shift, lateness, leave, overtime and
    ''' the derived status. Some values are exposed through properties and some through public
    ''' fields. Nothing here computes or checks any value.
    ''' </summary>
    Public Class AttendenceLogs
#Region "Private Members"
        ''' <summary>
        ''' Stays 0 until a caller sets it, because nothing in this class assigns it.
        ''' </summary>
        Private mAttendanceLogId As Integer

        ''' <summary>
        ''' Unset Date and DateTime members read as Date.MinValue, not Nothing. A missing in or out
        ''' time must therefore be detected by comparing against that value.
        ''' </summary>
        Private mAttendanceDate As Date
        Private mEmployeeId As Integer
        ''' <summary>
        ''' Set independently of OutTime, Duration and FirstPunch, so changing one never refreshes
        ''' the others.
        ''' </summary>
        Private mInTime As Date
        ''' <summary>
        ''' Both device ids are Nothing until set. Keep each one paired with its time by hand,
        ''' because nothing links InDeviceId to InTime or OutDeviceId to OutTime.
        ''' </summary>
        Private mInDeviceId As String
        Private mOutTime As Date
        ''' <summary>
        ''' LastLogRecord and its device are public fields apart from InTime and OutTime; nothing
        ''' here sets one from the other.
        ''' </summary>
        Public LastLogRecord As Date
        ''' <summary>
        ''' Nothing until a caller sets it. Nothing keeps it in step with OutDeviceId or the
        ''' LogRecords list.
        ''' </summary>
        Public LastLogRecordDevice As String
        Private mOutDeviceId As String
        ''' <summary>
        ''' Durations, lateness and overtime are plain integers with no range check. This class does
        ''' not fix their unit, so keep it consistent with whatever fills them.
        ''' </summary>
        Private mDuration As Integer
        ''' <summary>
        ''' LateBy, EarlyBy and EarlyComingBy share no logic. Each is only what the caller last
        ''' stored, including a negative value.
        ''' </summary>
        Private mLateBy As Integer
        Private mEarlyBy As Integer
        Private mEarlyComingBy As Integer
        ''' <summary>
        ''' IsOnLeave and IsonSpecialOff are text, not Boolean, so tests must match the exact text
        ''' the caller writes.
        ''' </summary>
        Private mIsOnLeave As String
        ''' <summary>
        ''' Free text, held apart from LeaveTypeId. Setting one does not look up or update the
        ''' other.
        ''' </summary>
        Private mLeaveType As String
        Private mLeaveTypeId As Integer
        ''' <summary>
        ''' Double, so part days fit; SpecialOffDuration below is an Integer and cannot hold them.
        ''' </summary>
        Private mLeaveDuration As Double
        Private mLeaveRemarks As String
        ''' <summary>
        ''' A single string separate from the LogRecords list. Nothing keeps the two in step, so
        ''' code that fills one must fill the other itself.
        ''' </summary>
        Private mPunchRecords As String
        Private mShiftId As Integer
        ''' <summary>
        ''' Status and StatusCode are independent strings. Writing one never derives or clears the
        ''' other, so readers that use both need the caller to set both.
        ''' </summary>
        Private mStatus As String
        Private mStatusCode As String
        ''' <summary>
        ''' The three numbered status strings are independent and Nothing until set.
        ''' </summary>
        Private mP1Status As String
        Private mP2Status As String
        Private mP3Status As String
        Private mIsonSpecialOff As String
        Private mSpecialOffType As String
        Private mSpecialOffRemark As String
        ''' <summary>
        ''' An Integer, unlike the Double LeaveDuration above. A half-day value stored through an
        ''' Integer conversion is rounded, not kept as 0.5.
        ''' </summary>
        Private mSpecialOffDuration As Integer
        ''' <summary>
        ''' OverTime and OverTimeE are separate integers. Neither is computed from the other or from
        ''' Duration.
        ''' </summary>
        Private mOverTime As Integer
        Private mOverTimeE As Integer
        Private mDurationBeforeShiftBegintime As Integer
        ''' <summary>
        ''' VB identifiers ignore case, so this field and its property DurationAfterShiftEndtime
        ''' match whatever their spelling. A new member differing only in case from an existing one
        ''' would not compile.
        ''' </summary>
        Private mDurationafterShiftEndTime As Integer
        Private mEmployeeCode As String
        ''' <summary>
        ''' Starts as an empty list, so LogRecords can be added to straight away. Setting it
        ''' replaces the list with the caller's own instance.
        ''' </summary>
        Private mLogRecords As New ArrayList
        ''' <summary>
        ''' Stored apart from ShiftId. Setting either leaves the other unchanged.
        ''' </summary>
        Private mPreviousDayShift As Integer

        ''' <summary>
        ''' A public field, not derived from ShiftId, DurationBeforeShiftBegintime or
        ''' DurationAfterShiftEndtime. It is 0 until set.
        ''' </summary>
        Public ShiftDuration As Integer

        ''' <summary>
        ''' Double, so fractional counts such as 0.5 can be held.
        ''' </summary>
        Public Absent As Double
        ''' <summary>
        ''' Nothing ties Present to Absent. A caller can store values that do not add up to one day,
        ''' such as 0.5 and 0.
        ''' </summary>
        Public Present As Double
        ''' <summary>
        ''' DateTime and Date are the same type in VB. FirstPunch and lastPunch are still kept apart
        ''' from InTime and OutTime, and nothing copies between them.
        ''' </summary>
        Public FirstPunch As DateTime
        ''' <summary>
        ''' Because VB ignores case, callers may write LastPunch or lastPunch for this same field.
        ''' </summary>
        Public lastPunch As DateTime
        ''' <summary>
        ''' The Boolean flags from here on start as False and are only changed by callers.
        ''' </summary>
        Public IsMissedOutPunch As Boolean
        Public MarkWOandHAsAbsent As Boolean
        Public MarkAsAbsentForContiousdays As Boolean
        ''' <summary>
        ''' A plain counter with no upper bound. Nothing here increments or resets it between dates.
        ''' </summary>
        Public ContiousLateDays As Integer
        Public AbsentDayType As String
        ''' <summary>
        ''' Integers, not Booleans. Code testing them must agree with callers on which values mean
        ''' set.
        ''' </summary>
        Public Holiday As Integer
        Public WeeklyOff As Integer
        Public DOJ As Date
        Public DOR As Date
        Public EmployeeStatus As String
        ''' <summary>
        ''' All three flags are False on a new instance, so code that reads them before a caller
        ''' sets them sees False.
        ''' </summary>
        Public PrevdayIsAbsent As Boolean
        Public IsPreDayMarkAsAbsent As Boolean
        Public IsMarkAsAbsentIfBothPreAndSuffixDayAbsent As Boolean

        ''' <summary>
        ''' Integer, not Boolean, despite the Is prefix.
        ''' </summary>
        Private mIsFlexyShift As Integer

        ''' <summary>
        ''' 0 until set. Nothing here subtracts it from Duration or relates it to LateBy or EarlyBy.
        ''' </summary>
        Private mLossOfHours As Integer

        ''' <summary>
        ''' Company and department ids are text here while EmployeeId is an Integer, so compare them
        ''' as strings.
        ''' </summary>
        Public CompanyId As String
        Public DepartmentId As String
        Public EmployeeDeviceCode As String
        ''' <summary>
        ''' Both group ids read 0 until set. A test for an assigned group cannot tell 0 from unset.
        ''' </summary>
        Public HolidayGroup As Integer
        Public ShiftGroupId As Integer
#End Region

#Region "Public Properties"

#Region "Get Set"

        ''' <summary>
        ''' Accepts any Integer, including negatives. Code that tests it must agree with callers on
        ''' which values mean a flexible shift.
        ''' </summary>
        Public Property IsFlexyShift() As Integer
            Get
                Return mIsFlexyShift
            End Get
            Set(ByVal Value As Integer)
                mIsFlexyShift = Value
            End Set
        End Property

        Public Property AttendanceLogId() As Integer
            Get
                Return mAttendanceLogId
            End Get
            Set(ByVal Value As Integer)
                mAttendanceLogId = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the live list, not a copy, so items the caller adds or removes change this
        ''' object. The setter also accepts Nothing, after which the getter returns Nothing and an
        ''' Add call raises NullReferenceException. ArrayList holds Object, so nothing stops mixed
        ''' item types and readers must cast each item.
        ''' </summary>
        Public Property LogRecords() As ArrayList
            Get
                Return mLogRecords
            End Get
            Set(ByVal Value As ArrayList)
                mLogRecords = Value
            End Set
        End Property

        Public Property PreviousDayShift() As Integer
            Get
                Return mPreviousDayShift
            End Get
            Set(ByVal Value As Integer)
                mPreviousDayShift = Value
            End Set
        End Property

        Public Property EmployeeId() As Integer
            Get
                Return mEmployeeId
            End Get
            Set(ByVal Value As Integer)
                mEmployeeId = Value
            End Set
        End Property

        Public Property InDeviceId() As String
            Get
                Return mInDeviceId
            End Get
            Set(ByVal Value As String)
                mInDeviceId = Value
            End Set
        End Property

        Public Property OutDeviceId() As String
            Get
                Return mOutDeviceId
            End Get
            Set(ByVal Value As String)
                mOutDeviceId = Value
            End Set
        End Property

        Public Property LeaveTypeId() As Integer
            Get
                Return mLeaveTypeId
            End Get
            Set(ByVal Value As Integer)
                mLeaveTypeId = Value
            End Set
        End Property
        ''' <summary>
        ''' Plain storage with no link to InTime or OutTime. Moving either time leaves Duration at
        ''' its old value until a caller writes it again.
        ''' </summary>
        Public Property Duration() As Integer
            Get
                Return mDuration
            End Get
            Set(ByVal value As Integer)
                mDuration = value
            End Set
        End Property

        Public Property LateBy() As Integer
            Get
                Return mLateBy
            End Get
            Set(ByVal value As Integer)
                mLateBy = value
            End Set
        End Property

        Public Property EarlyBy() As Integer
            Get
                Return mEarlyBy
            End Get
            Set(ByVal value As Integer)
                mEarlyBy = value
            End Set
        End Property

        Public Property EarlyComingBy() As Integer
            Get
                Return mEarlyComingBy
            End Get
            Set(ByVal value As Integer)
                mEarlyComingBy = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing until set. VB's = operator treats Nothing and "" as equal, but String.Equals
        ''' does not, so the comparison chosen decides how an unset value is read.
        ''' </summary>
        Public Property IsOnLeave() As String
            Get
                Return mIsOnLeave
            End Get
            Set(ByVal value As String)
                mIsOnLeave = value
            End Set
        End Property

        ''' <summary>
        ''' Starts at 0.0 and accepts any Double, including negatives, with no check against
        ''' LeaveType.
        ''' </summary>
        Public Property LeaveDuration() As Double
            Get
                Return mLeaveDuration
            End Get
            Set(ByVal value As Double)
                mLeaveDuration = value
            End Set
        End Property

        Public Property ShiftId() As Integer
            Get
                Return mShiftId
            End Get
            Set(ByVal value As Integer)
                mShiftId = value
            End Set
        End Property

        Public Property OverTime() As Integer
            Get
                Return mOverTime
            End Get
            Set(ByVal value As Integer)
                mOverTime = value
            End Set
        End Property

        Public Property OverTimeE() As Integer
            Get
                Return mOverTimeE
            End Get
            Set(ByVal value As Integer)
                mOverTimeE = value
            End Set
        End Property

        ''' <summary>
        ''' Keeps the whole Date value including any time part. Two records for the same day compare
        ''' unequal if a caller stores different times.
        ''' </summary>
        Public Property AttendanceDate() As Date
            Get
                Return mAttendanceDate
            End Get
            Set(ByVal value As Date)
                mAttendanceDate = value
            End Set
        End Property

        ''' <summary>
        ''' Stored as given, with no check that it comes before OutTime or falls on AttendanceDate.
        ''' </summary>
        Public Property InTime() As Date
            Get
                Return mInTime
            End Get
            Set(ByVal value As Date)
                mInTime = value
            End Set
        End Property

        ''' <summary>
        ''' Stored as given. An OutTime earlier than InTime is accepted, and Duration is not
        ''' recomputed.
        ''' </summary>
        Public Property OutTime() As Date
            Get
                Return mOutTime
            End Get
            Set(ByVal value As Date)
                mOutTime = value
            End Set
        End Property

        Public Property LeaveType() As String
            Get
                Return mLeaveType
            End Get
            Set(ByVal value As String)
                mLeaveType = value
            End Set
        End Property

        Public Property LeaveRemarks() As String
            Get
                Return mLeaveRemarks
            End Get
            Set(ByVal value As String)
                mLeaveRemarks = value
            End Set
        End Property

        ''' <summary>
        ''' Holds whatever text the caller builds. This class neither parses it nor checks it
        ''' against LogRecords.
        ''' </summary>
        Public Property PunchRecords() As String
            Get
                Return mPunchRecords
            End Get
            Set(ByVal value As String)
                mPunchRecords = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing until set. As with IsOnLeave, the choice between = and String.Equals decides
        ''' whether an unset Status equals "".
        ''' </summary>
        Public Property Status() As String
            Get
                Return mStatus
            End Get
            Set(ByVal value As String)
                mStatus = value
            End Set
        End Property

        Public Property StatusCode() As String
            Get
                Return mStatusCode
            End Get
            Set(ByVal value As String)
                mStatusCode = value
            End Set
        End Property

        Public Property P1Status() As String
            Get
                Return mP1Status
            End Get
            Set(ByVal value As String)
                mP1Status = value
            End Set
        End Property

        Public Property P2Status() As String
            Get
                Return mP2Status
            End Get
            Set(ByVal value As String)
                mP2Status = value
            End Set
        End Property

        Public Property P3Status() As String
            Get
                Return mP3Status
            End Get
            Set(ByVal value As String)
                mP3Status = value
            End Set
        End Property

        ''' <summary>
        ''' Text, so a test against one spelling misses any other spelling a caller wrote.
        ''' </summary>
        Public Property IsonSpecialOff() As String
            Get
                Return mIsonSpecialOff
            End Get
            Set(ByVal value As String)
                mIsonSpecialOff = value
            End Set
        End Property

        Public Property SpecialOffType() As String
            Get
                Return mSpecialOffType
            End Get
            Set(ByVal value As String)
                mSpecialOffType = value
            End Set
        End Property

        Public Property SpecialOffRemark() As String
            Get
                Return mSpecialOffRemark
            End Get
            Set(ByVal value As String)
                mSpecialOffRemark = value
            End Set
        End Property

        ''' <summary>
        ''' Integer storage, so any fractional value a caller converts in is rounded before it is
        ''' kept.
        ''' </summary>
        Public Property SpecialOffDuration() As Integer
            Get
                Return mSpecialOffDuration
            End Get
            Set(ByVal value As Integer)
                mSpecialOffDuration = value
            End Set
        End Property

        Public Property DurationBeforeShiftBegintime() As Integer
            Get
                Return mDurationBeforeShiftBegintime
            End Get
            Set(ByVal value As Integer)
                mDurationBeforeShiftBegintime = value
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes mDurationafterShiftEndTime. Its spelling differs from the property's
        ''' only in case, which VB ignores.
        ''' </summary>
        Public Property DurationAfterShiftEndtime() As Integer
            Get
                Return mDurationafterShiftEndTime
            End Get
            Set(ByVal value As Integer)
                mDurationafterShiftEndTime = value
            End Set
        End Property

        Public Property EmployeeCode() As String
            Get
                Return mEmployeeCode
            End Get
            Set(ByVal value As String)
                mEmployeeCode = value
            End Set
        End Property
        ''' <summary>
        ''' Independent of Duration, LateBy and EarlyBy. It holds only what the caller last set.
        ''' </summary>
        Public Property LossOfHours() As Integer
            Get
                Return mLossOfHours
            End Get
            Set(ByVal Value As Integer)
                mLossOfHours = Value
            End Set
        End Property
#End Region

#End Region

    End Class
End Namespace
