' Moves the MasterSettings Version value step by step from "eTimeTrackLite 9.5" to "eTimeTrackLite
' 10.2", running the schema changes each step needs in one of three SQL dialects chosen by
' DBTypeCode. Each step calls setupDB and reads the first MasterSettings row. It acts only when
' Version equals the exact string the previous step writes, and it finishes by writing its own
' target version. Calling the four steps in order therefore takes a 9.5 database to 10.2 in one
' pass, while calling a step again or out of order does nothing. DDL errors are caught and
' ignored, so a rerun on a partly upgraded schema still reaches the version update, which has no
' Try around it.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System
Imports System.Data.OleDb
Imports System.Management
Imports System.IO
Imports System.Math


Namespace Manage

    Partial Public Class UserManagement
        Inherits DatabaseConnection

        ''' <summary>
        ''' Adds the TransactionsDump and UsersDump tables, each with an id, a name, a large text
        ''' body and a creation date, then sets Version to 9.8.
        ''' </summary>
        Public Shared Sub UPdateVersion95to98()
            setupDB()
            Dim cmd As OleDbCommand
            Dim dr As System.Data.DataTable
            Dim licversion, employeeLimit As String
            licversion = ""
            employeeLimit = ""
            cmd = New OleDbCommand
            ' For "319" only Version is selected, so the C15 lookup below throws and employeeLimit
            ' stays empty. The other codes read both columns.
            If DBTypeCode = "319" Then
                cmd.CommandText = "select Version from MasterSettings"
            Else
                cmd.CommandText = "select Version,C15 from MasterSettings"
            End If
            dr = New System.Data.DataTable
            MyTableFill(cmd, dr)
            ' With no rows, licversion stays "", so no upgrade step runs and only the table is
            ' disposed.
            If dr.Rows.Count > 0 Then
                licversion = dr.Rows(0).Item("Version")
                Try
                    ' The Try also covers a DBNull C15, which cannot be converted to String, so
                    ' employeeLimit is left empty in that case as well.
                    employeeLimit = dr.Rows(0).Item("C15")
                Catch exp As Exception
                    employeeLimit = ""
                End Try

            End If
            ' Only this exact version string triggers the step. Any other value, including one
            ' this step has already written, skips straight to disposing the table.
            If licversion = "eTimeTrackLite 9.5" Then
                Dim StrSQL As String = ""
                ' Each Case builds the same two tables in a different SQL dialect. A DBTypeCode
                ' matching none of them creates nothing but still gets the version update below.
                Select Case DBTypeCode
                    Case "123"
                        'created new TransactionsDump and UsersDump tables
                        Dim qry As String
                        ' This branch has no identity column, so the key is NOT NULL and is filled
                        ' by the trigger created next. If CREATE TABLE fails, for instance because
                        ' the table already exists, the Try jumps past the trigger statements too.
                        qry = "CREATE TABLE TransactionsDump(DeviceTransactionId NUMBER(10,0) NOT NULL ENABLE, DeviceTransactionName VARCHAR2(255),DeviceTransactionData CLOB,CreatedDate DATE,Constraint TransactionsDump_PK Primary Key (DeviceTransactionId))"
                        cmd.CommandText = qry
                        Try
                            MyExecuteNonQuery(cmd)
                            ' On an insert with a null id, the trigger takes the current maximum
                            ' plus one. Ids 1, 2 and 5 give 6, and an empty table gives
                            ' NVL(NULL,0)+1 = 1. The ALTER that follows enables it explicitly.
                            qry = "CREATE OR REPLACE TRIGGER TGR_TransactionsDump BEFORE insert on TransactionsDump for each row WHEN (new.DeviceTransactionId IS NULL) begin SELECT (SELECT NVL(MAX(DeviceTransactionId),0)+1 FROM TransactionsDump) INTO :new.DeviceTransactionId FROM dual; end;"
                            cmd.CommandText = qry
                            MyExecuteNonQuery(cmd)
                            qry = "ALTER TRIGGER TGR_TransactionsDump ENABLE"
                            cmd.CommandText = qry
                            MyExecuteNonQuery(cmd)
                        Catch exp As Exception
                        End Try

                        'Table name - UsersDump 
                        qry = "CREATE TABLE UsersDump(DeviceUserId NUMBER(10,0) NOT NULL ENABLE, DeviceUserName VARCHAR2(255),DeviceUserData CLOB,CreatedDate DATE,Constraint UsersDump_PK Primary Key (DeviceUserId))"
                        cmd.CommandText = qry
                        ' Same pattern as TransactionsDump: the table, a max-plus-one trigger on
                        ' DeviceUserId, then enabling it, all in one Try. A failure in the first
                        ' table's block does not stop this one.
                        Try
                            MyExecuteNonQuery(cmd)
                            qry = "CREATE OR REPLACE TRIGGER TGR_UsersDump BEFORE insert on UsersDump for each row WHEN (new.DeviceUserId IS NULL) begin SELECT (SELECT NVL(MAX(DeviceUserId),0)+1 FROM UsersDump) INTO :new.DeviceUserId FROM dual; end;"
                            cmd.CommandText = qry
                            MyExecuteNonQuery(cmd)
                            qry = "ALTER TRIGGER TGR_UsersDump ENABLE"
                            cmd.CommandText = qry
                            MyExecuteNonQuery(cmd)
                        Catch exp As Exception
                        End Try
                    Case "789"
                        ' Here the ids come from IDENTITY(1,1), starting at 1 and rising by 1, so
                        ' no trigger is needed. Each table has its own Try, so one failing does
                        ' not stop the other.
                        cmd.CommandText = "CREATE TABLE TransactionsDump ( DeviceTransactionId  Int identity(1,1),DeviceTransactionName nvarchar(255), DeviceTransactionData ntext,CreatedDate datetime)"
                        Try
                            MyExecuteNonQuery(cmd)
                        Catch exp As Exception
                        End Try

                        cmd.CommandText = "CREATE TABLE UsersDump ( DeviceUserId  Int identity(1,1),DeviceUserName nvarchar(255), DeviceUserData ntext,CreatedDate datetime)"
                        Try
                            MyExecuteNonQuery(cmd)
                        Catch exp As Exception
                        End Try
                    Case "319"
                        ' AUTOINCREMENT numbers the key column itself, and Memo holds the long
                        ' data text, so this branch also needs no trigger.
                        cmd.CommandText = "CREATE TABLE TransactionsDump ( DeviceTransactionId   AUTOINCREMENT Not Null Primary key,DeviceTransactionName Text(255), DeviceTransactionData Memo, CreatedDate Datetime)"
                        Try
                            MyExecuteNonQuery(cmd)
                        Catch exp As Exception
                        End Try

                        cmd.CommandText = "CREATE TABLE UsersDump ( DeviceUserId   AUTOINCREMENT Not Null Primary key,DeviceUserName Text(255), DeviceUserData Memo, CreatedDate Datetime)"
                        Try
                            MyExecuteNonQuery(cmd)
                        Catch exp As Exception
                        End Try
                End Select
                ' This runs outside any Try, so an error here reaches the caller and Version stays
                ' at 9.5, leaving the step able to run again.
                cmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 9.8'"
                MyExecuteNonQuery(cmd)
            End If
            dr.Dispose()
            dr = Nothing
        End Sub

        ''' <summary>
        ''' Between 9.8 and 10.0 no schema change is made. Only the version string moves on, and
        ''' only from exactly 9.8.
        ''' </summary>
        Public Shared Sub UPdateVersion98to100()
            setupDB()
            Dim cmd As OleDbCommand
            Dim dr As System.Data.DataTable
            Dim licversion, employeeLimit As String
            licversion = ""
            employeeLimit = ""
            cmd = New OleDbCommand
            If DBTypeCode = "319" Then
                cmd.CommandText = "select Version from MasterSettings"
            Else
                cmd.CommandText = "select Version,C15 from MasterSettings"
            End If
            dr = New System.Data.DataTable
            MyTableFill(cmd, dr)
            If dr.Rows.Count > 0 Then
                licversion = dr.Rows(0).Item("Version")
                Try
                    employeeLimit = dr.Rows(0).Item("C15")
                Catch exp As Exception
                    employeeLimit = ""
                End Try

            End If
            If licversion = "eTimeTrackLite 9.8" Then
                Dim StrSQL As String = ""
                cmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 10.0'"
                MyExecuteNonQuery(cmd)
            End If
            dr.Dispose()
            dr = Nothing
        End Sub

        ''' <summary>
        ''' Creates FTPRecordFormat with its upload settings columns (host, user, port, directory,
        ''' proxy and run times) and adds IsFlexibleShift to Shifts, then sets Version to 10.1.
        ''' </summary>
        Public Shared Sub UPdateVersion100to101()
            Dim cmd As OleDbCommand
            Dim dr As System.Data.DataTable
            Dim licversion, employeeLimit As String
            setupDB()
            licversion = ""
            employeeLimit = ""
            cmd = New OleDbCommand()
            If (DBTypeCode = "319") Then
                cmd.CommandText = "select Version from MasterSettings"
            Else
                cmd.CommandText = "select Version,C15 from MasterSettings"
            End If
            dr = New System.Data.DataTable
            MyTableFill(cmd, dr)
            If (dr.Rows.Count > 0) Then
                licversion = dr.Rows(0).Item("Version")
                Try
                    employeeLimit = dr.Rows(0).Item("C15")
                Catch exp As Exception
                    employeeLimit = ""
                End Try

            End If
            ' Only a database at exactly 10.0 gets these changes. Within each branch, separate Try
            ' blocks let later statements run after earlier ones fail.
            If (licversion = "eTimeTrackLite 10.0") Then
                Dim strSQL As String = ""
                Select Case DBTypeCode
                    Case "123"
                        Try
                            ' In this dialect the table is built from an explicit column list. The
                            ' list ends with a comma so that the CONSTRAINT clause appended next
                            ' completes the statement with LOGFORMATID as the key.
                            strSQL = "CREATE TABLE  FTPRecordFormat (" & _
                                     "LOGFORMATID NUMBER(10,0) NOT NULL ENABLE," & _
                                     "STATUS VARCHAR2(255), " & _
                                     "FILENAME VARCHAR2(255), " & _
                                     "FILEFORMAT VARCHAR2(255), " & _
                                     "SEPARATOR VARCHAR2(255), " & _
                                     "DATAFIELD1 VARCHAR2(255), " & _
                                     "DATAFIELD2 VARCHAR2(255)," & _
                                     "DATAFIELD3 VARCHAR2(255), " & _
                                     "DATAFIELD4 VARCHAR2(255)," & _
                                     "DATAFIELD5 VARCHAR2(255), " & _
                                     "DATAFIELD6 VARCHAR2(255)," & _
                                     "DATAFIELD7 VARCHAR2(255), " & _
                                     "FORMAT1 VARCHAR2(255), " & _
                                     "FORMAT2 VARCHAR2(255), " & _
                                     "FORMAT3 VARCHAR2(255), " & _
                                     "FORMAT4 VARCHAR2(255), " & _
                                     "FORMAT5 VARCHAR2(255), " & _
                                     "FORMAT6 VARCHAR2(255), " & _
                                     "FORMAT7 VARCHAR2(255), " & _
                                     "LBL1 VARCHAR2(255), " & _
                                     "LBL2 VARCHAR2(255), " & _
                                     "INDIR VARCHAR2(255), " & _
                                     "OUTDIR VARCHAR2(255), " & _
                                     "BREAKIN VARCHAR2(255), " & _
                                     "BREAKOUT VARCHAR2(255), " & _
                                     "SQLSTATUS VARCHAR2(255), " & _
                                     "MSACCESSSTATUS VARCHAR2(255), " & _
                                     "ORACLESTATUS VARCHAR2(255)," & _
                                     "DataField8 VARCHAR2(255)," & _
                                     "Format8 VARCHAR2(255)," & _
                                     "PrefixFileName VARCHAR2(255)," & _
                                     "DataField9 VARCHAR2(255)," & _
                                     "Format9 VARCHAR2(255),"
                            strSQL = strSQL & " CONSTRAINT FTPRecordFormat_PK PRIMARY KEY (LOGFORMATID) ENABLE) "
                            cmd.CommandText = strSQL
                            MyExecuteNonQuery(cmd)

                            ' Same max-plus-one rule as the dump tables, so an insert with a null
                            ' LOGFORMATID into an empty table gets 1. It shares the Try with
                            ' CREATE TABLE, so it is skipped when the table already exists.
                            cmd.CommandText = "CREATE OR REPLACE TRIGGER  TGR_FTPRecordFormat " & _
                                              "BEFORE insert on FTPRecordFormat for each row " & _
                                              " WHEN (new.LOGFORMATID IS NULL)" & _
                                              " begin" & _
                                              " SELECT (SELECT NVL(MAX(LOGFORMATID),0)+1 " & _
                                              " FROM FTPRecordFormat) INTO :new.LOGFORMATID FROM  " & _
                                              " dual;" & _
                                              " end;"
                            MyExecuteNonQuery(cmd)
                        Catch exp As Exception

                        End Try
                        ' The upload columns have their own Try, so they are still added when
                        ' FTPRecordFormat already exists or the trigger step fails.
                        Try
                            cmd.CommandText = "ALTER TABLE FTPRecordFormat ADD ( EnableSettings NUMBER(10,0) ," & _
                                              " SettingsType varchar2(100) ," & _
                                              " HostName varchar2(2000) ," & _
                                              " UserName varchar2(2000) ," & _
                                              " UserPassword varchar2(2000) ," & _
                                              " Port NUMBER(10,0) ," & _
                                              " Directory varchar2(2000),EnableProxy NUMBER(10,0), ProxyAddress varchar2(2000),ProxyUserName varchar2(2000),ProxyPassword varchar2(2000),DailyRunTime DATE,LastRunTime DATE)"
                            MyExecuteNonQuery(cmd)
                        Catch exp As Exception

                        End Try
                        Try
                            ' This has its own Try, so Shifts gets the column even when both
                            ' FTPRecordFormat steps above fail.
                            cmd.CommandText = "ALTER TABLE Shifts ADD (IsFlexibleShift NUMBER(10,0))"
                            MyExecuteNonQuery(cmd)
                        Catch exp As Exception

                        End Try

                        'Altering Shifts table having one field name 'IsFlexibleShift'

                    Case "789"
                        Try
                            ' This copies the column layout of LogRecordFormat with no rows,
                            ' because 1 = 2 never holds. The ALTER below has its own Try, so it
                            ' still runs when FTPRecordFormat already exists.
                            cmd.CommandText = "select * into FTPRecordFormat from  LogRecordFormat where 1 = 2"
                            MyExecuteNonQuery(cmd)
                        Catch exp As Exception

                        End Try
                        Try
                            ' These columns are added after the copy, so FTPRecordFormat ends up
                            ' with the LogRecordFormat columns plus these settings columns.
                            cmd.CommandText = "ALTER TABLE FTPRecordFormat ADD  EnableSettings int ," & _
                                              " SettingsType nvarchar(100) ," & _
                                              " HostName nvarchar(2000) ," & _
                                              " UserName nvarchar(2000) ," & _
                                              " UserPassword nvarchar(2000) ," & _
                                              " Port int ," & _
                                              " Directory nvarchar(2000),EnableProxy int, ProxyAddress nvarchar(2000),ProxyUserName nvarchar(2000),ProxyPassword nvarchar(2000),DailyRunTime datetime,LastRunTime datetime"
                            MyExecuteNonQuery(cmd)
                        Catch exp As Exception

                        End Try
                        Try
                            'Altering Shifts table having one field name 'IsFlexibleShift'
                            cmd.CommandText = "ALTER TABLE Shifts ADD  IsFlexibleShift int "
                            MyExecuteNonQuery(cmd)
                        Catch exp As Exception

                        End Try

                    Case "319"
                        Try
                            ' Same empty copy as the "789" branch: the WHERE clause is false for
                            ' every row, so only the column layout of LogRecordFormat is copied.
                            cmd.CommandText = "select * into FTPRecordFormat from  LogRecordFormat where 1 = 2"
                            MyExecuteNonQuery(cmd)
                        Catch exp As Exception

                        End Try
                        Try
                            ' The text columns that are 2000 wide in the other branches are
                            ' declared Text(255) here, and numbers use the plain Number type.
                            cmd.CommandText = "ALTER TABLE FTPRecordFormat ADD  EnableSettings Number ," & _
                                              " SettingsType Text(255) ," & _
                                              " HostName Text(255) ," & _
                                              " UserName Text(255) ," & _
                                              " UserPassword Text(255) ," & _
                                              " Port Number ," & _
                                              " Directory Text(255),EnableProxy Number, ProxyAddress Text(255),ProxyUserName Text(255),ProxyPassword Text(255),DailyRunTime datetime,LastRunTime datetime"
                            MyExecuteNonQuery(cmd)
                        Catch exp As Exception

                        End Try
                        Try
                            'Altering Shifts table having one field name 'IsFlexibleShift'
                            cmd.CommandText = "ALTER TABLE Shifts ADD  IsFlexibleShift Number "
                            MyExecuteNonQuery(cmd)
                        Catch exp As Exception

                        End Try
                End Select
                ' As in the other steps, the version advances even if every statement above failed
                ' or no branch matched.
                cmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 10.1'"
                MyExecuteNonQuery(cmd)
            End If
            dr.Dispose()
            dr = Nothing
        End Sub

        ''' <summary>
        ''' Adds FTPReportType and C1 to C4 to FTPRecordFormat, marks existing rows as Custom and
        ''' registers permission 93, then sets Version to 10.2.
        ''' </summary>
        Public Shared Sub UPdateVersion101to102()

            setupDB()
            Dim cmd, subcmd As OleDbCommand
            Dim dr As System.Data.DataTable
            Dim licversion, employeeLimit As String
            licversion = ""
            employeeLimit = ""
            cmd = New OleDbCommand
            If DBTypeCode = "319" Then
                cmd.CommandText = "select Version from MasterSettings"
            Else
                cmd.CommandText = "select Version,C15 from MasterSettings"
            End If
            dr = New System.Data.DataTable
            MyTableFill(cmd, dr)
            If dr.Rows.Count > 0 Then
                licversion = dr.Rows(0).Item("Version")
                Try
                    employeeLimit = dr.Rows(0).Item("C15")
                Catch exp As Exception
                    employeeLimit = ""
                End Try

            End If
            If licversion = "eTimeTrackLite 10.1" Then
                Dim StrSQL As String = ""
                Select Case DBTypeCode
                    Case "123"
                        Try
                            ' This relies on FTPRecordFormat from the 10.1 step. If the table is
                            ' missing or already has these columns, the error is ignored.
                            cmd.CommandText = "ALTER TABLE FTPRecordFormat ADD ( FTPReportType  VARCHAR2(255)," & _
                                              "C1  VARCHAR2(255)," & _
                                              "C2  VARCHAR2(255)," & _
                                              "C3  VARCHAR2(255)," & _
                                              "C4  VARCHAR2(255))"
                            MyExecuteNonQuery(cmd)
                        Catch exp As Exception

                        End Try
                    Case "789"

                        Try
                            cmd.CommandText = "ALTER TABLE FTPRecordFormat ADD   " & _
                                              "FTPReportType nvarchar(255)," & _
                                              "C1 nvarchar(255)," & _
                                              "C2 nvarchar(255)," & _
                                              "C3 nvarchar(255)," & _
                                              "C4 nvarchar(255) "
                            MyExecuteNonQuery(cmd)
                        Catch exp As Exception

                        End Try
                    Case "319"
                        Try
                            cmd.CommandText = "ALTER TABLE FTPRecordFormat ADD" & _
                                              " FTPReportType text(255)," & _
                                              "C1 text(255)," & _
                                              "C2 text(255)," & _
                                              "C3 text(255)," & _
                                              "C4 text(255) "
                            MyExecuteNonQuery(cmd)
                        Catch exp As Exception

                        End Try
                End Select
                ' The whole table is loaded only to see whether it has rows. dr now refers to a
                ' new DataTable, and the Dispose at the end releases that one.
                cmd.CommandText = "select * from FTPRecordFormat"
                dr = New System.Data.DataTable
                MyTableFill(cmd, dr)
                If dr.Rows.Count > 0 Then
                    Try
                        ' With no WHERE clause, every row is updated: with 3 existing rows, all 3
                        ' get FTPReportType 'Custom', because the new column is null on rows that
                        ' existed before this step.
                        cmd.CommandText = "Update  FTPRecordFormat set FTPReportType='Custom'"
                        MyExecuteNonQuery(cmd)
                    Catch exp As Exception

                    End Try
                End If
                ' The insert uses its own command object and is wrapped so that any failure, for
                ' instance a row with id 93 already being present, does not block the version
                ' update.
                Try
                    subcmd = New OleDbCommand()
                    subcmd.CommandText = "insert into Permissions(PermissionId,Permission) values(93,'FTPUploadSettings')"
                    MyExecuteNonQuery(subcmd)
                Catch exp As Exception

                End Try
                ' This has no Try, so a failure here leaves Version at 10.1 and the step can be
                ' run again.
                cmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 10.2'"
                MyExecuteNonQuery(cmd)
            End If
            ' After an upgrade, dr holds the table filled from FTPRecordFormat; otherwise it still
            ' holds the MasterSettings result.
            dr.Dispose()
            dr = Nothing
        End Sub
    End Class
End Namespace
