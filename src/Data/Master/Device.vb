' Holds plain data objects for devices, device commands, greetings, punch logs, biometric
' templates, device users, doors and pay-slip earnings; each class only stores values in private
' fields and exposes them through properties. Callers fill an instance with setters and read it
' back, and no instance depends on another or shares state. A few getters change values as they
' are read: Device.TimeZone and Device.DownLoadType swap an empty value for a default, most
' DeviceLogs string getters turn Nothing into "", DeviceLogs.Privilege falls back to "0", and
' DeviceLogs.DeviceDirection works out "in" or "out" from the numeric PunchDirectionId. These
' getters write the default back into the field, so the first read changes what is stored.
Imports System.DateTime
Imports System.Web.UI.WebControls

Namespace Data.Master
''' <summary>
''' Describes one device and its connection settings. Nearly every value, including numeric-looking
''' ones such as BaudRate, ComPort and TimeOut, is kept as a string. Callers must parse these
''' themselves, and nothing here checks their format.
''' </summary>
Public Class Device

    ''' <summary>
    ''' Integer fields start at 0 until set, so 0 can mean either an unsaved device or a company
    ''' that was never assigned.
    ''' </summary>
    Private mDeviceId As Integer
    Private mCompanyId As Integer
    ''' <summary>
    ''' Every string field starts as "", so a new Device never returns Nothing from its getters
    ''' unless a caller explicitly assigns Nothing.
    ''' </summary>
    Private mDeviceFName As String = ""
    Private mDeviceSName As String = ""
    Private mSerialNumber As String = ""
    Private mDeviceDirection As String = ""
    Private mConnectionType As String = ""
    Private mDeviceType As String = ""
    Private mIpAddress As String = ""
    Private mBaudRate As String = ""
    Private mComPort As String = ""
    Private mComKey As String = ""
    Private mLastLogDate As String = ""
    Private mDownLoadType As String = ""
    ''' <summary>
    ''' Default time-zone value. The TimeZone getter also restores it whenever the field has become
    ''' empty, so this value and the one in that getter must be changed together.
    ''' </summary>
    Private mTimeZone As String = "330"
    Private mTimeOut As String = ""
    Private mDeviceLocation As String = ""
    Private mC5 As String = ""
    Private mC6 As String = ""
    Private mC7 As String = ""
    Private mFaceDeviceType As String = ""
    Private mDeviceActivationCode As String = ""

    Public Property DeviceId() As Integer
        Get
            Return mDeviceId
        End Get
        Set(ByVal value As Integer)
            mDeviceId = value
        End Set
    End Property

    Public Property DeviceActivationCode() As String
        Get
            Return mDeviceActivationCode
        End Get
        Set(ByVal value As String)
            mDeviceActivationCode = value
        End Set
    End Property

    Public Property CompanyId() As Integer
        Get
            Return mCompanyId
        End Get
        Set(ByVal value As Integer)
            mCompanyId = value
        End Set
    End Property

    Public Property DeviceFName() As String

        Get
            Return mDeviceFName
        End Get
        Set(ByVal value As String)
            mDeviceFName = value
        End Set

    End Property

    ''' <summary>
    ''' Returns "330" when the stored value is empty. A setter call with "" or Nothing is therefore
    ''' never seen by readers.
    ''' </summary>
    Public Property TimeZone() As String
        Get
            ' VB string equality treats Nothing as equal to "", so this test also catches a
            ' Nothing assigned through the setter. The default is then written back into the
            ' field, not just returned.
            If mTimeZone = "" Then
                mTimeZone = "330"
            End If
            Return mTimeZone
        End Get
        Set(ByVal value As String)
            mTimeZone = value
        End Set
    End Property

    Public Property TimeOut() As String
        Get
            Return mTimeOut
        End Get
        Set(ByVal value As String)
            mTimeOut = value
        End Set
    End Property

    Public Property DeviceSName() As String
        Get
            Return mDeviceSName
        End Get
        Set(ByVal value As String)
            mDeviceSName = value
        End Set
    End Property

    Public Property DeviceType() As String
        Get
            Return mDeviceType
        End Get
        Set(ByVal value As String)
            mDeviceType = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to "1" when empty. Like TimeZone, this means an empty download type cannot be read
    ''' back after it is set.
    ''' </summary>
    Public Property DownLoadType() As String
        Get
            ' Nothing also passes this test, because VB compares a Nothing string as if it were
            ' "".
            If mDownLoadType = "" Then
                ' The Integer 1 is implicitly converted to the string "1" on assignment, so
                ' callers always read the string "1" here, never a number.
                mDownLoadType = 1
            End If
            Return mDownLoadType
        End Get
        Set(ByVal value As String)
            mDownLoadType = value
        End Set
    End Property
    Public Property SerialNumber() As String
        Get
            Return mSerialNumber
        End Get
        Set(ByVal value As String)
            mSerialNumber = value
        End Set
    End Property

    Public Property DeviceDirection() As String
        Get
            Return mDeviceDirection
        End Get
        Set(ByVal value As String)
            mDeviceDirection = value
        End Set
    End Property

    Public Property ConnectionType() As String
        Get
            Return mConnectionType
        End Get
        Set(ByVal value As String)
            mConnectionType = value
        End Set
    End Property

    Public Property IpAddress() As String
        Get
            Return mIpAddress
        End Get
        Set(ByVal value As String)
            mIpAddress = value
        End Set
    End Property

    Public Property BaudRate() As String
        Get
            Return mBaudRate
        End Get
        Set(ByVal value As String)
            mBaudRate = value
        End Set
    End Property

    Public Property ComPort() As String
        Get
            Return mComPort
        End Get
        Set(ByVal value As String)
            mComPort = value
        End Set
    End Property

    ''' <summary>
    ''' The property is named CommKey while its field is mComKey; search for both names when tracing
    ''' this value.
    ''' </summary>
    Public Property CommKey() As String

        Get
            Return mComKey
        End Get
        Set(ByVal value As String)
            mComKey = value
        End Set
    End Property


    ''' <summary>
    ''' Kept as a string rather than a DateTime, so any date formatting or parsing is left to the
    ''' caller.
    ''' </summary>
    Public Property LastLogDate() As String

        Get
            Return mLastLogDate
        End Get
        Set(ByVal value As String)
            mLastLogDate = value
        End Set

    End Property
    Public Property DeviceLocation() As String
        Get
            Return mDeviceLocation
        End Get
        Set(ByVal value As String)
            mDeviceLocation = value
        End Set
    End Property
    Public Property C5() As String
        Get
            Return mC5
        End Get
        Set(ByVal value As String)
            mC5 = value
        End Set
    End Property
    Public Property C6() As String
        Get
            Return mC6
        End Get
        Set(ByVal value As String)
            mC6 = value
        End Set
    End Property
    Public Property C7() As String
        Get
            Return mC7
        End Get
        Set(ByVal value As String)
            mC7 = value
        End Set
    End Property

    Public Property FaceDeviceType() As String
        Get
            Return mFaceDeviceType
        End Get
        Set(ByVal value As String)
            mFaceDeviceType = value
        End Set
    End Property
End Class


''' <summary>
''' Carries one command queued for a device, with related face and biometric payload strings and
''' navigation values. No field has an initializer, so unset strings come back as Nothing and unset
''' integers as 0.
''' </summary>
Public Class DeviceCommand
    Private mDeviceCommandId As Integer
    Private mType As String
    Private mTitle As String
    Private mDeviceCommand As String
    Private mCreationDate As String
    Private mDeviceCommandFace As String
    Private mDeviceFaceBio As String
    Private mDeviceFaceBioId As String
    Private mDeviceId As Integer
    Private mMasterId As Integer
    Private mSSOurce As String
    Private mSPrevPage As String


    ''' <summary>
    ''' Shares its backing field mDeviceCommand with property s, so writing through either property
    ''' changes what both return.
    ''' </summary>
    Public Property DeviceCommand() As String
        Get
            Return mDeviceCommand
        End Get
        Set(ByVal value As String)
            mDeviceCommand = value
        End Set
    End Property
    Public Property DeviceCommandId() As Integer
        Get
            Return mDeviceCommandId
        End Get
        Set(ByVal value As Integer)
            mDeviceCommandId = value
        End Set
    End Property
    Public Property DeviceId() As Integer
        Get
            Return mDeviceId
        End Get
        Set(ByVal value As Integer)
            mDeviceId = value
        End Set
    End Property
    Public Property MasterId() As Integer
        Get
            Return mMasterId
        End Get
        Set(ByVal value As Integer)
            mMasterId = value
        End Set
    End Property
    Public Property Title() As String
        Get
            Return mTitle
        End Get
        Set(ByVal value As String)
            mTitle = value
        End Set
    End Property
    Public Property Type() As String
        Get
            Return mType
        End Get
        Set(ByVal value As String)
            mType = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the same mDeviceCommand field as DeviceCommand; it is an alias, not
    ''' separate storage.
    ''' </summary>
    Public Property s() As String
        Get
            Return mDeviceCommand
        End Get
        Set(ByVal value As String)
            mDeviceCommand = value
        End Set
    End Property
    ''' <summary>
    ''' Creation date is held as text, and its format is whatever the caller assigned.
    ''' </summary>
    Public Property CreationDate() As String
        Get
            Return mCreationDate
        End Get
        Set(ByVal value As String)
            mCreationDate = value
        End Set
    End Property
    Public Property DeviceCommandFace() As String
        Get
            Return mDeviceCommandFace
        End Get
        Set(ByVal value As String)
            mDeviceCommandFace = value
        End Set
    End Property
    Public Property DeviceFaceBio() As String
        Get
            Return mDeviceFaceBio
        End Get
        Set(ByVal value As String)
            mDeviceFaceBio = value
        End Set
    End Property
    Public Property DeviceFaceBioId() As String
        Get
            Return mDeviceFaceBioId
        End Get
        Set(ByVal value As String)
            mDeviceFaceBioId = value
        End Set
    End Property

    Public Property SSOurce() As String
        Get
            Return mSSOurce
        End Get
        Set(ByVal value As String)
            mSSOurce = value
        End Set
    End Property

    Public Property SPrevPage() As String
        Get
            Return mSPrevPage
        End Get
        Set(ByVal value As String)
            mSPrevPage = value
        End Set
    End Property

End Class

''' <summary>
''' Describes a greeting shown on a device: its content, when it starts, and for how many minutes it
''' stays valid.
''' </summary>
Public Class DeviceGreeting
    Private mDeviceGreetingId As Integer
    Private mGreetingType As String = ""
    ''' <summary>
    ''' StartTime is a string initialized to "", so an unset start time reads as "", not Nothing.
    ''' </summary>
    Private mStartTime As String = ""
    ''' <summary>
    ''' ValidMinutes has no initializer, so an unset greeting reports 0 minutes. Nothing here
    ''' rejects negative values.
    ''' </summary>
    Private mValidMinutes As Integer
    Private mDeviceId As Integer
    Private mContent As String = ""

    Public Property DeviceGreetingId() As Integer
        Get
            Return mDeviceGreetingId
        End Get
        Set(ByVal value As Integer)
            mDeviceGreetingId = value
        End Set
    End Property

    Public Property GreetingType() As String
        Get
            Return mGreetingType
        End Get
        Set(ByVal value As String)
            mGreetingType = value
        End Set
    End Property

    Public Property StartTime() As String
        Get
            Return mStartTime
        End Get
        Set(ByVal value As String)
            mStartTime = value
        End Set
    End Property

    Public Property DeviceId() As Integer
        Get
            Return mDeviceId
        End Get
        Set(ByVal value As Integer)
            mDeviceId = value
        End Set
    End Property

    Public Property ValidMinutes() As Integer
        Get
            Return mValidMinutes
        End Get
        Set(ByVal value As Integer)
            mValidMinutes = value
        End Set
    End Property

    Public Property Content() As String
        Get
            Return mContent
        End Get
        Set(ByVal value As String)
            mContent = value
        End Set
    End Property
End Class

''' <summary>
''' Holds one attendance punch read from a device, joined with employee and device details. Most
''' string getters replace Nothing with "" and store it, so display code can concatenate them
''' without null checks. DownloadDate and LogDateInString are the exceptions and can still return
''' Nothing.
''' </summary>
Public Class DeviceLogs
    Private mDeviceId As Integer
    Private mDeviceEmpCode As String
    Private mDeviceName As String
    ''' <summary>
    ''' LogDate and LogDateInString are separate fields, and setting one does not update the other.
    ''' A caller that fills only LogDate sees Nothing from LogDateInString.
    ''' </summary>
    Private mLogDate As DateTime
    Private mLogDateInString As String
    Private mDownloadDate As String
    ''' <summary>
    ''' The field is spelled mStaus, but it is exposed as the Status property.
    ''' </summary>
    Private mStaus As String
    Private mDesignation As String
    Private mDepartment As String
    Private mCompany As String
    Private mEmpName As String
    Private mWorkCode As String
    Private mdevicedirection As String
    Private mPrivilege As String
    ''' <summary>
    ''' Public field, not a property. DeviceDirection reads it to decide between "in" and "out", so
    ''' it must be set before that getter is used.
    ''' </summary>
    Public PunchDirectionId As Integer
    ''' <summary>
    ''' Public field that is also wrapped by the VerifyMode property. Writing to either one changes
    ''' the same stored integer.
    ''' </summary>
    Public mVerifyMode As Integer
    Private mLangitude As String
    Private mLattitude As String
    Private mFileName As String
    Private mIsMaskOn As String
    Private mAttState As String
    Private mDeviceSName As String
    Private mDeviceSerialNumber As String
    Private mEmployeeCode As String
    Private mBodyTemperature As String
    Private mVerifyModeName As String
    ''' <summary>
    ''' Like the other guarded getters below, it turns a Nothing field into "" on first read and
    ''' keeps it. For example, a fresh instance returns "" and then stores "".
    ''' </summary>
    Public Property EmployeeCode() As String
        Get
            If mEmployeeCode Is Nothing Then
                mEmployeeCode = ""
            End If
            Return mEmployeeCode
        End Get
        Set(ByVal value As String)
            mEmployeeCode = value
        End Set
    End Property
    Public Property DeviceSName() As String
        Get
            If mDeviceSName Is Nothing Then
                mDeviceSName = ""
            End If
            Return mDeviceSName
        End Get
        Set(ByVal value As String)
            mDeviceSName = value
        End Set
    End Property
    Public Property DeviceSerialNumber() As String
        Get
            If mDeviceSerialNumber Is Nothing Then
                mDeviceSerialNumber = ""
            End If
            Return mDeviceSerialNumber
        End Get
        Set(ByVal value As String)
            mDeviceSerialNumber = value
        End Set
    End Property
    Public Property IsMaskOn() As String
        Get
            If mIsMaskOn Is Nothing Then
                mIsMaskOn = ""
            End If
            Return mIsMaskOn
        End Get
        Set(ByVal value As String)
            mIsMaskOn = value
        End Set
    End Property
    Public Property AttState() As String
        Get
            If mAttState Is Nothing Then
                mAttState = ""
            End If
            Return mAttState
        End Get
        Set(ByVal value As String)
            mAttState = value
        End Set
    End Property
    Public Property BodyTemperature() As String
        Get
            If mBodyTemperature Is Nothing Then
                mBodyTemperature = ""
            End If
            Return mBodyTemperature
        End Get
        Set(ByVal value As String)
            mBodyTemperature = value
        End Set
    End Property
    Public Property DeviceId() As Integer
        Get
            Return mDeviceId
        End Get
        Set(ByVal value As Integer)
            mDeviceId = value
        End Set
    End Property
    Public Property VerifyModeName() As String
        Get
            If mVerifyModeName Is Nothing Then
                mVerifyModeName = ""
            End If
            Return mVerifyModeName
        End Get
        Set(ByVal value As String)
            mVerifyModeName = value
        End Set
    End Property

    ''' <summary>
    ''' The returned value is computed only from PunchDirectionId. A string given to the setter is
    ''' stored in mdevicedirection, but this getter does not return it.
    ''' </summary>
    Public Property DeviceDirection() As String
        Get
            ' Normalizes the stored field to "" but has no effect on the result, which the check
            ' below decides.
            If (mdevicedirection Is Nothing) Then
                mdevicedirection = ""
            End If
            ' PunchDirectionId is an Integer compared against string literals, so VB converts each
            ' literal to a number first. IDs 0, 3, 4, 6, 8, 10, 12, 14, 16, 18 and 20 give "in";
            ' for example, 4 gives "in" while 5 or 1 gives "out". Any ID above 20, and any
            ' negative ID, also gives "out". Because Or does not short-circuit, all eleven
            ' comparisons run every time, which is harmless here.
            If ((PunchDirectionId = "0") Or (PunchDirectionId = "3") Or (PunchDirectionId = "4") Or (PunchDirectionId = "6") Or (PunchDirectionId = "8") Or (PunchDirectionId = "10") Or (PunchDirectionId = "12") Or (PunchDirectionId = "14") Or (PunchDirectionId = "16") Or (PunchDirectionId = "18") Or (PunchDirectionId = "20")) Then
                Return "in"
            Else
                Return "out"
            End If
        End Get
        Set(ByVal value As String)

            mdevicedirection = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by the public field mVerifyMode, so code that writes the field directly bypasses this
    ''' setter.
    ''' </summary>
    Public Property VerifyMode() As Integer
        Get
            Return mVerifyMode
        End Get
        Set(ByVal value As Integer)
            mVerifyMode = value
        End Set
    End Property

    Public Property DeviceEmpCode() As String
        Get
            If mDeviceEmpCode Is Nothing Then
                mDeviceEmpCode = ""
            End If
            Return mDeviceEmpCode
        End Get
        Set(ByVal value As String)
            mDeviceEmpCode = value
        End Set
    End Property

    Public Property DeviceName() As String
        Get
            If mDeviceName Is Nothing Then
                mDeviceName = ""
            End If
            Return mDeviceName
        End Get
        Set(ByVal value As String)
            mDeviceName = value
        End Set
    End Property

    ''' <summary>
    ''' An unset LogDate holds the default DateTime value rather than Nothing, so callers cannot
    ''' tell it apart from a real value by a null test.
    ''' </summary>
    Public Property LogDate() As DateTime
        Get
            Return mLogDate
        End Get
        Set(ByVal value As DateTime)
            mLogDate = value
        End Set
    End Property
    ''' <summary>
    ''' No null guard is applied here, unlike most other strings in this class, so callers must
    ''' handle Nothing.
    ''' </summary>
    Public Property LogDateInString() As String
        Get
            Return mLogDateInString
        End Get
        Set(ByVal value As String)
            mLogDateInString = value
        End Set
    End Property
    Public Property DownloadDate() As String
        Get
            Return mDownloadDate
        End Get
        Set(ByVal value As String)
            mDownloadDate = value
        End Set
    End Property

    Public Property Department() As String
        Get
            If mDepartment Is Nothing Then
                mDepartment = ""
            End If
            Return mDepartment
        End Get
        Set(ByVal value As String)
            mDepartment = value
        End Set
    End Property

    Public Property Designation() As String
        Get
            If mDesignation Is Nothing Then
                mDesignation = ""
            End If
            Return mDesignation
        End Get
        Set(ByVal value As String)
            mDesignation = value
        End Set
    End Property

    Public Property Status() As String
        Get
            If mStaus Is Nothing Then
                mStaus = ""
            End If
            Return mStaus
        End Get

        Set(ByVal value As String)
            mStaus = value
        End Set
    End Property

    Public Property Company() As String
        Get
            If mCompany Is Nothing Then
                mCompany = ""
            End If
            Return mCompany
        End Get

        Set(ByVal value As String)
            mCompany = value
        End Set
    End Property
    Public Property EmpName() As String
        Get
            If mEmpName Is Nothing Then
                mEmpName = ""
            End If
            Return mEmpName
        End Get

        Set(ByVal value As String)
            mEmpName = value
        End Set
    End Property
    Public Property WorkCode() As String
        Get
            If mWorkCode Is Nothing Then
                mWorkCode = ""
            End If
            Return mWorkCode
        End Get

        Set(ByVal value As String)
            mWorkCode = value
        End Set
    End Property
    ''' <summary>
    ''' Returns "0" when no privilege has been set, so callers always get a non-empty string.
    ''' </summary>
    Public Property Privilege() As String
        Get
            ' Handles Nothing. The next check repeats that case but also covers an empty string,
            ' so a caller that sets "" reads back "0".
            If mPrivilege Is Nothing Then
                mPrivilege = "0"
            End If
            ' For example, Privilege = "" followed by a read stores and returns "0". A value of
            ' "2" passes through unchanged.
            If String.IsNullOrEmpty(mPrivilege) Then
                mPrivilege = "0"
            End If
            Return mPrivilege
        End Get

        Set(ByVal value As String)
            mPrivilege = value
        End Set
    End Property
    ''' <summary>
    ''' Spelled Langitude and Lattitude, not the usual spellings; callers and any data binding must
    ''' use these exact names.
    ''' </summary>
    Public Property Langitude() As String
        Get
            If mLangitude Is Nothing Then
                mLangitude = ""
            End If
            Return mLangitude
        End Get

        Set(ByVal value As String)
            mLangitude = value
        End Set
    End Property

    Public Property Lattitude() As String
        Get
            If mLattitude Is Nothing Then
                mLattitude = ""
            End If
            Return mLattitude
        End Get

        Set(ByVal value As String)
            mLattitude = value
        End Set
    End Property


    ''' <summary>
    ''' FileName defaults to "" on read like the other guarded strings. Nothing here checks that the
    ''' name is a valid path.
    ''' </summary>
    Public Property FileName() As String
        Get
            If mFileName Is Nothing Then
                mFileName = ""
            End If
            Return mFileName
        End Get

        Set(ByVal value As String)
            mFileName = value
        End Set
    End Property
End Class

''' <summary>
''' Holds one biometric template record as text, together with its index, validity flag, version and
''' type labels. No values are checked or defaulted, so unset strings read back as Nothing and unset
''' integers as 0.
''' </summary>
Public Class BioDataBioTemplate
    Private mBiodataTemplate As String
    Private mBiodataIndex As Integer
    ''' <summary>
    ''' Valid is an integer flag, not a Boolean, so it is 0 unless a caller sets it.
    ''' </summary>
    Private mValid As Integer
    Private mVersion As String
    Private mBiotype As String
    Private mBiodataType As String
    Public Property BiodataTemplate() As String
        Get
            Return mBiodataTemplate
        End Get
        Set(ByVal value As String)
            mBiodataTemplate = value
        End Set
    End Property
    Public Property BiodataType() As String
        Get
            Return mBiodataType
        End Get
        Set(ByVal value As String)
            mBiodataType = value
        End Set
    End Property
    Public Property Biotype() As String
        Get
            Return mBiotype
        End Get
        Set(ByVal value As String)
            mBiotype = value
        End Set
    End Property
    Public Property BiodataIndex() As Integer
        Get
            Return mBiodataIndex
        End Get
        Set(ByVal value As Integer)
            mBiodataIndex = value
        End Set
    End Property
    Public Property Valid() As Integer
        Get
            Return mValid
        End Get
        Set(ByVal value As Integer)
            mValid = value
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
End Class

''' <summary>
''' Describes a user stored on a device: a PIN, a name, a finger index, a privilege and fingerprint
''' template text.
''' </summary>
Public Class DeviceUser
    Private mUserPin As String
    Private mUserName As String
    ''' <summary>
    ''' FID is an Integer and defaults to 0 when unset, so 0 is also the value for a user who has no
    ''' finger entry assigned.
    ''' </summary>
    Private mFID As Integer
    ''' <summary>
    ''' Unlike DeviceLogs.Privilege, this getter has no fallback, so an unset value reads as Nothing
    ''' rather than "0".
    ''' </summary>
    Private mPrivilege As String
    ''' <summary>
    ''' Templates are held as a single string, and any joining or splitting of several templates is
    ''' left to the caller.
    ''' </summary>
    Private mFingerPrintTemplates As String

    Public Property UserPin() As String
        Get
            Return mUserPin
        End Get
        Set(ByVal value As String)
            mUserPin = value
        End Set
    End Property
    Public Property UserName() As String
        Get
            Return mUserName
        End Get
        Set(ByVal value As String)
            mUserName = value
        End Set
    End Property
    Public Property FID() As Integer
        Get
            Return mFID
        End Get
        Set(ByVal value As Integer)
            mFID = value
        End Set
    End Property
    Public Property Privilege() As String
        Get
            Return mPrivilege
        End Get
        Set(ByVal value As String)
            mPrivilege = value
        End Set
    End Property

    Public Property FingerPrintTemplates() As String
        Get
            Return mFingerPrintTemplates
        End Get
        Set(ByVal value As String)
            mFingerPrintTemplates = value
        End Set
    End Property
End Class

''' <summary>
''' Describes a controlled door and its controller settings, time-zone links and lock options.
''' Duration, interval, sensor and verify-mode settings are strings, while the IDs are integers that
''' default to 0 when unset.
''' </summary>
Public Class Door
    Private mDoorId As Integer
    Private mControllerDoorId As Integer
    Private mControllerId As Integer
    Private mControllerName As String
    Private mDoorName As String
    Private mRecordStatus As Integer
    ''' <summary>
    ''' Both time-zone IDs default to 0 until set, and nothing here checks that they refer to an
    ''' existing time zone.
    ''' </summary>
    Private mValidTimeZoneId As Integer
    Private mNormalOpenTimeZoneId As Integer
    Private mLockDriveDuration As String
    Private mPunchInterval As String
    Private mSensorType As String
    Private mVerifyMode As String
    Private mDuressPassword As String
    Private mEmergencyPassword As String
    ''' <summary>
    ''' CurrentPanel and AllPanel are independent Booleans that both default to False. Nothing here
    ''' prevents both from being True together.
    ''' </summary>
    Private mCurrentPanel As Boolean
    Private mAllPanel As Boolean
    Private mDoorStatusDelay As Integer
    Private mCloseAndReverseLock As Boolean
    Private mIsAttendance As Boolean
    ''' <summary>
    ''' DoorNumber is a string, kept separate from the integer ControllerDoorId; the two are not
    ''' kept in sync.
    ''' </summary>
    Private mDoorNumber As String
    ''' <summary>
    ''' AuthorizedDoorId is a separate integer from DoorId. Setting one does not change the other.
    ''' </summary>
    Private mAuthorizedDoorId As Integer


    Public Property AuthorizedDoorId() As Integer
        Get
            Return mAuthorizedDoorId
        End Get
        Set(ByVal value As Integer)
            mAuthorizedDoorId = value
        End Set
    End Property

    Public Property DoorNumber() As String
        Get
            Return mDoorNumber
        End Get
        Set(ByVal value As String)
            mDoorNumber = value
        End Set
    End Property

    Public Property CloseAndReverseLock() As Boolean
        Get
            Return mCloseAndReverseLock
        End Get
        Set(ByVal value As Boolean)
            mCloseAndReverseLock = value
        End Set
    End Property

    Public Property DoorStatusDelay() As Integer
        Get
            Return mDoorStatusDelay
        End Get
        Set(ByVal value As Integer)
            mDoorStatusDelay = value
        End Set
    End Property

    Public Property DoorId() As Integer
        Get
            Return mDoorId
        End Get
        Set(ByVal value As Integer)
            mDoorId = value
        End Set
    End Property

    Public Property CurrentPanel() As Boolean
        Get
            Return mCurrentPanel
        End Get
        Set(ByVal value As Boolean)
            mCurrentPanel = value
        End Set
    End Property

    Public Property IsAttendance() As Boolean
        Get
            Return mIsAttendance
        End Get
        Set(ByVal value As Boolean)
            mIsAttendance = value
        End Set
    End Property

    Public Property AllPanel() As Boolean
        Get
            Return mAllPanel
        End Get
        Set(ByVal value As Boolean)
            mAllPanel = value
        End Set
    End Property

    Public Property DuressPassword() As String
        Get
            Return mDuressPassword
        End Get
        Set(ByVal value As String)
            mDuressPassword = value
        End Set
    End Property

    Public Property EmergencyPassword() As String
        Get
            Return mEmergencyPassword
        End Get
        Set(ByVal value As String)
            mEmergencyPassword = value
        End Set
    End Property

    Public Property PunchInterval() As String
        Get
            Return mPunchInterval
        End Get
        Set(ByVal value As String)
            mPunchInterval = value
        End Set
    End Property

    Public Property LockDriveDuration() As String
        Get
            Return mLockDriveDuration
        End Get
        Set(ByVal value As String)
            mLockDriveDuration = value
        End Set
    End Property

    Public Property ValidTimeZoneId() As Integer
        Get
            Return mValidTimeZoneId
        End Get
        Set(ByVal value As Integer)
            mValidTimeZoneId = value
        End Set
    End Property

    Public Property NormalOpenTimeZoneId() As Integer
        Get
            Return mNormalOpenTimeZoneId
        End Get
        Set(ByVal value As Integer)
            mNormalOpenTimeZoneId = value
        End Set
    End Property

    Public Property ControllerDoorId() As Integer
        Get
            Return mControllerDoorId
        End Get
        Set(ByVal value As Integer)
            mControllerDoorId = value
        End Set
    End Property

    Public Property ControllerId() As Integer
        Get
            Return mControllerId
        End Get
        Set(ByVal value As Integer)
            mControllerId = value
        End Set
    End Property

    Public Property VerifyMode() As String
        Get
            Return mVerifyMode
        End Get
        Set(ByVal value As String)
            mVerifyMode = value
        End Set
    End Property

    Public Property SensorType() As String
        Get
            Return mSensorType
        End Get
        Set(ByVal value As String)
            mSensorType = value
        End Set
    End Property

    Public Property ControllerName() As String
        Get
            Return mControllerName
        End Get
        Set(ByVal value As String)
            mControllerName = value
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

    Public Property DoorName() As String
        Get
            Return mDoorName
        End Get
        Set(ByVal value As String)
            mDoorName = value
        End Set
    End Property
End Class


''' <summary>
''' Holds one earning line that can belong to either a salary structure or a pay-slip record, each
''' identified by its own pair of IDs. Unused IDs stay at 0.
''' </summary>
Public Class EarningDetails
    Private mSalaryStructureEarningId As Integer
    Private mSalaryStructureId As Integer
    Private mPaySlipEarningId As Integer
    Private mPaySlipRecordId As Integer
    Private mEarningType As String
    ''' <summary>
    ''' Amount is stored as text, so any arithmetic needs parsing, and culture-specific number
    ''' formats pass through unchanged.
    ''' </summary>
    Private mAmount As String
    Private mCompanyWebsite As String
    ''' <summary>
    ''' The reimbursement flag is a Boolean, but IsTaxable is a string. The two flags therefore need
    ''' different comparisons in calling code.
    ''' </summary>
    Private mIsReimbursementItem As Boolean
    Private mIsTaxable As String
    Private mRemarks As String

    Public Property SalaryStructureEarningId() As Integer
        Get
            Return mSalaryStructureEarningId
        End Get
        Set(ByVal value As Integer)
            mSalaryStructureEarningId = value
        End Set
    End Property

    Public Property IsReimbursementItem() As Boolean
        Get
            Return mIsReimbursementItem
        End Get
        Set(ByVal value As Boolean)
            mIsReimbursementItem = value
        End Set
    End Property

    Public Property SalaryStructureId() As Integer
        Get
            Return mSalaryStructureId
        End Get
        Set(ByVal value As Integer)
            mSalaryStructureId = value
        End Set
    End Property

    Public Property PaySlipEarningId() As Integer
        Get
            Return mPaySlipEarningId
        End Get
        Set(ByVal value As Integer)
            mPaySlipEarningId = value
        End Set
    End Property

    Public Property PaySlipRecordId() As Integer
        Get
            Return mPaySlipRecordId
        End Get
        Set(ByVal value As Integer)
            mPaySlipRecordId = value
        End Set
    End Property

    ''' <summary>
    ''' Returns whatever text was assigned, or Nothing when unset; no mapping to True or False
    ''' happens here.
    ''' </summary>
    Public Property IsTaxable() As String
        Get
            Return mIsTaxable
        End Get
        Set(ByVal value As String)
            mIsTaxable = value
        End Set
    End Property

    Public Property EarningType() As String
        Get
            Return mEarningType
        End Get
        Set(ByVal value As String)
            mEarningType = value
        End Set
    End Property

    Public Property Amount() As String
        Get
            Return mAmount
        End Get
        Set(ByVal value As String)
            mAmount = value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Return mRemarks
        End Get
        Set(ByVal value As String)
            mRemarks = value
        End Set
    End Property

End Class

End Namespace
