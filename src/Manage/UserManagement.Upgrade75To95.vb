' Upgrades a database schema step by step, from the version stamp "7.5" up to "9.5", as a chain of
' shared methods that each handle one step. Every method reads the Version column of the first
' MasterSettings row. It acts only when that value is exactly its own source version. It then runs
' DDL in the SQL form for the current DBTypeCode and writes the next version string. The methods
' must be called in ascending order: each one's target version is the next one's guard, so running
' them all in sequence takes a 7.5 database to 9.5. A method called out of order, or called twice,
' finds a stamp it does not match and does nothing.
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.Management

Namespace Manage
Partial Public Class UserManagement
    Inherits DatabaseConnection

#Region " Update database Structure "
    ''' <summary>
    ''' The 7.5 to 8.0 step changes no schema; it only rewrites a C15 sync setting of 'Web Service'
    ''' to 'Web Process' and then stamps version 8.0.
    ''' </summary>
    Public Shared Sub UPdateVersion75to80()
        DatabaseConnection.setupDB()
        Dim dt As DataTable
        Dim strVersion As String = ""
        Dim strSyncType As String = ""
        Dim cmnd As New OleDbCommand
        ' For DBTypeCode "319" the query leaves out C15, so the later read of C15 always falls
        ' into the Catch and strSyncType stays empty; the 'Web Service' rewrite therefore never
        ' runs for that type.
        If DBTypeCode = "319" Then
            cmnd.CommandText = "select Version from MasterSettings"
        Else
            cmnd.CommandText = "select Version,C15 from MasterSettings"
        End If
        dt = New DataTable
        DatabaseConnection.MyTableFill(cmnd, dt)
        ' If MasterSettings has no rows, strVersion stays "" and matches no guard, so the method
        ' changes nothing.
        If dt.Rows.Count > 0 Then
            strVersion = CStr(dt.Rows(0)("Version"))
            ' Reading C15 throws when the column is not in the result (the "319" query) or when it
            ' holds DBNull, which CStr cannot convert; both cases become an empty sync type
            ' instead of aborting the upgrade.
            Try
                strSyncType = CStr(dt.Rows(0)("C15"))
            Catch ex As Exception
                strSyncType = ""
            End Try
        End If
        If strVersion = "eTimeTrackLite 7.5" Then 'To update  version
            Dim Sql As String = ""
            Try
                ' This update has its own Try, so a failure here still lets the version stamp
                ' below run.
                If strSyncType = "Web Service" Then
                    cmnd.CommandText = "Update  MasterSettings set C15='Web Process'"
                    DatabaseConnection.MyExecuteNonQuery(cmnd)
                End If
            Catch ex As Exception
            End Try

            ' The version stamp sits outside any Try. If it throws, the exception reaches the
            ' caller and the old stamp remains, so a later run retries this step.
            cmnd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 8.0'"
            DatabaseConnection.MyExecuteNonQuery(cmnd)
        End If
        ' The table is only disposed after a normal finish; an exception from the stamp update
        ' skips these lines.
        dt.Dispose()
        dt = Nothing
    End Sub

    ''' <summary>
    ''' The 8.0 to 8.1 step adds an AadhaarNumber text column to Employees, using the column syntax
    ''' of the current DBTypeCode.
    ''' </summary>
    Public Shared Sub UPdateVersion80to81()
        DatabaseConnection.setupDB()
        Dim dt As DataTable
        Dim strVersion As String = ""
        Dim strSyncType As String = ""
        Dim cmnd As New OleDbCommand
        If DBTypeCode = "319" Then
            cmnd.CommandText = "select Version from MasterSettings"
        Else
            cmnd.CommandText = "select Version,C15 from MasterSettings"
        End If
        dt = New DataTable
        DatabaseConnection.MyTableFill(cmnd, dt)
        If dt.Rows.Count > 0 Then
            strVersion = CStr(dt.Rows(0)("Version"))
            Try
                strSyncType = CStr(dt.Rows(0)("C15"))
            Catch ex As Exception
                strSyncType = ""
            End Try
        End If
        If strVersion = "eTimeTrackLite 8.0" Then 'To update  version
            Dim Sql As String = ""
            ' A DBTypeCode that matches none of the three cases skips the schema change but still
            ' falls through to the stamp, so the database is marked 8.1 without the column.
            Select Case DBTypeCode
                Case "123"
                    Try
                        ' A failing ALTER, for example because the column already exists after an
                        ' interrupted earlier run, is swallowed so the step can still complete.
                        cmnd.CommandText = "ALTER TABLE Employees ADD ( AadhaarNumber  VARCHAR2(255))"
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
                Case "789"
                    Try
                        cmnd.CommandText = "ALTER TABLE Employees ADD   AadhaarNumber nvarchar(255) "
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
                Case "319"
                    Try
                        cmnd.CommandText = "ALTER TABLE Employees ADD AadhaarNumber text(255) "
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
            End Select
            cmnd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 8.1'"
            DatabaseConnection.MyExecuteNonQuery(cmnd)
        End If
        dt.Dispose()
        dt = Nothing
    End Sub

    ''' <summary>
    ''' The 8.1 to 8.2 step replaces the primary key of Employees with one on EmployeeCode alone.
    ''' </summary>
    Public Shared Sub UPdateVersion81to82()
        DatabaseConnection.setupDB()
        Dim dt As DataTable
        Dim strVersion As String = ""
        Dim strSyncType As String = ""
        Dim cmnd As New OleDbCommand
        If DBTypeCode = "319" Then
            cmnd.CommandText = "select Version from MasterSettings"
        Else
            cmnd.CommandText = "select Version,C15 from MasterSettings"
        End If
        dt = New DataTable
        DatabaseConnection.MyTableFill(cmnd, dt)
        If dt.Rows.Count > 0 Then
            strVersion = CStr(dt.Rows(0)("Version"))
            Try
                strSyncType = CStr(dt.Rows(0)("C15"))
            Catch ex As Exception
                strSyncType = ""
            End Try
        End If
        If strVersion = "eTimeTrackLite 8.1" Then 'To update  version
            Dim Sql As String = ""
            Select Case DBTypeCode
                Case "123"
                    Try
                        ' The old key is dropped first because a table can hold only one primary
                        ' key. Drop and add sit in separate Try blocks, so a drop that fails
                        ' because the constraint name does not exist still lets the add be
                        ' attempted.
                        cmnd.CommandText = "ALTER TABLE Employees DROP CONSTRAINT Employees_pk"
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
                    Try
                        cmnd.CommandText = "ALTER TABLE Employees ADD PRIMARY KEY (EMPLOYEECODE)"
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
                Case "789"
                    Try
                        cmnd.CommandText = "ALTER TABLE dbo.employees DROP CONSTRAINT [PK_employees]"
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
                    Try
                        cmnd.CommandText = "alter table Employees add primary key (EmployeeCode)"
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
                Case "319"
                    Try
                        ' In the "319" branch the existing key is removed as an index named
                        ' PrimaryKey rather than as a named constraint.
                        cmnd.CommandText = "DROP INDEX PrimaryKey ON Employees"
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
                    Try
                        cmnd.CommandText = "alter table Employees add primary key (EmployeeCode)"
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
            End Select
            cmnd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 8.2'"
            DatabaseConnection.MyExecuteNonQuery(cmnd)
        End If
        dt.Dispose()
        dt = Nothing
    End Sub

    ''' <summary>
    ''' The 8.2 to 9.0 step runs the same Employees key rebuild as the 8.1 to 8.2 step. Each
    ''' statement that fails, for instance a drop of a constraint name no longer present, is
    ''' ignored, so the result depends on what the earlier step left. Either way the stamp moves to
    ''' 9.0.
    ''' </summary>
    Public Shared Sub UPdateVersion82to90()
        DatabaseConnection.setupDB()
        Dim dt As DataTable
        Dim strVersion As String = ""
        Dim strSyncType As String = ""
        Dim cmnd As New OleDbCommand
        If DBTypeCode = "319" Then
            cmnd.CommandText = "select Version from MasterSettings"
        Else
            cmnd.CommandText = "select Version,C15 from MasterSettings"
        End If
        dt = New DataTable
        DatabaseConnection.MyTableFill(cmnd, dt)
        If dt.Rows.Count > 0 Then
            strVersion = CStr(dt.Rows(0)("Version"))
            Try
                strSyncType = CStr(dt.Rows(0)("C15"))
            Catch ex As Exception
                strSyncType = ""
            End Try
        End If
        If strVersion = "eTimeTrackLite 8.2" Then 'To update  version
            Dim Sql As String = ""
            Select Case DBTypeCode
                Case "123"
                    Try
                        cmnd.CommandText = "ALTER TABLE Employees DROP CONSTRAINT Employees_pk"
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
                    Try
                        cmnd.CommandText = "ALTER TABLE Employees ADD PRIMARY KEY (EMPLOYEECODE)"
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
                Case "789"
                    Try
                        cmnd.CommandText = "ALTER TABLE dbo.employees DROP CONSTRAINT [PK_employees]"
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
                    Try
                        cmnd.CommandText = "alter table Employees add primary key (EmployeeCode)"
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
                Case "319"
                    Try
                        cmnd.CommandText = "DROP INDEX PrimaryKey ON Employees"
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
                    Try
                        cmnd.CommandText = "alter table Employees add primary key (EmployeeCode)"
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
            End Select
            cmnd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 9.0'"
            DatabaseConnection.MyExecuteNonQuery(cmnd)
        End If
        dt.Dispose()
        dt = Nothing
    End Sub

    ''' <summary>
    ''' The 9.0 to 9.1 step replaces the EmployeesBio primary key with a composite key on
    ''' EmployeeId, BioType, BioVersion and BioId.
    ''' </summary>
    Public Shared Sub UPdateVersion90to91()
        DatabaseConnection.setupDB()
        Dim dt As DataTable
        Dim strVersion As String = ""
        Dim strSyncType As String = ""
        Dim cmnd As New OleDbCommand
        If DBTypeCode = "319" Then
            cmnd.CommandText = "select Version from MasterSettings"
        Else
            cmnd.CommandText = "select Version,C15 from MasterSettings"
        End If
        dt = New DataTable
        DatabaseConnection.MyTableFill(cmnd, dt)
        If dt.Rows.Count > 0 Then
            strVersion = CStr(dt.Rows(0)("Version"))
            Try
                strSyncType = CStr(dt.Rows(0)("C15"))
            Catch ex As Exception
                strSyncType = ""
            End Try
        End If
        If strVersion = "eTimeTrackLite 9.0" Then 'To update  version
            Dim Sql As String = ""
            Select Case DBTypeCode
                Case "123"
                    Try
                        cmnd.CommandText = "ALTER TABLE EmployeesBio DROP CONSTRAINT EmployeesBio_pk"
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
                    ' BioType and BioVersion are made NOT NULL before the composite key is added,
                    ' because primary key columns may not hold nulls. All three statements share
                    ' one Try: if either NOT NULL change fails (for example because rows with
                    ' nulls exist), the key is not added, yet the stamp still advances to 9.1.
                    Try
                        cmnd.CommandText = "ALTER TABLE EmployeesBio MODIFY (BioType NOT NULL)"
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                        cmnd.CommandText = "ALTER TABLE EmployeesBio MODIFY (BioVersion NOT NULL)"
                        DatabaseConnection.MyExecuteNonQuery(cmnd)

                        cmnd.CommandText = "ALTER TABLE EmployeesBio ADD PRIMARY KEY (EMPLOYEEID,BIOTYPE,BIOVERSION,BIOID)"
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
                Case "789"
                    Try
                        cmnd.CommandText = "ALTER TABLE dbo.EmployeesBio DROP CONSTRAINT [PK_EmployeesBio]"
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
                    Try
                        ' ALTER COLUMN here restates the full column type, so besides adding NOT
                        ' NULL this sets both columns to nvarchar(50).
                        cmnd.CommandText = "alter table EmployeesBio alter column BioType nvarchar(50) NOT NULL"
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                        cmnd.CommandText = "alter table EmployeesBio alter column BioVersion nvarchar(50) NOT NULL"
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                        cmnd.CommandText = "alter table EmployeesBio add primary key (EmployeeId,BioType,BioVersion,BioId)"
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
                Case "319"
                    Try
                        cmnd.CommandText = "DROP INDEX PrimaryKey ON EmployeesBio"
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
                    Try
                        ' As in the other branches, the NOT NULL changes come before the key, and
                        ' a failure in any of the three statements skips the rest.
                        cmnd.CommandText = "alter table EmployeesBio alter column BioType Text NOT NULL"
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                        cmnd.CommandText = "alter table EmployeesBio alter column BioVersion Text NOT NULL"
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                        cmnd.CommandText = "alter table EmployeesBio add primary key (EmployeeId,BioType,BioVersion,BioId)"
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
            End Select
            cmnd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 9.1'"
            DatabaseConnection.MyExecuteNonQuery(cmnd)
        End If
        dt.Dispose()
        dt = Nothing
    End Sub

    ''' <summary>
    ''' The 9.1 to 9.2 step adds a DeviceShortName text column to ParallelDatabaseDetails. A failed
    ''' ALTER is ignored as in the earlier column additions.
    ''' </summary>
    Public Shared Sub UPdateVersion91to92()
        DatabaseConnection.setupDB()
        Dim dt As DataTable
        Dim strVersion As String = ""
        Dim strSyncType As String = ""
        Dim cmnd As New OleDbCommand
        If DBTypeCode = "319" Then
            cmnd.CommandText = "select Version from MasterSettings"
        Else
            cmnd.CommandText = "select Version,C15 from MasterSettings"
        End If
        dt = New DataTable
        DatabaseConnection.MyTableFill(cmnd, dt)
        If dt.Rows.Count > 0 Then
            strVersion = CStr(dt.Rows(0)("Version"))
            Try
                strSyncType = CStr(dt.Rows(0)("C15"))
            Catch ex As Exception
                strSyncType = ""
            End Try
        End If
        If strVersion = "eTimeTrackLite 9.1" Then 'To update  version
            Dim Sql As String = ""
            Select Case DBTypeCode
                Case "123"
                    Try
                        cmnd.CommandText = "ALTER TABLE ParallelDatabaseDetails ADD ( DeviceShortName  VARCHAR2(255))"
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
                Case "789"
                    Try
                        cmnd.CommandText = "ALTER TABLE ParallelDatabaseDetails ADD   DeviceShortName nvarchar(255) "
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
                Case "319"
                    Try
                        cmnd.CommandText = "ALTER TABLE ParallelDatabaseDetails ADD DeviceShortName text(255) "
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
            End Select
            cmnd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 9.2'"
            DatabaseConnection.MyExecuteNonQuery(cmnd)
        End If
        dt.Dispose()
        dt = Nothing
    End Sub

    'Version 9.5
    Public Shared Sub UPdateVersion92to95()
        ' The 9.2 to 9.5 step creates the SMSSettings table. It has an id column, SMS flags, URL
        ' and text-format fields, a punch time difference and spare columns C1 to C7.
        DatabaseConnection.setupDB()
        Dim dt As DataTable
        Dim strVersion As String = ""
        Dim strSyncType As String = ""
        Dim cmnd As New OleDbCommand
        If DBTypeCode = "319" Then
            cmnd.CommandText = "select Version from MasterSettings"
        Else
            cmnd.CommandText = "select Version,C15 from MasterSettings"
        End If
        dt = New DataTable
        DatabaseConnection.MyTableFill(cmnd, dt)
        If dt.Rows.Count > 0 Then
            strVersion = CStr(dt.Rows(0)("Version"))
            Try
                strSyncType = CStr(dt.Rows(0)("C15"))
            Catch ex As Exception
                strSyncType = ""
            End Try
        End If
        If strVersion = "eTimeTrackLite 9.2" Then 'To update  version
            Dim Sql As String = ""
            ' Str holds each statement of the "123" branch before it is copied into the shared
            ' command.
            Dim Str As String
            Select Case DBTypeCode
                Case "123"
                    ' Each branch creates its id differently. "123" declares an explicit primary
                    ' key and fills the id with the trigger below. "789" uses identity(1,1)
                    ' without declaring a key. "319" uses AUTOINCREMENT as the primary key.
                    Str = "CREATE TABLE SMSSettings(SMSDetailsId NUMBER(10,0) NOT NULL ENABLE, IsEnableSMS NUMBER(10,0), SMSUrl VARCHAR2(4000),SMSTextFormat VARCHAR2(4000),NewPunchTimeDifference NUMBER(10,0),IsSMSForSinglePunch NUMBER(10,0),C1 VARCHAR2(255),C2 VARCHAR2(255),C3 VARCHAR2(255),C4 VARCHAR2(255),C5 VARCHAR2(255),C6 VARCHAR2(255),C7 VARCHAR2(255),Constraint SMSSettings_PK Primary Key (SMSDetailsId))"
                    cmnd.CommandText = Str
                    ' Each statement in this branch has its own Try. If the table already exists,
                    ' the failed CREATE does not stop the trigger from being created or enabled.
                    Try
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
                    ' The trigger sets the id only when an insert leaves SMSDetailsId null: it
                    ' takes the current maximum plus one, with NVL turning an empty table's null
                    ' maximum into 0. An empty table gets id 1; a table whose highest id is 4
                    ' gives the new row 5. An explicit id supplied by the insert is kept
                    ' unchanged.
                    Str = "CREATE OR REPLACE TRIGGER TGR_SMSSETTINGS BEFORE insert on SMSSETTINGS for each row WHEN (new.SMSDetailsId IS NULL) begin SELECT (SELECT NVL(MAX(SMSDetailsId),0)+1 FROM SMSSETTINGS) INTO :new.SMSDetailsId FROM dual; end;"
                    cmnd.CommandText = Str
                    Try
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
                    ' The trigger is enabled explicitly after creation. This statement is also
                    ' isolated in its own Try.
                    Str = "ALTER TRIGGER TGR_SMSSETTINGS ENABLE"
                    cmnd.CommandText = Str
                    Try
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
                Case "789"
                    ' SMSUrl and SMSTextFormat are nvarchar(MAX) here, matching VARCHAR2(4000) in
                    ' the "123" branch and Memo in the "319" branch.
                    cmnd.CommandText = "CREATE TABLE SMSSettings ( SMSDetailsId  Int identity(1,1),IsEnableSMS Int, SMSUrl nvarchar(MAX), SMSTextFormat nvarchar(MAX),NewPunchTimeDifference Int,IsSMSForSinglePunch Int,C1 nvarchar(255),C2 nvarchar(255),C3 nvarchar(255),C4 nvarchar(255),C5 nvarchar(255),C6 nvarchar(255),C7 nvarchar(255))"
                    Try
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try
                Case "319"
                    cmnd.CommandText = "CREATE TABLE SMSSettings ( SMSDetailsId   AUTOINCREMENT Not Null Primary key,IsEnableSMS BIT, SMSUrl Memo, SMSTextFormat Memo,NewPunchTimeDifference Number,IsSMSForSinglePunch BIT, C1 Text (255),C2 Text (255),C3 Text (255),C4 Text (255),C5 Text (255),C6 Text (255),C7 Text (255))"
                    Try
                        DatabaseConnection.MyExecuteNonQuery(cmnd)
                    Catch ex As Exception
                    End Try

            End Select
            ' The 9.5 stamp is written even if CREATE TABLE failed in every branch, because all of
            ' those failures are swallowed above.
            cmnd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 9.5'"
            DatabaseConnection.MyExecuteNonQuery(cmnd)
        End If
        ' The table is released only when the method completes without an exception.
        dt.Dispose()
        dt = Nothing
    End Sub
#End Region

End Class
End Namespace
