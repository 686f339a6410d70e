Namespace Data.Master
''' <summary>
''' Rotation pattern for employees, made of begin and end dates, weekly-off settings and up to 31
''' per-day entries. Each day has a text slot (DayN) and an Integer slot (ShiftIdN), and nothing
''' here keeps the two consistent.
''' </summary>
Public Class ShiftRotationMaster
    ''' <summary>
    ''' Holds the record's key. A new object reads 0 here, so this class cannot tell an id that was
    ''' never assigned from one that is 0.
    ''' </summary>
    Private mShiftRotationMasterId As Integer
    Public Property ShiftRotationMasterId() As Integer
        Get
            Return mShiftRotationMasterId
        End Get
        Set(ByVal value As Integer)
            ' Any Integer is accepted, including zero and negative values. This class does not
            ' check whether the id is unique.
            mShiftRotationMasterId = value
        End Set
    End Property

    ''' <summary>
    ''' A string field starts as Nothing, and the getter returns exactly what was stored. Nothing
    ''' and an empty string therefore stay distinct for callers.
    ''' </summary>
    Private mShiftRotationMasterName As String
    Public Property ShiftRotationMasterName() As String
        Get
            Return mShiftRotationMasterName
        End Get
        Set(ByVal value As String)
            mShiftRotationMasterName = value
        End Set
    End Property

    ''' <summary>
    ''' A single shift id held alongside the 31 per-day ids and Shiftidlist. This class does not
    ''' relate them.
    ''' </summary>
    Private mShiftId As Integer
    Public Property ShiftId() As Integer
        Get
            ' Reads 0 on a fresh object, which is the same value an explicit id of 0 would give.
            Return mShiftId
        End Get
        Set(ByVal value As Integer)
            mShiftId = value
        End Set
    End Property

    ''' <summary>
    ''' Free text with no allowed values enforced here. Callers decide which of the day or shift
    ''' fields apply for each type.
    ''' </summary>
    Private mShiftRotationMasterType As String
    Public Property ShiftRotationMasterType() As String
        Get
            Return mShiftRotationMasterType
        End Get
        Set(ByVal value As String)
            ' The value is stored exactly as passed. Two type values that differ only in case or
            ' surrounding spaces are kept as different strings, and any comparison is left to
            ' callers.
            mShiftRotationMasterType = value
        End Set
    End Property

    ''' <summary>
    ''' Unset Date fields hold Date's default value, not Nothing. No check is made here that
    ''' BeginDay comes before EndDay.
    ''' </summary>
    Private mBeginDay As Date
    Public Property BeginDay() As Date
        Get
            Return mBeginDay
        End Get
        Set(ByVal value As Date)
            ' Date is a value type, so the setter keeps its own copy, and later changes to the
            ' caller's variable do not reach this field. Any time of day in the value is kept too,
            ' so a BeginDay at 14:00 is not equal to the same date at midnight.
            mBeginDay = value
        End Set
    End Property

    ''' <summary>
    ''' When unset, this reads as Date.MinValue, which is midnight on 1 January of year 1. A caller
    ''' that looks for a missing end date has to test for that value.
    ''' </summary>
    Private mEndDay As Date
    Public Property EndDay() As Date
        Get
            Return mEndDay
        End Get
        Set(ByVal value As Date)
            ' The setter takes the value as given and does not compare it with BeginDay, so an
            ' EndDay of the 5th after a BeginDay of the 10th is stored unchanged.
            mEndDay = value
        End Set
    End Property

    ''' <summary>
    ''' Left as Nothing when unset.
    ''' </summary>
    Private mShiftSName As String
    Public Property ShiftSName() As String
        Get
            ' Returns the stored reference unchanged. Calling a string method such as Trim on the
            ' result before this property is set raises a NullReferenceException.
            Return mShiftSName
        End Get
        Set(ByVal value As String)
            mShiftSName = value
        End Set
    End Property

    ''' <summary>
    ''' Weekly-off settings are all strings with no parsing or validation. Their allowed values are
    ''' agreed with callers.
    ''' </summary>
    Private mWeeklyOff1 As String
    Public Property WeeklyOff1() As String
        Get
            Return mWeeklyOff1
        End Get
        Set(ByVal value As String)
            ' Nothing here pairs WeeklyOff1 with WhichDayWeeklyOff1. Each is set and read on its
            ' own, so updating one leaves the other as it was.
            mWeeklyOff1 = value
        End Set
    End Property

    ''' <summary>
    ''' Independent of WeeklyOff1. Clearing or changing the first setting leaves this one as it was.
    ''' </summary>
    Private mWeeklyOff2 As String
    Public Property WeeklyOff2() As String
        Get
            Return mWeeklyOff2
        End Get
        Set(ByVal value As String)
            mWeeklyOff2 = value
        End Set
    End Property

    ''' <summary>
    ''' A string rather than a Boolean, so any text is accepted, including values that callers may
    ''' not recognise.
    ''' </summary>
    Private mSundayWeeklyOff As String
    Public Property SundayWeeklyOff() As String
        Get
            Return mSundayWeeklyOff
        End Get
        Set(ByVal value As String)
            ' Any text is stored as given. For instance, "True" and "true" are two different
            ' strings here, and turning either into a yes or no is done by callers.
            mSundayWeeklyOff = value
        End Set
    End Property

    ''' <summary>
    ''' Separate from WhichSaturDay. Setting this neither fills in nor clears which Saturday
    ''' applies.
    ''' </summary>
    Private mSaturdayWeeklyOff As String
    Public Property SaturdayWeeklyOff() As String
        Get
            Return mSaturdayWeeklyOff
        End Get
        Set(ByVal value As String)
            mSaturdayWeeklyOff = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as text, not a number, and stored as given.
    ''' </summary>
    Private mWhichSaturDay As String
    Public Property WhichSaturDay() As String
        Get
            ' Because this is text, a caller that needs a number must parse it. A non-numeric
            ' value makes Integer.Parse throw in that caller, while this property accepted it
            ' without complaint.
            Return mWhichSaturDay
        End Get
        Set(ByVal value As String)
            mWhichSaturDay = value
        End Set
    End Property

    ''' <summary>
    ''' The two weekly-off day fields are independent. Nothing prevents both naming the same day.
    ''' </summary>
    Private mWhichDayWeeklyOff1 As String
    Public Property WhichDayWeeklyOff1() As String
        Get
            Return mWhichDayWeeklyOff1
        End Get
        Set(ByVal value As String)
            mWhichDayWeeklyOff1 = value
        End Set
    End Property

    ''' <summary>
    ''' Like WhichDayWeeklyOff1, this is Nothing until set. Code that reads both has to handle
    ''' either one being Nothing on its own.
    ''' </summary>
    Private mWhichDayWeeklyOff2 As String
    Public Property WhichDayWeeklyOff2() As String
        Get
            Return mWhichDayWeeklyOff2
        End Get
        Set(ByVal value As String)
            mWhichDayWeeklyOff2 = value
        End Set
    End Property

    ''' <summary>
    ''' Several shift ids in one string, separate from ShiftId and ShiftId1 to ShiftId31. Nothing
    ''' here ties them together, and the separator is not fixed by this class.
    ''' </summary>
    Private mShiftidlist As String
    Public Property Shiftidlist() As String
        Get
            Return mShiftidlist
        End Get
        Set(ByVal value As String)
            ' The string is not split or parsed when assigned. A malformed list is noticed, if at
            ' all, only by the code that later breaks it apart.
            mShiftidlist = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing until assigned, so callers must create the list. ArrayList is untyped. The misspelt
    ''' name is the public name, and renaming it breaks callers.
    ''' </summary>
    Private mEmplyeeIdList As ArrayList
    Public Property EmplyeeIdList() As ArrayList
        Get
            ' Returns the same ArrayList instance that this object holds. Calling Add or Remove on
            ' the returned list changes this object's contents directly. Before a list is
            ' assigned, that call raises a NullReferenceException.
            Return mEmplyeeIdList
        End Get
        Set(ByVal value As ArrayList)
            ' Only the reference is stored. If two rotation objects are given the same list, they
            ' share it, and adding an employee id through one shows up in the other. Items come
            ' back as Object, so an Integer 5 and a String "5" are separate entries.
            mEmplyeeIdList = value
        End Set
    End Property

    ''' <summary>
    ''' 31 slots cover the longest month. Slots past the actual month length are neither cleared nor
    ''' checked here.
    ''' </summary>
    Private mDay1 As String
    ''' <summary>
    ''' The class has no array or indexer over the 31 days. Code that walks the month has to map a
    ''' day number to the named properties itself, for example day 5 to Day5 and ShiftId5.
    ''' </summary>
    Public Property Day1() As String
        Get
            Return mDay1
        End Get
        Set(ByVal value As String)
            ' Stored as given. An empty string and Nothing are both possible values here and stay
            ' distinct.
            mDay1 = value
        End Set
    End Property

    Private mDay2 As String
    Public Property Day2() As String
        Get
            Return mDay2
        End Get
        Set(ByVal value As String)
            ' Like every DayN setter, this writes only its own field. Assigning Day2 changes
            ' neither Day1 nor Day3, so filling a run of days takes one assignment per day.
            mDay2 = value
        End Set
    End Property

    Private mDay3 As String
    Public Property Day3() As String
        Get
            Return mDay3
        End Get
        Set(ByVal value As String)
            mDay3 = value
        End Set
    End Property

    Private mDay4 As String
    Public Property Day4() As String
        Get
            Return mDay4
        End Get
        Set(ByVal value As String)
            mDay4 = value
        End Set
    End Property

    Private mDay5 As String
    Public Property Day5() As String
        Get
            Return mDay5
        End Get
        Set(ByVal value As String)
            mDay5 = value
        End Set
    End Property

    Private mDay6 As String
    Public Property Day6() As String
        Get
            Return mDay6
        End Get
        Set(ByVal value As String)
            mDay6 = value
        End Set
    End Property

    Private mDay7 As String
    Public Property Day7() As String
        Get
            Return mDay7
        End Get
        Set(ByVal value As String)
            mDay7 = value
        End Set
    End Property

    Private mDay8 As String
    Public Property Day8() As String
        Get
            Return mDay8
        End Get
        Set(ByVal value As String)
            mDay8 = value
        End Set
    End Property

    Private mDay9 As String
    Public Property Day9() As String
        Get
            Return mDay9
        End Get
        Set(ByVal value As String)
            mDay9 = value
        End Set
    End Property

    Private mDay10 As String
    Public Property Day10() As String
        Get
            Return mDay10
        End Get
        Set(ByVal value As String)
            mDay10 = value
        End Set
    End Property

    Private mDay11 As String
    Public Property Day11() As String
        Get
            Return mDay11
        End Get
        Set(ByVal value As String)
            mDay11 = value
        End Set
    End Property

    Private mDay12 As String
    Public Property Day12() As String
        Get
            Return mDay12
        End Get
        Set(ByVal value As String)
            mDay12 = value
        End Set
    End Property

    Private mDay13 As String
    Public Property Day13() As String
        Get
            Return mDay13
        End Get
        Set(ByVal value As String)
            mDay13 = value
        End Set
    End Property

    Private mDay14 As String
    Public Property Day14() As String
        Get
            Return mDay14
        End Get
        Set(ByVal value As String)
            mDay14 = value
        End Set
    End Property

    Private mDay15 As String
    Public Property Day15() As String
        Get
            Return mDay15
        End Get
        Set(ByVal value As String)
            mDay15 = value
        End Set
    End Property

    Private mDay16 As String
    Public Property Day16() As String
        Get
            Return mDay16
        End Get
        Set(ByVal value As String)
            mDay16 = value
        End Set
    End Property

    Private mDay17 As String
    Public Property Day17() As String
        Get
            Return mDay17
        End Get
        Set(ByVal value As String)
            mDay17 = value
        End Set
    End Property

    Private mDay18 As String
    Public Property Day18() As String
        Get
            Return mDay18
        End Get
        Set(ByVal value As String)
            mDay18 = value
        End Set
    End Property

    Private mDay19 As String
    Public Property Day19() As String
        Get
            Return mDay19
        End Get
        Set(ByVal value As String)
            mDay19 = value
        End Set
    End Property

    Private mDay20 As String
    Public Property Day20() As String
        Get
            Return mDay20
        End Get
        Set(ByVal value As String)
            mDay20 = value
        End Set
    End Property

    Private mDay21 As String
    Public Property Day21() As String
        Get
            Return mDay21
        End Get
        Set(ByVal value As String)
            mDay21 = value
        End Set
    End Property

    Private mDay22 As String
    Public Property Day22() As String
        Get
            Return mDay22
        End Get
        Set(ByVal value As String)
            mDay22 = value
        End Set
    End Property

    Private mDay23 As String
    Public Property Day23() As String
        Get
            Return mDay23
        End Get
        Set(ByVal value As String)
            mDay23 = value
        End Set
    End Property

    Private mDay24 As String
    Public Property Day24() As String
        Get
            Return mDay24
        End Get
        Set(ByVal value As String)
            mDay24 = value
        End Set
    End Property

    Private mDay25 As String
    Public Property Day25() As String
        Get
            Return mDay25
        End Get
        Set(ByVal value As String)
            mDay25 = value
        End Set
    End Property

    Private mDay26 As String
    Public Property Day26() As String
        Get
            Return mDay26
        End Get
        Set(ByVal value As String)
            mDay26 = value
        End Set
    End Property

    Private mDay27 As String
    Public Property Day27() As String
        Get
            Return mDay27
        End Get
        Set(ByVal value As String)
            mDay27 = value
        End Set
    End Property

    ''' <summary>
    ''' Day28 is the last slot that falls on a date in every month. In a 28-day February, Day29 to
    ''' Day31 match no date at all.
    ''' </summary>
    Private mDay28 As String
    Public Property Day28() As String
        Get
            Return mDay28
        End Get
        Set(ByVal value As String)
            mDay28 = value
        End Set
    End Property

    ''' <summary>
    ''' In a leap-year February, Day29 is a real date. Whether it applies depends on the month and
    ''' year being scheduled, and this class does not work that out.
    ''' </summary>
    Private mDay29 As String
    Public Property Day29() As String
        Get
            Return mDay29
        End Get
        Set(ByVal value As String)
            mDay29 = value
        End Set
    End Property

    Private mDay30 As String
    Public Property Day30() As String
        Get
            Return mDay30
        End Get
        Set(ByVal value As String)
            mDay30 = value
        End Set
    End Property

    ''' <summary>
    ''' In a 30-day month such as April, Day31 still returns whatever it was last given, or Nothing.
    ''' Readers need the month length to know whether to skip it.
    ''' </summary>
    Private mDay31 As String
    Public Property Day31() As String
        Get
            Return mDay31
        End Get
        Set(ByVal value As String)
            mDay31 = value
        End Set
    End Property

    ''' <summary>
    ''' Integer slots default to 0, so this class alone cannot tell an unset day from one set to id
    ''' 0.
    ''' </summary>
    Private mShiftId1 As Integer
    Public Property ShiftId1() As Integer
        Get
            Return mShiftId1
        End Get
        Set(ByVal value As Integer)
            ' Writing ShiftId1 leaves Day1 unchanged. A caller that changes a day's shift id must
            ' also assign Day1 itself if that text is meant to match.
            mShiftId1 = value
        End Set
    End Property

    Private mShiftId2 As Integer
    Public Property ShiftId2() As Integer
        Get
            Return mShiftId2
        End Get
        Set(ByVal value As Integer)
            mShiftId2 = value
        End Set
    End Property

    Private mShiftId3 As Integer
    Public Property ShiftId3() As Integer
        Get
            Return mShiftId3
        End Get
        Set(ByVal value As Integer)
            mShiftId3 = value
        End Set
    End Property

    Private mShiftId4 As Integer
    Public Property ShiftId4() As Integer
        Get
            Return mShiftId4
        End Get
        Set(ByVal value As Integer)
            mShiftId4 = value
        End Set
    End Property

    Private mShiftId5 As Integer
    Public Property ShiftId5() As Integer
        Get
            Return mShiftId5
        End Get
        Set(ByVal value As Integer)
            mShiftId5 = value
        End Set
    End Property

    Private mShiftId6 As Integer
    Public Property ShiftId6() As Integer
        Get
            Return mShiftId6
        End Get
        Set(ByVal value As Integer)
            mShiftId6 = value
        End Set
    End Property

    Private mShiftId7 As Integer
    Public Property ShiftId7() As Integer
        Get
            Return mShiftId7
        End Get
        Set(ByVal value As Integer)
            mShiftId7 = value
        End Set
    End Property

    Private mShiftId8 As Integer
    Public Property ShiftId8() As Integer
        Get
            Return mShiftId8
        End Get
        Set(ByVal value As Integer)
            mShiftId8 = value
        End Set
    End Property

    Private mShiftId9 As Integer
    Public Property ShiftId9() As Integer
        Get
            Return mShiftId9
        End Get
        Set(ByVal value As Integer)
            mShiftId9 = value
        End Set
    End Property

    Private mShiftId10 As Integer
    Public Property ShiftId10() As Integer
        Get
            Return mShiftId10
        End Get
        Set(ByVal value As Integer)
            ' Like the other per-day ids, this setter takes any Integer, including zero and
            ' negative values. No lookup checks that the id names an existing shift.
            mShiftId10 = value
        End Set
    End Property

    Private mShiftId11 As Integer
    Public Property ShiftId11() As Integer
        Get
            Return mShiftId11
        End Get
        Set(ByVal value As Integer)
            mShiftId11 = value
        End Set
    End Property

    Private mShiftId12 As Integer
    Public Property ShiftId12() As Integer
        Get
            Return mShiftId12
        End Get
        Set(ByVal value As Integer)
            mShiftId12 = value
        End Set
    End Property

    Private mShiftId13 As Integer
    Public Property ShiftId13() As Integer
        Get
            Return mShiftId13
        End Get
        Set(ByVal value As Integer)
            mShiftId13 = value
        End Set
    End Property

    Private mShiftId14 As Integer
    Public Property ShiftId14() As Integer
        Get
            Return mShiftId14
        End Get
        Set(ByVal value As Integer)
            mShiftId14 = value
        End Set
    End Property

    Private mShiftId15 As Integer
    Public Property ShiftId15() As Integer
        Get
            Return mShiftId15
        End Get
        Set(ByVal value As Integer)
            mShiftId15 = value
        End Set
    End Property

    Private mShiftId16 As Integer
    Public Property ShiftId16() As Integer
        Get
            Return mShiftId16
        End Get
        Set(ByVal value As Integer)
            mShiftId16 = value
        End Set
    End Property

    Private mShiftId17 As Integer
    Public Property ShiftId17() As Integer
        Get
            Return mShiftId17
        End Get
        Set(ByVal value As Integer)
            mShiftId17 = value
        End Set
    End Property

    Private mShiftId18 As Integer
    Public Property ShiftId18() As Integer
        Get
            Return mShiftId18
        End Get
        Set(ByVal value As Integer)
            ' Each ShiftIdN is independent of its neighbours. Setting ShiftId18 does not carry
            ' forward into ShiftId19, so a repeating pattern has to be written into every day
            ' explicitly.
            mShiftId18 = value
        End Set
    End Property

    Private mShiftId19 As Integer
    Public Property ShiftId19() As Integer
        Get
            Return mShiftId19
        End Get
        Set(ByVal value As Integer)
            mShiftId19 = value
        End Set
    End Property

    Private mShiftId20 As Integer
    Public Property ShiftId20() As Integer
        Get
            Return mShiftId20
        End Get
        Set(ByVal value As Integer)
            mShiftId20 = value
        End Set
    End Property

    Private mShiftId21 As Integer
    Public Property ShiftId21() As Integer
        Get
            Return mShiftId21
        End Get
        Set(ByVal value As Integer)
            mShiftId21 = value
        End Set
    End Property

    Private mShiftId22 As Integer
    Public Property ShiftId22() As Integer
        Get
            Return mShiftId22
        End Get
        Set(ByVal value As Integer)
            mShiftId22 = value
        End Set
    End Property

    Private mShiftId23 As Integer
    Public Property ShiftId23() As Integer
        Get
            Return mShiftId23
        End Get
        Set(ByVal value As Integer)
            mShiftId23 = value
        End Set
    End Property

    Private mShiftId24 As Integer
    Public Property ShiftId24() As Integer
        Get
            Return mShiftId24
        End Get
        Set(ByVal value As Integer)
            mShiftId24 = value
        End Set
    End Property

    Private mShiftId25 As Integer
    Public Property ShiftId25() As Integer
        Get
            Return mShiftId25
        End Get
        Set(ByVal value As Integer)
            mShiftId25 = value
        End Set
    End Property

    Private mShiftId26 As Integer
    Public Property ShiftId26() As Integer
        Get
            Return mShiftId26
        End Get
        Set(ByVal value As Integer)
            mShiftId26 = value
        End Set
    End Property

    Private mShiftId27 As Integer
    Public Property ShiftId27() As Integer
        Get
            Return mShiftId27
        End Get
        Set(ByVal value As Integer)
            mShiftId27 = value
        End Set
    End Property

    Private mShiftId28 As Integer
    Public Property ShiftId28() As Integer
        Get
            Return mShiftId28
        End Get
        Set(ByVal value As Integer)
            mShiftId28 = value
        End Set
    End Property

    ''' <summary>
    ''' ShiftId29 to ShiftId31 are set and read whatever the month. For a 28-day month they may
    ''' still hold ids from earlier assignments, or 0 if never set.
    ''' </summary>
    Private mShiftId29 As Integer
    Public Property ShiftId29() As Integer
        Get
            Return mShiftId29
        End Get
        Set(ByVal value As Integer)
            mShiftId29 = value
        End Set
    End Property

    Private mShiftId30 As Integer
    Public Property ShiftId30() As Integer
        Get
            Return mShiftId30
        End Get
        Set(ByVal value As Integer)
            mShiftId30 = value
        End Set
    End Property

    ''' <summary>
    ''' This is the last per-day id. There is no ShiftId32, so a loop that builds property names
    ''' from day numbers must stop at 31.
    ''' </summary>
    Private mShiftId31 As Integer
    Public Property ShiftId31() As Integer
        Get
            ' Returns 0 when unset. Because 0 is also a valid Integer id, a reader cannot tell
            ' from this value alone whether day 31 was scheduled.
            Return mShiftId31
        End Get
        Set(ByVal value As Integer)
            mShiftId31 = value
        End Set
    End Property

End Class
End Namespace
