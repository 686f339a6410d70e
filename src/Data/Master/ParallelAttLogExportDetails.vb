' Groups one set of named text values for an attendance export: connection details (database type,
' service, port, server, database name, user, password, path, table), per-record values such as
' dates, times, devices, locations, status and durations, and three optional reserved fields.
' Every member is a property over a private field, with no validation, parsing or cross-checking,
' so callers can fill and read the object in any order. String fields start as the empty string
' and Integer fields start at zero, so an unset member never reads back as Nothing. Because the
' class is marked Serializable, serializers that honour the attribute copy every private field,
' the password included.
Namespace Data.Master
''' <summary>
''' Serializers driven by this attribute work from the private fields, not the properties, so
''' renaming or retyping a field changes the serialized shape and can stop earlier serialized data
''' from loading.
''' </summary>
<Serializable()> _
Public Class ParallelAttLogExportDetails

    ''' <summary>
    ''' Declared as Integer, not Boolean: it defaults to 0 and accepts any value, since nothing here
    ''' limits it to 0 and 1.
    ''' </summary>
    Private mIsParallelDatabaseDowload As Integer
    ''' <summary>
    ''' Each String field is initialised to the empty string, so its getter returns "" until a
    ''' setter runs; passing Nothing to a setter still stores Nothing.
    ''' </summary>
    Private mDatabaseType As String = ""
    Private mService As String = ""
    Private mPort As String = ""
    Private mServerName As String = ""
    Private mDatabaseName As String = ""
    Private mDatabaseUserName As String = ""
    ''' <summary>
    ''' Held as plain text in an ordinary field like the other connection values, and serialized
    ''' with them.
    ''' </summary>
    Private mDatabasePassword As String = ""
    Private mDBPath As String = ""
    Private mTableName As String = ""
    ''' <summary>
    ''' The date and its format are two separate strings, and the class never parses either one. For
    ''' example, "05/03" with any format string is stored as given, and a value that does not match
    ''' its format is not detected here.
    ''' </summary>
    Private mAttendanceDate As String = ""
    Private mAttendanceDateFormat As String = ""
    Private mEmployeeCode As String = ""
    Private mCompany As String = ""
    Private mCategory As String = ""
    Private mDepartment As String = ""
    Private mDesignation As String = ""
    Private mEmployementType As String = ""
    ''' <summary>
    ''' InDate/InDateFormat, InTime/InTimeFormat and the matching out pairs follow the same
    ''' value-plus-format pattern; no check ties a value to its format, or requires one when the
    ''' other is set.
    ''' </summary>
    Private mInDate As String = ""
    Private mInDateFormat As String = ""
    Private mInTime As String = ""
    Private mInTimeFormat As String = ""
    Private mInDevice As String = ""
    Private mInLocation As String = ""
    Private mOutDate As String = ""
    Private mOutDateFormat As String = ""
    Private mOutTime As String = ""
    Private mOutTimeFormat As String = ""
    Private mOutDevice As String = ""
    Private mOutLocation As String = ""
    ''' <summary>
    ''' Status, durations, late, early, overtime, leave and OD values are all text, so a duration
    ''' such as "08:30" or "8.5" is kept exactly as assigned, with no normalising.
    ''' </summary>
    Private mStatus As String = ""
    Private mStatusCode As String = ""
    Private mDuration As String = ""
    Private mLateBy As String = ""
    Private mEarlyBy As String = ""
    Private mOverTime As String = ""
    Private mIsOnLeave As String = ""
    Private mLeaveType As String = ""
    Private mIsOnOD As String = ""
    Private mODDuration As String = ""
    Private mPunchRecords As String = ""
    Private mShiftName As String = ""
    ''' <summary>
    ''' Each reserved field is a triple: a name (ReservedFieldN), a value (ReservedFieldNValue) and
    ''' an Integer IsReservedFieldN declared below. The three are independent fields, so setting one
    ''' neither changes nor requires the others.
    ''' </summary>
    Private mReservedField1 As String = ""
    Private mReservedField1Value As String = ""
    Private mReservedField2 As String = ""
    Private mReservedField2Value As String = ""
    Private mIsReservedField2 As Integer
    Private mIsReservedField1 As Integer
    Private mIsReservedField3 As Integer
    Private mReservedField3 As String = ""
    Private mReservedField3Value As String = ""
    Private mEmployeeName As String = ""

    ''' <summary>
    ''' These properties have no access modifier, so in a VB class they are Public. Each getter
    ''' returns its backing field unchanged, and each setter overwrites it with no side effects.
    ''' </summary>
    Property AttendanceDate() As String
        Get
            Return mAttendanceDate
        End Get
        Set(ByVal value As String)
            mAttendanceDate = value
        End Set
    End Property

    Property AttendanceDateFormat() As String
        Get
            Return mAttendanceDateFormat
        End Get
        Set(ByVal value As String)
            mAttendanceDateFormat = value
        End Set
    End Property
    ''' <summary>
    ''' EmployeeCode and EmployeeName are kept separately, and nothing here keeps them consistent
    ''' with each other.
    ''' </summary>
    Property EmployeeCode() As String
        Get
            Return mEmployeeCode
        End Get
        Set(ByVal value As String)
            mEmployeeCode = value
        End Set
    End Property
   
    Property Company() As String
        Get
            Return mCompany
        End Get
        Set(ByVal value As String)
            mCompany = value
        End Set
    End Property
    Property Category() As String
        Get
            Return mCategory
        End Get
        Set(ByVal value As String)
            mCategory = value
        End Set
    End Property
    Property Department() As String
        Get
            Return mDepartment
        End Get
        Set(ByVal value As String)
            mDepartment = value
        End Set
    End Property
    Property Designation() As String
        Get
            Return mDesignation
        End Get
        Set(ByVal value As String)
            mDesignation = value
        End Set
    End Property
    Property EmployementType() As String
        Get
            Return mEmployementType
        End Get
        Set(ByVal value As String)
            mEmployementType = value
        End Set
    End Property
    Property InDate() As String
        Get
            Return mInDate
        End Get
        Set(ByVal value As String)
            mInDate = value
        End Set
    End Property
    Property InDateFormat() As String
        Get
            Return mInDateFormat
        End Get
        Set(ByVal value As String)
            mInDateFormat = value
        End Set
    End Property
    Property InTime() As String
        Get
            Return mInTime
        End Get
        Set(ByVal value As String)
            mInTime = value
        End Set
    End Property
    Property InTimeFormat() As String
        Get
            Return mInTimeFormat
        End Get
        Set(ByVal value As String)
            mInTimeFormat = value
        End Set
    End Property
    Property InLocation() As String
        Get
            Return mInLocation
        End Get
        Set(ByVal value As String)
            mInLocation = value
        End Set
    End Property
    Property InDevice() As String
        Get
            Return mInDevice
        End Get
        Set(ByVal value As String)
            mInDevice = value
        End Set
    End Property
    ''' <summary>
    ''' The out-side properties begin with a lower-case letter. VB callers are unaffected because VB
    ''' names are case-insensitive, but C# code and name lookups through reflection, which match
    ''' case by default, must use outDate, outTime and so on exactly.
    ''' </summary>
    Property outDate() As String
        Get
            Return mOutDate
        End Get
        Set(ByVal value As String)
            mOutDate = value
        End Set
    End Property
    Property outDateFormat() As String
        Get
            Return mOutDateFormat
        End Get
        Set(ByVal value As String)
            mOutDateFormat = value
        End Set
    End Property
    Property outTime() As String
        Get
            Return mOutTime
        End Get
        Set(ByVal value As String)
            mOutTime = value
        End Set
    End Property
    Property outTimeFormat() As String
        Get
            Return mOutTimeFormat
        End Get
        Set(ByVal value As String)
            mOutTimeFormat = value
        End Set
    End Property
    Property outLocation() As String
        Get
            Return mOutLocation
        End Get
        Set(ByVal value As String)
            mOutLocation = value
        End Set
    End Property
    Property outDevice() As String
        Get
            Return mOutDevice
        End Get
        Set(ByVal value As String)
            mOutDevice = value
        End Set
    End Property
    Property Status() As String
        Get
            Return mStatus
        End Get
        Set(ByVal value As String)
            mStatus = value
        End Set
    End Property
    Property StatusCode() As String
        Get
            Return mStatusCode
        End Get
        Set(ByVal value As String)
            mStatusCode = value
        End Set
    End Property
    Property Duration() As String
        Get
            Return mDuration
        End Get
        Set(ByVal value As String)
            mDuration = value
        End Set
    End Property
    Property LateBy() As String
        Get
            Return mLateBy
        End Get
        Set(ByVal value As String)
            mLateBy = value
        End Set
    End Property
    Property EarlyBy() As String
        Get
            Return mEarlyBy
        End Get
        Set(ByVal value As String)
            mEarlyBy = value
        End Set
    End Property
    Property OverTime() As String
        Get
            Return mOverTime
        End Get
        Set(ByVal value As String)
            mOverTime = value
        End Set
    End Property
    Property IsOnLeave() As String
        Get
            Return mIsOnLeave
        End Get
        Set(ByVal value As String)
            mIsOnLeave = value
        End Set
    End Property
    Property LeaveType() As String
        Get
            Return mLeaveType
        End Get
        Set(ByVal value As String)
            mLeaveType = value
        End Set
    End Property
    Property IsOnOD() As String
        Get
            Return mIsOnOD
        End Get
        Set(ByVal value As String)
            mIsOnOD = value
        End Set
    End Property
    Property ODDuration() As String
        Get
            Return mODDuration
        End Get
        Set(ByVal value As String)
            mODDuration = value
        End Set
    End Property
    ''' <summary>
    ''' All punch records are held as one string; the class does not split it into separate punches
    ''' or count them.
    ''' </summary>
    Property PunchRecords() As String
        Get
            Return mPunchRecords
        End Get
        Set(ByVal value As String)
            mPunchRecords = value
        End Set
    End Property
    Property ShiftName() As String
        Get
            Return mShiftName
        End Get
        Set(ByVal value As String)
            mShiftName = value
        End Set
    End Property
    ''' <summary>
    ''' Connection details are separate strings, Port included, so a port such as "5000" is stored
    ''' as text and never checked to be numeric or in range.
    ''' </summary>
    Property DatabaseType() As String
        Get
            Return mDatabaseType
        End Get
        Set(ByVal value As String)
            mDatabaseType = value
        End Set
    End Property
    Property Service() As String
        Get
            Return mService
        End Get
        Set(ByVal value As String)
            mService = value
        End Set
    End Property
    Property Port() As String
        Get
            Return mPort
        End Get
        Set(ByVal value As String)
            mPort = value
        End Set
    End Property
    Property ServerName() As String
        Get
            Return mServerName
        End Get
        Set(ByVal value As String)
            mServerName = value
        End Set
    End Property
    Property DatabaseName() As String
        Get
            Return mDatabaseName
        End Get
        Set(ByVal value As String)
            mDatabaseName = value
        End Set
    End Property
    Property DatabaseUserName() As String
        Get
            Return mDatabaseUserName
        End Get
        Set(ByVal value As String)
            mDatabaseUserName = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored text exactly as set, with no masking or encoding.
    ''' </summary>
    Property DatabasePassword() As String
        Get
            Return mDatabasePassword
        End Get
        Set(ByVal value As String)
            mDatabasePassword = value
        End Set
    End Property

    Property TableName() As String
        Get
            Return mTableName
        End Get
        Set(ByVal value As String)
            mTableName = value
        End Set
    End Property
    ''' <summary>
    ''' DBPath and ServerName/DatabaseName can all be set at once; nothing here chooses between them
    ''' or requires either.
    ''' </summary>
    Property DBPath() As String
        Get
            Return mDBPath
        End Get
        Set(ByVal value As String)
            mDBPath = value
        End Set
    End Property
    Property ReservedField1() As String
        Get
            Return mReservedField1
        End Get
        Set(ByVal value As String)
            mReservedField1 = value
        End Set
    End Property
    Property ReservedField1Value() As String
        Get
            Return mReservedField1Value
        End Get
        Set(ByVal value As String)
            mReservedField1Value = value
        End Set
    End Property
    Property ReservedField2() As String
        Get
            Return mReservedField2
        End Get
        Set(ByVal value As String)
            mReservedField2 = value
        End Set
    End Property
    Property ReservedField3Value() As String
        Get
            Return mReservedField3Value
        End Get
        Set(ByVal value As String)
            mReservedField3Value = value
        End Set
    End Property
    Property ReservedField3() As String
        Get
            Return mReservedField3
        End Get
        Set(ByVal value As String)
            mReservedField3 = value
        End Set
    End Property

    Property ReservedField2Value() As String
        Get
            Return mReservedField2Value
        End Get
        Set(ByVal value As String)
            mReservedField2Value = value
        End Set
    End Property
    ''' <summary>
    ''' Like the other Is-prefixed members, this stores any Integer as given, and an instance that
    ''' was never set reports 0.
    ''' </summary>
    Property IsReservedField2() As Integer
        Get
            Return mIsReservedField2
        End Get
        Set(ByVal value As Integer)
            mIsReservedField2 = value
        End Set
    End Property
    Property IsReservedField1() As Integer
        Get
            Return mIsReservedField1
        End Get
        Set(ByVal value As Integer)
            mIsReservedField1 = value
        End Set
    End Property
    Property IsReservedField3() As Integer
        Get
            Return mIsReservedField3
        End Get
        Set(ByVal value As Integer)
            mIsReservedField3 = value
        End Set
    End Property


    Property IsParallelDatabaseDowload() As Integer
        Get
            Return mIsParallelDatabaseDowload
        End Get
        Set(ByVal value As Integer)
            mIsParallelDatabaseDowload = value
        End Set
    End Property
    ''' <summary>
    ''' An empty EmployeeName reads back as "", not Nothing, because of the field initialiser; a
    ''' caller can tell a missing name apart only if it explicitly assigns Nothing.
    ''' </summary>
    Property EmployeeName() As String
        Get
            Return mEmployeeName
        End Get
        Set(ByVal value As String)
            mEmployeeName = value
        End Set
    End Property
End Class
End Namespace
