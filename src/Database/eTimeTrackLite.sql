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
CREATE TABLE MasterSettings (
    MasterSettingsId COUNTER PRIMARY KEY,
    Version TEXT(50) DEFAULT 'eTimeTrackLite 12.6',
    IsAlphaNumericEmployeeCode YESNO DEFAULT 0,
    IsAutoClearLogs YESNO DEFAULT 0,
    IsDeviceCodeSame YESNO DEFAULT 0,
    IsFixedShift YESNO DEFAULT 0,
    ShiftBeginTime TEXT(50) DEFAULT '09:00',
    ShiftEndTime TEXT(50) DEFAULT '18:00',
    ExtraHourShiftExpires INTEGER DEFAULT 0,
    AttendanceYearStartDate INTEGER DEFAULT 1,
    AttendanceYearStartMonth INTEGER DEFAULT 1,
    PunchBeginDuration INTEGER DEFAULT 0,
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
    MinDiffBetweenTwoPunch INTEGER DEFAULT 0,
    IsAutoBackUp YESNO DEFAULT 0,
    BackUpdays INTEGER DEFAULT 0,
    AutoBackuppath TEXT(255) DEFAULT '',
    IsAutoShift YESNO DEFAULT 0,
    EmployeePhotoPath TEXT(255) DEFAULT '',
    VisitorPhotoPath TEXT(255) DEFAULT '',
    VisitorFingerPrintPath TEXT(255) DEFAULT '',
    VehiclePhotoPath TEXT(255) DEFAULT '',
    LastBackUpDate DATETIME,
    LiecenceKey MEMO,
    C1 TEXT(255),
    C2 TEXT(255),
    C3 TEXT(255),
    C4 TEXT(255),
    C5 TEXT(255),
    C15 TEXT(255) DEFAULT ''
);

CREATE TABLE Employees (
    EmployeeId COUNTER PRIMARY KEY,
    EmployeeCode TEXT(50),
    CompanyId INTEGER,
    RecordStatus INTEGER DEFAULT 1
);

CREATE TABLE Devices (
    DeviceId COUNTER PRIMARY KEY
);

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

CREATE TABLE Employees (
    EmployeeId COUNTER PRIMARY KEY,
    EmployeeCode TEXT(50),
    EmployeeName TEXT(255),
    EmployeeCodeInDevice TEXT(50),
    ContactNo TEXT(50),
    Status TEXT(50),
    RecordStatus INTEGER DEFAULT 1
);

CREATE TABLE AttendanceLogs (
    AttendanceLogId COUNTER PRIMARY KEY,
    AttendanceDate DATETIME,
    EmployeeId INTEGER,
    Absent DOUBLE
);

CREATE TABLE Devices (
    DeviceId COUNTER PRIMARY KEY,
    DeviceSName TEXT(255),
    SerialNumber TEXT(255),
    DeviceDirection TEXT(50),
    LastLogDownloadDate DATETIME
);

CREATE TABLE DeviceLogs (
    DeviceLogId COUNTER PRIMARY KEY,
    DeviceId INTEGER,
    UserId TEXT(50),
    LogDate DATETIME
);

-- End of area: mail, SMS, device status (issue 14)

-- Area: access control (issue 15)

-- End of area: access control (issue 15)

-- Area: payroll (issue 16)

-- End of area: payroll (issue 16)

