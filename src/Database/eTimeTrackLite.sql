-- The empty product database, in the MS Access DDL of the upgrade steps' "319" branches.
-- Run statement by statement (each ends with ";" at the end of a line) through OLE DB.
-- One CREATE TABLE per table, one column a line; the one MasterSettings row takes its values
-- from the column defaults.

CREATE TABLE MasterSettings (
    MasterSettingsId COUNTER PRIMARY KEY,
    Version TEXT(50)
);

INSERT INTO MasterSettings (MasterSettingsId) VALUES (1);

CREATE TABLE Companies (
    CompanyId COUNTER PRIMARY KEY,
    CompanyFName TEXT(255),
    CompanySName TEXT(50),
    CompanyAddress MEMO,
    CompanyIsVisible INTEGER DEFAULT 1,
    CompanyeMail TEXT(255),
    CompanyWebsite TEXT(255),
    Logo LONGBINARY,
    RecordStatus INTEGER DEFAULT 1
);

CREATE TABLE Users (
    UserId COUNTER PRIMARY KEY,
    RecordStatus INTEGER DEFAULT 1
);

CREATE TABLE UserCompanies (
    UserCompanyId COUNTER PRIMARY KEY,
    UserId INTEGER,
    CompanyId INTEGER
);

CREATE TABLE Employees (
    EmployeeId COUNTER PRIMARY KEY,
    CompanyId INTEGER,
    RecordStatus INTEGER DEFAULT 1
);

CREATE TABLE Holidays (
    HolidayId COUNTER PRIMARY KEY,
    CompanyId INTEGER
);

-- Area: users and the upgrade (issue 4)

-- End of area: users and the upgrade (issue 4)

-- Area: master settings and licence (issue 5)

-- End of area: master settings and licence (issue 5)

-- Area: organisation, holidays, leave (issue 6)

-- End of area: organisation, holidays, leave (issue 6)

-- Area: shifts (issue 7)

-- End of area: shifts (issue 7)

-- Area: employees (issue 8)

-- End of area: employees (issue 8)

-- Area: devices, punches, parallel export (issues 9, 11)

-- End of area: devices, punches, parallel export (issues 9, 11)

-- Area: device commands and web API (issue 10)

-- End of area: device commands and web API (issue 10)

-- Area: attendance (issue 12)

-- End of area: attendance (issue 12)

-- Area: reports and other database (issue 13)

-- End of area: reports and other database (issue 13)

-- Area: mail, SMS, device status (issue 14)

-- End of area: mail, SMS, device status (issue 14)

-- Area: access control (issue 15)

CREATE TABLE Employees (
    EmployeeId COUNTER PRIMARY KEY,
    EmployeeName TEXT(255),
    EmployeeCode TEXT(50),
    StringCode TEXT(50),
    NumericCode INTEGER,
    EmployeeRFIDNumber TEXT(255),
    EmployeeCodeInDevice TEXT(50),
    DOJ DATETIME,
    DOR DATETIME,
    Designation TEXT(255),
    CompanyId INTEGER,
    DepartmentId INTEGER,
    CategoryId INTEGER,
    GeofenceId INTEGER DEFAULT 0,
    RecordStatus INTEGER DEFAULT 1
);

CREATE TABLE Departments (
    DepartmentId COUNTER PRIMARY KEY,
    DepartmentSName TEXT(50)
);

CREATE TABLE Categories (
    CategoryId COUNTER PRIMARY KEY,
    CategorySName TEXT(50)
);

CREATE TABLE Companies (
    CompanyId COUNTER PRIMARY KEY,
    CompanySName TEXT(50)
);

CREATE TABLE Devices (
    DeviceId COUNTER PRIMARY KEY,
    DeviceFName TEXT(255),
    DeviceSName TEXT(50),
    SerialNumber TEXT(255),
    DeviceDirection TEXT(50),
    ConnectionType TEXT(50),
    IpAddress TEXT(50),
    BaudRate TEXT(50),
    ComPort TEXT(50),
    CommKey TEXT(50),
    TransactionStamp TEXT(50),
    OpStamp TEXT(50),
    LastPing DATETIME,
    DeviceType TEXT(50),
    DownLoadType INTEGER,
    TimeZone TEXT(50),
    DeviceLocation TEXT(50),
    FaceDeviceType TEXT(255),
    DeviceActivationCode TEXT(50)
);

CREATE TABLE BuildingLocations (
    BuildingLocationId COUNTER PRIMARY KEY,
    BuildingLocationName TEXT(255),
    Type TEXT(255),
    ParentId TEXT(255),
    Description TEXT(255),
    RecordStatus INTEGER
);

CREATE TABLE Controllers (
    ControllerId COUNTER PRIMARY KEY,
    ControllerName TEXT(255),
    Type TEXT(255),
    DoorCount TEXT(255),
    BuildingLocationId INTEGER,
    IsTCTIP YESNO,
    IPAddress TEXT(255),
    PortNumber TEXT(255),
    BaudRate TEXT(255),
    SerialPortNumber TEXT(255),
    AntiPassback INTEGER,
    Interlock INTEGER,
    AutoSynchronizeDeviceTime YESNO,
    SwitchTwoDoorway YESNO,
    LastLogDownloadDate DATETIME,
    RecordStatus INTEGER
);

CREATE TABLE ControllerDoors (
    ControllerDoorId COUNTER PRIMARY KEY,
    ControllerId INTEGER,
    DoorName TEXT(255),
    DoorNumber INTEGER,
    ValidTimeZoneId INTEGER,
    NormalOpenTimeZoneId INTEGER,
    LockDriveDuration INTEGER,
    PunchInterval INTEGER,
    SensorType TEXT(255),
    DoorStatusDelay INTEGER,
    CloseAndReverseLock YESNO,
    VerifyMode TEXT(255),
    DuressPassword INTEGER,
    EmergencyPassword INTEGER,
    CurrentPanel YESNO,
    AllPanel YESNO,
    IsAttendance YESNO,
    RecordStatus INTEGER
);

CREATE TABLE ControllerLogs (
    ControllerLogId COUNTER PRIMARY KEY,
    ControllerId INTEGER,
    DownloadDate DATETIME,
    LogDate DATETIME,
    VerifyType TEXT(255),
    InOutState TEXT(255),
    UserId TEXT(255),
    EventType MEMO,
    RecordStatus INTEGER
);

CREATE TABLE TimeZones (
    TimeZoneId COUNTER PRIMARY KEY,
    TimeZoneName TEXT(255),
    Description TEXT(255),
    SundayTiming TEXT(255),
    MondayTiming TEXT(255),
    TuesdayTiming TEXT(255),
    WednesdayTiming TEXT(255),
    ThursdayTiming TEXT(255),
    FridayTiming TEXT(255),
    SaturdayTiming TEXT(255),
    HolidayType1Timing TEXT(255),
    HolidayType2Timing TEXT(255),
    HolidayType3Timing TEXT(255),
    RecordStatus INTEGER
);

INSERT INTO TimeZones (TimeZoneName, Description, SundayTiming, MondayTiming, TuesdayTiming, WednesdayTiming, ThursdayTiming, FridayTiming, SaturdayTiming, HolidayType1Timing, HolidayType2Timing, HolidayType3Timing, RecordStatus) VALUES ('Accessible 24 Hours', '', '    00:00;    23:59;    00:00;    00:00;    00:00;    00:00;', '    00:00;    23:59;    00:00;    00:00;    00:00;    00:00;', '    00:00;    23:59;    00:00;    00:00;    00:00;    00:00;', '    00:00;    23:59;    00:00;    00:00;    00:00;    00:00;', '    00:00;    23:59;    00:00;    00:00;    00:00;    00:00;', '    00:00;    23:59;    00:00;    00:00;    00:00;    00:00;', '    00:00;    23:59;    00:00;    00:00;    00:00;    00:00;', '    00:00;    23:59;    00:00;    00:00;    00:00;    00:00;', '    00:00;    23:59;    00:00;    00:00;    00:00;    00:00;', '    00:00;    23:59;    00:00;    00:00;    00:00;    00:00;', 1);

CREATE TABLE AccessCards (
    AccessCardId COUNTER PRIMARY KEY,
    AccessCardNumber TEXT(255),
    AccessCardName TEXT(255),
    Description TEXT(255)
);

CREATE TABLE AccessCardDevices (
    AccessCardDeviceId COUNTER PRIMARY KEY,
    AccessCardId INTEGER,
    DeviceId INTEGER,
    FromDate DATETIME,
    Todate DATETIME,
    BeginTime TEXT(255),
    EndTime TEXT(255),
    TimeZoneIndex INTEGER
);

CREATE TABLE AccessGroups (
    AccessGroupId COUNTER PRIMARY KEY,
    AccessGroupName TEXT(255),
    TimeZoneId INTEGER,
    RecordStatus INTEGER
);

CREATE TABLE AccessGroupDoors (
    AccessGroupDoorId COUNTER PRIMARY KEY,
    AccessGroupId INTEGER,
    ControllerId INTEGER,
    DoorId INTEGER,
    RecordStatus INTEGER
);

CREATE TABLE AccessGroupMembers (
    AccessGroupMemberId COUNTER PRIMARY KEY,
    AccessGroupId INTEGER,
    EmployeeId INTEGER,
    RecordStatus INTEGER
);

CREATE TABLE FirstCards (
    FirstCardId COUNTER PRIMARY KEY,
    FirstCardName TEXT(255),
    TimeZoneId INTEGER,
    DoorId INTEGER,
    RecordStatus INTEGER
);

CREATE TABLE FirstCardMembers (
    FirstCardMemberId COUNTER PRIMARY KEY,
    FirstCardId INTEGER,
    EmployeeId INTEGER,
    RecordStatus INTEGER
);

CREATE TABLE MultiGroups (
    MultiGroupId COUNTER PRIMARY KEY,
    MultiGroupName TEXT(255),
    Description TEXT(255),
    RecordStatus INTEGER
);

CREATE TABLE MultiGroupMembers (
    MultiGroupMemberId COUNTER PRIMARY KEY,
    MultigroupId INTEGER,
    EmployeeId INTEGER,
    RecordStatus INTEGER
);

CREATE TABLE MultiCardCombinations (
    MultiCardCombinationId COUNTER PRIMARY KEY,
    MultiCardCombinationName TEXT(255),
    ControllerId INTEGER,
    DoorId INTEGER,
    Group1 INTEGER,
    Group2 INTEGER,
    Group3 INTEGER,
    Group4 INTEGER,
    Group5 INTEGER,
    RecordStatus INTEGER
);

CREATE TABLE LinkageSettings (
    LinkageSettingId COUNTER PRIMARY KEY,
    LinkageSettingName TEXT(255),
    ControllerId INTEGER,
    EventType TEXT(255),
    InAddr TEXT(255),
    OutType TEXT(255),
    OutAddr TEXT(255),
    OutTime TEXT(255),
    Reserved TEXT(255),
    RecordStatus INTEGER
);

CREATE TABLE Geofences (
    GeofenceId COUNTER PRIMARY KEY,
    GeofenceName TEXT(50),
    Description TEXT(255),
    Locations MEMO
);

-- End of area: access control (issue 15)

-- Area: payroll (issue 16)

-- End of area: payroll (issue 16)

