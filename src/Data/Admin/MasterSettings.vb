' Holds one record of application-wide settings as plain mutable state: employee-code rules, shift
' and punch timing, the attendance-year start, the backup schedule, database type, memo subjects
' and bodies, media folders, and licensing and cloud values. Most members are private fields
' behind pass-through properties that store and return values unchanged. The licensing group and a
' few flags are public fields that are read and written directly. The four media-folder getters
' are the only members with logic: they fill in a folder under the application directory when
' nothing usable is stored. No validation or call order is enforced, so callers must supply
' consistent values such as time and date text.
Namespace Data.Admin
    Public Class MasterSettings
        ''' <summary>
        ''' Starts at 0 until a caller assigns an identifier, and nothing here checks it for
        ''' uniqueness.
        ''' </summary>
        Private mMasterSettingId As Integer

        ''' <summary>
        ''' Boolean flags default to False, so a new object has every option off until it is filled
        ''' in.
        ''' </summary>
        Private mIsAlphaNumericEmployeeCode As Boolean
        Private mIsEmpCodeAndEmpCodeInDeviceIsSame As Boolean
        Private mIsFixedShift As Boolean
        ''' <summary>
        ''' Shift begin and end times are kept as text rather than Date or TimeSpan. Their format is
        ''' whatever the caller stores, and whoever reads them must parse them.
        ''' </summary>
        Private mshiftBeginTime As String
        Private mshiftEndTime As String
        ''' <summary>
        ''' The attendance-year start month and date are also text with no range check, so an
        ''' out-of-range value such as a thirteenth month is stored as given.
        ''' </summary>
        Private mAttendanceYearStartMonth As String
        Private mAttendanceYearStartDate As String
        Private mExtraHourShiftExpires As String
        Private mLiecenecKey As String
        Private mPunchBeginDuration As String
        ''' <summary>
        ''' Defaults to 0 when never assigned, and no lower or upper bound is enforced here.
        ''' </summary>
        Private mMinDiffBetweenTwoPunch As Integer
        Private mVersion As String
        Private mIsAutoBackUp As Boolean
        Private mAutoBackuppath As String
        ''' <summary>
        ''' BackUpdays is an Integer with no range check and defaults to 0.
        ''' </summary>
        Private mBackUpdays As Integer
        ''' <summary>
        ''' Date is a value type, so if it is never set this holds Date.MinValue (1 January of year
        ''' 1), not Nothing. A test for "no backup yet" must compare against that value.
        ''' </summary>
        Private mLastBackUpDate As Date
        Private mC1 As String
        Private mC2 As String
        Private mC3 As String
        Private mC4 As String
        Private mDatabaseType As String

        Private mMemoAbsentSubject As String
        Private mMemoLateEarlySubject As String
        Private mMemoHalfDayForLateEarlySubject As String
        Private mMemoMissedPunchSubject As String

        Private mMemoAbsentText As String
        Private mMemoLateEarlyText As String
        Private mMemoMissedPunchText As String
        Private mMemoHalfDayForLateEarlyText As String

        Private mMemoSignature As String

        Private mEmployeePhotoPath As String
        Private mVisitorPhotoPath As String
        Private mVisitorFingerPrintPath As String
        Private mVehiclePhotoPath As String

        ''' <summary>
        ''' Licensing and connection values are public fields with no property wrapper, so nothing
        ''' intercepts reads or writes. ExpiryDate, LastWebCheckDate and WebCheckDays are text and
        ''' must be converted by whoever uses them.
        ''' </summary>
        Public ActivationCode As String
        Public License As String
        Public ServerName As String
        Public DBType As String
        Public LastWebCheckDate As String
        Public WebURL As String
        Public ExpiryDate As String
        Public WebCheckDays As String
        Public LicenseStatus As String
        ''' <summary>
        ''' IsValidLicense and IsTrialLicense are independent Booleans that default to False.
        ''' Nothing here keeps them consistent with each other or with LicenseStatus.
        ''' </summary>
        Public IsValidLicense As Boolean
        Public IsTrialLicense As Boolean
        ''' <summary>
        ''' LEmployees and LDevices are Integer fields that default to 0 when not assigned.
        ''' </summary>
        Public LEmployees As Integer
        Public LDevices As Integer

        Public IsAutoShift As Boolean
        ''' <summary>
        ''' This field is public and is also wrapped by the IsAutoClearLogs property, so writes
        ''' through either path change the same value.
        ''' </summary>
        Public mIsAutoClearLogs As Boolean

        ''' <summary>
        ''' This field is public and is also exposed by the IsServiceOrWebApplication property,
        ''' which shares this one String value.
        ''' </summary>
        Public mIsServiceOrWebApplication As String
        Public ActivationCodeFromFile As String
        ''' <summary>
        ''' IsCloud is stored as text, not Boolean, so callers decide what string means true, and
        ''' CloudExpiryDate is likewise unparsed text.
        ''' </summary>
        Private mIsCloud As String
        Private mCloudExpiryDate As String
        Private mIsAllowOTUpdateToDepartmentHead As Boolean

#Region "Public Property"
        Public Property MasterSettingId() As Integer
            Get
                Return mMasterSettingId
            End Get
            Set(ByVal Value As Integer)
                mMasterSettingId = Value
            End Set
        End Property

        Public Property IsAlphaNumericEmployeeCode() As Boolean
            Get
                Return mIsAlphaNumericEmployeeCode
            End Get
            Set(ByVal value As Boolean)
                mIsAlphaNumericEmployeeCode = value
            End Set
        End Property

        Public Property IsAutoClearLogs() As Boolean
            Get
                Return mIsAutoClearLogs
            End Get
            Set(ByVal value As Boolean)
                mIsAutoClearLogs = value
            End Set
        End Property

        Public Property IsEmpCodeAndEmpCodeInDeviceIsSame() As Boolean
            Get
                Return mIsEmpCodeAndEmpCodeInDeviceIsSame
            End Get
            Set(ByVal value As Boolean)
                mIsEmpCodeAndEmpCodeInDeviceIsSame = value
            End Set
        End Property

        Public Property IsFixedShift() As Boolean
            Get
                Return mIsFixedShift
            End Get
            Set(ByVal value As Boolean)
                mIsFixedShift = value
            End Set
        End Property

        Public Property PunchBeginDuration() As String
            Get
                Return mPunchBeginDuration
            End Get
            Set(ByVal value As String)
                mPunchBeginDuration = value
            End Set
        End Property

        Public Property shiftBeginTime() As String
            Get
                Return mshiftBeginTime
            End Get
            Set(ByVal value As String)
                mshiftBeginTime = value
            End Set
        End Property

        Public Property shiftEndTime() As String
            Get
                Return mshiftEndTime
            End Get
            Set(ByVal value As String)
                mshiftEndTime = value
            End Set
        End Property

        Public Property AttendanceYearStartMonth() As String
            Get
                Return mAttendanceYearStartMonth
            End Get
            Set(ByVal value As String)
                mAttendanceYearStartMonth = value
            End Set
        End Property

        Public Property AttendanceYearStartDate() As String
            Get
                Return mAttendanceYearStartDate
            End Get
            Set(ByVal value As String)
                mAttendanceYearStartDate = value
            End Set
        End Property

        Public Property ExtraHourShiftExpires() As String
            Get
                Return mExtraHourShiftExpires
            End Get
            Set(ByVal value As String)
                mExtraHourShiftExpires = value
            End Set
        End Property

        ''' <summary>
        ''' Stored and returned unchanged. Nothing in this class compares it with License,
        ''' ActivationCode or ActivationCodeFromFile.
        ''' </summary>
        Public Property LiecenecKey() As String
            Get
                Return mLiecenecKey
            End Get
            Set(ByVal value As String)
                mLiecenecKey = value
            End Set
        End Property

        Public Property MinDiffBetweenTwoPunch() As Integer
            Get
                Return mMinDiffBetweenTwoPunch
            End Get
            Set(ByVal value As Integer)
                mMinDiffBetweenTwoPunch = value
            End Set
        End Property

        Public Property Version() As String
            Get
                Return mVersion
            End Get
            Set(ByVal value As String)
                mVersion = value
            End Set
        End Property

        Public Property IsAutoBackUp() As Boolean
            Get
                Return mIsAutoBackUp
            End Get
            Set(ByVal value As Boolean)
                mIsAutoBackUp = value
            End Set
        End Property

        Public Property AutoBackuppath() As String
            Get
                Return mAutoBackuppath
            End Get
            Set(ByVal value As String)
                mAutoBackuppath = value
            End Set
        End Property

        Public Property BackUpdays() As Integer
            Get
                Return mBackUpdays
            End Get
            Set(ByVal value As Integer)
                mBackUpdays = value
            End Set
        End Property

        Public Property LastBackUpDate() As Date
            Get
                Return mLastBackUpDate
            End Get
            Set(ByVal value As Date)
                mLastBackUpDate = value
            End Set
        End Property

        Public Property C1() As String
            Get
                Return mC1
            End Get
            Set(ByVal value As String)
                mC1 = value
            End Set
        End Property

        Public Property C2() As String
            Get
                Return mC2
            End Get
            Set(ByVal value As String)
                mC2 = value
            End Set
        End Property

        Public Property C3() As String
            Get
                Return mC3
            End Get
            Set(ByVal value As String)
                mC3 = value
            End Set
        End Property

        Public Property C4() As String
            Get
                Return mC4
            End Get
            Set(ByVal value As String)
                mC4 = value
            End Set
        End Property

        Public Property DatabaseType() As String
            Get
                Return mDatabaseType
            End Get
            Set(ByVal value As String)
                mDatabaseType = value
            End Set
        End Property

        ''' <summary>
        ''' Each memo kind has a subject and body pair stored exactly as given, with no formatting
        ''' or check that both parts are present.
        ''' </summary>
        Public Property MemoAbsentSubject() As String
            Get
                Return mMemoAbsentSubject
            End Get
            Set(ByVal value As String)
                mMemoAbsentSubject = value
            End Set
        End Property

        Public Property MemoAbsentText() As String
            Get
                Return mMemoAbsentText
            End Get
            Set(ByVal value As String)
                mMemoAbsentText = value
            End Set
        End Property

        Public Property MemoLateEarlyText() As String
            Get
                Return mMemoLateEarlyText
            End Get
            Set(ByVal value As String)
                mMemoLateEarlyText = value
            End Set
        End Property

        Public Property MemoHalfDayForLateEarlyText() As String
            Get
                Return mMemoHalfDayForLateEarlyText
            End Get
            Set(ByVal value As String)
                mMemoHalfDayForLateEarlyText = value
            End Set
        End Property

        Public Property MemoMissedPunchText() As String
            Get
                Return mMemoMissedPunchText
            End Get
            Set(ByVal value As String)
                mMemoMissedPunchText = value
            End Set
        End Property

        Public Property MemoLateEarlySubject() As String
            Get
                Return mMemoLateEarlySubject
            End Get
            Set(ByVal value As String)
                mMemoLateEarlySubject = value
            End Set
        End Property

        Public Property MemoHalfDayForLateEarlySubject() As String
            Get
                Return mMemoHalfDayForLateEarlySubject
            End Get
            Set(ByVal value As String)
                mMemoHalfDayForLateEarlySubject = value
            End Set
        End Property

        Public Property MemoMissedPunchSubject() As String
            Get
                Return mMemoMissedPunchSubject
            End Get
            Set(ByVal value As String)
                mMemoMissedPunchSubject = value
            End Set
        End Property

        Public Property MemoSignature() As String
            Get
                Return mMemoSignature
            End Get
            Set(ByVal value As String)
                mMemoSignature = value
            End Set
        End Property

        ''' <summary>
        ''' Trim turns Nothing into an empty string, so an unset, empty or whitespace-only path all
        ''' fall back to a Photos subfolder of the application's directory. For example, an
        ''' application directory X gives X\Photos.
        ''' </summary>
        Public Property EmployeePhotoPath() As String
            Get
                If Trim(mEmployeePhotoPath) = "" Then
                    ' The default is written back into the field, so later reads return it
                    ' directly and the field no longer appears unset.
                    mEmployeePhotoPath = My.Application.Info.DirectoryPath & "\Photos"
                End If
                Return mEmployeePhotoPath
            End Get
            Set(ByVal value As String)
                ' Assigning a blank value does not leave the path blank, because the next read
                ' replaces it with the default folder.
                mEmployeePhotoPath = value
            End Set
        End Property

        Public Property VisitorPhotoPath() As String
            Get
                ' Uses the same fallback rule as EmployeePhotoPath, here pointing to the
                ' VisitorPhotos subfolder, and it also caches the default in the field.
                If Trim(mVisitorPhotoPath) = "" Then
                    mVisitorPhotoPath = My.Application.Info.DirectoryPath & "\VisitorPhotos"
                End If
                Return mVisitorPhotoPath
            End Get
            Set(ByVal value As String)
                mVisitorPhotoPath = value
            End Set
        End Property

        Public Property VisitorFingerPrintPath() As String
            Get
                ' Uses the same fallback rule, pointing to the VisitorFingerPrints subfolder of
                ' the application directory.
                If Trim(mVisitorFingerPrintPath) = "" Then
                    mVisitorFingerPrintPath = My.Application.Info.DirectoryPath & "\VisitorFingerPrints"
                End If
                Return mVisitorFingerPrintPath
            End Get
            Set(ByVal value As String)
                mVisitorFingerPrintPath = value
            End Set
        End Property

        Public Property VehiclePhotoPath() As String
            Get
                ' Uses the same fallback rule, pointing to the VehiclePhotos subfolder of the
                ' application directory.
                If Trim(mVehiclePhotoPath) = "" Then
                    mVehiclePhotoPath = My.Application.Info.DirectoryPath & "\VehiclePhotos"
                End If
                Return mVehiclePhotoPath
            End Get
            Set(ByVal value As String)
                mVehiclePhotoPath = value
            End Set
        End Property

        ''' <summary>
        ''' Wraps the public mIsServiceOrWebApplication field, so this property and direct field
        ''' access always agree.
        ''' </summary>
        Public Property IsServiceOrWebApplication() As String
            Get
                Return mIsServiceOrWebApplication
            End Get
            Set(ByVal value As String)
                mIsServiceOrWebApplication = value
            End Set
        End Property

        Public Property IsCloud() As String
            Get
                Return mIsCloud
            End Get
            Set(ByVal value As String)
                mIsCloud = value
            End Set
        End Property

        Public Property CloudExpiryDate() As String
            Get
                Return mCloudExpiryDate
            End Get
            Set(ByVal value As String)
                mCloudExpiryDate = value
            End Set
        End Property

        ''' <summary>
        ''' A plain Boolean flag that defaults to False, with no dependency on the other settings.
        ''' </summary>
        Public Property IsAllowOTUpdateToDepartmentHead() As Boolean
            Get
                Return mIsAllowOTUpdateToDepartmentHead
            End Get
            Set(ByVal value As Boolean)
                mIsAllowOTUpdateToDepartmentHead = value
            End Set
        End Property
#End Region

    End Class
End Namespace
