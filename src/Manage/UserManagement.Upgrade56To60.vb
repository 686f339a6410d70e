' Upgrades the database schema one release at a time, from the 5.6 layout through to 6.0, through
' four shared subs on the partial UserManagement class. Each sub reads the version text from the
' first MasterSettings row and acts only when it exactly matches the release it upgrades from. It
' then issues DDL in the SQL dialect selected by DBTypeCode, fills the new columns on all existing
' rows, and writes the next version string last. Since each step looks for exactly its
' predecessor's string, the steps must run in the order 56to57, 57to58, 58to59, 59to60. A step
' called early or called a second time finds another version and changes nothing.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Math

Namespace Manage
    Partial Public Class UserManagement
        Inherits DatabaseConnection

#Region "Update Version"

#Region "Version 5.6 to 5.7 Conversion"
        ''' <summary>
        ''' Adds three columns to LogRecordFormat and creates the DeviceGreetings and
        ''' EmployeesGreetings tables. It is the first link of the chain, and any stored version
        ''' other than the exact 5.6 string leaves the schema untouched.
        ''' </summary>
        Public Shared Sub UPdateVersion56to57()
            ' Runs before the version query, so whatever shared state it prepares is in place for
            ' MyTableFill and for every MyExecuteNonQuery call that follows.
            setupDB()

            Dim dtMData As DataTable
            Dim oCmd As OleDbCommand
            Dim sVersion As String = ""
            Dim dr1 As DataRow
            ' A single command object is reused for every statement, and only CommandText changes
            ' between executions. Each statement must therefore be fully assigned before its
            ' execute call.
            oCmd = New OleDbCommand

            oCmd.CommandText = "select Version from MasterSettings"

            dtMData = New DataTable

            ' MyTableFill loads the SELECT result into dtMData. Only row 0 is read afterwards, so
            ' any further MasterSettings rows have no effect on the decision.
            MyTableFill(oCmd, dtMData)
            ' If MasterSettings is empty, sVersion keeps its initial empty value. That value
            ' matches no upgrade string, so control goes straight to disposal.
            If dtMData.Rows.Count > 0 Then
                sVersion = dtMData.Rows(0).Item("Version")

            End If

            ' The test is a whole-string equality. A stored value with extra characters or a
            ' different release number fails it, and none of the statements inside run.
            If sVersion = "eTimeTrackLite 5.6" Then


                ' DBTypeCode picks the SQL dialect. There is no Case Else, so an unrecognised code
                ' runs none of the DDL, while the UPDATE statements after End Select still
                ' execute.
                Select Case DBTypeCode
                    ' Oracle-style DDL: VARCHAR2 and NUMBER types, with the new columns given as
                    ' one parenthesised ADD list.
                    Case "123"
                        oCmd.CommandText = "ALTER TABLE LOGRECORDFORMAT ADD (  DATAFIELD8 varchar2(255) , FORMAT8 varchar2(255), PREFIXFILENAME varchar2(255))"
                        MyExecuteNonQuery(oCmd)

                        ' The Oracle table has no identity column, so the key is filled by the
                        ' trigger created next rather than by the table definition.
                        oCmd.CommandText = "CREATE TABLE EMPLOYEESGREETINGS ( EMPLOYEESGREETINGID NUMBER(10,0) NOT NULL ENABLE ,EMPLOYEECODEINDEVICE VARCHAR(255), DEVICEGREETINGID NUMBER(10,0) ,CONSTRAINT EMPLOYEESGREETINGS_PK PRIMARY KEY (EMPLOYEESGREETINGID))"
                        MyExecuteNonQuery(oCmd)

                        ' When an insert leaves EMPLOYEESGREETINGID null, the trigger sets it to
                        ' MAX+1. For example, if ids 1 to 4 exist, the next row gets 5. On an
                        ' empty table NVL turns the null MAX into 0, so the first row gets 1.
                        oCmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_EMPLOYEESGREETINGS"" BEFORE insert on ""EMPLOYEESGREETINGS"" for each row " & _
                         " WHEN (new.EMPLOYEESGREETINGID IS NULL) begin SELECT (SELECT NVL(MAX(EMPLOYEESGREETINGID),0)+1  FROM EMPLOYEESGREETINGS) INTO :new.EMPLOYEESGREETINGID FROM   dual; end;"
                        MyExecuteNonQuery(oCmd)

                        ' Enables the trigger just created, so inserts start receiving generated
                        ' keys at once.
                        oCmd.CommandText = "ALTER TRIGGER  ""TGR_EMPLOYEESGREETINGS"" ENABLE"
                        MyExecuteNonQuery(oCmd)

                        ' Same pattern as EMPLOYEESGREETINGS: a NUMBER key without identity,
                        ' followed by its own MAX+1 trigger and an explicit enable.
                        oCmd.CommandText = "CREATE TABLE DEVICEGREETINGS ( DEVICEGREETINGID NUMBER(10,0) NOT NULL ENABLE ,GREETINGTYPE VARCHAR(255), STARTTIME DATE , CONTENT VARCHAR(255), VALIDMINUTES NUMBER(10,0),DEVICEID NUMBER(10,0),CONSTRAINT DEVICEGREETINGS_PK PRIMARY KEY (DEVICEGREETINGID))"
                        MyExecuteNonQuery(oCmd)

                        oCmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_DEVICEGREETINGS"" BEFORE insert on ""DEVICEGREETINGS"" for each row " & _
                         " WHEN (new.DEVICEGREETINGID IS NULL) begin SELECT (SELECT NVL(MAX(DEVICEGREETINGID),0)+1  FROM DEVICEGREETINGS) INTO :new.DEVICEGREETINGID FROM   dual; end;"
                        MyExecuteNonQuery(oCmd)

                        oCmd.CommandText = "ALTER TRIGGER  ""TGR_DEVICEGREETINGS"" ENABLE"
                        MyExecuteNonQuery(oCmd)
                    ' SQL Server-style DDL. identity(1,1) numbers keys from 1 in steps of 1, so
                    ' this branch needs no triggers.
                    Case "789"
                        oCmd.CommandText = "ALTER TABLE LogRecordFormat ADD   DataField8 nvarchar(255) ,Format8 nvarchar(255), PrefixFileName nvarchar(255)"
                        MyExecuteNonQuery(oCmd)

                        oCmd.CommandText = "Create TABLE DeviceGreetings (DeviceGreetingId Int identity(1,1),GreetingType nvarchar(255),StartTime DateTime, ValidMinutes int,DeviceId int, Content nvarchar(255), CONSTRAINT DeviceGreetings_PK PRIMARY KEY (DeviceGreetingId))"
                        MyExecuteNonQuery(oCmd)

                        oCmd.CommandText = "Create TABLE EmployeesGreetings (EmployeesGreetingId Int identity(1,1),EmployeeCodeInDevice nvarchar(255), DeviceGreetingId int,CONSTRAINT EmployeesGreetings_PK PRIMARY KEY (EmployeesGreetingId))"
                        MyExecuteNonQuery(oCmd)

                    ' Jet/Access-style DDL: ADD Column with text(n) types, and keys declared
                    ' inline as AUTOINCREMENT primary keys.
                    Case "319"
                        oCmd.CommandText = "ALTER TABLE LogRecordFormat ADD  Column DataField8 Text(255) ,Format8 text(255), PrefixFileName text(255) "
                        MyExecuteNonQuery(oCmd)

                        oCmd.CommandText = "Create TABLE DeviceGreetings ( DeviceGreetingId   AUTOINCREMENT Not Null Primary key, GreetingType text(255),StartTime Datetime, ValidMinutes NUMBER, DeviceId NUMBER , Content text(255))"
                        MyExecuteNonQuery(oCmd)

                        oCmd.CommandText = "Create TABLE EmployeesGreetings ( EmployeesGreetingId   AUTOINCREMENT Not Null Primary key, EmployeeCodeInDevice text(255), DeviceGreetingId NUMBER)"
                        MyExecuteNonQuery(oCmd)

                End Select

                ' Runs for every dialect once the DDL is done. It has no WHERE clause, so every
                ' existing LogRecordFormat row gets empty strings rather than nulls in the three
                ' new columns.
                oCmd.CommandText = "Update LogRecordFormat set DataField8='',Format8='',PrefixFileName=''"
                MyExecuteNonQuery(oCmd)

                ' The version is bumped last, so the stored version moves to 5.7 only after all
                ' earlier statements have been issued. UPdateVersion57to58 keys on this exact
                ' text.
                oCmd.CommandText = "Update MasterSettings set Version='eTimeTrackLite 5.7'"
                MyExecuteNonQuery(oCmd)
            End If

            ' The table served only the version lookup. It is disposed on both paths, whether the
            ' upgrade ran or not.
            dtMData.Dispose()
            dtMData = Nothing
        End Sub
#End Region

#Region "Version 5.7 to 5.8 Conversion"
        ''' <summary>
        ''' Second link of the chain. It adds a Timezone column to Devices and three floating flags
        ''' to SalaryStructures, and it acts only once UPdateVersion56to57 has written the 5.7
        ''' string.
        ''' </summary>
        Public Shared Sub UPdateVersion57to58()
            setupDB()

            Dim dtMData As DataTable
            Dim oCmd As OleDbCommand
            Dim sVersion As String = ""
            Dim dr1 As DataRow
            oCmd = New OleDbCommand

            oCmd.CommandText = "select Version from MasterSettings"

            dtMData = New DataTable

            MyTableFill(oCmd, dtMData)
            If dtMData.Rows.Count > 0 Then
                sVersion = dtMData.Rows(0).Item("Version")

            End If

            If sVersion = "eTimeTrackLite 5.7" Then


                Select Case DBTypeCode
                    Case "123"
                        ' Oracle branch: a separate ALTER statement for each table, each with a
                        ' parenthesised column list.
                        oCmd.CommandText = "ALTER TABLE DEVICES ADD ( TIMEZONE  VARCHAR2(50) )"
                        MyExecuteNonQuery(oCmd)

                        oCmd.CommandText = "ALTER TABLE SALARYSTRUCTURES ADD (  ISPFFLOATING NUMBER(10,0) , ISESICFLOATING NUMBER(10,0), ISPTFLOATING NUMBER(10,0))"
                        MyExecuteNonQuery(oCmd)

                    Case "789"
                        oCmd.CommandText = "ALTER TABLE Devices ADD   Timezone nvarchar(50) "
                        MyExecuteNonQuery(oCmd)

                        ' The SQL Server branch stores the three flags as int columns.
                        oCmd.CommandText = "ALTER TABLE SalaryStructures ADD   IsPFFloating int ,IsESICFloating int, IsPTFloating int"
                        MyExecuteNonQuery(oCmd)
                    Case "319"
                        oCmd.CommandText = "ALTER TABLE Devices ADD  Column Timezone text(50)"
                        MyExecuteNonQuery(oCmd)

                        ' The Access branch declares the flags as bit. The other dialects use
                        ' integer types, so the 0 written below fits all three.
                        oCmd.CommandText = "ALTER TABLE SalaryStructures ADD  Column IsPFFloating bit,IsESICFloating bit, IsPTFloating bit"
                        MyExecuteNonQuery(oCmd)

                End Select

                ' Every existing salary structure starts with all three floating flags set to 0.
                oCmd.CommandText = "Update SalaryStructures set IsPFFloating=0,IsESICFloating=0,IsPTFloating=0"
                MyExecuteNonQuery(oCmd)

                ' Every device receives the literal text '330'. The value is quoted because
                ' Timezone is a character column in every dialect.
                oCmd.CommandText = "Update Devices set Timezone='330'"
                MyExecuteNonQuery(oCmd)


                ' UPdateVersion58to59 acts only when it finds this exact string.
                oCmd.CommandText = "Update MasterSettings set Version='eTimeTrackLite 5.8'"
                MyExecuteNonQuery(oCmd)
            End If

            dtMData.Dispose()
            dtMData = Nothing
        End Sub
#End Region

#Region "Version 5.8 to 5.9 Conversion"
        ''' <summary>
        ''' Third link of the chain. It adds location and timeout columns to Devices and
        ''' ShiftRosterId to Employees, and creates three shift-rotation tables.
        ''' </summary>
        Public Shared Sub UPdateVersion58to59()
            setupDB()

            Dim dtMData As DataTable
            Dim oCmd As OleDbCommand
            Dim sVersion As String = ""
            Dim dr1 As DataRow
            oCmd = New OleDbCommand

            oCmd.CommandText = "select Version from MasterSettings"

            dtMData = New DataTable

            MyTableFill(oCmd, dtMData)
            If dtMData.Rows.Count > 0 Then
                sVersion = dtMData.Rows(0).Item("Version")

            End If

            If sVersion = "eTimeTrackLite 5.8" Then


                Select Case DBTypeCode
                    Case "123"
                        oCmd.CommandText = "ALTER TABLE DEVICES ADD ( DEVICELOCATION  VARCHAR2(50) )"
                        MyExecuteNonQuery(oCmd)

                        oCmd.CommandText = "ALTER TABLE DEVICES ADD ( TIMEOUT  VARCHAR2(50) )"
                        MyExecuteNonQuery(oCmd)

                        ' The new Employees column stays null for existing rows until the backfill
                        ' after End Select sets it.
                        oCmd.CommandText = "ALTER TABLE EMPLOYEES ADD ( SHIFTROSTERID  NUMBER(10,0))"
                        MyExecuteNonQuery(oCmd)

                        ' The rotation master keeps up to 31 Day/ShiftId pairs as flat columns,
                        ' named DAY1..DAY31 and SHIFTID1..SHIFTID31, plus weekly-off settings and
                        ' a record status.
                        oCmd.CommandText = "CREATE  TABLE  SHIFTROTATIONMASTERS (SHIFTROTATIONMASTERID NUMBER(10,0) NOT NULL ENABLE,SHIFTROTATIONMASTERNAME VARCHAR2(50),BEGINDAY DATE , " & _
                            " ENDDAY DATE,SHIFTROTATIONTYPE VARCHAR2(50), DAY1 VARCHAR2(50), SHIFTID1 NUMBER(10,0),DAY2 VARCHAR2(50), SHIFTID2 NUMBER(10,0),DAY3 VARCHAR2(50), SHIFTID3 NUMBER(10,0)," & _
                            "DAY4 VARCHAR2(50), SHIFTID4 NUMBER(10,0),DAY5 VARCHAR2(50), SHIFTID5 NUMBER(10,0),DAY6 VARCHAR2(50), SHIFTID6 NUMBER(10,0),DAY7 VARCHAR2(50), SHIFTID7 NUMBER(10,0)," & _
                            "DAY8 VARCHAR2(50), SHIFTID8 NUMBER(10,0),DAY9 VARCHAR2(50), SHIFTID9 NUMBER(10,0),DAY10 VARCHAR2(50), SHIFTID10 NUMBER(10,0),DAY11 VARCHAR2(50), SHIFTID11 NUMBER(10,0), " & _
                            "DAY12 VARCHAR2(50), SHIFTID12 NUMBER(10,0),DAY13 VARCHAR2(50), SHIFTID13 NUMBER(10,0),DAY14 VARCHAR2(50), SHIFTID14 NUMBER(10,0),DAY15 VARCHAR2(50), SHIFTID15 NUMBER(10,0)," & _
                            "DAY16 VARCHAR2(50), SHIFTID16 NUMBER(10,0),DAY17 VARCHAR2(50), SHIFTID17 NUMBER(10,0),DAY18 VARCHAR2(50), SHIFTID18 NUMBER(10,0),DAY19 VARCHAR2(50)," & _
                            "SHIFTID19 NUMBER(10,0),DAY20 VARCHAR2(50), SHIFTID20 NUMBER(10,0),DAY21 VARCHAR2(50), SHIFTID21 NUMBER(10,0),DAY22 VARCHAR2(50), SHIFTID22 NUMBER(10,0)," & _
                            "DAY23 VARCHAR2(50), SHIFTID23 NUMBER(10,0),DAY24 VARCHAR2(50), SHIFTID24 NUMBER(10,0),DAY25 VARCHAR2(50), SHIFTID25 NUMBER(10,0),DAY26 VARCHAR2(50), SHIFTID26 NUMBER(10,0)," & _
                            "DAY27 VARCHAR2(50), SHIFTID27 NUMBER(10,0),DAY28 VARCHAR2(50), SHIFTID28 NUMBER(10,0),DAY29 VARCHAR2(50), SHIFTID29 NUMBER(10,0),DAY30 VARCHAR2(50), SHIFTID30 NUMBER(10,0)," & _
                            "DAY31 VARCHAR2(50), SHIFTID31 NUMBER(10,0),SUNDAYWEEKLYOFF NUMBER(10,0),SATURDAYWEEKLYOFF NUMBER(10,0), WEEKLYOFF1 VARCHAR2(50),WEEKLYOFF2 VARCHAR2(50),WHICHSATURDAY VARCHAR2(50),RECORDSTATUS NUMBER(10,0)," & _
                        "CONSTRAINT SHIFTROTATIONMASTERS_PK PRIMARY KEY (SHIFTROTATIONMASTERID))"
                        MyExecuteNonQuery(oCmd)

                        ' Same MAX+1 key trigger as the greeting tables. This step issues no
                        ' separate ALTER TRIGGER ENABLE.
                        oCmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_SHIFTROTATIONMASTERS"" BEFORE insert on ""SHIFTROTATIONMASTERS"" for each row " & _
                         " WHEN (new.SHIFTROTATIONMASTERID IS NULL) begin SELECT (SELECT NVL(MAX(SHIFTROTATIONMASTERID),0)+1  FROM SHIFTROTATIONMASTERS) INTO :new.SHIFTROTATIONMASTERID FROM   dual; end;"
                        MyExecuteNonQuery(oCmd)

                        ' Holds one row per date: ShiftDate, ShiftId and the owning
                        ' SHIFTROTATIONMASTERID.
                        oCmd.CommandText = "Create TABLE SHIFTROTATIONMASTERSHIFTS  (SHIFTROTATIONMASTERSHIFTID NUMBER(10,0) NOT NULL ENABLE,SHIFTDATE DATE,SHIFTID NUMBER(10,0),SHIFTROTATIONMASTERID NUMBER(10,0)," & _
                            "CONSTRAINT SHIFTROTATIONMASTERSHIFTS_PK PRIMARY KEY (SHIFTROTATIONMASTERSHIFTID))"
                        MyExecuteNonQuery(oCmd)

                        oCmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_SHIFTROTATIONMASTERSHIFTS"" BEFORE insert on ""SHIFTROTATIONMASTERSHIFTS"" for each row " & _
                        " WHEN (new.SHIFTROTATIONMASTERSHIFTID IS NULL) begin SELECT (SELECT NVL(MAX(SHIFTROTATIONMASTERSHIFTID),0)+1  FROM SHIFTROTATIONMASTERSHIFTS) INTO :new.SHIFTROTATIONMASTERSHIFTID FROM   dual; end;"
                        MyExecuteNonQuery(oCmd)

                        ' Holds per-employee dated shifts, each tagged with the SHIFTROSTERID it
                        ' came from. It gets its own MAX+1 trigger next.
                        oCmd.CommandText = "CREATE TABLE EMPSHIFTFROMROSTERS (EMPSHIFTFROMROSTERID NUMBER(10,0) NOT NULL ENABLE, EMPLOYEEID NUMBER(10,0),SHIFTID NUMBER(10,0),SHIFTDATE DATE,SHIFTROSTERID NUMBER(10,0)," & _
                            "CONSTRAINT EMPSHIFTFROMROSTERS_PK PRIMARY KEY (EMPSHIFTFROMROSTERID))"
                        MyExecuteNonQuery(oCmd)

                        oCmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_EMPSHIFTFROMROSTERS"" BEFORE insert on ""EMPSHIFTFROMROSTERS"" for each row " & _
                        " WHEN (new.EMPSHIFTFROMROSTERID IS NULL) begin SELECT (SELECT NVL(MAX(EMPSHIFTFROMROSTERID),0)+1  FROM EMPSHIFTFROMROSTERS) INTO :new.EMPSHIFTFROMROSTERID FROM   dual; end;"
                        MyExecuteNonQuery(oCmd)
                    Case "789"
                        oCmd.CommandText = "ALTER TABLE Devices ADD   DeviceLocation nvarchar(50) "
                        MyExecuteNonQuery(oCmd)

                        oCmd.CommandText = "ALTER TABLE Devices ADD  TimeOut  nvarchar(50) "
                        MyExecuteNonQuery(oCmd)

                        oCmd.CommandText = "ALTER TABLE Employees ADD   ShiftRosterId int "
                        MyExecuteNonQuery(oCmd)


                        ' SQL Server version of the rotation master, with the same 31 Day/ShiftId
                        ' pairs and an identity(1,1) key.
                        oCmd.CommandText = "Create TABLE ShiftRotationMasters (ShiftRotationMasterId Int identity(1,1), ShiftRotationMasterName nvarchar(50), BeginDay DateTime ,EndDay DateTime,SHIFTROTATIONTYPE nvarchar(50), Day1 nvarchar(50), ShiftId1 int," & _
                            "Day2 nvarchar(50), ShiftId2 int,Day3 nvarchar(50), ShiftId3 int,Day4 nvarchar(50), ShiftId4 int,Day5 nvarchar(50), ShiftId5 int,Day6 nvarchar(50), ShiftId6 int,Day7 nvarchar(50), ShiftId7 int," & _
                            "Day8 nvarchar(50), ShiftId8 int,Day9 nvarchar(50), ShiftId9 int,Day10 nvarchar(50), ShiftId10 int,Day11 nvarchar(50), ShiftId11 int, Day12 nvarchar(50), ShiftId12 int," & _
                            "Day13 nvarchar(50), ShiftId13 int,Day14 nvarchar(50), ShiftId14 int,Day15 nvarchar(50), ShiftId15 int,Day16 nvarchar(50), ShiftId16 int,Day17 nvarchar(50), ShiftId17 int," & _
                            "Day18 nvarchar(50), ShiftId18 int,Day19 nvarchar(50), ShiftId19 int,Day20 nvarchar(50), ShiftId20 int,Day21 nvarchar(50), ShiftId21 int,Day22 nvarchar(50), ShiftId22 int," & _
                            "Day23 nvarchar(50), ShiftId23 int,Day24 nvarchar(50), ShiftId24 int,Day25 nvarchar(50), ShiftId25 int,Day26 nvarchar(50), ShiftId26 int,Day27 nvarchar(50), ShiftId27 int," & _
                            "Day28 nvarchar(50), ShiftId28 int,Day29 nvarchar(50), ShiftId29 int,Day30 nvarchar(50), ShiftId30 int,Day31 nvarchar(50), ShiftId31 int," & _
                            "SundayWeeklyOff int,SaturdayWeeklyOff int, WeeklyOff1 nvarchar(50),WeeklyOff2 nvarchar(50),WhichSaturday nvarchar(50),RecordStatus int ," & _
                            "CONSTRAINT ShiftRotationMasters_PK PRIMARY KEY (ShiftRotationMasterId))"
                        MyExecuteNonQuery(oCmd)

                        ' SQL Server versions of the two per-date tables, both keyed by identity
                        ' columns.
                        oCmd.CommandText = "Create TABLE ShiftRotationMasterShifts(ShiftRotationMasterShiftId Int identity(1,1),ShiftDate DateTime,ShiftId int,ShiftRotationMasterId int,CONSTRAINT ShiftRotationMasterShifts_PK PRIMARY KEY (ShiftRotationMasterShiftId))"
                        MyExecuteNonQuery(oCmd)

                        oCmd.CommandText = "Create TABLE EmpShiftFromRosters(EmpShiftFromRosterId Int identity(1,1),EmployeeId int,ShiftId int,ShiftDate DateTime,ShiftRosterId int,CONSTRAINT EmpShiftFromRosters_PK PRIMARY KEY (EmpShiftFromRosterId))"
                        MyExecuteNonQuery(oCmd)

                    Case "319"
                        oCmd.CommandText = "ALTER TABLE Devices ADD  Column DeviceLocation text(50)"
                        MyExecuteNonQuery(oCmd)


                        oCmd.CommandText = "ALTER TABLE Devices ADD Column TimeOut  text(50) "
                        MyExecuteNonQuery(oCmd)

                        oCmd.CommandText = "ALTER TABLE Employees ADD   ShiftRosterId int "
                        MyExecuteNonQuery(oCmd)

                        ' Access version of the rotation master, with text(50) and NUMBER columns
                        ' and an AUTOINCREMENT primary key.
                        oCmd.CommandText = "Create TABLE ShiftRotationMasters (ShiftRotationMasterId AUTOINCREMENT Not Null Primary key, ShiftRotationMasterName text(50), BeginDay DateTime ,EndDay DateTime,ShiftRotationType text(50), Day1 text(50), ShiftId1 NUMBER," & _
                            "Day2 text(50), ShiftId2 NUMBER,Day3 text(50), ShiftId3 NUMBER,Day4 text(50), ShiftId4 NUMBER,Day5 text(50), ShiftId5 NUMBER,Day6 text(50), ShiftId6 NUMBER,Day7 text(50), ShiftId7 NUMBER," & _
                            "Day8 text(50), ShiftId8 NUMBER,Day9 text(50), ShiftId9 NUMBER,Day10 text(50), ShiftId10 NUMBER,Day11 text(50), ShiftId11 NUMBER, Day12 text(50), ShiftId12 NUMBER," & _
                            "Day13 text(50), ShiftId13 NUMBER,Day14 text(50), ShiftId14 NUMBER,Day15 text(50), ShiftId15 NUMBER,Day16 text(50), ShiftId16 NUMBER,Day17 text(50), ShiftId17 NUMBER," & _
                            "Day18 text(50), ShiftId18 NUMBER,Day19 text(50), ShiftId19 NUMBER,Day20 text(50), ShiftId20 NUMBER,Day21 text(50), ShiftId21 NUMBER,Day22 text(50), ShiftId22 NUMBER," & _
                            "Day23 text(50), ShiftId23 NUMBER,Day24 text(50), ShiftId24 NUMBER,Day25 text(50), ShiftId25 NUMBER,Day26 text(50), ShiftId26 NUMBER,Day27 text(50), ShiftId27 NUMBER," & _
                            "Day28 text(50), ShiftId28 NUMBER,Day29 text(50), ShiftId29 NUMBER,Day30 text(50), ShiftId30 NUMBER,Day31 text(50), ShiftId31 NUMBER," & _
                            "SundayWeeklyOff NUMBER,SaturdayWeeklyOff NUMBER, WeeklyOff1 text(50),WeeklyOff2 text(50),WhichSaturday text(50),RecordStatus NUMBER )"
                        MyExecuteNonQuery(oCmd)

                        ' Access versions of the two per-date tables, with inline AUTOINCREMENT
                        ' keys.
                        oCmd.CommandText = "Create TABLE ShiftRotationMasterShifts(ShiftRotationMasterShiftId AUTOINCREMENT Not Null Primary key,ShiftDate DateTime,ShiftId NUMBER,ShiftRotationMasterId NUMBER)"
                        MyExecuteNonQuery(oCmd)

                        oCmd.CommandText = "Create TABLE EmpShiftFromRosters(EmpShiftFromRosterId AUTOINCREMENT Not Null Primary key,EmployeeId NUMBER,ShiftId NUMBER,ShiftDate DateTime,ShiftRosterId NUMBER)"
                        MyExecuteNonQuery(oCmd)

                End Select
                ' Runs for every dialect. All devices get an empty DeviceLocation instead of null.
                oCmd.CommandText = "Update Devices set DeviceLocation=''"
                MyExecuteNonQuery(oCmd)

                ' TimeOut is a character column, so '300' is stored as text on every existing
                ' device.
                oCmd.CommandText = "Update Devices set TimeOut='300'"
                MyExecuteNonQuery(oCmd)

                ' Every existing employee gets ShiftRosterId 0, a numeric value instead of null.
                oCmd.CommandText = "Update Employees set ShiftRosterId=0"
                MyExecuteNonQuery(oCmd)


                ' UPdateVersion59to60 acts only when it finds this exact string.
                oCmd.CommandText = "Update MasterSettings set Version='eTimeTrackLite 5.9'"
                MyExecuteNonQuery(oCmd)
            End If

            dtMData.Dispose()
            dtMData = Nothing
        End Sub
#End Region

#Region "Version 5.9 to 6.0 Conversion"
        ''' <summary>
        ''' Final link of the chain. It adds seven log-mapping columns to ParallelDatabaseDetails
        ''' and acts only once UPdateVersion58to59 has written the 5.9 string.
        ''' </summary>
        Public Shared Sub UPdateVersion59to60()
            setupDB()

            Dim dtMData As DataTable
            Dim oCmd As OleDbCommand
            Dim sVersion As String = ""
            Dim dr1 As DataRow
            oCmd = New OleDbCommand

            oCmd.CommandText = "select Version from MasterSettings"

            dtMData = New DataTable

            MyTableFill(oCmd, dtMData)
            If dtMData.Rows.Count > 0 Then
                sVersion = dtMData.Rows(0).Item("Version")

            End If

            If sVersion = "eTimeTrackLite 5.9" Then


                Select Case DBTypeCode
                    Case "123"
                        ' Oracle branch: a single ALTER adds all seven VARCHAR2(255) columns in
                        ' one parenthesised list.
                        oCmd.CommandText = "ALTER TABLE PARALLELDATABASEDETAILS ADD ( LOGTIME  VARCHAR2(255) , LOGDATETIME VARCHAR2(255) , LOGTIMEFORMAT VARCHAR2(255) , LOGDATETIMEFORMAT VARCHAR2(255) , LOGDATEFORMAT VARCHAR2(255) , INVALUE VARCHAR2(255) , OUTVALUE VARCHAR2(255)   )"
                        MyExecuteNonQuery(oCmd)


                    Case "789"
                        ' The SQL Server branch adds the same seven columns as nvarchar(255).
                        oCmd.CommandText = "ALTER TABLE ParallelDatabaseDetails ADD   LogTime nvarchar(255) ,LogDateTime nvarchar(255) ,LogTimeFormat nvarchar(255) ,LogDateTimeFormat nvarchar(255),LogDateFormat nvarchar(255),InValue nvarchar(255),OutValue nvarchar(255)"
                        MyExecuteNonQuery(oCmd)

                    Case "319"
                        ' The Access branch adds the same seven columns as text(255).
                        oCmd.CommandText = "ALTER TABLE ParallelDatabaseDetails ADD  Column LogTime text(255) ,LogDateTime text(255) ,LogTimeFormat text(255) ,LogDateTimeFormat text(255),LogDateFormat text(255),InValue text(255),OutValue text(255)"
                        MyExecuteNonQuery(oCmd)


                End Select

                ' Defaults for every existing row. LogTime and LogDateTime hold their own column
                ' names as text. All three format columns get the pattern 'yyyy-MM-dd HH:mm:ss',
                ' meaning a four-digit year, two-digit month and day, then 24-hour time with
                ' seconds. InValue and OutValue get 'in' and 'out'.
                oCmd.CommandText = "Update ParallelDatabaseDetails set LogTime='LogTime',LogDateTime='LogDateTime',LogTimeFormat='yyyy-MM-dd HH:mm:ss',LogDateTimeFormat='yyyy-MM-dd HH:mm:ss',LogDateFormat='yyyy-MM-dd HH:mm:ss',InValue='in',OutValue='out' "
                MyExecuteNonQuery(oCmd)


                ' Final version bump. None of these four subs looks for the 6.0 string, so calling
                ' any of them again leaves the schema as it is.
                oCmd.CommandText = "Update MasterSettings set Version='eTimeTrackLite 6.0'"
                MyExecuteNonQuery(oCmd)
            End If

            ' Disposed after the version check, whichever branch ran.
            dtMData.Dispose()
            dtMData = Nothing
        End Sub

#End Region
#End Region

    End Class
End Namespace
