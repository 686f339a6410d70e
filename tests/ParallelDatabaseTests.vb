Imports System.Data.Odbc
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Utilities

' J21: parallel export to MySQL, on the MariaDB that .ci/run starts on 127.0.0.1
' (database etimetrack_parallel, user etime, password etime).
Public Class ParallelDatabaseTests
    Private Const MariaDb As String = "DRIVER={MySQL ODBC 5.1 Driver};SERVER=127.0.0.1;Port=3306;DATABASE=etimetrack_parallel;UID=etime;PASSWORD=etime;"

    Private Shared Function MariaDbQuery(ByVal strSql As String) As DataTable
        Dim dt As New DataTable
        Using cn As New OdbcConnection(MariaDb)
            Try
                cn.Open()
            Catch ex As Exception
                Throw New Exception("MariaDB is not running on 127.0.0.1:3306 with database etimetrack_parallel and user etime (.ci/run starts it): " & ex.Message)
            End Try
            Using cmd As New OdbcCommand(strSql, cn)
                If strSql.StartsWith("select") Then
                    dt.Load(cmd.ExecuteReader())
                Else
                    cmd.ExecuteNonQuery()
                End If
            End Using
        End Using
        Return dt
    End Function

    Private Shared Function MySqlSettings() As ParallelDatabaseDetails
        Dim o As New ParallelDatabaseDetails
        o.IsParallelDatabaseDowload = DeviceManagement.ParallelDatabasedowload.Yes
        o.DatabaseType = "My Sql"
        o.ServerName = "127.0.0.1"
        o.Port = "3306"
        o.DatabaseName = "etimetrack_parallel"
        o.DatabaseUserName = "etime"
        o.DatabasePassword = Encryption64.Encrypt("etime", "YOUR_ENCRYPTION_KEY")
        o.TableName = "Punches"
        o.EmployeeCode = "EmpCode"
        o.LogDateTime = "PunchTime"
        o.LogDateTimeFormat = "yyyy-MM-dd HH:mm:ss"
        o.Direction = "Dir"
        o.InValue = "IN"
        o.OutValue = "OUT"
        o.SerialNumb = "Serial"
        o.AttPhoto = "Photo"
        Return o
    End Function

    <Fact>
    Public Sub ExportsEachPunchOnceWithItsPhoto()
        MariaDbQuery("drop table if exists Punches")
        MariaDbQuery("create table Punches (EmpCode varchar(50), PunchTime varchar(30), Dir varchar(10), Serial varchar(50), Photo longblob)")
        NewDatabase()
        Dim objError As New ErrorObj
        DeviceManagement.UpdateParallelDatabaseDetails(MySqlSettings(), objError)
        Assert.Equal("", objError.Message)
        Dim intDeviceId As Integer
        DeviceManagement.AddDevice(intDeviceId, DeviceTests.NewDevice("Front", "SN100", "in"), objError)

        DeviceManagement.AddDeviceLogs(DeviceTests.NewPunch(intDeviceId, "101", "2023-03-15 09:05:00"), objError)
        Assert.Equal("", objError.Message)
        DeviceManagement.AddDeviceLogs(DeviceTests.NewPunch(intDeviceId, "101", "2023-03-15 09:05:00"), objError)
        Assert.Equal("duplicate", objError.Message)
        Dim dt As DataTable = MariaDbQuery("select EmpCode, PunchTime, Dir, Serial, Photo from Punches")
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal("101", dt.Rows(0)("EmpCode"))
        Assert.Equal("2023-03-15 09:05:00", dt.Rows(0)("PunchTime"))
        Assert.Equal("OUT", dt.Rows(0)("Dir"))
        Assert.Equal("SN100", dt.Rows(0)("Serial"))
        Assert.True(IsDBNull(dt.Rows(0)("Photo")))

        Dim objPhoto As DeviceLogs = DeviceTests.NewPunch(intDeviceId, "101", "2023-03-15 09:05:00")
        objPhoto.FileName = "101.jpg"
        objError = New ErrorObj
        DeviceManagement.UpdateAttendancePhoto(objPhoto, New Byte() {7, 8, 9}, MySqlSettings(), objError)
        Assert.Equal("", objError.Message)
        dt = MariaDbQuery("select Photo, Serial from Punches")
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal("SN100", dt.Rows(0)("Serial"))
        Assert.Equal(New Byte() {7, 8, 9}, DirectCast(dt.Rows(0)("Photo"), Byte()))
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
