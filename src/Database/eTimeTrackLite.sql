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

CREATE TABLE MasterSettings (
    AttendanceYearStartMonth TEXT(50) DEFAULT '1',
    AttendanceYearStartDate TEXT(50) DEFAULT '1',
    ExtraHourShiftExpires TEXT(50) DEFAULT '30'
);

CREATE TABLE Companies (
    CompanyId COUNTER PRIMARY KEY,
    CompanySName TEXT(50),
    CompanyIsVisible INTEGER DEFAULT 1
);

CREATE TABLE Employees (
    EmployeeId COUNTER PRIMARY KEY,
    EmployeeName TEXT(255),
    EmployeeCode TEXT(50),
    StringCode TEXT(50),
    NumericCode DOUBLE,
    EmployeeCodeInDevice TEXT(50),
    CompanyId INTEGER,
    DepartmentId INTEGER,
    CategoryId INTEGER,
    Gender TEXT(50),
    Designation TEXT(255),
    EmployementType TEXT(255),
    RecordStatus INTEGER DEFAULT 1
);

CREATE TABLE Categories (
    CategoryId COUNTER PRIMARY KEY,
    CategoryFName TEXT(255),
    CategorySName TEXT(50),
    OTFormula TEXT(255),
    MinOT TEXT(255),
    MaxOT TEXT(255),
    GraceTime TEXT(255),
    EarlyGoingGraceTime TEXT(255),
    ConsiderFirstLastPunch YESNO,
    ConsiderEarlyPunch YESNO,
    ConsiderLatePunch YESNO,
    SundayWeeklyOff YESNO,
    SaturdayWeeklyOff YESNO,
    WhichSaturday TEXT(255),
    CalculateHalfDay YESNO,
    HalfDayMins TEXT(255),
    CalculateAbsentDay YESNO,
    AbsentDayMins TEXT(255),
    PCalculateHalfDay YESNO,
    PHalfDayMins TEXT(255),
    PCalculateAbsentDay YESNO,
    PAbsentDayMins TEXT(255),
    DeductBreakHours YESNO,
    TransferHPintoCompOff YESNO,
    TransferWOPintoCompOff YESNO,
    ForMissedPunch TEXT(255),
    WeeklyOff1 TEXT(255),
    WeeklyOff2 TEXT(255),
    MarkWOandHAsAbsent YESNO,
    MarkAsAbsentForLate YESNO,
    ContiousLateDay INTEGER,
    AbsentDayType TEXT(255),
    MarkWOandHAsPreDayAbsent YESNO,
    MarkWOandHAsBothDayAbsent INTEGER,
    MarkHalfDayForLate YESNO,
    MarkHalfDayForEarlyGoing YESNO,
    HalfDayLateByMins TEXT(25),
    HalfDayEarlyGoingMins TEXT(25),
    RecordStatus INTEGER DEFAULT 1
);

CREATE TABLE Departments (
    DepartmentId COUNTER PRIMARY KEY,
    DepartmentFName TEXT(255),
    DepartmentSName TEXT(50),
    Description MEMO,
    RecordStatus INTEGER DEFAULT 1
);

CREATE TABLE CompanyDepartmentShifts (
    CompanyDepartmentShiftId COUNTER PRIMARY KEY,
    CompanyId INTEGER,
    DepartmentId INTEGER,
    FromDate DATETIME,
    ToDate DATETIME,
    ShiftId INTEGER,
    ShiftType TEXT(50),
    LastModifiedDate DATETIME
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
    Gender TEXT(50),
    ConsiderWeeklyOff INTEGER,
    ConsiderHoliday INTEGER,
    MarkedAs TEXT(50),
    CarryForwardLimit DOUBLE,
    YearlyLimit DOUBLE,
    Description MEMO,
    IsAllowNegativeBalance YESNO,
    RecordStatus INTEGER DEFAULT 1
);

CREATE TABLE LeaveEntries (
    LeaveEntryId COUNTER PRIMARY KEY,
    LeaveTypeId INTEGER,
    EmployeeId INTEGER,
    FromDate DATETIME,
    ToDate DATETIME,
    LeaveDuration DOUBLE,
    LeaveStatus TEXT(50),
    IsApproved YESNO,
    ApprovedBy TEXT(255),
    Remarks MEMO,
    LastModifiedBy TEXT(50),
    CreatedDate DATETIME,
    LastModifiedDate DATETIME
);

CREATE TABLE EmployeeLeaves (
    EmployeeLeavesId COUNTER PRIMARY KEY,
    EmployeeId INTEGER,
    LeaveTypeId INTEGER,
    LeaveYear INTEGER,
    AllowedLeaves DOUBLE
);

-- End of area: organisation, holidays, leave (issue 6)

-- Area: shifts (issue 7)

CREATE TABLE Shifts (
    ShiftId COUNTER PRIMARY KEY,
    ShiftFName TEXT(255),
    ShiftSName TEXT(50),
    BeginTime TEXT(50),
    EndTime TEXT(50),
    Break1 YESNO,
    Break2 YESNO,
    Break1BeginTime TEXT(50),
    Break1EndTime TEXT(50),
    Break2BeginTime TEXT(50),
    Break2EndTime TEXT(50),
    ShiftType TEXT(50),
    ShiftDuration INTEGER DEFAULT 0,
    Break1Duration INTEGER DEFAULT 0,
    Break2Duration INTEGER DEFAULT 0,
    PunchBeginDuration INTEGER DEFAULT 0,
    PunchEndDuration INTEGER DEFAULT 0,
    IsGraceTimeApplicable YESNO,
    GraceTime TEXT(255),
    IsPartialDayApplicable YESNO,
    PartialDay TEXT(255),
    PartialDayBeginTime TEXT(255),
    PartialDayEndTime TEXT(255),
    IsFlexibleShift INTEGER DEFAULT 0,
    PreviousDay INTEGER DEFAULT 0,
    RecordStatus INTEGER DEFAULT 1
);

INSERT INTO Shifts (ShiftId, ShiftFName, ShiftSName, BeginTime, EndTime, ShiftType, PartialDay, PartialDayBeginTime, PartialDayEndTime, GraceTime) VALUES (1, 'Weekly Off', 'WO', '00:00', '00:00', 'Shift', '', '', '', '');

INSERT INTO Shifts (ShiftId, ShiftFName, ShiftSName, BeginTime, EndTime, ShiftDuration, ShiftType, PartialDay, PartialDayBeginTime, PartialDayEndTime, GraceTime) VALUES (2, 'General Shift', 'GS', '09:00', '18:00', 540, 'Shift', '', '', '', '');

INSERT INTO Shifts (ShiftId, ShiftFName, ShiftSName, BeginTime, EndTime, ShiftType, PartialDay, PartialDayBeginTime, PartialDayEndTime, GraceTime) VALUES (3, 'Leave', 'LV', '00:00', '00:00', 'Shift', '', '', '', '');

INSERT INTO Shifts (ShiftId, ShiftFName, ShiftSName, BeginTime, EndTime, ShiftType, PartialDay, PartialDayBeginTime, PartialDayEndTime, GraceTime) VALUES (4, 'Holiday', 'HL', '00:00', '00:00', 'Shift', '', '', '', '');

CREATE TABLE ShiftGroups (
    ShiftGroupId COUNTER PRIMARY KEY,
    ShiftGroupFName TEXT(255),
    ShiftGroupSName TEXT(255)
);

CREATE TABLE ShiftGroupShifts (
    ShiftGroupShiftId COUNTER PRIMARY KEY,
    ShiftGroupId INTEGER,
    ShiftId INTEGER
);

CREATE TABLE ShiftCalendarShifts (
    ShiftCalendarShiftId COUNTER PRIMARY KEY,
    ShiftCalendarId INTEGER,
    ShiftId INTEGER,
    ShiftDate DATETIME
);

CREATE TABLE EmployeeShift (
    EmployeeShiftId COUNTER PRIMARY KEY,
    ShiftId INTEGER,
    EmployeeId INTEGER,
    FromDate DATETIME,
    ToDate DATETIME,
    ShiftType TEXT(50),
    LastModifiedBy TEXT(50)
);

CREATE TABLE EmployeeShiftSchedule (
    EmployeeShiftScheduleId COUNTER PRIMARY KEY,
    EmployeeId INTEGER,
    ShiftId INTEGER,
    ShiftDate DATETIME
);

CREATE TABLE ExtraHourShift (
    ExtraHourShiftId COUNTER PRIMARY KEY,
    EmployeeId INTEGER,
    MultiShiftdate DATETIME,
    OnBehalfEmployeeId INTEGER,
    Remarks MEMO,
    IsCompensated INTEGER DEFAULT 0,
    CompensatedDate DATETIME
);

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

-- End of area: access control (issue 15)

-- Area: payroll (issue 16)

-- End of area: payroll (issue 16)

