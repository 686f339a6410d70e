Imports eTimeTrackLiteLibrary.Data.Admin

' Master settings and the licence (which stays refused without a key).
Public Class MasterSettingsTests
    ''' <summary>
    ''' Reads the master settings into a new object and fails the test at once if the read reported
    ''' an error, so callers always get a checked result.
    ''' </summary>
    Private Shared Function ReadSettings() As MasterSettings
        Dim objSettings As New MasterSettings
        Dim objError As New ErrorObj
        MasterSettingsManagement.GetMasterSettingsDetails(objSettings, objError)
        Assert.Equal("", objError.Message)
        Return objSettings
    End Function

    ''' <summary>
    ''' A new database reads with the licence refused and with limits of 200 employees and 5
    ''' devices. Changed settings are then written and read back through the library reader and
    ''' through both service readers.
    ''' </summary>
    <Fact>
    Public Sub ReadsDefaultsWithTheLicenceRefusedAndStoresNewSettings()
        NewDatabase()
        Dim objSettings As MasterSettings = ReadSettings()
        Assert.StartsWith("eTimeTrackLite ", objSettings.Version)
        Assert.False(objSettings.IsValidLicense)
        Assert.Equal(200, objSettings.LEmployees)
        Assert.Equal(5, objSettings.LDevices)
        Assert.Equal("Administrator", objSettings.MemoSignature)

        objSettings.PunchBeginDuration = "30"
        objSettings.MinDiffBetweenTwoPunch = 3
        objSettings.AttendanceYearStartMonth = "4"
        objSettings.AttendanceYearStartDate = "1"
        objSettings.IsAutoBackUp = True
        objSettings.BackUpdays = 7
        ' The path holds an apostrophe, so the write and the read must cope with a single quote
        ' inside a stored string.
        objSettings.AutoBackuppath = "/backups/o'neil"
        objSettings.IsEmpCodeAndEmpCodeInDeviceIsSame = True
        Dim objError As New ErrorObj
        MasterSettingsManagement.UpdateMasterDetails(objSettings, objError)
        Assert.Equal("", objError.Message)

        Dim objRead As MasterSettings = ReadSettings()
        Assert.Equal("30", objRead.PunchBeginDuration)
        Assert.Equal(3, objRead.MinDiffBetweenTwoPunch)
        Assert.Equal("4", objRead.AttendanceYearStartMonth)
        Assert.True(objRead.IsAutoBackUp)
        Assert.Equal(7, objRead.BackUpdays)
        Assert.Equal("/backups/o'neil", objRead.AutoBackuppath)
        Assert.True(objRead.IsEmpCodeAndEmpCodeInDeviceIsSame)
        Assert.False(objRead.IsValidLicense)

        ' The service's reader sees the same settings and the same refused licence.
        Dim objService As New MasterSettings
        ' The shared field is seeded with a different value first, so the check below shows that
        ' the service reader overwrote it with the code it read.
        MasterSettingsManagement.strActivationCodeFromFile = "stale"
        ServiceManagement.GetMasterSettingsDetails(objService, objError, "", "")
        Assert.Equal("", objError.Message)
        ' Its licence check compares the activation code that this path read.
        Assert.Equal(ServiceManagement.GetActivationCode(), MasterSettingsManagement.strActivationCodeFromFile)
        Assert.Equal(3, objService.MinDiffBetweenTwoPunch)
        Assert.False(objService.IsValidLicense)
        Assert.Equal(200, objService.LEmployees)
        Assert.Equal(5, objService.LDevices)
        Dim objService1 As New MasterSettings
        ' The flag is set to True before the call. The second service reader must set it to False
        ' on this database, which shows the value is read rather than kept from the caller.
        objService1.IsAlphaNumericEmployeeCode = True
        ServiceManagement.GetMasterSettingsDetails1(objService1, objError, "", "")
        Assert.Equal("", objError.Message)
        Assert.False(objService1.IsAlphaNumericEmployeeCode)
    End Sub

    <Fact>
    Public Sub StoresPathsMemoAutoClearLogsBackupDateAndCompanyDetails()
        NewDatabase()
        Dim objError As New ErrorObj
        ' The first read of a new database returns the 1900-01-01 placeholder for the last backup
        ' date.
        Assert.Equal(#1/1/1900#, ReadSettings().LastBackUpDate)
        MasterSettingsManagement.UpdateEmployeePhotoPath("/data/photos", objError)
        MasterSettingsManagement.UpdateVisitorPhotoPath("/data/visitors", objError)
        MasterSettingsManagement.UpdateVisitorFingerPrintPath("/data/prints", objError)
        Dim objMemo As MasterSettings = ReadSettings()
        objMemo.MemoAbsentSubject = "Absent"
        ' The signature holds an apostrophe, to check that a quote survives the memo update.
        objMemo.MemoSignature = "HR's desk"
        MasterSettingsManagement.UpdateMemoDetails(objMemo, objError)
        MasterSettingsManagement.UpdateAutoClearLogs(True, objError)
        Assert.Equal("", objError.Message)

        Dim objRead As MasterSettings = ReadSettings()
        Assert.Equal("/data/photos", objRead.EmployeePhotoPath)
        Assert.Equal("/data/visitors", objRead.VisitorPhotoPath)
        Assert.Equal("/data/prints", objRead.VisitorFingerPrintPath)
        Assert.Equal("Absent", objRead.MemoAbsentSubject)
        Assert.Equal("HR's desk", objRead.MemoSignature)
        ' The missed-punch text was left alone, so it must come back exactly as it was read.
        ' Updating the memo must not clear the memo fields that were not changed.
        Assert.Equal(objMemo.MemoMissedPunchText, objRead.MemoMissedPunchText)
        Assert.True(objRead.IsAutoClearLogs)
        ' The first read of a database without a backup date stored today's.
        Assert.Equal(Today, objRead.LastBackUpDate)
        Dim blnAutoClear As Boolean = False
        ' The auto-clear flag is also read back through its own getter, which fills the ByRef
        ' Boolean.
        MasterSettingsManagement.GetLastSavedStateOfCheckboxAutoClearLogs(blnAutoClear, objError)
        Assert.True(blnAutoClear)

        ' The five company values must come back through LoadCompanyDetails' ByRef parameters in
        ' the same order they were saved.
        MasterSettingsManagement.SaveCompanyDetails("Acme Support", "1 Main Street", "Springfield", "555-0100", "www.acme.example")
        Dim strName As String = "", strAddress1 As String = "", strAddress2 As String = "", strContact As String = "", strWebsite As String = ""
        MasterSettingsManagement.LoadCompanyDetails(strName, strAddress1, strAddress2, strContact, strWebsite)
        Assert.Equal({"Acme Support", "1 Main Street", "Springfield", "555-0100", "www.acme.example"}, {strName, strAddress1, strAddress2, strContact, strWebsite})
    End Sub

    ''' <summary>
    ''' A refused update must leave the stored settings unchanged. This is shown by also changing
    ''' the minimum punch gap and checking that the old value is still stored.
    ''' </summary>
    <Fact>
    Public Sub RefusesBadSettingsAndNumericCodesOverAlphanumericEmployees()
        NewDatabase()
        Dim objSettings As MasterSettings = ReadSettings()
        Dim intMinDiff As Integer = objSettings.MinDiffBetweenTwoPunch
        ' Month 13 is out of range. The minimum-gap change made alongside it exposes any partial
        ' write.
        objSettings.AttendanceYearStartMonth = "13"
        objSettings.MinDiffBetweenTwoPunch = intMinDiff + 1
        Dim objError As New ErrorObj
        MasterSettingsManagement.UpdateMasterDetails(objSettings, objError)
        Assert.Equal("Please Enter Valid Attendance Year Start Time.", objError.Message)
        Assert.Equal(intMinDiff, ReadSettings().MinDiffBetweenTwoPunch)

        objSettings = ReadSettings()
        objSettings.IsFixedShift = True
        objSettings.shiftBeginTime = "09:00"
        ' Equal begin and end times are refused too, so the end must be strictly later than the
        ' begin.
        objSettings.shiftEndTime = "09:00"
        Assert.Equal("Shift End Time should be greater than shift begin time.", MasterSettingsManagement.ValidateMasterDetails(objSettings))

        ' Once an employee code containing a letter is stored, an otherwise valid update is
        ' refused with the alphanumeric message, and the minimum gap stays as it was.
        Execute("INSERT INTO Employees (EmployeeCode, RecordStatus) VALUES ('A17', 1)")
        objSettings = ReadSettings()
        objSettings.MinDiffBetweenTwoPunch = intMinDiff + 1
        MasterSettingsManagement.UpdateMasterDetails(objSettings, objError)
        Assert.StartsWith("Some Employees in database is already Alpha Numeric", objError.Message)
        Assert.Equal(intMinDiff, ReadSettings().MinDiffBetweenTwoPunch)
    End Sub

    ''' <summary>
    ''' A made-up key is stored and read back as given, but the licence stays invalid and the limits
    ''' stay at 200 employees and 5 devices.
    ''' </summary>
    <Fact>
    Public Sub AMadeUpLicenceKeyLeavesTheLicenceRefused()
        NewDatabase()
        Dim objSettings As MasterSettings = ReadSettings()
        objSettings.License = "1234-5678-9012-3456-7890-1234"
        MasterSettingsManagement.SaveLicenseKey(objSettings)

        Dim objRead As New MasterSettings
        Dim objError As New ErrorObj
        MasterSettingsManagement.GetMasterSettingsDetails(objRead, objError, False)
        Assert.Equal("", objError.Message)
        Assert.Equal("1234-5678-9012-3456-7890-1234", objRead.License)
        Assert.False(objRead.IsValidLicense)
        Assert.Equal(200, objRead.LEmployees)
        Assert.Equal(5, objRead.LDevices)
        Dim blnCloud As Boolean = True
        ' ValidateLicense returns False for the key and also sets the ByRef cloud flag to False,
        ' although the flag went in as True.
        Assert.False(MasterSettingsManagement.ValidateLicense(objRead.License, objRead.ActivationCode, 0, 0, blnCloud))
        Assert.False(blnCloud)

        ' Put the file-stored licence back to none for the other tests.
        objRead.License = ""
        MasterSettingsManagement.SaveLicenseKey(objRead)
    End Sub
End Class
