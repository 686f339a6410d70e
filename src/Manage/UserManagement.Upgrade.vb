Namespace Manage
    Partial Public Class UserManagement
        Inherits DatabaseConnection

        ''' <summary>
        ''' Checks a user before AddUser, UpdateUser or UpdateUserWithoutPassword saves it. Returns ""
        ''' when it may be saved, otherwise the message that stops the save. The login name must be
        ''' given, fit the column and not belong to another active user (an update keeps its own).
        ''' </summary>
        Public Shared Function ValidateUser(ByVal objUser As Data.Admin.User) As String
            If Trim(objUser.Login) = "" Then Return "Please enter Login Name."
            If Len(Trim(objUser.Login)) > 50 Then Return "Please enter Login Name with less than 50 characters."
            If Trim(objUser.RoleName) = "" Then Return "Please enter Role."
            Try
                setupDB()
                Dim objCmd As New OleDb.OleDbCommand("Select UserId From Users Where LoginName= ? and UserId <> " & CInt(objUser.UserId) & " and RecordStatus=1")
                objCmd.Parameters.AddWithValue("?", Trim(objUser.Login))
                Dim dt As New DataTable
                MyTableFill(objCmd, dt)
                If dt.Rows.Count > 0 Then Return "Login Name already exists."
            Catch ex As Exception
                Return ex.Message
            Finally
                UnloadDB(False)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Fills the Permissions table that the 3.6 to 3.7 step has just recreated, with ids 1 to 84
        ''' (the later steps add 85 onwards with fixed ids). It does not close the shared connection,
        ''' as the step that calls it goes on with it.
        ''' </summary>
        Public Shared Sub AddPermission()
            Dim Permissions() As String = {"ManageCompany", "ManageDepartment", "ManageCategory", "ManageShift", "ManageEmployee", _
                "ManageDevice", "ManageHoliday", "ManageLeaveType", "ManageUser", "ManageMasterSettings", _
                "ManageShiftCalendar", "ManageEmployeeShift", "ManageExtraHourShift", "ManageLeaveEntry", "Edit Leave Summary", _
                "ManualEntry", "Edit Attendance", "Edit Attendance Remarks", "Online Downloader", "Download Logs", _
                "Upload Employees", "Download Employees", "Import Employees", "Export Employees", "Clear Device Logs", _
                "Device Time Sync", "Calculate Attendance", "Visitor Management", "Vehicle Management", "Backup/Restore Old Logs", _
                "Backup Database", "Restore Database", "Change Database", "Mail Settings", "SMS Settings", _
                "Log Record Format", "Daily Attendance Report", "Daily Absent Report", "Daily Late Arrival Report", "Daily Early Departure Report", _
                "Daily OverTime Report", "Daily Missed Punch Report", "Daily Manual Punch Report", "Daily Performance Report", "Daily Department Summary Report", _
                "Monthly Attendance Report", "Monthly Status Report", "Monthly Late Arrival Report", "Monthly Early Departure Report", "Monthly OverTime Report", _
                "Monthly Leave Report", "Monthly Performance Report", "Monthly Summary Report", "Monthly Muster Roll Report", "Monthly Shift Schedule Report", _
                "Yearly Leave Summary Report", "Employee List Report", "Employee Card Report", "Device Logs Report", "Device List Report", _
                "Holiday List Report", "Shift List Report", "Category List Report", "Department List Report", "Company List Report", _
                "Visitor Report", "Vehicle Report", "Canteen Report", "Access Report", "Custom Report", _
                "Export Reports", "Print Reports", "Mail Reports", "Scheduler", "Auto Download Settings", _
                "Device Commands", "Device Operation Logs", "Device Error Messages", "Employee Photos", "Employee Finger Prints", _
                "Employee Login", "Web Access", "Dashboard", "Audit Logs"}
            Dim objCmd As OleDb.OleDbCommand
            For i As Integer = 0 To Permissions.Length - 1
                objCmd = New OleDb.OleDbCommand("insert into Permissions(PermissionId,Permission) values(?,?)")
                objCmd.Parameters.AddWithValue("?", i + 1)
                objCmd.Parameters.AddWithValue("?", Permissions(i))
                MyExecuteNonQuery(objCmd)
            Next
        End Sub

        ''' <summary>
        ''' Gives the canteen tables that the 4.1 to 4.2 step has just created their starting rows:
        ''' four items and the four meal timings that serve them (each timing allows and defaults to
        ''' its own item, by code). It does not close the shared connection, as the step goes on.
        ''' </summary>
        Public Shared Sub AddCanteenDetails()
            Dim Items(,) As String = {{"Breakfast", "1", "BF", "06:00", "10:00"}, {"Lunch", "2", "LN", "12:00", "15:00"}, _
                                       {"Snacks", "3", "SN", "16:00", "18:00"}, {"Dinner", "4", "DN", "19:00", "22:00"}}
            Dim objCmd As OleDb.OleDbCommand
            For i As Integer = 0 To Items.GetLength(0) - 1
                objCmd = New OleDb.OleDbCommand("insert into CanteenItems(CanteenItemName,CanteenItemCode,CanteenItemSName,EmployeeContribution,EmployerContribution) values(?,?,?,?,?)")
                objCmd.Parameters.AddWithValue("?", Items(i, 0))
                objCmd.Parameters.AddWithValue("?", Items(i, 1))
                objCmd.Parameters.AddWithValue("?", Items(i, 2))
                objCmd.Parameters.AddWithValue("?", "0")
                objCmd.Parameters.AddWithValue("?", "0")
                MyExecuteNonQuery(objCmd)
                objCmd = New OleDb.OleDbCommand("insert into CanteenTimings(CanteenTimingName,CanteenTimingCode,ItemsAllowed,BeginTime,EndTime,DefaultItem) values(?,?,?,?,?,?)")
                objCmd.Parameters.AddWithValue("?", Items(i, 0))
                objCmd.Parameters.AddWithValue("?", Items(i, 1))
                objCmd.Parameters.AddWithValue("?", Items(i, 1))
                objCmd.Parameters.AddWithValue("?", Items(i, 3))
                objCmd.Parameters.AddWithValue("?", Items(i, 4))
                objCmd.Parameters.AddWithValue("?", Items(i, 1))
                MyExecuteNonQuery(objCmd)
            Next
        End Sub

        ''' <summary>
        ''' Moves the licence files beside the application (name.lic) from the old file name, the
        ''' activation code encrypted with Encryption64 alone, to the name the licence code reads
        ''' now, EncryptPassword.getEncryptedPassword of the same code. The content is kept as it
        ''' is; no key is made and nothing is checked here. Files already under the new name, and
        ''' files whose name is no old name, are left alone. IsOK comes back True when every old
        ''' file was moved (or there was none), so the 11.1 to 11.2 step may move the version on.
        ''' </summary>
        Public Shared Sub MigrateExistingLICFilestoOtherCryptography(ByRef IsOK As Boolean)
            IsOK = False
            Try
                Dim strFolder As String = AppDomain.CurrentDomain.BaseDirectory()
                For Each strFile As String In IO.Directory.GetFiles(strFolder, "*.lic")
                    Dim strName As String = IO.Path.GetFileNameWithoutExtension(strFile)
                    Dim strCode As String = ""
                    Try
                        ' A new name is the Base64 text of an old one, so it decodes to a name
                        ' that decrypts; such a file has been moved already.
                        Utilities.Encryption64.Decrypt(System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(strName)), "ENCRYPTION_KEY")
                        Continue For
                    Catch ex As Exception
                    End Try
                    Try
                        strCode = Utilities.Encryption64.Decrypt(strName, "ENCRYPTION_KEY")
                    Catch ex As Exception
                        Continue For
                    End Try
                    Dim strNewFile As String = IO.Path.Combine(strFolder, Utilities.EncryptPassword.getEncryptedPassword(strCode) & ".lic")
                    If Not IO.File.Exists(strNewFile) Then
                        IO.File.Copy(strFile, strNewFile)
                    End If
                    IO.File.Delete(strFile)
                Next
                IsOK = True
            Catch ex As Exception
                IsOK = False
            End Try
        End Sub

        ''' <summary>
        ''' Adds MasterSettings.LastBackUpDate, the date of the last database backup.
        ''' Acts only when the stored version is exactly "eTimeTrackLite 6.5" and then writes "eTimeTrackLite 6.6".
        ''' </summary>
        Public Shared Sub UPdateVersion65to66()
            setupDB()
            Dim objOLECmd As New OleDb.OleDbCommand
            If StoredVersion() = "eTimeTrackLite 6.5" Then
                Select Case DBTypeCode
                    Case "123"
                        RunIgnoringFailure(objOLECmd, "ALTER TABLE MasterSettings ADD ( LastBackUpDate DATE)")
                    Case "789"
                        RunIgnoringFailure(objOLECmd, "ALTER TABLE MasterSettings ADD LastBackUpDate datetime")
                    Case "319"
                        RunIgnoringFailure(objOLECmd, "ALTER TABLE MasterSettings ADD LastBackUpDate Datetime")
                End Select
                objOLECmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 6.6'"
                MyExecuteNonQuery(objOLECmd)
            End If
            UnloadDB(False)
        End Sub

        ''' <summary>
        ''' Adds Devices.AttPhotoStamp, the stamp of the last attendance photo a device uploaded, and sets it to 0 on existing devices.
        ''' Acts only when the stored version is exactly "eTimeTrackLite 6.6" and then writes "eTimeTrackLite 6.7".
        ''' </summary>
        Public Shared Sub UPdateVersion66to67()
            setupDB()
            Dim objOLECmd As New OleDb.OleDbCommand
            If StoredVersion() = "eTimeTrackLite 6.6" Then
                Select Case DBTypeCode
                    Case "123"
                        RunIgnoringFailure(objOLECmd, "ALTER TABLE Devices ADD ( AttPhotoStamp VARCHAR2(255))")
                    Case "789"
                        RunIgnoringFailure(objOLECmd, "ALTER TABLE Devices ADD AttPhotoStamp nvarchar(255)")
                    Case "319"
                        RunIgnoringFailure(objOLECmd, "ALTER TABLE Devices ADD AttPhotoStamp Text(255)")
                End Select
                objOLECmd.CommandText = "Update Devices set AttPhotoStamp='0'"
                MyExecuteNonQuery(objOLECmd)
                objOLECmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 6.7'"
                MyExecuteNonQuery(objOLECmd)
            End If
            UnloadDB(False)
        End Sub

        ''' <summary>
        ''' Creates CustomOTReportSettings, the transaction codes and multipliers of the custom OT report.
        ''' Acts only when the stored version is exactly "eTimeTrackLite 6.7" and then writes "eTimeTrackLite 7.5".
        ''' </summary>
        Public Shared Sub UPdateVersion67to75()
            setupDB()
            Dim objOLECmd As New OleDb.OleDbCommand
            If StoredVersion() = "eTimeTrackLite 6.7" Then
                Select Case DBTypeCode
                    Case "123"
                        RunIgnoringFailure(objOLECmd, "CREATE TABLE CustomOTReportSettings ( CustomOTReportSettingsId NUMBER(10,0) NOT NULL ENABLE, WorkDurationTransactionCode VARCHAR2(255), NormalOTTransactionCode VARCHAR2(255), HolidayOTTransactionCode VARCHAR2(255), WeeklyOffOTTransactionCode VARCHAR2(255), NormalOTMultiplyBy VARCHAR2(255), WeekOffOTMultiplyBy VARCHAR2(255), HolidayOTMultiplyBy VARCHAR2(255))")
                        RunIgnoringFailure(objOLECmd, "CREATE OR REPLACE TRIGGER  ""TGR_CUSTOMOTREPORTSETTINGS"" BEFORE insert on ""CUSTOMOTREPORTSETTINGS"" for each row  WHEN (new.CUSTOMOTREPORTSETTINGSID IS NULL) begin SELECT (SELECT NVL(MAX(CUSTOMOTREPORTSETTINGSID),0)+1  FROM CUSTOMOTREPORTSETTINGS) INTO :new.CUSTOMOTREPORTSETTINGSID FROM   dual; end;")
                        RunIgnoringFailure(objOLECmd, "ALTER TRIGGER  ""TGR_CUSTOMOTREPORTSETTINGS"" ENABLE")
                    Case "789"
                        RunIgnoringFailure(objOLECmd, "CREATE TABLE CustomOTReportSettings ( CustomOTReportSettingsId Int identity(1,1), WorkDurationTransactionCode nvarchar(255), NormalOTTransactionCode nvarchar(255), HolidayOTTransactionCode nvarchar(255), WeeklyOffOTTransactionCode nvarchar(255), NormalOTMultiplyBy nvarchar(255), WeekOffOTMultiplyBy nvarchar(255), HolidayOTMultiplyBy nvarchar(255))")
                    Case "319"
                        RunIgnoringFailure(objOLECmd, "CREATE TABLE CustomOTReportSettings ( CustomOTReportSettingsId AUTOINCREMENT Not Null Primary key, WorkDurationTransactionCode Text(255), NormalOTTransactionCode Text(255), HolidayOTTransactionCode Text(255), WeeklyOffOTTransactionCode Text(255), NormalOTMultiplyBy Text(255), WeekOffOTMultiplyBy Text(255), HolidayOTMultiplyBy Text(255))")
                End Select
                objOLECmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 7.5'"
                MyExecuteNonQuery(objOLECmd)
            End If
            UnloadDB(False)
        End Sub

        ''' <summary>The version string MasterSettings holds ("" when there is no row).</summary>
        Private Shared Function StoredVersion() As String
            Dim dt As New DataTable
            MyTableFill(New OleDb.OleDbCommand("select Version from MasterSettings"), dt)
            If dt.Rows.Count > 0 Then Return dt.Rows(0)("Version")
            Return ""
        End Function

        ''' <summary>
        ''' Runs one upgrade statement; a failure (a table or column that is already there) does not
        ''' stop the statements after it or the version stamp.
        ''' </summary>
        Private Shared Sub RunIgnoringFailure(ByVal objOLECmd As OleDb.OleDbCommand, ByVal strStatement As String)
            Try
                objOLECmd.CommandText = strStatement
                MyExecuteNonQuery(objOLECmd)
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' The steps that change no schema: writes strTo only when the stored version is exactly
        ''' strFrom, so the next step's check matches.
        ''' </summary>
        Private Shared Sub MoveVersionOn(ByVal strFrom As String, ByVal strTo As String)
            setupDB()
            Dim objOLECmd As New OleDb.OleDbCommand
            If StoredVersion() = strFrom Then
                objOLECmd.CommandText = "Update  MasterSettings set Version=?"
                objOLECmd.Parameters.AddWithValue("@Version", strTo)
                MyExecuteNonQuery(objOLECmd)
            End If
            UnloadDB(False)
        End Sub

        ''' <summary>Changes no schema; moves the version on from "eTimeTrackLite 10.6" to "eTimeTrackLite 10.7".</summary>
        Public Shared Sub UPdateVersion106to107()
            MoveVersionOn("eTimeTrackLite 10.6", "eTimeTrackLite 10.7")
        End Sub

        ''' <summary>Changes no schema; moves the version on from "eTimeTrackLite 10.7" to "eTimeTrackLite 10.8".</summary>
        Public Shared Sub UPdateVersion107to108()
            MoveVersionOn("eTimeTrackLite 10.7", "eTimeTrackLite 10.8")
        End Sub

        ''' <summary>Changes no schema; moves the version on from "eTimeTrackLite 10.8" to "eTimeTrackLite 10.9".</summary>
        Public Shared Sub UPdateVersion108to109()
            MoveVersionOn("eTimeTrackLite 10.8", "eTimeTrackLite 10.9")
        End Sub

        ''' <summary>Changes no schema; moves the version on from "eTimeTrackLite 10.9" to "eTimeTrackLite 10.10".</summary>
        Public Shared Sub UPdateVersion109to110()
            MoveVersionOn("eTimeTrackLite 10.9", "eTimeTrackLite 10.10")
        End Sub

        ''' <summary>Changes no schema; moves the version on from "eTimeTrackLite 10.10" to "eTimeTrackLite 10.11".</summary>
        Public Shared Sub UPdateVersion110to111()
            MoveVersionOn("eTimeTrackLite 10.10", "eTimeTrackLite 10.11")
        End Sub

        ''' <summary>Changes no schema; moves the version on from "eTimeTrackLite 10.11" to "eTimeTrackLite 10.12".</summary>
        Public Shared Sub UPdateVersion111to112()
            MoveVersionOn("eTimeTrackLite 10.11", "eTimeTrackLite 10.12")
        End Sub

        ''' <summary>Changes no schema; moves the version on from "eTimeTrackLite 10.12" to "eTimeTrackLite 10.13".</summary>
        Public Shared Sub UPdateVersion112to113()
            MoveVersionOn("eTimeTrackLite 10.12", "eTimeTrackLite 10.13")
        End Sub

        ''' <summary>Changes no schema; moves the version on from "eTimeTrackLite 10.13" to "eTimeTrackLite 10.14".</summary>
        Public Shared Sub UPdateVersion113to114()
            MoveVersionOn("eTimeTrackLite 10.13", "eTimeTrackLite 10.14")
        End Sub

        ''' <summary>Changes no schema; moves the version on from "eTimeTrackLite 10.14" to "eTimeTrackLite 10.15".</summary>
        Public Shared Sub UPdateVersion114to115()
            MoveVersionOn("eTimeTrackLite 10.14", "eTimeTrackLite 10.15")
        End Sub

        ''' <summary>Changes no schema; moves the version on from "eTimeTrackLite 10.15" to "eTimeTrackLite 10.16".</summary>
        Public Shared Sub UPdateVersion115to116()
            MoveVersionOn("eTimeTrackLite 10.15", "eTimeTrackLite 10.16")
        End Sub

        ''' <summary>Changes no schema; moves the version on from "eTimeTrackLite 10.16" to "eTimeTrackLite 10.17".</summary>
        Public Shared Sub UPdateVersion116to117()
            MoveVersionOn("eTimeTrackLite 10.16", "eTimeTrackLite 10.17")
        End Sub

        ''' <summary>Changes no schema; moves the version on from "eTimeTrackLite 10.17" to "eTimeTrackLite 10.18".</summary>
        Public Shared Sub UPdateVersion117to118()
            MoveVersionOn("eTimeTrackLite 10.17", "eTimeTrackLite 10.18")
        End Sub

        ''' <summary>Changes no schema; moves the version on from "eTimeTrackLite 10.18" to "eTimeTrackLite 10.19".</summary>
        Public Shared Sub UPdateVersion118to119()
            MoveVersionOn("eTimeTrackLite 10.18", "eTimeTrackLite 10.19")
        End Sub

        ''' <summary>
        ''' Creates DeviceUsers, the employees sent to each slave device, and adds Employees.MasterDeviceId, the device an employee was enrolled on.
        ''' Acts only when the stored version is exactly "eTimeTrackLite 11.2" and then writes "eTimeTrackLite 11.3".
        ''' </summary>
        Public Shared Sub UPdateVersion1102to1103()
            setupDB()
            Dim objOLECmd As New OleDb.OleDbCommand
            If StoredVersion() = "eTimeTrackLite 11.2" Then
                Select Case DBTypeCode
                    Case "123"
                        RunIgnoringFailure(objOLECmd, "CREATE TABLE DeviceUsers ( DeviceUserId NUMBER(10,0) NOT NULL ENABLE, DeviceId VARCHAR2(255), EmployeeId NUMBER(10,0), GroupId VARCHAR2(255))")
                        RunIgnoringFailure(objOLECmd, "CREATE OR REPLACE TRIGGER  ""TGR_DEVICEUSERS"" BEFORE insert on ""DEVICEUSERS"" for each row  WHEN (new.DEVICEUSERID IS NULL) begin SELECT (SELECT NVL(MAX(DEVICEUSERID),0)+1  FROM DEVICEUSERS) INTO :new.DEVICEUSERID FROM   dual; end;")
                        RunIgnoringFailure(objOLECmd, "ALTER TRIGGER  ""TGR_DEVICEUSERS"" ENABLE")
                        RunIgnoringFailure(objOLECmd, "ALTER TABLE Employees ADD ( MasterDeviceId VARCHAR2(255))")
                    Case "789"
                        RunIgnoringFailure(objOLECmd, "CREATE TABLE DeviceUsers ( DeviceUserId Int identity(1,1), DeviceId nvarchar(255), EmployeeId int, GroupId nvarchar(255))")
                        RunIgnoringFailure(objOLECmd, "ALTER TABLE Employees ADD MasterDeviceId nvarchar(255)")
                    Case "319"
                        RunIgnoringFailure(objOLECmd, "CREATE TABLE DeviceUsers ( DeviceUserId AUTOINCREMENT Not Null Primary key, DeviceId Text(255), EmployeeId Number, GroupId Text(255))")
                        RunIgnoringFailure(objOLECmd, "ALTER TABLE Employees ADD MasterDeviceId Text(255)")
                End Select
                objOLECmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 11.3'"
                MyExecuteNonQuery(objOLECmd)
            End If
            UnloadDB(False)
        End Sub

        ''' <summary>
        ''' Adds the employee's access expiry on the devices: Employees.DeviceExpiryRule, DeviceExpiryStartDate and DeviceExpiryEndDate; existing employees get rule 0 (no expiry).
        ''' Acts only when the stored version is exactly "eTimeTrackLite 11.3" and then writes "eTimeTrackLite 11.4".
        ''' </summary>
        Public Shared Sub UPdateVersion1103to1104()
            setupDB()
            Dim objOLECmd As New OleDb.OleDbCommand
            If StoredVersion() = "eTimeTrackLite 11.3" Then
                Select Case DBTypeCode
                    Case "123"
                        RunIgnoringFailure(objOLECmd, "ALTER TABLE Employees ADD ( DeviceExpiryRule NUMBER(10,0), DeviceExpiryStartDate DATE, DeviceExpiryEndDate DATE)")
                    Case "789"
                        RunIgnoringFailure(objOLECmd, "ALTER TABLE Employees ADD DeviceExpiryRule int, DeviceExpiryStartDate datetime, DeviceExpiryEndDate datetime")
                    Case "319"
                        RunIgnoringFailure(objOLECmd, "ALTER TABLE Employees ADD DeviceExpiryRule Number, DeviceExpiryStartDate Datetime, DeviceExpiryEndDate Datetime")
                End Select
                objOLECmd.CommandText = "Update Employees set DeviceExpiryRule=0"
                MyExecuteNonQuery(objOLECmd)
                objOLECmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 11.4'"
                MyExecuteNonQuery(objOLECmd)
            End If
            UnloadDB(False)
        End Sub

        ''' <summary>Changes no schema; moves the version on from "eTimeTrackLite 11.4" to "eTimeTrackLite 11.5".</summary>
        Public Shared Sub UPdateVersion1104to1105()
            MoveVersionOn("eTimeTrackLite 11.4", "eTimeTrackLite 11.5")
        End Sub

        ''' <summary>Changes no schema; moves the version on from "eTimeTrackLite 11.5" to "eTimeTrackLite 11.6".</summary>
        Public Shared Sub UPdateVersion1105to1106()
            MoveVersionOn("eTimeTrackLite 11.5", "eTimeTrackLite 11.6")
        End Sub

        ''' <summary>Changes no schema; moves the version on from "eTimeTrackLite 11.6" to "eTimeTrackLite 11.7".</summary>
        Public Shared Sub UPdateVersion1106to1107()
            MoveVersionOn("eTimeTrackLite 11.6", "eTimeTrackLite 11.7")
        End Sub

        ''' <summary>Changes no schema; moves the version on from "eTimeTrackLite 11.7" to "eTimeTrackLite 11.8".</summary>
        Public Shared Sub UPdateVersion1107to1108()
            MoveVersionOn("eTimeTrackLite 11.7", "eTimeTrackLite 11.8")
        End Sub

        ''' <summary>Changes no schema; moves the version on from "eTimeTrackLite 11.8" to "eTimeTrackLite 11.9".</summary>
        Public Shared Sub UPdateVersion1108to1109()
            MoveVersionOn("eTimeTrackLite 11.8", "eTimeTrackLite 11.9")
        End Sub

        ''' <summary>Changes no schema; moves the version on from "eTimeTrackLite 11.9" to "eTimeTrackLite 11.10".</summary>
        Public Shared Sub UPdateVersion1109to1110()
            MoveVersionOn("eTimeTrackLite 11.9", "eTimeTrackLite 11.10")
        End Sub

        ''' <summary>
        ''' Creates Geofences and adds Employees.GeofenceId, the geofence an employee's mobile punches must fall in (0 for none).
        ''' Acts only when the stored version is exactly "eTimeTrackLite 11.10" and then writes "eTimeTrackLite 12.0".
        ''' </summary>
        Public Shared Sub UPdateVersion1110to1200()
            setupDB()
            Dim objOLECmd As New OleDb.OleDbCommand
            If StoredVersion() = "eTimeTrackLite 11.10" Then
                Select Case DBTypeCode
                    Case "123"
                        RunIgnoringFailure(objOLECmd, "CREATE TABLE Geofences ( GeofenceId NUMBER(10,0) NOT NULL ENABLE, GeofenceName VARCHAR2(255), Description VARCHAR2(4000), Locations CLOB)")
                        RunIgnoringFailure(objOLECmd, "CREATE OR REPLACE TRIGGER  ""TGR_GEOFENCES"" BEFORE insert on ""GEOFENCES"" for each row  WHEN (new.GEOFENCEID IS NULL) begin SELECT (SELECT NVL(MAX(GEOFENCEID),0)+1  FROM GEOFENCES) INTO :new.GEOFENCEID FROM   dual; end;")
                        RunIgnoringFailure(objOLECmd, "ALTER TRIGGER  ""TGR_GEOFENCES"" ENABLE")
                        RunIgnoringFailure(objOLECmd, "ALTER TABLE Employees ADD ( GeofenceId NUMBER(10,0) default 0)")
                    Case "789"
                        RunIgnoringFailure(objOLECmd, "CREATE TABLE Geofences ( GeofenceId Int identity(1,1), GeofenceName nvarchar(255), Description nvarchar(4000), Locations ntext)")
                        RunIgnoringFailure(objOLECmd, "ALTER TABLE Employees ADD GeofenceId int default 0")
                    Case "319"
                        RunIgnoringFailure(objOLECmd, "CREATE TABLE Geofences ( GeofenceId AUTOINCREMENT Not Null Primary key, GeofenceName Text(255), Description Memo, Locations Memo)")
                        RunIgnoringFailure(objOLECmd, "ALTER TABLE Employees ADD GeofenceId Number default 0")
                End Select
                objOLECmd.CommandText = "Update Employees set GeofenceId=0"
                MyExecuteNonQuery(objOLECmd)
                objOLECmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 12.0'"
                MyExecuteNonQuery(objOLECmd)
            End If
            UnloadDB(False)
        End Sub

        ''' <summary>Changes no schema; moves the version on from "eTimeTrackLite 12.0" to "eTimeTrackLite 12.1".</summary>
        Public Shared Sub UPdateVersion1200to1210()
            MoveVersionOn("eTimeTrackLite 12.0", "eTimeTrackLite 12.1")
        End Sub

        ''' <summary>Changes no schema; moves the version on from "eTimeTrackLite 12.1" to "eTimeTrackLite 12.2".</summary>
        Public Shared Sub UPdateVersion1210to1220()
            MoveVersionOn("eTimeTrackLite 12.1", "eTimeTrackLite 12.2")
        End Sub

        ''' <summary>
        ''' Adds the employee registration details (Employees.RegAadhaar, RegCategory, ... RegPersonalOrganization4) that go with the registration photos of 12.6.
        ''' Acts only when the stored version is exactly "eTimeTrackLite 12.6" and then writes "eTimeTrackLite 12.7".
        ''' </summary>
        Public Shared Sub UPdateVersion1260to1270()
            setupDB()
            Dim objOLECmd As New OleDb.OleDbCommand
            If StoredVersion() = "eTimeTrackLite 12.6" Then
                Select Case DBTypeCode
                    Case "123"
                        RunIgnoringFailure(objOLECmd, "ALTER TABLE Employees ADD ( RegAadhaar VARCHAR2(255), RegCategory VARCHAR2(255), RegPosition VARCHAR2(255), RegDepartment VARCHAR2(255), RegPosting VARCHAR2(255), RegDate VARCHAR2(255), RegLocation VARCHAR2(255), RegOfficerName VARCHAR2(255), RegOdfficerDesignation VARCHAR2(255), RegPersonalName1 VARCHAR2(255), RegPersonalDesignation1 VARCHAR2(255), RegPersonalDepartment1 VARCHAR2(255), RegPersonalOrganization1 VARCHAR2(255), RegPersonalName2 VARCHAR2(255), RegPersonalDesignation2 VARCHAR2(255), RegPersonalDepartment2 VARCHAR2(255), RegPersonalOrganization2 VARCHAR2(255), RegPersonalName3 VARCHAR2(255), RegPersonalDesignation3 VARCHAR2(255), RegPersonalDepartment3 VARCHAR2(255), RegPersonalOrganization3 VARCHAR2(255), RegPersonalName4 VARCHAR2(255), RegPersonalDesignation4 VARCHAR2(255), RegPersonalDepartment4 VARCHAR2(255), RegPersonalOrganization4 VARCHAR2(255))")
                    Case "789"
                        RunIgnoringFailure(objOLECmd, "ALTER TABLE Employees ADD RegAadhaar nvarchar(255), RegCategory nvarchar(255), RegPosition nvarchar(255), RegDepartment nvarchar(255), RegPosting nvarchar(255), RegDate nvarchar(255), RegLocation nvarchar(255), RegOfficerName nvarchar(255), RegOdfficerDesignation nvarchar(255), RegPersonalName1 nvarchar(255), RegPersonalDesignation1 nvarchar(255), RegPersonalDepartment1 nvarchar(255), RegPersonalOrganization1 nvarchar(255), RegPersonalName2 nvarchar(255), RegPersonalDesignation2 nvarchar(255), RegPersonalDepartment2 nvarchar(255), RegPersonalOrganization2 nvarchar(255), RegPersonalName3 nvarchar(255), RegPersonalDesignation3 nvarchar(255), RegPersonalDepartment3 nvarchar(255), RegPersonalOrganization3 nvarchar(255), RegPersonalName4 nvarchar(255), RegPersonalDesignation4 nvarchar(255), RegPersonalDepartment4 nvarchar(255), RegPersonalOrganization4 nvarchar(255)")
                    Case "319"
                        RunIgnoringFailure(objOLECmd, "ALTER TABLE Employees ADD RegAadhaar Text(255), RegCategory Text(255), RegPosition Text(255), RegDepartment Text(255), RegPosting Text(255), RegDate Text(255), RegLocation Text(255), RegOfficerName Text(255), RegOdfficerDesignation Text(255), RegPersonalName1 Text(255), RegPersonalDesignation1 Text(255), RegPersonalDepartment1 Text(255), RegPersonalOrganization1 Text(255), RegPersonalName2 Text(255), RegPersonalDesignation2 Text(255), RegPersonalDepartment2 Text(255), RegPersonalOrganization2 Text(255), RegPersonalName3 Text(255), RegPersonalDesignation3 Text(255), RegPersonalDepartment3 Text(255), RegPersonalOrganization3 Text(255), RegPersonalName4 Text(255), RegPersonalDesignation4 Text(255), RegPersonalDepartment4 Text(255), RegPersonalOrganization4 Text(255)")
                End Select
                objOLECmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 12.7'"
                MyExecuteNonQuery(objOLECmd)
            End If
            UnloadDB(False)
        End Sub

    End Class
End Namespace
