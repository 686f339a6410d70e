' Holds one employee category's attendance rules, almost all stored as text: overtime limits,
' grace times, half-day and absent-day thresholds, weekly offs, punch handling and comp-off
' transfer flags. Most properties pass their field straight through. A group of getters
' substitutes a default when the stored text is empty: WeeklyOff1 falls back to "0", WeeklyOff2 to
' "6", and several flag and minute values to "0". Some of those getters write the default back
' into the field, while others only return it, so after a read the stored value differs between
' the two groups.
Imports Microsoft.VisualBasic

Namespace Data.Master
    Public Class Category
        Private mCategoryId As Integer
        ''' <summary>
        ''' Most String fields start as "", which is the value the defaulting getters below test
        ''' for.
        ''' </summary>
        Private mCategoryFName As String = ""
        Private mCategorySName As String = ""
        Private mOvertimeFormula As String = ""
        ''' <summary>
        ''' Overtime and grace values are stored as text. Any numeric use needs conversion by the
        ''' reader, and a blank value becomes "0" only where a getter supplies that default.
        ''' </summary>
        Private mMinOT As String = ""
        Private mMaxOT As String = ""
        Private mGraceTime As String = ""
        Private mEarlyGoingGraceTime As String = ""
        Private mMarkWOandHAsAbsent As String = ""
        Private mMarkWOandHAsBothDayAbsent As String = ""
        Private mMarkHalfDayLate As String = ""
        Private mMarkEarlyHalfDayGoing As String = ""
        ''' <summary>
        ''' These two fields have no initialiser and start as Nothing. VB string comparison treats
        ''' Nothing as equal to "", so their getters still return "0" on first read.
        ''' </summary>
        Private mChkMarkHalfDayLate As String
        Private mChkMarkEarlyGoing As String
        Private mMarkWOandHAsPreDayAbsent As String = ""
        Private mConsiderFirstLastPunch As String = ""
        Private mConsiderEarlyPunch As String = ""
        Private mConsiderLatePunch As String = ""
        Private mSundayWeeklyOff As String = ""
        Private mSaturdayWeeklyOff As String = ""
        Private mWhichSaturday As String = ""
        Private mCalculateHalfDay As String = ""
        Private mHalfDayMins As String = ""
        Private mCalculateAbsentDay As String = ""
        Private mAbsentDayMins As String = ""
        Private mPCalculateHalfDay As String = ""
        Private mPHalfDayMins As String = ""
        Private mPCalculateAbsentDay As String = ""
        Private mPAbsentDayMins As String = ""
        Private mDeductBreakHours As String = ""
        Private mForMissedPunch As String = ""
        Private mTransferHPintoCompOff As String = ""
        Private mTransferWOPintoCompOff As String = ""
        Private mWeeklyOff1 As String = ""
        Private mWeeklyOff2 As String = ""
        Private mMarkAsAbsentForLate As String = ""
        Private mContiousLateDay As String = ""
        Private mAbsentDayType As String = ""
        ''' <summary>
        ''' Integer with no range check; defaults to 0.
        ''' </summary>
        Private mRecordStatus As Integer

        Public Property CategoryId() As Integer
            Get
                Return mCategoryId
            End Get
            Set(ByVal value As Integer)
                mCategoryId = value
            End Set
        End Property
        Public Property CategoryFName() As String
            Get
                Return mCategoryFName
            End Get
            Set(ByVal value As String)
                mCategoryFName = value
            End Set
        End Property
        ''' <summary>
        ''' Returns "0" when the field is empty and also stores it, so after one read the field
        ''' itself holds "0". Example: for a new Category, the first read of WeeklyOff1 turns the
        ''' field from "" into "0", and every later read returns that "0". Text such as " " is not
        ''' equal to "" and is returned unchanged.
        ''' </summary>
        Public Property WeeklyOff1() As String
            Get
                If mWeeklyOff1 = "" Then
                    mWeeklyOff1 = "0"
                End If
                Return mWeeklyOff1
            End Get
            Set(ByVal value As String)
                mWeeklyOff1 = value
            End Set
        End Property
        ''' <summary>
        ''' Same pattern as WeeklyOff1 but with "6" as the fallback. Assigning "" through the setter
        ''' makes the next read return, and store, "6" again.
        ''' </summary>
        Public Property WeeklyOff2() As String
            Get
                If mWeeklyOff2 = "" Then
                    mWeeklyOff2 = "6"
                End If
                Return mWeeklyOff2
            End Get
            Set(ByVal value As String)
                mWeeklyOff2 = value
            End Set
        End Property
        ''' <summary>
        ''' Trims before testing, so blank text, whitespace-only text and Nothing (Trim returns ""
        ''' for it) are all replaced by "0", and that "0" is saved into the field.
        ''' </summary>
        Public Property MarkWOandHAsPreDayAbsent() As String
            Get
                If (Trim(mMarkWOandHAsPreDayAbsent) = "" Or IsDBNull(mMarkWOandHAsPreDayAbsent)) Then
                    mMarkWOandHAsPreDayAbsent = "0"
                End If
                Return mMarkWOandHAsPreDayAbsent
            End Get
            Set(ByVal value As String)
                mMarkWOandHAsPreDayAbsent = value
            End Set
        End Property
        ''' <summary>
        ''' Follows the same trim-and-default rule as MarkWOandHAsPreDayAbsent, storing "0" for
        ''' blank input.
        ''' </summary>
        Public Property MarkWOandHAsBothDayAbsent() As String
            Get
                If (Trim(mMarkWOandHAsBothDayAbsent) = "" Or IsDBNull(mMarkWOandHAsBothDayAbsent)) Then
                    mMarkWOandHAsBothDayAbsent = "0"
                End If
                Return mMarkWOandHAsBothDayAbsent
            End Get
            Set(ByVal value As String)
                mMarkWOandHAsBothDayAbsent = value
            End Set
        End Property
        ''' <summary>
        ''' Also trims before the empty test, so "   " becomes "0", and the result is written back
        ''' to the field.
        ''' </summary>
        Public Property MarkWOandHAsAbsent() As String
            Get
                If Trim(mMarkWOandHAsAbsent) = "" Then
                    mMarkWOandHAsAbsent = "0"
                End If
                Return mMarkWOandHAsAbsent
            End Get
            Set(ByVal value As String)
                mMarkWOandHAsAbsent = value
            End Set
        End Property
        Public Property CategorySName() As String
            Get
                Return mCategorySName
            End Get
            Set(ByVal value As String)
                mCategorySName = value
            End Set
        End Property
        Public Property OvertimeFormula() As String
            Get
                Return mOvertimeFormula
            End Get
            Set(ByVal value As String)
                mOvertimeFormula = value
            End Set
        End Property
        ''' <summary>
        ''' Returned as stored with no default, unlike EarlyGoingGraceTime, so a blank grace time
        ''' reads as "".
        ''' </summary>
        Public Property GraceTime() As String
            Get
                Return mGraceTime
            End Get
            Set(ByVal value As String)
                mGraceTime = value
            End Set
        End Property
        ''' <summary>
        ''' Returns "0" for an empty value without storing it. There is no trim, so whitespace-only
        ''' text is returned unchanged.
        ''' </summary>
        Public Property EarlyGoingGraceTime() As String
            Get
                If IsDBNull(mEarlyGoingGraceTime) Or mEarlyGoingGraceTime = "" Then
                    Return "0"
                Else
                    Return mEarlyGoingGraceTime
                End If

            End Get
            Set(ByVal value As String)
                mEarlyGoingGraceTime = value
            End Set
        End Property
        ''' <summary>
        ''' No default applies here, so an unset MinOT reads as "" while an unset MaxOT reads as
        ''' "0".
        ''' </summary>
        Public Property MinOT() As String
            Get
                Return mMinOT
            End Get
            Set(ByVal value As String)
                mMinOT = value
            End Set
        End Property
        ''' <summary>
        ''' The Integer literal 0 is converted to the String "0" on return. The field itself stays
        ''' "", so the default is worked out again on every read. Example: with mMaxOT = "", reading
        ''' MaxOT gives "0" and mMaxOT is still "".
        ''' </summary>
        Public Property MaxOT() As String
            Get
                If IsDBNull(mMaxOT) Or mMaxOT = "" Then
                    Return 0
                Else
                    Return mMaxOT
                End If
            End Get
            Set(ByVal value As String)
                mMaxOT = value
            End Set
        End Property
        ''' <summary>
        ''' Backed by mMarkHalfDayLate. Like MaxOT, it returns "0" for empty text without saving it.
        ''' </summary>
        Public Property MarkHalfDayLateMins() As String
            Get
                If (IsDBNull(mMarkHalfDayLate) Or mMarkHalfDayLate = "") Then
                    Return 0
                Else
                    Return mMarkHalfDayLate
                End If

            End Get
            Set(ByVal value As String)
                mMarkHalfDayLate = value
            End Set
        End Property
        ''' <summary>
        ''' Backed by mMarkEarlyHalfDayGoing, with the same return-only "0" default.
        ''' </summary>
        Public Property MarkHalfDayEarlyGoingMins() As String
            Get
                If (IsDBNull(mMarkEarlyHalfDayGoing) Or mMarkEarlyHalfDayGoing = "") Then
                    Return 0
                Else
                    Return mMarkEarlyHalfDayGoing
                End If

            End Get
            Set(ByVal value As String)
                mMarkEarlyHalfDayGoing = value
            End Set
        End Property

        ''' <summary>
        ''' Assigns the Integer 0 to the String field, which stores "0", then returns it, so the
        ''' default persists after the first read.
        ''' </summary>
        Public Property ChkMarkHalfDayLate() As String
            Get
                If (IsDBNull(mChkMarkHalfDayLate) Or mChkMarkHalfDayLate = "") Then
                    mChkMarkHalfDayLate = 0
                    Return mChkMarkHalfDayLate
                Else
                    Return mChkMarkHalfDayLate
                End If

            End Get
            Set(ByVal value As String)
                mChkMarkHalfDayLate = value
            End Set
        End Property

        ''' <summary>
        ''' Same write-back rule as ChkMarkHalfDayLate: an empty or Nothing field becomes "0" and
        ''' stays "0".
        ''' </summary>
        Public Property ChkMarkEarlyGoing() As String
            Get

                If (IsDBNull(mChkMarkEarlyGoing) Or mChkMarkEarlyGoing = "") Then
                    mChkMarkEarlyGoing = 0
                    Return mChkMarkEarlyGoing

                Else
                    Return mChkMarkEarlyGoing
                End If

            End Get
            Set(ByVal value As String)
                mChkMarkEarlyGoing = value
            End Set
        End Property
        ''' <summary>
        ''' The punch-handling and weekly-off settings from here on are returned exactly as stored,
        ''' so unset values read as "".
        ''' </summary>
        Public Property ConsiderFirstLastPunch() As String
            Get
                Return mConsiderFirstLastPunch
            End Get
            Set(ByVal value As String)
                mConsiderFirstLastPunch = value
            End Set
        End Property
        Public Property ConsiderEarlyPunch() As String
            Get
                Return mConsiderEarlyPunch
            End Get
            Set(ByVal value As String)
                mConsiderEarlyPunch = value
            End Set
        End Property
        Public Property SundayWeeklyOff() As String
            Get
                Return mSundayWeeklyOff
            End Get
            Set(ByVal value As String)
                mSundayWeeklyOff = value
            End Set
        End Property
        Public Property ConsiderLatePunch() As String
            Get
                Return mConsiderLatePunch
            End Get
            Set(ByVal value As String)
                mConsiderLatePunch = value
            End Set
        End Property
        Public Property SaturdayWeeklyOff() As String
            Get
                Return mSaturdayWeeklyOff
            End Get
            Set(ByVal value As String)
                mSaturdayWeeklyOff = value
            End Set
        End Property
        ''' <summary>
        ''' CalculateHalfDay, HalfDayMins, CalculateAbsentDay and AbsentDayMins have no default.
        ''' Their P-prefixed counterparts further down return "0" for empty text.
        ''' </summary>
        Public Property CalculateHalfDay() As String
            Get
                Return mCalculateHalfDay
            End Get
            Set(ByVal value As String)
                mCalculateHalfDay = value
            End Set
        End Property
        Public Property HalfDayMins() As String
            Get
                Return mHalfDayMins
            End Get
            Set(ByVal value As String)
                mHalfDayMins = value
            End Set
        End Property
        Public Property CalculateAbsentDay() As String
            Get
                Return mCalculateAbsentDay
            End Get
            Set(ByVal value As String)
                mCalculateAbsentDay = value
            End Set
        End Property
        Public Property AbsentDayMins() As String
            Get
                Return mAbsentDayMins
            End Get
            Set(ByVal value As String)
                mAbsentDayMins = value
            End Set
        End Property
        ''' <summary>
        ''' Stores "0" in the field before returning when it is empty. PCalculateHalfDay,
        ''' PHalfDayMins, PCalculateAbsentDay and PAbsentDayMins all follow this pattern, so each
        ''' reads "0" until set and the field keeps that "0" afterward.
        ''' </summary>
        Public Property PCalculateHalfDay() As String
            Get
                If (IsDBNull(mPCalculateHalfDay) Or mPCalculateHalfDay = "") Then
                    mPCalculateHalfDay = 0
                    Return mPCalculateHalfDay
                Else
                    Return mPCalculateHalfDay
                End If

            End Get
            Set(ByVal value As String)
                mPCalculateHalfDay = value
            End Set
        End Property
        ''' <summary>
        ''' Example: a new Category starts with mPHalfDayMins = "", and the first read changes the
        ''' field to "0" and returns it.
        ''' </summary>
        Public Property PHalfDayMins() As String
            Get
                If (IsDBNull(mPHalfDayMins) Or mPHalfDayMins = "") Then
                    mPHalfDayMins = 0
                    Return mPHalfDayMins
                Else
                    Return mPHalfDayMins
                End If
            End Get
            Set(ByVal value As String)
                mPHalfDayMins = value
            End Set
        End Property
        Public Property PCalculateAbsentDay() As String
            Get

                If (IsDBNull(mPCalculateAbsentDay) Or mPCalculateAbsentDay = "") Then
                    mPCalculateAbsentDay = 0
                    Return mPCalculateAbsentDay
                Else
                    Return mPCalculateAbsentDay
                End If
            End Get
            Set(ByVal value As String)
                mPCalculateAbsentDay = value
            End Set
        End Property
        Public Property PAbsentDayMins() As String
            Get

                If (IsDBNull(mPAbsentDayMins) Or mPAbsentDayMins = "") Then
                    mPAbsentDayMins = 0
                    Return mPAbsentDayMins
                Else
                    Return mPAbsentDayMins
                End If


            End Get
            Set(ByVal value As String)
                mPAbsentDayMins = value
            End Set
        End Property
        ''' <summary>
        ''' Returned as stored, so a blank value stays blank.
        ''' </summary>
        Public Property DeductBreakHours() As String
            Get
                Return mDeductBreakHours
            End Get
            Set(ByVal value As String)
                mDeductBreakHours = value
            End Set
        End Property
        ''' <summary>
        ''' Held as text alongside SaturdayWeeklyOff; neither property reads or changes the other.
        ''' </summary>
        Public Property WhichSaturday() As String
            Get
                Return mWhichSaturday
            End Get
            Set(ByVal value As String)
                mWhichSaturday = value
            End Set
        End Property
        Public Property RecordStatus() As Integer
            Get
                Return mRecordStatus
            End Get
            Set(ByVal value As Integer)
                mRecordStatus = value
            End Set
        End Property
        Public Property ForMissedPunch() As String
            Get
                Return mForMissedPunch
            End Get
            Set(ByVal value As String)
                mForMissedPunch = value
            End Set
        End Property
        ''' <summary>
        ''' TransferHPintoCompOff and TransferWOPintoCompOff are independent text flags with no
        ''' default.
        ''' </summary>
        Public Property TransferHPintoCompOff() As String
            Get
                Return mTransferHPintoCompOff
            End Get
            Set(ByVal value As String)
                mTransferHPintoCompOff = value
            End Set
        End Property
        Public Property TransferWOPintoCompOff() As String
            Get
                Return mTransferWOPintoCompOff
            End Get
            Set(ByVal value As String)
                mTransferWOPintoCompOff = value
            End Set
        End Property
        ''' <summary>
        ''' Stored as text next to ContiousLateDay; this class does not link the two values.
        ''' </summary>
        Public Property MarkAsAbsentForLate() As String
            Get
                Return mMarkAsAbsentForLate
            End Get
            Set(ByVal value As String)
                mMarkAsAbsentForLate = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the stored text. The field starts as "", so an unset value reads as "", not "0".
        ''' </summary>
        Public Property ContiousLateDay() As String
            Get

                If (IsDBNull(mContiousLateDay)) Then
                    mContiousLateDay = 0
                    Return mContiousLateDay
                Else
                    Return mContiousLateDay
                End If


            End Get
            Set(ByVal value As String)
                mContiousLateDay = value
            End Set
        End Property

        Public Property AbsentDayType() As String
            Get
                If (IsDBNull(mContiousLateDay)) Then
                    Return mAbsentDayType = ""
                Else
                    Return mAbsentDayType
                End If


            End Get
            Set(ByVal value As String)
                mAbsentDayType = value
            End Set
        End Property

    End Class

End Namespace
