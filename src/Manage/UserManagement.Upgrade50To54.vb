' Upgrades a stored database schema one release at a time, from 5.0 to 5.4, through four shared
' routines, one for each step. Each routine reads the Version text from the first row of
' MasterSettings and acts only when it exactly equals the label of the release before its target.
' It then adds columns or tables with DDL chosen by DBTypeCode, fills the new columns for rows
' that already exist, and last of all writes the next label into MasterSettings. Each routine
' checks the label its predecessor writes, so they must be called in ascending order. A call made
' out of order, or a second time, finds a label that does not match and changes nothing. Within
' each routine one OleDbCommand is reused, with its CommandText replaced before every execution.
Imports System.Data.OleDb
Imports System.Web.HttpUtility
Imports System.Text.RegularExpressions
Imports eTimeTrackLiteLibrary.GeneralEnumeratiors
Namespace Manage
Partial Public Class UserManagement
    Inherits DatabaseConnection
 
#Region "Upgradings"

#Region "Version 5.0 to 5.1"
    ''' <summary>
    ''' Moves a 5.0 database to 5.1. It adds an IsTaxable column to the two payslip tables and the
    ''' two salary structure tables, and an OpStamp column to Devices. It creates the
    ''' DeviceCommands, DeviceOperationLogs and DeviceOperationLogTypes tables, then seeds the log
    ''' type table with codes 0 to 32.
    ''' </summary>
    Public Shared Sub UPdateVersion50to51()
        setupDB()

        Dim TempTable As DataTable
        Dim TempCommand As OleDbCommand
        ' Stays empty when MasterSettings has no row, so the version test below fails and only the
        ' table disposal at the end runs.
        Dim CurrentVersion As String = ""

        TempCommand = New OleDbCommand
        TempCommand.CommandText = "select Version from MasterSettings"

        TempTable = New DataTable
        MyTableFill(TempCommand, TempTable)

        If TempTable.Rows.Count > 0 Then
            ' Only the first row is read for the check, even though the Update at the end, which
            ' has no WHERE clause, rewrites Version in every row.
            CurrentVersion = TempTable.Rows(0).Item("Version")
        End If

        ' Requires an exact match on the whole label. A database already at 5.1 or later skips the
        ' block, which keeps a repeat call from adding the same columns and seed rows again.
        If CurrentVersion = "eTimeTrackLite 5.0" Then

            ' DBTypeCode selects the SQL dialect for the DDL only. A value that matches none of
            ' the three cases runs no DDL, yet the shared Update and insert statements after End
            ' Select still run.
            Select Case DBTypeCode
                Case "123"
                    '5.0'
                    TempCommand.CommandText = "ALTER TABLE PayslipEarnings ADD  ISTAXABLE  NUMBER(10,0) "
                    ' In this dialect IsTaxable is NUMBER(10,0). Its values for existing rows are
                    ' set after End Select by statements shared by all branches.
                    MyExecuteNonQuery(TempCommand)

                    TempCommand.CommandText = "ALTER TABLE PayslipDeductions ADD  ISTAXABLE  NUMBER(10,0) "
                    MyExecuteNonQuery(TempCommand)

                    TempCommand.CommandText = "ALTER TABLE SalaryStructureDeductions ADD  ISTAXABLE  NUMBER(10,0) "
                    MyExecuteNonQuery(TempCommand)

                    TempCommand.CommandText = "ALTER TABLE SalaryStructureEarnings ADD  ISTAXABLE  NUMBER(10,0) "
                    MyExecuteNonQuery(TempCommand)

                    TempCommand.CommandText = "ALTER TABLE Devices ADD  OPSTAMP  Varchar(255)"
                    MyExecuteNonQuery(TempCommand)


                    ' These tables get no auto-numbered column in this dialect. Each key is
                    ' declared NOT NULL and is filled by a trigger created further down.
                    TempCommand.CommandText = "CREATE TABLE DEVICECOMMANDS (DEVICECOMMANDID NUMBER(10,0) NOT NULL ENABLE, TITLE VARCHAR(255), DEVICECOMMAND VARCHAR(4000), SERIALNUMBER VARCHAR(255) , STATUS VARCHAR(255) , TYPE VARCHAR(255) , CREATIONDATE DATE , EXECUTIONDATE DATE ,CONSTRAINT DEVICECOMMANDS_PK PRIMARY KEY (DEVICECOMMANDID))"
                    MyExecuteNonQuery(TempCommand)

                    TempCommand.CommandText = "CREATE TABLE DEVICEOPERATIONLOGS(DEVICEOPERATIONLOGID NUMBER(10,0) NOT NULL ENABLE, DEVICEOPERATIONLOGCODE NUMBER(10,0) , DEVICEOPERATIONLOGEXECUTEDON  DATE , SERIALNUMBER  VARCHAR(255) ,CONSTRAINT DEVICEOPERATIONLOGS_PK PRIMARY KEY (DEVICEOPERATIONLOGID))"
                    MyExecuteNonQuery(TempCommand)

                    TempCommand.CommandText = "CREATE TABLE DEVICEOPERATIONLOGTYPES(OPERATIONLOGTYPEID NUMBER(10,0) NOT NULL ENABLE, OPERATIONLOGTYPECODE NUMBER(10,0) , OPERATIONLOGTYPENAME VARCHAR(255) ,CONSTRAINT DEVICEOPERATIONLOGTYPES_PK PRIMARY KEY(OPERATIONLOGTYPEID))"
                    MyExecuteNonQuery(TempCommand)

                    ' Before each insert whose key is null, the trigger sets the key to the
                    ' current maximum plus one. NVL turns the NULL maximum of an empty table into
                    ' 0, so the first row gets 1, and a table holding ids 1 to 5 gives the next
                    ' row 6.
                    TempCommand.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_DEVICECOMMANDS"" BEFORE insert on ""DEVICECOMMANDS"" for each row  WHEN (new.DEVICECOMMANDID IS NULL) begin SELECT (SELECT NVL(MAX(DEVICECOMMANDID),0)+1  FROM DEVICECOMMANDS) INTO :new.DEVICECOMMANDID FROM   dual; end;"
                    MyExecuteNonQuery(TempCommand)

                    ' The trigger is enabled right after it is created, so that later inserts that
                    ' leave DEVICECOMMANDID out still receive a key.
                    TempCommand.CommandText = "ALTER TRIGGER  ""TGR_DEVICECOMMANDS"" ENABLE"
                    MyExecuteNonQuery(TempCommand)

                    ' Uses the same max-plus-one numbering for the operation log table.
                    TempCommand.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_DEVICEOPERATIONLOGS"" BEFORE insert on ""DEVICEOPERATIONLOGS"" for each row  WHEN (new.DEVICEOPERATIONLOGID IS NULL) begin SELECT (SELECT NVL(MAX(DEVICEOPERATIONLOGID),0)+1  FROM DEVICEOPERATIONLOGS) INTO :new.DEVICEOPERATIONLOGID FROM   dual; end;"
                    MyExecuteNonQuery(TempCommand)

                    TempCommand.CommandText = "ALTER TRIGGER  ""TGR_DEVICEOPERATIONLOGS"" ENABLE"
                    MyExecuteNonQuery(TempCommand)

                    ' The 33 seed inserts after End Select omit OPERATIONLOGTYPEID and depend on
                    ' this trigger to number them in this dialect.
                    TempCommand.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_DEVICEOPERATIONLOGTYPES"" BEFORE insert on ""DEVICEOPERATIONLOGTYPES"" for each row  WHEN (new.OPERATIONLOGTYPEID IS NULL) begin SELECT (SELECT NVL(MAX(OPERATIONLOGTYPEID),0)+1  FROM DEVICEOPERATIONLOGTYPES) INTO :new.OPERATIONLOGTYPEID FROM   dual; end;"
                    MyExecuteNonQuery(TempCommand)

                    TempCommand.CommandText = "ALTER TRIGGER  ""TGR_DEVICEOPERATIONLOGTYPES"" ENABLE"
                    MyExecuteNonQuery(TempCommand)

                ' Makes the same changes in a second dialect, with int for the flags and NVarchar
                ' for text.
                Case "789"

                    TempCommand.CommandText = "ALTER TABLE PayslipEarnings ADD  IsTaxable  int "
                    MyExecuteNonQuery(TempCommand)

                    TempCommand.CommandText = "ALTER TABLE PayslipDeductions ADD  IsTaxable  int "
                    MyExecuteNonQuery(TempCommand)

                    TempCommand.CommandText = "ALTER TABLE SalaryStructureDeductions ADD  IsTaxable  int "
                    MyExecuteNonQuery(TempCommand)

                    TempCommand.CommandText = "ALTER TABLE SalaryStructureEarnings ADD  IsTaxable  int "
                    MyExecuteNonQuery(TempCommand)

                    TempCommand.CommandText = "ALTER TABLE Devices  ADD  OpStamp  NVarchar(255)"
                    MyExecuteNonQuery(TempCommand)


                    ' identity(1,1) has the database number the keys itself, starting at 1 and
                    ' stepping by 1, so this branch needs no triggers.
                    TempCommand.CommandText = "CREATE TABLE DeviceCommands (DeviceCommandId Int identity(1,1), Title  NVarchar(255), DeviceCommand NVarchar(4000), SerialNumber NVarchar(255) , Status NVarchar(255) , Type NVarchar(255) , CreationDate Datetime , ExecutionDate Datetime,CONSTRAINT DeviceCommands_PK PRIMARY KEY (DeviceCommandId))"
                    MyExecuteNonQuery(TempCommand)

                    TempCommand.CommandText = "CREATE TABLE DeviceOperationLogs(DeviceOperationLogId Int identity(1,1), DeviceOperationLogCode  int, DeviceOperationLogExecutedOn Datetime , SerialNumber NvarChar(255),CONSTRAINT DeviceOperationLogs_PK PRIMARY KEY (DeviceOperationLogId))"
                    MyExecuteNonQuery(TempCommand)

                    TempCommand.CommandText = "CREATE TABLE DeviceOperationLogTypes(OperationLogTypeId Int identity(1,1), OperationLogTypeCode int , OperationLogTypeName nVarchar(255),CONSTRAINT DeviceOperationLogTypes_PK PRIMARY KEY (OperationLogTypeId))"
                    MyExecuteNonQuery(TempCommand)

                ' A third dialect, which uses the ADD Column form, bit for IsTaxable and Text(255)
                ' for strings.
                Case "319"
                    '5.0'
                    TempCommand.CommandText = "ALTER TABLE PayslipEarnings ADD Column IsTaxable bit "
                    MyExecuteNonQuery(TempCommand)

                    TempCommand.CommandText = "ALTER TABLE PayslipDeductions ADD Column IsTaxable bit "
                    MyExecuteNonQuery(TempCommand)

                    TempCommand.CommandText = "ALTER TABLE SalaryStructureDeductions ADD Column IsTaxable bit "
                    MyExecuteNonQuery(TempCommand)

                    TempCommand.CommandText = "ALTER TABLE SalaryStructureEarnings ADD Column IsTaxable bit "
                    MyExecuteNonQuery(TempCommand)

                    TempCommand.CommandText = "ALTER TABLE Devices ADD Column OpStamp Text(255) "
                    MyExecuteNonQuery(TempCommand)

                    ' AUTOINCREMENT keys let the seed inserts omit the id. DeviceCommand is memo
                    ' here, while the other branches cap it at 4000 characters.
                    TempCommand.CommandText = "CREATE TABLE DeviceCommands (DeviceCommandId AUTOINCREMENT Not Null Primary key, Title Text(255), DeviceCommand memo, SerialNumber Text(255) , Status Text(255) , Type Text(255) , CreationDate Datetime , ExecutionDate Datetime)"
                    MyExecuteNonQuery(TempCommand)

                    TempCommand.CommandText = "CREATE TABLE DeviceOperationLogs(DeviceOperationLogId AUTOINCREMENT Not Null Primary key, DeviceOperationLogCode  Number, DeviceOperationLogExecutedOn Datetime , SerialNumber Text(255)) "
                    MyExecuteNonQuery(TempCommand)

                    TempCommand.CommandText = "CREATE TABLE DeviceOperationLogTypes(OperationLogTypeId AUTOINCREMENT Not Null Primary key, OperationLogTypeCode int , OperationLogTypeName Text(255))"
                    MyExecuteNonQuery(TempCommand)
            End Select

            ' ALTER TABLE leaves the new IsTaxable column empty in rows that already exist. These
            ' four updates set it to 0 on every existing earning and deduction line, so none is
            ' left null.
            TempCommand.CommandText = "Update PayslipEarnings set IsTaxable=0"
            MyExecuteNonQuery(TempCommand)

            TempCommand.CommandText = "Update PayslipDeductions set IsTaxable=0"
            MyExecuteNonQuery(TempCommand)

            TempCommand.CommandText = "Update SalaryStructureDeductions set IsTaxable=0"
            MyExecuteNonQuery(TempCommand)

            TempCommand.CommandText = "Update SalaryStructureEarnings set IsTaxable=0"
            MyExecuteNonQuery(TempCommand)

            ' Seeds device operation codes 0 through 32 with their display names, one row per code
            ' and 33 rows in all. The id column is left out so that the trigger, identity or
            ' AUTOINCREMENT of the chosen dialect supplies it.
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(0,'Power On')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(1,'Power Off')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(2,'The Authentication is Failed')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(3,'Alarm')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(4,'Enter into the Main Menu')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(5,'Change The Setting')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(6,'Enroll a FingerPrint')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(7,'Enroll a Password')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(8,'Enroll a HID Card')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(9,'Delete a User')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(10,'Delete a FingerPrint')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(11,'Delete a Password')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(12,'Delete a RFID Card')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(13,'Clear the Data')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(14,'Create a MF Card')"
            MyExecuteNonQuery(TempCommand)

            ' The codes continue in strict sequence with no gaps, which keeps each
            ' OperationLogTypeCode unique within the seeded rows.
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(15,'Enroll a MF Card')"
            MyExecuteNonQuery(TempCommand)

            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(16,'Register  a MF Card')"
            MyExecuteNonQuery(TempCommand)

            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(17,'Delete The Registration of MF Card')"
            MyExecuteNonQuery(TempCommand)

            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(18,'Clear the MF Cards Content')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(19,'Move The Enroll Data into Card')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(20,'Coyp The Data in The Card to The Machine')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(21,'Set The Time')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(22,'Factory Setting')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(23,'Delete The In And Out Record')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(24,'Clear The Administrator Privilege')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(25,'Modify The Setting of Access Control Group')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(26,'Modify The Setting Of User Access Control')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(27,'Modify The Time Field Of Access Control')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(28,'Modify The Setting Of Unclock Combination')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(29,'Unclock')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(30,'Enroll a User')"
            MyExecuteNonQuery(TempCommand)
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(31,'Change The Finger Prints Attribute')"
            MyExecuteNonQuery(TempCommand)
            ' Code 32 is the last one seeded. A DeviceOperationLogCode outside 0 to 32 has no
            ' matching name in this table.
            TempCommand.CommandText = "insert into DeviceOperationLogTypes(OperationLogTypeCode,OperationLogTypeName) values(32,'Duress Alarm')"
            MyExecuteNonQuery(TempCommand)

            ' Written last, after the schema and seed steps. The 5.1 to 5.2 routine waits for this
            ' exact label, so it proceeds only after this block has run.
            TempCommand.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 5.1'"
            MyExecuteNonQuery(TempCommand)

        End If

        ' Reached whether or not the version matched, so the DataTable is disposed on both paths.
        TempTable.Dispose()
        TempTable = Nothing

    End Sub
#End Region


#Region "Version 5.1 to 5.2"
    ''' <summary>
    ''' Moves a 5.1 database to 5.2 by adding Grade, Team and IsRecieveNotification to Employees. It
    ''' acts only on the label written at the end of UPdateVersion50to51.
    ''' </summary>
    Public Shared Sub UPdateVersion51to52()
        setupDB()

        Dim TempTable As DataTable
        Dim TempCommand As OleDbCommand
        Dim CurrentVersion As String = ""

        TempCommand = New OleDbCommand
        TempCommand.CommandText = "select Version from MasterSettings"

        TempTable = New DataTable
        MyTableFill(TempCommand, TempTable)

        If TempTable.Rows.Count > 0 Then
            ' Reads the first row in the same way as the 5.0 step. A missing row leaves the label
            ' empty, and nothing is altered.
            CurrentVersion = TempTable.Rows(0).Item("Version")
        End If

        ' Any label other than 5.1 skips straight to disposal, so this routine is a no-op on a
        ' database that is older or already upgraded.
        If CurrentVersion = "eTimeTrackLite 5.1" Then

            Select Case DBTypeCode

                Case "123"

                    ' This dialect adds all three columns in one parenthesized ADD and uses
                    ' NUMBER(10,0) for the notification flag.
                    TempCommand.CommandText = "ALTER TABLE Employees ADD ( GRADE varchar2(255) , TEAM varchar2(255) , ISRECIEVENOTIFICATION NUMBER(10,0) )"
                    MyExecuteNonQuery(TempCommand)

                Case "789"

                    ' The second dialect lists the three columns after a single ADD without
                    ' parentheses.
                    TempCommand.CommandText = "ALTER TABLE Employees ADD  Grade nvarchar(255) ,  Team nvarchar(255) ,IsRecieveNotification int  "
                    MyExecuteNonQuery(TempCommand)


                Case "319"

                    ' One ADD Column statement adds all three columns, with bit for the
                    ' notification flag.
                    TempCommand.CommandText = "ALTER TABLE Employees ADD Column Grade text(255), Team nvarchar(255) ,IsRecieveNotification bit"
                    MyExecuteNonQuery(TempCommand)


            End Select

            ' Gives every existing employee an empty Grade and Team and a flag of 0, in place of
            ' the null values that ALTER TABLE leaves.
            TempCommand.CommandText = "Update Employees set Grade='',Team='',IsRecieveNotification=0"
            MyExecuteNonQuery(TempCommand)


            ' Writing this label is what allows UPdateVersion52to53 to act on its next call.
            TempCommand.CommandText = "Update MasterSettings set Version='eTimeTrackLite 5.2'"
            MyExecuteNonQuery(TempCommand)

        End If

        TempTable.Dispose()
        TempTable = Nothing

    End Sub

#End Region


#Region "Version 5.2 to 5.3"

    ''' <summary>
    ''' Moves a 5.2 database to 5.3. Employees gets a numeric HolidayGroup column and Holidays a
    ''' text HolidayGroups column.
    ''' </summary>
    Public Shared Sub UPdateVersion52to53()
        setupDB()

        Dim TempTable As DataTable
        Dim TempCommand As OleDbCommand
        Dim CurrentVersion As String = ""

        TempCommand = New OleDbCommand
        TempCommand.CommandText = "select Version from MasterSettings"

        TempTable = New DataTable
        MyTableFill(TempCommand, TempTable)

        If TempTable.Rows.Count > 0 Then
            CurrentVersion = TempTable.Rows(0).Item("Version")
        End If

        ' Acts only on the exact 5.2 label written by the previous step.
        If CurrentVersion = "eTimeTrackLite 5.2" Then

            Select Case DBTypeCode

                Case "123"

                    ' Two separate ALTER statements are issued per dialect, one for each table.
                    TempCommand.CommandText = "ALTER TABLE Employees ADD ( HOLIDAYGROUP  NUMBER(10,0) )"
                    MyExecuteNonQuery(TempCommand)

                    TempCommand.CommandText = "ALTER TABLE Holidays ADD ( HOLIDAYGROUPS  Varchar2(255) )"
                    MyExecuteNonQuery(TempCommand)

                Case "789"

                    TempCommand.CommandText = "ALTER TABLE Employees ADD  HolidayGroup int   "
                    MyExecuteNonQuery(TempCommand)

                    TempCommand.CommandText = "ALTER TABLE Holidays ADD  HolidayGroups nvarchar(255)   "
                    MyExecuteNonQuery(TempCommand)


                Case "319"

                    TempCommand.CommandText = "ALTER TABLE Employees ADD Column HolidayGroup Number"
                    MyExecuteNonQuery(TempCommand)
                    TempCommand.CommandText = "ALTER TABLE Holidays ADD Column HolidayGroups text(255)"
                    MyExecuteNonQuery(TempCommand)

            End Select

            ' Existing employees get HolidayGroup -1 and existing holidays an empty HolidayGroups
            ' string, so every pre-upgrade row starts from the same values.
            TempCommand.CommandText = "Update Employees set HolidayGroup =-1"
            MyExecuteNonQuery(TempCommand)

            TempCommand.CommandText = "Update Holidays set HolidayGroups =''"
            MyExecuteNonQuery(TempCommand)


            ' Written only after both column fills, so the 5.3 to 5.4 step will not run on a
            ' half-filled schema.
            TempCommand.CommandText = "Update MasterSettings set Version='eTimeTrackLite 5.3'"
            MyExecuteNonQuery(TempCommand)

        End If

        TempTable.Dispose()
        TempTable = Nothing

    End Sub

#End Region


#Region "Version 5.3 to 5.4"

    ''' <summary>
    ''' Moves a 5.3 database to 5.4 by adding six columns to Categories and a second begin and end
    ''' time pair to SpecialEntries.
    ''' </summary>
    Public Shared Sub UPdateVersion53to54()
        setupDB()

        Dim TempTable As DataTable
        Dim TempCommand As OleDbCommand
        Dim CurrentVersion As String = ""

        TempCommand = New OleDbCommand
        TempCommand.CommandText = "select Version from MasterSettings"

        TempTable = New DataTable
        MyTableFill(TempCommand, TempTable)

        If TempTable.Rows.Count > 0 Then
            CurrentVersion = TempTable.Rows(0).Item("Version")
        End If

        ' Runs only when the previous step has stamped the exact 5.3 label.
        If CurrentVersion = "eTimeTrackLite 5.3" Then

            Select Case DBTypeCode

                Case "123"

                    ' Each branch uses one statement per table. The grace, overtime and minute
                    ' fields are text columns in all three dialects, while the two PCalculate
                    ' flags are numeric or bit.
                    TempCommand.CommandText = "ALTER TABLE Categories ADD (  EarlyGoingGraceTime varchar2(255) , MaxOT varchar2(255), PCalculateHalfDay Number(10,0),PHalfDayMins varchar2(255) ,PCalculateAbsentDay Number(10,0) ,PAbsentDayMins varchar2(255) )"
                    MyExecuteNonQuery(TempCommand)

                    TempCommand.CommandText = "ALTER TABLE SpecialEntries ADD (  BeginTime2 varchar2(255) , EndTime2 varchar2(255))"
                    MyExecuteNonQuery(TempCommand)

                Case "789"

                    TempCommand.CommandText = "ALTER TABLE Categories ADD   EarlyGoingGraceTime nvarchar(255) ,MaxOT nvarchar(255), PCalculateHalfDay int,PHalfDayMins nvarchar(255) ,PCalculateAbsentDay int ,PAbsentDayMins nvarchar(255) "
                    MyExecuteNonQuery(TempCommand)

                    TempCommand.CommandText = "ALTER TABLE SpecialEntries ADD  BeginTime2 nvarchar(255) , EndTime2 nvarchar(255)"
                    MyExecuteNonQuery(TempCommand)

                Case "319"

                    ' In the ADD Column form, the Column keyword appears once, before the first of
                    ' the six new columns.
                    TempCommand.CommandText = "ALTER TABLE Categories ADD  Column EarlyGoingGraceTime Text(255) ,MaxOT text(255), PCalculateHalfDay bit ,PHalfDayMins text(255) ,PCalculateAbsentDay bit ,PAbsentDayMins text(255)"
                    MyExecuteNonQuery(TempCommand)

                    TempCommand.CommandText = "ALTER TABLE SpecialEntries ADD  Column BeginTime2 Text(255) , EndTime2 Text(255)"
                    MyExecuteNonQuery(TempCommand)


            End Select

            ' EarlyGoingGraceTime is copied from each category's own existing GraceTime column, so
            ' a category whose GraceTime is 10 also gets 10 here. The other five new columns start
            ' at 0.
            TempCommand.CommandText = "Update Categories set EarlyGoingGraceTime=GraceTime,MaxOT=0,PCalculateHalfDay=0,PHalfDayMins=0,PCalculateAbsentDay=0,PAbsentDayMins=0"
            MyExecuteNonQuery(TempCommand)

            ' The second time pair starts empty for every existing special entry.
            TempCommand.CommandText = "Update SpecialEntries set BeginTime2='',EndTime2=''"
            MyExecuteNonQuery(TempCommand)

            ' 5.4 is the last label these routines write, and no routine here checks for it.
            TempCommand.CommandText = "Update MasterSettings set Version='eTimeTrackLite 5.4'"
            MyExecuteNonQuery(TempCommand)

        End If

        ' Disposes the DataTable on both paths, whether or not the block ran.
        TempTable.Dispose()
        TempTable = Nothing

    End Sub

#End Region

#End Region


End Class
End Namespace
