' Upgrades the database schema and data one release at a time, from stored version 4.5 up to 5.0,
' through five shared methods of the partial UserManagement class. Each method calls setupDB,
' reads Version from the first row of MasterSettings, and acts only when that value exactly equals
' its own starting version string; otherwise it changes nothing. Inside, a Select Case on
' DBTypeCode picks the SQL dialect for the DDL, statements shared by all types follow, and the
' last statement writes the next version string. Each step accepts only the version the previous
' step writes, so callers must run them in ascending order, and running a finished step again does
' nothing.
Option Strict Off
Imports System.Data
Imports System.Data.OleDb


Namespace Manage
Partial Public Class UserManagement
    Inherits DatabaseConnection


    ''' <summary>
    ''' Step 4.5 to 4.6 adds a salary-advance flag to LoanDetails and login name and password
    ''' columns to Employees, creates EmployeeDepartments with a generated key, and then backfills
    ''' the new columns.
    ''' </summary>
    Public Shared Sub UPdateVersion45to46()
        setupDB()
        Dim dstemp As DataTable
        Dim versionFrom As String = ""
        ' One command object is reused for every statement in the method, and only its CommandText
        ' changes between calls.
        Dim cmd As New OleDb.OleDbCommand
        cmd.CommandText = "select Version from MasterSettings"
        dstemp = New DataTable
        ' Only the first row's Version is used. If MasterSettings has no rows, versionFrom keeps
        ' its initial value, which matches no version string, so the method changes nothing.
        MyTableFill(cmd, dstemp)
        If dstemp.Rows.Count > 0 Then
            versionFrom = CType(dstemp.Rows(0).Item("Version"), String)
        End If

        ' The comparison is an exact string match, so any other stored text, such as a different
        ' product prefix, skips the whole step.
        If versionFrom = "eTimeTrackLite 4.5" Then
            Select Case DBTypeCode
                ' This branch uses Oracle-style DDL. Adding two columns at once needs the
                ' parenthesised list, and because NUMBER has no identity option, the key is filled
                ' by the trigger created below.
                Case "123"
                    cmd.CommandText = "ALTER TABLE LoanDetails ADD " & _
                            " ISSALARYADVANCE  NUMBER(10,0) "
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE Employees ADD (" & _
                           "  LOGINNAME VARCHAR2(255), LOGINPASSWORD VARCHAR2(255) )"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE TABLE EMPLOYEEDEPARTMENTS " & _
                            "(EMPLOYEEDEPARTMENTID NUMBER(10,0) NOT NULL ENABLE," & _
                            " EMPLOYEEID NUMBER(10,0), DEPARTMENTID NUMBER(10,0), CONSTRAINT" & _
                            " EMPLOYEEDEPARTMENT_PK PRIMARY KEY (EMPLOYEEDEPARTMENTID)" & _
                            ")"
                    MyExecuteNonQuery(cmd)

                    ' The trigger fills the key only when an insert leaves it null, using MAX+1.
                    ' NVL turns an empty table's NULL maximum into 0, so the first row gets 1, and
                    ' with a current maximum of 7 the next row gets 8.
                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_EMPLOYEEDEPARTMENTS"" " & _
                        "BEFORE insert on ""EMPLOYEEDEPARTMENTS"" " & _
                        "for each row " & _
                        " WHEN (new.EMPLOYEEDEPARTMENTID IS NULL) begin " & _
                        "SELECT (SELECT NVL(MAX(EMPLOYEEDEPARTMENTID),0)+1  FROM EMPLOYEEDEPARTMENTS) " & _
                        "INTO :new.EMPLOYEEDEPARTMENTID FROM   dual; end;"
                    MyExecuteNonQuery(cmd)

                    ' The trigger just created is explicitly enabled so that inserts start
                    ' receiving keys.
                    cmd.CommandText = "ALTER TRIGGER  ""TGR_EMPLOYEEDEPARTMENTS"" " & _
                        "ENABLE"
                    MyExecuteNonQuery(cmd)

                ' This branch uses SQL Server-style DDL, where identity(1,1) generates the keys,
                ' so no trigger is needed.
                Case "789"
                    cmd.CommandText = "ALTER TABLE LoanDetails ADD " & _
                            " IsSalaryAdvance  int "
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE Employees ADD " & _
                            " LoginName  nVarchar(255), LoginPassword nVarchar(255) "
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE TABLE EmployeeDepartments" & _
                                " ( EmployeeDepartmentId  Int identity(1,1)," & _
                                " EmployeeId int, DepartmentId int," & _
                                " CONSTRAINT EmployeeDepartment_PK PRIMARY KEY (EmployeeDepartmentId)" & _
                                ")"
                    MyExecuteNonQuery(cmd)

                ' This branch uses Access/Jet-style DDL, with the ADD Column form and an
                ' AUTOINCREMENT key.
                Case "319"
                    cmd.CommandText = "ALTER TABLE LoanDetails ADD " & _
                         "Column IsSalaryAdvance Bit "
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TABLE Employees ADD " & _
                             "Column LoginName Text(255) ,LoginPassword Text(255)"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "CREATE TABLE EmployeeDepartments" & _
                            " ( EmployeeDepartmentId   AUTOINCREMENT Not Null Primary key," & _
                            " EmployeeId NUMBER, DepartmentId NUMBER )"
                    MyExecuteNonQuery(cmd)

            End Select
            ' This runs after End Select for every DBTypeCode, including one that no case matched.
            ' It gives existing employees empty strings rather than NULL in the new login columns.
            cmd.CommandText = "Update  Employees set LoginName='', LoginPassword=''"
            MyExecuteNonQuery(cmd)

            ' Every existing loan row receives the same IsSalaryAdvance value, -1, instead of
            ' being left NULL.
            cmd.CommandText = "Update  LoanDetails set IsSalaryAdvance=-1"
            MyExecuteNonQuery(cmd)

            ' The version is written last, so the stored version advances only once every earlier
            ' statement in this step has been executed.
            cmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 4.6'"
            MyExecuteNonQuery(cmd)
        End If
        dstemp.Dispose()
        dstemp = Nothing
    End Sub

    ''' <summary>
    ''' Step 4.6 to 4.7 adds the MarkWOandHAsPreDayAbsent column to Categories, and for the 319
    ''' branch also retypes IsSalaryAdvance.
    ''' </summary>
    Public Shared Sub UPdateVersion46to47()
        setupDB()
        Dim dstemp As DataTable
        Dim versionFrom As String = ""
        Dim cmd As New OleDb.OleDbCommand
        cmd.CommandText = "select Version from MasterSettings"
        dstemp = New DataTable
        MyTableFill(cmd, dstemp)
        If dstemp.Rows.Count > 0 Then
            versionFrom = CType(dstemp.Rows(0).Item("Version"), String)
        End If

        If versionFrom = "eTimeTrackLite 4.6" Then
            Select Case DBTypeCode
                Case "123"
                    cmd.CommandText = "ALTER TABLE Categories ADD " & _
                            " MARKWOANDHASPREDAYABSENT  NUMBER(10,0) "
                    MyExecuteNonQuery(cmd)

                Case "789"
                    cmd.CommandText = "ALTER TABLE Categories ADD " & _
                            " MarkWOandHAsPreDayAbsent  int "
                    MyExecuteNonQuery(cmd)

                Case "319"
                    cmd.CommandText = "ALTER TABLE Categories ADD " & _
                         "Column MarkWOandHAsPreDayAbsent bit "
                    MyExecuteNonQuery(cmd)
                    ' This retypes the IsSalaryAdvance column added in the previous step as bit.
                    ' Any exception is swallowed, so the step continues whether or not the change
                    ' succeeds.
                    Try
                        cmd.CommandText = "ALTER TABLE LoanDetails ALTER COLUMN IsSalaryAdvance bit"
                        MyExecuteNonQuery(cmd)
                    Catch ex As Exception

                    End Try

            End Select
            ' All existing categories start with the new flag set to 0.
            cmd.CommandText = "Update Categories set MarkWOandHAsPreDayAbsent=0"
            MyExecuteNonQuery(cmd)

            cmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 4.7'"
            MyExecuteNonQuery(cmd)
        End If
        dstemp.Dispose()
        dstemp = Nothing
    End Sub

    ''' <summary>
    ''' Step 4.7 to 4.8 makes no schema change. It removes duplicate attendance logs and then
    ''' advances the version.
    ''' </summary>
    Public Shared Sub UPdateVersion47to48()
        setupDB()
        Dim dstemp As DataTable
        Dim versionFrom As String = ""
        Dim cmd As New OleDb.OleDbCommand
        cmd.CommandText = "select Version from MasterSettings"
        dstemp = New DataTable
        MyTableFill(cmd, dstemp)
        If dstemp.Rows.Count > 0 Then
            versionFrom = CType(dstemp.Rows(0).Item("Version"), String)
        End If

        If versionFrom = "eTimeTrackLite 4.7" Then
            ' Any failure of the delete is swallowed, and the version is still advanced to 4.8
            ' afterwards.
            Try
                ' One row is kept per AttendanceDate and EmployeeId pair, the one with the highest
                ' AttendanceLogId. For example, if one employee has ids 10 and 12 on the same
                ' date, 10 is deleted and 12 stays.
                cmd.CommandText = "delete from AttendanceLogs where AttendanceLogId not in " & _
                    " ( select max(AttendanceLogId) from AttendanceLogs group by AttendanceDate,EmployeeId) "
                MyExecuteNonQuery(cmd)

            Catch ex As Exception

            End Try

            cmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 4.8'"
            MyExecuteNonQuery(cmd)
        End If
        dstemp.Dispose()
        dstemp = Nothing
    End Sub

    ''' <summary>
    ''' Step 4.8 to 4.9 creates ParallelDatabaseDetails and seeds it with one default row.
    ''' </summary>
    Public Shared Sub UPdateVersion48to49()

        setupDB()
        Dim dstemp As DataTable
        Dim versionFrom As String = ""
        Dim cmd As New OleDb.OleDbCommand
        cmd.CommandText = "select Version from MasterSettings"
        dstemp = New DataTable
        MyTableFill(cmd, dstemp)
        If dstemp.Rows.Count > 0 Then
            versionFrom = CType(dstemp.Rows(0).Item("Version"), String)
        End If

        If versionFrom = "eTimeTrackLite 4.8" Then

            Select Case DBTypeCode
                Case "123"
                    ' All three branches spell the flag column IsParallelDatabaseDowload the same
                    ' way, so any code that reads or writes it must use that exact name.
                    cmd.CommandText = "CREATE TABLE PARALLELDATABASEDETAILS" & _
                        "(ISPARALLELDATABASEDOWLOAD  NUMBER(10,0) , DATABASETYPE VARCHAR2(255) " & _
                        ", SERVICE VARCHAR2(255) , PORT VARCHAR2(255) , SERVERNAME VARCHAR2(255) ," & _
                        "DATABASENAME VARCHAR2(255) , DATABASEUSERNAME VARCHAR2(255) ," & _
                        " DATABASEPASSWORD VARCHAR2(255) , TABLENAME VARCHAR2(255) , EMPLOYEECODE VARCHAR2(255) ," & _
                        " LOGDATE VARCHAR2(255) , DIRECTION VARCHAR2(255) , WORKCODE VARCHAR2(255) ," & _
                        "ISRESERVEDFIELD1 NUMBER(10,0) ,ISRESERVEDFIELD2 NUMBER(10,0) , " & _
                        "RESERVEDFIELD1 VARCHAR2(255) , RESERVEDFIELD1VALUE VARCHAR2(255) ," & _
                        " RESERVEDFIELD2 VARCHAR2(255), RESERVEDFIELD2VALUE VARCHAR2(255)) "
                    MyExecuteNonQuery(cmd)
                Case "789"
                    cmd.CommandText = "Create Table ParallelDatabaseDetails(IsParallelDatabaseDowload  INT ," & _
                            " DatabaseType NVARCHAR(255) , Service NVARCHAR(255) , Port NVARCHAR(255) , " & _
                            "ServerName NVARCHAR(255) ,DatabaseName NVARCHAR(255) , DatabaseUserName NVARCHAR(255) ," & _
                            " DatabasePassword NVARCHAR(255) , TableName NVARCHAR(255) , EmployeeCode NVARCHAR(255) , " & _
                            "LogDate NVARCHAR(255) , Direction NVARCHAR(255) , WorkCode NVARCHAR(255) ," & _
                            "IsReservedField1 INT ,IsReservedField2 INT , " & _
                            "ReservedField1 NVARCHAR(255) , ReservedField1Value NVARCHAR(255) ," & _
                            " ReservedField2 NVARCHAR(255), ReservedField2Value NVARCHAR(255))"
                    MyExecuteNonQuery(cmd)
                Case "319"
                    cmd.CommandText = "Create Table ParallelDatabaseDetails(IsParallelDatabaseDowload  Number ," & _
                            " DatabaseType Text (255) , Service Text (255) , Port Text (255) , " & _
                            "ServerName Text (255) ,DatabaseName Text (255) , DatabaseUserName Text (255) ," & _
                            " DatabasePassword Text (255) , TableName Text (255) , EmployeeCode Text (255) , " & _
                            "LogDate Text (255) , Direction Text (255) , WorkCode Text (255) ," & _
                            "IsReservedField1 Number ,IsReservedField2 Number , " & _
                            "ReservedField1 Text (255) , ReservedField1Value Text(255) ," & _
                            " ReservedField2 Text(255), ReservedField2Value Text(255))  "
                    MyExecuteNonQuery(cmd)
            End Select

            ' The insert runs for every database type after the table is created. Values pair with
            ' the column list by position, not by table order: DatabaseName gets 'TimeTrack',
            ' ServerName gets 'localhost', TableName gets 'AttendanceLogs', and both
            ' IsParallelDatabaseDowload and the two IsReservedField flags get 0. The EmployeeCode,
            ' LogDate, Direction and WorkCode fields hold those same words as text.
            cmd.CommandText = "Insert Into ParallelDatabaseDetails(DatabaseName,DatabasePassword,DatabaseType," & _
                "DatabaseUserName,Direction,EmployeeCode,IsReservedField1,IsReservedField2,LogDate,Port," & _
                "ReservedField1,ReservedField1Value,ReservedField2,ReservedField2Value,Service,ServerName," & _
                "TableName,WorkCode,IsParallelDatabaseDowload) values('TimeTrack','','MS SQL Server','','Direction','EmployeeCode'" & _
                ",0,0,'LogDate','','','','','','','localhost','AttendanceLogs','WorkCode',0)"
            MyExecuteNonQuery(cmd)


            cmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 4.9'"
            MyExecuteNonQuery(cmd)
        End If
        dstemp.Dispose()
        dstemp = Nothing
    End Sub

    ''' <summary>
    ''' Step 4.9 to 5.0 creates the PayrollFormulas table, each branch with its own key-generation
    ''' scheme.
    ''' </summary>
    Public Shared Sub UPdateVersion49to50()
        setupDB()
        Dim dstemp As DataTable
        Dim versionFrom As String = ""
        Dim cmd As New OleDb.OleDbCommand
        cmd.CommandText = "select Version from MasterSettings"
        dstemp = New DataTable
        MyTableFill(cmd, dstemp)
        If dstemp.Rows.Count > 0 Then
            versionFrom = CType(dstemp.Rows(0).Item("Version"), String)
        End If

        If versionFrom = "eTimeTrackLite 4.9" Then
            Select Case DBTypeCode
                Case "123"
                    ' Column widths differ by branch: Varchar(255) here, NVarchar(2000) in the 789
                    ' branch, and Text(255) plus memo in the 319 branch. The longest formula that
                    ' can be stored therefore depends on DBTypeCode.
                    cmd.CommandText = "CREATE TABLE PAYROLLFORMULAS " & _
                        "(PAYROLLFORMULAID NUMBER(10,0) NOT NULL ENABLE," & _
                        " FORMULANAME Varchar(255)," & _
                        " FORMULAVALUE Varchar(255)," & _
                        " CONSTRAINT PAYROLLFORMULA_PK" & _
                        " PRIMARY KEY (PAYROLLFORMULAID)" & _
                        ")"
                    MyExecuteNonQuery(cmd)

                    ' This trigger uses the same NVL(MAX)+1 scheme as the EmployeeDepartments one,
                    ' filling PAYROLLFORMULAID only when an insert leaves it null.
                    cmd.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_PAYROLLFORMULAS""" & _
                        " BEFORE insert on ""PAYROLLFORMULAS""" & _
                        " for each row " & _
                        " WHEN (new.PAYROLLFORMULAID IS NULL) begin" & _
                        " SELECT (SELECT NVL(MAX(PAYROLLFORMULAID),0)+1  FROM PAYROLLFORMULAS)" & _
                        " INTO :new.PAYROLLFORMULAID FROM   dual;" & _
                        " end;"
                    MyExecuteNonQuery(cmd)

                    cmd.CommandText = "ALTER TRIGGER  ""TGR_PAYROLLFORMULAS""" & _
                        " ENABLE"
                    MyExecuteNonQuery(cmd)
                Case "789"

                    cmd.CommandText = "CREATE TABLE PayrollFormulas" & _
                                " ( PayrollFormulaId  Int identity(1,1)," & _
                                " FormulaName NVarchar(2000), FormulaValue NVarchar(2000)," & _
                                " CONSTRAINT PayrollFormula_PK PRIMARY KEY (PayrollFormulaId)" & _
                                ")"
                    MyExecuteNonQuery(cmd)
                Case "319"

                    cmd.CommandText = "CREATE TABLE PayrollFormulas" & _
                            " ( PayrollFormulaId   AUTOINCREMENT Not Null Primary key," & _
                            " FormulaName Text(255), FormulaValue memo )"
                    MyExecuteNonQuery(cmd)

            End Select
            cmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 5.0'"
            MyExecuteNonQuery(cmd)
        End If
        dstemp.Dispose()
        dstemp = Nothing
    End Sub

End Class
End Namespace
