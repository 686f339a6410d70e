' Upgrades the database schema and data from the stored 5.5 version to 5.6 in one shared routine.
' It reads the version from MasterSettings and does nothing unless that value equals the exact 5.5
' string. It then runs DDL chosen by DBTypeCode, which adds a DownLoadType column to Devices and
' creates sixteen access-control tables. After that, the same inserts and updates run for every
' case. All statements go through one reused OleDbCommand handed to MyTableFill and
' MyExecuteNonQuery, and the version row is rewritten last, so a finished upgrade is not repeated.
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.Configuration
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports System.Data
Imports System.Web.Mail
Namespace Manage
Partial Public Class UserManagement
    Inherits DatabaseConnection
#Region "Function for Configuration"

    ''' <summary>
    ''' Takes no input and returns nothing; all of its effect is on the database. The version row
    ''' gates the work and moves to the 5.6 string only at the end, so calling this again on an
    ''' upgraded database finds a version that does not match and skips every statement. Because the
    ''' method is Shared, setupDB, DBTypeCode and the My helpers it uses are all reached without an
    ''' instance.
    ''' </summary>
    Public Shared Sub UPdateVersion55to56()
        ' Called before any command is built or executed; the version lookup and every statement
        ' after it come after this call.
        setupDB()

        ' Keeps its initial value when MasterSettings has no rows, which cannot match the 5.5
        ' string, so an empty settings table skips the upgrade.
        Dim version As String = ""

        ' One command object serves every statement. Each step overwrites CommandText, so each
        ' MyExecuteNonQuery runs only the text set just before it. All SQL here is literal, with
        ' no parameters.
        Dim cmd As New OleDbCommand
        cmd.CommandText = "select Version from MasterSettings"
        Dim dt As New DataTable
        ' MyTableFill puts the query result into dt. Only the first row is read below, so extra
        ' MasterSettings rows would not affect the decision.
        MyTableFill(cmd, dt)
        If dt.Rows.Count > 0 Then
            ' The field is converted implicitly to String here and compared as text against the
            ' 5.5 string below.
            version = dt.Rows(0)("Version")
        End If
        ' Needs an exact match. Any other stored value, including a database already at 5.6,
        ' leaves everything untouched, and every statement up to the version update runs only
        ' inside this check.
        If version = "eTimeTrackLite 5.5" Then
            ' Chooses the DDL dialect. The three branches create the same sixteen tables with the
            ' same column names but with different type syntax and key generation. A DBTypeCode
            ' outside the three values runs no DDL, yet the inserts and updates after End Select
            ' still execute.
            Select Case DBTypeCode
                ' This branch uses Oracle syntax: NUMBER(10,0) columns, NOT NULL ENABLE, and a
                ' trigger per table that fills the key, because these tables get no identity
                ' column.
                Case "123"
                    ' Oracle's ADD takes a column list in parentheses. Existing rows get null in
                    ' the new column until the Devices update after End Select sets it.
                    cmd.CommandText = "ALTER TABLE Devices ADD ( DOWNLOADTYPE  NUMBER(10,0) )"
                    MyExecuteNonQuery(cmd)

                    ' Each table in this branch follows the same three steps: create the table
                    ' with a named primary-key constraint, create a trigger that fills the key,
                    ' then enable that trigger. A new table needs all three, or inserts that omit
                    ' the key break the NOT NULL rule.
                    cmd.CommandText = "CREATE  TABLE  ACCESSGROUPDOORS  (  ACCESSGROUPDOORID NUMBER(10,0) NOT NULL ENABLE, ACCESSGROUPID  NUMBER(10,0), DOORID  NUMBER(10,0), CONTROLLERID  NUMBER(10,0) , RECORDSTATUS  NUMBER(10,0) , CONSTRAINT ACCESSGROUPDOOR_PK PRIMARY KEY (ACCESSGROUPDOORID))"
                    MyExecuteNonQuery(cmd)
                    ' The doubled quotes become plain double quotes in the SQL, which makes quoted
                    ' identifiers that Oracle matches by case; the names are upper case, so they
                    ' match the unquoted table created above. The trigger fires only when an
                    ' insert leaves the key null, and it assigns NVL(MAX(key),0)+1. For example,
                    ' an empty table gives 0+1 = 1, and a table whose highest key is 7 gives 8.
                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_ACCESSGROUPDOORS"" BEFORE insert on ""ACCESSGROUPDOORS"" for each row  WHEN (new.ACCESSGROUPDOORID IS NULL) begin SELECT (SELECT NVL(MAX(ACCESSGROUPDOORID),0)+1  FROM ACCESSGROUPDOORS) INTO :new.ACCESSGROUPDOORID FROM   dual; end;"
                    MyExecuteNonQuery(cmd)
                    ' Enables the trigger just created, so key generation is active before any row
                    ' is inserted into this table.
                    cmd.CommandText = "ALTER TRIGGER  ""TGR_ACCESSGROUPDOORS"" ENABLE"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE  TABLE  ACCESSGROUPMEMBERS (  ACCESSGROUPMEMBERID  NUMBER(10,0) NOT NULL ENABLE, ACCESSGROUPID  NUMBER(10,0), EMPLOYEEID NUMBER(10,0) , RECORDSTATUS  NUMBER(10,0) , CONSTRAINT ACCESSGROUPMEMBER_PK PRIMARY KEY ( ACCESSGROUPMEMBERID  ))"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_ACCESSGROUPMEMBERS"" BEFORE insert on ""ACCESSGROUPMEMBERS"" for each row  WHEN (new.ACCESSGROUPMEMBERID IS NULL) begin SELECT (SELECT NVL(MAX(ACCESSGROUPMEMBERID),0)+1  FROM ACCESSGROUPMEMBERS) INTO :new.ACCESSGROUPMEMBERID FROM   dual; end;"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "ALTER TRIGGER  ""TGR_ACCESSGROUPMEMBERS"" ENABLE"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE  TABLE  ACCESSGROUPS (  ACCESSGROUPID  NUMBER(10,0) NOT NULL ENABLE, ACCESSGROUPNAME VARCHAR(255),  TIMEZONEID  NUMBER(10,0) , RECORDSTATUS  NUMBER(10,0) , CONSTRAINT ACCESSGROUP_PK PRIMARY KEY (ACCESSGROUPID))"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_ACCESSGROUPS"" BEFORE insert on ""ACCESSGROUPS"" for each row  WHEN (new.ACCESSGROUPID IS NULL) begin SELECT (SELECT NVL(MAX(ACCESSGROUPID),0)+1  FROM ACCESSGROUPS) INTO :new.ACCESSGROUPID FROM   dual; end;"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "ALTER TRIGGER  ""TGR_ACCESSGROUPS"" ENABLE"
                    MyExecuteNonQuery(cmd)

                    ' PARENTID is a text column, while the key it names is numeric. This is so in
                    ' all three branches, and no constraint ties it to BUILDINGLOCATIONID.
                    cmd.CommandText = "CREATE  TABLE  BUILDINGLOCATIONS (  BUILDINGLOCATIONID  NUMBER(10,0)  NOT NULL ENABLE, BUILDINGLOCATIONNAME  VARCHAR(255) ,  TYPE   VARCHAR(255)  ,  PARENTID VARCHAR(255) ,  DESCRIPTION  VARCHAR(4000) ,RECORDSTATUS  NUMBER(10,0) , CONSTRAINT BUILDINGLOCATION_PK PRIMARY KEY (BUILDINGLOCATIONID))"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_BUILDINGLOCATIONS"" BEFORE insert on ""BUILDINGLOCATIONS"" for each row  WHEN (new.BUILDINGLOCATIONID IS NULL) begin SELECT (SELECT NVL(MAX(BUILDINGLOCATIONID),0)+1  FROM BUILDINGLOCATIONS) INTO :new.BUILDINGLOCATIONID FROM   dual; end;"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "ALTER TRIGGER  ""TGR_BUILDINGLOCATIONS"" ENABLE"
                    MyExecuteNonQuery(cmd)

                    ' ControllerCommands records CREATEDDATE and EXECUTIONDATE and has a numeric
                    ' STATUS column. It is the only table in this branch without a RECORDSTATUS
                    ' column.
                    cmd.CommandText = "CREATE  TABLE  CONTROLLERCOMMANDS (  CONTROLLERCOMMANDID NUMBER(10,0)  NOT NULL ENABLE, CONTROLLERID  NUMBER(10,0),  COMMANDCONTENT VARCHAR(4000)  ,  CREATEDDATE DATE,  EXECUTIONDATE DATE , STATUS NUMBER(10,0) , CONSTRAINT CONTROLLERCOMMAND_PK PRIMARY KEY (CONTROLLERCOMMANDID))"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_CONTROLLERCOMMANDS"" BEFORE insert on ""CONTROLLERCOMMANDS"" for each row  WHEN (new.CONTROLLERCOMMANDID IS NULL) begin SELECT (SELECT NVL(MAX(CONTROLLERCOMMANDID),0)+1  FROM CONTROLLERCOMMANDS) INTO :new.CONTROLLERCOMMANDID FROM   dual; end;"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "ALTER TRIGGER  ""TGR_CONTROLLERCOMMANDS"" ENABLE"
                    MyExecuteNonQuery(cmd)

                    ' VALIDTIMEZONEID and NORMALOPENTIMEZONEID hold TimeZones keys by column name
                    ' only. Like every table created here, no foreign key constraints are
                    ' declared, so the database does not block deleting rows they point to.
                    cmd.CommandText = "CREATE TABLE CONTROLLERDOORS ( CONTROLLERDOORID NUMBER(10,0) NOT NULL ENABLE ,CONTROLLERID NUMBER(10,0), DOORNAME VARCHAR(255),DOORNUMBER NUMBER(10,0),VALIDTIMEZONEID NUMBER(10,0), NORMALOPENTIMEZONEID NUMBER(10,0), LOCKDRIVEDURATION NUMBER(10,0),PUNCHINTERVAL NUMBER(10,0),SENSORTYPE VARCHAR(255),  DOORSTATUSDELAY NUMBER(10,0),CLOSEANDREVERSELOCK  NUMBER(10,0), VERIFYMODE VARCHAR(255) ,DURESSPASSWORD NUMBER(10,0)  , EMERGENCYPASSWORD NUMBER(10,0) ,CURRENTPANEL NUMBER(10,0), ALLPANEL NUMBER(10,0),ISATTENDANCE NUMBER(10,0), RECORDSTATUS NUMBER(10,0) ,CONSTRAINT CONTROLLERDOORS_PK PRIMARY KEY (CONTROLLERDOORID))"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_CONTROLLERDOORS"" BEFORE insert on ""CONTROLLERDOORS"" for each row  WHEN (new.CONTROLLERDOORID IS NULL) begin SELECT (SELECT NVL(MAX(CONTROLLERDOORID),0)+1  FROM CONTROLLERDOORS) INTO :new.CONTROLLERDOORID FROM   dual; end;"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "ALTER TRIGGER  ""TGR_CONTROLLERDOORS"" ENABLE"
                    MyExecuteNonQuery(cmd)

                    ' This table's key is HOLIDAYID, not a name built from the table name, so its
                    ' trigger below is written against that column. Oracle accepts INT as a
                    ' synonym for an integer NUMBER.
                    cmd.CommandText = "CREATE TABLE CONTROLLERHOLIDAYS ( HOLIDAYID NUMBER(10,0) NOT NULL ENABLE ,HOLIDAYNAME VARCHAR(255), HOLIDAYTYPEID INT, HOLIDAYTYPE VARCHAR(255),  HOLIDAYDATE  DATE,   ISANNUALCYCLE NUMBER(10,0), RECORDSTATUS NUMBER(10,0),CONSTRAINT CONTROLLERHOLIDAYS_PK PRIMARY KEY (HOLIDAYID))"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_CONTROLLERHOLIDAYS"" BEFORE insert on ""CONTROLLERHOLIDAYS"" for each row  WHEN (new.HOLIDAYID IS NULL) begin SELECT (SELECT NVL(MAX(HOLIDAYID),0)+1  FROM CONTROLLERHOLIDAYS) INTO :new.HOLIDAYID FROM   dual; end;"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "ALTER TRIGGER  ""TGR_CONTROLLERHOLIDAYS"" ENABLE"
                    MyExecuteNonQuery(cmd)

                    ' EVENTTYPE is VARCHAR(4000), the widest text column in this branch. The other
                    ' branches declare it as nvarchar(4000) and as Memo.
                    cmd.CommandText = "CREATE TABLE CONTROLLERLOGS ( CONTROLLERLOGID  NUMBER(10,0)  NOT NULL ENABLE ,CONTROLLERID  NUMBER(10,0) , DOWNLOADDATE  DATE,  LOGDATE DATE, VERIFYTYPE  VARCHAR(255),  INOUTSTATE  VARCHAR(255),  USERID  VARCHAR(255), EVENTTYPE  VARCHAR(4000),  RECORDSTATUS  NUMBER(10,0)  ,CONSTRAINT CONTROLLERLOGS_PK PRIMARY KEY (CONTROLLERLOGID))"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_CONTROLLERLOGS"" BEFORE insert on ""CONTROLLERLOGS"" for each row  WHEN (new.CONTROLLERLOGID IS NULL) begin SELECT (SELECT NVL(MAX(CONTROLLERLOGID),0)+1  FROM CONTROLLERLOGS) INTO :new.CONTROLLERLOGID FROM   dual; end;"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "ALTER TRIGGER  ""TGR_CONTROLLERLOGS"" ENABLE"
                    MyExecuteNonQuery(cmd)

                    ' The connection details, such as IPADDRESS, PORTNUMBER, BAUDRATE and
                    ' SERIALPORTNUMBER, are all stored as text. The flag columns are NUMBER here,
                    ' while the AUTOINCREMENT branch declares several of them as BIT.
                    cmd.CommandText = "CREATE TABLE CONTROLLERS (CONTROLLERID  NUMBER(10,0)  NOT NULL ENABLE,CONTROLLERNAME  VARCHAR(255), TYPE  VARCHAR(255), DOORCOUNT  VARCHAR(255), BUILDINGLOCATIONID NUMBER(10,0) , ISTCTIP  NUMBER(10,0)  ,IPADDRESS VARCHAR(255),PORTNUMBER  VARCHAR(255), BAUDRATE  VARCHAR(255) , SERIALPORTNUMBER  VARCHAR(255), ANTIPASSBACK  NUMBER(10,0) , INTERLOCK NUMBER(10,0) , AUTOSYNCHRONIZEDEVICETIME  NUMBER(10,0) , SWITCHTWODOORWAY NUMBER(10,0) ,LASTLOGDOWNLOADDATE  DATE,  RECORDSTATUS NUMBER(10,0)  ,CONSTRAINT CONTROLLERS_PK PRIMARY KEY (CONTROLLERID))"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_CONTROLLERS"" BEFORE insert on ""CONTROLLERS"" for each row  WHEN (new.CONTROLLERID IS NULL) begin SELECT (SELECT NVL(MAX(CONTROLLERID),0)+1  FROM CONTROLLERS) INTO :new.CONTROLLERID FROM   dual; end;"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "ALTER TRIGGER  ""TGR_CONTROLLERS"" ENABLE"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE  TABLE  FIRSTCARDMEMBERS (FIRSTCARDMEMBERID NUMBER(10,0)  NOT NULL ENABLE,FIRSTCARDID NUMBER(10,0) , EMPLOYEEID NUMBER(10,0) ,   RECORDSTATUS NUMBER(10,0)  ,CONSTRAINT FIRSTCARDMEMBERS_PK PRIMARY KEY (FIRSTCARDMEMBERID))"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_FIRSTCARDMEMBERS"" BEFORE insert on ""FIRSTCARDMEMBERS"" for each row  WHEN (new.FIRSTCARDMEMBERID IS NULL) begin SELECT (SELECT NVL(MAX(FIRSTCARDMEMBERID),0)+1  FROM FIRSTCARDMEMBERS) INTO :new.FIRSTCARDMEMBERID FROM   dual; end;"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "ALTER TRIGGER  ""TGR_FIRSTCARDMEMBERS"" ENABLE"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE TABLE FIRSTCARDS ( FIRSTCARDID NUMBER(10,0) NOT NULL ENABLE ,FIRSTCARDNAME VARCHAR(255), TIMEZONEID NUMBER(10,0) , DOORID NUMBER(10,0) ,  RECORDSTATUS NUMBER(10,0)  ,CONSTRAINT FIRSTCARDS_PK PRIMARY KEY (FIRSTCARDID))"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_FIRSTCARDS"" BEFORE insert on ""FIRSTCARDS"" for each row  WHEN (new.FIRSTCARDID IS NULL) begin SELECT (SELECT NVL(MAX(FIRSTCARDID),0)+1  FROM FIRSTCARDS) INTO :new.FIRSTCARDID FROM   dual; end;"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "ALTER TRIGGER  ""TGR_FIRSTCARDS"" ENABLE"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE TABLE LINKAGESETTINGS ( LINKAGESETTINGID  NUMBER(10,0) NOT NULL ENABLE ,LINKAGESETTINGNAME VARCHAR(255), CONTROLLERID NUMBER(10,0) ,EVENTTYPE VARCHAR(255),INADDR VARCHAR(255),OUTTYPE VARCHAR(255),  OUTADDR VARCHAR(255), OUTTIME VARCHAR(255), RESERVED VARCHAR(255), RECORDSTATUS NUMBER(10,0)  ,CONSTRAINT LINKAGESETTINGS_PK PRIMARY KEY (LINKAGESETTINGID))"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_LINKAGESETTINGS"" BEFORE insert on ""LINKAGESETTINGS"" for each row  WHEN (new.LINKAGESETTINGID IS NULL) begin SELECT (SELECT NVL(MAX(LINKAGESETTINGID),0)+1  FROM LINKAGESETTINGS) INTO :new.LINKAGESETTINGID FROM   dual; end;"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "ALTER TRIGGER  ""TGR_LINKAGESETTINGS"" ENABLE"
                    MyExecuteNonQuery(cmd)

                    ' GROUP1 to GROUP5 allow five group slots per combination. More slots would
                    ' need new columns in all three branches.
                    cmd.CommandText = "CREATE TABLE MULTICARDCOMBINATIONS (MULTICARDCOMBINATIONID NUMBER(10,0) NOT NULL ENABLE,MULTICARDCOMBINATIONNAME VARCHAR(255), CONTROLLERID NUMBER(10,0),DOORID NUMBER(10,0),GROUP1 NUMBER(10,0),GROUP2 NUMBER(10,0),  GROUP3 NUMBER(10,0), GROUP4 NUMBER(10,0), GROUP5 NUMBER(10,0), RECORDSTATUS NUMBER(10,0) ,CONSTRAINT MULTICARDCOMBINATIONS_PK PRIMARY KEY (MULTICARDCOMBINATIONID))"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_MULTICARDCOMBINATIONS"" BEFORE insert on ""MULTICARDCOMBINATIONS"" for each row  WHEN (new.MULTICARDCOMBINATIONID IS NULL) begin SELECT (SELECT NVL(MAX(MULTICARDCOMBINATIONID),0)+1  FROM MULTICARDCOMBINATIONS) INTO :new.MULTICARDCOMBINATIONID FROM   dual; end;"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "ALTER TRIGGER  ""TGR_MULTICARDCOMBINATIONS"" ENABLE"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE TABLE MULTIGROUPMEMBERS (MULTIGROUPMEMBERID NUMBER(10,0) NOT NULL ENABLE,MULTIGROUPID NUMBER(10,0), EMPLOYEEID NUMBER(10,0), RECORDSTATUS NUMBER(10,0) ,CONSTRAINT  MULTIGROUPMEMBERS_PK PRIMARY KEY (MULTIGROUPMEMBERID))"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_MULTIGROUPMEMBERS"" BEFORE insert on ""MULTIGROUPMEMBERS"" for each row  WHEN (new.MULTIGROUPMEMBERID IS NULL) begin SELECT (SELECT NVL(MAX(MULTIGROUPMEMBERID),0)+1  FROM MULTIGROUPMEMBERS) INTO :new.MULTIGROUPMEMBERID FROM   dual; end;"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "ALTER TRIGGER  ""TGR_MULTIGROUPMEMBERS"" ENABLE"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE TABLE MULTIGROUPS (MULTIGROUPID NUMBER(10,0) NOT NULL ENABLE,MULTIGROUPNAME VARCHAR(255), DESCRIPTION   VARCHAR(255),RECORDSTATUS NUMBER(10,0) ,CONSTRAINT MULTIGROUPS_PK PRIMARY KEY (MULTIGROUPID))"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_MULTIGROUPS"" BEFORE insert on ""MULTIGROUPS"" for each row  WHEN (new.MULTIGROUPID IS NULL) begin SELECT (SELECT NVL(MAX(MULTIGROUPID),0)+1  FROM MULTIGROUPS) INTO :new.MULTIGROUPID FROM   dual; end;"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "ALTER TRIGGER  ""TGR_MULTIGROUPS"" ENABLE"
                    MyExecuteNonQuery(cmd)

                    ' Each weekday and each of the three holiday types gets one text column of
                    ' timings. The row inserted after End Select shows the string layout these
                    ' columns hold.
                    cmd.CommandText = "CREATE TABLE TIMEZONES (TIMEZONEID NUMBER(10,0) NOT NULL ENABLE,TIMEZONENAME VARCHAR(255),  DESCRIPTION   VARCHAR(255), SUNDAYTIMING VARCHAR(255), MONDAYTIMING  VARCHAR(255) , TUESDAYTIMING VARCHAR(255),  WEDNESDAYTIMING VARCHAR(255), THURSDAYTIMING VARCHAR(255) ,FRIDAYTIMING VARCHAR(255)  ,SATURDAYTIMING VARCHAR(255),  HOLIDAYTYPE1TIMING  VARCHAR(255), HOLIDAYTYPE2TIMING  VARCHAR(255), HOLIDAYTYPE3TIMING  VARCHAR(255),   RECORDSTATUS NUMBER(10,0) ,CONSTRAINT TIMEZONES_PK PRIMARY KEY (TIMEZONEID))"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_TIMEZONES"" BEFORE insert on ""TIMEZONES"" for each row  WHEN (new.TIMEZONEID IS NULL) begin SELECT (SELECT NVL(MAX(TIMEZONEID),0)+1  FROM TIMEZONES) INTO :new.TIMEZONEID FROM   dual; end;"
                    MyExecuteNonQuery(cmd)
                    ' This trigger must be enabled before the TimeZones insert after End Select,
                    ' which omits TIMEZONEID and relies on the trigger to assign it; on the fresh
                    ' table that value is 1.
                    cmd.CommandText = "ALTER TRIGGER  ""TGR_TIMEZONES"" ENABLE"
                    MyExecuteNonQuery(cmd)
                ' This branch uses SQL Server syntax. Its int identity(1,1) keys make the database
                ' assign 1, 2, 3 and so on, so no triggers are needed, and its text columns are
                ' nvarchar.
                Case "789"
                    ' SQL Server's ALTER TABLE ADD names the column without the COLUMN keyword.
                    cmd.CommandText = "ALTER TABLE Devices ADD  DownLoadType int   "
                    MyExecuteNonQuery(cmd)

                    ' The tables are created in a different order here, with BuildingLocations and
                    ' ControllerCommands last. No table references another through a constraint,
                    ' so the creation order does not matter.
                    cmd.CommandText = "Create TABLE AccessGroupDoors (AccessGroupDoorId Int identity(1,1), AccessGroupId Int, ControllerId Int , DoorId int , RecordStatus int ,CONSTRAINT AccessGroupDoors_PK PRIMARY KEY (AccessGroupDoorId))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE AccessGroupMembers (AccessGroupMemberId Int identity(1,1), AccessGroupId Int, EmployeeId Int , RecordStatus int ,CONSTRAINT AccessGroupMembers_PK PRIMARY KEY (AccessGroupMemberId))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE AccessGroups(  AccessGroupId Int identity(1,1),AccessGroupName nvarchar(255), TimeZoneId Int,  RecordStatus int ,CONSTRAINT AccessGroups_PK PRIMARY KEY (AccessGroupId))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE ControllerDoors ( ControllerDoorId Int identity(1,1),ControllerId Int, DoorName nvarchar(255),DoorNumber Int,ValidTimeZoneId Int, NormalOpenTimeZoneId Int, LockDriveDuration Int,PunchInterval Int,SensorType nvarchar(255),  DoorStatusDelay Int,CloseAndReverseLock  Int, VerifyMode nvarchar(255) ,DuressPassword Int  , EmergencyPassword Int ,CurrentPanel Int, AllPanel Int,IsAttendance Int, RecordStatus int ,CONSTRAINT ControllerDoors_PK PRIMARY KEY (ControllerDoorId))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE ControllerHolidays( HolidayId Int identity(1,1),HolidayName nvarchar(255), HolidayTypeId Int, HolidayType nvarchar(255),  HolidayDate  DateTime,   IsAnnualCycle Int , RecordStatus int ,CONSTRAINT ControllerHolidays_PK PRIMARY KEY ( HolidayId))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE ControllerLogs (ControllerLogId Int identity(1,1),ControllerId int, DownloadDate DateTime,  LogDate DateTime, VerifyType nvarchar(255), InOutState nvarchar(255), UserId nvarchar(255), EventType  nvarchar(4000),  RecordStatus int ,CONSTRAINT ControllerLogs_PK PRIMARY KEY (ControllerLogId))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE Controllers (ControllerId Int identity(1,1),ControllerName nvarchar(255), Type nvarchar(255), DoorCount nvarchar(255), BuildingLocationId Int, IsTCTIP int,IPAddress nvarchar(255),PortNumber nvarchar(255), BaudRate nvarchar(255) , SerialPortNumber nvarchar(255), AntiPassback int,Interlock int, AutoSynchronizeDeviceTime Int,SwitchTwoDoorway int,LastLogDownloadDate DateTime,  RecordStatus int ,CONSTRAINT Controllers_PK PRIMARY KEY (ControllerId))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE FirstCardMembers( FirstCardMemberId Int identity(1,1),FirstCardId int, EmployeeId int,   RecordStatus int ,CONSTRAINT FirstCardMembers_PK PRIMARY KEY (FirstCardMemberId))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE FirstCards( FirstCardId Int identity(1,1),FirstCardName nvarchar(255), TimeZoneId int, DoorId int,  RecordStatus int ,CONSTRAINT FirstCards_PK PRIMARY KEY (FirstCardId))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE LinkageSettings (LinkageSettingId Int identity(1,1),LinkageSettingName nvarchar(255), ControllerId int,EventType nvarchar(255),InAddr nvarchar(255),OutType nvarchar(255),  OutAddr nvarchar(255), OutTime nvarchar(255), Reserved nvarchar(255), RecordStatus int ,CONSTRAINT LinkageSettings_PK PRIMARY KEY (LinkageSettingId))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE MultiCardCombinations (MultiCardCombinationId Int identity(1,1),MultiCardCombinationName nvarchar(255), ControllerId int,DoorId int,Group1 int,Group2 int,  Group3 int, Group4 int, Group5 int, RecordStatus int ,CONSTRAINT MultiCardCombinations_PK PRIMARY KEY (MultiCardCombinationId))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE MultiGroupMembers (MultiGroupMemberId Int identity(1,1),MultigroupId int, EmployeeId int, RecordStatus int ,CONSTRAINT  MultiGroupMembers_PK PRIMARY KEY (MultiGroupMemberId))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE MultiGroups (MultiGroupId Int identity(1,1),MultiGroupName nvarchar(255), Description   nvarchar(255),RecordStatus int ,CONSTRAINT MultiGroups_PK PRIMARY KEY (MultiGroupId))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE TimeZones (TimeZoneId Int identity(1,1),TimeZoneName nvarchar(255),  Description   nvarchar(255), SundayTiming nvarchar(255), MondayTiming  nvarchar(255) , TuesdayTiming nvarchar(255),  WednesdayTiming nvarchar(255), ThursdayTiming nvarchar(255) ,FridayTiming nvarchar(255)  ,SaturdayTiming nvarchar(255),  HolidayType1Timing  nvarchar(255), HolidayType2Timing  nvarchar(255), HolidayType3Timing  nvarchar(255),   RecordStatus int ,CONSTRAINT TimeZones_PK PRIMARY KEY (TimeZoneId))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE BuildingLocations (BuildingLocationId Int identity(1,1),BuildingLocationName  nvarchar(255), Type   nvarchar(255) , ParentId nvarchar(255), Description nvarchar(255), RecordStatus int ,CONSTRAINT BuildingLocations_PK PRIMARY KEY (BuildingLocationId))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE ControllerCommands (ControllerCommandId Int identity(1,1), ControllerId int, CommandContent  nvarchar(4000),  CreatedDate DateTime, ExecutionDate DateTime,Status int ,CONSTRAINT ControllerCommands_PK PRIMARY KEY (ControllerCommandId))"
                    MyExecuteNonQuery(cmd)
                ' This branch uses Access/Jet syntax: AUTOINCREMENT primary keys declared inline
                ' rather than as named constraints, Text(n) and Memo for strings, and BIT for
                ' several flag columns that are integers in the other branches.
                Case "319"
                    ' Jet's ALTER TABLE needs the COLUMN keyword here, unlike the other two
                    ' dialects.
                    cmd.CommandText = "ALTER TABLE Devices ADD Column DownLoadType Number"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE AccessGroupDoors ( AccessGroupDoorId   AUTOINCREMENT Not Null Primary key, AccessGroupId NUMBER,ControllerId NUMBER, DoorId NUMBER ,RecordStatus NUMBER )"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE AccessGroupMembers ( AccessGroupMemberId   AUTOINCREMENT Not Null Primary key, AccessGroupId NUMBER,EmployeeId NUMBER,RecordStatus NUMBER )"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE AccessGroups ( AccessGroupId   AUTOINCREMENT Not Null Primary key,AccessGroupName Text(255), TimeZoneId NUMBER,RecordStatus NUMBER )"
                    MyExecuteNonQuery(cmd)

                    ' CloseAndReverseLock, CurrentPanel, AllPanel and IsAttendance are BIT in this
                    ' dialect, so code that writes them must stay within boolean values here, even
                    ' though the same columns are numeric elsewhere.
                    cmd.CommandText = "Create TABLE ControllerDoors ( ControllerDoorId   AUTOINCREMENT Not Null Primary key,ControllerId NUMBER , DoorName Text(255),DoorNumber NUMBER,ValidTimeZoneId NUMBER,  NormalOpenTimeZoneId  NUMBER, LockDriveDuration NUMBER,  PunchInterval NUMBER,  SensorType Text(255), DoorStatusDelay NUMBER,CloseAndReverseLock  BIT,VerifyMode Text(255), DuressPassword NUMBER, EmergencyPassword NUMBER, CurrentPanel BIT , AllPanel BIT, IsAttendance BIT,  RecordStatus NUMBER )"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE ControllerHolidays ( HolidayId   AUTOINCREMENT Not Null Primary key, HolidayName Text(255), HolidayTypeId NUMBER, HolidayType Text(255),  HolidayDate DateTime,     IsAnnualCycle BIT,RecordStatus NUMBER )"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE ControllerLogs ( ControllerLogId   AUTOINCREMENT Not Null Primary key, ControllerId NUMBER, DownloadDate DateTime, LogDate DateTime, VerifyType Text(255),  InOutState Text(255), UserId Text(255),   EventType Memo,RecordStatus NUMBER )"
                    MyExecuteNonQuery(cmd)

                    ' IsTCTIP, AutoSynchronizeDeviceTime and SwitchTwoDoorway are BIT here, while
                    ' AntiPassback and Interlock stay NUMBER as in the other branches.
                    cmd.CommandText = "Create TABLE Controllers ( ControllerId   AUTOINCREMENT Not Null Primary key, ControllerName Text(255),  Type Text(255), DoorCount Text(255), BuildingLocationId NUMBER,  IsTCTIP BIT, IPAddress Text(255), PortNumber Text(255) , BaudRate Text(255), SerialPortNumber Text(255), AntiPassback NUMBER, Interlock NUMBER, AutoSynchronizeDeviceTime BIT, SwitchTwoDoorway BIT,LastLogDownloadDate DateTime,  RecordStatus NUMBER )"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE FirstCardMembers ( FirstCardMemberId   AUTOINCREMENT Not Null Primary key, FirstCardId NUMBER, EmployeeId NUMBER,  RecordStatus NUMBER )"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE FirstCards ( FirstCardId   AUTOINCREMENT Not Null Primary key, FirstCardName text(255), TimeZoneId NUMBER, DoorId NUMBER, RecordStatus NUMBER )"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE LinkageSettings ( LinkageSettingId   AUTOINCREMENT Not Null Primary key, LinkageSettingName text(255), ControllerId NUMBER, EventType text(255),InAddr text(255),OutType text(255), OutAddr text(255),OutTime text(255), Reserved nvarchar(255),RecordStatus NUMBER )"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE MultiCardCombinations ( MultiCardCombinationId   AUTOINCREMENT Not Null Primary key, MultiCardCombinationName text(255), ControllerId NUMBER, DoorId NUMBER,Group1 NUMBER,Group2 NUMBER, Group3 NUMBER,Group4 NUMBER, Group5 NUMBER,RecordStatus NUMBER )"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE MultiGroupMembers(MultiGroupMemberId   AUTOINCREMENT Not Null Primary key, MultigroupId NUMBER, EmployeeId NUMBER, RecordStatus NUMBER )"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE MultiGroups (MultiGroupId   AUTOINCREMENT Not Null Primary key, MultiGroupName  TEXT(255), Description TEXT(255),RecordStatus NUMBER )"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE TimeZones (TimeZoneId  AUTOINCREMENT Not Null Primary key, TimeZoneName  TEXT(255), Description TEXT(255),SundayTiming TEXT(255), MondayTiming TEXT(255),  TuesdayTiming TEXT(255) ,WednesdayTiming  TEXT(255) , ThursdayTiming  TEXT(255) , FridayTiming TEXT(255) ,  SaturdayTiming  TEXT(255) ,HolidayType1Timing TEXT(255),  HolidayType2Timing  TEXT(255),   HolidayType3Timing TEXT(255),   RecordStatus NUMBER )"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE BuildingLocations (BuildingLocationId   AUTOINCREMENT Not Null Primary key, BuildingLocationName   TEXT(255), Type  TEXT(255), ParentId TEXT(255),  Description TEXT(255),RecordStatus NUMBER )"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Create TABLE ControllerCommands (ControllerCommandId   AUTOINCREMENT Not Null Primary key, ControllerId NUMBER, CommandContent   MEMO, CreatedDate DATETIME, ExecutionDate DATETIME, Status  NUMBER )"
                    MyExecuteNonQuery(cmd)
            End Select


            ' Seeds one row named 'Accessible 24 Hours' in the new TimeZones table, with an empty
            ' Description and RecordStatus 1. The key column is left out, so the trigger, identity
            ' or AUTOINCREMENT of the chosen dialect assigns it, which is 1 on the freshly created
            ' table. Each of the ten timing columns, seven weekdays plus three holiday types, gets
            ' the same string of six values, each padded to nine characters and ended by a
            ' semicolon: 00:00, 23:59, then four more 00:00.
            cmd.CommandText = "Insert into TimeZones(TimeZoneName,Description,SundayTiming,MondayTiming,TuesdayTiming,WednesdayTiming,ThursdayTiming,FridayTiming,SaturdayTiming,HolidayType1Timing,HolidayType2Timing,HolidayType3Timing,RecordStatus)" & _
                " values('Accessible 24 Hours','','    00:00;    23:59;    00:00;    00:00;    00:00;    00:00;','    00:00;    23:59;    00:00;    00:00;    00:00;    00:00;','    00:00;    23:59;    00:00;    00:00;    00:00;    00:00;','    00:00;    23:59;    00:00;    00:00;    00:00;    00:00;','    00:00;    23:59;    00:00;    00:00;    00:00;    00:00;','    00:00;    23:59;    00:00;    00:00;    00:00;    00:00;','    00:00;    23:59;    00:00;    00:00;    00:00;    00:00;','    00:00;    23:59;    00:00;    00:00;    00:00;    00:00;','    00:00;    23:59;    00:00;    00:00;    00:00;    00:00;','    00:00;    23:59;    00:00;    00:00;    00:00;    00:00;',1)"
            MyExecuteNonQuery(cmd)

            ' Has no Where clause, so every existing device gets DownLoadType 1 in place of the
            ' null left by the ALTER TABLE above.
            cmd.CommandText = "Update Devices Set DownLoadType = 1 "
            MyExecuteNonQuery(cmd)

            ' Each of these updates touches only rows where the column is null, so values already
            ' set are kept. Here ShiftGroupId defaults to 0, and in the next update HolidayGroup
            ' defaults to -1.
            cmd.CommandText = "Update Employees Set ShiftGroupId = 0 Where ShiftGroupId Is Null"
            MyExecuteNonQuery(cmd)

            cmd.CommandText = "Update Employees Set HolidayGroup = -1 Where HolidayGroup Is Null"
            MyExecuteNonQuery(cmd)

            ' The same null-only pattern fills the text columns Grade and Team with an empty
            ' string literal.
            cmd.CommandText = "Update Employees Set Grade = '' Where Grade Is Null"
            MyExecuteNonQuery(cmd)

            cmd.CommandText = "Update Employees Set Team = '' Where Team Is Null"
            MyExecuteNonQuery(cmd)

            ' The second begin and end times in SpecialEntries, and HolidayGroups in Holidays, get
            ' the same empty-string default. None of these updates use the tables created above,
            ' so they run the same after every branch.
            cmd.CommandText = "Update SpecialEntries Set BeginTime2 = '' Where BeginTime2 Is Null"
            MyExecuteNonQuery(cmd)

            cmd.CommandText = "Update SpecialEntries Set EndTime2 = '' Where EndTime2 Is Null"
            MyExecuteNonQuery(cmd)

            cmd.CommandText = "Update Holidays Set HolidayGroups = '' Where HolidayGroups Is Null"
            MyExecuteNonQuery(cmd)
            ' Runs last, after every schema and data statement has been issued, so the version
            ' moves to 5.6 only once all of them have run; a later call then skips the whole
            ' block. With no Where clause, every MasterSettings row is updated.
            cmd.CommandText = "Update MasterSettings set Version='eTimeTrackLite 5.6'"
            MyExecuteNonQuery(cmd)

        End If

        ' Releases the DataTable used for the version lookup. This step runs whether or not the
        ' upgrade block ran.
        dt.Dispose()
        dt = Nothing
    End Sub
#End Region

End Class
End Namespace
