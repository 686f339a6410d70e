Imports System.Data.Odbc
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Utilities

' Parallel export to MySQL, on the MariaDB that .ci/run starts on 127.0.0.1
' (database etimetrack_parallel, user etime, password etime).
Public Class ParallelDatabaseTests
    ''' <summary>
    ''' Connection string for the test's own queries, also passed directly to
    ''' AddAttendanceLogsToParallelMySqlDatabase. Its server, port, database and user match what
    ''' MySqlSettings gives the library, so the test and the export reach the same database.
    ''' </summary>
    Private Const MariaDb As String = "DRIVER={MySQL ODBC 5.1 Driver};SERVER=127.0.0.1;Port=3306;DATABASE=etimetrack_parallel;UID=etime;PASSWORD=etime;"

    ''' <summary>
    ''' Runs one statement on its own short-lived connection. Only text starting with lowercase
    ''' "select" is read into the returned table; anything else is executed as a non-query and an
    ''' empty DataTable comes back. StartsWith is case-sensitive, so an upper-case "SELECT" would
    ''' run as a non-query.
    ''' </summary>
    Private Shared Function MariaDbQuery(ByVal strSql As String) As DataTable
        Dim dt As New DataTable
        Using cn As New OdbcConnection(MariaDb)
            Try
                ' A failed Open is rethrown with the expected host, port, database and user,
                ' followed by the driver's message.
                cn.Open()
            Catch ex As Exception
                Throw New Exception("MariaDB is not running on 127.0.0.1:3306 with database etimetrack_parallel and user etime (.ci/run starts it): " & ex.Message)
            End Try
            Using cmd As New OdbcCommand(strSql, cn)
                ' Every query in this class is written in lowercase so that it takes the reader
                ' branch.
                If strSql.StartsWith("select") Then
                    dt.Load(cmd.ExecuteReader())
                Else
                    cmd.ExecuteNonQuery()
                End If
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Builds export settings that map the library's punch fields onto the columns of the Punches
    ''' table the tests create. Each call returns a new object, so a test can change one field
    ''' without affecting other calls.
    ''' </summary>
    Private Shared Function MySqlSettings() As ParallelDatabaseDetails
        Dim o As New ParallelDatabaseDetails
        ' Export is switched on here. With it on, validation requires a server name, as the last
        ' test shows.
        o.IsParallelDatabaseDowload = DeviceManagement.ParallelDatabasedowload.Yes
        o.DatabaseType = "My Sql"
        o.ServerName = "127.0.0.1"
        o.Port = "3306"
        o.DatabaseName = "etimetrack_parallel"
        o.DatabaseUserName = "etime"
        ' The password is stored in the settings in the form Encryption64.Encrypt returns, not as
        ' plain text.
        o.DatabasePassword = Encryption64.Encrypt("etime", "YOUR_ENCRYPTION_KEY")
        o.TableName = "Punches"
        o.EmployeeCode = "EmpCode"
        o.LogDateTime = "PunchTime"
        ' With this format, a punch at 09:05 on 15 March 2023 is stored as the text "2023-03-15
        ' 09:05:00", which the first test compares literally.
        o.LogDateTimeFormat = "yyyy-MM-dd HH:mm:ss"
        o.Direction = "Dir"
        ' Dir receives one of these two mapped strings; the first test expects "OUT" for its
        ' punch.
        o.InValue = "IN"
        o.OutValue = "OUT"
        o.SerialNumb = "Serial"
        o.AttPhoto = "Photo"
        Return o
    End Function

    ''' <summary>
    ''' Checks that a repeated punch reports "duplicate" and leaves one exported row, and that a
    ''' later photo update fills that same row instead of inserting a new one.
    ''' </summary>
    <Fact>
    Public Sub ExportsEachPunchOnceWithItsPhoto()
        ' The table is dropped and recreated so each run starts with no rows. PunchTime is
        ' varchar, so times are compared as text.
        MariaDbQuery("drop table if exists Punches")
        MariaDbQuery("create table Punches (EmpCode varchar(50), PunchTime varchar(30), Dir varchar(10), Serial varchar(50), Photo longblob)")
        ' Resets the local application database before the export settings are saved into it.
        NewDatabase()
        Dim objError As New ErrorObj
        ' Settings are saved before any device or punch is added, so the first AddDeviceLogs
        ' already exports.
        DeviceManagement.UpdateParallelDatabaseDetails(MySqlSettings(), objError)
        Assert.Equal("", objError.Message)
        Dim intDeviceId As Integer
        DeviceManagement.AddDevice(intDeviceId, DeviceTests.NewDevice("Front", "SN100", "in"), objError)

        DeviceManagement.AddDeviceLogs(DeviceTests.NewPunch(intDeviceId, "101", "2023-03-15 09:05:00"), objError)
        Assert.Equal("", objError.Message)
        ' Same device, employee and time a second time: the message is "duplicate" and the row
        ' count below stays at 1.
        DeviceManagement.AddDeviceLogs(DeviceTests.NewPunch(intDeviceId, "101", "2023-03-15 09:05:00"), objError)
        Assert.Equal("duplicate", objError.Message)
        Dim dt As DataTable = MariaDbQuery("select EmpCode, PunchTime, Dir, Serial, Photo from Punches")
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal("101", dt.Rows(0)("EmpCode"))
        Assert.Equal("2023-03-15 09:05:00", dt.Rows(0)("PunchTime"))
        Assert.Equal("OUT", dt.Rows(0)("Dir"))
        Assert.Equal("SN100", dt.Rows(0)("Serial"))
        ' A punch exported without a photo leaves the Photo column NULL.
        Assert.True(IsDBNull(dt.Rows(0)("Photo")))

        ' A new log object with the same device, employee and time identifies the row already
        ' exported.
        Dim objPhoto As DeviceLogs = DeviceTests.NewPunch(intDeviceId, "101", "2023-03-15 09:05:00")
        objPhoto.FileName = "101.jpg"
        ' A fresh ErrorObj, because the old one still holds "duplicate" and would fail the
        ' empty-message check.
        objError = New ErrorObj
        DeviceManagement.UpdateAttendancePhoto(objPhoto, New Byte() {7, 8, 9}, MySqlSettings(), objError)
        Assert.Equal("", objError.Message)
        dt = MariaDbQuery("select Photo, Serial from Punches")
        ' Still one row with the same Serial, so UpdateAttendancePhoto changed the existing row
        ' rather than adding one.
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal("SN100", dt.Rows(0)("Serial"))
        Assert.Equal(New Byte() {7, 8, 9}, DirectCast(dt.Rows(0)("Photo"), Byte()))
    End Sub

    ''' <summary>
    ''' Covers both photo-upload entry points and the insert/check/delete statement runner.
    ''' </summary>
    <Fact>
    Public Sub UploadsPhotosOfPunchesWithoutEmployeeCodeAndRunsExportStatements()
        MariaDbQuery("drop table if exists Punches")
        MariaDbQuery("create table Punches (EmpCode varchar(50), PunchTime varchar(30), Dir varchar(10), Serial varchar(50), Photo longblob)")
        ' The mapped employee code column gets its value even when the punch's code is empty.
        Dim objLog As DeviceLogs = DeviceTests.NewPunch(3, "101", "2023-03-16 09:05:00")
        ' The two rows uploaded below therefore carry EmpCode '', which is why the later delete on
        ' EmpCode='' removes them.
        objLog.EmployeeCode = ""
        Dim strMessage As String = Nothing
        ' This overload reports through a string, which is "" on success.
        DeviceManagement.UploadAttPhotoToParallelDatabase(objLog, New Byte() {1}, MySqlSettings(), strMessage)
        Assert.Equal("", strMessage)
        ' A second punch time gets two uploads, {2} and then {3}. Only {1} and {3} remain, so the
        ' repeated upload for the same punch replaced the photo rather than adding a row.
        objLog.LogDateInString = "2023-03-17 09:05:00"
        ServiceManagement.UploadAttPhotoToParallelDatabase(objLog, New Byte() {2}, MySqlSettings())
        ServiceManagement.UploadAttPhotoToParallelDatabase(objLog, New Byte() {3}, MySqlSettings())
        ' Ordering by the text column works because the yyyy-MM-dd HH:mm:ss form sorts in time
        ' order.
        Dim dt As DataTable = MariaDbQuery("select Photo from Punches order by PunchTime")
        Assert.Equal({New Byte() {1}, New Byte() {3}}, dt.Rows.Cast(Of DataRow).Select(Function(r) DirectCast(r(0), Byte())))

        ' The delete runs first, the insert only when the check finds no row.
        Dim objError As New ErrorObj
        ' First pass: the delete removes the two '' rows, the check finds nothing, and '102' is
        ' inserted. Second pass: nothing is deleted, the check finds the '102' row, and the insert
        ' is skipped. Exactly one row is left.
        For i As Integer = 1 To 2
            DeviceManagement.AddAttendanceLogsToParallelMySqlDatabase("insert into Punches (EmpCode) values ('102')", "select 1 from Punches where EmpCode='102'", "delete from Punches where EmpCode=''", MariaDb, objError)
        Next
        Assert.Equal("", objError.Message)
        ' Single() throws unless exactly one row is left.
        Assert.Equal("102", MariaDbQuery("select EmpCode from Punches").Rows.Cast(Of DataRow).Single()(0))
        ' An empty insert and a check on a missing table: the failure is reported through objError
        ' with the table name in its message.
        DeviceManagement.AddAttendanceLogsToParallelMySqlDatabase("", "select 1 from NoSuchTable", "delete from Punches where 1=0", MariaDb, objError)
        Assert.Contains("NoSuchTable", objError.Message)
    End Sub

    <Fact>
    Public Sub ReadsPunchesOfEveryMonthForTheExportsUntilMarked()
        NewDatabase()
        Execute("insert into Companies (CompanyFName, CompanySName) values ('Acme Ltd', 'Acme')")
        Execute("insert into Departments (DepartmentFName, DepartmentSName) values ('Sales', 'SL')")
        Execute("insert into Categories (CategoryFName, CategorySName) values ('General', 'GEN')")
        Execute("insert into Employees (EmployeeName, EmployeeCode, EmployeeCodeInDevice, RecordStatus, CompanyId, DepartmentId, CategoryId) values ('Asha', 'E101', '101', 1, 1, 1, 1)")
        Dim objError As New ErrorObj
        Dim intDeviceId As Integer
        DeviceManagement.AddDevice(intDeviceId, DeviceTests.NewDevice("Front", "SN100", "in"), objError)
        DeviceManagement.AddDeviceLogs(DeviceTests.NewPunch(intDeviceId, "101", "2023-03-15 09:05:00"), objError)
        DeviceManagement.AddDeviceLogs(DeviceTests.NewPunch(intDeviceId, "101", "2023-04-02 18:00:00"), objError)
        DeviceManagement.AddDeviceLogs(DeviceTests.NewPunch(intDeviceId, "101", "2023-05-02 18:00:00"), objError)
        Dim dv As DataView = Nothing
        ServiceManagement.GetEmployeeLogsForCustomExport(dv, "", "1=1", objError, "2023-03-01", "2023-04-30", "", "")
        Assert.Equal(2, dv.Count)
        Assert.Equal(#4/2/2023 6:00:00 PM#, dv(1)("LogDate"))
        Assert.Equal("Acme", dv(1)("CompanySName"))
        Dim ds As New DataSet
        ServiceManagement.GetDeviceLogListForParallelDB("", "", ds, #3/1/2023#, #4/30/2023#, objError)
        Assert.Equal("", objError.Message)
        Dim dt As DataTable = ds.Tables("LogRecords")
        Assert.Equal(2, dt.Rows.Count)
        Assert.Equal("DeviceLogs_4_2023", dt.Rows(1)("TableName"))
        Assert.Equal("E101", dt.Rows(1)("EmployeeCode"))
        ServiceManagement.UpdateDeviceLogC6("", "", CStr(dt.Rows(0)("DeviceLogId")), CStr(dt.Rows(0)("TableName")))
        DeviceManagement.UpdateDeviceLogC6(CStr(dt.Rows(1)("DeviceLogId")), CStr(dt.Rows(1)("TableName")))
        ds = New DataSet
        ServiceManagement.GetDeviceLogListForParallelDB("", "", ds, #3/1/2023#, #4/30/2023#, objError)
        Assert.Equal(0, ds.Tables("LogRecords").Rows.Count)
    End Sub

    <Fact>
    Public Sub RefusesSettingsWithoutServerNameOnlyWhenSwitchedOn()
        NewDatabase()
        Dim objSettings As ParallelDatabaseDetails = MySqlSettings()
        objSettings.ServerName = " "
        Assert.Equal("Please Enter Server Name.", DeviceManagement.ValidateParallelDatabaseDetails(objSettings))
        Dim objError As New ErrorObj
        DeviceManagement.UpdateParallelDatabaseDetails(objSettings, objError)
        Assert.Equal("Please Enter Server Name.", objError.Message)
        objSettings.IsParallelDatabaseDowload = DeviceManagement.ParallelDatabasedowload.No
        Assert.Equal("", DeviceManagement.ValidateParallelDatabaseDetails(objSettings))
    End Sub
End Class
