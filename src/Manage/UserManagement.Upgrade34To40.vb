' Upgrades the database schema one release at a time, from the 3.4 version string kept in
' MasterSettings up to 4.0, through six shared methods built on the same pattern. Each method
' calls setupDB and reads the Version column. It then acts only when that column equals the exact
' string for its starting release; otherwise it just disposes its table. Inside, a Select Case on
' DBTypeCode picks DDL written in one of three SQL dialects: VARCHAR2 columns with insert
' triggers, identity columns, or AUTOINCREMENT and memo columns. Statements shared by all dialects
' then fill the new columns and rows, and the last statement writes the next version string. Each
' method only recognises the string the previous one writes, so callers must run them in ascending
' order: a database at 3.6 needs 36to37, 37to38, 38to39 and 39to40, in that sequence, to reach
' 4.0.
Imports System
Imports System.Data
Imports System.Data.OleDb

Namespace Manage
Partial Public Class UserManagement
Inherits DatabaseConnection

    ''' <summary>
    ''' Moves 3.4 to 3.5 by adding a fingerprint template column, FPtemplate, to VisitorLogs; the
    ''' 4.0 step later drops and recreates VisitorLogs without it, so the column only exists from
    ''' 3.5 through 3.9.
    ''' </summary>
    Public Shared Sub UPdateVersion34to35()

        setupDB()

        Dim dt As DataTable
        Dim cmd As OleDb.OleDbCommand
        ' Starts empty so that a MasterSettings table with no rows leaves the version comparison
        ' false, and the method then makes no change at all.
        Dim strcurrentversion As String = ""

        ' One command object is reused for every statement in the method; only CommandText changes
        ' between executions.
        cmd = New OleDb.OleDbCommand

        cmd.CommandText = "select Version from MasterSettings"
        dt = New System.Data.DataTable
        MyTableFill(cmd, dt)
        ' Only the first row of MasterSettings is read, so the version is treated as one setting
        ' for the whole database.
        If dt.Rows.Count > 0 Then
            strcurrentversion = dt.Rows(0)("Version")
        End If

        ' Any other version, including later ones, makes the method skip every change, so calling
        ' it again after the version has moved on does nothing.
        If strcurrentversion = "eTimeTrackLite 3.4" Then

            ' DBTypeCode only chooses the column syntax; a code other than the three listed skips
            ' the ALTER but still reaches the shared updates after End Select.
            Select Case DBTypeCode

                Case "123"
                    cmd.CommandText = "ALTER TABLE VisitorLogs ADD  FPtemplate varchar2(4000)"
                    MyExecuteNonQuery(cmd)
                Case "789"
                    cmd.CommandText = "ALTER TABLE VisitorLogs ADD  FPtemplate nvarchar(4000)"
                    MyExecuteNonQuery(cmd)
                Case "319"
                    ' This branch uses the ADD Column form and a memo type, which takes no length,
                    ' where the other two declare 4000 characters.
                    cmd.CommandText = "ALTER TABLE VisitorLogs ADD Column FPtemplate memo"
                    MyExecuteNonQuery(cmd)
            End Select

            ' Fills the new column with empty strings so existing visitor log rows do not hold
            ' null templates.
            cmd.CommandText = "Update VisitorLogs set FPtemplate = ''"
            MyExecuteNonQuery(cmd)

            ' The version is written only after the schema statements, so a run that stops before
            ' this line leaves the old version in place.
            cmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 3.5'"
            MyExecuteNonQuery(cmd)
        End If
        ' dt is disposed on both paths, whether or not the version matched.
        dt.Dispose()
        dt = Nothing

        UnloadDB(False)

    End Sub

    ''' <summary>
    ''' Moves 3.5 to 3.6 by creating a MailDetails table for SMTP settings and seeding it with one
    ''' placeholder row. It also adds a TransactionStamp column to Devices.
    ''' </summary>
    Public Shared Sub UPdateVersion35to36()

        setupDB()

        Dim dt As DataTable
        Dim cmd As OleDb.OleDbCommand
        Dim strcurrentversion As String = ""

        cmd = New OleDb.OleDbCommand

        cmd.CommandText = "select Version from MasterSettings"
        dt = New System.Data.DataTable
        MyTableFill(cmd, dt)
        If dt.Rows.Count > 0 Then
            strcurrentversion = dt.Rows(0)("Version")
        End If

        If strcurrentversion = "eTimeTrackLite 3.5" Then

            Select Case DBTypeCode

                Case "123"
                    ' In this dialect the key is a plain NUMBER(10,0) with no automatic numbering,
                    ' so the trigger created next supplies it; this table also gets a DATAFIELD1
                    ' column that the other two branches do not create.
                    cmd.CommandText = "CREATE TABLE MAILDETAILS ( MAILDETAILSID   NUMBER(10,0) NOT NULL ENABLE, EMAIL VARCHAR2(255), SMTPHOST VARCHAR2(255), PORT  VARCHAR2(255), ENABLESSL NUMBER(10,0), DATAFIELD1 VARCHAR2(255) ,SMTPUSERNAME VARCHAR2(255),SMTPPASSWORD VARCHAR2(255),CONSTRAINT MAILDETAIL_PK PRIMARY KEY (MAILDETAILSID))"
                    MyExecuteNonQuery(cmd)

                    ' Fires only when an insert leaves MAILDETAILSID null and sets it to the
                    ' current maximum plus one, with NVL turning an empty table's null maximum
                    ' into 0: the first row on an empty table gets 1, and with ids 1 and 3 present
                    ' the next row gets 4.
                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_MAILDETAILS"" BEFORE insert on ""MAILDETAILS"" for each row WHEN (new.MAILDETAILSID IS NULL) begin SELECT (SELECT NVL(MAX(MAILDETAILSID),0)+1  FROM MAILDETAILS) INTO :new.MAILDETAILSID FROM   dual; end;"
                    MyExecuteNonQuery(cmd)

                    ' The default '0' covers devices added later; existing rows are set explicitly
                    ' by the shared update below.
                    cmd.CommandText = "ALTER TABLE Devices ADD  TransactionStamp varchar2(50) default '0' "
                    MyExecuteNonQuery(cmd)
                Case "789"

                    ' identity(1,1) numbers rows from 1 in steps of 1, which lets the seeding
                    ' insert below leave MaildetailsId out.
                    cmd.CommandText = "CREATE TABLE MailDetails ( MaildetailsId  Int identity(1,1), email nvarchar(255), SMTPHost nvarchar(255), Port  nvarchar(255), EnableSSL Int, SMTPUserName nvarchar(255) ,SMTPPassword nvarchar(255))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE Devices ADD  TransactionStamp nvarchar(50) default '0'"
                    MyExecuteNonQuery(cmd)

                Case "319"

                    cmd.CommandText = "CREATE TABLE MailDetails ( MaildetailsId   AUTOINCREMENT Not Null Primary key, email Text (255), SMTPHost Text (255), Port  Text (255), EnableSSL BIT, SMTPUserName Text (255) ,SMTPPassword Text  (255))"
                    MyExecuteNonQuery(cmd)

                    ' No default is declared in this branch, so existing devices hold null here
                    ' until the shared update sets them.
                    cmd.CommandText = "ALTER TABLE Devices ADD Column TransactionStamp text(50) "
                    MyExecuteNonQuery(cmd)
            End Select

            ' Brings every existing device to '0', the same value the other two branches declare
            ' as the column default.
            cmd.CommandText = "Update Devices set TransactionStamp = '0' "
            MyExecuteNonQuery(cmd)

            ' Seeds exactly one row with placeholder values, port '0' and SSL off; the insert
            ' names no key column and relies on the trigger, identity or AUTOINCREMENT set up
            ' above to number it.
            cmd.CommandText = "Insert into  MailDetails(email , SMTPHost, Port , EnableSSL , SMTPUserName , SMTPPassword ) values  ('a@a.com' , 'SMTPHost' , '0' , 0 , 'SMTPUserName' , 'SMTPPassword')"
            MyExecuteNonQuery(cmd)

            cmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 3.6'"
            MyExecuteNonQuery(cmd)
        End If
        dt.Dispose()
        dt = Nothing

    End Sub

    ''' <summary>
    ''' Moves 3.6 to 3.7 by adding punch begin and end durations to Shifts and rebuilding the
    ''' Permissions table. It also resets every user's permissions and adds employee photo, visitor
    ''' photo and visitor fingerprint paths to MasterSettings.
    ''' </summary>
    Public Shared Sub UPdateVersion36to37()

        setupDB()

        Dim dt As DataTable
        Dim cmd As OleDb.OleDbCommand
        Dim strcurrentversion As String = ""

        cmd = New OleDb.OleDbCommand

        cmd.CommandText = "select Version from MasterSettings"
        dt = New System.Data.DataTable
        MyTableFill(cmd, dt)
        If dt.Rows.Count > 0 Then
            strcurrentversion = dt.Rows(0)("Version")
        End If

        If strcurrentversion = "eTimeTrackLite 3.6" Then

            Select Case DBTypeCode

                Case "123"
                    ' The parenthesised list adds both columns in one statement in this dialect,
                    ' each with default 0.
                    cmd.CommandText = "ALTER TABLE Shifts ADD  ( PUNCHBEGINDURATION  NUMBER(10,0) Default 0, PUNCHENDDURATION  NUMBER(10,0) Default 0)"
                    MyExecuteNonQuery(cmd)

                    ' Permissions is dropped and created again, so every row it held before is
                    ' gone; the recreated table has only an id and a name column.
                    cmd.CommandText = "Drop Table Permissions"
                    MyExecuteNonQuery(cmd)

                    ' No trigger or key constraint is created in this branch, so whoever inserts a
                    ' permission must supply PermissionId, as the 4.0 step does with id 85.
                    cmd.CommandText = "CREATE TABLE PERMISSIONS ( PERMISSIONID   NUMBER(10,0) NOT NULL ENABLE, PERMISSION VARCHAR2(255))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE MasterSettings ADD  ( EmployeePhotoPath varchar2(255),VisitorPhotoPath varchar2(255),VisitorFingerPrintPath varchar2(255))"
                    MyExecuteNonQuery(cmd)

                Case "789"
                    cmd.CommandText = "ALTER TABLE Shifts ADD  PunchBeginDuration int default 0 , PunchEndDuration int default 0"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Drop Table Permissions"
                    MyExecuteNonQuery(cmd)

                    ' PermissionId is a primary key without identity here, so callers supply the
                    ' id and a repeated id is rejected.
                    cmd.CommandText = "CREATE TABLE Permissions ( PermissionId  Int Primary Key, Permission nvarchar(255))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE MasterSettings ADD  EmployeePhotoPath nvarchar(255),VisitorPhotoPath nvarchar(255),VisitorFingerPrintPath nvarchar(255)"
                    MyExecuteNonQuery(cmd)

                Case "319"

                    ' Columns are added without defaults in this branch, so existing shifts only
                    ' get a value from the shared update below.
                    cmd.CommandText = "ALTER TABLE Shifts ADD Column PunchBeginDuration NUMBER ,PunchEndDuration  NUMBER "
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Drop Table Permissions"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE TABLE Permissions ( PermissionId   NUMBER Not Null Primary key, Permission Text (255))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE MasterSettings ADD Column EmployeePhotoPath Text(255), VisitorPhotoPath Text(255),VisitorFingerPrintPath Text(255)"
                    MyExecuteNonQuery(cmd)
            End Select
            ' Gives every existing shift 0 for both durations; for the branch without defaults
            ' this replaces the nulls left by the ALTER.
            cmd.CommandText = "Update Shifts set PunchBeginDuration = '0',PunchEndDuration='0' "
            MyExecuteNonQuery(cmd)

            ' Applied to every user with no WHERE clause, so no account keeps its earlier IsAdmin
            ' value once the permission tables are reset.
            cmd.CommandText = "Update Users set IsAdmin = -1"
            MyExecuteNonQuery(cmd)

            ' UserPermissions is emptied after Permissions has been recreated and before
            ' AddPermission is called, so no per-user row from before this step survives.
            cmd.CommandText = "Delete From UserPermissions"
            MyExecuteNonQuery(cmd)
            AddPermission()

            ' Empty strings rather than null for the three new path settings.
            cmd.CommandText = "Update  MasterSettings set EmployeePhotoPath='',VisitorPhotoPath='',VisitorFingerPrintPath=''"
            MyExecuteNonQuery(cmd)

            cmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 3.7'"
            MyExecuteNonQuery(cmd)
        End If
        dt.Dispose()
        dt = Nothing

    End Sub

    ''' <summary>
    ''' Moves 3.7 to 3.8 with no schema change; only the version string is rewritten, which keeps
    ''' the chain intact so the 38to39 step can recognise its starting version.
    ''' </summary>
    Public Shared Sub UPdateVersion37to38()

        setupDB()

        Dim dt As DataTable
        Dim cmd As OleDb.OleDbCommand
        Dim strcurrentversion As String = ""

        cmd = New OleDb.OleDbCommand

        cmd.CommandText = "select Version from MasterSettings"
        dt = New System.Data.DataTable
        MyTableFill(cmd, dt)
        If dt.Rows.Count > 0 Then
            strcurrentversion = dt.Rows(0)("Version")
        End If

        If strcurrentversion = "eTimeTrackLite 3.7" Then

            cmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 3.8'"
            MyExecuteNonQuery(cmd)
        End If
        dt.Dispose()
        dt = Nothing
        UnloadDB(False)
    End Sub

    ''' <summary>
    ''' Moves 3.8 to 3.9 by adding grace time and partial day settings to Shifts: two applicability
    ''' flags and four text columns.
    ''' </summary>
    Public Shared Sub UPdateVersion38to39()

        setupDB()

        Dim dt As DataTable
        Dim cmd As OleDb.OleDbCommand
        Dim strcurrentversion As String = ""

        cmd = New OleDb.OleDbCommand

        cmd.CommandText = "select Version from MasterSettings"
        dt = New System.Data.DataTable
        MyTableFill(cmd, dt)
        If dt.Rows.Count > 0 Then
            strcurrentversion = dt.Rows(0)("Version")
        End If

        If strcurrentversion = "eTimeTrackLite 3.8" Then
            Select Case DBTypeCode

                Case "123"
                    ' Adds all six columns in one parenthesised statement; the flags are
                    ' NUMBER(10,0) here, int in the next branch and Bit in the '319' branch.
                    cmd.CommandText = "ALTER TABLE Shifts ADD  ( ISGRACETIMEAPPLICABLE NUMBER(10,0) ,GRACETIME VARCHAR2(255),ISPARTIALDAYAPPLICABLE NUMBER(10,0), PARTIALDAY VARCHAR2(255),PARTIALDAYBEGINTIME VARCHAR2(255),PARTIALDAYENDTIME VARCHAR2(255))"

                    MyExecuteNonQuery(cmd)
                Case "789"
                    cmd.CommandText = "ALTER TABLE Shifts ADD  IsGraceTimeApplicable int ,GraceTime nvarchar(255),IsPartialDayApplicable int, PartialDay nvarchar(255),PartialDayBeginTime nvarchar(255),PartialDayEndTime nvarchar(255)"
                    MyExecuteNonQuery(cmd)
                Case "319"

                    cmd.CommandText = "ALTER TABLE Shifts ADD Column IsGraceTimeApplicable Bit ,GraceTime Text(255),IsPartialDayApplicable Bit,PartialDay Text(255),PartialDayBeginTime Text(255),PartialDayEndTime Text(255)"
                    MyExecuteNonQuery(cmd)
            End Select

            ' No branch declares defaults for these six columns, so this update gives existing
            ' shifts flags of 0 and empty text instead of null.
            cmd.CommandText = "Update Shifts set IsGraceTimeApplicable = 0,GraceTime='', IsPartialDayApplicable= 0 , PartialDay='' , PartialDayBeginTime='' , PartialDayEndTime=''"
            MyExecuteNonQuery(cmd)

            cmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 3.9'"
            MyExecuteNonQuery(cmd)
        End If
        dt.Dispose()
        dt = Nothing

        UnloadDB(False)

    End Sub

    ''' <summary>
    ''' Moves 3.9 to 4.0, the largest step. It adds a work code to device logs, a last ping time to
    ''' devices and three contact fields to employees. It then replaces VisitorLogs with a new
    ''' layout and creates Visitors, VisitorFingerPrints, Vehicles, VehicleLogs and WorkCodes,
    ''' before seeding a work code and a permission.
    ''' </summary>
    Public Shared Sub UPdateVersion39to40()

        setupDB()

        Dim dt As DataTable
        Dim cmd As OleDb.OleDbCommand
        Dim strcurrentversion As String = ""

        cmd = New OleDb.OleDbCommand

        cmd.CommandText = "select Version from MasterSettings"
        dt = New System.Data.DataTable
        MyTableFill(cmd, dt)
        If dt.Rows.Count > 0 Then
            strcurrentversion = dt.Rows(0)("Version")
        End If

        If strcurrentversion = "eTimeTrackLite 3.9" Then

            Select Case DBTypeCode

                Case "123"
                    cmd.CommandText = "ALTER TABLE DeviceLogs ADD  WORKCODE  varchar2(255) "
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE Devices ADD  LASTPING  DATE "
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE Employees ADD (  BLOODGROUP varchar2(255) , WORKPLACE varchar2(255), EXTENSIONNO varchar2(255))"
                    MyExecuteNonQuery(cmd)

                    ' Dropping VisitorLogs loses every stored visitor log, including the
                    ' FPtemplate column from the 3.5 step; fingerprints now live in
                    ' VisitorFingerPrints, keyed by VisitorId. The drop must come before the
                    ' CREATE TABLE below that reuses the name.
                    cmd.CommandText = "Drop Table VisitorLogs"
                    MyExecuteNonQuery(cmd)

                    ' Visitor details get their own table, which the log and fingerprint tables
                    ' carry as a VisitorId column with no foreign key declared; RecordStatus
                    ' defaults to 1 for new rows.
                    cmd.CommandText = "CREATE TABLE VISITORS ( VISITORID NUMBER(10,0) NOT NULL ENABLE  , VISITORNAME VARCHAR2(255), VISITORCOMPANY VARCHAR2(255), ISREGULARVISITOR NUMBER(10,0), ISVIPVISITOR NUMBER(10,0), VISITORDESIGNATION VARCHAR2(255),VISITORLOCATION VARCHAR2(255), VISITORADDRESS VARCHAR2(4000), VISITORPHONENO VARCHAR2(255),VISITORMOBILENO VARCHAR2(255),VISITOREMAIL VARCHAR2(255),VISITORTYPE VARCHAR2(255), VISITORREMARKS VARCHAR2(4000), RECORDSTATUS NUMBER(10,0) DEFAULT 1,CONSTRAINT VISITOR_PK PRIMARY KEY (VISITORID))"
                    MyExecuteNonQuery(cmd)

                    ' Same MAX+1 scheme as the mail trigger: a visitor inserted with a null id
                    ' into a table whose highest id is 7 gets 8, and the first visitor on an empty
                    ' table gets 1.
                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_VISITORS"" BEFORE insert on ""VISITORS"" for each row  WHEN (new.VISITORID IS NULL) begin SELECT (SELECT NVL(MAX(VISITORID),0)+1  FROM VISITORS) INTO :new.VISITORID FROM   dual; end;"
                    MyExecuteNonQuery(cmd)

                    ' Each trigger created in this step is followed by its own ENABLE statement,
                    ' so all four end the step enabled.
                    cmd.CommandText = "ALTER TRIGGER  ""TGR_VISITORS"" ENABLE"
                    MyExecuteNonQuery(cmd)


                    ' The recreated log keeps in and out times as DATE and links to a visitor and
                    ' an employee by id only.
                    cmd.CommandText = "CREATE TABLE VISITORLOGS ( VISITORLOGID   NUMBER(10,0) NOT NULL ENABLE  , VISITORID NUMBER(10,0), EMPLOYEEID NUMBER(10,0), PURPOSE  VARCHAR2(255), VISITORINTIME DATE, VISITOROUTTIME DATE ,GATENO VARCHAR2(255), ISALONE NUMBER(10,0),VEHICLETYPE VARCHAR2(255),VECHILEREGNO VARCHAR2(255),VISITORLOGREMARKS VARCHAR2(4000),VISITORSTATUS VARCHAR2(255) ,IDCARD VARCHAR2(255),NOOFPEOPLE VARCHAR2(255), BADGEVALIDITY VARCHAR2(255), MATERIALCARRIED VARCHAR2(4000), CONSTRAINT VISITORLOG_PK PRIMARY KEY (VISITORLOGID))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_VISITORLOGS"" BEFORE insert on ""VISITORLOGS"" for each row  WHEN (new.VISITORLOGID IS NULL) begin SELECT (SELECT NVL(MAX(VISITORLOGID),0)+1  FROM VISITORLOGS) INTO :new.VISITORLOGID FROM   dual; end;"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TRIGGER  ""TGR_VISITORLOGS"" ENABLE"
                    MyExecuteNonQuery(cmd)

                    ' Two template columns per row, each capped at 4000 characters in this
                    ' dialect, in place of the single FPtemplate column that lived on VisitorLogs.
                    cmd.CommandText = "CREATE TABLE VISITORFINGERPRINTS (  VISITORFINGERPRINTID  NUMBER(10,0)  NOT NULL ENABLE  , VISITORID NUMBER(10,0), FPTEMPLATE1 VARCHAR2(4000), FPTEMPLATE2 VARCHAR2(4000), CONSTRAINT VISITORFINGERPRINT_PK PRIMARY KEY (VISITORFINGERPRINTID))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_VISITORFINGERPRINTS"" BEFORE insert on ""VISITORFINGERPRINTS"" for each row  WHEN (new.VISITORFINGERPRINTID IS NULL) begin SELECT (SELECT NVL(MAX(VISITORFINGERPRINTID),0)+1  FROM VISITORFINGERPRINTS) INTO :new.VISITORFINGERPRINTID  FROM   dual; end;"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TRIGGER  ""TGR_VISITORFINGERPRINTS"" ENABLE"
                    MyExecuteNonQuery(cmd)

                    ' Vehicles mirror the visitor pair: a master table with RecordStatus default
                    ' 1, and a log table with its own key that links back through VehicleId.
                    cmd.CommandText = "CREATE TABLE VEHICLES ( VEHICLEID NUMBER(10,0) NOT NULL ENABLE, VEHICLENUMBER VARCHAR2(255), VEHICLEBRAND VARCHAR2(255), VEHICLEMODEL VARCHAR2(255), VEHICLEEDITION VARCHAR2(255), VEHICLEOWNERNAME VARCHAR2(255), VEHICLEOWNERPHONENUMBER VARCHAR2(255),VEHICLETYPE VARCHAR2(255), RECORDSTATUS NUMBER(10,0) DEFAULT 1 , CONSTRAINT VEHICLE_PK PRIMARY KEY (VEHICLEID))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_VEHICLES"" BEFORE insert on ""VEHICLES"" for each row  WHEN (new.VEHICLEID IS NULL) begin SELECT (SELECT NVL(MAX(VEHICLEID),0)+1  FROM VEHICLES) INTO :new.VEHICLEID FROM   dual; end;"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TRIGGER  ""TGR_VEHICLES"" ENABLE"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE TABLE VEHICLELOGS ( VEHICLELOGID NUMBER(10,0) NOT NULL ENABLE, VEHICLEID NUMBER(10,0), CONCERNPERSON NUMBER(10,0), PURPOSEOFENTRY  VARCHAR2(255), VEHICLEINTIME DATE, VEHICLEOUTTIME DATE ,GATENUMBER VARCHAR2(255), MATERIALCARRIEDINSIDE VARCHAR2(4000), STATUS VARCHAR2(255), BADGEVALIDITY VARCHAR2(255), BADGEREMARKS VARCHAR2(4000), CONSTRAINT VEHICLELOG_PK PRIMARY KEY (VEHICLELOGID))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_VEHICLELOGS"" BEFORE insert on ""VEHICLELOGS"" for each row  WHEN (new.VEHICLELOGID IS NULL) begin SELECT (SELECT NVL(MAX(VEHICLELOGID),0)+1  FROM VEHICLELOGS) INTO :new.VEHICLELOGID FROM   dual; end;"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TRIGGER  ""TGR_VEHICLELOGS"" ENABLE"
                    MyExecuteNonQuery(cmd)

                    ' WORKCODE is itself the key, a text value the caller supplies, so no trigger
                    ' is created for this table.
                    cmd.CommandText = "CREATE TABLE WORKCODES ( WORKCODE   VARCHAR2(255) NOT NULL ENABLE, WORKCODENAME VARCHAR2(255), DESCRIPTION VARCHAR2(255),CONSTRAINT WORKCODE_PK PRIMARY KEY (WORKCODE))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE MasterSettings ADD  VehiclePhotoPath varchar2(255)"
                    MyExecuteNonQuery(cmd)
                Case "789"

                    cmd.CommandText = "ALTER TABLE DeviceLogs ADD  WorkCode  nvarchar(255) "
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE Devices ADD  LastPing  datetime "
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE Employees ADD  BLOODGROUP  nvarchar(255), WorkPlace nvarchar(255), ExtensionNo nvarchar(255) "
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Drop Table VisitorLogs"
                    MyExecuteNonQuery(cmd)

                    ' In this branch identity(1,1) takes the place of the triggers above, so none
                    ' of the new tables needs a separate statement to number its rows.
                    cmd.CommandText = "CREATE TABLE Visitors ( VisitorId Int identity(1,1), VisitorName nVarchar(255), VisitorCompany nVarchar(255), IsRegularVisitor int, IsVIPVisitor int, VisitorDesignation nVarchar(255),VisitorLocation nVarchar(255), VisitorAddress nVarchar(4000),VisitorPhoneNo nVarchar(255),VisitorMobileNo nVarchar(255) ,VisitorEMail nVarchar(255),VisitorType nVarchar(255), VisitorRemarks nVarchar(255), RecordStatus int Default 1 , CONSTRAINT VISITOR_PK PRIMARY KEY (VisitorId))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE TABLE VisitorLogs ( VisitorLogId  Int identity(1,1), VisitorId int, EmployeeId int, Purpose  nVarchar(255), VisitorIntime DateTime, VisitorOutTime DateTime ,GateNo nVarchar(255), IsAlone int,VehicleType nVarchar(255),VechileRegNo nVarchar(255) ,VisitorLogRemarks nVarchar(4000) ,VisitorStatus nVarchar(255), IdCard nVarchar(255) ,NoofPeople nVarchar(255) , BadgeValidity nVarchar(255), MaterialCarried nVarchar(4000),  CONSTRAINT VISITORLOG_PK PRIMARY KEY (VisitorLogId))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE TABLE VisitorFingerPrints (  VisitorFingerPrintId   Int identity(1,1), VisitorId int, FPTemplate1 nVarchar(4000), FPTemplate2 nVarchar(4000), CONSTRAINT VISITORFINGERPRINT_PK PRIMARY KEY (VisitorFingerPrintId))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE TABLE Vehicles ( VehicleId  Int identity(1,1), VehicleNumber nVarchar(255), VehicleBrand nVarchar(255), VehicleModel nVarchar(255), VehicleEdition nVarchar(255), VehicleOwnerName nVarchar(255) ,VehicleOwnerPhoneNumber nVarchar(255),VehicleType nVarchar(255), RecordStatus int Default 1, CONSTRAINT VEHICLE_PK PRIMARY KEY (VehicleId))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE TABLE VehicleLogs ( VehicleLogId   Int identity(1,1), VehicleId int , ConcernPerson int , PurposeOfEntry  nVarchar(255), VehicleInTime DateTime, VehicleOutTime DateTime ,GateNumber nVarchar(255),MaterialCarriedInside nVarchar(4000) , Status nVarchar(255) , BadgeValidity nVarchar(255), BadgeRemarks nVarchar(255), CONSTRAINT VEHICLELOG_PK PRIMARY KEY (VehicleLogId))"
                    MyExecuteNonQuery(cmd)

                    ' WorkCode is limited to 50 characters here and in the next branch, against
                    ' 255 in the first branch.
                    cmd.CommandText = "CREATE TABLE WorkCodes ( WorkCode nvarchar(50) Primary Key, WorKCodeName nvarchar(255),Description nvarchar(4000))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE MasterSettings ADD  VehiclePhotoPath nvarchar(255)"
                    MyExecuteNonQuery(cmd)
                Case "319"

                    cmd.CommandText = "ALTER TABLE DeviceLogs ADD Column WorkCode Text(255) "
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE Employees ADD Column BloodGroup Text(255) ,WorkPlace Text(255), ExtensionNo Text(255)"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE Devices ADD Column LastPing DateTime "
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Drop Table VisitorLogs"
                    MyExecuteNonQuery(cmd)

                    ' RecordStatus is a plain NUMBER with no default in this branch, so new
                    ' visitor and vehicle rows hold null unless the inserting code sets it,
                    ' whereas the other two branches default it to 1.
                    cmd.CommandText = "CREATE TABLE Visitors ( VisitorId   AUTOINCREMENT Not Null Primary key, VisitorName Text(255), VisitorCompany Text(255), IsRegularVisitor Bit, IsVIPVisitor Bit, VisitorDesignation Text(255) ,VisitorLocation Text  (255), VisitorAddress memo ,VisitorPhoneNo Text (255),VisitorMobileNo Text (255) ,VisitorEMail Text(255) ,VisitorType Text(255), VisitorRemarks memo, RecordStatus NUMBER )"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE TABLE VisitorLogs ( VisitorLogId   AUTOINCREMENT Not Null Primary key, VisitorId NUMBER, EmployeeId NUMBER, Purpose  Text (255), VisitorIntime DateTime, VisitorOutTime DateTime ,GateNo Text  (255), IsAlone Bit ,VehicleType Text (255),VechileRegNo Text (255) ,VisitorLogRemarks memo ,VisitorStatus Text(255),IdCard Text(255),NoofPeople Text  (255) , BadgeValidity Text  (255), MaterialCarried memo)"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE TABLE VisitorFingerPrints (  VisitorFingerPrintId   AUTOINCREMENT Not Null Primary key, VisitorId Number, FPTemplate1 memo, FPTemplate2 memo)"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE TABLE Vehicles ( VehicleId   AUTOINCREMENT Not Null Primary key, VehicleNumber Text(255), VehicleBrand Text(255), VehicleModel Text(255), VehicleEdition Text(255), VehicleOwnerName Text(255) ,VehicleOwnerPhoneNumber Text  (255),VehicleType Text  (255),  RecordStatus NUMBER )"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE TABLE VehicleLogs ( VehicleLogId   AUTOINCREMENT Not Null Primary key, VehicleId NUMBER, ConcernPerson NUMBER, PurposeOfEntry  Text (255), VehicleInTime DateTime, VehicleOutTime DateTime ,GateNumber Text  (255),MaterialCarriedInside memo , Status Text  (255) , BadgeValidity Text  (255), BadgeRemarks memo)"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE TABLE WorkCodes ( WorkCode   Text (50) Not Null Primary key, WorKCodeName Text (255), Description memo)"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE MasterSettings ADD Column VehiclePhotoPath Text(255)"
                    MyExecuteNonQuery(cmd)
            End Select

            ' Every existing device log gets work code '0', which matches the '0' row seeded into
            ' WorkCodes below.
            cmd.CommandText = "Update DeviceLogs set WorkCode = '0' "
            MyExecuteNonQuery(cmd)

            ' Empty strings for the three new employee fields, so existing employees do not hold
            ' null.
            cmd.CommandText = "Update Employees set BloodGroup = '' ,WorkPlace='' , ExtensionNo='' "
            MyExecuteNonQuery(cmd)

            ' Existing devices get LastPing 1900-01-01 instead of null, passed as a #date# literal
            ' that RefineQueryForWeb turns into each engine's form.
            cmd.CommandText = "Update Devices set LastPing = #1900-01-01#"
            MyExecuteNonQuery(cmd)

            ' Relies on the Permissions table recreated in the 3.7 step; the id 85 is written
            ' explicitly because none of the three Permissions layouts generates one.
            cmd.CommandText = "insert into Permissions(PermissionId,Permission) values(85,'ManageWorkCode')"
            MyExecuteNonQuery(cmd)

            cmd.CommandText = "Update  MasterSettings set VehiclePhotoPath=''"
            MyExecuteNonQuery(cmd)

            ' Seeds work code '0', with name '0' and an empty description, so the '0' written into
            ' DeviceLogs above has a matching row.
            cmd.CommandText = "Insert into WorkCodes(WorkCode,WorkCodeName,Description) values('0','0','')"
            MyExecuteNonQuery(cmd)

            ' 4.0 is the last version written here; no method in this class starts from 4.0.
            cmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 4.0'"
            MyExecuteNonQuery(cmd)
        End If
        dt.Dispose()
        dt = Nothing
    End Sub

End Class
End Namespace
