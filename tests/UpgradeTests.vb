Imports eTimeTrackLiteLibrary.Utilities

' Database upgrade.
Public Class UpgradeTests
    ''' <summary>
    ''' These are Employees columns that a 10.6 database lacks. The list is used both to drop them
    ''' when building that database and to check that the upgrade restores them.
    ''' </summary>
    Private Shared ReadOnly RegColumns() As String = {"RegAadhaar", "RegCategory", "RegPosition", "RegDepartment", "RegPosting", "RegDate", "RegLocation", "RegOfficerName", "RegOdfficerDesignation", _
        "RegPersonalName1", "RegPersonalDesignation1", "RegPersonalDepartment1", "RegPersonalOrganization1", "RegPersonalName2", "RegPersonalDesignation2", "RegPersonalDepartment2", "RegPersonalOrganization2", _
        "RegPersonalName3", "RegPersonalDesignation3", "RegPersonalDepartment3", "RegPersonalOrganization3", "RegPersonalName4", "RegPersonalDesignation4", "RegPersonalDepartment4", "RegPersonalOrganization4"}

    Private Shared Function Columns(ByVal strTable As String) As String
        ' "where 1=0" fetches only the schema. The names are lower-cased, sorted and comma-joined
        ' so that two snapshots compare equal whatever the column order or case; for example,
        ' columns B and a give "a,b".
        Return String.Join(",", Query("select * from " & strTable & " where 1=0").Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName.ToLower()).OrderBy(Function(c) c))
    End Function

    ''' <summary>The database as version 10.6 left it: without what the later steps add.</summary>
    Private Shared Sub MakeVersion106Database()
        ' The database is built from the current schema and then walked back to how 10.6 left it.
        NewDatabase()
        ' AutoUpdateProductVersion reads this version string to decide which upgrade steps to run.
        Execute("update MasterSettings set Version='eTimeTrackLite 10.6'")
        ' Role is renamed back so the test can check that the upgrade renames it again and keeps
        ' the stored value.
        Execute("ALTER TABLE Users RENAME COLUMN Role TO RoleName")
        For Each strColumn As String In {"Users.TwoFactor", "Users.MigrateToOtherCryptography", "Employees.MigrateToOtherCryptography", "Employees.MasterDeviceId", _
                                         "Employees.DeviceExpiryRule", "Employees.DeviceExpiryStartDate", "Employees.DeviceExpiryEndDate", "Employees.GeofenceId", _
                                         "Employees.EmployeeAadhaarPhoto", "Employees.EmployeeIDCardPhoto", "Shifts.PreviousDay", "AttendanceLogs.EarlyComingBy", _
                                         "DeviceLogs.BodyTemperature", "DeviceLogs.IsMaskOn", "DeviceLogs.LocationAddress", "Devices.DeviceActivationCode"}
            ' Each entry is written as "Table.Column" and is split at the dot into the table and
            ' the column to drop.
            Execute("ALTER TABLE " & strColumn.Split("."c)(0) & " DROP COLUMN " & strColumn.Split("."c)(1))
        Next
        For Each strColumn As String In RegColumns
            Execute("ALTER TABLE Employees DROP COLUMN " & strColumn)
        Next
        Execute("DROP TABLE Geofences")
        Execute("DROP TABLE DeviceUsers")
        Execute("DROP INDEX ix_DCommands_DId_SN")
        Execute("DROP INDEX ix_DCommands_DStatus_SN")
        ' One row is placed in Users, Employees and Devices so the test can check the values the
        ' upgrade fills into new columns of existing rows.
        Execute("insert into Users(LoginName,LoginPassword,RoleName,IsAdmin,AccessI) values('clerk','x','Clerk',0,0)")
        Execute("insert into Employees(LoginPassword) values('x')")
        Execute("insert into Devices(AttPhotoStamp) values('5')")
    End Sub

    <Fact>
    Public Sub UpgradesAnOlderDatabaseToTheLastVersion()
        MakeVersion106Database()
        ' A licence file under the old name (the code encrypted with Encryption64 alone).
        Dim strOldFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Encryption64.Encrypt("TESTCODE", "ENCRYPTION_KEY") & ".lic")
        ' This is the name the upgrade is expected to give the licence file, built from the same
        ' code with EncryptPassword.
        Dim strNewFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, EncryptPassword.getEncryptedPassword("TESTCODE") & ".lic")
        File.WriteAllText(strOldFile, "licence line")
        Try
            Dim objError As New ErrorObj
            ' Starting from 10.6, this one call is expected to run every step up to 12.7.
            UserManagement.AutoUpdateProductVersion(objError)
            Assert.Equal("", objError.Message)
            Assert.Equal("eTimeTrackLite 12.7", Query("select Version from MasterSettings").Rows(0)(0))
            Dim dtUsers As DataTable = Query("select * from Users")
            ' The row written under RoleName now reads back under Role, so the rename kept the
            ' data.
            Assert.Equal("Clerk", dtUsers.Rows(0)("Role"))
            Assert.False(dtUsers.Columns.Contains("RoleName"))
            Assert.Equal(0, CInt(dtUsers.Rows(0)("TwoFactor")))
            Assert.Equal(0, CInt(dtUsers.Rows(0)("MigrateToOtherCryptography")))
            Dim dtEmployees As DataTable = Query("select * from Employees")
            For Each strColumn As String In {"MasterDeviceId", "DeviceExpiryRule", "GeofenceId", "EmployeeAadhaarPhoto", "EmployeeIDCardPhoto"}.Concat(RegColumns)
                Assert.True(dtEmployees.Columns.Contains(strColumn), strColumn)
            Next
            Assert.Equal(0, CInt(dtEmployees.Rows(0)("MigrateToOtherCryptography")))
            Assert.Equal(0, CInt(dtEmployees.Rows(0)("DeviceExpiryRule")))
            Assert.Equal(0, CInt(dtEmployees.Rows(0)("GeofenceId")))
            Assert.Equal(0, CInt(Query("select PreviousDay from Shifts").Rows(0)(0)))
            Assert.Equal("0", Query("select DeviceActivationCode from Devices").Rows(0)(0))
            ' Sorting both sides makes the comparison independent of column order.
            Assert.Equal("geofenceid,geofencename,description,locations".Split(","c).OrderBy(Function(c) c), Columns("Geofences").Split(","c))
            Assert.Equal("deviceid,deviceuserid,employeeid,groupid", Columns("DeviceUsers"))
            Assert.Contains("earlycomingby", Columns("AttendanceLogs"))
            Assert.Contains("locationaddress", Columns("DeviceLogs"))
            ' The old licence file must be gone, and its content must now sit under the new name.
            Assert.False(File.Exists(strOldFile))
            Assert.Equal("licence line", File.ReadAllText(strNewFile))

            ' A second call finds the last version and changes nothing.
            Dim strBefore As String = Columns("Users") & "|" & Columns("Employees") & "|" & Columns("MasterSettings")
            ' TwoFactor is set to a value the upgrade would not set, so a second pass that rewrote
            ' the data would show up.
            Execute("update Users set TwoFactor=1")
            UserManagement.AutoUpdateProductVersion(objError)
            Assert.Equal("eTimeTrackLite 12.7", Query("select Version from MasterSettings").Rows(0)(0))
            Assert.Equal(strBefore, Columns("Users") & "|" & Columns("Employees") & "|" & Columns("MasterSettings"))
            Assert.Equal(1, CInt(Query("select TwoFactor from Users").Rows(0)(0)))
        Finally
            ' The Finally removes both licence files from the test output folder, even when an
            ' assertion fails.
            File.Delete(strOldFile)
            File.Delete(strNewFile)
        End Try
    End Sub

    <Fact>
    Public Sub StepsActOnlyOnTheirOwnVersion()
        MakeVersion106Database()
        ' No step starts from this version, so AutoUpdateProductVersion must leave both the
        ' version and the columns as they are.
        Execute("update MasterSettings set Version='eTimeTrackLite 10.5b'")
        Dim strBefore As String = Columns("Users") & "|" & Columns("Employees")
        Dim objError As New ErrorObj
        UserManagement.AutoUpdateProductVersion(objError)
        Assert.Equal("eTimeTrackLite 10.5b", Query("select Version from MasterSettings").Rows(0)(0))
        Assert.Equal(strBefore, Columns("Users") & "|" & Columns("Employees"))
    End Sub
End Class
