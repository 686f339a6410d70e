' Database settings.
Public Class SettingsTests
    ''' <summary>
    ''' Defaults first, then refused SQL Server and Oracle saves, an Oracle round trip and a return
    ''' to Access settings.
    ''' </summary>
    <Fact>
    Public Sub SavesAndReadsDatabaseSettings()
        Dim strFile As String = NewDatabase()
        Dim strProvider As String = "", strServer As String = "", strDataSource As String = "", strAuthentication As String = ""
        Dim blnPassword As Boolean, strUser As String = "", strPassword As String = "", strPort As String = "", strService As String = ""
        Dim objError As New ErrorObj
        ' The output arguments are filled ByRef; a new database reports Access, its own file as
        ' data source and no password.
        SettingsManagement.GetDBSettings(strProvider, strServer, strDataSource, strAuthentication, blnPassword, strUser, strPassword, strPort, strService, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal("MS Access", strProvider)
        Assert.Equal(strFile, strDataSource)
        Assert.False(blnPassword)

        SettingsManagement.SaveSqlDBSettings("MS SQL Server", "", "db", "SQL Server Authentication", "sa", "pw", objError)
        ' An empty server name is refused with this message.
        Assert.Equal("Please enter server name", objError.Message)
        ' The refused save changed nothing: the provider is still Access.
        SettingsManagement.GetDBSettings(strProvider, strServer, strDataSource, strAuthentication, blnPassword, strUser, strPassword, strPort, strService, New ErrorObj)
        Assert.Equal("MS Access", strProvider)

        ' A fresh ErrorObj, so the next assertion sees only the next call's message.
        objError = New ErrorObj
        SettingsManagement.SaveOracleDBSettings("Oracle", "127.0.0.1", "scott", "", "1521", "XE", objError)
        Assert.Equal("Please enter  Database Password", objError.Message)
        objError = New ErrorObj
        ' With complete settings, every value comes back as given.
        SettingsManagement.SaveOracleDBSettings("Oracle", "127.0.0.1", "scott", "tiger", "1521", "XE", objError)
        SettingsManagement.GetDBSettings(strProvider, strServer, strDataSource, strAuthentication, blnPassword, strUser, strPassword, strPort, strService, objError)
        Assert.Equal({"Oracle", "127.0.0.1", "scott", "tiger", "1521", "XE"}, {strProvider, strServer, strUser, strPassword, strPort, strService})
        ' The password is not kept as plain text in the settings file.
        Assert.DoesNotContain("tiger", File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, DatabaseConnection.DBSettingsFileName)))
        ' Restores Access settings pointing at this test's database file.
        SettingsManagement.SaveDBSettings("MS Access", strFile, "False", "", objError)
        Assert.Equal("", objError.Message)
    End Sub

    ''' <summary>
    ''' Flags saved as strings come back as booleans, with user and password intact.
    ''' </summary>
    <Fact>
    Public Sub SavesAndReadsSchedulerLogin()
        ' A fresh install has no settings file yet: the save makes it.
        File.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SchedularLoginSettings.txt"))
        SettingsManagement.SaveSchedularLoginSettings("True", "False", "admin", "secret")
        Dim blnAutoLogin As Boolean, blnRemember As Boolean, strUser As String = "", strPassword As String = ""
        SettingsManagement.getSchedularLoginSettings(blnAutoLogin, blnRemember, strUser, strPassword)
        Assert.True(blnAutoLogin)
        Assert.False(blnRemember)
        Assert.Equal("admin", strUser)
        Assert.Equal("secret", strPassword)
        ' The password is not stored as plain text.
        Assert.DoesNotContain("secret", File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SchedularLoginSettings.txt")))
    End Sub
End Class
