-- The empty product database, in the MS Access DDL of the upgrade steps' "319" branches.
-- Run statement by statement (each ends with ";" at the end of a line) through OLE DB.
-- One CREATE TABLE per table, one column a line; the one MasterSettings row takes its values
-- from the column defaults.

CREATE TABLE MasterSettings (
    MasterSettingsId COUNTER PRIMARY KEY,
    Version TEXT(50) DEFAULT 'eTimeTrackLite 12.7',
    LastBackUpDate DATETIME,
    AttendanceYearStartMonth TEXT(50) DEFAULT '1',
    AttendanceYearStartDate TEXT(50) DEFAULT '1',
    ExtraHourShiftExpires TEXT(50) DEFAULT '30',
    IsFixedShift INTEGER DEFAULT 1,
    ShiftBeginTime TEXT(10) DEFAULT '09:00',
    ShiftEndTime TEXT(10) DEFAULT '18:00',
    PunchBeginDuration INTEGER DEFAULT 240,
    MinDiffBetweenTwoPunch INTEGER DEFAULT 5,
    IsAlphaNumericEmployeeCode YESNO DEFAULT 0,
    IsAutoClearLogs YESNO DEFAULT 0,
    IsDeviceCodeSame YESNO DEFAULT 0,
    MemoAbsentSubject MEMO DEFAULT 'ABSENTEEISM NOTICE/MEMO.',
    MemoLateEarlySubject MEMO DEFAULT 'LATE-COMING/EARLY-GOING NOTICE/MEMO.',
    MemoMissedPunchSubject MEMO DEFAULT 'MISSED OUT PUNCH NOTICE/MEMO.',
    MemoHalfDayForLateEarlySubject MEMO DEFAULT 'HALF DAY FOR LATE-COMING/EARLY-GOING NOTICE/MEMO.',
    MemoAbsentText MEMO DEFAULT 'It has been observed from the Attendance Record that you were Absent from the duty unauthorisedly i.e. without permission on below said attendance date. Please give an explanation to the Authorised person immediately.',
    MemoLateEarlyText MEMO DEFAULT 'It has been observed from the Attendance Record that you were  Coming Late or Going Early from the duty unauthorisedly i.e. without permission on below said attendance date. Please give an explanation to the Authorised person immediately.',
    MemoMissedPunchText MEMO DEFAULT 'It  has been observed from the Attendance Record that you are not punching properly which is resulting into Missed Out Punch records in our attendance reports. Kindly explain the reason and co-operate with us to know exact out punch.',
    MemoHalfDayForLateEarlyText MEMO DEFAULT 'It has been observed from the Attendance Record that you were late coming/early going unauthorisedly i.e. without permission on below said attendance date. Hence, we have marked you as Half day.',
    MemoSignature MEMO DEFAULT 'Administrator',
    IsOTVisibleInESS YESNO DEFAULT 0,
    IsAutoBackUp YESNO DEFAULT 0,
    BackUpdays INTEGER DEFAULT 0,
    AutoBackuppath TEXT(255) DEFAULT '',
    IsAutoShift YESNO DEFAULT 0,
    EmployeePhotoPath TEXT(255) DEFAULT '',
    VisitorPhotoPath TEXT(255) DEFAULT '',
    VisitorFingerPrintPath TEXT(255) DEFAULT '',
    VehiclePhotoPath TEXT(255) DEFAULT '',
    LiecenceKey MEMO,
    C1 TEXT(255),
    C2 TEXT(255),
    C3 TEXT(255),
    C4 TEXT(255),
    C5 TEXT(255),
    C15 TEXT(255) DEFAULT ''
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
    RecordStatus INTEGER DEFAULT 1,
    LoginName TEXT(50),
    LoginPassword TEXT(255),
    Role TEXT(50),
    IsAdmin YESNO,
    AccessI YESNO,
    C1 TEXT(255),
    IsWebAPI INTEGER DEFAULT 0,
    TwoFactor INTEGER,
    MigrateToOtherCryptography INTEGER DEFAULT 1
);

CREATE TABLE UserCompanies (
    UserCompanyId COUNTER PRIMARY KEY,
    UserId INTEGER,
    CompanyId INTEGER
);

CREATE TABLE Employees (
    EmployeeId COUNTER PRIMARY KEY,
    CompanyId INTEGER,
    RecordStatus INTEGER DEFAULT 1,
    LoginPassword TEXT(255),
    MigrateToOtherCryptography INTEGER DEFAULT 1,
    MasterDeviceId TEXT(255),
    DeviceExpiryRule INTEGER DEFAULT 0,
    DeviceExpiryStartDate DATETIME,
    DeviceExpiryEndDate DATETIME,
    GeofenceId INTEGER DEFAULT 0,
    EmployeeAadhaarPhoto LONGBINARY,
    EmployeeIDCardPhoto LONGBINARY,
    RegAadhaar TEXT(255),
    RegCategory TEXT(255),
    RegPosition TEXT(255),
    RegDepartment TEXT(255),
    RegPosting TEXT(255),
    RegDate TEXT(255),
    RegLocation TEXT(255),
    RegOfficerName TEXT(255),
    RegOdfficerDesignation TEXT(255),
    RegPersonalName1 TEXT(255),
    RegPersonalDesignation1 TEXT(255),
    RegPersonalDepartment1 TEXT(255),
    RegPersonalOrganization1 TEXT(255),
    RegPersonalName2 TEXT(255),
    RegPersonalDesignation2 TEXT(255),
    RegPersonalDepartment2 TEXT(255),
    RegPersonalOrganization2 TEXT(255),
    RegPersonalName3 TEXT(255),
    RegPersonalDesignation3 TEXT(255),
    RegPersonalDepartment3 TEXT(255),
    RegPersonalOrganization3 TEXT(255),
    RegPersonalName4 TEXT(255),
    RegPersonalDesignation4 TEXT(255),
    RegPersonalDepartment4 TEXT(255),
    RegPersonalOrganization4 TEXT(255),
    EmployeeName TEXT(255),
    EmployeeCode TEXT(50),
    StringCode TEXT(50),
    NumericCode INTEGER DEFAULT 0,
    Gender TEXT(50),
    DepartmentId INTEGER,
    CategoryId INTEGER,
    Designation TEXT(255),
    EmployementType TEXT(50),
    Status TEXT(50),
    DOJ DATETIME,
    DOR DATETIME,
    DOC DATETIME,
    DOB DATETIME DEFAULT '1900-01-01',
    EmployeeCodeInDevice TEXT(50),
    EmployeeRFIDNumber TEXT(255),
    EmployeeDevicePassword TEXT(255) DEFAULT '',
    EmployeeDeviceGroup TEXT(255) DEFAULT '',
    VerificationType TEXT(50) DEFAULT '0',
    Location TEXT(255),
    Grade TEXT(255),
    Team TEXT(255),
    SubDepartment TEXT(255),
    Division TEXT(255),
    HolidayGroup INTEGER DEFAULT 0,
    ShiftGroupId INTEGER DEFAULT 0,
    ShiftRosterId INTEGER DEFAULT 0,
    LastModifiedBy TEXT(50),
    AadhaarNumber TEXT(255),
    C1 TEXT(255),
    C7 TEXT(255),
    EmployeePhoto LONGBINARY,
    LoginName TEXT(255),
    IsRecieveNotification INTEGER DEFAULT 0,
    Email TEXT(255) DEFAULT '',
    ContactNo TEXT(255),
    FatherName TEXT(255),
    MotherName TEXT(255),
    PlaceOfBirth TEXT(255),
    Nomenee1 TEXT(255),
    Nomenee2 TEXT(255),
    ResidentialAddress MEMO,
    PermanentAddress MEMO,
    Remarks MEMO,
    BloodGroup TEXT(255),
    WorkPlace TEXT(255),
    ExtensionNo TEXT(255),
    DeviceId INTEGER,
    BIOPhotoPic LONGBINARY,
    BIOPhoto1 MEMO,
    EnrolledDate DATETIME
);

CREATE TABLE Holidays (
    HolidayId COUNTER PRIMARY KEY,
    CompanyId INTEGER,
    HolidayName TEXT(255),
    HolidayDate DATETIME,
    Description MEMO,
    HolidayGroups TEXT(255)
);

-- Area: users and the upgrade

CREATE TABLE UserPermissions (
    UserPermissionId COUNTER PRIMARY KEY,
    UserId INTEGER,
    PermissionId INTEGER
);

CREATE TABLE Permissions (
    PermissionId INTEGER NOT NULL PRIMARY KEY,
    Permission TEXT(255)
);

INSERT INTO Permissions (PermissionId, Permission) VALUES (1, 'ManageCompany');
INSERT INTO Permissions (PermissionId, Permission) VALUES (2, 'ManageDepartment');
INSERT INTO Permissions (PermissionId, Permission) VALUES (3, 'ManageCategory');
INSERT INTO Permissions (PermissionId, Permission) VALUES (4, 'ManageShift');
INSERT INTO Permissions (PermissionId, Permission) VALUES (5, 'ManageEmployee');
INSERT INTO Permissions (PermissionId, Permission) VALUES (6, 'ManageDevice');
INSERT INTO Permissions (PermissionId, Permission) VALUES (7, 'ManageHoliday');
INSERT INTO Permissions (PermissionId, Permission) VALUES (8, 'ManageLeaveType');
INSERT INTO Permissions (PermissionId, Permission) VALUES (9, 'ManageUser');
INSERT INTO Permissions (PermissionId, Permission) VALUES (10, 'ManageMasterSettings');
INSERT INTO Permissions (PermissionId, Permission) VALUES (11, 'ManageShiftCalendar');
INSERT INTO Permissions (PermissionId, Permission) VALUES (12, 'ManageEmployeeShift');
INSERT INTO Permissions (PermissionId, Permission) VALUES (13, 'ManageExtraHourShift');
INSERT INTO Permissions (PermissionId, Permission) VALUES (14, 'ManageLeaveEntry');
INSERT INTO Permissions (PermissionId, Permission) VALUES (15, 'Edit Leave Summary');
INSERT INTO Permissions (PermissionId, Permission) VALUES (16, 'ManualEntry');
INSERT INTO Permissions (PermissionId, Permission) VALUES (17, 'Edit Attendance');
INSERT INTO Permissions (PermissionId, Permission) VALUES (18, 'Edit Attendance Remarks');
INSERT INTO Permissions (PermissionId, Permission) VALUES (19, 'Online Downloader');
INSERT INTO Permissions (PermissionId, Permission) VALUES (20, 'Download Logs');
INSERT INTO Permissions (PermissionId, Permission) VALUES (21, 'Upload Employees');
INSERT INTO Permissions (PermissionId, Permission) VALUES (22, 'Download Employees');
INSERT INTO Permissions (PermissionId, Permission) VALUES (23, 'Import Employees');
INSERT INTO Permissions (PermissionId, Permission) VALUES (24, 'Export Employees');
INSERT INTO Permissions (PermissionId, Permission) VALUES (25, 'Clear Device Logs');
INSERT INTO Permissions (PermissionId, Permission) VALUES (26, 'Device Time Sync');
INSERT INTO Permissions (PermissionId, Permission) VALUES (27, 'Calculate Attendance');
INSERT INTO Permissions (PermissionId, Permission) VALUES (28, 'Visitor Management');
INSERT INTO Permissions (PermissionId, Permission) VALUES (29, 'Vehicle Management');
INSERT INTO Permissions (PermissionId, Permission) VALUES (30, 'Backup/Restore Old Logs');
INSERT INTO Permissions (PermissionId, Permission) VALUES (31, 'Backup Database');
INSERT INTO Permissions (PermissionId, Permission) VALUES (32, 'Restore Database');
INSERT INTO Permissions (PermissionId, Permission) VALUES (33, 'Change Database');
INSERT INTO Permissions (PermissionId, Permission) VALUES (34, 'Mail Settings');
INSERT INTO Permissions (PermissionId, Permission) VALUES (35, 'SMS Settings');
INSERT INTO Permissions (PermissionId, Permission) VALUES (36, 'Log Record Format');
INSERT INTO Permissions (PermissionId, Permission) VALUES (37, 'Daily Attendance Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (38, 'Daily Absent Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (39, 'Daily Late Arrival Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (40, 'Daily Early Departure Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (41, 'Daily OverTime Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (42, 'Daily Missed Punch Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (43, 'Daily Manual Punch Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (44, 'Daily Performance Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (45, 'Daily Department Summary Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (46, 'Monthly Attendance Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (47, 'Monthly Status Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (48, 'Monthly Late Arrival Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (49, 'Monthly Early Departure Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (50, 'Monthly OverTime Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (51, 'Monthly Leave Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (52, 'Monthly Performance Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (53, 'Monthly Summary Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (54, 'Monthly Muster Roll Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (55, 'Monthly Shift Schedule Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (56, 'Yearly Leave Summary Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (57, 'Employee List Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (58, 'Employee Card Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (59, 'Device Logs Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (60, 'Device List Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (61, 'Holiday List Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (62, 'Shift List Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (63, 'Category List Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (64, 'Department List Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (65, 'Company List Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (66, 'Visitor Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (67, 'Vehicle Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (68, 'Canteen Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (69, 'Access Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (70, 'Custom Report');
INSERT INTO Permissions (PermissionId, Permission) VALUES (71, 'Export Reports');
INSERT INTO Permissions (PermissionId, Permission) VALUES (72, 'Print Reports');
INSERT INTO Permissions (PermissionId, Permission) VALUES (73, 'Mail Reports');
INSERT INTO Permissions (PermissionId, Permission) VALUES (74, 'Scheduler');
INSERT INTO Permissions (PermissionId, Permission) VALUES (75, 'Auto Download Settings');
INSERT INTO Permissions (PermissionId, Permission) VALUES (76, 'Device Commands');
INSERT INTO Permissions (PermissionId, Permission) VALUES (77, 'Device Operation Logs');
INSERT INTO Permissions (PermissionId, Permission) VALUES (78, 'Device Error Messages');
INSERT INTO Permissions (PermissionId, Permission) VALUES (79, 'Employee Photos');
INSERT INTO Permissions (PermissionId, Permission) VALUES (80, 'Employee Finger Prints');
INSERT INTO Permissions (PermissionId, Permission) VALUES (81, 'Employee Login');
INSERT INTO Permissions (PermissionId, Permission) VALUES (82, 'Web Access');
INSERT INTO Permissions (PermissionId, Permission) VALUES (83, 'Dashboard');
INSERT INTO Permissions (PermissionId, Permission) VALUES (84, 'Audit Logs');
INSERT INTO Permissions (PermissionId, Permission) VALUES (85, 'ManageWorkCode');
INSERT INTO Permissions (PermissionId, Permission) VALUES (86, 'ManageCanteen');
INSERT INTO Permissions (PermissionId, Permission) VALUES (87, 'PayrollManagement');
INSERT INTO Permissions (PermissionId, Permission) VALUES (93, 'FTPUploadSettings');

CREATE TABLE Devices (
    DeviceId COUNTER PRIMARY KEY,
    AttPhotoStamp TEXT(255),
    DeviceActivationCode TEXT(50),
    FaceDeviceType TEXT(255),
    DeviceFName TEXT(255),
    DeviceSName TEXT(50),
    SerialNumber TEXT(255),
    DeviceDirection TEXT(50),
    DeviceType TEXT(50),
    LastLogDownloadDate TEXT(50),
    ConnectionType TEXT(50),
    IpAddress TEXT(50),
    BaudRate TEXT(50),
    ComPort TEXT(50),
    CommKey TEXT(50),
    TransactionStamp TEXT(50),
    OpStamp TEXT(50),
    LastPing TEXT(50),
    DownLoadType INTEGER,
    TimeZone TEXT(50),
    DeviceLocation TEXT(50),
    TimeOut TEXT(50),
    C5 TEXT(255),
    C6 TEXT(255),
    C7 TEXT(255),
    C1 TEXT(255),
    C2 TEXT(255),
    C3 TEXT(255),
    C4 TEXT(255),
    MasterId INTEGER DEFAULT 0
);

CREATE TABLE DeviceLogs (
    DeviceLogId COUNTER PRIMARY KEY,
    IsApproved INTEGER DEFAULT -1,
    EmployeeImage LONGBINARY,
    FileName TEXT(255),
    Longitude TEXT(255),
    Latitude TEXT(255),
    BodyTemperature DOUBLE DEFAULT 0,
    IsMaskOn INTEGER DEFAULT 0,
    LocationAddress MEMO,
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
    CreatedDate DATETIME,
    LastModifiedDate DATETIME
);

CREATE TABLE AttendanceLogs (
    AttendanceLogId COUNTER PRIMARY KEY,
    EarlyComingBy INTEGER DEFAULT 0,
    AttendanceDate DATETIME,
    EmployeeId INTEGER,
    InTime DATETIME,
    InDeviceId TEXT(50),
    OutTime DATETIME,
    OutDeviceId TEXT(50),
    Duration INTEGER DEFAULT 0,
    LateBy INTEGER DEFAULT 0,
    EarlyBy INTEGER DEFAULT 0,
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

CREATE TABLE Shifts (
    ShiftId COUNTER PRIMARY KEY,
    PreviousDay INTEGER DEFAULT 0,
    ShiftFName TEXT(255),
    ShiftSName TEXT(50),
    BeginTime TEXT(50),
    EndTime TEXT(50),
    Break1 YESNO DEFAULT 0,
    Break2 YESNO DEFAULT 0,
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
    IsGraceTimeApplicable YESNO DEFAULT 0,
    GraceTime INTEGER DEFAULT 0,
    IsPartialDayApplicable YESNO DEFAULT 0,
    PartialDay TEXT(255),
    PartialDayBeginTime TEXT(255),
    PartialDayEndTime TEXT(255),
    IsFlexibleShift INTEGER DEFAULT 0,
    RecordStatus INTEGER DEFAULT 1
);

CREATE TABLE DeviceCommands (
    DeviceCommandId COUNTER PRIMARY KEY,
    SerialNumber TEXT(255),
    Status TEXT(255),
    DeviceCommand MEMO,
    DeviceCommandFace MEMO,
    Title TEXT(255),
    Type TEXT(255),
    CreationDate DATETIME,
    ExecutionDate DATETIME
);

CREATE UNIQUE INDEX ix_DCommands_DId_SN ON DeviceCommands (DeviceCommandId ASC, SerialNumber ASC);

CREATE INDEX ix_DCommands_DStatus_SN ON DeviceCommands (Status ASC, SerialNumber ASC);

CREATE TABLE CustomOTReportSettings (
    CustomOTReportSettingsId COUNTER PRIMARY KEY,
    WorkDurationTransactionCode TEXT(255),
    NormalOTTransactionCode TEXT(255),
    HolidayOTTransactionCode TEXT(255),
    WeeklyOffOTTransactionCode TEXT(255),
    NormalOTMultiplyBy TEXT(255),
    WeekOffOTMultiplyBy TEXT(255),
    HolidayOTMultiplyBy TEXT(255)
);

CREATE TABLE DeviceUsers (
    DeviceUserId COUNTER PRIMARY KEY,
    DeviceId TEXT(255),
    EmployeeId INTEGER,
    GroupId TEXT(255)
);

CREATE TABLE Geofences (
    GeofenceId COUNTER PRIMARY KEY,
    GeofenceName TEXT(255),
    Description MEMO,
    Locations MEMO
);

CREATE TABLE CanteenTimings (
    CanteenTimingId COUNTER PRIMARY KEY,
    CanteenTimingName TEXT(255),
    CanteenTimingCode TEXT(255),
    ItemsAllowed MEMO,
    BeginTime TEXT(255),
    EndTime TEXT(255),
    DefaultItem TEXT(255)
);

INSERT INTO CanteenTimings (CanteenTimingName, CanteenTimingCode, ItemsAllowed, BeginTime, EndTime, DefaultItem) VALUES ('Breakfast', '1', '1', '06:00', '10:00', '1');
INSERT INTO CanteenTimings (CanteenTimingName, CanteenTimingCode, ItemsAllowed, BeginTime, EndTime, DefaultItem) VALUES ('Lunch', '2', '2', '12:00', '15:00', '2');
INSERT INTO CanteenTimings (CanteenTimingName, CanteenTimingCode, ItemsAllowed, BeginTime, EndTime, DefaultItem) VALUES ('Snacks', '3', '3', '16:00', '18:00', '3');
INSERT INTO CanteenTimings (CanteenTimingName, CanteenTimingCode, ItemsAllowed, BeginTime, EndTime, DefaultItem) VALUES ('Dinner', '4', '4', '19:00', '22:00', '4');

-- End of area: users and the upgrade

-- Area: master settings and licence

-- End of area: master settings and licence

-- Area: organisation, holidays, leave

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
    WhichSaturday TEXT(255),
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
    ForMissedPunch TEXT(255),
    WeeklyOff1 TEXT(255),
    WeeklyOff2 TEXT(255),
    MarkWOandHAsAbsent YESNO,
    MarkAsAbsentForLate YESNO,
    ContiousLateDay INTEGER DEFAULT 0,
    AbsentDayType TEXT(255),
    MarkWOandHAsPreDayAbsent YESNO,
    MarkWOandHAsBothDayAbsent INTEGER,
    MarkHalfDayForLate YESNO,
    MarkHalfDayForEarlyGoing YESNO,
    HalfDayLateByMins INTEGER DEFAULT 0,
    HalfDayEarlyGoingMins INTEGER DEFAULT 0,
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

-- End of area: organisation, holidays, leave

-- Area: shifts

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

-- End of area: shifts

-- Area: employees

CREATE TABLE ShiftRotationMasters (
    ShiftRotationMasterId COUNTER PRIMARY KEY,
    ShiftRotationMasterName TEXT(50),
    BeginDay DATETIME,
    EndDay DATETIME,
    ShiftRotationType TEXT(50),
    Day1 TEXT(50),
    ShiftId1 INTEGER,
    Day2 TEXT(50),
    ShiftId2 INTEGER,
    Day3 TEXT(50),
    ShiftId3 INTEGER,
    Day4 TEXT(50),
    ShiftId4 INTEGER,
    Day5 TEXT(50),
    ShiftId5 INTEGER,
    Day6 TEXT(50),
    ShiftId6 INTEGER,
    Day7 TEXT(50),
    ShiftId7 INTEGER,
    Day8 TEXT(50),
    ShiftId8 INTEGER,
    Day9 TEXT(50),
    ShiftId9 INTEGER,
    Day10 TEXT(50),
    ShiftId10 INTEGER,
    Day11 TEXT(50),
    ShiftId11 INTEGER,
    Day12 TEXT(50),
    ShiftId12 INTEGER,
    Day13 TEXT(50),
    ShiftId13 INTEGER,
    Day14 TEXT(50),
    ShiftId14 INTEGER,
    Day15 TEXT(50),
    ShiftId15 INTEGER,
    Day16 TEXT(50),
    ShiftId16 INTEGER,
    Day17 TEXT(50),
    ShiftId17 INTEGER,
    Day18 TEXT(50),
    ShiftId18 INTEGER,
    Day19 TEXT(50),
    ShiftId19 INTEGER,
    Day20 TEXT(50),
    ShiftId20 INTEGER,
    Day21 TEXT(50),
    ShiftId21 INTEGER,
    Day22 TEXT(50),
    ShiftId22 INTEGER,
    Day23 TEXT(50),
    ShiftId23 INTEGER,
    Day24 TEXT(50),
    ShiftId24 INTEGER,
    Day25 TEXT(50),
    ShiftId25 INTEGER,
    Day26 TEXT(50),
    ShiftId26 INTEGER,
    Day27 TEXT(50),
    ShiftId27 INTEGER,
    Day28 TEXT(50),
    ShiftId28 INTEGER,
    Day29 TEXT(50),
    ShiftId29 INTEGER,
    Day30 TEXT(50),
    ShiftId30 INTEGER,
    Day31 TEXT(50),
    ShiftId31 INTEGER,
    SundayWeeklyOff INTEGER,
    SaturdayWeeklyOff INTEGER,
    WeeklyOff1 TEXT(50),
    WeeklyOff2 TEXT(50),
    WhichSaturday TEXT(50),
    RecordStatus INTEGER DEFAULT 1
);

CREATE TABLE ShiftRotationMasterShifts (
    ShiftRotationMasterShiftId COUNTER PRIMARY KEY,
    ShiftDate DATETIME,
    ShiftId INTEGER,
    ShiftRotationMasterId INTEGER
);

CREATE TABLE EmployeeDepartments (
    EmployeeDepartmentId COUNTER PRIMARY KEY,
    EmployeeId INTEGER,
    DepartmentId INTEGER
);

CREATE TABLE EmployeePayDetails (
    EmployeePayDetailId COUNTER PRIMARY KEY,
    EmployeeId INTEGER,
    PaymentType TEXT(50),
    PANCardNumber TEXT(255),
    BankName TEXT(255),
    BankAccountNumber TEXT(255),
    ISCECode TEXT(255),
    PFNumber TEXT(255),
    ESICNumber TEXT(255),
    PFScheme TEXT(255)
);


-- End of area: employees

-- Area: devices, punches, parallel export

INSERT INTO Devices (DeviceFName, DeviceSName, SerialNumber, DeviceDirection, ConnectionType, IpAddress, BaudRate, ComPort, CommKey, TransactionStamp, AttPhotoStamp, LastPing, DeviceType, DownLoadType, TimeZone, DeviceLocation, TimeOut, FaceDeviceType, DeviceActivationCode) VALUES ('Manual Entry(Attendance)', 'ME(Attendance)', '', 'inout', 'Tcp/IP', '', '', '', '0', '0', '0', '1900-01-01', 'Attendance', 1, '330', '', '300', 'Normal', '0');

INSERT INTO Devices (DeviceFName, DeviceSName, SerialNumber, DeviceDirection, ConnectionType, IpAddress, BaudRate, ComPort, CommKey, TransactionStamp, AttPhotoStamp, LastPing, DeviceType, DownLoadType, TimeZone, DeviceLocation, TimeOut, FaceDeviceType, DeviceActivationCode) VALUES ('Manual Entry(Canteen)', 'ME(Canteen)', '', 'inout', 'Tcp/IP', '', '', '', '0', '0', '0', '1900-01-01', 'Canteen', 1, '330', '', '300', 'Normal', '0');

INSERT INTO Devices (DeviceFName, DeviceSName, SerialNumber, DeviceDirection, ConnectionType, IpAddress, CommKey, TransactionStamp, OpStamp, LastPing, DeviceType, DownLoadType, TimeZone, DeviceLocation, TimeOut, FaceDeviceType, DeviceActivationCode) VALUES ('Mobile', 'Mobile', '', 'altinout', 'Tcp/IP', '', '0', '0', '0', '1900-01-01', 'Attendance', 1, '330', '', '300', 'Normal', '0');

CREATE TABLE DevicesStatus (
    DeviceStatusId COUNTER PRIMARY KEY,
    DeviceId INTEGER,
    DeviceStatus TEXT(50),
    LastDeviceStatusOn DATETIME
);

CREATE TABLE DeviceConnectivityLogs (
    DeviceConnectivityLogId COUNTER PRIMARY KEY,
    DeviceId INTEGER,
    Status TEXT(50),
    StatusDateTime DATETIME
);

CREATE TABLE DeviceOperationLogs (
    DeviceOperationLogId COUNTER PRIMARY KEY,
    DeviceOperationLogCode INTEGER,
    DeviceOperationLogExecutedOn TEXT(50),
    SerialNumber TEXT(100)
);

CREATE TABLE DeviceOperationLogTypes (
    OperationLogTypeId COUNTER PRIMARY KEY,
    OperationLogTypeCode INTEGER,
    OperationLogTypeName TEXT(255)
);

INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (0, 'Power On');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (1, 'Power Off');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (2, 'The Authentication is Failed');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (3, 'Alarm');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (4, 'Enter into the Main Menu');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (5, 'Change The Setting');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (6, 'Enroll a FingerPrint');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (7, 'Enroll a Password');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (8, 'Enroll a HID Card');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (9, 'Delete a User');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (10, 'Delete a FingerPrint');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (11, 'Delete a Password');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (12, 'Delete a RFID Card');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (13, 'Clear the Data');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (14, 'Create a MF Card');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (15, 'Enroll a MF Card');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (16, 'Register  a MF Card');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (17, 'Delete The Registration of MF Card');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (18, 'Clear the MF Cards Content');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (19, 'Move The Enroll Data into Card');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (20, 'Coyp The Data in The Card to The Machine');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (21, 'Set The Time');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (22, 'Factory Setting');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (23, 'Delete The In And Out Record');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (24, 'Clear The Administrator Privilege');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (25, 'Modify The Setting of Access Control Group');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (26, 'Modify The Setting Of User Access Control');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (27, 'Modify The Time Field Of Access Control');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (28, 'Modify The Setting Of Unclock Combination');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (29, 'Unclock');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (30, 'Enroll a User');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (31, 'Change The Finger Prints Attribute');
INSERT INTO DeviceOperationLogTypes (OperationLogTypeCode, OperationLogTypeName) VALUES (32, 'Duress Alarm');

CREATE TABLE DeviceGreetings (
    DeviceGreetingId COUNTER PRIMARY KEY,
    GreetingType TEXT(255),
    StartTime DATETIME,
    ValidMinutes INTEGER,
    DeviceId INTEGER,
    Content TEXT(255)
);

CREATE TABLE EmployeesGreetings (
    EmployeesGreetingId COUNTER PRIMARY KEY,
    EmployeeCodeInDevice TEXT(255),
    DeviceGreetingId INTEGER
);

CREATE TABLE DeviceErrorMessages (
    DeviceErrorMessageId COUNTER PRIMARY KEY,
    SerialNumber TEXT(100),
    ErrorMessage MEMO,
    LogStream MEMO,
    CreatedDate DATETIME
);

CREATE TABLE PunchTimeDetails (
    PunchTimeDetailsId COUNTER PRIMARY KEY,
    tktno TEXT(255),
    hhmm DOUBLE,
    tmmm DOUBLE,
    hh_mm DOUBLE,
    flag TEXT(255),
    [date] DATETIME,
    sno DOUBLE,
    INOUT TEXT(255)
);

CREATE TABLE EmployeesBio (
    EmployeeBioId COUNTER PRIMARY KEY,
    EmployeeId INTEGER,
    BioType TEXT(50),
    BioVersion TEXT(50),
    BioId INTEGER,
    Bio MEMO
);

CREATE TABLE WorkCodes (
    WorkCode TEXT(50) PRIMARY KEY,
    WorKCodeName TEXT(255),
    Description MEMO
);

INSERT INTO WorkCodes (WorkCode, WorKCodeName, Description) VALUES ('0', '0', '');

CREATE TABLE CanteenItems (
    CanteenItemId COUNTER PRIMARY KEY,
    CanteenItemName TEXT(255),
    CanteenItemCode TEXT(255),
    CanteenItemSName TEXT(255),
    EmployeeContribution TEXT(255),
    EmployerContribution TEXT(255)
);

INSERT INTO CanteenItems (CanteenItemName, CanteenItemCode, CanteenItemSName, EmployeeContribution, EmployerContribution) VALUES ('Breakfast', '1', 'BF', '0', '0');
INSERT INTO CanteenItems (CanteenItemName, CanteenItemCode, CanteenItemSName, EmployeeContribution, EmployerContribution) VALUES ('Lunch', '2', 'LN', '0', '0');
INSERT INTO CanteenItems (CanteenItemName, CanteenItemCode, CanteenItemSName, EmployeeContribution, EmployerContribution) VALUES ('Snacks', '3', 'SN', '0', '0');
INSERT INTO CanteenItems (CanteenItemName, CanteenItemCode, CanteenItemSName, EmployeeContribution, EmployerContribution) VALUES ('Dinner', '4', 'DN', '0', '0');

CREATE TABLE VerificationMode (
    VerifyMethodCode INTEGER PRIMARY KEY,
    VerifyMethodName TEXT(255)
);

CREATE TABLE AttendanceStates (
    AttStateCode INTEGER PRIMARY KEY,
    AttStateName TEXT(255)
);

CREATE TABLE LogRecordFormat (
    LogFormatId COUNTER PRIMARY KEY,
    Status TEXT(255),
    FileName TEXT(255),
    PrefixFileName TEXT(255),
    FileFormat TEXT(255),
    Separator TEXT(255),
    DataField1 TEXT(255),
    DataField2 TEXT(255),
    DataField3 TEXT(255),
    DataField4 TEXT(255),
    DataField5 TEXT(255),
    DataField6 TEXT(255),
    DataField7 TEXT(255),
    DataField8 TEXT(255),
    DataField9 TEXT(255),
    Format1 TEXT(255),
    Format2 TEXT(255),
    Format3 TEXT(255),
    Format4 TEXT(255),
    Format5 TEXT(255),
    Format6 TEXT(255),
    Format7 TEXT(255),
    Format8 TEXT(255),
    Format9 TEXT(255),
    Lbl1 TEXT(255),
    Lbl2 TEXT(255),
    InDir TEXT(255),
    OutDir TEXT(255),
    BreakIn TEXT(255),
    BreakOut TEXT(255),
    SqlStatus TEXT(255),
    MSAccessStatus TEXT(255),
    OracleStatus TEXT(255)
);

INSERT INTO LogRecordFormat (Status, FileName, FileFormat, Separator, DataField1, DataField2, DataField3, DataField4, DataField5, DataField6, DataField7, Format1, Format2, Format3, Format4, Format5, Format6, Format7, Lbl1, Lbl2, InDir, OutDir, BreakIn, BreakOut, SqlStatus, MSAccessStatus, OracleStatus, DataField8, Format8, PrefixFileName) VALUES ('True', 'dd-MM-yyyy', 'dat', 'Tab', 'Employee code', 'Punch DateTime', 'Device Id', 'Direction', 'None', 'None', 'None', '9', 'dd-MMM-yyyy HH:mm:ss', '9', '0', '', '', '', 'lbl_Out_Dir4', 'txt_OutDirSymbol4', '0', '1', '3', '2', 'False', 'False', 'False', '', '', '');

CREATE TABLE FTPRecordFormat (
    LogFormatId COUNTER PRIMARY KEY,
    Status TEXT(255),
    FileName TEXT(255),
    PrefixFileName TEXT(255),
    FileFormat TEXT(255),
    Separator TEXT(255),
    DataField1 TEXT(255),
    DataField2 TEXT(255),
    DataField3 TEXT(255),
    DataField4 TEXT(255),
    DataField5 TEXT(255),
    DataField6 TEXT(255),
    DataField7 TEXT(255),
    DataField8 TEXT(255),
    DataField9 TEXT(255),
    Format1 TEXT(255),
    Format2 TEXT(255),
    Format3 TEXT(255),
    Format4 TEXT(255),
    Format5 TEXT(255),
    Format6 TEXT(255),
    Format7 TEXT(255),
    Format8 TEXT(255),
    Format9 TEXT(255),
    Lbl1 TEXT(255),
    Lbl2 TEXT(255),
    InDir TEXT(255),
    OutDir TEXT(255),
    BreakIn TEXT(255),
    BreakOut TEXT(255),
    SqlStatus TEXT(255),
    MSAccessStatus TEXT(255),
    OracleStatus TEXT(255),
    EnableSettings TEXT(255),
    SettingsType TEXT(255),
    HostName TEXT(255),
    UserName TEXT(255),
    UserPassword TEXT(255),
    Port TEXT(255),
    Directory TEXT(255),
    EnableProxy TEXT(255),
    ProxyAddress TEXT(255),
    ProxyUserName TEXT(255),
    ProxyPassword TEXT(255),
    DailyRunTime TEXT(255),
    LastRunTime TEXT(255),
    FTPReportType TEXT(255),
    C1 TEXT(255),
    C2 TEXT(255),
    C3 TEXT(255),
    C4 TEXT(255)
);

CREATE TABLE ParallelDatabaseDetails (
    IsParallelDatabaseDowload INTEGER,
    DatabaseType TEXT(255),
    Service TEXT(255),
    Port TEXT(255),
    ServerName TEXT(255),
    DatabaseName TEXT(255),
    DatabaseUserName TEXT(255),
    DatabasePassword TEXT(255),
    TableName TEXT(255),
    EmployeeCode TEXT(255),
    EmployeeCodeInDevice TEXT(255),
    LogDate TEXT(255),
    Direction TEXT(255),
    WorkCode TEXT(255),
    IsReservedField1 INTEGER,
    IsReservedField2 INTEGER,
    ReservedField1 TEXT(255),
    ReservedField1Value TEXT(255),
    ReservedField2 TEXT(255),
    ReservedField2Value TEXT(255),
    LogTime TEXT(255),
    LogDateTime TEXT(255),
    LogTimeFormat TEXT(255),
    LogDateTimeFormat TEXT(255),
    LogDateFormat TEXT(255),
    InValue TEXT(255),
    OutValue TEXT(255),
    SerialNumber TEXT(255),
    DeviceShortName TEXT(255),
    VerificationMode TEXT(255),
    AttPhoto TEXT(255),
    DownloadDate TEXT(255),
    DownloadDateFormat TEXT(255),
    DeviceId TEXT(255),
    LogDateTime2 TEXT(255),
    LogDateTime2Format TEXT(255),
    LogDate2 TEXT(255),
    LogDate2Format TEXT(255),
    LogTime2 TEXT(255),
    LogTime2Format TEXT(255)
);

INSERT INTO ParallelDatabaseDetails (DatabaseName, DatabasePassword, DatabaseType, DatabaseUserName, Direction, EmployeeCode, IsReservedField1, IsReservedField2, LogDate, Port, ReservedField1, ReservedField1Value, ReservedField2, ReservedField2Value, Service, ServerName, TableName, WorkCode, IsParallelDatabaseDowload, LogTime, LogDateTime, LogTimeFormat, LogDateTimeFormat, LogDateFormat, InValue, OutValue) VALUES ('TimeTrack', '', 'MS SQL Server', '', 'Direction', 'EmployeeCode', 0, 0, 'LogDate', '', '', '', '', '', '', 'localhost', 'AttendanceLogs', 'WorkCode', 0, 'LogTime', 'LogDateTime', 'yyyy-MM-dd HH:mm:ss', 'yyyy-MM-dd HH:mm:ss', 'yyyy-MM-dd HH:mm:ss', 'in', 'out');

CREATE TABLE ParallelAttLogExportDetails (
    IsParallelDatabaseDowload INTEGER,
    DatabaseType TEXT(255),
    Service TEXT(255),
    Port TEXT(255),
    ServerName TEXT(255),
    DatabaseName TEXT(255),
    DatabaseUserName TEXT(255),
    DatabasePassword TEXT(255),
    TableName TEXT(255),
    DBPath TEXT(255),
    AttendanceDate TEXT(255),
    AttendanceDateFormat TEXT(255),
    EmployeeCode TEXT(255),
    Company TEXT(255),
    Category TEXT(255),
    Department TEXT(255),
    Designation TEXT(255),
    EmployementType TEXT(255),
    InDate TEXT(255),
    InDateFormat TEXT(255),
    InTime TEXT(255),
    InTimeFormat TEXT(255),
    InDevice TEXT(255),
    InLocation TEXT(255),
    OutDate TEXT(255),
    OutDateFormat TEXT(255),
    OutTime TEXT(255),
    OutTimeFormat TEXT(255),
    OutDevice TEXT(255),
    OutLocation TEXT(255),
    Status TEXT(255),
    StatusCode TEXT(255),
    Duration TEXT(255),
    LateBy TEXT(255),
    EarlyBy TEXT(255),
    OverTime TEXT(255),
    IsOnLeave TEXT(255),
    LeaveType TEXT(255),
    IsOnOD TEXT(255),
    ODDuration TEXT(255),
    PunchRecords TEXT(255),
    ShiftName TEXT(255),
    IsReservedField1 INTEGER,
    IsReservedField2 INTEGER,
    IsReservedField3 INTEGER,
    ReservedField1 TEXT(255),
    ReservedField1Value TEXT(255),
    ReservedField2 TEXT(255),
    ReservedField2Value TEXT(255),
    ReservedField3 TEXT(255),
    ReservedField3Value TEXT(255)
);

INSERT INTO ParallelAttLogExportDetails (IsParallelDatabaseDowload, DatabaseType, Service, Port, ServerName, DatabaseName, DatabaseUserName, DatabasePassword, TableName, DBPath, AttendanceDate, AttendanceDateFormat, EmployeeCode, Company, Category, Department, Designation, EmployementType, InDate, InDateFormat, InTime, InTimeFormat, InDevice, InLocation, OutDate, OutDateFormat, OutTime, OutTimeFormat, OutDevice, OutLocation, Status, StatusCode, Duration, LateBy, EarlyBy, OverTime, IsOnLeave, LeaveType, IsOnOD, ODDuration, PunchRecords, ShiftName, IsReservedField1, IsReservedField2, IsReservedField3, ReservedField1, ReservedField1Value, ReservedField2, ReservedField2Value, ReservedField3, ReservedField3Value) VALUES (0, 'Oracle', 'XE', '1521', 'Localhost', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', ' ', 0, 0, 0, ' ', ' ', ' ', ' ', ' ', ' ');

-- End of area: devices, punches, parallel export

-- Area: device commands and web API

CREATE TABLE TransactionsDump (
    DeviceTransactionId COUNTER PRIMARY KEY,
    DeviceTransactionName TEXT(255),
    DeviceTransactionData MEMO,
    CreatedDate DATETIME
);

CREATE TABLE UsersDump (
    DeviceUserId COUNTER PRIMARY KEY,
    DeviceUserName TEXT(255),
    DeviceUserData MEMO,
    CreatedDate DATETIME
);

-- End of area: device commands and web API

-- Area: attendance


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
    ApprovedBy TEXT(50),
    LastModifiedBy TEXT(50)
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

-- End of area: attendance

-- Area: reports and other database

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

CREATE TABLE Visitors (
    VisitorId COUNTER PRIMARY KEY,
    VisitorName TEXT(255),
    VisitorCompany TEXT(255),
    IsRegularVisitor YESNO,
    IsVIPVisitor YESNO,
    VisitorDesignation TEXT(255),
    VisitorLocation TEXT(255),
    VisitorAddress MEMO,
    VisitorPhoneNo TEXT(255),
    VisitorMobileNo TEXT(255),
    VisitorEMail TEXT(255),
    VisitorType TEXT(255),
    VisitorRemarks MEMO,
    RecordStatus INTEGER
);

CREATE TABLE VisitorLogs (
    VisitorLogId COUNTER PRIMARY KEY,
    VisitorId INTEGER,
    EmployeeId INTEGER,
    Purpose TEXT(255),
    VisitorIntime DATETIME,
    VisitorOutTime DATETIME,
    GateNo TEXT(255),
    IsAlone YESNO,
    VehicleType TEXT(255),
    VechileRegNo TEXT(255),
    VisitorLogRemarks MEMO,
    VisitorStatus TEXT(255),
    IdCard TEXT(255),
    NoofPeople TEXT(255),
    BadgeValidity TEXT(255),
    MaterialCarried MEMO,
    AccessCardId INTEGER
);

CREATE TABLE VisitorFingerPrints (
    VisitorFingerPrintId COUNTER PRIMARY KEY,
    VisitorId INTEGER,
    FPTemplate1 MEMO,
    FPTemplate2 MEMO
);

-- End of area: reports and other database

-- Area: mail, SMS, device status
CREATE TABLE MailDetails (
    MaildetailsId COUNTER PRIMARY KEY,
    email TEXT(255),
    SMTPHost TEXT(255),
    Port TEXT(255),
    EnableSSL YESNO,
    SMTPUserName TEXT(255),
    SMTPPassword TEXT(255)
);

INSERT INTO MailDetails (email, SMTPHost, Port, EnableSSL, SMTPUserName, SMTPPassword) VALUES ('a@a.com', 'SMTPHost', '0', 0, 'SMTPUserName', 'SMTPPassword');

CREATE TABLE SMSSettings (
    SMSDetailsId COUNTER PRIMARY KEY,
    IsEnableSMS YESNO,
    SMSUrl MEMO,
    SMSTextFormat MEMO,
    NewPunchTimeDifference INTEGER,
    IsSMSForSinglePunch YESNO,
    IsAbsentSMS YESNO,
    AbsentTextFormat MEMO,
    AbsentBeginTime TEXT(50),
    AbsentEndTime TEXT(50),
    LastRunTime TEXT(50),
    C1 TEXT(255),
    C2 TEXT(255),
    C3 TEXT(255),
    C4 TEXT(255),
    C5 TEXT(255),
    C6 TEXT(255),
    C7 TEXT(255)
);

-- End of area: mail, SMS, device status

-- Area: access control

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

CREATE TABLE ControllerHolidays (
    HolidayId COUNTER PRIMARY KEY,
    HolidayName TEXT(255),
    HolidayTypeId INTEGER,
    HolidayType TEXT(255),
    HolidayDate DATETIME,
    IsAnnualCycle YESNO,
    RecordStatus INTEGER
);

CREATE TABLE ControllerCommands (
    ControllerCommandId COUNTER PRIMARY KEY,
    ControllerId INTEGER,
    CommandContent MEMO,
    CreatedDate DATETIME,
    ExecutionDate DATETIME,
    Status INTEGER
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

-- End of area: access control

-- Area: payroll

CREATE TABLE SalaryStructures (
    SalaryStructureId COUNTER PRIMARY KEY,
    EmployeeId INTEGER,
    EffectiveDate DATETIME,
    Basic DOUBLE,
    HRA DOUBLE,
    DA DOUBLE,
    Conveyance DOUBLE,
    TDSApplicable YESNO,
    TDS DOUBLE,
    ESICApplicable YESNO,
    ESIC DOUBLE,
    ESICEmployerContribution DOUBLE,
    PFApplicable YESNO,
    PF DOUBLE,
    PFEmployerContribution DOUBLE,
    PTApplicable YESNO,
    PT DOUBLE,
    OTApplicable YESNO,
    OTPerHour DOUBLE,
    LOPApplicable YESNO,
    LOP DOUBLE,
    IsLOPFixed YESNO,
    IsPFFloating YESNO,
    IsESICFloating YESNO,
    IsPTFloating YESNO,
    BankName TEXT(255)
);

CREATE TABLE SalaryStructureEarnings (
    SalaryStructureEarningId COUNTER PRIMARY KEY,
    SalaryStructureId INTEGER,
    EarningType TEXT(255),
    Amount DOUBLE,
    Remarks TEXT(255),
    IsTaxable YESNO
);

CREATE TABLE SalaryStructureDeductions (
    SalaryStructureDeductionId COUNTER PRIMARY KEY,
    SalaryStructureId INTEGER,
    DeductionType TEXT(255),
    Amount DOUBLE,
    Remarks TEXT(255),
    IsTaxable YESNO
);

CREATE TABLE PayrollFormulas (
    PayrollFormulaId COUNTER PRIMARY KEY,
    FormulaName TEXT(255),
    FormulaValue MEMO
);

CREATE TABLE PayslipRecords (
    PaySlipRecordId COUNTER PRIMARY KEY,
    EmployeeId INTEGER,
    IsFreezed YESNO,
    PaySlipDate DATETIME,
    Basic DOUBLE,
    HRA DOUBLE,
    DA DOUBLE,
    Conveyance DOUBLE,
    TDS DOUBLE,
    PF DOUBLE,
    ESIC DOUBLE,
    PT DOUBLE,
    OTHours TEXT(50),
    OTPerHour DOUBLE,
    TotalOT DOUBLE,
    AbsentDays DOUBLE,
    LWOPDays DOUBLE,
    LOPPerDay DOUBLE,
    TotalLOP DOUBLE,
    PFEmployerContribution DOUBLE,
    ESICEmployerContribution DOUBLE
);

CREATE TABLE PayslipEarnings (
    PaySlipEarningId COUNTER PRIMARY KEY,
    PaySlipRecordId INTEGER,
    EarningType TEXT(255),
    Amount DOUBLE,
    Remarks TEXT(255),
    IsTaxable YESNO
);

CREATE TABLE PayslipDeductions (
    PaySlipDeductionId COUNTER PRIMARY KEY,
    PaySlipRecordId INTEGER,
    DeductionType TEXT(255),
    Amount DOUBLE,
    Remarks TEXT(255),
    IsTaxable YESNO
);

CREATE TABLE LoanDetails (
    LoanId COUNTER PRIMARY KEY,
    EmployeeId INTEGER,
    LoanDate DATETIME,
    LoanType TEXT(255),
    LoanAmount DOUBLE,
    InterestRate DOUBLE,
    TotalAmount DOUBLE,
    Remarks TEXT(255),
    IsSalaryAdvance YESNO
);

CREATE TABLE LoanRepayments (
    LoanRepaymentId COUNTER PRIMARY KEY,
    LoanId INTEGER,
    RepaymentMonth INTEGER,
    RepaymentYear INTEGER,
    TotalAmount DOUBLE,
    IsAutoDeduct YESNO,
    Remarks TEXT(255)
);

CREATE TABLE Reimbursements (
    ReimbursementId COUNTER PRIMARY KEY,
    EmployeeId INTEGER,
    ReimbursementDate DATETIME,
    ReimbursementReason TEXT(255),
    ReimbursementAmount DOUBLE,
    IsApproved YESNO,
    Remarks TEXT(255)
);


-- End of area: payroll

