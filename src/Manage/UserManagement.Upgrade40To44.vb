' Upgrades a stored database schema one version label at a time, from eTimeTrackLite 4.0 to 4.4,
' through four shared steps. Each step opens the connection with setupDB, reads Version from the
' first MasterSettings row, and acts only when that label equals its source version. It then runs
' dialect-specific DDL chosen by DBTypeCode, seeds defaults and writes the next label last.
' Because each step looks for exactly its predecessor's label, calling them in order 40to41,
' 41to42, 42to43, 43to44 moves a database forward one version per call, and repeating a step after
' its label is written changes nothing.
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.DAL.DALHelper
Imports eTimeTrackLiteLibrary.Data.Common
Imports System.Data.Odbc

Namespace Manage
Partial Public Class UserManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Adds IsAutoClearLogs to MasterSettings. DBTypeCode "123", "789" and "319" pick the Oracle,
    ''' SQL Server and Access forms, as the inline comments note. Any other code skips the ALTER but
    ''' still runs the default and version updates.
    ''' </summary>
    Public Shared Sub UPdateVersion40to41()
        setupDB()
        Dim myDataTable As DataTable
        Dim myOleCommand As OleDbCommand
        Dim strCurrent As String = ""
        myOleCommand = New OleDbCommand
        myOleCommand.CommandText = "select Version from MasterSettings"
        myDataTable = New DataTable
        MyTableFill(myOleCommand, myDataTable)
        ' Only the first row's Version is read. If MasterSettings is empty, strCurrent stays ""
        ' and matches no source label, so the step makes no changes.
        If myDataTable.Rows.Count > 0 Then
            strCurrent = myDataTable.Rows(0).Item("Version")
        End If

        ' The label must match this literal exactly. A database already at 4.1 or later falls
        ' through to cleanup.
        If strCurrent = "eTimeTrackLite 4.0" Then

            Select Case DBTypeCode
                Case "123" 'oracle
                    myOleCommand.CommandText = "ALTER TABLE MasterSettings ADD  IsAutoClearLogs NUMBER(10,0) "
                    MyExecuteNonQuery(myOleCommand)
                Case "789" 'SQL 
                    myOleCommand.CommandText = "ALTER TABLE MasterSettings ADD  IsAutoClearLogs int"
                    MyExecuteNonQuery(myOleCommand)
                Case "319" 'MS ACCESS
                    ' Access needs the ADD Column keyword pair here. The Oracle and SQL Server
                    ' forms omit Column.
                    myOleCommand.CommandText = "ALTER TABLE MasterSettings ADD Column IsAutoClearLogs BIT"
                    MyExecuteNonQuery(myOleCommand)
                Case Else
            End Select
            ' Runs after the ALTER because the column must exist first. It gives every existing
            ' settings row 0 instead of an empty value.
            myOleCommand.CommandText = "Update MasterSettings set IsAutoClearLogs = 0"
            MyExecuteNonQuery(myOleCommand)

            ' Written after the schema and data statements, so the label advances only once they
            ' have run.
            myOleCommand.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 4.1'"
            MyExecuteNonQuery(myOleCommand)
        End If
        myDataTable.Dispose()
        myDataTable = Nothing
        UnloadDB(False)
    End Sub
    ''' <summary>
    ''' Adds DeviceType to Devices and three late-rule columns to Categories, and creates the
    ''' CanteenItems and CanteenTimings tables. It then reassigns devices 1 and 2 as manual-entry
    ''' devices, adds permission 86 and calls AddCanteenDetails before setting the label to 4.2.
    ''' </summary>
    Public Shared Sub UPdateVersion41to42()
        setupDB()
        Dim myDataTable As DataTable
        Dim myOleCommand As OleDbCommand
        Dim strCurrent As String = ""
        myOleCommand = New OleDbCommand
        myOleCommand.CommandText = "select Version from MasterSettings"
        myDataTable = New DataTable
        MyTableFill(myOleCommand, myDataTable)
        If myDataTable.Rows.Count > 0 Then
            strCurrent = myDataTable.Rows(0).Item("Version")
        End If

        If strCurrent = "eTimeTrackLite 4.1" Then

            Select Case DBTypeCode
                Case "123" 'oracle
                    myOleCommand.CommandText = "ALTER TABLE Devices ADD  DEVICETYPE  varchar2(255)  "
                    MyExecuteNonQuery(myOleCommand)
                    ' Oracle takes a parenthesised list when one ALTER adds several columns.
                    myOleCommand.CommandText = "ALTER TABLE Categories ADD (  MarkAsAbsentForLate NUMBER(10,0) , ContiousLateDay NUMBER(10,0), AbsentDayType varchar2(255))"
                    MyExecuteNonQuery(myOleCommand)
                    myOleCommand.CommandText = "CREATE TABLE CANTEENITEMS (CANTEENITEMID NUMBER(10,0) NOT NULL ENABLE, CANTEENITEMNAME VARCHAR2(255), CANTEENITEMCODE VARCHAR2(255), CANTEENITEMSNAME VARCHAR2(255), EMPLOYEECONTRIBUTION VARCHAR2(255), EMPLOYERCONTRIBUTION VARCHAR2(255) , CONSTRAINT CANTEENITEM_PK PRIMARY KEY (CANTEENITEMID))"
                    MyExecuteNonQuery(myOleCommand)
                    ' This Oracle branch gives the key no identity, so the trigger fills
                    ' CANTEENITEMID when an insert leaves it null. It uses MAX+1, with NVL making
                    ' the first id 1 on an empty table; with ids 1, 2 and 5 present, the next is
                    ' 6. Doubled quotes inside the VB string become quoted identifiers in the SQL.
                    myOleCommand.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_CANTEENITEMS"" BEFORE insert on ""CANTEENITEMS"" for each row  WHEN (new.CANTEENITEMID IS NULL) begin SELECT (SELECT NVL(MAX(CANTEENITEMID),0)+1  FROM CANTEENITEMS) INTO :new.CANTEENITEMID FROM   dual; end;"
                    MyExecuteNonQuery(myOleCommand)
                    ' Explicitly enables the trigger just created, before any canteen rows are
                    ' inserted.
                    myOleCommand.CommandText = "ALTER TRIGGER  ""TGR_CANTEENITEMS"" ENABLE"
                    MyExecuteNonQuery(myOleCommand)

                    myOleCommand.CommandText = "CREATE TABLE CANTEENTIMINGS (CANTEENTIMINGID NUMBER(10,0) NOT NULL ENABLE, CANTEENTIMINGNAME VARCHAR2(255), CANTEENTIMINGCODE VARCHAR2(255), ITEMSALLOWED VARCHAR2(2000), BEGINTIME VARCHAR2(255), ENDTIME VARCHAR2(255) , DEFAULTITEM VARCHAR2(255) , CONSTRAINT CANTEENTIMING_PK PRIMARY KEY (CANTEENTIMINGID))"
                    MyExecuteNonQuery(myOleCommand)
                    ' Same MAX+1 numbering scheme as the items trigger, applied to
                    ' CANTEENTIMINGID.
                    myOleCommand.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_CANTEENTIMINGS"" BEFORE insert on ""CANTEENTIMINGS"" for each row  WHEN (new.CANTEENTIMINGID IS NULL) begin SELECT (SELECT NVL(MAX(CANTEENTIMINGID),0)+1  FROM CANTEENTIMINGS) INTO :new.CANTEENTIMINGID FROM   dual; end;"
                    MyExecuteNonQuery(myOleCommand)
                    myOleCommand.CommandText = "ALTER TRIGGER  ""TGR_CANTEENTIMINGS"" ENABLE"
                    MyExecuteNonQuery(myOleCommand)
                Case "789" 'SQL 
                    myOleCommand.CommandText = "ALTER TABLE Devices ADD  DeviceType  nvarchar(255) "
                    MyExecuteNonQuery(myOleCommand)
                    myOleCommand.CommandText = "ALTER TABLE Categories ADD  MarkAsAbsentForLate  int, ContiousLateDay int, AbsentDayType nvarchar(255) "
                    MyExecuteNonQuery(myOleCommand)

                    ' The identity(1,1) key starts at 1 and adds 1 per inserted row, so inserts
                    ' can omit CanteenItemId.
                    myOleCommand.CommandText = "CREATE TABLE CanteenItems ( CanteenItemId  Int identity(1,1), CanteenItemName nVarchar(255), CanteenItemCode nVarchar(255), CanteenItemSName nVarchar(255), EmployeeContribution nVarchar(255), EmployerContribution nVarchar(255) , CONSTRAINT CANTEENITEM_PK PRIMARY KEY (CanteenItemId))"
                    MyExecuteNonQuery(myOleCommand)
                    myOleCommand.CommandText = "CREATE TABLE CanteenTimings ( CanteenTimingId  Int identity(1,1), CanteenTimingName nVarchar(255), CanteenTimingCode nVarchar(255), ItemsAllowed nVarchar(2000), BeginTime nVarchar(255), EndTime nVarchar(255) ,DefaultItem nVarchar(255), CONSTRAINT CANTEENTIMING_PK PRIMARY KEY (CanteenTimingId))"
                    MyExecuteNonQuery(myOleCommand)
                Case "319" 'MS ACCESS

                    myOleCommand.CommandText = "ALTER TABLE Devices ADD Column DeviceType Text(255) "
                    MyExecuteNonQuery(myOleCommand)
                    myOleCommand.CommandText = "ALTER TABLE Categories ADD Column MarkAsAbsentForLate BIT ,ContiousLateDay NUMBER, AbsentDayType Text(255)"
                    MyExecuteNonQuery(myOleCommand)

                    myOleCommand.CommandText = "CREATE TABLE CanteenItems ( CanteenItemId   AUTOINCREMENT Not Null Primary key, CanteenItemName Text(255), CanteenItemCode Text(255), CanteenItemSName Text(255), EmployeeContribution Text(255), EmployerContribution Text(255) )"
                    MyExecuteNonQuery(myOleCommand)
                    ' ItemsAllowed is memo here because the other dialects give it 2000
                    ' characters, beyond Access's Text(255) limit.
                    myOleCommand.CommandText = "CREATE TABLE CanteenTimings ( CanteenTimingId   AUTOINCREMENT Not Null Primary key, CanteenTimingName Text(255), CanteenTimingCode Text(255), ItemsAllowed memo, BeginTime Text(255), EndTime Text(255), DefaultItem Text(255))"
                    MyExecuteNonQuery(myOleCommand)
                Case Else
            End Select
            ' Marks every existing device as Attendance before DeviceId 2 is rewritten below as
            ' the Canteen device.
            myOleCommand.CommandText = "Update Devices set DeviceType = 'Attendance'"
            MyExecuteNonQuery(myOleCommand)

            ' Resets the late-absence rules on every category: the flag and the day count to zero
            ' and AbsentDayType to an empty string.
            myOleCommand.CommandText = "Update Categories set MarkAsAbsentForLate = '0',ContiousLateDay=0,AbsentDayType=''"
            MyExecuteNonQuery(myOleCommand)

            ' Rows with DeviceId 1 and 2 become the manual-entry devices for attendance and
            ' canteen. If either id is absent, that update affects zero rows.
            myOleCommand.CommandText = "Update Devices set DeviceFName='Manual Entry(Attendance)',DeviceSName='ME(Attendance)',SerialNumber='',DeviceDirection='inout',ConnectionType='Tcp/IP',IpAddress='',BaudRate='',ComPort='', CommKey='0', DeviceType='Attendance' where DeviceId= 1"
            MyExecuteNonQuery(myOleCommand)

            myOleCommand.CommandText = "Update Devices set DeviceFName='Manual Entry(Canteen)',DeviceSName='ME(Canteen)',SerialNumber='',DeviceDirection='inout',ConnectionType='Tcp/IP',IpAddress='',BaudRate='',ComPort='', CommKey='0', DeviceType='Canteen' where DeviceId= 2"
            MyExecuteNonQuery(myOleCommand)

            ' Inserts the permission with the fixed id 86 rather than a generated one.
            myOleCommand.CommandText = "insert into Permissions(PermissionId,Permission) values(86,'ManageCanteen')"
            MyExecuteNonQuery(myOleCommand)

            ' Called only after both canteen tables have been created, and before the label moves
            ' to 4.2.
            AddCanteenDetails()

            myOleCommand.CommandText = "Update MasterSettings set Version='eTimeTrackLite 4.2'"
            MyExecuteNonQuery(myOleCommand)
        End If
        myDataTable.Dispose()
        myDataTable = Nothing
        UnloadDB(False)

    End Sub

    ''' <summary>
    ''' Data-only step that rewrites the misspelt names 'Attenedance Logs' and 'Snakes', 'Snakes1',
    ''' 'Snakes2' by exact match. It has no DBTypeCode branch, and rows that don't match are left
    ''' unchanged.
    ''' </summary>
    Public Shared Sub UPdateVersion42to43()
        setupDB()
        Dim myDataTable As DataTable
        Dim myOleCommand As OleDbCommand
        Dim strCurrent As String = ""
        myOleCommand = New OleDbCommand
        myOleCommand.CommandText = "select Version from MasterSettings"
        myDataTable = New DataTable
        MyTableFill(myOleCommand, myDataTable)
        If myDataTable.Rows.Count > 0 Then
            strCurrent = myDataTable.Rows(0).Item("Version")
        End If
        If strCurrent = "eTimeTrackLite 4.2" Then
            myOleCommand.CommandText = "Update ReportCustom set ReportName = 'Attendance Logs' where ReportName='Attenedance Logs'"
            MyExecuteNonQuery(myOleCommand)
            myOleCommand.CommandText = "Update CanteenItems set CanteenItemName = 'Snacks', CanteenItemSName='Snacks' where CanteenItemName='Snakes'"
            MyExecuteNonQuery(myOleCommand)
            myOleCommand.CommandText = "Update CanteenTimings set CanteenTimingName = 'Snacks1', CanteenTimingCode='Snacks1' where CanteenTimingName='Snakes1'"
            MyExecuteNonQuery(myOleCommand)
            myOleCommand.CommandText = "Update CanteenTimings set CanteenTimingName = 'Snacks2', CanteenTimingCode='Snacks2' where CanteenTimingName='Snakes2'"
            MyExecuteNonQuery(myOleCommand)
            myOleCommand.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 4.3'"
            MyExecuteNonQuery(myOleCommand)
        End If
        myDataTable.Dispose()
        myDataTable = Nothing
        UnloadDB(False)
    End Sub

    ''' <summary>
    ''' Adds LeaveTypeId to AttendanceLogs and creates PunchTimeDetails for SQL Server and Access.
    ''' It then backfills LeaveTypeId by matching leave-type names against each log's LeaveType
    ''' text. The outer Try/Finally releases the connection whether or not a statement throws.
    ''' </summary>
    Public Shared Sub UPdateVersion43to44()
        setupDB()
        Try
        Dim myDataTable As DataTable
        Dim myOleCommand As OleDbCommand
        Dim strCurrent As String = ""
        myOleCommand = New OleDbCommand
        myOleCommand.CommandText = "select Version from MasterSettings"
        myDataTable = New DataTable
        MyTableFill(myOleCommand, myDataTable)
        If myDataTable.Rows.Count > 0 Then
            strCurrent = myDataTable.Rows(0).Item("Version")
        End If

        If strCurrent = "eTimeTrackLite 4.3" Then
            ' No Case Else here: any other DBTypeCode skips the DDL entirely. Oracle gets only the
            ' new column, not PunchTimeDetails.
            Select Case DBTypeCode
                Case "123" 'oracle
                    ' Each DDL statement has its own Try with an empty Catch, so a failure there
                    ' does not stop the step. The UPDATE below still needs LeaveTypeId to exist.
                    Try
                        myOleCommand.CommandText = "ALTER TABLE AttendanceLogs ADD  LeaveTypeId NUMBER(10,0)"
                        MyExecuteNonQuery(myOleCommand)
                    Catch ex As Exception
                    End Try
                Case "789" 'SQL Server
                    Try
                        myOleCommand.CommandText = "ALTER TABLE AttendanceLogs ADD  LeaveTypeId  int"
                        MyExecuteNonQuery(myOleCommand)
                    Catch ex As Exception
                    End Try
                    Try
                        ' The brackets quote the column name date.
                        myOleCommand.CommandText = "Create Table PunchTimeDetails(PunchTimeDetailsId Int identity(1,1), tktno Nvarchar(255), hhmm Float, tmmm Float, hh_mm Float, flag Nvarchar(255) , [date] DateTime, sno float , INOUT Nvarchar(255) , Constraint PunchTimeDetails_Pk Primary Key (PunchTimeDetailsId))"
                        MyExecuteNonQuery(myOleCommand)
                    Catch ex As Exception
                    End Try
                Case "319" 'Ms Access
                    Try
                        myOleCommand.CommandText = "ALTER TABLE AttendanceLogs ADD Column LeaveTypeId NUMBER "
                        MyExecuteNonQuery(myOleCommand)
                    Catch ex As Exception
                    End Try
                    Try
                        myOleCommand.CommandText = "Create Table PunchTimeDetails(PunchTimeDetailsId AUTOINCREMENT Not Null Primary key,  tktno Text(255), hhmm Number, tmmm Number, hh_mm Number, flag Text(255) , [date] DateTime, sno Number  , INOUT Text(255) )"
                        MyExecuteNonQuery(myOleCommand)
                    Catch ex As Exception
                    End Try
            End Select
            ' Every log starts at 0, so a log whose LeaveType matches no leave type keeps 0 after
            ' the loop.
            myOleCommand.CommandText = "Update  AttendanceLogs set LeaveTypeId=0"
            MyExecuteNonQuery(myOleCommand)
            Dim objError As New ErrorObj
            Dim i As Integer = 0
            Dim recList As New ArrayList()
            ' Fills recList with RecordList items; the loop below uses their Id and Name.
            LeaveTypeManagement.GetAllLeaveTypeList(recList, objError)
            While recList.Count > i
                Dim strLeaveName As String = DirectCast(recList.Item(i), RecordList).Name
                ' Drops a leading "del_" by ordinal comparison before matching. For example,
                ' "del_Sick" is matched against logs whose LeaveType is 'Sick'.
                If strLeaveName.StartsWith("del_", StringComparison.Ordinal) Then strLeaveName = strLeaveName.Substring(4)
                ' The name is trimmed and its single quotes are doubled for the SQL literal, so
                ' Doctor's becomes 'Doctor''s'. If two entries reduce to the same name, the later
                ' one in recList runs last and its Id stays on those logs.
                myOleCommand.CommandText = "Update  AttendanceLogs set LeaveTypeId=" & DirectCast(recList.Item(i), RecordList).Id & "  where LeaveType='" & Trim(strLeaveName).Replace("'", "''") & "'"
                MyExecuteNonQuery(myOleCommand)
                i = i + 1
            End While

            ' Set only after the reset and the backfill loop have run.
            myOleCommand.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 4.4'"
            MyExecuteNonQuery(myOleCommand)
        End If
        myDataTable.Dispose()
        myDataTable = Nothing
        Finally
            ' Runs on both normal exit and exception, so the connection opened by setupDB is
            ' always released.
            UnloadDB(False)
        End Try

    End Sub


End Class
End Namespace
