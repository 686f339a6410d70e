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

CREATE TABLE MasterSettings (
    IsFixedShift INTEGER DEFAULT 1,
    ShiftBeginTime TEXT(10) DEFAULT '09:00',
    ShiftEndTime TEXT(10) DEFAULT '18:00',
    PunchBeginDuration INTEGER DEFAULT 240,
    MinDiffBetweenTwoPunch INTEGER DEFAULT 5
);

CREATE TABLE Companies (
    CompanyId COUNTER PRIMARY KEY,
    CompanyFName TEXT(255),
    CompanySName TEXT(50),
    CompanyAddress MEMO,
    CompanyIsVisible INTEGER DEFAULT 1,
    Logo LONGBINARY,
    RecordStatus INTEGER DEFAULT 1
);

CREATE TABLE Departments (
    DepartmentId COUNTER PRIMARY KEY,
    DepartmentFName TEXT(255),
    DepartmentSName TEXT(50),
    RecordStatus INTEGER DEFAULT 1
);

CREATE TABLE Categories (
    CategoryId COUNTER PRIMARY KEY,
    CategoryFName TEXT(255),
    CategorySName TEXT(50),
    OTFormula TEXT(255),
    MinOT INTEGER DEFAULT 0,
    MaxOT INTEGER DEFAULT 0,
    GraceTime INTEGER DEFAULT 0,
    EarlyGoingGraceTime INTEGER DEFAULT 0,
    ConsiderFirstLastPunch YESNO,
    ConsiderEarlyPunch YESNO,
    ConsiderLatePunch YESNO,
    SundayWeeklyOff YESNO,
    SaturdayWeeklyOff YESNO,
    WhichSaturday TEXT(50),
    CalculateHalfDay YESNO,
    HalfDayMins INTEGER DEFAULT 0,
    CalculateAbsentDay YESNO,
    AbsentDayMins INTEGER DEFAULT 0,
    PCalculateHalfDay YESNO,
    PHalfDayMins INTEGER DEFAULT 0,
    PCalculateAbsentDay YESNO,
    PAbsentDayMins INTEGER DEFAULT 0,
    DeductBreakHours YESNO,
    TransferHPintoCompOff YESNO,
    TransferWOPintoCompOff YESNO,
    ForMissedPunch YESNO,
    WeeklyOff1 TEXT(10),
    WeeklyOff2 TEXT(10),
    MarkWOandHAsAbsent YESNO,
    MarkAsAbsentForLate YESNO,
    ContiousLateDay INTEGER DEFAULT 0,
    AbsentDayType TEXT(50),
    MarkWOandHAsPreDayAbsent YESNO,
    MarkWOandHAsBothDayAbsent YESNO,
    MarkHalfDayForLate YESNO,
    MarkHalfDayForEarlyGoing YESNO,
    HalfDayLateByMins INTEGER DEFAULT 0,
    HalfDayEarlyGoingMins INTEGER DEFAULT 0,
    RecordStatus INTEGER DEFAULT 1
);

CREATE TABLE Shifts (
    ShiftId COUNTER PRIMARY KEY,
    ShiftFName TEXT(255),
    ShiftSName TEXT(50),
    BeginTime TEXT(10),
    EndTime TEXT(10),
    Break1 YESNO DEFAULT 0,
    Break2 YESNO DEFAULT 0,
    Break1BeginTime TEXT(10),
    Break1EndTime TEXT(10),
    Break2BeginTime TEXT(10),
    Break2EndTime TEXT(10),
    ShiftType TEXT(50),
    ShiftDuration INTEGER DEFAULT 0,
    Break1Duration INTEGER DEFAULT 0,
    Break2Duration INTEGER DEFAULT 0,
    PunchBeginDuration INTEGER DEFAULT 0,
    PunchEndDuration INTEGER DEFAULT 0,
    IsGraceTimeApplicable YESNO DEFAULT 0,
    GraceTime INTEGER DEFAULT 0,
    IsPartialDayApplicable YESNO DEFAULT 0,
    PartialDay TEXT(10),
    PartialDayBeginTime TEXT(10),
    PartialDayEndTime TEXT(10),
    IsFlexibleShift INTEGER DEFAULT 0,
    PreviousDay INTEGER DEFAULT 0,
    RecordStatus INTEGER DEFAULT 1
);

INSERT INTO Shifts (ShiftId, ShiftFName, ShiftSName, BeginTime, EndTime, ShiftType, ShiftDuration) VALUES (2, 'General Shift', 'GS', '09:00', '18:00', 'Shift', 540);

CREATE TABLE Employees (
    EmployeeId COUNTER PRIMARY KEY,
    EmployeeName TEXT(255),
    EmployeeCode TEXT(50),
    EmployeeCodeInDevice TEXT(50),
    StringCode TEXT(50),
    NumericCode INTEGER DEFAULT 0,
    Gender TEXT(50),
    CompanyId INTEGER,
    DepartmentId INTEGER,
    CategoryId INTEGER,
    Designation TEXT(255),
    EmployementType TEXT(50),
    Status TEXT(50),
    DOJ DATETIME,
    DOR DATETIME,
    DOC DATETIME,
    DOB DATETIME,
    Location TEXT(255),
    Grade TEXT(255),
    Team TEXT(255),
    HolidayGroup INTEGER DEFAULT 0,
    ShiftGroupId INTEGER DEFAULT 0,
    ShiftRosterId INTEGER DEFAULT 0,
    ContactNo TEXT(50),
    PermanentAddress MEMO,
    EmployeeDevicePassword TEXT(50),
    EmployeeRFIDNumber TEXT(50),
    EmployeeDeviceGroup TEXT(50),
    RecordStatus INTEGER DEFAULT 1
);

CREATE TABLE Devices (
    DeviceId COUNTER PRIMARY KEY,
    DeviceFName TEXT(255),
    DeviceSName TEXT(50),
    SerialNumber TEXT(255),
    DeviceDirection TEXT(50),
    DeviceType TEXT(50),
    LastLogDownloadDate TEXT(50)
);

CREATE TABLE DeviceLogs (
    DeviceLogId COUNTER PRIMARY KEY,
    DownloadDate DATETIME,
    DeviceId INTEGER,
    UserId TEXT(50),
    LogDate DATETIME,
    Direction TEXT(100),
    AttDirection TEXT(255),
    C1 TEXT(255),
    C2 TEXT(255),
    C3 TEXT(255),
    C4 TEXT(255),
    C5 TEXT(255),
    C6 TEXT(255),
    C7 TEXT(255),
    WorkCode TEXT(100),
    UpdateFlag INTEGER,
    IsApproved INTEGER DEFAULT -1,
    EmployeeImage LONGBINARY,
    FileName TEXT(255),
    Longitude TEXT(255),
    Latitude TEXT(255),
    CreatedDate DATETIME,
    LastModifiedDate DATETIME,
    LocationAddress MEMO
);

CREATE TABLE Holidays (
    HolidayId COUNTER PRIMARY KEY,
    HolidayName TEXT(255),
    CompanyId INTEGER,
    HolidayDate DATETIME,
    Description MEMO,
    HolidayGroups TEXT(255)
);

CREATE TABLE LeaveTypes (
    LeaveTypeId COUNTER PRIMARY KEY,
    LeaveTypeFName TEXT(255),
    LeaveTypeSName TEXT(50),
    MarkedAs TEXT(50),
    ConsiderWeeklyOff INTEGER,
    ConsiderHoliday INTEGER
);

CREATE TABLE LeaveEntries (
    LeaveEntryId COUNTER PRIMARY KEY,
    EmployeeId INTEGER,
    LeaveTypeId INTEGER,
    FromDate DATETIME,
    ToDate DATETIME,
    LeaveDuration DOUBLE,
    LeaveStatus TEXT(50),
    Remarks MEMO,
    IsApproved YESNO,
    ApprovedBy TEXT(50),
    LastModifiedBy TEXT(50),
    CreatedDate DATETIME,
    LastModifiedDate DATETIME
);

CREATE TABLE SpecialEntries (
    SpecialEntryId COUNTER PRIMARY KEY,
    EmployeeId INTEGER,
    FromDate DATETIME,
    ToDate DATETIME,
    SpecialType TEXT(50),
    SpecialEntryStatus TEXT(50),
    Duration TEXT(50),
    BeginTime TEXT(10),
    EndTime TEXT(10),
    BeginTime2 TEXT(10),
    EndTime2 TEXT(10),
    Remarks MEMO,
    IsApproved INTEGER DEFAULT 0,
    ApprovedBy TEXT(50)
);

CREATE TABLE AttendanceLogs (
    AttendanceLogId COUNTER PRIMARY KEY,
    AttendanceDate DATETIME,
    EmployeeId INTEGER,
    InTime DATETIME,
    InDeviceId TEXT(50),
    OutTime DATETIME,
    OutDeviceId TEXT(50),
    Duration INTEGER DEFAULT 0,
    LateBy INTEGER DEFAULT 0,
    EarlyBy INTEGER DEFAULT 0,
    EarlyComingBy INTEGER DEFAULT 0,
    IsOnLeave INTEGER DEFAULT 0,
    LeaveTypeId INTEGER DEFAULT 0,
    LeaveType TEXT(50),
    LeaveDuration DOUBLE DEFAULT 0,
    LeaveRemarks MEMO,
    PunchRecords MEMO,
    ShiftId INTEGER,
    Status TEXT(255),
    StatusCode TEXT(50),
    P1Status TEXT(50),
    P2Status TEXT(50),
    P3Status TEXT(50),
    IsonSpecialOff INTEGER DEFAULT 0,
    SpecialOffType TEXT(50),
    SpecialOffRemark MEMO,
    SpecialOffDuration INTEGER DEFAULT 0,
    OverTime INTEGER DEFAULT 0,
    OverTimeE INTEGER DEFAULT -1,
    Holiday INTEGER DEFAULT 0,
    WeeklyOff INTEGER DEFAULT 0,
    Absent DOUBLE DEFAULT 0,
    Present DOUBLE DEFAULT 0,
    MissedOutPunch INTEGER DEFAULT 0,
    Remarks MEMO,
    LossOfHours INTEGER DEFAULT 0,
    CONSTRAINT AttendanceLogs_EmployeeDate UNIQUE (EmployeeId, AttendanceDate)
);

CREATE TABLE AttendanceLogUpdateDetails (
    AttendanceLogUpdateDetailId COUNTER PRIMARY KEY,
    EmployeeId INTEGER,
    AttendanceDate DATETIME,
    AttendanceRemarks MEMO,
    AttendanceOverTime TEXT(50),
    OTPreserved TEXT(50)
);

CREATE TABLE EmpShiftFromRosters (
    EmpShiftFromRosterId COUNTER PRIMARY KEY,
    EmployeeId INTEGER,
    ShiftId INTEGER,
    ShiftDate DATETIME,
    ShiftRosterId INTEGER
);

CREATE TABLE EmployeeShiftSchedule (
    EmployeeShiftScheduleId COUNTER PRIMARY KEY,
    EmployeeId INTEGER,
    ShiftId INTEGER,
    ShiftDate DATETIME
);

CREATE TABLE ShiftCalendarShifts (
    ShiftCalendarShiftId COUNTER PRIMARY KEY,
    ShiftCalendarId INTEGER,
    ShiftId INTEGER,
    ShiftDate DATETIME
);

CREATE TABLE ShiftGroupShifts (
    ShiftGroupShiftId COUNTER PRIMARY KEY,
    ShiftGroupId INTEGER,
    ShiftId INTEGER
);

CREATE TABLE CompanyDepartmentShifts (
    CompanyDepartmentShiftId COUNTER PRIMARY KEY,
    CompanyId INTEGER,
    DepartmentId INTEGER,
    ShiftId INTEGER,
    FromDate DATETIME,
    ToDate DATETIME
);

-- End of area: attendance (issue 12)

-- Area: reports and other database (issue 13)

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
    LastPing TEXT(50),
    DeviceType TEXT(50),
    DownLoadType INTEGER,
    TimeZone TEXT(50),
    DeviceLocation TEXT(50),
    TimeOut TEXT(50),
    C5 TEXT(255),
    C6 TEXT(255),
    C7 TEXT(255),
    FaceDeviceType TEXT(50)
);

CREATE TABLE EmployeesBio (
    EmployeeBioId COUNTER PRIMARY KEY,
    EmployeeId INTEGER,
    BioType TEXT(50),
    BioVersion TEXT(50),
    BioId INTEGER,
    Bio MEMO
);

CREATE TABLE CustomOTReportSettings (
    CustomOTReportSettingId COUNTER PRIMARY KEY,
    WorkDurationTransactionCode TEXT(50),
    NormalOTTransactionCode TEXT(50),
    HolidayOTTransactionCode TEXT(50),
    WeeklyOffOTTransactionCode TEXT(50),
    NormalOTMultiplyBy TEXT(50),
    WeekOffOTMultiplyBy TEXT(50),
    HolidayOTMultiplyBy TEXT(50)
);

CREATE TABLE ReportCustom (
    ReportCustomId COUNTER PRIMARY KEY,
    ReportName TEXT(255),
    ReportFieldDisplayName TEXT(255),
    ReportFieldValueName TEXT(255),
    FieldOrder INTEGER
);

CREATE TABLE Vehicles (
    VehicleId COUNTER PRIMARY KEY,
    VehicleNumber TEXT(255),
    VehicleBrand TEXT(255),
    VehicleModel TEXT(255),
    VehicleEdition TEXT(255),
    VehicleOwnerName TEXT(255),
    VehicleOwnerPhoneNumber TEXT(255),
    VehicleType TEXT(255),
    RecordStatus INTEGER DEFAULT 1
);

CREATE TABLE VehicleLogs (
    VehicleLogId COUNTER PRIMARY KEY,
    VehicleId INTEGER,
    ConcernPerson INTEGER,
    PurposeOfEntry TEXT(255),
    VehicleInTime DATETIME,
    VehicleOutTime DATETIME,
    GateNumber TEXT(255),
    MaterialCarriedInside MEMO,
    Status TEXT(255),
    BadgeValidity TEXT(255),
    BadgeRemarks MEMO
);

-- End of area: reports and other database (issue 13)

-- Area: mail, SMS, device status (issue 14)

-- End of area: mail, SMS, device status (issue 14)

-- Area: access control (issue 15)

-- End of area: access control (issue 15)

-- Area: payroll (issue 16)

-- End of area: payroll (issue 16)

