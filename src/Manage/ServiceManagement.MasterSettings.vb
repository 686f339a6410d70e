' Loads the single MasterSettings row through OleDb into a MasterSettings object and then adds the
' licensing state on top of it. GetMasterSettingsDetails first calls GetLicenseKey, which calls
' GetActivationCode and, as a side effect, stores the machine's activation code in the shared
' MasterSettingsManagement.strActivationCodeFromFile that is read right afterwards. The activation
' code comes from the OS serial number, or else from the first network adapter with a physical
' address, and is looked up in a .lic file in the application base directory. The decrypted
' license text is split into semicolon fields and checked against the live database host name
' before MasterSettingsManagement.ValidateLicense runs. Most licensing failures are swallowed and
' replaced by fixed defaults, while query or conversion failures are reported through objError.
Imports System.Object
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Utilities
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Management
Imports System.Web

Namespace Manage
    Partial Public Class ServiceManagement
        ''' <summary>
        ''' Shared across every caller in the process. GetLicenseKey sets
        ''' MasterSettingsManagement.strActivationCodeFromFile, the code ValidateLicense compares.
        ''' </summary>
        Public Shared strActivationCodeFromFile As String
        ''' <summary>
        ''' Copied into each settings object's CloudExpiryDate by GetMasterSettingsDetails; being
        ''' Shared, it holds whatever value was last assigned anywhere in the process.
        ''' </summary>
        Public Shared CloudExpiry As String
        ''' <summary>
        ''' Fills objMasterSettings only from the first row returned. If the table is empty,
        ''' objMasterSettings is left as passed in and objError.Message stays empty. objError must
        ''' be non-null on entry because its Message is cleared first, and any exception not caught
        ''' by an inner Try replaces it with a new ErrorObj.
        ''' </summary>
        Public Shared Sub GetMasterSettingsDetails(ByRef objMasterSettings As Data.Admin.MasterSettings, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj, ByVal sSource As String, ByVal sPreviousPage As String, Optional ByVal UpdateLicense As Boolean = True)
            objError.Message = ""
            Dim Licencs, ActivationCode, Expdate, iKey As String
            Dim iVal As Long
            Dim cnDBConnection As OleDbConnection = Nothing
            Try
                Call setupDB1(cnDBConnection, sSource, sPreviousPage)
                cnDBConnection.Open()
                Dim cmDBCommand As New OleDbCommand
                cmDBCommand.CommandText = "select * from MasterSettings"
                cmDBCommand.CommandType = CommandType.Text
                cmDBCommand.Connection = cnDBConnection
                ' The query goes through RefineQueryForWeb with the open connection before it
                ' executes, so the provider-specific rewrite applies.
                cmDBCommand.CommandText = RefineQueryForWeb(cmDBCommand.CommandText, cnDBConnection)
                Dim drDBReader As OleDbDataReader
                drDBReader = cmDBCommand.ExecuteReader()
                If drDBReader.Read = True Then
                    objMasterSettings = New Data.Admin.MasterSettings
                    objMasterSettings.DatabaseType = cnDBConnection.Provider
                    ' These columns are converted implicitly from the reader's object values, so a
                    ' NULL in any of them throws and aborts the whole load into objError.
                    objMasterSettings.IsAlphaNumericEmployeeCode = drDBReader("IsAlphaNumericEmployeeCode")
                    objMasterSettings.IsAutoClearLogs = drDBReader("IsAutoClearLogs")
                    objMasterSettings.IsEmpCodeAndEmpCodeInDeviceIsSame = drDBReader("IsDeviceCodeSame")
                    objMasterSettings.IsFixedShift = drDBReader("IsFixedShift")
                    objMasterSettings.shiftBeginTime = drDBReader("ShiftBeginTime")
                    objMasterSettings.shiftEndTime = drDBReader("ShiftEndTime")
                    objMasterSettings.ExtraHourShiftExpires = CInt(drDBReader("ExtraHourShiftExpires"))
                    objMasterSettings.AttendanceYearStartDate = drDBReader("AttendanceYearStartDate")
                    objMasterSettings.AttendanceYearStartMonth = drDBReader("AttendanceYearStartMonth")
                    objMasterSettings.PunchBeginDuration = CInt(drDBReader("PunchBeginDuration"))
                    objMasterSettings.MemoAbsentSubject = drDBReader("MemoAbsentSubject")
                    objMasterSettings.MemoLateEarlySubject = drDBReader("MemoLateEarlySubject")
                    objMasterSettings.MemoSignature = drDBReader("MemoSignature")
                    objMasterSettings.MemoMissedPunchSubject = drDBReader("MemoMissedPunchSubject")
                    objMasterSettings.MemoHalfDayForLateEarlySubject = drDBReader("MemoHalfDayForLateEarlySubject")
                    objMasterSettings.MemoAbsentText = drDBReader("MemoAbsentText")
                    objMasterSettings.MemoLateEarlyText = drDBReader("MemoLateEarlyText")
                    objMasterSettings.MemoMissedPunchText = drDBReader("MemoMissedPunchText")
                    objMasterSettings.MemoHalfDayForLateEarlyText = drDBReader("MemoHalfDayForLateEarlyText")
                    objMasterSettings.IsAllowOTUpdateToDepartmentHead = drDBReader("IsOTVisibleInESS")

                    ' Must run before ActivationCodeFromFile is read, because GetLicenseKey is
                    ' what refreshes MasterSettingsManagement.strActivationCodeFromFile. Any
                    ' failure leaves an empty key, so the licensing steps below fall back to their
                    ' defaults.
                    Try
                        objMasterSettings.LiecenecKey = GetLicenseKey()
                    Catch ex As Exception
                        objMasterSettings.LiecenecKey = ""
                    End Try
                    objMasterSettings.ActivationCodeFromFile = MasterSettingsManagement.strActivationCodeFromFile
                    objMasterSettings.MinDiffBetweenTwoPunch = CInt(drDBReader("MinDiffBetweenTwoPunch"))
                    objMasterSettings.Version = drDBReader("Version")
                    objMasterSettings.IsAutoBackUp = CInt(drDBReader("IsAutoBackUp"))
                    objMasterSettings.BackUpdays = drDBReader("BackUpdays")
                    objMasterSettings.AutoBackuppath = drDBReader("AutoBackuppath")
                    objMasterSettings.IsAutoShift = CInt(drDBReader("IsAutoShift"))
                    objMasterSettings.EmployeePhotoPath = drDBReader("EmployeePhotoPath")
                    objMasterSettings.VisitorPhotoPath = drDBReader("VisitorPhotoPath")
                    objMasterSettings.VisitorFingerPrintPath = drDBReader("VisitorFingerPrintPath")
                    ' A missing or unconvertible C15 column yields an empty string instead of
                    ' failing the load.
                    Try
                        objMasterSettings.IsServiceOrWebApplication = drDBReader("C15")
                    Catch ex As Exception
                        objMasterSettings.IsServiceOrWebApplication = ""
                    End Try

                    ' A NULL or unparsable backup date becomes the 1900-01-01 sentinel.
                    Try
                        objMasterSettings.LastBackUpDate = CDate(drDBReader("LastBackUpDate"))
                    Catch ex As Exception
                        objMasterSettings.LastBackUpDate = CDate("1900-01-01")
                    End Try

                    ' Defaults that stay in force when there is no license, when decryption fails,
                    ' or when the license text has too few fields: not valid, expiring today, a
                    ' web check every 15 days, 200 employees and 5 devices.
                    objMasterSettings.ActivationCode = ""
                    objMasterSettings.License = ""
                    objMasterSettings.ServerName = ""
                    objMasterSettings.LastWebCheckDate = "1900-01-01"
                    objMasterSettings.WebURL = "http://www.license-service.example/WebService.asmx"
                    objMasterSettings.ExpiryDate = Now.ToString("yyyy-MM-dd")
                    objMasterSettings.WebCheckDays = "15"
                    objMasterSettings.IsValidLicense = False
                    objMasterSettings.LEmployees = 200
                    objMasterSettings.LDevices = 5
                    objMasterSettings.LicenseStatus = "Not Blocked"
                    Dim strSerName As String
                    strSerName = ""
                    ' For DBTypeCode "789" or "123", strSerName is the database host's machine
                    ' name and auto backup is forced off. For any other code, strSerName stays "",
                    ' so a license with a non-empty ServerName is treated as issued for another
                    ' host.
                    If DBTypeCode = "789" Or DBTypeCode = "123" Then
                        strSerName = ServiceManagement.GetServerName(sSource, sPreviousPage)
                        objMasterSettings.IsAutoBackUp = False
                        If DBTypeCode = "789" Then
                            objMasterSettings.DBType = "MS SQL Server"
                        Else
                            objMasterSettings.DBType = "Oracle"
                        End If
                    End If
                    ' If decryption throws, Licencs stays Nothing, and VB's string comparison
                    ' treats Nothing as "", so the parsing block is skipped.
                    Try
                        Licencs = Encryption64.Decrypt(objMasterSettings.LiecenecKey, "LICENSE_DECRYPTION_KEY")
                    Catch ex As Exception
                    End Try
                    Dim splitedActivationArray As Array
                    If Licencs <> "" Then
                        Try
                            ' Field order is
                            ' ActivationCode;License;ServerName;LastWebCheckDate;WebURL;ExpiryDate;WebCheckDays;LicenseStatus.
                            ' If there are fewer than eight fields, the index error is caught, the
                            ' fields already assigned are kept and the rest keep their defaults.
                            splitedActivationArray = Licencs.Split(";")
                            objMasterSettings.ActivationCode = splitedActivationArray(0)
                            objMasterSettings.License = splitedActivationArray(1)
                            objMasterSettings.ServerName = splitedActivationArray(2)
                            objMasterSettings.LastWebCheckDate = splitedActivationArray(3)
                            objMasterSettings.WebURL = splitedActivationArray(4)
                            objMasterSettings.ExpiryDate = splitedActivationArray(5)
                            objMasterSettings.WebCheckDays = splitedActivationArray(6)
                            ' A license bound to a different host loses its activation code, so
                            ' the fallback below recomputes it for this machine. For example, a
                            ' license naming "SRV1" while GetServerName returns "Default" after a
                            ' failure leaves ActivationCode "" and ServerName "Default".
                            If strSerName <> objMasterSettings.ServerName Then
                                objMasterSettings.ActivationCode = ""
                                objMasterSettings.ServerName = strSerName
                            End If
                            objMasterSettings.LicenseStatus = splitedActivationArray(7)
                        Catch ex As Exception
                        End Try
                    End If

                    ' Falls back to the activation code from this machine's .lic file; "0" means
                    ' none was found, and then ExpiryDate keeps its earlier value.
                    If objMasterSettings.ActivationCode = "" Then
                        objMasterSettings.ActivationCode = ServiceManagement.GetActivationCode
                        If objMasterSettings.ActivationCode <> "0" Then
                            ' Takes the characters from position 14 on, parses them as a Long and
                            ' subtracts 1234567899. The first eight digits d1..d8 of the result
                            ' become the date d1d2d3d4-d5d6-d7d8, and ExpiryDate is set seven days
                            ' after it. A code of 14 characters or fewer, a non-numeric tail or a
                            ' result under eight digits throws into objError.
                            ActivationCode = objMasterSettings.ActivationCode.Substring(14, objMasterSettings.ActivationCode.Length - 14)
                            iVal = CLng(ActivationCode) - 1234567899
                            iKey = iVal.ToString
                            iKey = iKey.Substring(0, 8)
                            Expdate = iKey.Substring(0, 4) & "-" & iKey.Substring(4, 2) & "-" & iKey.Substring(6, 2)
                            Dim ExpireDate As Date
                            ExpireDate = CDate(Expdate)
                            objMasterSettings.ExpiryDate = DateAdd(DateInterval.Day, 7, ExpireDate).ToString("yyyy-MM-dd")
                        End If
                    End If

                    Dim val As Boolean = False
                    ' ValidateLicense receives the license, the activation code and the limits;
                    ' val is read back afterwards as the cloud flag.
                    objMasterSettings.IsValidLicense = MasterSettingsManagement.ValidateLicense(objMasterSettings.License, objMasterSettings.ActivationCode, objMasterSettings.LEmployees, objMasterSettings.LDevices, val, False, False)
                    objMasterSettings.IsCloud = val
                    objMasterSettings.CloudExpiryDate = CloudExpiry
                    ' A Blocked status is applied after validation so it overrides it, resetting
                    ' the limits to the 200-employee and 5-device defaults.
                    If objMasterSettings.LicenseStatus = "Blocked" Then
                        objMasterSettings.IsValidLicense = False
                        objMasterSettings.LDevices = 5
                        objMasterSettings.LEmployees = 200
                    End If
                End If
                drDBReader.Close()
                cmDBCommand.Dispose()
            Catch ex As Exception
                objError = New Data.Common.ErrorObj
                objError.Message = ex.Message
            Finally
                ' Runs on every path, closing the connection if it is still open and then
                ' disposing it.
                If cnDBConnection.State <> ConnectionState.Closed Then
                    cnDBConnection.Close()
                End If
                cnDBConnection.Dispose()
                cnDBConnection = Nothing
            End Try
        End Sub
        ''' <summary>
        ''' Runs the same MasterSettings query but fills only DatabaseType and
        ''' IsAlphaNumericEmployeeCode, with no licensing work. Its empty-table and error behaviour
        ''' matches GetMasterSettingsDetails.
        ''' </summary>
        Public Shared Sub GetMasterSettingsDetails1(ByRef objMasterSettings As Data.Admin.MasterSettings, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj, ByVal sSource As String, ByVal sPreviousPage As String, Optional ByVal UpdateLicense As Boolean = True)
            objError.Message = ""
            Dim cnDBConnection As OleDbConnection = Nothing
            Try
                Call setupDB1(cnDBConnection, sSource, sPreviousPage)
                cnDBConnection.Open()
                Dim cmDBCommand As New OleDbCommand
                cmDBCommand.CommandText = "select * from MasterSettings"
                cmDBCommand.CommandType = CommandType.Text
                cmDBCommand.Connection = cnDBConnection
                cmDBCommand.CommandText = RefineQueryForWeb(cmDBCommand.CommandText, cnDBConnection)
                Dim drDBReader As OleDbDataReader
                drDBReader = cmDBCommand.ExecuteReader()
                If drDBReader.Read = True Then
                    objMasterSettings = New Data.Admin.MasterSettings
                    objMasterSettings.DatabaseType = cnDBConnection.Provider
                    objMasterSettings.IsAlphaNumericEmployeeCode = drDBReader("IsAlphaNumericEmployeeCode")
                End If
                drDBReader.Close()
                cmDBCommand.Dispose()
            Catch ex As Exception
                objError = New Data.Common.ErrorObj
                objError.Message = ex.Message
            Finally
                If cnDBConnection.State <> ConnectionState.Closed Then
                    cnDBConnection.Close()
                End If
                cnDBConnection.Dispose()
                cnDBConnection = Nothing
            End Try
        End Sub
        ''' <summary>
        ''' Returns the database host's machine name: SQL Server's serverproperty('MachineName') for
        ''' DBTypeCode "789", or Oracle's UTL_INADDR.GET_HOST_NAME for "123". For other codes it
        ''' runs the MasterSettings query and reads a ServerName column. It returns "" when no row
        ''' comes back and "Default" on any exception.
        ''' </summary>
        Public Shared Function GetServerName(ByVal sSource As String, ByVal sPreviousPage As String) As String
            Dim cnDBConnection As OleDbConnection = Nothing
            Try
                Call setupDB1(cnDBConnection, sSource, sPreviousPage)
                cnDBConnection.Open()
                Dim cmDBCommand As New OleDbCommand
                cmDBCommand.CommandText = "select * from MasterSettings"
                cmDBCommand.CommandType = CommandType.Text
                cmDBCommand.Connection = cnDBConnection
                Dim serverName As String
                serverName = ""
                If DBTypeCode = "789" Then
                    cmDBCommand.CommandText = "select serverproperty('MachineName')  as ServerName"
                ElseIf DBTypeCode = "123" Then
                    cmDBCommand.CommandText = "SELECT UTL_INADDR.GET_HOST_NAME as ServerName from dual"
                End If

                cmDBCommand.CommandText = RefineQueryForWeb(cmDBCommand.CommandText, cnDBConnection)
                Dim drDBReader As OleDbDataReader
                drDBReader = cmDBCommand.ExecuteReader()
                If drDBReader.Read = True Then
                    serverName = drDBReader("ServerName")
                End If
                drDBReader.Close()
                Return serverName
            Catch ex As Exception
                Return "Default"
            Finally
                If cnDBConnection.State <> ConnectionState.Closed Then
                    cnDBConnection.Close()
                End If
                cnDBConnection.Dispose()
                cnDBConnection = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Returns the first line of the .lic file named after the encrypted activation code, or ""
        ''' if there is no code or no such file. Inside a web app domain (AppDomainAppId set), a
        ''' cloud configuration returns "" at once and leaves strActivationCodeFromFile unchanged
        ''' from any earlier call.
        ''' </summary>
        Public Shared Function GetLicenseKey() As String
            Dim isCloudFromConfig As Boolean = False
            Dim CloudExpiryDate As String = ""
            Dim isWeb As Boolean = False
            If HttpRuntime.AppDomainAppId <> Nothing Then isWeb = True
            If isWeb Then MasterSettingsManagement.IsCloudApplication(isCloudFromConfig, CloudExpiryDate)
            Dim licensekey As String = ""
            If Not isCloudFromConfig Then
                MasterSettingsManagement.strActivationCodeFromFile = ServiceManagement.GetActivationCode()
                If MasterSettingsManagement.strActivationCodeFromFile <> "0" Then
                    Dim strEncryptedASCode As String = EncryptPassword.getEncryptedPassword(MasterSettingsManagement.strActivationCodeFromFile)
                    ' The file is looked up as base directory + "/" + encrypted name + ".lic".
                    If System.IO.File.Exists(AppDomain.CurrentDomain.BaseDirectory + "/" + strEncryptedASCode + ".lic") Then
                        Dim AllLines As System.IO.StreamReader = System.IO.File.OpenText(AppDomain.CurrentDomain.BaseDirectory + "/" + strEncryptedASCode + ".lic")
                        licensekey = AllLines.ReadLine
                        AllLines.Close()
                    End If
                End If
            End If
            Return licensekey
        End Function
        ''' <summary>
        ''' Derives a machine ID from the OS serial number, or else from the first adapter in
        ''' GetAllNetworkInterfaces order whose physical address is non-empty. It then returns the
        ''' first line of the .lic file named after the encrypted ID. The result is "0" in cloud
        ''' mode, when no ID is found or when no file exists.
        ''' </summary>
        Public Shared Function GetActivationCode() As String
            Dim strActivationCode As String = "0"
            Dim isCloudFromConfig As Boolean = False
            Dim CloudExpiryDate As String = ""
            Dim isWeb As Boolean = False
            If HttpRuntime.AppDomainAppId <> Nothing Then isWeb = True
            If isWeb Then MasterSettingsManagement.IsCloudApplication(isCloudFromConfig, CloudExpiryDate)
            If Not isCloudFromConfig Then
                Dim strID As String = ""
                Try
                    strID = Manage.MasterSettingsManagement.GetOSSerialNumber
                Catch ex As Exception
                    strID = ""
                End Try
                If Trim(strID) = "" Then
                    Try
                        Dim nics As System.Net.NetworkInformation.NetworkInterface() = _
                            System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
                        For Each netiface As System.Net.NetworkInformation.NetworkInterface In nics
                            strID = netiface.GetPhysicalAddress().ToString()
                            If strID <> "" Then Exit For
                        Next
                    Catch ex As Exception

                    End Try
                End If
                Try
                    If Trim(strID) <> "" Then
                        strActivationCode = "0"
                        Dim iVal As Integer = 0
                        Dim iSum As Integer = 0

                        Dim i As Integer
                        ' Adds up the decimal digits of the ID and skips other characters through
                        ' the caught conversion error; for example, "00A1B2" gives 3.
                        For i = 0 To strID.Length - 1
                            Try
                                iVal = CInt(strID.Substring(i, 1))
                                iSum = iSum + iVal
                            Catch ex As Exception

                            End Try
                        Next

                        Dim strEncryptedMacNum As String = EncryptPassword.getEncryptedPassword(strID)
                        If System.IO.File.Exists(AppDomain.CurrentDomain.BaseDirectory + "/" + strEncryptedMacNum + ".lic") Then
                            Dim AllLines As System.IO.StreamReader = System.IO.File.OpenText(AppDomain.CurrentDomain.BaseDirectory + "/" + strEncryptedMacNum + ".lic")
                            ' An empty file makes ReadLine return Nothing. The length check below
                            ' then throws, and the swallowed exception leaves Nothing as the
                            ' result.
                            strActivationCode = AllLines.ReadLine
                            AllLines.Close()
                        End If
                        ' A line is kept if it is longer than 10 characters or contains "EL", so
                        ' "EL12" survives while "123456789" becomes "0".
                        If Not (strActivationCode.Length > 10 Or strActivationCode.Contains("EL") = True) Then
                            strActivationCode = "0"
                        End If
                    End If
                Catch ex As Exception

                End Try
            End If
            Return strActivationCode
        End Function
    End Class
End Namespace
