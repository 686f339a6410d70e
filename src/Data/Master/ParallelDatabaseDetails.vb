Namespace Data.Master
''' <summary>
''' Per-log settings for an outside database, holding column names and formats for one punch record.
''' The Serializable note on ParallelAttLogExportDetails applies here too: DatabasePassword is
''' written with the rest, and renaming a private field breaks reading older stored copies. This
''' class has two reserved slots, not three.
''' </summary>
<Serializable()> _
Public Class ParallelDatabaseDetails

    ''' <summary>
    ''' Text fields start as "", while the Integer flags start at 0. Setters store whatever they are
    ''' given, Nothing included.
    ''' </summary>
    Private mDatabaseType As String = ""
    ''' <summary>
    ''' Service, Port and ServerName are all kept as text, so a port such as "5000" is never parsed
    ''' or range-checked here. Text such as "abc" is accepted just as readily, and any check falls
    ''' to the code that reads these values.
    ''' </summary>
    Private mService As String = ""
    Private mPort As String = ""
    Private mServerName As String = ""
    Private mDatabaseName As String = ""
    Private mDatabaseUserName As String = ""
    Private mDatabasePassword As String = ""
    Private mTableName As String = ""
    ''' <summary>
    ''' EmployeeCode and the other column-name slots, such as TableName, Direction and WorkCode, are
    ''' plain strings. Nothing here checks that a name is non-empty or that two slots differ, so two
    ''' slots may hold the same text.
    ''' </summary>
    Private mEmployeeCode As String = ""
    ''' <summary>
    ''' Kept apart from EmployeeCode; the two are set independently and nothing here derives one
    ''' from the other.
    ''' </summary>
    Private mEmployeeCodeInDevice As String = ""
    ''' <summary>
    ''' The log moment has three text slots, LogDate, LogTime and LogDateTime, each with its own
    ''' Format partner. Nothing keeps the six consistent with each other.
    ''' </summary>
    Private mLogDate As String = ""
    Private mDirection As String = ""
    Private mWorkCode As String = ""
    ''' <summary>
    ''' Each reserved slot is a pair of separate strings, set through separate properties. Filling
    ''' ReservedField1 leaves ReservedField1Value as it was, which is "" at first.
    ''' </summary>
    Private mReservedField1 As String = ""
    Private mReservedField1Value As String = ""
    Private mReservedField2 As String = ""
    Private mReservedField2Value As String = ""
    ''' <summary>
    ''' The reserved flags are Integers, not Booleans, and the setters accept any value, such as 2
    ''' or -1, without reducing it to 0 or 1. A flag is also independent of its slot: setting
    ''' ReservedField2 does not change IsReservedField2, and clearing the flag keeps the slot's
    ''' text.
    ''' </summary>
    Private mIsReservedField2 As Integer
    Private mIsReservedField1 As Integer

    ''' <summary>
    ''' Like the reserved flags, this Integer starts at 0 and holds any number written to it, with
    ''' no check that it is 0 or 1.
    ''' </summary>
    Private mIsParallelDatabaseDowload As Integer
    Private mLogTime As String = ""
    Private mLogDateTime As String = ""
    ''' <summary>
    ''' The three Format strings are only stored, never applied. Nothing in this class parses
    ''' LogDate, LogTime or LogDateTime against them, so a value that does not match its format is
    ''' kept unchanged.
    ''' </summary>
    Private mLogTimeFormat As String = ""
    Private mLogDateTimeFormat As String = ""
    Private mLogDateFormat As String = ""
    ''' <summary>
    ''' Stored as plain text next to Direction; nothing in this class relates them to it.
    ''' </summary>
    Private mInValue As String = ""
    ''' <summary>
    ''' OutValue is independent of InValue, and nothing stops both from holding the same text, such
    ''' as "1" and "1".
    ''' </summary>
    Private mOutValue As String = ""
    ''' <summary>
    ''' SerialNumb, DeviceShortName and DeviceId are three separate device slots, each set on its
    ''' own with no link between them.
    ''' </summary>
    Private mSerialNumb As String = ""
    Private mDeviceShortName As String = ""
    Private mVerifyMode As String = ""
    Private mAttPhoto As String = ""
    Private mDownloadDate As String = ""
    ''' <summary>
    ''' DownloadDateFormat pairs with DownloadDate the same way the log formats pair with their
    ''' values. Both are text, and DownloadDate is not a Date, so no parsing happens here.
    ''' </summary>
    Private mDownloadDateFormat As String = ""
    Private mDeviceId As String = ""

    ''' <summary>
    ''' In the second set, the field names put the 2 after Format, as in mLogDateTimeFormat2. The
    ''' property names put it before, as in LogDateTime2Format. Bind by the property name, and
    ''' expect the field name in serialized data.
    ''' </summary>
    Private mLogDateTime2 As String = ""
    Private mLogDateTimeFormat2 As String = ""
    Private mLogDate2 As String = ""
    Private mLogDateFormat2 As String = ""
    Private mLogTime2 As String = ""
    Private mLogTimeFormat2 As String = ""

    ''' <summary>
    ''' Properties declared without an access modifier, as every property in this class is, are
    ''' Public in Visual Basic. Each one reads or writes its field directly with no validation, so
    ''' reading straight after a write returns the written value.
    ''' </summary>
    Property SerialNumb() As String
        Get
            Return mSerialNumb
        End Get
        Set(ByVal value As String)
            mSerialNumb = value
        End Set
    End Property
    Property VerifyMode() As String
        Get
            Return mVerifyMode
        End Get
        Set(ByVal value As String)
            mVerifyMode = value
        End Set
    End Property
    Property AttPhoto() As String
        Get
            Return mAttPhoto
        End Get
        Set(ByVal value As String)
            mAttPhoto = value
        End Set
    End Property
    Property DownloadDate() As String
        Get
            Return mDownloadDate
        End Get
        Set(ByVal value As String)
            mDownloadDate = value
        End Set
    End Property
    Property DownloadDateFormat() As String
        Get
            Return mDownloadDateFormat
        End Get
        Set(ByVal value As String)
            mDownloadDateFormat = value
        End Set
    End Property

    Property DeviceShortName() As String
        Get
            Return mDeviceShortName
        End Get
        Set(ByVal value As String)
            mDeviceShortName = value
        End Set
    End Property
    ''' <summary>
    ''' DatabaseType is free text with no fixed list of allowed values, so any spelling or casing is
    ''' kept exactly as written.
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
    Property EmployeeCode() As String
        Get
            Return mEmployeeCode
        End Get
        Set(ByVal value As String)
            mEmployeeCode = value
        End Set
    End Property
    Property EmployeeCodeInDevice() As String
        Get
            Return mEmployeeCodeInDevice
        End Get
        Set(ByVal value As String)
            mEmployeeCodeInDevice = value
        End Set
    End Property
    Property LogDate() As String
        Get
            Return mLogDate
        End Get
        Set(ByVal value As String)
            mLogDate = value
        End Set
    End Property
    Property Direction() As String
        Get
            Return mDirection
        End Get
        Set(ByVal value As String)
            mDirection = value
        End Set
    End Property
    Property WorkCode() As String
        Get
            Return mWorkCode
        End Get
        Set(ByVal value As String)
            mWorkCode = value
        End Set
    End Property

    ''' <summary>
    ''' ReservedField1 and ReservedField2 follow the same pattern with separate fields, so one
    ''' slot's name, value and flag never affect the other slot's.
    ''' </summary>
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

    Property ReservedField2Value() As String
        Get
            Return mReservedField2Value
        End Get
        Set(ByVal value As String)
            mReservedField2Value = value
        End Set
    End Property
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


    Property IsParallelDatabaseDowload() As Integer
        Get
            Return mIsParallelDatabaseDowload
        End Get
        Set(ByVal value As Integer)
            mIsParallelDatabaseDowload = value
        End Set
    End Property

    Property LogTime() As String
        Get
            Return mLogTime
        End Get
        Set(ByVal value As String)
            mLogTime = value
        End Set
    End Property
    ''' <summary>
    ''' LogDateTime is its own text slot, not a combination of LogDate and LogTime. Writing it
    ''' changes neither of those, and writing them does not rebuild it.
    ''' </summary>
    Property LogDateTime() As String
        Get
            Return mLogDateTime
        End Get
        Set(ByVal value As String)
            mLogDateTime = value
        End Set
    End Property
    Property LogTimeFormat() As String
        Get
            Return mLogTimeFormat
        End Get
        Set(ByVal value As String)
            mLogTimeFormat = value
        End Set
    End Property
    Property LogDateTimeFormat() As String
        Get
            Return mLogDateTimeFormat
        End Get
        Set(ByVal value As String)
            mLogDateTimeFormat = value
        End Set
    End Property
    Property LogDateFormat() As String
        Get
            Return mLogDateFormat
        End Get
        Set(ByVal value As String)
            mLogDateFormat = value
        End Set
    End Property
    Property InValue() As String
        Get
            Return mInValue
        End Get
        Set(ByVal value As String)
            mInValue = value
        End Set
    End Property
    Property OutValue() As String
        Get
            Return mOutValue
        End Get
        Set(ByVal value As String)
            mOutValue = value
        End Set
    End Property
    ''' <summary>
    ''' DeviceId is a String rather than an Integer, so a value such as "007" keeps its leading
    ''' zeros, and text such as "A1" is allowed.
    ''' </summary>
    Property DeviceId() As String
        Get
            Return mDeviceId
        End Get
        Set(ByVal value As String)
            mDeviceId = value
        End Set
    End Property

#Region "Second Log Date and Time"
    ''' <summary>
    ''' The second set mirrors the first but uses its own six fields, so LogDateTime2 and
    ''' LogDateTime never share storage. Each starts as "" and changes only through its own setter.
    ''' </summary>
    Property LogDateTime2() As String
        Get
            Return mLogDateTime2
        End Get
        Set(ByVal value As String)
            mLogDateTime2 = value
        End Set
    End Property
    
    Property LogDateTime2Format() As String
        Get
            Return mLogDateTimeFormat2
        End Get
        Set(ByVal value As String)
            mLogDateTimeFormat2 = value
        End Set
    End Property
    Property LogDate2() As String
        Get
            Return mLogDate2
        End Get
        Set(ByVal value As String)
            mLogDate2 = value
        End Set
    End Property
    Property LogDate2Format() As String
        Get
            Return mLogDateFormat2
        End Get
        Set(ByVal value As String)
            mLogDateFormat2 = value
        End Set
    End Property
    Property LogTime2() As String
        Get
            Return mLogTime2
        End Get
        Set(ByVal value As String)
            mLogTime2 = value
        End Set
    End Property
    Property LogTime2Format() As String
        Get
            Return mLogTimeFormat2
        End Get
        Set(ByVal value As String)
            mLogTimeFormat2 = value
        End Set
    End Property
#End Region


End Class
End Namespace
