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

-- End of area: access control (issue 15)

-- Area: payroll (issue 16)

-- End of area: payroll (issue 16)

