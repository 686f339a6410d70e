' Upgrades an existing database schema one version step at a time, from the stored 6.0 version
' string up to 6.5, with one shared method per step. Each method reads the Version value from
' MasterSettings and acts only when it equals that step's exact source version. It then issues DDL
' chosen by DBTypeCode, runs shared data updates, and finally writes the next version string.
' Because each step tests for the string the previous step writes, the steps must be called in
' ascending order, and any step called on a database at another version does nothing. Option
' Strict Off lets DataRow field values be assigned straight to String and Integer variables
' through implicit conversion.
Option Strict Off
Imports System.Data.OleDb
Imports System.Math
Imports System


Namespace Manage
Partial Public Class UserManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Moves a 6.0 database to 6.1. It adds the parallel export settings table, the access card and
    ''' card-device tables, a card column on visitor logs and a DataField9/Format9 pair. It seeds
    ''' defaults and rewrites each category's Saturday label into a list of Saturday ordinals.
    ''' </summary>
    Public Shared Sub UPdateVersion60to61()
        setupDB()
        Dim DBVersion As String = ""
        Dim cmd As OleDbCommand = New OleDbCommand()
        Dim TI As DataTable
        ' Only the first returned row is read, so MasterSettings is treated as holding a single
        ' settings row.
        cmd.CommandText = "select Version from MasterSettings"
        TI = New DataTable
        MyTableFill(cmd, TI)
        ' If MasterSettings is empty, DBVersion stays empty, the guard below fails and the whole
        ' step is skipped.
        If TI.Rows.Count > 0 Then
            DBVersion = TI.Rows(0).Item("Version")
        End If
        ' This is an exact-match guard. Once this step has written 6.1, a second call fails the
        ' test, so tables are not created twice.
        If DBVersion = "eTimeTrackLite 6.0" Then
            ' Each Case makes the same logical schema change in its own SQL dialect. A DBTypeCode
            ' that matches no Case skips all of this DDL, but the shared insert and updates after
            ' End Select still run.
            Select Case DBTypeCode
                Case "123"
                    ' This branch uses VARCHAR2/NUMBER syntax. Every column is nullable and the
                    ' table has no key; the insert after End Select gives it one default row.
                    cmd.CommandText = "CREATE TABLE PARALLELATTLOGEXPORTDETAILS(ISPARALLELDATABASEDOWLOAD  NUMBER(10,0) , DATABASETYPE VARCHAR2(255) , SERVICE VARCHAR2(255) , PORT VARCHAR2(255) , SERVERNAME VARCHAR2(255) ,DATABASENAME VARCHAR2(255) , DATABASEUSERNAME VARCHAR2(255) , DATABASEPASSWORD VARCHAR2(255) , TABLENAME VARCHAR2(255) ,DBPATH VARCHAR2(255), ATTENDANCEDATE VARCHAR2(255) ,ATTENDANCEDATEFORMAT VARCHAR2(255),EMPLOYEECODE VARCHAR2(255),COMPANY VARCHAR2(255),CATEGORY VARCHAR2(255),DEPARTMENT VARCHAR2(255),DESIGNATION VARCHAR2(255),EMPLOYEMENTTYPE VARCHAR2(255),INDATE VARCHAR2(255),INDATEFORMAT VARCHAR2(255),INTIME VARCHAR2(255),INTIMEFORMAT VARCHAR2(255),INDEVICE VARCHAR2(255),INLOCATION VARCHAR2(255),OUTDATE VARCHAR2(255),OUTDATEFORMAT VARCHAR2(255),OUTTIME VARCHAR2(255),OUTTIMEFORMAT VARCHAR2(255),OUTDEVICE VARCHAR2(255),OUTLOCATION VARCHAR2(255),STATUS VARCHAR2(255),STATUSCODE VARCHAR2(255),DURATION VARCHAR2(255),LATEBY VARCHAR2(255),EARLYBY VARCHAR2(255),OVERTIME VARCHAR2(255),ISONLEAVE VARCHAR2(255),LEAVETYPE VARCHAR2(255),ISONOD VARCHAR2(255),ODDURATION VARCHAR2(255),PUNCHRECORDS VARCHAR2(255),SHIFTNAME VARCHAR2(255),ISRESERVEDFIELD1 NUMBER(10,0) ,ISRESERVEDFIELD2 NUMBER(10,0) ,ISRESERVEDFIELD3 NUMBER(10,0), RESERVEDFIELD1 VARCHAR2(255) , RESERVEDFIELD1VALUE VARCHAR2(255) , RESERVEDFIELD2 VARCHAR2(255), RESERVEDFIELD2VALUE VARCHAR2(255),RESERVEDFIELD3 VARCHAR2(255), RESERVEDFIELD3VALUE VARCHAR2(255)) "
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE TABLE ACCESSCARDS ( ACCESSCARDID   NUMBER(10,0) NOT NULL ENABLE, ACCESSCARDNUMBER VARCHAR2(255), ACCESSCARDNAME VARCHAR2(255), DESCRIPTION  VARCHAR2(500))"
                    MyExecuteNonQuery(cmd)
                    ' This dialect gets no identity column here, so the trigger supplies
                    ' ACCESSCARDID when an insert leaves it NULL. On an empty table NVL turns MAX
                    ' into 0, giving 1; if the current maximum is 7, the new row gets 8.
                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_ACCESSCARDS"" BEFORE insert on ""ACCESSCARDS"" for each row  WHEN (new.ACCESSCARDID IS NULL) begin SELECT (SELECT NVL(MAX(ACCESSCARDID),0)+1  FROM ACCESSCARDS) INTO :new.ACCESSCARDID FROM   dual; end;"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE TABLE ACCESSCARDDEVICES ( ACCESSCARDDEVICEID NUMBER(10,0) NOT NULL ENABLE,ACCESSCARDID NUMBER(10,0),DEVICEID NUMBER(10,0),  FROMDATE DATE, TODATE DATE,BEGINTIME VARCHAR2(255),ENDTIME VARCHAR2(255),TIMEZONEINDEX NUMBER(10,0))"
                    MyExecuteNonQuery(cmd)
                    ' Numbers ACCESSCARDDEVICEID with the same MAX+1 rule as the access card
                    ' trigger.
                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_ACCESSCARDDEVICES"" BEFORE insert on ""ACCESSCARDDEVICES"" for each row  WHEN (new.ACCESSCARDDEVICEID IS NULL) begin SELECT (SELECT NVL(MAX(ACCESSCARDDEVICEID),0)+1  FROM ACCESSCARDDEVICES) INTO :new.ACCESSCARDDEVICEID FROM   dual; end;"
                    MyExecuteNonQuery(cmd)

                    ' Existing rows start with NULL in this column until the shared update further
                    ' down sets it.
                    cmd.CommandText = "ALTER TABLE VISITORLOGS ADD ( ACCESSCARDID  NUMBER(10,0))"
                    MyExecuteNonQuery(cmd)

                    ' Adds DataField9 and Format9 as a pair; the other two branches add the same
                    ' pair in their own syntax.
                    cmd.CommandText = "ALTER TABLE LOGRECORDFORMAT ADD ( DATAFIELD9  VARCHAR2(255) , FORMAT9 VARCHAR2(255) )"
                    MyExecuteNonQuery(cmd)

                Case "789"
                    cmd.CommandText = "Create Table ParallelAttLogExportDetails(IsParallelDatabaseDowload  INT , DatabaseType NVARCHAR(255) , Service NVARCHAR(255) , Port NVARCHAR(255) , ServerName NVARCHAR(255) ,DatabaseName NVARCHAR(255) , DatabaseUserName NVARCHAR(255) , DatabasePassword NVARCHAR(255) , TableName NVARCHAR(255) ,DBPath NVARCHAR(255), AttendanceDate NVARCHAR(255) ,AttendanceDateFormat NVARCHAR(255) ,EmployeeCode NVARCHAR(255) ,Company NVARCHAR(255) ,Category NVARCHAR(255) ,Department NVARCHAR(255) ,Designation NVARCHAR(255) ,EmployementType NVARCHAR(255) ,InDate NVARCHAR(255) ,InDateFormat NVARCHAR(255) ,InTime NVARCHAR(255) ,InTimeFormat NVARCHAR(255) ,InDevice NVARCHAR(255) ,InLocation NVARCHAR(255) ,OutDate NVARCHAR(255) ,OutDateFormat NVARCHAR(255) ,OutTime NVARCHAR(255) ,OutTimeFormat NVARCHAR(255) ,OutDevice NVARCHAR(255) ,OutLocation NVARCHAR(255) ,Status NVARCHAR(255) ,StatusCode NVARCHAR(255) ,Duration NVARCHAR(255) ,LateBy NVARCHAR(255) ,EarlyBy NVARCHAR(255) ,OverTime NVARCHAR(255) ,IsOnLeave NVARCHAR(255) ,LeaveType NVARCHAR(255) ,IsOnOD NVARCHAR(255) ,ODDuration NVARCHAR(255) ,PunchRecords NVARCHAR(255) ,ShiftName NVARCHAR(255) , IsReservedField1 INT ,IsReservedField2 INT ,IsReservedField3 INT, ReservedField1 NVARCHAR(255) , ReservedField1Value NVARCHAR(255) , ReservedField2 NVARCHAR(255), ReservedField2Value NVARCHAR(255),ReservedField3 NVARCHAR(255), ReservedField3Value NVARCHAR(255))"
                    MyExecuteNonQuery(cmd)

                    ' With identity(1,1) the database numbers AccessCardId itself, starting at 1,
                    ' and the named constraint makes it the primary key, so no trigger is needed.
                    cmd.CommandText = "CREATE TABLE AccessCards ( AccessCardId   Int identity(1,1), AccessCardNumber nvarchar(255), AccessCardName nvarchar(255), Description  nvarchar(500),CONSTRAINT AccessCards_PK PRIMARY KEY (AccessCardId))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE TABLE AccessCardDevices ( AccessCardDeviceId Int identity(1,1),AccessCardId Int,DeviceId Int,  FromDate DateTime, Todate DateTime,BeginTime nvarchar(255),EndTime nvarchar(255),TimeZoneIndex Int,CONSTRAINT AccessCardDevices_PK PRIMARY KEY (AccessCardDeviceId))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE VisitorLogs ADD   AccessCardId int "
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE LogRecordFormat ADD   DataField9 nvarchar(255) ,Format9 nvarchar(255)"
                    MyExecuteNonQuery(cmd)

                Case "319"
                    cmd.CommandText = "Create Table ParallelAttLogExportDetails(IsParallelDatabaseDowload  Number , DatabaseType Text (255) , Service Text (255) , Port Text (255) , ServerName Text (255) ,DatabaseName Text (255) , DatabaseUserName Text (255) , DatabasePassword Text (255) , TableName Text (255) ,DBPath Text (255) , AttendanceDate Text (255) ,AttendanceDateFormat Text (255) ,EmployeeCode Text (255) ,Company Text (255) ,Category Text (255) ,Department Text (255) ,Designation Text (255) ,EmployementType Text (255) ,InDate Text (255) ,InDateFormat Text (255) ,InTime Text (255) ,InTimeFormat Text (255) ,InDevice Text (255) ,InLocation Text (255) ,OutDate Text (255) ,OutDateFormat Text (255) ,OutTime Text (255) ,OutTimeFormat Text (255) ,OutDevice Text (255) ,OutLocation Text (255) ,Status Text (255)  ,StatusCode Text (255) ,Duration Text (255) ,LateBy Text (255) ,EarlyBy Text (255) ,OverTime Text (255) ,IsOnLeave Text (255) ,LeaveType Text (255) ,IsOnOD Text (255) ,ODDuration Text (255) ,PunchRecords Text (255) ,ShiftName Text (255) ,IsReservedField1 Number ,IsReservedField2 Number ,IsReservedField3 Number, ReservedField1 Text (255) , ReservedField1Value Text(255) , ReservedField2 Text(255), ReservedField2Value Text(255),ReservedField3 Text(255), ReservedField3Value Text(255))  "
                    MyExecuteNonQuery(cmd)

                    ' AUTOINCREMENT numbers the key here. Description is limited to 255
                    ' characters, whereas the other two branches allow 500.
                    cmd.CommandText = "CREATE TABLE AccessCards ( AccessCardId   AUTOINCREMENT Not Null Primary key, AccessCardNumber Text (255), AccessCardName Text (255), Description  Text (255))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE TABLE AccessCardDevices ( AccessCardDeviceId   AUTOINCREMENT Not Null Primary key,AccessCardId Number,DeviceId Number,  FromDate DateTime, Todate DateTime,BeginTime Text (255),EndTime Text (255),TimeZoneIndex Number)"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE VisitorLogs ADD   AccessCardId int "
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE LogRecordFormat ADD  Column DataField9 text(255) ,Format9 text(255)"
                    MyExecuteNonQuery(cmd)

            End Select

            ' Runs for every dialect once the table exists and seeds exactly one settings row.
            ' Flag columns get '0' and text columns a single space, with 'Oracle', 'XE', '1521'
            ' and 'Localhost' as the preset type, service, port and server.
            cmd.CommandText = "Insert Into ParallelAttLogExportDetails(IsParallelDatabaseDowload,DatabaseType,Service,Port,ServerName,DatabaseName,DatabaseUserName,DatabasePassword,TableName,DBPath,AttendanceDate,AttendanceDateFormat,EmployeeCode,Company,Category,Department,Designation,EmployementType,InDate,InDateFormat,InTime,InTimeFormat,InDevice,InLocation,OutDate,OutDateFormat,OutTime,OutTimeFormat,OutDevice,OutLocation,Status,StatusCode,Duration,LateBy,EarlyBy,OverTime,IsOnLeave,LeaveType,IsOnOD,ODDuration,PunchRecords,ShiftName,IsReservedField1,IsReservedField2,IsReservedField3,ReservedField1,ReservedField1Value,ReservedField2,ReservedField2Value,ReservedField3,ReservedField3Value) values('0','Oracle','XE','1521','Localhost',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ','0','0','0',' ',' ',' ',' ',' ',' ')"
            MyExecuteNonQuery(cmd)


            ' Gives every existing visitor log an AccessCardId of 0 instead of leaving the new
            ' column NULL.
            cmd.CommandText = "Update  VisitorLogs set AccessCardId='0'"
            MyExecuteNonQuery(cmd)

            'update category saturdays
            Dim cmdWeekoffData As OleDbCommand = New OleDbCommand()
            ' Reads each category's WhichSaturday label so it can be rewritten into a
            ' comma-terminated list of Saturday ordinals within the month.
            cmdWeekoffData.CommandText = "select CategoryId,WhichSaturday from Categories"
            Dim WeekoffDataValue As String = ""
            Dim WeekoffDataCategory As Integer = 0
            TI = New DataTable
            MyTableFill(cmdWeekoffData, TI)

            Dim i As Integer
            ' With no categories the loop makes no passes. Each pass builds its own command and
            ' disposes it at the end.
            For i = 0 To TI.Rows.Count - 1
                WeekoffDataValue = TI.Rows(i).Item("WhichSaturday")
                WeekoffDataCategory = TI.Rows(i).Item("CategoryId")
                Dim cmdnew As OleDbCommand = New OleDbCommand()
                ' Maps each label to ordinals: for example, 'Every' becomes '1,2,3,4,5,',
                ' 'Alt(1,3,5)' becomes '1,3,5,' and '3rd' becomes '3,'. A value matching none of
                ' the eight labels, including one already in list form, is left unchanged.
                If WeekoffDataValue = "Every" Then
                    ' CategoryId is an Integer concatenated into the WHERE clause, so each update
                    ' touches only that category's row.
                    cmdnew.CommandText = "Update Categories  set WhichSaturday='1,2,3,4,5,' where CategoryId=" & WeekoffDataCategory
                    MyExecuteNonQuery(cmdnew)
                ElseIf WeekoffDataValue = "Alt(2,4)" Then
                    cmdnew.CommandText = "Update Categories  set WhichSaturday='2,4,' where CategoryId=" & WeekoffDataCategory
                    MyExecuteNonQuery(cmdnew)
                ElseIf WeekoffDataValue = "Alt(1,3,5)" Then
                    cmdnew.CommandText = "Update Categories  set WhichSaturday='1,3,5,' where CategoryId=" & WeekoffDataCategory
                    MyExecuteNonQuery(cmdnew)
                ElseIf WeekoffDataValue = "1st" Then
                    cmdnew.CommandText = "Update Categories  set WhichSaturday='1,' where CategoryId=" & WeekoffDataCategory
                    MyExecuteNonQuery(cmdnew)
                ElseIf WeekoffDataValue = "2nd" Then
                    cmdnew.CommandText = "Update Categories  set WhichSaturday='2,' where CategoryId=" & WeekoffDataCategory
                    MyExecuteNonQuery(cmdnew)
                ElseIf WeekoffDataValue = "3rd" Then
                    cmdnew.CommandText = "Update Categories  set WhichSaturday='3,' where CategoryId=" & WeekoffDataCategory
                    MyExecuteNonQuery(cmdnew)
                ElseIf WeekoffDataValue = "4th" Then
                    cmdnew.CommandText = "Update Categories  set WhichSaturday='4,' where CategoryId=" & WeekoffDataCategory
                    MyExecuteNonQuery(cmdnew)
                ElseIf WeekoffDataValue = "5th" Then
                    cmdnew.CommandText = "Update Categories  set WhichSaturday='5,' where CategoryId=" & WeekoffDataCategory
                    MyExecuteNonQuery(cmdnew)
                End If
                cmdnew.Dispose()
            Next


            ' Written last, after every statement of this step has been issued; this is the value
            ' UPdateVersion61to62 looks for.
            cmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 6.1'"
            MyExecuteNonQuery(cmd)

        End If
        ' On the upgrade path TI refers to the categories table filled in the loop setup;
        ' otherwise it is the version table. Either way it is the last table filled and is
        ' released here.
        TI.Dispose()
        TI = Nothing
    End Sub

    ''' <summary>
    ''' Moves 6.1 to 6.2 by adding a 50-character LastModifiedBy column to Employees, EmployeeShift,
    ''' LeaveEntries and SpecialEntries, then filling it on existing rows.
    ''' </summary>
    Public Shared Sub UPdateVersion61to62()
        setupDB()
        Dim DBVersion As String = ""
        Dim cmd As OleDbCommand = New OleDbCommand()
        Dim TI As DataTable
        cmd.CommandText = "select Version from MasterSettings"
        TI = New DataTable
        MyTableFill(cmd, TI)
        If TI.Rows.Count > 0 Then
            DBVersion = TI.Rows(0).Item("Version")
        End If
        ' Acts only when the stored version is exactly the 6.1 string that UPdateVersion60to61
        ' writes.
        If DBVersion = "eTimeTrackLite 6.1" Then
            Select Case DBTypeCode
                Case "123"
                    cmd.CommandText = "ALTER TABLE EMPLOYEES ADD ( LASTMODIFIEDBY  VARCHAR2(50))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE EMPLOYEESHIFT ADD ( LASTMODIFIEDBY  VARCHAR2(50))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE LEAVEENTRIES ADD ( LASTMODIFIEDBY  VARCHAR2(50))"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE SPECIALENTRIES ADD ( LASTMODIFIEDBY  VARCHAR2(50))"
                    MyExecuteNonQuery(cmd)

                Case "789"
                    cmd.CommandText = "ALTER TABLE Employees ADD   LastModifiedBy nvarchar(50) "
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE EmployeeShift ADD   LastModifiedBy nvarchar(50) "
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE LeaveEntries ADD   LastModifiedBy nvarchar(50) "
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE SpecialEntries ADD   LastModifiedBy nvarchar(50) "
                    MyExecuteNonQuery(cmd)

                Case "319"
                    cmd.CommandText = "ALTER TABLE Employees ADD LastModifiedBy text(50) "
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE EmployeeShift ADD LastModifiedBy text(50) "
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE LeaveEntries ADD LastModifiedBy text(50) "
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE SpecialEntries ADD  LastModifiedBy text(50) "
                    MyExecuteNonQuery(cmd)

            End Select
            ' These four updates sit outside the Select, so they run for every DBTypeCode, and
            ' every existing row gets an empty string in the new column.
            cmd.CommandText = "Update  Employees set LastModifiedBy=''"
            MyExecuteNonQuery(cmd)

            cmd.CommandText = "Update  EmployeeShift set LastModifiedBy=''"
            MyExecuteNonQuery(cmd)

            cmd.CommandText = "Update  LeaveEntries set LastModifiedBy=''"
            MyExecuteNonQuery(cmd)

            cmd.CommandText = "Update  SpecialEntries set LastModifiedBy=''"
            MyExecuteNonQuery(cmd)

            ' The version bump comes after the column fills, so the step is marked done only once
            ' those statements have been issued.
            cmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 6.2'"
            MyExecuteNonQuery(cmd)

        End If
        TI.Dispose()
        TI = Nothing
    End Sub

    ''' <summary>
    ''' Moves 6.2 to 6.3 by creating a table for device error messages, keyed by an automatically
    ''' numbered id.
    ''' </summary>
    Public Shared Sub UPdateVersion62to63()
        setupDB()
        Dim DBVersion As String = ""
        Dim cmd As OleDbCommand = New OleDbCommand()
        Dim TI As DataTable
        cmd.CommandText = "select Version from MasterSettings"
        TI = New DataTable
        MyTableFill(cmd, TI)
        If TI.Rows.Count > 0 Then
            DBVersion = TI.Rows(0).Item("Version")
        End If
        If DBVersion = "eTimeTrackLite 6.2" Then
            Select Case DBTypeCode
                Case "123"
                    ' This branch's table has no CreatedDate column. Its key is filled by the
                    ' trigger that follows, using the same MAX+1 rule as the access card tables.
                    cmd.CommandText = "CREATE TABLE DEVICEERRORMESSAGES ( DEVICEERRORMESSAGEID   NUMBER(10,0) NOT NULL ENABLE, SERIALNUMBER VARCHAR2(255), ERRORMESSAGE VARCHAR2(255), LOGSTREAM  VARCHAR2(3000))"
                    MyExecuteNonQuery(cmd)
                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_DEVICEERRORMESSAGES"" BEFORE insert on ""DEVICEERRORMESSAGES"" for each row  WHEN (new.DEVICEERRORMESSAGEID IS NULL) begin SELECT (SELECT NVL(MAX(DEVICEERRORMESSAGEID),0)+1  FROM DEVICEERRORMESSAGES) INTO :new.DEVICEERRORMESSAGEID FROM   dual; end;"
                    MyExecuteNonQuery(cmd)

                Case "789"
                    ' Column sizes differ by branch. Here SerialNumber is 50, ErrorMessage 500 and
                    ' LogStream 4000; the VARCHAR2 branch uses 255 and 3000, and the Text branch
                    ' uses 255 for all.
                    cmd.CommandText = "CREATE TABLE DeviceErrorMessages ( DeviceErrorMessageId   Int identity(1,1), SerialNumber nvarchar(50), ErrorMessage nvarchar(500), LogStream  nvarchar(4000), CreatedDate  nvarchar(50) CONSTRAINT DeviceErrorMessages_PK PRIMARY KEY (DeviceErrorMessageId))"
                    MyExecuteNonQuery(cmd)

                Case "319"
                    cmd.CommandText = "CREATE TABLE DeviceErrorMessages ( DeviceErrorMessageId   AUTOINCREMENT Not Null Primary key, SerialNumber Text (255), ErrorMessage Text (255), LogStream  Text (255), CreatedDate  Text (255))"
                    MyExecuteNonQuery(cmd)

            End Select

            ' This step has no data changes, so the version bump follows the DDL directly.
            cmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 6.3'"
            MyExecuteNonQuery(cmd)

        End If
        TI.Dispose()
        TI = Nothing
    End Sub


    ''' <summary>
    ''' Moves 6.3 to 6.4 by adding per-category half-day settings for late arrival and early
    ''' leaving, then giving every category 0 in all four.
    ''' </summary>
    Public Shared Sub UPdateVersion63to64()
        setupDB()
        Dim DBVersion As String = ""
        Dim cmd As OleDbCommand = New OleDbCommand()
        Dim TI As DataTable
        cmd.CommandText = "select Version from MasterSettings"
        TI = New DataTable
        MyTableFill(cmd, TI)
        If TI.Rows.Count > 0 Then
            DBVersion = TI.Rows(0).Item("Version")
        End If

        If DBVersion = "eTimeTrackLite 6.3" Then
            Select Case DBTypeCode
                Case "123"
                    ' The two flags are numeric and the two minute thresholds are text, as in the
                    ' other branches.
                    cmd.CommandText = "ALTER TABLE CATEGORIES ADD ( MARKHALFDAYFORLATE NUMBER(10,0) ,MARKHALFDAYFOREARLYGOING NUMBER(10,0) ,HALFDAYLATEBYMINS VARCHAR2(255) ,HALFDAYEARLYGOINGMINS VARCHAR2(255))"
                    MyExecuteNonQuery(cmd)

                Case "789"
                    cmd.CommandText = "ALTER TABLE Categories ADD MarkHalfDayForLate int NULL,MarkHalfdayForEarlyGoing int NULL,HalfDayLateByMins nvarchar(255) NULL,HalfDayEarlyGoingMins nvarchar(255) NULL"
                    MyExecuteNonQuery(cmd)

                Case "319"
                    ' Here the flags are YesNo columns and the thresholds Text(25), so the 0
                    ' written below stores No.
                    cmd.CommandText = "ALTER TABLE Categories ADD MarkHalfDayForLate YesNo,MarkHalfdayForEarlyGoing YesNo,HalfDayLateByMins Text(25),HalfDayEarlyGoingMins Text(25)"
                    MyExecuteNonQuery(cmd)

            End Select
            ' A second Select on the same code sets defaults only after the columns exist, and an
            ' unmatched DBTypeCode does nothing here either. The thresholds are written as the
            ' text '0' to match their column types.
            Select Case DBTypeCode
                Case "123"
                    cmd.CommandText = "Update CATEGORIES SET MARKHALFDAYFORLATE = 0 ,MARKHALFDAYFOREARLYGOING = 0 ,HALFDAYLATEBYMINS = '0' ,HALFDAYEARLYGOINGMINS = '0' "
                    MyExecuteNonQuery(cmd)

                Case "789"
                    cmd.CommandText = "Update Categories set MarkHalfDayForLate=0,MarkHalfdayForEarlyGoing = 0,HalfDayLateByMins = '0',HalfDayEarlyGoingMins = '0'"
                    MyExecuteNonQuery(cmd)

                Case "319"
                    cmd.CommandText = "Update Categories set MarkHalfDayForLate=0,MarkHalfdayForEarlyGoing = 0,HalfDayLateByMins = '0',HalfDayEarlyGoingMins = '0'"
                    MyExecuteNonQuery(cmd)

            End Select
            ' The version is set only after both the column additions and their defaults.
            cmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 6.4'"
            MyExecuteNonQuery(cmd)

        End If
        TI.Dispose()
        TI = Nothing
    End Sub

    ''' <summary>
    ''' Moves 6.4 to 6.5 by adding subject and body text columns for the half-day memo to
    ''' MasterSettings and filling them with default wording.
    ''' </summary>
    Public Shared Sub UPdateVersion64to65()
        setupDB()
        Dim DBVersion As String = ""
        Dim cmd As OleDbCommand = New OleDbCommand()
        Dim TI As DataTable
        cmd.CommandText = "select Version from MasterSettings"
        TI = New DataTable
        MyTableFill(cmd, TI)
        If TI.Rows.Count > 0 Then
            DBVersion = TI.Rows(0).Item("Version")
        End If

        ' Same guard pattern as the earlier steps, now requiring the 6.4 string.
        If DBVersion = "eTimeTrackLite 6.4" Then
            Select Case DBTypeCode
                Case "123"
                    ' This branch and the NVARCHAR branch allow up to 4000 characters per column;
                    ' the third branch uses memo columns.
                    cmd.CommandText = "ALTER TABLE MASTERSETTINGS ADD (MEMOHALFDAYFORLATEEARLYSUBJECT VARCHAR2(4000) ,MEMOHALFDAYFORLATEEARLYTEXT VARCHAR2(4000))"
                    MyExecuteNonQuery(cmd)

                Case "789"
                    cmd.CommandText = "ALTER TABLE MasterSettings ADD MemoHalfDayForLateEarlySubject nvarchar(4000) NULL,MemoHalfDayForLateEarlyText nvarchar(4000) NULL"
                    MyExecuteNonQuery(cmd)

                Case "319"
                    cmd.CommandText = "ALTER TABLE MasterSettings ADD MemoHalfDayForLateEarlySubject memo,MemoHalfDayForLateEarlyText memo"
                    MyExecuteNonQuery(cmd)

            End Select
            ' This update is shared by every dialect and has no WHERE clause, so every
            ' MasterSettings row receives the default subject and body.
            cmd.CommandText = "Update MASTERSETTINGS SET MEMOHALFDAYFORLATEEARLYSUBJECT = 'HALF DAY FOR LATE-COMING/EARLY-GOING NOTICE/MEMO.',MEMOHALFDAYFORLATEEARLYTEXT = 'It has been observed from the Attendance Record that you were late coming/early going unauthorisedly i.e. without permission on below said attendance date. Hence, we have marked you as Half day.' "
            MyExecuteNonQuery(cmd)

            ' 6.5 is the last version this file writes, so calling any step here on a 6.5 database
            ' changes nothing.
            cmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 6.5'"
            MyExecuteNonQuery(cmd)

        End If
        TI.Dispose()
        TI = Nothing
    End Sub

End Class
End Namespace
