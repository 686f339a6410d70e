Imports eTimeTrackLiteLibrary.Data.Admin
Imports System.Data.OleDb
Imports System.Console
Imports eTimeTrackLiteLibrary.Data.Common
Imports System.IO
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Utilities.Encryption64
Imports eTimeTrackLiteLibrary.Utilities.CommonFunctions
Imports eTimeTrackLiteLibrary.Utilities.EncryptPassword
Imports System.web
Imports System.Security.Cryptography
Imports System.Net.NetworkInformation
Imports System.Management
Imports System.Web.Configuration

Namespace Manage
''' <summary>
''' Reads, validates and saves the single-row MasterSettings table, and manages the machine-bound
''' license on top of it. GetMasterSettingsDetails loads the row, gets an activation code from the
''' OS serial number or a network adapter address through GetActivationCode, and reads a .lic file
''' named after the encrypted activation code. It decrypts the semicolon-separated license record in
''' that file, checks it with ValidateLicense and writes it back through SaveLicenseKey. For web
''' requests whose referrer contains the configured CloudServerAddress, IsCloudApplication switches
''' these methods to a path that reads limits from a separate master database instead of local
''' files. GetLicenseKey stores the activation code in strActivationCodeFromFile, which
''' ValidateLicense compares against, so it must run first; the update methods open the inherited
''' connection with setupDB, run one statement, close it with UnloadDB in Finally and report
''' failures through ErrorObj.
''' </summary>
Public Class MasterSettingsManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Filled only by the cloud branch of ValidateLicense, which first resets it to "" and then
    ''' sets it to the cloud user's ExpiryDate text; GetMasterSettingsDetails copies it into
    ''' CloudExpiryDate. Being Shared, one value is seen by every caller in the AppDomain.
    ''' </summary>
    Public Shared CloudExpiry As String
    ''' <summary>
    ''' This Function is used to Get the MasterSettings Details and return the object of MasterSettings Class. 
    ''' </summary>
    Public Shared Sub GetMasterSettingsDetails(ByRef objMasterSettings As MasterSettings, ByRef objError As ErrorObj, Optional ByVal UpdateLicense As Boolean = True)
        ' Uses setupDB1 with a local connection rather than the inherited one that
        ' setupDB/UnloadDB manage, because SaveLastBackupDate and GetServerName, called further
        ' down, open and close that inherited connection while this one stays open.
        Dim objOleDBConnection As OleDbConnection = Nothing
        Dim objDatatable As DataTable
        Try
            ' objError must already exist when passed in; a Nothing argument throws here, inside
            ' the Try, and is replaced by a new ErrorObj carrying the message.
            objError.Message = ""
            setupDB1(objOleDBConnection)
            objOleDBConnection.Open()
            Dim objOledbCommand As New OleDbCommand
            objOledbCommand.CommandType = CommandType.Text
            objOledbCommand.Connection = objOleDBConnection
            objOledbCommand.CommandText = "select * from MasterSettings"
            ' The raw SELECT is passed through RefineQueryForWeb with the open connection before
            ' it runs, so any rewriting depends on that connection.
            objOledbCommand.CommandText = eTimeTrackLiteLibrary.Utilities.CommonFunctions.RefineQueryForWeb(objOledbCommand.CommandText, objOleDBConnection)
            Dim objDataadapter As New OleDbDataAdapter
            Dim objDataSet As New DataSet
            objDataadapter.SelectCommand = objOledbCommand
            objDataadapter.Fill(objDataSet)
            objDatatable = New DataTable

            objDatatable = objDataSet.Tables(0)
            ' Only the first row is read. With an empty table, objMasterSettings is left exactly
            ' as the caller passed it, and no license work or file write happens.
            If objDatatable.Rows.Count > 0 Then
                objMasterSettings = New MasterSettings
                objMasterSettings.DatabaseType = objOleDBConnection.Provider
                ' These values are assigned straight from the row with implicit conversion, so a
                ' DBNull in any of these columns throws and aborts the whole load through the
                ' outer Catch.
                objMasterSettings.IsAlphaNumericEmployeeCode = objDatatable.Rows(0)("IsAlphaNumericEmployeeCode")
                objMasterSettings.IsAutoClearLogs = objDatatable.Rows(0)("IsAutoClearLogs")
                objMasterSettings.IsEmpCodeAndEmpCodeInDeviceIsSame = objDatatable.Rows(0)("IsDeviceCodeSame")
                objMasterSettings.IsFixedShift = objDatatable.Rows(0)("IsFixedShift")
                objMasterSettings.shiftBeginTime = objDatatable.Rows(0)("ShiftBeginTime")
                objMasterSettings.shiftEndTime = objDatatable.Rows(0)("ShiftEndTime")
                objMasterSettings.ExtraHourShiftExpires = objDatatable.Rows(0)("ExtraHourShiftExpires")
                objMasterSettings.AttendanceYearStartDate = objDatatable.Rows(0)("AttendanceYearStartDate")
                objMasterSettings.AttendanceYearStartMonth = objDatatable.Rows(0)("AttendanceYearStartMonth")
                objMasterSettings.PunchBeginDuration = objDatatable.Rows(0)("PunchBeginDuration")
                objMasterSettings.MemoAbsentSubject = objDatatable.Rows(0)("MemoAbsentSubject")
                objMasterSettings.MemoLateEarlySubject = objDatatable.Rows(0)("MemoLateEarlySubject")
                objMasterSettings.MemoSignature = objDatatable.Rows(0)("MemoSignature")
                objMasterSettings.MemoMissedPunchSubject = objDatatable.Rows(0)("MemoMissedPunchSubject")
                objMasterSettings.MemoHalfDayForLateEarlySubject = objDatatable.Rows(0)("MemoHalfDayForLateEarlySubject")
                objMasterSettings.MemoAbsentText = objDatatable.Rows(0)("MemoAbsentText")
                objMasterSettings.MemoLateEarlyText = objDatatable.Rows(0)("MemoLateEarlyText")
                objMasterSettings.MemoMissedPunchText = objDatatable.Rows(0)("MemoMissedPunchText")
                objMasterSettings.MemoHalfDayForLateEarlyText = objDatatable.Rows(0)("MemoHalfDayForLateEarlyText")
                objMasterSettings.IsAllowOTUpdateToDepartmentHead = objDatatable.Rows(0)("IsOTVisibleInESS")
                ' GetLicenseKey reads the raw, still encrypted first line of the license file and,
                ' as a side effect, sets strActivationCodeFromFile, which is copied on the next
                ' line and checked later by ValidateLicense.
                Try
                    objMasterSettings.LiecenecKey = GetLicenseKey()
                Catch ex As Exception
                    objMasterSettings.LiecenecKey = ""
                End Try
                objMasterSettings.ActivationCodeFromFile = strActivationCodeFromFile
                objMasterSettings.MinDiffBetweenTwoPunch = CInt(objDatatable.Rows(0)("MinDiffBetweenTwoPunch"))
                objMasterSettings.Version = CStr(objDatatable.Rows(0)("Version"))
                objMasterSettings.IsAutoBackUp = CInt(objDatatable.Rows(0)("IsAutoBackUp"))
                objMasterSettings.BackUpdays = CInt(objDatatable.Rows(0)("BackUpdays"))
                objMasterSettings.AutoBackuppath = CStr(objDatatable.Rows(0)("AutoBackuppath"))
                objMasterSettings.IsAutoShift = CInt(objDatatable.Rows(0)("IsAutoShift"))
                objMasterSettings.EmployeePhotoPath = CStr(objDatatable.Rows(0)("EmployeePhotoPath"))
                objMasterSettings.VisitorPhotoPath = CStr(objDatatable.Rows(0)("VisitorPhotoPath"))
                objMasterSettings.VisitorFingerPrintPath = CStr(objDatatable.Rows(0)("VisitorFingerPrintPath"))
                ' Reading C15 is wrapped separately so that a schema without that column, or a
                ' null in it, leaves "" instead of failing the load.
                Try
                    objMasterSettings.IsServiceOrWebApplication = ((objDatatable.Rows(0)("C15")))
                Catch ex As Exception
                    objMasterSettings.IsServiceOrWebApplication = ""
                End Try

                ' If LastBackUpDate cannot be converted, the returned object gets a placeholder
                ' date and the table is stamped with today's date, so the next load reads today
                ' instead of failing again.
                Try
                    objMasterSettings.LastBackUpDate = CDate(objDatatable.Rows(0)("LastBackUpDate"))
                Catch ex As Exception
                    objMasterSettings.LastBackUpDate = CDate("1900-01-01")
                    SaveLastBackupDate(objError)
                End Try
                ' Defaults used when the license record cannot be decrypted or split: no
                ' activation code, 200 employees, 5 devices, expiry today, invalid, not blocked.
                ' Fields that the record does supply overwrite them below.
                objMasterSettings.ActivationCode = ""
                objMasterSettings.License = ""
                objMasterSettings.ServerName = ""
                objMasterSettings.LastWebCheckDate = "1900-01-01"
                objMasterSettings.WebURL = "https://www.licensing.example/WebService.asmx"
                objMasterSettings.ExpiryDate = Now.ToString("yyyy-MM-dd")
                objMasterSettings.WebCheckDays = "15"
                objMasterSettings.IsValidLicense = False
                objMasterSettings.LEmployees = 200
                objMasterSettings.LDevices = 5
                objMasterSettings.LicenseStatus = "Not Blocked"
                Dim str As String = ""
                ' DBTypeCode "789" and "123" are the two server databases handled here. For them
                ' the current server name is bound into the license and auto backup is forced off
                ' in the returned object; for any other code str stays "".
                If DBTypeCode = "789" Or DBTypeCode = "123" Then
                    str = GetServerName()
                    objMasterSettings.IsAutoBackUp = False
                    If DBTypeCode = "789" Then
                        objMasterSettings.DBType = "MS SQL Server"
                    Else
                        objMasterSettings.DBType = "Oracle"
                    End If
                End If
                ' Decryption failure is ignored. LicenseKey is not declared in this method, so on
                ' failure it keeps whatever it held before.
                Try
                    LicenseKey = eTimeTrackLiteLibrary.Utilities.Encryption64.Decrypt(objMasterSettings.LiecenecKey, "LICENSE_FILE_KEY_PLACEHOLDER")
                Catch ex As Exception
                End Try
                If LicenseKey <> "" Then
                    Try
                        ' The record has eight fields in the order SaveLicenseKey writes them. If
                        ' there are fewer fields, the index error stops the assignments at the
                        ' first missing one and the later fields keep their defaults; for example,
                        ' with seven fields LicenseStatus stays "Not Blocked".
                        Dim aLicenseKey As Array = LicenseKey.Split(";")
                        objMasterSettings.ActivationCode = aLicenseKey(0)
                        objMasterSettings.License = aLicenseKey(1)
                        objMasterSettings.ServerName = aLicenseKey(2)
                        objMasterSettings.LastWebCheckDate = aLicenseKey(3)
                        objMasterSettings.WebURL = aLicenseKey(4)
                        objMasterSettings.ExpiryDate = aLicenseKey(5)
                        objMasterSettings.WebCheckDays = aLicenseKey(6)
                        ' If the record was made on a different database server, its activation
                        ' code is dropped so that a fresh one is generated below, and the current
                        ' server name replaces the stored one before the record is saved again.
                        If str <> objMasterSettings.ServerName Then
                            objMasterSettings.ActivationCode = ""
                            objMasterSettings.ServerName = str
                        End If
                        objMasterSettings.LicenseStatus = aLicenseKey(7)
                    Catch ex As Exception
                    End Try
                End If
                ' A missing or discarded activation code is regenerated. Its expiry comes from the
                ' number after the 14-character "EL"+HHmm+ddMMyyyy prefix that GetActivationCode
                ' builds: subtracting 1234567899 gives back the yyyyMMdd digits followed by the
                ' digit sum, the first 8 digits are read as a date, and 7 days are added.
                If objMasterSettings.ActivationCode = "" Then
                    objMasterSettings.ActivationCode = GetActivationCode()
                    ' "0" is the value GetActivationCode returns when it has no code, as on the
                    ' cloud path or when no hardware identifier can be read. For "0" the default
                    ' expiry of today is kept.
                    If objMasterSettings.ActivationCode <> "0" Then
                        Dim strMMyy As String = objMasterSettings.ActivationCode.Substring(14, objMasterSettings.ActivationCode.Length - 14)
                        Dim DateTemp As Long = CLng(strMMyy) - 1234567899
                        Dim strDate = DateTemp.ToString.Substring(0, 8)
                        Dim ConvertedDate As Date = CDate(strDate.Substring(0, 4) & "-" & strDate.Substring(4, 2) & "-" & strDate.Substring(6, 2))
                        objMasterSettings.ExpiryDate = DateAdd(DateInterval.Day, 7, ConvertedDate).ToString("yyyy-MM-dd")
                    End If
                End If
                Dim IsCloudLicense As Boolean = False
                ' ValidateLicense may overwrite LEmployees and LDevices through ByRef, replacing
                ' the 200/5 defaults with the limits encoded in the license or taken from the
                ' cloud user row.
                objMasterSettings.IsValidLicense = ValidateLicense(objMasterSettings.License, objMasterSettings.ActivationCode, objMasterSettings.LEmployees, objMasterSettings.LDevices, IsCloudLicense)
                objMasterSettings.IsCloud = IsCloudLicense
                objMasterSettings.CloudExpiryDate = CloudExpiry
                ' The Blocked status from the record overrides validation, whatever
                ' ValidateLicense returned, and resets the limits to the defaults.
                If objMasterSettings.LicenseStatus = "Blocked" Then
                    objMasterSettings.IsValidLicense = False
                    objMasterSettings.LDevices = 5
                    objMasterSettings.LEmployees = 200
                End If
                ' With UpdateLicense, the record is rebuilt from the fields above and rewritten to
                ' the .lic file. ExtendExpiryDate relies on this to persist regenerated codes
                ' before it changes the expiry itself.
                If UpdateLicense Then
                    SaveLicenseKey(objMasterSettings)
                End If
            End If
            ' This runs only when nothing above threw. On the error path the DataSet and table are
            ' not disposed here.
            objDataSet.Dispose()
            objDataSet = Nothing
            objDatatable.Dispose()
            objDatatable = Nothing
        Catch ex As Exception
            ' On failure the caller gets a new ErrorObj, and objMasterSettings may be a new object
            ' that is only partly filled.
            objError = New ErrorObj
            objError.Message = ex.Message
        Finally
            ' The inner Try also absorbs the NullReferenceException raised when setupDB1 failed
            ' and left the connection Nothing.
            Try
                If objOleDBConnection.State <> ConnectionState.Closed Then
                    objOleDBConnection.Close()
                End If
                objOleDBConnection.Dispose()
            Catch ex As Exception

            End Try
        End Try

    End Sub
    ''' <summary>
    ''' This function  is used to Get the License key saved in the license file  
    ''' </summary>
    Public Shared Function GetLicenseKey() As String
        ' Returns the first line of the license file, or "" when running as a cloud tenant, when
        ' no activation code exists or when the file is missing.
        Dim torraNiaCloud As Boolean = False
        Dim ClientDBname As String = ""
        Dim IsWebApp As Boolean = False
        ' AppDomainAppId is set only when the code is hosted by ASP.NET, so desktop or service
        ' hosts skip cloud detection entirely.
        If System.Web.HttpRuntime.AppDomainAppId <> Nothing Then
            IsWebApp = True
        End If
        If IsWebApp Then
            IsCloudApplication(torraNiaCloud, ClientDBname)
        End If


        Dim strActivationCode As String = ""

        Dim strLicenseKey As String = ""
        If torraNiaCloud = False Then


            ' GetActivationCode may create or rewrite its own activation file as a side effect of
            ' this call.
            strActivationCode = GetActivationCode()

            ' Recording the code here is what lets ValidateLicense accept the activation code
            ' later in the same process.
            strActivationCodeFromFile = strActivationCode

            If strActivationCode <> "0" Then

                Dim encrpitedActivationCode As String = getEncryptedPassword(strActivationCode)
                ' The license file sits beside the activation file in the base directory but is
                ' named after the encrypted activation code, not after the encrypted hardware
                ' identifier.
                If File.Exists(AppDomain.CurrentDomain.BaseDirectory() & "/" & encrpitedActivationCode & ".lic") Then
                    Dim tr As StreamReader = File.OpenText(AppDomain.CurrentDomain.BaseDirectory() & "/" & encrpitedActivationCode & ".lic")
                    strLicenseKey = tr.ReadLine()
                    tr.Close()
                End If
            End If
        End If
        Return strLicenseKey
    End Function
    ''' <summary>
    ''' This function is used to Get the License Info And return the DataSet Object with Company And Device Details 
    ''' </summary>

    Public Shared Sub GetLicenseInfo(ByRef dsSet As DataSet, ByRef objError As ErrorObj)
        ' dsSet must be an existing DataSet without tables named Companies or Devices, because
        ' adding a duplicate table name throws and is reported through objError.
        Try
            dsSet.Tables.Add("Companies")
            dsSet.Tables.Add("Devices")
            objError.Message = ""
            setupDB()
            Dim objOLEcommand As New OleDbCommand
            ' The correlated subquery gives each company row an EmployeeCount column counting all
            ' its employees, whatever their record status.
            objOLEcommand.CommandText = "SELECT Companies.*, (SELECT COUNT(1) FROM employees WHERE Employees.CompanyId = Companies.CompanyId) AS EmployeeCount FROM Companies"
            MyTableFill(objOLEcommand, dsSet.Tables("Companies"))

            objOLEcommand.CommandText = "SELECT * FROM Devices "
            ' The same command object is reused with new text, so both fills go through the
            ' connection opened by setupDB once.
            MyTableFill(objOLEcommand, dsSet.Tables("Devices"))

        Catch ex As Exception
            objError = New ErrorObj
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' This Function is used to Save the LastBackupDate in DataBase
    ''' </summary>
    Public Shared Sub SaveLastBackupDate(ByRef objError As ErrorObj)
        Try
            objError.Message = ""
            setupDB()
            Dim objOLEcommand As New OleDbCommand
            ' No WHERE clause, so every MasterSettings row is set to today's date, stored as a
            ' yyyy-MM-dd string literal.
            objOLEcommand.CommandText = "Update MasterSettings set LastBackUpDate='" & Now.ToString("yyyy-MM-dd") & "'"
            MyExecuteNonQuery(objOLEcommand)
        Catch ex As Exception
            objError = New ErrorObj
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' This function is used to Save the field 
    ''' </summary>
    Public Shared Sub SaveCField(ByVal FieldName As String, Fieldvalue As String, ByRef objError As ErrorObj)
        Try
            objError.Message = ""
            setupDB()
            Dim objOLEcommand As New OleDbCommand
            ' The column name is concatenated into the SQL, so it must be a plain identifier
            ' (letter or underscore first, then letters, digits or underscores). "C15" passes,
            ' while "1C" or "C 15" raises ArgumentException, which is caught and returned through
            ' objError.
            If FieldName Is Nothing OrElse Not System.Text.RegularExpressions.Regex.IsMatch(FieldName, "^[A-Za-z_][A-Za-z0-9_]*$") Then
                Throw New ArgumentException("Invalid field name.", "FieldName")
            End If
            ' The value is always written as a quoted string literal, with quotes doubled: O'Neil
            ' becomes 'O''Neil'.
            objOLEcommand.CommandText = "Update MasterSettings set " & FieldName & "='" & Replace(Fieldvalue, "'", "''") & "'"
            MyExecuteNonQuery(objOLEcommand)
        Catch ex As Exception
            objError = New ErrorObj
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' This function is used to Update the AutoClearLogs as True or False 
    ''' </summary>
    Public Shared Sub UpdateAutoClearLogs(ByVal IsAutoClearLogs As Boolean, ByRef objError As ErrorObj)
        Try
            objError.Message = ""
            setupDB()
            Dim objOLEcommand As New OleDbCommand
            ' CInt on a VB Boolean gives -1 for True and 0 for False, so those are the values
            ' stored in the column.
            objOLEcommand.CommandText = "Update MasterSettings set IsAutoClearLogs=" & CInt(IsAutoClearLogs)
            MyExecuteNonQuery(objOLEcommand)
        Catch ex As Exception
            objError = New ErrorObj
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' This function is used to Get the Last Saved State of Checkbox AutoClearLogs 
    ''' </summary>

    Public Shared Sub GetLastSavedStateOfCheckboxAutoClearLogs(ByRef IsAutoClearLogs As Boolean, ByRef objError As ErrorObj)
        Try
            objError.Message = ""
            setupDB()
            Dim objOLEcommand As New OleDbCommand
            objOLEcommand.CommandText = "Select  IsAutoClearLogs from MasterSettings "
            Dim dtMasterSettings As New DataTable
            MyTableFill(objOLEcommand, dtMasterSettings)
            If dtMasterSettings.Rows.Count > 0 Then
                ' With no row, the ByRef argument keeps the value the caller passed in.
                IsAutoClearLogs = dtMasterSettings.Rows(0)("IsAutoClearLogs")
            End If

        Catch ex As Exception
            objError = New ErrorObj
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' This Function is used to Save the MasterSettings details to the DataBase 
    ''' </summary>
    Public Shared Sub UpdateMasterDetails(ByRef ObjMasterSettings As MasterSettings, ByRef objError As ErrorObj)

        ' objError is always replaced here, so a non-empty Message after the call means either a
        ' validation failure or a database error. Validation runs before any database work.
        objError = New ErrorObj
        objError.Message = ValidateMasterDetails(ObjMasterSettings)

        If objError.Message <> "" Then
            Exit Sub
        End If
        Try

            setupDB()
            ' Switching to numeric-only employee codes is refused if any active employee
            ' (RecordStatus=1) already has a non-numeric code. Exit Sub inside the Try still runs
            ' the Finally, so UnloadDB closes the connection.
            If ObjMasterSettings.IsAlphaNumericEmployeeCode = False Then
                Dim ObjOledbCommand1 As New OleDbCommand(" Select EmployeeCode from  Employees where RecordStatus=1 ")
                Dim dtee As New DataTable
                MyTableFill(ObjOledbCommand1, dtee)
                For iCount = 0 To dtee.Rows.Count - 1
                    If ValidateNumeric(dtee.Rows(iCount)("EmployeeCode")) = False Then
                        objError.Message = "Some Employees in database is already Alpha Numeric ,so u can't make Is Alpha Numeric false"
                        Exit Sub
                    End If
                Next
            End If

            ' A fixed-shift setting is copied into the Shifts row with shiftId=2. Times are placed
            ' on today's date, and an end earlier than the begin moves to the next day: 22:00 to
            ' 06:00 gives 480 minutes, and 09:00 to 17:30 gives 510.
            If ObjMasterSettings.IsFixedShift Then
                Dim ShiftBeginTime As Date = CDate(Now.ToString("yyyy-MM-dd") & " " & ObjMasterSettings.shiftBeginTime)
                Dim ShiftEndTime As Date = CDate(Now.ToString("yyyy-MM-dd") & " " & ObjMasterSettings.shiftEndTime)
                If ShiftBeginTime > ShiftEndTime Then
                    ShiftEndTime = DateAdd(DateInterval.Day, 1, ShiftEndTime)
                End If
                Dim duration As Integer
                ' DateDiff here returns begin minus end, which is negative or zero, so Math.Abs
                ' turns it into the positive shift length in minutes.
                duration = Math.Abs(DateDiff(DateInterval.Minute, ShiftEndTime, ShiftBeginTime))
                ' OleDb binds "?" placeholders by position, not by the names given to
                ' AddWithValue, so the BeginTime parameter must be added before EndTime.
                Dim ObjOLEcommandShift As New OleDbCommand("Update Shifts set BeginTime = ?, EndTime=?,ShiftDuration=" & duration & " where shiftId=2")
                ObjOLEcommandShift.Parameters.AddWithValue("@BeginTime", CStr(ObjMasterSettings.shiftBeginTime))
                ObjOLEcommandShift.Parameters.AddWithValue("@EndTime", CStr(ObjMasterSettings.shiftEndTime))
                MyExecuteNonQuery(ObjOLEcommandShift)

            End If

            ' For DBTypeCode "319" the update leaves out the C15 column and returns early. Every
            ' other database type falls through to the statement below, which also writes C15.
            If DBTypeCode = "319" Then
                ' Boolean settings go in through CInt as quoted "-1"/"0" text, while the numeric
                ' settings are unquoted. Both shift times are positional parameters in the same
                ' order as in the Shifts update.
                Dim ObjOLEcommand1 As New OleDbCommand("Update MasterSettings set PunchBeginDuration = '" & ObjMasterSettings.PunchBeginDuration & "', IsAlphaNumericEmployeeCode='" & CInt(ObjMasterSettings.IsAlphaNumericEmployeeCode) & "',IsFixedShift='" & CInt(ObjMasterSettings.IsFixedShift) & "',ShiftBeginTime=?,ShiftEndTime=?,IsDeviceCodeSame='" & CInt(ObjMasterSettings.IsEmpCodeAndEmpCodeInDeviceIsSame) & "',AttendanceYearStartMonth='" & ObjMasterSettings.AttendanceYearStartMonth & "',AttendanceYearStartDate= '" & ObjMasterSettings.AttendanceYearStartDate & "',ExtraHourShiftExpires= '" & ObjMasterSettings.ExtraHourShiftExpires & "',MinDiffBetweenTwoPunch = " & ObjMasterSettings.MinDiffBetweenTwoPunch & ",IsAutoBackUp=" & CInt(ObjMasterSettings.IsAutoBackUp) & ",IsAutoShift=" & CInt(ObjMasterSettings.IsAutoShift) & ", BackUpdays=" & ObjMasterSettings.BackUpdays & ",AutoBackuppath='" & Replace(ObjMasterSettings.AutoBackuppath, "'", "''") & "',IsOTVisibleInESS='" & CInt(ObjMasterSettings.IsAllowOTUpdateToDepartmentHead) & "'")
                ObjOLEcommand1.Parameters.AddWithValue("@ShiftBeginTime", CStr(ObjMasterSettings.shiftBeginTime))
                ObjOLEcommand1.Parameters.AddWithValue("@ShiftEndTime", CStr(ObjMasterSettings.shiftEndTime))
                MyExecuteNonQuery(ObjOLEcommand1)

                Exit Sub
            End If

            Dim ObjOLEcommand As New OleDbCommand("Update MasterSettings set PunchBeginDuration = '" & ObjMasterSettings.PunchBeginDuration & "', IsAlphaNumericEmployeeCode='" & CInt(ObjMasterSettings.IsAlphaNumericEmployeeCode) & "',IsFixedShift='" & CInt(ObjMasterSettings.IsFixedShift) & "',ShiftBeginTime=?,ShiftEndTime=?,IsDeviceCodeSame='" & CInt(ObjMasterSettings.IsEmpCodeAndEmpCodeInDeviceIsSame) & "',AttendanceYearStartMonth='" & ObjMasterSettings.AttendanceYearStartMonth & "',AttendanceYearStartDate= '" & ObjMasterSettings.AttendanceYearStartDate & "',ExtraHourShiftExpires= '" & ObjMasterSettings.ExtraHourShiftExpires & "',MinDiffBetweenTwoPunch = " & ObjMasterSettings.MinDiffBetweenTwoPunch & ",IsAutoBackUp=" & CInt(ObjMasterSettings.IsAutoBackUp) & ",IsAutoShift=" & CInt(ObjMasterSettings.IsAutoShift) & ", BackUpdays=" & ObjMasterSettings.BackUpdays & ",AutoBackuppath='" & Replace(ObjMasterSettings.AutoBackuppath, "'", "''") & "',C15='" & Replace(ObjMasterSettings.IsServiceOrWebApplication, "'", "''") & "',IsOTVisibleInESS='" & CInt(ObjMasterSettings.IsAllowOTUpdateToDepartmentHead) & "'")
            ObjOLEcommand.Parameters.AddWithValue("@ShiftBeginTime", CStr(ObjMasterSettings.shiftBeginTime))
            ObjOLEcommand.Parameters.AddWithValue("@ShiftEndTime", CStr(ObjMasterSettings.shiftEndTime))
            MyExecuteNonQuery(ObjOLEcommand)

        Catch ex As Exception
            ' objError was created at the top of the method, so only its Message needs setting
            ' here.
            objError.Message = ex.Message

        Finally
            UnloadDB()
        End Try

    End Sub

    ''' <summary>
    ''' This Function is used to Update the License Key in MasterSettings Table in DataBase 
    ''' </summary>

    Public Shared Sub UpdateLiecnceDetails(ByRef LicenseKey As String, ByRef objError As ErrorObj)

        Try
            setupDB()
            ' The column name is spelled LiecenceKey, as the table uses. objError is not cleared
            ' at the start, so on success it keeps whatever Message the caller passed in.
            Dim ObjOLEcommand As New OleDbCommand("Update MasterSettings set LiecenceKey='" & Replace(LicenseKey, "'", "''") & "'")
            MyExecuteNonQuery(ObjOLEcommand)

        Catch ex As Exception
            objError = New ErrorObj
            objError.Message = ex.Message

        Finally
            UnloadDB()
        End Try

    End Sub

    ''' <summary>
    ''' This function is used to Update the EmployeePhotoPath in MasterSettings Table in DataBase
    ''' </summary>
    Public Shared Sub UpdateEmployeePhotoPath(EmployeePhotoPath As String, ByRef objError As ErrorObj)

        Try

            setupDB()
            ' Single-column update with quotes doubled. Like the sibling path updates, it touches
            ' every MasterSettings row, and errors come back through a fresh ErrorObj.
            Dim ObjOLEcommand As New OleDbCommand("Update MasterSettings set EmployeePhotoPath='" & Replace(EmployeePhotoPath, "'", "''") & "'")
            MyExecuteNonQuery(ObjOLEcommand)

        Catch ex As Exception
            objError = New ErrorObj
            objError.Message = ex.Message

        Finally
            UnloadDB()
        End Try

    End Sub
    ''' <summary>
    ''' This function is used to Update the VisitorPhotoPath in MasterSettings Table in DataBase
    ''' </summary>
    Public Shared Sub UpdateVisitorPhotoPath(VisitorPhotoPath As String, ByRef objError As ErrorObj)

        Try

            setupDB()
            Dim ObjOLEcommand As New OleDbCommand("Update MasterSettings set VisitorPhotoPath='" & Replace(VisitorPhotoPath, "'", "''") & "'")
            MyExecuteNonQuery(ObjOLEcommand)

        Catch ex As Exception
            objError = New ErrorObj
            objError.Message = ex.Message

        Finally
            UnloadDB()
        End Try

    End Sub

    Public Shared Sub UpdateVisitorFingerPrintPath(VisitorFingerPrintPath As String, ByRef objError As ErrorObj)

        Try

            setupDB()
            ' Same single-column pattern for VisitorFingerPrintPath, which
            ' GetMasterSettingsDetails reads back as a plain string.
            Dim ObjOLEcommand As New OleDbCommand("Update MasterSettings set VisitorFingerPrintPath='" & Replace(VisitorFingerPrintPath, "'", "''") & "'")
            MyExecuteNonQuery(ObjOLEcommand)

        Catch ex As Exception
            objError = New ErrorObj
            objError.Message = ex.Message

        Finally
            UnloadDB()
        End Try

    End Sub

    ''' <summary>
    ''' This function is used to Update the VehiclePhotoPath in MasterSettings Table in DataBase
    ''' </summary>
    Public Shared Sub UpdateVehiclePhotoPath(VehiclePhotoPath As String, ByRef objError As ErrorObj)

        Try

            setupDB()
            ' VehiclePhotoPath is written here but is not among the columns
            ' GetMasterSettingsDetails copies into MasterSettings.
            Dim ObjOLEcommand As New OleDbCommand("Update MasterSettings set VehiclePhotoPath='" & Replace(VehiclePhotoPath, "'", "''") & "'")
            MyExecuteNonQuery(ObjOLEcommand)

        Catch ex As Exception
            objError = New ErrorObj
            objError.Message = ex.Message

        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' This Function is used to Update the Memo Details into MasterSettings Table in DataBase 
    ''' </summary>

    Public Shared Sub UpdateMemoDetails(objMastersettings As MasterSettings, ByRef objError As ErrorObj)

        Try

            setupDB()
            ' All nine memo subjects, texts and the signature are rewritten together as quoted
            ' strings with doubled quotes, so the caller must supply every field, not only the
            ' ones that changed.
            Dim ObjOLEcommand As New OleDbCommand("Update MasterSettings set MemoAbsentSubject='" & Replace(objMastersettings.MemoAbsentSubject, "'", "''") & "',MemoLateEarlySubject='" & Replace(objMastersettings.MemoLateEarlySubject, "'", "''") & "',MemoMissedPunchSubject='" & Replace(objMastersettings.MemoMissedPunchSubject, "'", "''") & "',MemoAbsentText='" & Replace(objMastersettings.MemoAbsentText, "'", "''") & "',MemoLateEarlyText='" & Replace(objMastersettings.MemoLateEarlyText, "'", "''") & "',MemoMissedPunchText='" & Replace(objMastersettings.MemoMissedPunchText, "'", "''") & "',MemoSignature='" & Replace(objMastersettings.MemoSignature, "'", "''") & "',MemoHalfDayForLateEarlySubject='" & Replace(objMastersettings.MemoHalfDayForLateEarlySubject, "'", "''") & "',MemoHalfDayForLateEarlyText='" & Replace(objMastersettings.MemoHalfDayForLateEarlyText, "'", "''") & "' ")
            MyExecuteNonQuery(ObjOLEcommand)

        Catch ex As Exception
            objError = New ErrorObj
            objError.Message = ex.Message

        Finally
            UnloadDB()
        End Try

    End Sub

    ''' <summary>
    ''' This function is used to Validate The Master Details 
    ''' </summary>
    Public Shared Function ValidateMasterDetails(ByRef ObjMasterSettings As MasterSettings) As String
        'Implementing the Validations 
        If ValidateNumeric(ObjMasterSettings.ExtraHourShiftExpires) = False Then
            ' The checks run in order and the first failure's message is returned; "" means every
            ' check passed, which UpdateMasterDetails treats as permission to save.
            Return "Please Enter Extra Hour Shift Expires is Numeric only."
        End If
        If ValidateNumeric(ObjMasterSettings.PunchBeginDuration) = False Then
            Return "Please Enter Punch Begin Duration is Numeric only."

        End If
        If ValidateNumeric(ObjMasterSettings.MinDiffBetweenTwoPunch) = False Then
            Return "Please Enter Minimum Difference Between two Punches is Numeric only."

        End If
        ' The month and day are combined with a fixed year into a yyyy-M-d string, so only the
        ' month/day pair is checked through ValidateTime.
        If ValidateTime("2000" & "-" & ObjMasterSettings.AttendanceYearStartMonth & "-" & ObjMasterSettings.AttendanceYearStartDate) = False Then
            Return "Please Enter Valid Attendance Year Start Time."
        End If
        If ValidateNumeric(ObjMasterSettings.BackUpdays) = False Then
            Return "Please Enter After days is Numeric only."
        End If

        If ObjMasterSettings.IsFixedShift = True Then
            ' Colons are stripped before the empty test, so a masked input that holds only
            ' separators counts as empty.
            If Trim(ObjMasterSettings.shiftBeginTime.ToString.Replace(":", "")) = "" Then
                Return "Please Enter Begin Time."
            ElseIf Trim(Replace(ObjMasterSettings.shiftEndTime, ":", "")) = "" Then
                Return "Please Enter End Time. "
            Else
                Dim ShiftBeginTime As Date
                Dim ShiftEndTime As Date
                Try
                    ShiftBeginTime = CDate(ObjMasterSettings.shiftBeginTime)
                Catch ex As Exception
                    Return "Please enter valid Begin Time."
                End Try
                Try
                    ShiftEndTime = CDate(ObjMasterSettings.shiftEndTime)
                Catch ex As Exception
                    Return "Please enter valid End Time. "
                End Try
                ' Only identical HH:mm values are rejected. A begin later than the end is accepted
                ' as an overnight shift, which UpdateMasterDetails handles by moving the end to
                ' the next day.
                If ShiftBeginTime.ToString("HH:mm") = ShiftEndTime.ToString("HH:mm") Then
                    Return "Shift End Time should be greater than shift begin time."
                End If
            End If
        End If

        Return ""
    End Function


    ''' <summary>
    ''' This function is used to Get the LIcense Key  
    ''' </summary>
    Public Shared Function GetLicenseKey(ByRef ActivationCode As String)


        ' This overload returns the placeholder string unless DBTypeCode is "319" and the license
        ' file exists. ActivationCode is assigned only on the "319" path and is otherwise left as
        ' passed.
        Dim strLicenseKey As String = "0000-0000-0000-0000-0000"

        If DBTypeCode = "319" Then

            ActivationCode = GetActivationCode()

            If ActivationCode <> "0" Then

                Dim encrpitedActivationCode As String = getEncryptedPassword(ActivationCode)

                If File.Exists(AppDomain.CurrentDomain.BaseDirectory() & "/" & encrpitedActivationCode & ".lic") Then
                    Dim tr As StreamReader = File.OpenText(AppDomain.CurrentDomain.BaseDirectory() & "/" & encrpitedActivationCode & ".lic")
                    ' Returns the first line of the file as stored, still encrypted; decryption
                    ' happens only in GetMasterSettingsDetails.
                    strLicenseKey = tr.ReadLine()
                    tr.Close()
                End If
            End If

        End If
        Return strLicenseKey

    End Function

    ''' <summary>
    ''' This Function is used to Save the License Key by Concatenating The License, RenewalDate into a String with ;
    ''' </summary>
    Public Shared Sub SaveLicenseKey(ObjMasterSettings As MasterSettings)

        ' The field order here must match the aLicenseKey indexes used when
        ' GetMasterSettingsDetails splits the record; adding or moving a field breaks parsing of
        ' every existing file.
        Dim strLicenseKey As String = ""
        strLicenseKey = ObjMasterSettings.ActivationCode & ";" & ObjMasterSettings.License & ";" & ObjMasterSettings.ServerName & ";"
        strLicenseKey = strLicenseKey & ObjMasterSettings.LastWebCheckDate & ";"
        strLicenseKey = strLicenseKey & ObjMasterSettings.WebURL & ";"
        strLicenseKey = strLicenseKey & ObjMasterSettings.ExpiryDate & ";"
        strLicenseKey = strLicenseKey & ObjMasterSettings.WebCheckDays & ";"
        strLicenseKey = strLicenseKey & ObjMasterSettings.LicenseStatus
        ' The file name is based on a freshly computed activation code, not on
        ' ObjMasterSettings.ActivationCode, so the record always lands in the file that
        ' GetLicenseKey will read on this machine.
        Dim strActivationCode As String = GetActivationCode()

        ' File.CreateText overwrites any existing license file completely.
        Dim tw As StreamWriter = File.CreateText(AppDomain.CurrentDomain.BaseDirectory() & "/" & getEncryptedPassword(strActivationCode) & ".lic")
        ' This must use the same key as the Decrypt call in GetMasterSettingsDetails, or saved
        ' records can no longer be read.
        tw.WriteLine(Encrypt(strLicenseKey, "LICENSE_FILE_KEY_PLACEHOLDER"))
        tw.Close()

    End Sub


    ''' <summary>
    ''' This function is used to Get the Server Name by providing the connection of T-SQl  
    ''' </summary>

    Public Shared Function GetServerName() As String
        ' For SQL Server it asks for the machine name and for Oracle the host name, so a license
        ' is tied to the database host. Any exception returns "Default", and an empty result
        ' returns "".
        Try
            Dim strServerName As String = ""
            setupDB()
            Dim ObjOledbCommand As New OleDbCommand()
            If (DBTypeCode = "789") Then
                ObjOledbCommand.CommandText = "select serverproperty('MachineName')  as ServerName"

            ElseIf (DBTypeCode = "123") Then
                ObjOledbCommand.CommandText = "SELECT UTL_INADDR.GET_HOST_NAME as ServerName from dual"
            End If
            Dim DtserverDetails As New DataTable
            MyTableFill(ObjOledbCommand, DtserverDetails)
            If DtserverDetails.Rows.Count > 0 Then
                strServerName = CStr(DtserverDetails.Rows(0)("ServerName"))
            End If
            ' UnloadDB is reached only on success; on the exception path the method returns
            ' "Default" without calling it.
            UnloadDB()
            Return strServerName
        Catch ex As Exception
            Return "Default"
        End Try

    End Function


    ''' <summary>
    ''' This function is used to Get the Activation code and return it 
    ''' </summary>
    Public Shared Function GetActivationCode() As String
        ' "0" is the no-code result: it is returned for cloud tenants, when no hardware identifier
        ' is found, and when reading or creating the file fails before a value is read.
        Dim activationCode As String = "0"
        Dim torraNiaCloud As Boolean = False
        Dim ClientDBname As String = ""
        Dim IsWebApp As Boolean = False
        If System.Web.HttpRuntime.AppDomainAppId <> Nothing Then
            IsWebApp = True
        End If
        If IsWebApp Then
            IsCloudApplication(torraNiaCloud, ClientDBname)
        End If
        If torraNiaCloud = False Then

            '--- Activation Code Logic
            Dim strProcessorid As String = ""

            ' The Windows serial number is preferred, and the first network adapter with a
            ' non-empty physical address is the fallback; adapters such as loopback give an empty
            ' address and are skipped.
            Try
                strProcessorid = GetOSSerialNumber()
            Catch ex As Exception
                strProcessorid = ""
            End Try
            If Trim(strProcessorid) = "" Then
                Try
                    Dim nics As NetworkInterface() = NetworkInterface.GetAllNetworkInterfaces()
                    For Each nic As NetworkInterface In nics
                        strProcessorid = nic.GetPhysicalAddress().ToString
                        If strProcessorid <> "" Then
                            Exit For
                        End If
                    Next
                Catch ex As Exception
                End Try
            End If

            Try
                If Trim(strProcessorid) <> "" Then

                    Dim strDate As String = "0"
                    Dim cal As Integer = 0
                    Dim Cal1 As Integer = 0
                    ' Cal1 is the sum of the digit characters, and letters or dashes are skipped
                    ' through the swallowed conversion error; for example, "AB12-9C" gives 1+2+9 =
                    ' 12.
                    For l As Integer = 0 To strProcessorid.Length - 1
                        Try
                            cal = CInt(strProcessorid.Substring(l, 1))
                            Cal1 += cal
                        Catch ex As Exception
                        End Try
                    Next

                    ' The activation file is named after the encrypted hardware identifier, so
                    ' each machine reads and writes its own file in the base directory.
                    Dim encrpitedActivationCode As String = getEncryptedPassword(strProcessorid)

                    If File.Exists(AppDomain.CurrentDomain.BaseDirectory() & "/" & encrpitedActivationCode & ".lic") Then
                        Dim tr As StreamReader = File.OpenText(AppDomain.CurrentDomain.BaseDirectory() & "/" & encrpitedActivationCode & ".lic")
                        activationCode = tr.ReadLine()
                        tr.Close()

                    End If


                    ' A stored code is reused if it is longer than 10 characters or contains "EL".
                    ' Otherwise a new one is built as "EL", the current HHmm and ddMMyyyy, then
                    ' the number formed from a base date minus Cal1 days (yyyyMMdd) followed by
                    ' Cal1, plus 1234567899; the 14-character prefix is what
                    ' GetMasterSettingsDetails skips.
                    If activationCode.Length > 10 Or activationCode.Contains("EL") Then
                        strDate = activationCode
                    Else
                        Dim DateTemp As Date = CDate("2017" & "-" & "01" & "-" & "01")
                        DateTemp = DateTemp.AddDays(-1 * Cal1)
                        strDate = (CLng(DateTemp.ToString("yyyyMMdd") & Cal1) + 1234567899).ToString
                        strDate = "EL" & Now.ToString("HHmm") & Now.ToString("ddMMyyyy") & strDate
                    End If

                    ' A new code is written only when it differs from the stored one, so after the
                    ' first run the time-stamped code stays fixed. Writing it also deletes
                    ' Random.dat from the base directory.
                    If activationCode <> strDate Then
                        'Write to a file
                        activationCode = strDate
                        Dim tw As StreamWriter = File.CreateText(AppDomain.CurrentDomain.BaseDirectory() & "/" & encrpitedActivationCode & ".lic")
                        tw.WriteLine(strDate)
                        tw.Close()
                        Try
                            Dim strfilename As String = AppDomain.CurrentDomain.BaseDirectory() & "\Random.dat"
                            If (File.Exists(strfilename)) Then
                                File.Delete(strfilename)
                            End If
                        Catch ex As Exception

                        End Try

                    End If

                End If
            Catch ex As Exception
            End Try
        End If
        Return activationCode
    End Function
    ''' <summary>
    ''' This function is used to Extend the Expirydate 
    ''' </summary>

    Public Shared Function ExtendExpiryDate(ByVal Key As String) As Boolean

        ' Key must parse as an Integer and have at least six digits. The first digit must be 3 and
        ' the last 7, the days to add are digit1 + digit5*10, and the checksum is digit2 +
        ' digit3*10 + digit4*100.
        Dim ExpirtDateExtend As Integer
        Dim sum As Integer
        Dim iNumber As Integer

        Try
            iNumber = CInt(Key)
        Catch ex As Exception
            Return False
        End Try
        Dim _isValid As Boolean = False
        Dim _MasterSettings As New MasterSettings
        If Key.Substring(0, 1) = 3 And Key.Substring(Key.Length - 1, 1) = 7 Then
            ExpirtDateExtend = CInt(Key.Substring(1, 1)) + CInt(Key.Substring(5, 1)) * 10
            sum = CInt(Key.Substring(2, 1)) + CInt(Key.Substring(3, 1)) * 10 + CInt(Key.Substring(4, 1)) * 100
            Dim objError As New ErrorObj
            ' Loading the settings with UpdateLicense set both regenerates the activation code if
            ' needed and saves the current license record before the extension is applied.
            GetMasterSettingsDetails(_MasterSettings, objError, True)
            Dim total As Integer = 0
            If Trim(_MasterSettings.ActivationCode) <> "0" Then
                For k = 0 To _MasterSettings.ActivationCode.Length - 1
                    ' Each character of the activation code is converted to Integer implicitly and
                    ' summed.
                    Dim c As Integer = _MasterSettings.ActivationCode.Substring(k, 1)
                    total += c

                Next
            End If
            ' Mod binds more loosely than * in VB, so this is (total*22) Mod 222. The result lies
            ' between 0 and 221, so only keys whose three checksum digits form a value in that
            ' range can match.
            total = total * 22 Mod 222
            If total = sum Then
                _isValid = True
            Else
                _isValid = False
            End If
        Else
            _isValid = False
        End If

        If _isValid = True Then

            ' Here the whole activation code is parsed as a Long before the offset is subtracted.
            ' The first 8 digits of the difference are read as yyyyMMdd, and ExpirtDateExtend days
            ' are added to that date, not to the current expiry.
            Dim DateTemp As Long = CLng(_MasterSettings.ActivationCode) - 1234567899
            Dim strDate = DateTemp.ToString.Substring(0, 8)
            Dim ConvertedDate As Date = CDate(strDate.Substring(0, 4) & "-" & strDate.Substring(4, 2) & "-" & strDate.Substring(6, 2))
            _MasterSettings.ExpiryDate = DateAdd(DateInterval.Day, ExpirtDateExtend, ConvertedDate).ToString("yyyy-MM-dd")
            SaveLicenseKey(_MasterSettings)
        End If
        Return _isValid

    End Function

    ''' <summary>
    ''' This function is used to Check whether the Applicaiton is Cloud Applicaiton or Not 
    ''' </summary>
    Public Shared Function IsCloudApplication(ByRef IseSSLCloud As Boolean, ByRef ClientDBName As String)

        Dim CloudServerAddress As String

        Dim strUrl As String = ""
        Dim Url As String = ""

        Try
            ' When there is no request context or no referrer the exception is swallowed and Url
            ' stays "". The GoTo only jumps to the label that follows anyway.
            If System.Web.HttpContext.Current.Request.UrlReferrer.AbsoluteUri IsNot Nothing Then
                Url = System.Web.HttpContext.Current.Request.UrlReferrer.AbsoluteUri
                GoTo Process
            End If
        Catch ex As Exception
        End Try

Process:
        strUrl = Url

        ' The dash placeholder keeps a missing CloudServerAddress setting from matching ordinary
        ' URLs, since ToLower on a missing setting throws and leaves the placeholder in place.
        CloudServerAddress = "---------------------"
        Try
            CloudServerAddress = WebConfigurationManager.AppSettings("CloudServerAddress").ToLower()
        Catch ex As Exception
        End Try
        If strUrl.ToLower.Contains(CloudServerAddress) Then
            Try
                Dim StrServerAddress As String = ""
                StrServerAddress = CloudServerAddress
                ' The client database name is the part before the first "_" in the path segment
                ' after the server address. A referrer that continues after the address with
                ' "/client1_app/page.aspx" splits into "", "client1_app" and "page.aspx", giving
                ' "client1".
                Dim StartPoint As Integer = strUrl.IndexOf(StrServerAddress)
                Dim strGETDB As String = ""
                If StartPoint <> -1 Then
                    strGETDB = strUrl.Substring(StartPoint + StrServerAddress.Length)
                End If
                Dim strSplit() As String = strGETDB.Split("/")
                Dim strSplit1() As String = strSplit(1).ToString.Split("_")

                ClientDBName = strSplit1(0).ToString
                IseSSLCloud = True
            Catch ex As Exception
            End Try
        End If

        ' The return value is always True; callers rely only on the two ByRef outputs, which stay
        ' unchanged when no match is found or parsing fails.
        Return True
    End Function

    ''' <summary>
    ''' This function is used to Validate the License, ActivationCode, Employee, Device, IsCloudLicense, WebLicense, Bio-Metric Looks 
    ''' </summary>
    Public Shared Function ValidateLicense(ByVal varLicense As String, ActivationCode As String, ByRef varEmployee As Integer, ByRef varDevice As Integer, ByRef CloudLicense As Boolean, Optional ByRef WebLicense As Boolean = False, Optional ByRef BIOLicense As Boolean = False) As Boolean
        ' CloudLicense is reset first, so it is True only when the cloud branch finds a matching
        ' user row.
        CloudLicense = False
        Dim torraNiaCloud As Boolean = False
        Dim ClientDBname As String = ""
        Dim IsWebApp As Boolean = False
        If System.Web.HttpRuntime.AppDomainAppId <> Nothing Then
            IsWebApp = True
        End If
        If IsWebApp Then
            IsCloudApplication(torraNiaCloud, ClientDBname)

        End If
        Dim RetrningV As Boolean = False
        If torraNiaCloud = False Then

            ' The activation code must equal the one GetLicenseKey recorded from this machine's
            ' file, so a record copied from another machine fails here before its key is examined.
            If ActivationCode = strActivationCodeFromFile Then


                Dim checksub As Integer
                Dim sum As Integer
                Dim check As Integer = 0
                If ActivationCode = "0" Then
                    Return False
                End If
                ' The license is split on "-"; more than six groups is rejected. Each group
                ' examined must be exactly four digits. With fewer than six groups, the
                ' out-of-range index is swallowed and checking continues.
                Dim strLicense() As String = varLicense.Split("-")
                Dim key3 As Integer
                If strLicense.Length <= 6 Then
                    check = 0
                    Try
                        While check < 6
                            If strLicense(check).Length = 4 Then
                                Try
                                    key3 = CInt(strLicense(check))
                                Catch ex As Exception
                                    Return RetrningV
                                End Try
                            Else
                                Return RetrningV
                            End If
                            check += 1
                        End While
                    Catch ex As Exception
                    End Try
                Else
                    Return RetrningV
                End If

                ' sum adds each digit plus one. checksub is not reset inside this loop, so a
                ' non-digit character repeats the previous value: "EL12" gives 1+1+2+3 = 7.
                sum = 0
                checksub = 0
                'generate total for ActivationCode
                If Trim(ActivationCode) <> "0" Then
                    check = 0
                    While check < ActivationCode.Length
                        Try
                            checksub = CInt(ActivationCode.Substring(check, 1))
                        Catch ex As Exception
                        End Try
                        sum = sum + checksub + 1
                        check = check + 1
                    End While
                End If

                Dim key2 As String = ""

                ' The three characters of key2 must appear at license positions 5, 16 and 11,
                ' tying the license to this activation code.
                key2 = PrefixZero(sum, 3)

                If varLicense.Substring(5, 1) = key2.Substring(0, 1) And varLicense.Substring(11, 1) = key2.Substring(2, 1) And varLicense.Substring(16, 1) = key2.Substring(1, 1) Then
                    ' The three characters of DBTypeCode must appear in reverse order at positions
                    ' 0, 7 and 17, so a license is valid only for one database type.
                    If varLicense.Substring(0, 1) = DBTypeCode.Substring(2, 1) And varLicense.Substring(7, 1) = DBTypeCode.Substring(1, 1) And varLicense.Substring(17, 1) = DBTypeCode.Substring(0, 1) Then

                        RetrningV = True
                    Else
                        RetrningV = False
                    End If
                Else
                    RetrningV = False
                End If


                check = 0
                Dim Key4 As Integer
                ' Key4 sums the digits among the first 19 characters, with dashes counting as
                ' zero. The fifth group must equal (Key4*999) Mod 9999; for Key4 = 50 that is
                ' 49950 - 4*9999 = 9954.
                While check < 19
                    checksub = 0

                    Try
                        checksub = CInt(varLicense.Substring(check, 1))
                    Catch ex As Exception
                    End Try
                    Key4 += checksub
                    check = check + 1
                End While

                If (Key4 * 999 Mod 9999) <> CInt(Mid(varLicense, 21, 4)) Then
                    RetrningV = False
                End If

                If RetrningV = True Then
                    ' Employee and device limits are read from scattered positions only when the
                    ' checks pass: digits at 18, 3 and 13 form a three-digit number times 100
                    ' ("002" gives 200), and digits at 12, 2 and 6 give the device count.
                    varEmployee = CInt(varLicense.Substring(18, 1) & varLicense.Substring(3, 1) & varLicense.Substring(13, 1)) * 100
                    varDevice = CInt(varLicense.Substring(12, 1) & varLicense.Substring(2, 1) & varLicense.Substring(6, 1))
                End If

                ' Activation codes that match these literal patterns get both limits multiplied by
                ' ten, before the caps below are applied.
                If ActivationCode.Contains("246579846") Or ActivationCode.Contains("246579735") Or ActivationCode = "2465793863" Or ActivationCode = "2465790863" Or ActivationCode = "3246579086" Or ActivationCode = "32465790863" Or ActivationCode = "3245640586" Or ActivationCode = "3245690986" Or ActivationCode = "3245688824" Or ActivationCode.Contains("246579") Or ActivationCode.Contains("246579735") Or ActivationCode.Contains("246590315") Then
                    varEmployee = varEmployee * 10
                    varDevice = varDevice * 10
                End If


                Try
                    ' The sixth group is compared against two different checksums of Key4; a match
                    ' on (Key4*888) Mod 8888 sets WebLicense and one on (Key4*777) Mod 7777 sets
                    ' BIOLicense. A missing sixth group only skips these flags.
                    If (Key4 * 888 Mod 8888) = CInt(Mid(varLicense, 26, 4)) Then
                        WebLicense = True
                    End If
                Catch ex As Exception

                End Try


                Try
                    If (Key4 * 777 Mod 7777) = CInt(Mid(varLicense, 26, 4)) Then
                        BIOLicense = True
                    End If
                Catch ex As Exception

                End Try

                ' Limits at or above these thresholds, for example 999 hundred employees or 990
                ' devices, are replaced by the larger fixed values.
                If varEmployee >= 99900 Then
                    varEmployee = 1000000
                End If

                If varDevice >= 990 Then
                    varDevice = 10000
                End If

            Else
                ' A mismatched activation code returns at once and leaves varEmployee and
                ' varDevice as the caller passed them.
                RetrningV = False
                Return RetrningV
            End If
        Else
            CloudExpiry = ""
            ' The cloud path ignores the license string entirely. Validity and limits come from
            ' the torraNiaCloudUsers row for the client database name, in the torraNia_Masters
            ' database, reached with the credentials from GetcloudSettings.
            Dim strQuery As String = " Select * from  torraNiaCloudUsers where DBName='" & Replace(ClientDBname, "'", "''") & "'"
            Dim dsCl As New DataSet
            Dim strConn As String = ""
            Dim provider As String = "sqloledb"
            Dim integrated = "SQL Server Authentication"
            Dim cServerName As String = ""

            Dim cPassword As String = ""
            Dim cUsername As String = ""
            GetcloudSettings(cServerName, cUsername, cPassword)

            strConn = "Provider=" & provider & ";Server=" & cServerName & ";database=torraNia_Masters;uid=" & cUsername & ";password=" & cPassword

            GetClientCloudValidationDetails(strQuery, dsCl, strConn)
            Try
                ' When no row is found, or the result has no table, the outcome is False, and
                ' CloudExpiry stays "".
                If dsCl.Tables(0).Rows.Count > 0 Then
                    RetrningV = True
                    CloudLicense = True
                    varDevice = dsCl.Tables(0).Rows(0)("NoOfDevices").ToString
                    varEmployee = dsCl.Tables(0).Rows(0)("NoOfUsers").ToString
                    CloudExpiry = dsCl.Tables(0).Rows(0)("ExpiryDate").ToString
                End If
            Catch ex As Exception
            End Try
        End If
        Return RetrningV
    End Function

    ''' <summary>
    ''' This function is used to Update The last accessed date in torraniaCloudUsers Table for The Particular DB Name
    ''' </summary>
    Public Shared Sub UpdateLastAccessedDateForCloud()

        Dim torraNiaCloud As Boolean = False
        Dim ClientDBname As String = ""
        Dim IsWebApp As Boolean = False
        If System.Web.HttpRuntime.AppDomainAppId <> Nothing Then
            IsWebApp = True
        End If
        If IsWebApp Then
            IsCloudApplication(torraNiaCloud, ClientDBname)
        End If

        Dim RetrningV As Boolean = False
        ' Only cloud tenants are updated; for local installs the method does nothing.
        If torraNiaCloud = False Then
        Else
            Dim strQuery As String = " Select * from  torraNiaCloudUsers where DBName='" & Replace(ClientDBname, "'", "''") & "'"
            Dim dsCl As New DataSet
            Dim strConn As String = ""
            Dim provider As String = "sqloledb"
            Dim integrated = "SQL Server Authentication"
            Dim cServerName As String = ""

            Dim cPassword As String = ""
            Dim cUsername As String = ""

            GetcloudSettings(cServerName, cUsername, cPassword)

            strConn = "Provider=" & provider & ";Server=" & cServerName & ";database=torraNia_Masters;uid=" & cUsername & ";password=" & cPassword

            GetClientCloudValidationDetails(strQuery, dsCl, strConn)
            Try
                ' The timestamp is written only after confirming a user row exists for this
                ' database name, and all failures are swallowed so a page load is never
                ' interrupted.
                If dsCl.Tables(0).Rows.Count > 0 Then
                    Try
                        strQuery = " Update  torraNiaCloudUsers set LastAccessedDate='" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "' where   DBName='" & Replace(ClientDBname, "'", "''") & "'"
                        UpdateCloudApplicationAccessedDate(strQuery, strConn)
                    Catch ex As Exception
                    End Try
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    Public Shared Sub LoadCompanyDetails(ByRef SupportingCompanyName As String, ByRef Address1 As String, ByRef Address2 As String, ByRef CompanyContactNo As String, ByRef Website As String)

        ' Defaults are set first so that a failure leaves readable values; Address2 and
        ' CompanyContactNo have no default and keep what the caller passed.
        Website = "http://www.support.example"
        SupportingCompanyName = "Example Support Services"
        Address1 = "Example City"
        Try
            setupDB()
            Dim Provider As String
            Dim ProviderResult As String = "sqloledb"
            ' GetSQLProviderType may replace the default provider name. Server databases, this SQL
            ' provider or Oracle, keep the details in columns C1 to C5 of MasterSettings, and any
            ' other database keeps them in support.txt.
            GetSQLProviderType(ProviderResult)
            Provider = ProviderResult
            If objOLEConnection.Provider = Provider Or objOLEConnection.Provider = "OraOLEDB.Oracle" Then
                Dim cmd As New OleDbCommand()
                cmd.CommandText = "select C1,C2,C3,C4,C5 from MasterSettings"
                Dim dt As New DataTable
                MyTableFill(cmd, dt)
                If dt.Rows.Count > 0 Then
                    SupportingCompanyName = dt.Rows(0)("C1")
                    Address1 = dt.Rows(0)("C2")
                    Address2 = dt.Rows(0)("C3")
                    CompanyContactNo = dt.Rows(0)("C4")
                    Website = dt.Rows(0)("C5")
                End If
            Else
                ' The file must hold the five values one per line in this order. ReadLine returns
                ' Nothing past the end of the file, so a short file leaves the later outputs as
                ' Nothing, and any exception is swallowed.
                Using SR As StreamReader = File.OpenText(AppDomain.CurrentDomain.BaseDirectory & "\support.txt")
                    SR.BaseStream.Seek(0, SeekOrigin.Begin)
                    SupportingCompanyName = SR.ReadLine()
                    Address1 = SR.ReadLine()
                    Address2 = SR.ReadLine()
                    CompanyContactNo = SR.ReadLine()
                    Website = SR.ReadLine()
                    SR.Close()
                End Using
            End If
        Catch ex As Exception

        End Try

    End Sub
    Public Shared Sub SaveCompanyDetails(SupportingCompanyName As String, Address1 As String, Address2 As String, CompanyContactNo As String, Website As String)
        Try
            setupDB()
            Dim Provider As String
            Dim ProviderResult As String = "sqloledb"
            GetSQLProviderType(ProviderResult)
            Provider = ProviderResult
            ' Same provider test as LoadCompanyDetails, so details are saved where they will later
            ' be read back.
            If objOLEConnection.Provider = Provider Or objOLEConnection.Provider = "OraOLEDB.Oracle" Then
                Dim cmd As New OleDbCommand()
                ' The UPDATE ... FROM form updates every MasterSettings row; each value is written
                ' with its quotes doubled.
                cmd.CommandText = "Update MasterSettings set C1='" & Replace(SupportingCompanyName, "'", "''") & "',C2='" & Replace(Address1, "'", "''") & "',C3='" & Replace(Address2, "'", "''") & "',C4='" & Replace(CompanyContactNo, "'", "''") & "',C5='" & Replace(Website, "'", "''") & "' from MasterSettings"
                MyExecuteNonQuery(cmd)
            Else
                Dim FilePath As String = AppDomain.CurrentDomain.BaseDirectory & "\Support.txt"
                ' FileMode.Create truncates the file, so the seek to the end is at position zero
                ' and the file is rewritten with the five lines in the order LoadCompanyDetails
                ' reads them; errors are swallowed without reporting.
                Dim fs As New FileStream(FilePath, FileMode.Create, FileAccess.Write)
                Dim sw As New StreamWriter(fs)
                sw.BaseStream.Seek(0, SeekOrigin.End)
                sw.WriteLine(SupportingCompanyName)
                sw.WriteLine(Address1)
                sw.WriteLine(Address2)
                sw.WriteLine(CompanyContactNo)
                sw.WriteLine(Website)
                sw.Close()
                fs.Close()
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' This Function is used to Get the Operating System Serial Number
    ''' </summary>
    Public Shared Function GetOSSerialNumber() As String
        ' Returns the first non-empty SerialNumber from the WMI Win32_OperatingSystem query. If
        ' none is found or WMI fails, it falls back to the registry.
        Dim tmpStr As String = ""
        Dim soft As Microsoft.Win32.RegistryKey
        Try
            Dim strGroup As String = "Select SerialNumber from  Win32_operatingSystem "
            Dim objSearcher As New ManagementObjectSearcher(strGroup)
            Dim obj As Object
            Dim objCollection As ManagementObjectCollection
            objCollection = objSearcher.Get()
            For Each obj In objCollection
                Dim objItem As ManagementObject
                objItem = obj
                tmpStr = DirectCast(objItem("SerialNumber"), String)
                If tmpStr <> "" Then
                    Return tmpStr
                End If
            Next obj
        Catch ex As Exception
            tmpStr = ""
        End Try

        ' The registry view matches the OS bitness, so a 32-bit process on 64-bit Windows still
        ' reads the 64-bit key.
        If Environment.Is64BitOperatingSystem = True Then
            soft = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
        Else
            soft = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
        End If


        Dim soft1 As Microsoft.Win32.RegistryKey
        soft1 = soft.OpenSubKey("Software\Microsoft\Windows NT\CurrentVersion")
        ' A missing key or value throws here without a local handler; GetActivationCode catches
        ' that and falls back to a network adapter address.
        tmpStr = soft1.GetValue("ProductId").ToString
        Return tmpStr
    End Function


End Class
End Namespace
