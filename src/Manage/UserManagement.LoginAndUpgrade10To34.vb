' Validates a login against the Users table, then fills the passed user object with its role
' flags, permitted company ids and permissions. It also runs a chain of one-step schema upgrades
' keyed on the Version text in MasterSettings. Every method opens the shared connection with
' setupDB and closes it with UnloadDB(False), and runs its statements through MyTableFill and
' MyExecuteNonQuery. Each upgrade runs only when the stored Version equals its exact source
' string, and writes its target string as its last statement. The upgrades are therefore meant to
' be called in ascending order, and repeating one is a no-op.
Namespace Manage
Partial Public Class UserManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Check for User Validity during Login
    ''' </summary>
    Public Shared Sub GetLoginDetails(ByRef ObjLoginUser As Data.Admin.User, ByRef objError As Data.Common.ErrorObj)
        ' Everything after setupDB sits inside this Try, so the Finally below releases the
        ' connection whether the lookups succeed or throw.
        Try
            ' The caller's error object is replaced rather than reused, so an empty Message after
            ' the call means no exception was caught here.
            objError = New Data.Common.ErrorObj()
            setupDB()
            Dim MyOleDbCommand As New OleDb.OleDbCommand()
            ' OleDb binds "?" placeholders by position, not by name, so the two AddWithValue calls
            ' below must stay in login-then-password order. Only rows with RecordStatus = 1 can
            ' match.
            MyOleDbCommand.CommandText = "select * from Users where LoginName= ? and LoginPassword= ? and RecordStatus = 1 "
            ' A Nothing login or password is sent as an empty string instead of a null parameter
            ' value.
            MyOleDbCommand.Parameters.AddWithValue("?", If(ObjLoginUser.Login, ""))
            MyOleDbCommand.Parameters.AddWithValue("?", If(ObjLoginUser.Password, ""))
            Dim DataTable1 As New DataTable
            MyTableFill(MyOleDbCommand, DataTable1)
            ' The same command object is reused for the company and permission queries, which take
            ' no parameters, so the two bound values are cleared first.
            MyOleDbCommand.Parameters.Clear()

            ' When no row matches, the user object keeps its incoming UserId and flags, and the
            ' company and permission queries below still run with those values.
            If DataTable1.Rows.Count > 0 Then
                ObjLoginUser.UserId = CInt(DataTable1.Rows(0)("UserId"))
                ObjLoginUser.RoleName = CStr(DataTable1.Rows(0)("Role"))
                ObjLoginUser.IsAdmin = CBool(DataTable1.Rows(0)("IsAdmin"))
                ObjLoginUser.AccessInvisible = CBool(DataTable1.Rows(0)("AccessI"))
                ObjLoginUser.TwoFactor = CBool(DataTable1.Rows(0)("TwoFactor"))
                ObjLoginUser.C1Email = ""
                ' The C1 value gets its own Try so that a DBNull or failed cast leaves C1Email as
                ' the empty string set just above, without aborting the login.
                Try
                    ObjLoginUser.C1Email = CStr(DataTable1.Rows(0)("C1"))
                Catch ex As Exception
                End Try
                ' The flag is read from the passed object, not from the row just fetched. When it
                ' is False and the caller supplied a NewPassword, the stored password is
                ' overwritten and MigrateToOtherCryptography is set to 1 in the same statement.
                If ObjLoginUser.MigrateToOtherCryptography = False Then
                    Try
                        If ObjLoginUser.NewPassword <> "" Then
                            ' UserId here is the value just read from the matched row.
                            Dim MyCmd As New OleDb.OleDbCommand("Update Users set  LoginPassword=?,MigrateToOtherCryptography=1 where UserId = " & ObjLoginUser.UserId)
                            MyCmd.Parameters.AddWithValue("?", ObjLoginUser.NewPassword)
                            MyExecuteNonQuery(MyCmd)
                        End If
                    Catch ex As Exception
                    End Try
                End If
            End If

            ' Admins with AccessInvisible see every company, other admins only rows whose
            ' CompanyIsVisible equals -1, and non-admins only the companies linked to their UserId
            ' in UserCompanies.
            If ObjLoginUser.IsAdmin Then
                If ObjLoginUser.AccessInvisible Then
                    MyOleDbCommand.CommandText = "SELECT CompanyId FROM  Companies"
                Else
                    MyOleDbCommand.CommandText = "SELECT CompanyId FROM  Companies where CompanyIsVisible =-1"
                End If
            Else
                MyOleDbCommand.CommandText = "SELECT CompanyId FROM  UserCompanies where UserId = " & ObjLoginUser.UserId
            End If
            Dim DataTableCompany As New DataTable()
            MyTableFill(MyOleDbCommand, DataTableCompany)
            Dim i As Integer
            ' Ids are appended with a trailing comma, onto whatever CompanyIdList already held.
            ' Example: rows 3 and 7 starting from an empty list give "3,7,", and the Remove below
            ' cuts from the last comma to give "3,7".
            For i = 0 To DataTableCompany.Rows.Count - 1
                ObjLoginUser.CompanyIdList = ObjLoginUser.CompanyIdList & DataTableCompany.Rows(i)("CompanyId") & ","
            Next
            ' In VB a String compared with Nothing treats Nothing as "", so this skips both
            ' Nothing and an empty list. That matters because LastIndexOf(",") would return -1
            ' there and Remove(-1) would throw.
            If ObjLoginUser.CompanyIdList <> Nothing Then
                ObjLoginUser.CompanyIdList = ObjLoginUser.CompanyIdList.Remove(ObjLoginUser.CompanyIdList.LastIndexOf(","))
            End If
            ' Admins get every row in Permissions, while other users get only those joined through
            ' UserPermissions for their UserId.
            If ObjLoginUser.IsAdmin Then
                MyOleDbCommand.CommandText = "SELECT  Permissions.Permission, Permissions.PermissionId FROM Permissions "
            Else
                MyOleDbCommand.CommandText = "SELECT  Permissions.Permission, Permissions.PermissionId FROM Permissions INNER JOIN UserPermissions ON Permissions.PermissionId = UserPermissions.PermissionId where UserId = " & ObjLoginUser.UserId
            End If

            Dim DataTablePermission As New DataTable()
            MyTableFill(MyOleDbCommand, DataTablePermission)
            Dim k As Integer
            ' Each permission row feeds three outputs in step. PermissionIdList gets a
            ' comma-joined id string, trimmed the same way as the company list. PermissionList
            ' gets an Id/Name record, and PermissionNameList gets the name with surrounding spaces
            ' trimmed.
            For k = 0 To DataTablePermission.Rows.Count - 1
                ObjLoginUser.PermissionIdList = ObjLoginUser.PermissionIdList & DataTablePermission.Rows(k)("PermissionId") & ","
                Dim RecordList As New Data.Common.RecordList
                RecordList.Id = CInt(DataTablePermission.Rows(k)("PermissionId"))
                RecordList.Name = CStr(DataTablePermission.Rows(k)("Permission"))
                ' PermissionList and PermissionNameList are added to, not created, so the caller
                ' must pass them already instantiated. Entries from earlier calls on the same
                ' object remain.
                ObjLoginUser.PermissionList.Add(RecordList)
                ObjLoginUser.PermissionNameList.Add(Trim(CStr(DataTablePermission.Rows(k)("Permission"))))
                RecordList = Nothing
            Next
            If ObjLoginUser.PermissionIdList <> Nothing Then
                ObjLoginUser.PermissionIdList = ObjLoginUser.PermissionIdList.Remove(ObjLoginUser.PermissionIdList.LastIndexOf(","))
            End If
            DataTable1.Dispose()
            DataTable1 = Nothing
            DataTableCompany.Dispose()
            DataTableCompany = Nothing
        Catch ex As Exception
            ' Only the message is kept. The exception is not rethrown, so callers learn of a
            ' failure solely through objError.Message, and the user object may be partly filled.
            objError.Message = ex.Message
        Finally
            ' UnloadDB(False) runs on every path out of the Try, including after a caught
            ' exception.
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' The upgrade methods share one shape. Each reads Version, runs its statements only on an
    ''' exact match, and writes the new Version last. None has a Try, so an exception propagates to
    ''' the caller, leaves Version at the old value and leaves any schema changes already made in
    ''' place.
    ''' </summary>
    Public Shared Sub UPdateVersion10to11()
        setupDB()
        Dim MyOleDbCommand As New OleDb.OleDbCommand()
        Dim Version As String = ""
        MyOleDbCommand.CommandText = "select Version from MasterSettings"
        Dim DataTable1 As New DataTable()
        MyTableFill(MyOleDbCommand, DataTable1)
        ' Only the first MasterSettings row is read. With an empty table Version stays "", no
        ' guard matches, and nothing is changed.
        If DataTable1.Rows.Count > 0 Then
            Version = CStr(DataTable1.Rows(0)("Version"))
        End If

        ' The comparison is exact and case-sensitive text equality, so any other stored value,
        ' including a later version, skips the whole block.
        If Version = "eTimeTrackLite 1.0" Then
            MyOleDbCommand.CommandText = "insert into Permissions(Permission) values('Edit Leave Summary')"
            MyExecuteNonQuery(MyOleDbCommand)
            MyOleDbCommand.CommandText = "insert into Permissions(Permission) values('Online Downloader')"
            MyExecuteNonQuery(MyOleDbCommand)
            ' A single ALTER adds all seven text columns C1 to C7 to Devices.
            MyOleDbCommand.CommandText = "ALTER TABLE Devices ADD Column C1 Text(255),C2 Text(255),C3 Text(255),C4 Text(255),C5 Text(255),C6 Text(255),C7 Text(255)"
            MyExecuteNonQuery(MyOleDbCommand)
            ' The version bump comes after the schema and permission changes, so the next step in
            ' the chain only sees the new Version once those changes have run.
            MyOleDbCommand.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 1.1'"
            MyExecuteNonQuery(MyOleDbCommand)
        End If
        DataTable1.Dispose()
        DataTable1 = Nothing
        UnloadDB(False)
    End Sub
    ''' <summary>
    ''' Only the stored Version changes; this step keeps the chain unbroken so that
    ''' UPdateVersion12to13 finds its source string.
    ''' </summary>
    Public Shared Sub UPdateVersion11to12()
        setupDB()
        Dim MyOleDbCommand As New OleDb.OleDbCommand()
        Dim Version As String = ""
        MyOleDbCommand.CommandText = "select Version from MasterSettings"
        Dim DataTable1 As New DataTable()
        MyTableFill(MyOleDbCommand, DataTable1)
        If DataTable1.Rows.Count > 0 Then
            Version = CStr(DataTable1.Rows(0)("Version"))
        End If

        If Version = "eTimeTrackLite 1.1" Then
            MyOleDbCommand.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 1.2'"
            MyExecuteNonQuery(MyOleDbCommand)
        End If
        DataTable1.Dispose()
        DataTable1 = Nothing
        UnloadDB(False)
    End Sub

    Public Shared Sub UPdateVersion12to13()
        setupDB()
        Dim MyOleDbCommand As New OleDb.OleDbCommand()
        Dim Version As String = ""
        MyOleDbCommand.CommandText = "select Version from MasterSettings"
        Dim DataTable1 As New DataTable()
        MyTableFill(MyOleDbCommand, DataTable1)
        If DataTable1.Rows.Count > 0 Then
            Version = CStr(DataTable1.Rows(0)("Version"))
        End If

        If Version = "eTimeTrackLite 1.2" Then
            MyOleDbCommand.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 1.3'"
            MyExecuteNonQuery(MyOleDbCommand)
        End If
        DataTable1.Dispose()
        DataTable1 = Nothing
        UnloadDB(False)
    End Sub

    ''' <summary>
    ''' This is the largest step. It adds three permissions and removes one, adds columns to
    ''' Devices, Companies, Categories, MasterSettings and AttendanceLogs, and creates VisitorLogs.
    ''' </summary>
    Public Shared Sub UPdateVersion13to20()
        setupDB()
        Dim MyOleDbCommand As New OleDb.OleDbCommand()
        Dim Version As String = ""
        MyOleDbCommand.CommandText = "select Version from MasterSettings"
        Dim DataTable1 As New DataTable()
        MyTableFill(MyOleDbCommand, DataTable1)
        If DataTable1.Rows.Count > 0 Then
            Version = CStr(DataTable1.Rows(0)("Version"))
        End If

        If Version = "eTimeTrackLite 1.3" Then
            MyOleDbCommand.CommandText = "insert into Permissions(Permission) values('Visitor Management')"
            MyExecuteNonQuery(MyOleDbCommand)
            MyOleDbCommand.CommandText = "insert into Permissions(Permission) values('Backup/Restore Old Logs')"
            MyExecuteNonQuery(MyOleDbCommand)
            MyOleDbCommand.CommandText = "insert into Permissions(Permission) values('Edit Attendance Remarks')"
            MyExecuteNonQuery(MyOleDbCommand)

            'delete permission Extra hours
            MyOleDbCommand.CommandText = "delete from Permissions where Permission='Edit Extra Hour Shifts'"
            MyExecuteNonQuery(MyOleDbCommand)


            ' Each ALTER ... ADD is followed by an Update that fills the new column for existing
            ' rows, since those rows otherwise hold null in it.
            MyOleDbCommand.CommandText = "ALTER TABLE Devices ADD Column CommKey Text(255)"
            MyExecuteNonQuery(MyOleDbCommand)
            MyOleDbCommand.CommandText = "update Devices set CommKey='0'"
            MyExecuteNonQuery(MyOleDbCommand)

            MyOleDbCommand.CommandText = "ALTER TABLE Companies ADD Column CompanyeMail Text(255),CompanyWebsite Text(255)"
            MyExecuteNonQuery(MyOleDbCommand)
            MyOleDbCommand.CommandText = "update Companies set CompanyeMail='', CompanyWebsite=''"
            MyExecuteNonQuery(MyOleDbCommand)

            'new fields WeeklyOff1 and WeeklyOff2 in categories
            MyOleDbCommand.CommandText = "ALTER TABLE Categories ADD Column WeeklyOff1 Text(255),WeeklyOff2 Text(255)"
            MyExecuteNonQuery(MyOleDbCommand)
            ' Every existing category gets WeeklyOff1 = '0' and WeeklyOff2 = '6'. New columns are
            ' declared as text, so the values are quoted strings.
            MyOleDbCommand.CommandText = "update Categories set WeeklyOff1='0', WeeklyOff2='6'"
            MyExecuteNonQuery(MyOleDbCommand)

            'field IsAutoShift in MasterSettings
            MyOleDbCommand.CommandText = "ALTER TABLE MasterSettings ADD Column IsAutoShift BIT"
            MyExecuteNonQuery(MyOleDbCommand)
            MyOleDbCommand.CommandText = "update MasterSettings set IsAutoShift=0"
            MyExecuteNonQuery(MyOleDbCommand)
            MyOleDbCommand.CommandText = "ALTER TABLE AttendanceLogs ADD Column Remarks Text(255)"
            MyExecuteNonQuery(MyOleDbCommand)
            MyOleDbCommand.CommandText = "update AttendanceLogs set Remarks=''"
            MyExecuteNonQuery(MyOleDbCommand)

            'new Table Visitor Logs
            MyOleDbCommand.CommandText = "CREATE TABLE VisitorLogs ( VisitorLogId   AUTOINCREMENT Not Null Primary key, VisitorName Text (255), VisitorCompany Text (255), VisitorAddress  Text (255), VisitorPhoneNo Text (255), VisitorEmail Text (255) ,Purpose Text  (255),ToMeetName Text (255) ,ToMeetCompany Text (255),ToMeetDepartment Text (255) ,VisitorIntime datetime,VisitorOutTime datetime,VisitorRemarks Memo,EmployeeCode Text  (255) )"

            ' VisitorLogs gets an AUTOINCREMENT primary key. UPdateVersion31to32 later adds
            ' BadgeRemarks to this table, so this step must have run first.
            MyExecuteNonQuery(MyOleDbCommand)

            MyOleDbCommand.CommandText = "ALTER TABLE MasterSettings Add COLUMN IsDeviceCodeSame BIT"
            MyExecuteNonQuery(MyOleDbCommand)
            ' The new IsDeviceCodeSame column is copied row by row from the existing
            ' IsEmpCodeAndEmpCodeInDeviceIsSame column, so it must follow the ALTER above.
            MyOleDbCommand.CommandText = "update  MasterSettings set IsDeviceCodeSame = IsEmpCodeAndEmpCodeInDeviceIsSame"
            MyExecuteNonQuery(MyOleDbCommand)

            ' The step moves straight from 1.3 to 2.0, so UPdateVersion20to21 is the next method
            ' that can match.
            MyOleDbCommand.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 2.0'"
            MyExecuteNonQuery(MyOleDbCommand)
        End If
        DataTable1.Dispose()
        DataTable1 = Nothing
        UnloadDB(False)
    End Sub

    Public Shared Sub UPdateVersion20to21()
        setupDB()
        Dim MyOleDbCommand As New OleDb.OleDbCommand()
        Dim Version As String = ""
        MyOleDbCommand.CommandText = "select Version from MasterSettings"
        Dim DataTable1 As New DataTable()
        MyTableFill(MyOleDbCommand, DataTable1)
        If DataTable1.Rows.Count > 0 Then
            Version = CStr(DataTable1.Rows(0)("Version"))
        End If

        If Version = "eTimeTrackLite 2.0" Then
            MyOleDbCommand.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 2.1'"
            MyExecuteNonQuery(MyOleDbCommand)
        End If
        DataTable1.Dispose()
        DataTable1 = Nothing
        UnloadDB(False)
    End Sub

    Public Shared Sub UPdateVersion21to22()
        setupDB()
        Dim MyOleDbCommand As New OleDb.OleDbCommand()
        Dim Version As String = ""
        MyOleDbCommand.CommandText = "select Version from MasterSettings"
        Dim DataTable1 As New DataTable()
        MyTableFill(MyOleDbCommand, DataTable1)
        If DataTable1.Rows.Count > 0 Then
            Version = CStr(DataTable1.Rows(0)("Version"))
        End If

        If Version = "eTimeTrackLite 2.1" Then
            MyOleDbCommand.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 2.2'"
            MyExecuteNonQuery(MyOleDbCommand)
        End If
        DataTable1.Dispose()
        DataTable1 = Nothing
        UnloadDB(False)
    End Sub
    Public Shared Sub UPdateVersion22to30()
        setupDB()
        Dim MyOleDbCommand As New OleDb.OleDbCommand()
        Dim Version As String = ""
        MyOleDbCommand.CommandText = "select Version from MasterSettings"
        Dim DataTable1 As New DataTable()
        MyTableFill(MyOleDbCommand, DataTable1)
        If DataTable1.Rows.Count > 0 Then
            Version = CStr(DataTable1.Rows(0)("Version"))
        End If

        If Version = "eTimeTrackLite 2.2" Then
            MyOleDbCommand.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 3.0'"
            MyExecuteNonQuery(MyOleDbCommand)
        End If
        DataTable1.Dispose()
        DataTable1 = Nothing
        UnloadDB(False)
    End Sub

    Public Shared Sub UPdateVersion30to31()
        setupDB()
        Dim MyOleDbCommand As New OleDb.OleDbCommand()
        Dim Version As String = ""
        MyOleDbCommand.CommandText = "select Version from MasterSettings"
        Dim DataTable1 As New DataTable()
        MyTableFill(MyOleDbCommand, DataTable1)
        If DataTable1.Rows.Count > 0 Then
            Version = CStr(DataTable1.Rows(0)("Version"))
        End If

        ' From this step on, the DDL differs by DBTypeCode, and each of the three cases uses its
        ' own column types and ALTER syntax. The data Updates after End Select are shared by all
        ' cases.
        If Version = "eTimeTrackLite 3.0" Then

            'Add memo fields in MasterSettings and one field in Categories
            Select Case DBTypeCode
                Case "123"
                    MyOleDbCommand.CommandText = "ALTER TABLE Categories ADD  MarkWOandHAsAbsent int"
                    MyExecuteNonQuery(MyOleDbCommand)

                    ' This case wraps the column list in parentheses and uses varchar2(2000). The
                    ' next case lists the same seven columns without parentheses as
                    ' nvarchar(2000), and the third adds them as memo.
                    MyOleDbCommand.CommandText = "ALTER TABLE MasterSettings ADD ( MemoAbsentSubject varchar2(2000) , MemoLateEarlySubject varchar2(2000) , MemoMissedPunchSubject varchar2(2000) , MemoSignature varchar2(2000) , MemoAbsentText varchar2(2000) , MemoLateEarlyText varchar2(2000) , MemoMissedPunchText varchar2(2000) )"
                    MyExecuteNonQuery(MyOleDbCommand)
                Case "789"
                    MyOleDbCommand.CommandText = "ALTER TABLE Categories ADD  MarkWOandHAsAbsent int"
                    MyExecuteNonQuery(MyOleDbCommand)

                    MyOleDbCommand.CommandText = "ALTER TABLE MasterSettings ADD  MemoAbsentSubject nvarchar(2000) , MemoLateEarlySubject nvarchar(2000) , MemoMissedPunchSubject nvarchar(2000) , MemoSignature nvarchar(2000) , MemoAbsentText nvarchar(2000) , MemoLateEarlyText nvarchar(2000) , MemoMissedPunchText nvarchar(2000) "
                    MyExecuteNonQuery(MyOleDbCommand)

                Case "319"
                    MyOleDbCommand.CommandText = "ALTER TABLE Categories ADD Column MarkWOandHAsAbsent BIT"
                    MyExecuteNonQuery(MyOleDbCommand)

                    MyOleDbCommand.CommandText = "ALTER TABLE MasterSettings ADD Column MemoAbsentSubject memo,MemoLateEarlySubject memo,MemoMissedPunchSubject memo,MemoSignature memo,MemoAbsentText memo,MemoLateEarlyText memo,MemoMissedPunchText memo"
                    MyExecuteNonQuery(MyOleDbCommand)
            End Select
            ' MarkWOandHAsAbsent is declared as int in two cases and as BIT in the third, and
            ' every existing category is set to -1 in all of them.
            MyOleDbCommand.CommandText = "Update Categories set MarkWOandHAsAbsent = -1"
            MyExecuteNonQuery(MyOleDbCommand)
            ' One Update fills all seven memo fields with default subjects, bodies and signature.
            ' The string literals use single quotes, so any apostrophe added to this text would
            ' need doubling.
            MyOleDbCommand.CommandText = "Update MasterSettings set MemoAbsentSubject='ABSENTEEISM NOTICE/MEMO.',MemoLateEarlySubject='LATE-COMING/EARLY-GOING NOTICE/MEMO.',MemoMissedPunchSubject='MISSED OUT PUNCH NOTICE/MEMO.',MemoAbsentText='It has been observed from the Attendance Record that you were Absent from the duty unauthorisedly i.e. without permission on below said attendance date. Please give an explanation to the Authorised person immediately.',MemoLateEarlyText='It has been observed from the Attendance Record that you were  Coming Late or Going Early from the duty unauthorisedly i.e. without permission on below said attendance date. Please give an explanation to the Authorised person immediately.',MemoMissedPunchText='It  has been observed from the Attendance Record that you are not punching properly which is resulting into Missed Out Punch records in our attendance reports. Kindly explain the reason and co-operate with us to know exact out punch.',MemoSignature='Administrator'"
            MyExecuteNonQuery(MyOleDbCommand)
            'this is put default values of memo fileds
            MyOleDbCommand.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 3.1'"
            MyExecuteNonQuery(MyOleDbCommand)
        End If
        DataTable1.Dispose()
        DataTable1 = Nothing
        UnloadDB(False)
    End Sub

    Public Shared Sub UPdateVersion31to32()
        setupDB()
        Dim MyOleDbCommand As New OleDb.OleDbCommand()
        Dim Version As String = ""
        MyOleDbCommand.CommandText = "select Version from MasterSettings"
        Dim DataTable1 As New DataTable()
        MyTableFill(MyOleDbCommand, DataTable1)
        If DataTable1.Rows.Count > 0 Then
            Version = CStr(DataTable1.Rows(0)("Version"))
        End If

        ' BadgeRemarks is added to VisitorLogs with the column type of each DBTypeCode case and
        ' then set to '' for existing visitor rows.
        If Version = "eTimeTrackLite 3.1" Then
            'Add 1 field in Visitor Logs to store Badge Remarks
            Select Case DBTypeCode
                Case "123"
                    MyOleDbCommand.CommandText = "ALTER TABLE VisitorLogs ADD  BadgeRemarks varchar2(2000)"
                    MyExecuteNonQuery(MyOleDbCommand)
                Case "789"
                    MyOleDbCommand.CommandText = "ALTER TABLE VisitorLogs ADD  BadgeRemarks nvarchar(2000)"
                    MyExecuteNonQuery(MyOleDbCommand)
                Case "319"
                    MyOleDbCommand.CommandText = "ALTER TABLE VisitorLogs ADD Column BadgeRemarks memo"
                    MyExecuteNonQuery(MyOleDbCommand)
            End Select

            ' This runs for every DBTypeCode, so the column must have been added by one of the
            ' three cases above.
            MyOleDbCommand.CommandText = "Update VisitorLogs set BadgeRemarks = ''"
            MyExecuteNonQuery(MyOleDbCommand)

            MyOleDbCommand.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 3.2'"
            MyExecuteNonQuery(MyOleDbCommand)
        End If
        DataTable1.Dispose()
        DataTable1 = Nothing
        UnloadDB(False)
    End Sub

    Public Shared Sub UPdateVersion32to33()
        setupDB()
        Dim MyOleDbCommand As New OleDb.OleDbCommand()
        Dim Version As String = ""
        MyOleDbCommand.CommandText = "select Version from MasterSettings"
        Dim DataTable1 As New DataTable()
        MyTableFill(MyOleDbCommand, DataTable1)
        If DataTable1.Rows.Count > 0 Then
            Version = CStr(DataTable1.Rows(0)("Version"))
        End If

        If Version = "eTimeTrackLite 3.2" Then

            'Add 1 field in LeaveTypes
            'Add 1 field in Employees
            Select Case DBTypeCode
                Case "123"
                    MyOleDbCommand.CommandText = "ALTER TABLE LeaveTypes ADD  IsAllowNegativeBalance Number"
                    MyExecuteNonQuery(MyOleDbCommand)
                    MyOleDbCommand.CommandText = "ALTER TABLE Employees ADD  Location Varchar2(255)"
                    MyExecuteNonQuery(MyOleDbCommand)
                Case "789"
                    MyOleDbCommand.CommandText = "ALTER TABLE LeaveTypes ADD  IsAllowNegativeBalance Int"
                    MyExecuteNonQuery(MyOleDbCommand)
                    MyOleDbCommand.CommandText = "ALTER TABLE Employees ADD  Location nvarchar(255)"
                    MyExecuteNonQuery(MyOleDbCommand)
                Case "319"
                    MyOleDbCommand.CommandText = "ALTER TABLE LeaveTypes ADD Column IsAllowNegativeBalance Bit"
                    MyExecuteNonQuery(MyOleDbCommand)
                    MyOleDbCommand.CommandText = "ALTER TABLE Employees ADD Column Location Text(255)"
                    MyExecuteNonQuery(MyOleDbCommand)
            End Select

            ' Existing leave types get IsAllowNegativeBalance = -1 and existing employees an empty
            ' Location, after the per-case ALTERs.
            MyOleDbCommand.CommandText = "Update LeaveTypes set IsAllowNegativeBalance = -1"
            MyExecuteNonQuery(MyOleDbCommand)

            MyOleDbCommand.CommandText = "Update Employees set Location = ''"
            MyExecuteNonQuery(MyOleDbCommand)

            MyOleDbCommand.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 3.3'"
            MyExecuteNonQuery(MyOleDbCommand)
        End If
        DataTable1.Dispose()
        DataTable1 = Nothing
        UnloadDB(False)
    End Sub

    ''' <summary>
    ''' This step creates LogRecordFormat in each DBTypeCode's syntax and seeds one default row,
    ''' then sets Version to 3.4.
    ''' </summary>
    Public Shared Sub UPdateVersion33to34()
        setupDB()
        Dim MyOleDbCommand As New OleDb.OleDbCommand()
        Dim Version As String = ""
        MyOleDbCommand.CommandText = "select Version from MasterSettings"
        Dim DataTable1 As New DataTable()
        MyTableFill(MyOleDbCommand, DataTable1)
        If DataTable1.Rows.Count > 0 Then
            Version = CStr(DataTable1.Rows(0)("Version"))
        End If

        If Version = "eTimeTrackLite 3.3" Then

            'Add LogRecordFormat table
            Select Case DBTypeCode
                Case "123"
                    MyOleDbCommand.CommandText = "CREATE TABLE LOGRECORDFORMAT ( LOGFORMATID   NUMBER(10,0) NOT NULL ENABLE, STATUS VARCHAR2(255), FILENAME VARCHAR2(255), FILEFORMAT  VARCHAR2(255), SEPARATOR VARCHAR2(255), DATAFIELD1 VARCHAR2(255) ,DATAFIELD2 VARCHAR2(255),DATAFIELD3 VARCHAR2(255) ,DATAFIELD4 VARCHAR2(255),DATAFIELD5 VARCHAR2(255) ,DATAFIELD6 VARCHAR2(255),DATAFIELD7 VARCHAR2(255),FORMAT1 VARCHAR2(255),FORMAT2 VARCHAR2(255),FORMAT3 VARCHAR2(255),FORMAT4 VARCHAR2(255),FORMAT5 VARCHAR2(255),FORMAT6 VARCHAR2(255),FORMAT7 VARCHAR2(255),LBL1 VARCHAR2(255), LBL2 VARCHAR2(255), INDIR VARCHAR2(255), OUTDIR VARCHAR2(255), BREAKIN VARCHAR2(255) , BREAKOUT VARCHAR2(255), SQLSTATUS VARCHAR2(255), MSACCESSSTATUS VARCHAR2(255),ORACLESTATUS VARCHAR2(255),CONSTRAINT LOGFORMAT_PK PRIMARY KEY (LOGFORMATID))"
                    MyExecuteNonQuery(MyOleDbCommand)

                    'This is auto increament file in Oracle...but we have cerate trigger for auto increament
                    MyOleDbCommand.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_LOGRECORDFORMAT"" BEFORE insert on ""LOGRECORDFORMAT"" for each row WHEN (new.LOGFORMATID IS NULL) begin SELECT (SELECT NVL(MAX(LOGFORMATID),0)+1  FROM LOGRECORDFORMAT) INTO :new.LOGFORMATID FROM   dual; end;   "
                    MyExecuteNonQuery(MyOleDbCommand)

                Case "789"
                    ' identity(1,1) numbers LogFormatId from 1 upward in steps of 1, so the seed
                    ' row inserted below gets 1.
                    MyOleDbCommand.CommandText = "CREATE TABLE LogRecordFormat ( LogFormatId  Int identity(1,1), Status nvarchar(255), FileName nvarchar(255), FileFormat  nvarchar(255), Separator nvarchar(255), DataField1 nvarchar(255) ,DataField2 nvarchar(255),DataField3 nvarchar(255) ,DataField4 nvarchar(255),DataField5 nvarchar(255) ,DataField6 nvarchar(255),DataField7 nvarchar(255),Format1 nvarchar(255),Format2 nvarchar(255),Format3 nvarchar(255),Format4 nvarchar(255),Format5 nvarchar(255),Format6 nvarchar(255),Format7 nvarchar(255),Lbl1 nvarchar(255), Lbl2 nvarchar(255), InDir nvarchar(255), OutDir nvarchar(255), BreakIn nvarchar(255) , BreakOut nvarchar(255), SqlStatus nvarchar(255), MSAccessStatus nvarchar(255),OracleStatus nvarchar(255),CONSTRAINT LOGFORMAT_PK PRIMARY KEY (LOGFORMATID))"
                    MyExecuteNonQuery(MyOleDbCommand)
                Case "319"
                    ' AUTOINCREMENT supplies LogFormatId for this case, the same way VisitorLogs
                    ' gets its key.
                    MyOleDbCommand.CommandText = "CREATE TABLE LogRecordFormat ( LogFormatId   AUTOINCREMENT Not Null Primary key, Status Text (255), FileName Text (255), FileFormat  Text (255), Separator Text (255), DataField1 Text (255) ,DataField2 Text  (255),DataField3 Text (255) ,DataField4 Text (255),DataField5 Text (255) ,DataField6 Text (255),DataField7 Text (255),Format1 Text (255),Format2 Text (255),Format3 Text (255),Format4 Text (255),Format5 Text (255),Format6 Text (255),Format7 Text (255),Lbl1 Text (255), Lbl2 Text (255), InDir Text (255), OutDir Text (255), BreakIn Text (255) , BreakOut Text (255), SqlStatus Text (255), MSAccessStatus Text (255),OracleStatus Text (255))"
                    MyExecuteNonQuery(MyOleDbCommand)
            End Select

            'Default log record format
            MyOleDbCommand.CommandText = "Insert into  LogRecordFormat(Status,FileName,FileFormat,Separator,DataField1,DataField2,DataField3,DataField4,DataField5,DataField6,DataField7,Format1,Format2,Format3,Format4,Format5,Format6,Format7,Lbl1,Lbl2,InDir,OutDir,BreakIn,BreakOut,SqlStatus,MSAccessStatus,OracleStatus)values('True','dd-MM-yyyy','dat','Tab','Employee code','Punch DateTime','Device Id','Direction','None','None','None','9','dd-MMM-yyyy HH:mm:ss','9','0','','','','lbl_Out_Dir4','txt_OutDirSymbol4','0','1','3','2','False','False','False')"
            MyExecuteNonQuery(MyOleDbCommand)

            ' The version is bumped only after the table exists and holds its seed row.
            MyOleDbCommand.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 3.4'"
            MyExecuteNonQuery(MyOleDbCommand)
        End If
        DataTable1.Dispose()
        DataTable1 = Nothing
        UnloadDB(False)
    End Sub
End Class
End Namespace
