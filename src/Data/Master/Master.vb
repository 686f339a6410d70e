' Declares plain data-holder classes that carry master records and settings between the rest of
' the program and its storage or screens: geofences, holidays, leave entries and leave types,
' device linkage settings, raw logs, manual punches, export and FTP format settings, loans and
' repayments, mail server details, multi-card door combinations and employee groups. Every class
' is a set of private fields with Get/Set properties that store and return values unchanged, so no
' class validates, converts or derives anything except the two properties whose type differs from
' their backing field. No state is shared between instances or classes, and no call order is
' needed: a caller fills whichever properties it needs and reads them back. Defaults follow the
' field declarations: numbers start at 0, Booleans at False, dates at DateTime.MinValue, and
' strings either at "" where initialised or at Nothing otherwise.
Imports System.IO
Imports System.Web.UI
Imports eTimeTrackLiteLibrary.DataBase
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.SqlClient

Namespace Data.Master
    ''' <summary>
    ''' Holds one geofence: an integer key, a name, a description and a Locations value kept as a
    ''' single string. Nothing here parses or checks Locations, so its layout is whatever the code
    ''' that sets it writes, and any reader must expect that same layout.
    ''' </summary>
    Public Class Geofence
        ''' <summary>
        ''' None of the four fields has an initialiser, so GeofenceId reads 0 and the three strings
        ''' read Nothing until set; a caller that concatenates or trims an unset name must handle
        ''' Nothing rather than an empty string.
        ''' </summary>
        Private mGeofenceId As Integer
        Private mGeofenceName As String
        Private mDescription As String
        Private mLocations As String
        Public Property GeofenceId() As Integer
            Get
                ' The getter returns the field directly; an id of 0 is indistinguishable from
                ' "never assigned", so code that treats 0 as "new record" depends on callers never
                ' storing 0 as a real key.
                Return mGeofenceId
            End Get
            Set(ByVal value As Integer)
                mGeofenceId = value
            End Set
        End Property

        Public Property GeofenceName() As String
            Get
                Return mGeofenceName
            End Get
            Set(ByVal value As String)
                mGeofenceName = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return mDescription
            End Get
            Set(ByVal value As String)
                mDescription = value
            End Set
        End Property

        Public Property Locations() As String
            Get
                ' Locations is returned exactly as stored, with no trimming or splitting; two
                ' geofences with the same points in a different text order compare as different
                ' strings.
                Return mLocations
            End Get
            Set(ByVal value As String)
                mLocations = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Holds one holiday. Unlike Geofence, every string field here is initialised to an empty
    ''' string, so a freshly created Holiday reads "" for its name, date, description and groups,
    ''' and only the two integer keys start at 0.
    ''' </summary>
    Public Class Holiday
        Private mHolidayId As Integer
        Private mHolidayName As String = ""

        Private mCompanyId As Integer

        ''' <summary>
        ''' The holiday date is kept as text, not DateTime, so no parsing or range check happens on
        ''' assignment. Sorting or comparing these values as strings follows character order, which
        ''' matches calendar order only if every writer uses the same fixed-width, year-first
        ''' layout.
        ''' </summary>
        Private mHolidayDate As String = ""

        Private mDescription As String = ""

        ''' <summary>
        ''' Group assignment is held as one string rather than a list, so a holiday that applies to
        ''' several groups must encode them inside this text; the class neither splits nor validates
        ''' it.
        ''' </summary>
        Private mHolidayGroups As String = ""

        Public Property HolidayId() As Integer
            Get
                Return mHolidayId
            End Get
            Set(ByVal value As Integer)
                mHolidayId = value
            End Set
        End Property
        Public Property HolidayName() As String
            Get
                Return mHolidayName
            End Get
            Set(ByVal value As String)
                mHolidayName = value
            End Set
        End Property

        Public Property CompanyId() As Integer
            Get
                Return mCompanyId
            End Get
            Set(ByVal value As Integer)
                ' CompanyId accepts any integer, including 0 and negatives; nothing here links it
                ' to an existing company.
                mCompanyId = value
            End Set
        End Property

        Public Property HolidayDate() As String
            Get
                Return mHolidayDate
            End Get
            Set(ByVal value As String)
                ' The setter stores the date text exactly as given, so a value with surrounding
                ' spaces or a different separator is kept as is and reaches every later comparison
                ' unchanged.
                mHolidayDate = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return mDescription
            End Get
            Set(ByVal value As String)
                mDescription = value
            End Set
        End Property

        Public Property HolidayGroups() As String
            Get
                Return mHolidayGroups
            End Get
            Set(ByVal value As String)
                mHolidayGroups = value
            End Set
        End Property

    End Class
    ''' <summary>
    ''' Holds one leave request for a single employee, or for several through EmployeeList. It
    ''' carries both keys (LeaveTypeId, EmployeeId) and display copies (LeaveTypeSName,
    ''' EmployeeName, EmployeeCode); these are independent fields, so changing EmployeeId does not
    ''' refresh the name or code, and the caller must keep them consistent.
    ''' </summary>
    Public Class LeaveEntry
        Private mLeaveEntryId As Integer
        Private mLeaveTypeId As Integer
        Private mLeaveTypeSName As String
        Private mEmployeeId As Integer
        Private mEmployeeName As String
        Private mEmployeeCode As String
        Private mLeaveDuration As String
        ''' <summary>
        ''' EmployeeList is an untyped ArrayList that starts as Nothing, so a caller must assign a
        ''' list before adding to it. The getter hands back the same list object, so items a caller
        ''' adds or removes through the returned reference change this entry's list too.
        ''' </summary>
        Private mEmployeeList As ArrayList
        Private mLeaveStatus As String
        ''' <summary>
        ''' FromDate and ToDate default to DateTime.MinValue and are stored without any check that
        ''' FromDate is on or before ToDate; a range where ToDate is earlier is accepted as is.
        ''' </summary>
        Private mFromDate As DateTime
        Private mToDate As DateTime
        ''' <summary>
        ''' Approval is a String here, while ManualEntry keeps its own IsApproved as an Integer, so
        ''' the two cannot be compared or copied without a conversion.
        ''' </summary>
        Private mIsApproved As String
        Private mApprovedBy As String
        Private mRemarks As String

        ''' <summary>
        ''' The audit fields (modifier, created and last-modified dates) are not filled
        ''' automatically; they keep their defaults, which is DateTime.MinValue for the two dates,
        ''' until a caller sets them.
        ''' </summary>
        Private mLastModifiedBy As String
        Private mCreatedDate As DateTime
        Private mLastModifiedDate As DateTime

        Public Property LeaveEntryId() As Integer
            Get
                Return mLeaveEntryId
            End Get
            Set(ByVal value As Integer)
                mLeaveEntryId = value
            End Set
        End Property

        Public Property LeaveTypeId() As Integer
            Get
                Return mLeaveTypeId
            End Get
            Set(ByVal value As Integer)
                mLeaveTypeId = value
            End Set
        End Property

        Public Property EmployeeId() As Integer
            Get
                Return mEmployeeId
            End Get
            Set(ByVal value As Integer)
                mEmployeeId = value
            End Set
        End Property

        Public Property EmployeeList() As ArrayList
            Get
                ' The getter returns the stored reference itself rather than a copy, matching the
                ' sharing described on the field.
                Return mEmployeeList
            End Get
            Set(ByVal value As ArrayList)
                ' Assigning a list replaces the reference; the old list is not cleared, so another
                ' holder of it still sees its items.
                mEmployeeList = value
            End Set
        End Property

        Public Property LeaveTypeSName() As String
            Get
                Return mLeaveTypeSName
            End Get
            Set(ByVal value As String)
                mLeaveTypeSName = value
            End Set
        End Property

        Public Property LeaveDuration() As String
            Get
                ' LeaveDuration is text, so a duration such as "0.5" is only a string here; any
                ' arithmetic on it requires the caller to parse it, and a value that does not
                ' parse is still accepted by this setter.
                Return mLeaveDuration
            End Get
            Set(ByVal value As String)
                mLeaveDuration = value
            End Set
        End Property
        Public Property EmployeeName() As String
            Get
                Return mEmployeeName
            End Get
            Set(ByVal value As String)
                mEmployeeName = value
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
        Public Property LeaveStatus() As String
            Get
                Return mLeaveStatus
            End Get
            Set(ByVal value As String)
                mLeaveStatus = value
            End Set
        End Property

        Public Property FromDate() As DateTime
            Get
                Return mFromDate
            End Get
            Set(ByVal value As DateTime)
                ' Setting FromDate does not move ToDate, so shifting a range means assigning both.
                mFromDate = value
            End Set
        End Property

        Public Property ToDate() As DateTime
            Get
                Return mToDate
            End Get
            Set(ByVal value As DateTime)
                mToDate = value
            End Set
        End Property

        Public Property IsApproved() As String
            Get
                Return mIsApproved
            End Get
            Set(ByVal value As String)
                ' Any string is accepted as the approval value; the class does not restrict it to
                ' a fixed set.
                mIsApproved = value
            End Set
        End Property

        Public Property ApprovedBy() As String
            Get
                Return mApprovedBy
            End Get
            Set(ByVal value As String)
                mApprovedBy = value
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

        Public Property LastModifiedBy() As String
            Get
                Return mLastModifiedBy
            End Get
            Set(ByVal value As String)
                mLastModifiedBy = value
            End Set
        End Property

        Public Property CreatedDate() As DateTime
            Get
                Return mCreatedDate
            End Get
            Set(ByVal value As DateTime)
                mCreatedDate = value
            End Set
        End Property

        Public Property LastModifiedDate() As DateTime
            Get
                Return mLastModifiedDate
            End Get
            Set(ByVal value As DateTime)
                mLastModifiedDate = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Holds the definition of one leave type. Its switches (weekly-off, holiday, negative balance)
    ''' are Integers rather than Booleans, and its limits are Strings, so callers decide what
    ''' numbers and text mean; the class only stores them.
    ''' </summary>
    Public Class LeaveType
        Private mLeaveTypeId As Integer
        ''' <summary>
        ''' Full name and short name are separate fields with no link between them; LeaveEntry
        ''' carries its own copy of the short name, which does not follow changes made here.
        ''' </summary>
        Private mLeaveTypeFName As String
        Private mLeaveTypeSName As String
        Private mGender As String
        Private mMarkedAs As String
        ''' <summary>
        ''' The three switch fields accept any integer, not only 0 and 1, so code that tests them
        ''' with "= 1" and code that tests "&lt;&gt; 0" give different answers for a stored 2.
        ''' </summary>
        Private mConsiderWeeklyOff As Integer
        Private mConsiderHoliday As Integer
        Private mIsAllowNegativeBalance As Integer
        ''' <summary>
        ''' Yearly and carry-forward limits are held as text, so "10" and "ten" are both accepted;
        ''' arithmetic needs a conversion by the caller, and an empty or Nothing value must be
        ''' handled before it.
        ''' </summary>
        Private mYearlyLimit As String
        Private mCarryforwardLimit As String
        Private mDescription As String
        ''' <summary>
        ''' RecordStatus starts at 0 like every Integer field here; the class assigns no meaning to
        ''' particular values.
        ''' </summary>
        Private mRecordStatus As Integer
        Public Property LeaveTypeId() As Integer
            Get
                Return mLeaveTypeId
            End Get
            Set(ByVal value As Integer)
                mLeaveTypeId = value
            End Set
        End Property
        Public Property LeaveTypeFName() As String
            Get
                Return mLeaveTypeFName
            End Get
            Set(ByVal value As String)
                mLeaveTypeFName = value
            End Set
        End Property
        Public Property MarkedAs() As String
            Get
                Return mMarkedAs
            End Get
            Set(ByVal value As String)
                mMarkedAs = value
            End Set
        End Property
        Public Property LeaveTypeSName() As String
            Get
                Return mLeaveTypeSName
            End Get
            Set(ByVal value As String)
                mLeaveTypeSName = value
            End Set
        End Property
        Public Property ConsiderWeeklyOff() As Integer
            Get
                Return mConsiderWeeklyOff
            End Get
            Set(ByVal value As Integer)
                mConsiderWeeklyOff = value
            End Set
        End Property

        Public Property IsAllowNegativeBalance() As Integer
            Get
                Return mIsAllowNegativeBalance
            End Get
            Set(ByVal value As Integer)
                ' Because the field is an Integer, a caller that assigns a Boolean through this
                ' property relies on VB's implicit conversion, which turns True into -1 rather
                ' than 1.
                mIsAllowNegativeBalance = value
            End Set
        End Property
        Public Property ConsiderHoliday() As Integer
            Get
                Return mConsiderHoliday
            End Get
            Set(ByVal value As Integer)
                mConsiderHoliday = value
            End Set
        End Property
        Public Property YearlyLimit() As String
            Get
                Return mYearlyLimit
            End Get
            Set(ByVal value As String)
                ' The limit is stored as given, with no trimming, so " 5" and "5" are kept as
                ' different values.
                mYearlyLimit = value
            End Set
        End Property
        Public Property CarryforwardLimit() As String
            Get
                Return mCarryforwardLimit
            End Get
            Set(ByVal value As String)
                mCarryforwardLimit = value
            End Set
        End Property
        Public Property Gender() As String
            Get
                Return mGender
            End Get
            Set(ByVal value As String)
                mGender = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return mDescription
            End Get
            Set(ByVal value As String)
                mDescription = value
            End Set
        End Property
        'Set/Get Status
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
    ''' Holds one linkage setting for a controller: an event type, an input address, an output type,
    ''' an output address, an output time and a Reserved value. All of these except the two ids and
    ''' the status are Strings, so addresses and times are not parsed or range-checked when set.
    ''' </summary>
    Public Class LinkageSetting
        Private mLinkageSettingId As Integer
        ''' <summary>
        ''' ControllerId is an Integer here, while MultiCardCombination backs its own ControllerId
        ''' with a String field; both expose an Integer property.
        ''' </summary>
        Private mControllerId As Integer
        Private mLinkageSettingName As String
        Private mEventType As String
        Private mInAddr As String
        Private mOutType As String
        Private mOutAddr As String
        ''' <summary>
        ''' OutTime is text, so a duration or a clock time are equally accepted; whatever unit it
        ''' uses must be agreed between the writer and the reader.
        ''' </summary>
        Private mOutTime As String
        ''' <summary>
        ''' Reserved is carried through untouched, and nothing here reads or interprets it.
        ''' </summary>
        Private mReserved As String
        Private mRecordStatus As Integer
        'Set/Get LinkageSettingId
        Public Property LinkageSettingId() As Integer
            Get
                Return mLinkageSettingId
            End Get
            Set(ByVal value As Integer)
                mLinkageSettingId = value
            End Set
        End Property
        'Set/Get ControllerId
        Public Property ControllerId() As Integer
            Get
                Return mControllerId
            End Get
            Set(ByVal value As Integer)
                mControllerId = value
            End Set
        End Property
        'Set/Get LinkageSettingName
        Public Property LinkageSettingName() As String
            Get
                Return mLinkageSettingName
            End Get
            Set(ByVal value As String)
                mLinkageSettingName = value
            End Set
        End Property
        'Set/Get EventType
        Public Property EventType() As String
            Get
                Return mEventType
            End Get
            Set(ByVal value As String)
                mEventType = value
            End Set
        End Property
        'Set/Get InAddr
        Public Property InAddr() As String
            Get
                ' InAddr returns the address text as stored; no numeric form is offered, so
                ' callers that need a number must parse it.
                Return mInAddr
            End Get
            Set(ByVal value As String)
                mInAddr = value
            End Set
        End Property
        'Set/Get OutType
        Public Property OutType() As String
            Get
                Return mOutType
            End Get
            Set(ByVal value As String)
                mOutType = value
            End Set
        End Property
        'Set/Get OutAddr
        Public Property OutAddr() As String

            Get
                ' OutAddr, like InAddr, is plain text with no range check on assignment.
                Return mOutAddr
            End Get
            Set(ByVal value As String)
                mOutAddr = value
            End Set
        End Property
        'Set/Get OutTime
        Public Property OutTime() As String

            Get
                Return mOutTime
            End Get
            Set(ByVal value As String)
                mOutTime = value
            End Set
        End Property
        'Set/Get Reserved
        Public Property Reserved() As String

            Get
                Return mReserved
            End Get
            Set(ByVal value As String)
                mReserved = value
            End Set
        End Property
        'Set/Get Status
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
    ''' Holds one raw log record: the device id, the timestamp, the direction and the device short
    ''' name. Direction and DeviceSName start as empty strings, and LogDate starts at
    ''' DateTime.MinValue until set.
    ''' </summary>
    Public Class logs
        Private mDeviceId As Integer
        Private mLogDate As DateTime
        ''' <summary>
        ''' Direction is free text; the class does not limit it to particular values, so comparisons
        ''' on it depend on the exact text and case each writer uses.
        ''' </summary>
        Private mDirection As String = ""
        Private mDeviceSName As String = ""

        Public Property DeviceId() As Integer
            Get
                Return mDeviceId
            End Get
            Set(ByVal value As Integer)
                mDeviceId = value
            End Set
        End Property
        Public Property LogDate() As DateTime
            Get
                Return mLogDate
            End Get
            Set(ByVal value As DateTime)
                ' The timestamp is stored as given, including its Kind, with no conversion between
                ' local and universal time.
                mLogDate = value
            End Set
        End Property
        Public Property Direction() As String
            Get
                Return mDirection
            End Get
            Set(ByVal value As String)
                mDirection = value
            End Set
        End Property
        Public Property DeviceSName() As String
            Get
                Return mDeviceSName
            End Get
            Set(ByVal value As String)
                ' The short name is a display copy; changing DeviceId does not update it.
                mDeviceSName = value
            End Set
        End Property

    End Class
    ''' <summary>
    ''' Holds one manually entered punch for an employee, or for several through EmployeeList. It
    ''' keeps both numeric ids (EmployeeId, DeviceId) and text ids (UserId, EmpDeviceId); all
    ''' strings start as "", so unset text reads empty rather than Nothing, while EmployeeList
    ''' starts as Nothing.
    ''' </summary>
    Public Class ManualEntry
        Private mEmployeeId As Integer
        ''' <summary>
        ''' UserId is text alongside the integer EmployeeId; the two are independent and the class
        ''' does not check that they refer to the same person.
        ''' </summary>
        Private mUserId As String = ""
        Private mManualEntryId As Integer
        Private mEmployeeName As String = ""
        Private mManualEntryDate As DateTime
        Private mDirection As String = ""
        Private mWorkCode As String = ""
        Private mDeviceId As Integer
        ''' <summary>
        ''' As in LeaveEntry, the ArrayList is shared by reference through its property, so it must
        ''' be created by the caller before use and is changed for every holder of it.
        ''' </summary>
        Private mEmployeeList As ArrayList
        Private mEntryBy As String = ""
        Private mEntryStatus As String = ""
        ''' <summary>
        ''' EntryTableName is stored as plain text and passed on unchanged; nothing here restricts
        ''' which names it may hold.
        ''' </summary>
        Private mEntryTableName As String = ""
        Private mEmpDeviceId As String = ""
        ''' <summary>
        ''' IsApproved is an Integer here, unlike LeaveEntry's String; any integer value is
        ''' accepted.
        ''' </summary>
        Private mIsApproved As Integer
        ''' <summary>
        ''' CreatedDate and LastModifiedDate are not stamped by the class; they stay at
        ''' DateTime.MinValue until a caller assigns them.
        ''' </summary>
        Private mCreatedDate As DateTime
        Private mLastModifiedDate As DateTime

        Public Property ManualEntryId() As Integer
            Get
                Return mManualEntryId
            End Get
            Set(ByVal value As Integer)
                mManualEntryId = value
            End Set
        End Property
        Public Property IsApproved() As Integer
            Get
                Return mIsApproved
            End Get
            Set(ByVal value As Integer)
                mIsApproved = value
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
        Public Property EmployeeName() As String
            Get
                Return mEmployeeName
            End Get
            Set(ByVal value As String)
                mEmployeeName = value
            End Set
        End Property

        Public Property WorkCode() As String
            Get
                Return mWorkCode
            End Get
            Set(ByVal value As String)
                mWorkCode = value
            End Set
        End Property

        Public Property EmployeeList() As ArrayList
            Get
                Return mEmployeeList
            End Get
            Set(ByVal value As ArrayList)
                mEmployeeList = value
            End Set
        End Property

        Public Property ManualEntryDate() As DateTime
            Get
                Return mManualEntryDate
            End Get
            Set(ByVal value As DateTime)
                ' The punch time is stored exactly as assigned, so any rounding of seconds is left
                ' to the code that sets it.
                mManualEntryDate = value
            End Set
        End Property
        Public Property Direction() As String
            Get
                Return mDirection
            End Get
            Set(ByVal value As String)
                mDirection = value
            End Set
        End Property
        Public Property EmployeeId() As Integer
            Get
                Return mEmployeeId
            End Get
            Set(ByVal value As Integer)
                mEmployeeId = value
            End Set
        End Property
        Public Property UserId() As String
            Get
                Return mUserId
            End Get
            Set(ByVal value As String)
                mUserId = value
            End Set
        End Property
        Public Property EntryBy() As String
            Get
                Return mEntryBy
            End Get
            Set(ByVal value As String)
                mEntryBy = value
            End Set
        End Property
        Public Property EntryStatus() As String
            Get
                Return mEntryStatus
            End Get
            Set(ByVal value As String)
                mEntryStatus = value
            End Set
        End Property
        Public Property EntryTableName() As String
            Get
                Return mEntryTableName
            End Get
            Set(ByVal value As String)
                mEntryTableName = value
            End Set
        End Property
        Public Property EmpDeviceId() As String
            Get
                Return mEmpDeviceId
            End Get
            Set(ByVal value As String)
                mEmpDeviceId = value
            End Set
        End Property
        Public Property CreatedDate() As DateTime
            Get
                Return mCreatedDate
            End Get
            Set(ByVal value As DateTime)
                mCreatedDate = value
            End Set
        End Property

        Public Property LastModifiedDate() As DateTime
            Get
                Return mLastModifiedDate
            End Get
            Set(ByVal value As DateTime)
                mLastModifiedDate = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Holds export and transfer settings in one object: text-file output options with nine
    ''' numbered field name and format pairs, directory and control values, three database status
    ''' flags, FTP connection details, proxy details and FTP report timing. Every value is stored
    ''' and returned as given; the class neither applies the formats nor contacts any server.
    ''' </summary>
    Public Class FormatSettings
        ''' <summary>
        ''' When UploadlogToTxtFile is False the file fields still keep whatever was set; nothing
        ''' here clears or ignores them.
        ''' </summary>
        Private M_UploadlogToTxtFile As Boolean
        Private M_FileName As String
        Private M_PrefixFileName As String
        Private M_FileExtension As String
        Private M_FieldSeperator As String
        ''' <summary>
        ''' Field n's name pairs with Field n's format by matching number. There is no array, so a
        ''' tenth field needs a new field and property for both the name and the format, plus every
        ''' caller updated to use them.
        ''' </summary>
        Private M_Field_1_Name As String
        Private M_Field_2_Name As String
        Private M_Field_3_Name As String
        Private M_Field_4_Name As String
        Private M_Field_5_Name As String
        Private M_Field_6_Name As String
        Private M_Field_7_Name As String
        Private M_Field_8_Name As String
        Private M_Field_9_Name As String

        Private M_Field_1_Format As String
        Private M_Field_2_Format As String
        Private M_Field_3_Format As String
        Private M_Field_4_Format As String
        ''' <summary>
        ''' Fields 5 to 9 use a lower-case "format" in their field names while their properties use
        ''' "Format"; VB names are case-insensitive, so this has no effect on behaviour.
        ''' </summary>
        Private M_Field_5_format As String
        Private M_Field_6_format As String
        Private M_Field_7_format As String
        Private M_Field_8_format As String
        Private M_Field_9_format As String

        ''' <summary>
        ''' The label name, text box name and the in, out, break-in and break-out values are stored
        ''' as strings copied from the screen; the class keeps no reference to the controls
        ''' themselves.
        ''' </summary>
        Private M_Out_Dir_lbl_Name As String


        Private M_Out_Dir_txtBox_name As String

        Private M_Out_Dir_txtbox_Value As String
        Private M_In_Dir_txtbox_Value As String

        Private M_BreakIn_txtbx_value As String
        Private M_BreakOut_txtbx_value As String

        ''' <summary>
        ''' The three database flags are independent Booleans, so nothing here prevents more than
        ''' one, or none, being True at the same time.
        ''' </summary>
        Private M_SqlStatus As Boolean
        Private M_MSAccessStatus As Boolean
        Private M_OracleStatus As Boolean

        ''' <summary>
        ''' The FTP and proxy switches are Strings, not Booleans, so their "on" value is whatever
        ''' text the writer chose, and readers must compare against that same text.
        ''' </summary>
        Private M_EnableFTPSettings As String
        Private M_SettingsType As String
        Private M_HostName As String
        Private M_UserName As String
        Private M_UserPassword As String
        ''' <summary>
        ''' Port is text here, while MailDetails keeps its port as an Integer; a numeric connection
        ''' call needs the caller to convert this value, which fails on non-numeric input.
        ''' </summary>
        Private M_Port As String
        Private M_Directory As String

        Private M_EnableProxy As String
        Private M_ProxyAddress As String
        Private M_ProxyUserName As String
        Private M_ProxyPassword As String

        ''''FTP Timeing Report 
        Private M_DailyRunTime As String
        ''' <summary>
        ''' The run times are strings and are not parsed, so any comparison between DailyRunTime and
        ''' LastRunTime must first convert both using the same format.
        ''' </summary>
        Private M_LastRunTime As String
        Private M_FTPReportType As String


        Public Property SqlStatus() As Boolean
            Get
                Return M_SqlStatus
            End Get
            Set(ByVal value As Boolean)
                M_SqlStatus = value
            End Set
        End Property
        Public Property MSAccessStatus() As Boolean
            Get
                Return M_MSAccessStatus
            End Get
            Set(ByVal value As Boolean)
                M_MSAccessStatus = value
            End Set
        End Property

        Public Property UploadlogToTxtFile() As Boolean
            Get
                Return M_UploadlogToTxtFile
            End Get
            Set(ByVal value As Boolean)
                M_UploadlogToTxtFile = value
            End Set
        End Property

        Public Property OracleStatus() As Boolean
            Get
                Return M_OracleStatus
            End Get
            Set(ByVal value As Boolean)
                M_OracleStatus = value
            End Set
        End Property

        Public Property FileName() As String
            Get
                Return M_FileName
            End Get
            Set(ByVal value As String)
                M_FileName = value
            End Set
        End Property
        Public Property PrefixFileName() As String
            Get
                Return M_PrefixFileName
            End Get
            Set(ByVal value As String)
                M_PrefixFileName = value
            End Set
        End Property



        ''' <summary>
        ''' The property is spelled FileExtenstion while its field is M_FileExtension; callers must
        ''' use the property spelling, and renaming it breaks every caller that binds to it by name.
        ''' </summary>
        Public Property FileExtenstion() As String
            Get
                Return M_FileExtension
            End Get
            Set(ByVal value As String)
                M_FileExtension = value
            End Set
        End Property

        ''' <summary>
        ''' The separator is stored as given; an empty or multi-character value is accepted, and how
        ''' it is applied is left to the code that builds the output.
        ''' </summary>
        Public Property FieldSeperator() As String
            Get
                Return M_FieldSeperator
            End Get
            Set(ByVal value As String)
                M_FieldSeperator = value
            End Set
        End Property

        Public Property Field_1_Name() As String
            Get
                Return M_Field_1_Name
            End Get
            Set(ByVal value As String)
                M_Field_1_Name = value
            End Set
        End Property

        Public Property Field_2_Name() As String
            Get
                Return M_Field_2_Name
            End Get
            Set(ByVal value As String)
                M_Field_2_Name = value
            End Set
        End Property

        Public Property Field_3_Name() As String
            Get
                Return M_Field_3_Name
            End Get
            Set(ByVal value As String)
                M_Field_3_Name = value
            End Set
        End Property


        Public Property Field_4_Name() As String
            Get
                Return M_Field_4_Name
            End Get
            Set(ByVal value As String)
                M_Field_4_Name = value
            End Set
        End Property


        Public Property Field_5_Name() As String
            Get
                Return M_Field_5_Name
            End Get
            Set(ByVal value As String)
                M_Field_5_Name = value
            End Set
        End Property


        Public Property Field_6_Name() As String
            Get
                Return M_Field_6_Name
            End Get
            Set(ByVal value As String)
                M_Field_6_Name = value
            End Set
        End Property

        Public Property Field_7_Name() As String
            Get
                Return M_Field_7_Name
            End Get
            Set(ByVal value As String)
                M_Field_7_Name = value
            End Set
        End Property

        Public Property Field_8_Name() As String
            Get
                Return M_Field_8_Name
            End Get
            Set(ByVal value As String)
                M_Field_8_Name = value
            End Set
        End Property

        Public Property Field_9_Name() As String
            Get
                Return M_Field_9_Name
            End Get
            Set(ByVal value As String)
                M_Field_9_Name = value
            End Set
        End Property


        Public Property Field_1_Format() As String
            Get
                Return M_Field_1_Format
            End Get
            Set(ByVal value As String)
                M_Field_1_Format = value
            End Set
        End Property

        Public Property Field_2_Format() As String
            Get
                Return M_Field_2_Format
            End Get
            Set(ByVal value As String)
                M_Field_2_Format = value
            End Set
        End Property

        Public Property Field_3_Format() As String
            Get
                Return M_Field_3_Format
            End Get
            Set(ByVal value As String)
                M_Field_3_Format = value
            End Set
        End Property


        Public Property Field_4_Format() As String
            Get
                Return M_Field_4_Format
            End Get
            Set(ByVal value As String)
                M_Field_4_Format = value
            End Set
        End Property


        Public Property Field_5_Format() As String
            Get
                Return M_Field_5_format
            End Get
            Set(ByVal value As String)
                M_Field_5_format = value
            End Set
        End Property


        Public Property Field_6_Format() As String
            Get
                Return M_Field_6_format
            End Get
            Set(ByVal value As String)
                M_Field_6_format = value
            End Set
        End Property

        Public Property Field_7_Format() As String
            Get
                Return M_Field_7_format
            End Get
            Set(ByVal value As String)
                M_Field_7_format = value
            End Set
        End Property

        Public Property Field_8_Format() As String
            Get
                Return M_Field_8_format
            End Get
            Set(ByVal value As String)
                M_Field_8_format = value
            End Set
        End Property

        Public Property Field_9_Format() As String
            Get
                Return M_Field_9_format
            End Get
            Set(ByVal value As String)
                M_Field_9_format = value
            End Set
        End Property

        Public Property Out_Dir_lbl_Name() As String
            Get
                Return M_Out_Dir_lbl_Name
            End Get
            Set(ByVal value As String)
                M_Out_Dir_lbl_Name = value
            End Set
        End Property

        Public Property Out_Dir_txtBox_name() As String
            Get
                Return M_Out_Dir_txtBox_name
            End Get
            Set(ByVal value As String)
                M_Out_Dir_txtBox_name = value
            End Set
        End Property


        Public Property Out_Dir_txtbox_Value() As String
            Get
                Return M_Out_Dir_txtbox_Value
            End Get
            Set(ByVal value As String)
                ' Only the text value is kept; the text box name held in Out_Dir_txtBox_name is a
                ' separate string, so changing one does not change the other.
                M_Out_Dir_txtbox_Value = value
            End Set
        End Property

        Public Property In_Dir_txtbox_Value() As String
            Get
                Return M_In_Dir_txtbox_Value
            End Get
            Set(ByVal value As String)
                M_In_Dir_txtbox_Value = value
            End Set
        End Property


        Public Property BreakIn_txtbx_value() As String
            Get
                Return M_BreakIn_txtbx_value
            End Get
            Set(ByVal value As String)
                M_BreakIn_txtbx_value = value
            End Set
        End Property


        Public Property BreakOut_txtbx_value() As String
            Get
                Return M_BreakOut_txtbx_value
            End Get
            Set(ByVal value As String)
                M_BreakOut_txtbx_value = value
            End Set
        End Property

        Public Property EnableFTPSettings() As String
            Get
                Return M_EnableFTPSettings
            End Get
            Set(ByVal value As String)
                M_EnableFTPSettings = value
            End Set
        End Property

        Public Property SettingsType() As String
            Get
                Return M_SettingsType
            End Get
            Set(ByVal value As String)
                M_SettingsType = value
            End Set
        End Property

        Public Property HostName() As String
            Get
                Return M_HostName
            End Get
            Set(ByVal value As String)
                M_HostName = value
            End Set
        End Property

        Public Property UserName() As String
            Get
                Return M_UserName
            End Get
            Set(ByVal value As String)
                M_UserName = value
            End Set
        End Property

        Public Property UserPassword() As String
            Get
                Return M_UserPassword
            End Get
            Set(ByVal value As String)
                M_UserPassword = value
            End Set
        End Property

        Public Property Port() As String
            Get
                Return M_Port
            End Get
            Set(ByVal value As String)
                M_Port = value
            End Set
        End Property

        Public Property Directory() As String
            Get
                Return M_Directory
            End Get
            Set(ByVal value As String)
                M_Directory = value
            End Set
        End Property


        Public Property EnableProxy() As String
            Get
                Return M_EnableProxy
            End Get
            Set(ByVal value As String)
                M_EnableProxy = value
            End Set
        End Property

        Public Property ProxyAddress() As String
            Get
                Return M_ProxyAddress
            End Get
            Set(ByVal value As String)
                M_ProxyAddress = value
            End Set
        End Property


        Public Property ProxyUserName() As String
            Get
                Return M_ProxyUserName
            End Get
            Set(ByVal value As String)
                M_ProxyUserName = value
            End Set
        End Property

        Public Property ProxyPassword() As String
            Get
                Return M_ProxyPassword
            End Get
            Set(ByVal value As String)
                M_ProxyPassword = value
            End Set
        End Property

        Public Property DailyRunTime() As String
            Get
                Return M_DailyRunTime
            End Get
            Set(ByVal value As String)
                M_DailyRunTime = value
            End Set
        End Property

        Public Property LastRunTime() As String
            Get
                Return M_LastRunTime
            End Get
            Set(ByVal value As String)
                M_LastRunTime = value
            End Set
        End Property

        Public Property FTPReportType() As String
            Get
                Return M_FTPReportType
            End Get
            Set(ByVal value As String)
                M_FTPReportType = value
            End Set
        End Property

    End Class
    ''' <summary>
    ''' Holds one loan for an employee. Date, amount, type, interest rate and total are all Strings,
    ''' so no arithmetic happens here: TotalAmount is not derived from LoanAmount and InterestRate,
    ''' and setting one leaves the others unchanged.
    ''' </summary>
    Public Class Loan
        Private mLoanId As Integer
        Private mEmployeeId As Integer
        Private mLoanDate As String
        Private mLoanAmount As String
        Private mLoanType As String
        Private mInterestRate As String
        Private mTotalAmount As String
        ''' <summary>
        ''' Employee is a display text stored next to EmployeeId; the two are not kept in step by
        ''' this class.
        ''' </summary>
        Private mEmployee As String
        ''' <summary>
        ''' IsSalaryAdvance defaults to False, so a loan is treated as not an advance unless a
        ''' caller sets it.
        ''' </summary>
        Private mIsSalaryAdvance As Boolean
        Private mRemarks As String

        Public Property LoanId() As Integer
            Get
                Return mLoanId
            End Get
            Set(ByVal value As Integer)
                mLoanId = value
            End Set
        End Property
        Public Property EmployeeId() As Integer
            Get
                Return mEmployeeId
            End Get
            Set(ByVal value As Integer)
                mEmployeeId = value
            End Set
        End Property
        Public Property Employee() As String
            Get
                Return mEmployee
            End Get
            Set(ByVal value As String)
                mEmployee = value
            End Set
        End Property
        Public Property IsSalaryAdvance() As Boolean
            Get
                Return mIsSalaryAdvance
            End Get
            Set(ByVal value As Boolean)
                mIsSalaryAdvance = value
            End Set
        End Property
        Public Property LoanDate() As String
            Get
                Return mLoanDate
            End Get
            Set(ByVal value As String)
                mLoanDate = value
            End Set
        End Property
        Public Property LoanAmount() As String
            Get
                Return mLoanAmount
            End Get
            Set(ByVal value As String)
                ' The amount text is stored as given; "1,000" and "1000" are both accepted, and
                ' any later parse depends on the culture of the code that reads it.
                mLoanAmount = value
            End Set
        End Property
        Public Property LoanType() As String
            Get
                Return mLoanType
            End Get
            Set(ByVal value As String)
                mLoanType = value
            End Set
        End Property
        Public Property InterestRate() As String
            Get
                Return mInterestRate
            End Get
            Set(ByVal value As String)
                mInterestRate = value
            End Set
        End Property
        Public Property TotalAmount() As String
            Get
                Return mTotalAmount
            End Get
            Set(ByVal value As String)
                mTotalAmount = value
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

    ''' <summary>
    ''' Holds one repayment against a loan, linked by LoanId. The month and year are separate
    ''' Strings, and the total, interest share and principal share are Strings, so the class does
    ''' not check that ToInterest plus ToPrincipal equals TotalAmount.
    ''' </summary>
    Public Class LoanRepayment
        Private mLoanRepaymentId As Integer
        Private mLoanId As Integer
        ''' <summary>
        ''' Month and year are kept apart, so ordering repayments needs both: comparing month text
        ''' alone puts "10" before "9" in character order.
        ''' </summary>
        Private mRepaymentMonth As String
        Private mRepaymentYear As String
        Private mTotalAmount As String
        Private mToInterest As String
        Private mToPrincipal As String
        ''' <summary>
        ''' IsAutoDeduct defaults to False, so a repayment is recorded as manual until a caller sets
        ''' it.
        ''' </summary>
        Private mIsAutoDeduct As Boolean
        Private mRemarks As String

        Public Property LoanRepaymentId() As Integer
            Get
                Return mLoanRepaymentId
            End Get
            Set(ByVal value As Integer)
                mLoanRepaymentId = value
            End Set
        End Property
        Public Property LoanId() As Integer
            Get
                Return mLoanId
            End Get
            Set(ByVal value As Integer)
                mLoanId = value
            End Set
        End Property
        Public Property RepaymentMonth() As String
            Get
                Return mRepaymentMonth
            End Get
            Set(ByVal value As String)
                mRepaymentMonth = value
            End Set
        End Property
        Public Property TotalAmount() As String
            Get
                Return mTotalAmount
            End Get
            Set(ByVal value As String)
                mTotalAmount = value
            End Set
        End Property
        Public Property ToInterest() As String
            Get
                Return mToInterest
            End Get
            Set(ByVal value As String)
                mToInterest = value
            End Set
        End Property
        Public Property RepaymentYear() As String
            Get
                Return mRepaymentYear
            End Get
            Set(ByVal value As String)
                mRepaymentYear = value
            End Set
        End Property
        Public Property ToPrincipal() As String
            Get
                Return mToPrincipal
            End Get
            Set(ByVal value As String)
                mToPrincipal = value
            End Set
        End Property
        Public Property IsAutoDeduct() As Boolean
            Get
                Return mIsAutoDeduct
            End Get
            Set(ByVal value As Boolean)
                mIsAutoDeduct = value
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
    ''' <summary>
    ''' Holds outgoing mail server details: the sender address, host, port, SSL switch, user name
    ''' and password. Port starts at 0 and the strings start as Nothing, so a caller that connects
    ''' with an unset object passes those defaults straight on.
    ''' </summary>
    Public Class MailDetails
        Private memail As String

        Private mSMTPHost As String


        Private mPort As Integer
        ''' <summary>
        ''' The SSL switch is stored in an Integer field but exposed as a Boolean property, which
        ''' relies on VB's implicit conversions and so only compiles with Option Strict Off.
        ''' </summary>
        Private mEnableSSL As Integer

        Private mSMTPUserName As String

        Private mSMTPPassword As String


        Public Property email() As String
            Get
                Return memail
            End Get
            Set(ByVal value As String)
                memail = value
            End Set
        End Property
        Public Property SMTPHost() As String
            Get
                Return mSMTPHost
            End Get
            Set(ByVal value As String)
                mSMTPHost = value
            End Set
        End Property
        Public Property Port() As Integer
            Get
                Return mPort
            End Get
            Set(ByVal value As Integer)
                mPort = value
            End Set
        End Property
        Public Property EnableSSL() As Boolean
            Get
                ' Reading converts the stored Integer to Boolean: 0 gives False and any other
                ' value gives True.
                Return mEnableSSL
            End Get
            Set(ByVal value As Boolean)
                ' Writing converts the Boolean to Integer: True is stored as -1 and False as 0.
                ' For example, setting EnableSSL = True stores -1, and reading it back converts -1
                ' to True.
                mEnableSSL = value
            End Set
        End Property
        Public Property SMTPUserName() As String
            Get
                Return mSMTPUserName
            End Get
            Set(ByVal value As String)
                mSMTPUserName = value
            End Set
        End Property

        Public Property SMTPPassword() As String
            Get
                Return mSMTPPassword
            End Get
            Set(ByVal value As String)
                mSMTPPassword = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Holds one multi-card combination for a door on a controller: up to five group ids, the
    ''' number of persons needed, the door name and number, and a total group count. TotalGroupCount
    ''' and PersonCount are stored as given and are not worked out from how many of Group1 to Group5
    ''' are set.
    ''' </summary>
    Public Class MultiCardCombination
        Private mMultiCardCombinationId As Integer
        Private mMultiCardCombinationName As String
        ''' <summary>
        ''' ControllerId is held as a String even though its property is an Integer, so each read
        ''' and write goes through VB's implicit conversion.
        ''' </summary>
        Private mControllerId As String
        Private mDoorId As Integer
        Private mGroup1 As Integer
        Private mGroup2 As Integer
        Private mGroup3 As Integer
        Private mGroup4 As Integer
        Private mGroup5 As Integer
        Private mPersonCount As Integer
        Private mDoorName As String
        ''' <summary>
        ''' DoorNumber is text while DoorId is an Integer; the two are separate fields and neither
        ''' is derived from the other.
        ''' </summary>
        Private mDoorNumber As String
        Private mTotalGroupCount As Integer

        Public Property TotalGroupCount() As Integer
            Get
                Return mTotalGroupCount
            End Get
            Set(ByVal value As Integer)
                mTotalGroupCount = value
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

        Public Property DoorName() As String
            Get
                Return mDoorName
            End Get
            Set(ByVal value As String)
                mDoorName = value
            End Set
        End Property
        Public Property PersonCount() As Integer
            Get
                Return mPersonCount
            End Get
            Set(ByVal value As Integer)
                mPersonCount = value
            End Set
        End Property

        Public Property MultiCardCombinationId() As Integer
            Get
                Return mMultiCardCombinationId
            End Get
            Set(ByVal value As Integer)
                mMultiCardCombinationId = value
            End Set
        End Property
        Public Property MultiCardCombinationName() As String
            Get
                Return mMultiCardCombinationName
            End Get
            Set(ByVal value As String)
                mMultiCardCombinationName = value
            End Set
        End Property
        Public Property ControllerId() As Integer
            Get
                ' Reading converts the stored text to an Integer. For example, after ControllerId
                ' = 12 the field holds "12" and reading returns 12; if the field ever held text
                ' that is not a number, the conversion would throw instead of returning a value.
                Return mControllerId
            End Get
            Set(ByVal value As Integer)
                ' Writing converts the Integer to its text form, so 12 is stored as "12".
                mControllerId = value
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
        ''' <summary>
        ''' Group1 to Group5 are separate fields with no array, so looping over the groups means
        ''' naming each property; a sixth group needs a new field and property.
        ''' </summary>
        Public Property Group1() As Integer
            Get
                Return mGroup1
            End Get
            Set(ByVal value As Integer)
                mGroup1 = value
            End Set
        End Property
        Public Property Group2() As Integer
            Get
                Return mGroup2
            End Get
            Set(ByVal value As Integer)
                mGroup2 = value
            End Set
        End Property
        Public Property Group3() As Integer
            Get
                Return mGroup3
            End Get
            Set(ByVal value As Integer)
                mGroup3 = value
            End Set
        End Property
        Public Property Group4() As Integer
            Get
                Return mGroup4
            End Get
            Set(ByVal value As Integer)
                mGroup4 = value
            End Set
        End Property
        Public Property Group5() As Integer
            Get
                Return mGroup5
            End Get
            Set(ByVal value As Integer)
                mGroup5 = value
            End Set
        End Property
    End Class


    ''' <summary>
    ''' Holds one employee group: id, name and description, plus either a single EmployeeId or a
    ''' list of employee ids for bulk work. The two employee fields are independent, so setting one
    ''' does not update the other.
    ''' </summary>
    Public Class MultiGroup
        Private m_MultiGroupId As Integer
        Private m_MultiGroupName As String
        Private m_Description As String


        Private m_EmployeeId As Integer

        ''' <summary>
        ''' The list field and its property are spelled EmplyeeIdList, and callers must use that
        ''' spelling. The list starts as Nothing and is returned by reference, so items added
        ''' through the getter change this group's list.
        ''' </summary>
        Private m_EmplyeeIdList As ArrayList

        Public Property EmployeeId() As Integer
            Get
                Return m_EmployeeId
            End Get
            Set(ByVal value As Integer)
                m_EmployeeId = value
            End Set
        End Property

        Public Property EmplyeeIdList() As ArrayList
            Get
                ' The getter returns the stored list itself, not a copy, so a caller that clears
                ' the returned list also empties this group's list.
                Return m_EmplyeeIdList
            End Get
            Set(ByVal value As ArrayList)
                m_EmplyeeIdList = value
            End Set
        End Property

        Public Property MultiGroupId() As Integer
            Get
                Return m_MultiGroupId
            End Get
            Set(ByVal value As Integer)
                m_MultiGroupId = value
            End Set
        End Property

        Public Property MultiGroupName() As String
            Get
                Return m_MultiGroupName
            End Get
            Set(ByVal value As String)
                m_MultiGroupName = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return m_Description
            End Get
            Set(ByVal value As String)
                m_Description = value
            End Set
        End Property

    End Class

End Namespace
