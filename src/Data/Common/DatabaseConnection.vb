Imports System.Data.OleDb
Imports System.IO
Imports eTimeTrackLiteLibrary.Utilities

Namespace Data.Common
    ''' <summary>
    ''' Base class of the managers. setupDB opens the shared connection from the saved DB settings;
    ''' UnloadDB releases it (an MS Access connection is kept open unless forced closed).
    ''' </summary>
    Partial Public Class DatabaseConnection
        Inherits Utilities.CommonFunctions
        ''' <summary>
        ''' Shared connection used by every command run without a connection of its own; setupDB
        ''' creates and opens it, UnloadDB closes it and sets it back to Nothing.
        ''' </summary>
        Public Shared objOLEConnection As OleDbConnection
        Public Shared objOleDBCommand As OleDbCommand
        ''' <summary>
        ''' GetConnectionString sets this per database type: "789" for MS SQL Server, "123" for
        ''' Oracle, "319" for any other type; UnloadDB keeps the shared connection open only while
        ''' it is "319".
        ''' </summary>
        Public Shared DBTypeCode As String = "319"
        ''' <summary>
        ''' Guards creating, opening and closing the shared connection in setupDB and UnloadDB.
        ''' </summary>
        Private Shared objConnectionLock As New Object

        ''' <summary>
        ''' Stored in the application's base directory; WriteDBSettings writes it and ReadDBSettings
        ''' reads it.
        ''' </summary>
        Public Const DBSettingsFileName As String = "DBSettings.txt"
        ''' <summary>
        ''' Passed to Encryption64 for the password line; Encrypt in the Save methods and Decrypt in
        ''' ReadDBSettings must use the same key.
        ''' </summary>
        Private Const DBSettingsKey As String = "DB_SETTINGS_KEY"

        ''' <summary>Builds the connection string from the saved settings and sets DBTypeCode.</summary>
        Public Shared Function GetConnectionString(ByVal sSource As String, ByVal sPreviousPage As String) As String
            Dim DbType As String = "", DbServerName As String = "", DbName As String = "", DbIntegratedSecurity As String = ""
            Dim BlnDbPasswordAvailable As Boolean, DbUserName As String = "", DbPassword As String = ""
            Dim DbPort As String = "", DbServiceName As String = "", DbProvider As String = ""
            Dim DbConnectionString As String = ""
            ' Fills the ByRef locals from the saved settings; sSource and sPreviousPage are only
            ' passed through.
            CommonFunctions.GetDBSettings(DbType, DbServerName, DbName, DbIntegratedSecurity, BlnDbPasswordAvailable, DbUserName, DbPassword, DbPort, DbServiceName, sSource, sPreviousPage)
            ' Any DbType other than the two names, including an empty one, takes the Access
            ' branch.
            Select Case DbType
                Case "MS SQL Server"
                    DBTypeCode = "789"
                    DbProvider = "sqloledb"
                    CommonFunctions.GetSQLProviderType(DbProvider)
                    ' Only the exact text "Windows Authentication" gives integrated security; any
                    ' other value logs in with uid and password.
                    If DbIntegratedSecurity <> "Windows Authentication" Then
                        DbConnectionString = "Provider=" & DbProvider & ";Server=" & DbServerName & ";database=" & DbName & ";uid=" & DbUserName & ";password=" & DbPassword
                    Else
                        DbConnectionString = "Provider=" & DbProvider & ";Server=" & DbServerName & ";database=" & DbName & ";Integrated Security  = true;Integrated Security  = sspi "
                    End If
                Case "Oracle"
                    DBTypeCode = "123"
                    ' With server "host1", port "1600" and service "svc" this gives
                    ' "(DESCRIPTION=(ADDRESS_LIST=(ADDRESS=(PROTOCOL=TCP)(HOST=host1)(PORT=1600)))(CONNECT_DATA=(SERVICE_NAME=svc)))".
                    Dim strOracleConn As String = "(DESCRIPTION=(ADDRESS_LIST=(ADDRESS=(PROTOCOL=TCP)(HOST=" & DbServerName & ")(PORT=" & DbPort & ")))(CONNECT_DATA=(SERVICE_NAME=" & DbServiceName & ")))"
                    DbConnectionString = "Provider=OraOLEDB.Oracle;User ID= " & DbUserName & ";password= " & DbPassword & ";Data Source= " & strOracleConn
                Case Else
                    DBTypeCode = "319"
                    ' The Jet 4.0 provider is available only to 32-bit processes, so a 64-bit
                    ' process uses ACE.
                    If Environment.Is64BitProcess Then
                        DbProvider = "Microsoft.ACE.OLEDB.12.0"
                    Else
                        DbProvider = "Microsoft.Jet.OLEDB.4.0"
                    End If
                    ' An empty data source falls back to eTimeTrackLite1.mdb in the application's
                    ' directory.
                    If DbName = "" Then DbName = My.Application.Info.DirectoryPath & "\" & "eTimeTrackLite1.mdb"
                    DbConnectionString = "Provider=" & DbProvider & ";Data Source=" & DbName
                    If BlnDbPasswordAvailable Then DbConnectionString = DbConnectionString & ";Jet OLEDB:Database password=" & DbPassword
            End Select
            Return DbConnectionString
        End Function

        Public Shared Sub setupDB()
            SyncLock objConnectionLock
                ' The connection is built once, so it keeps the connection string of that moment;
                ' new settings apply only after UnloadDB has set it back to Nothing.
                If objOLEConnection Is Nothing Then
                    objOLEConnection = New OleDbConnection(GetConnectionString("", ""))
                End If
                ' Also reopens a shared connection that has been closed since it was made.
                If objOLEConnection.State <> ConnectionState.Open Then objOLEConnection.Open()
            End SyncLock
        End Sub

        ''' <summary>Gives the caller a connection of its own, not yet opened.</summary>
        Public Shared Sub setupDB(ByRef objConnection As OleDbConnection)
            ' The caller owns this connection and must open, close and dispose it.
            objConnection = New OleDbConnection(GetConnectionString("", ""))
        End Sub

        Public Shared Sub setupDB1(ByRef objConnection As OleDbConnection)
            setupDB(objConnection)
        End Sub

        Public Shared Sub setupDB1(ByRef objConnection As OleDbConnection, ByVal sSource As String, ByVal sPreviousPage As String)
            objConnection = New OleDbConnection(GetConnectionString(sSource, sPreviousPage))
        End Sub

        Public Shared Sub UnloadDB(Optional ByVal ForceClose As Boolean = False)
            SyncLock objConnectionLock
                If objOLEConnection Is Nothing Then Exit Sub
                ' An Access connection stays open across calls unless ForceClose is set; for the
                ' other types it is closed on every call and rebuilt by the next setupDB.
                If ForceClose OrElse DBTypeCode <> "319" Then
                    objOLEConnection.Close()
                    objOLEConnection.Dispose()
                    objOLEConnection = Nothing
                End If
            End SyncLock
        End Sub

        ''' <summary>Drops the shared connection so the next setupDB reads the new settings.</summary>
        Public Shared Sub UnloadDBOnDBChange(ByVal ForceClose As Boolean)
            UnloadDB(ForceClose)
        End Sub

        ''' <summary>
        ''' objConnection is ByVal, so switching it to the shared connection affects only this call,
        ''' and a connection opened here is never closed here.
        ''' </summary>
        Private Shared Sub PrepareCommand(ByVal objCommand As OleDbCommand, ByVal objConnection As OleDbConnection)
            If objConnection Is Nothing Then
                setupDB()
                objConnection = objOLEConnection
            End If
            If objConnection.State <> ConnectionState.Open Then objConnection.Open()
            objCommand.Connection = objConnection
            ' Done after the connection is chosen, since RefineQueryForWeb receives that
            ' connection along with the command text.
            objCommand.CommandText = RefineQueryForWeb(objCommand.CommandText, objConnection)
        End Sub

        Public Shared Sub MyExecuteNonQuery(ByVal objCommand As OleDbCommand, Optional ByVal objConnection As OleDbConnection = Nothing)
            PrepareCommand(objCommand, objConnection)
            objCommand.ExecuteNonQuery()
        End Sub

        Public Shared Sub MyTableFill(ByVal objCommand As OleDbCommand, ByRef objDataTable As DataTable, Optional ByVal objConnection As OleDbConnection = Nothing)
            PrepareCommand(objCommand, objConnection)
            ' Fill adds rows to whatever the table already holds; a new table is made only when
            ' the caller passes Nothing.
            If objDataTable Is Nothing Then objDataTable = New DataTable
            Dim objAdapter As New OleDbDataAdapter(objCommand)
            objAdapter.Fill(objDataTable)
        End Sub

        Public Shared Sub MyFill(ByVal objCommand As OleDbCommand, ByRef objDataSet As DataSet, Optional ByVal objConnection As OleDbConnection = Nothing)
            PrepareCommand(objCommand, objConnection)
            ' Fill puts the rows into the DataSet's first table, which is why callers read
            ' Tables(0).
            If objDataSet Is Nothing Then objDataSet = New DataSet
            Dim objAdapter As New OleDbDataAdapter(objCommand)
            objAdapter.Fill(objDataSet)
        End Sub

        ''' <summary>Fills from another database through the connection the caller made.</summary>
        Public Shared Sub MyFillOtherDB(ByVal objCommand As OleDbCommand, ByRef objDataSet As DataSet, ByVal objConnection As OleDbConnection)
            ' Neither the shared connection nor RefineQueryForWeb is involved; the command runs as
            ' written on the caller's connection.
            If objConnection.State <> ConnectionState.Open Then objConnection.Open()
            objCommand.Connection = objConnection
            If objDataSet Is Nothing Then objDataSet = New DataSet
            Dim objAdapter As New OleDbDataAdapter(objCommand)
            objAdapter.Fill(objDataSet)
        End Sub

        ''' <summary>Runs a count query; IsExist tells whether it counted any row.</summary>
        Public Shared Sub MyExecuteScalar(ByVal objCommand As OleDbCommand, ByRef IsExist As Boolean)
            PrepareCommand(objCommand, Nothing)
            Dim objResult As Object = objCommand.ExecuteScalar()
            ' Nothing or DBNull gives False; a count of 0 gives False and 3 gives True.
            IsExist = Not (objResult Is Nothing OrElse IsDBNull(objResult)) AndAlso CLng(objResult) > 0
        End Sub

        ''' <summary>
        ''' Runs the day's punch count for the SMS alert. The count includes the punch just stored,
        ''' so the day already had attendance only when more than one punch is counted.
        ''' </summary>
        Public Shared Sub MyExecuteScalarSMS(ByVal objCommand As OleDbCommand, ByRef IsExist As Boolean)
            PrepareCommand(objCommand, Nothing)
            Dim objResult As Object = objCommand.ExecuteScalar()
            ' A count of 1, the punch just stored, gives False; 2 gives True.
            IsExist = Not (objResult Is Nothing OrElse IsDBNull(objResult)) AndAlso CLng(objResult) > 1
        End Sub

        ''' <summary>Oracle only: stores a face template, whose text is bound as a large object.</summary>
        Public Shared Sub MyExecuteOracleQuery(ByVal EmployeeId As Integer, ByVal BioType As String, ByVal BioVer As String, ByVal BioId As String, ByVal BioData As String)
            ' OleDb binds ? placeholders by position and ignores the names, so the parameters must
            ' be added in the column order.
            Dim objCommand As New OleDbCommand("insert into EmployeesBio(EmployeeId,BioType,BioVersion,BioId,Bio) values(?,?,?,?,?)")
            objCommand.Parameters.AddWithValue("@EmployeeId", EmployeeId)
            objCommand.Parameters.AddWithValue("@BioType", BioType)
            objCommand.Parameters.AddWithValue("@BioVersion", BioVer)
            objCommand.Parameters.AddWithValue("@BioId", BioId)
            ' Added with an explicit LongVarWChar type rather than through AddWithValue, so the
            ' template text is bound as long text.
            objCommand.Parameters.Add("@Bio", OleDbType.LongVarWChar).Value = BioData
            MyExecuteNonQuery(objCommand)
        End Sub

        ''' <summary>Oracle only: queues a device command whose content is bound as a large object.</summary>
        Public Shared Sub MyExecuteOracleDeviceCommandQuery(ByVal SerialNumber As String, ByVal objDeviceCommand As Data.Master.DeviceCommand, ByVal CreationDate As String, ByVal ExecutionDate As String)
            ' Status is fixed as 'Pending' in the SQL, leaving six ? placeholders for the six
            ' parameters below, in that order.
            Dim objCommand As New OleDbCommand("insert into DeviceCommands(Title,DeviceCommand,SerialNumber,Status,Type,CreationDate,ExecutionDate) values(?,?,?,'Pending',?,?,?)")
            objCommand.Parameters.AddWithValue("@Title", objDeviceCommand.Title)
            objCommand.Parameters.Add("@DeviceCommand", OleDbType.LongVarWChar).Value = objDeviceCommand.DeviceCommand
            objCommand.Parameters.AddWithValue("@SerialNumber", SerialNumber)
            objCommand.Parameters.AddWithValue("@Type", objDeviceCommand.Type)
            objCommand.Parameters.AddWithValue("@CreationDate", CreationDate)
            objCommand.Parameters.AddWithValue("@ExecutionDate", ExecutionDate)
            MyExecuteNonQuery(objCommand)
        End Sub

        Private Shared Sub WriteDBSettings(ByVal ParamArray Lines() As String)
            ' Overwrites the whole file on every save.
            File.WriteAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, DBSettingsFileName), Lines)
        End Sub

        ''' <summary>
        ''' The settings file holds, a line each: provider, server, data source, authentication,
        ''' password protected, user, encrypted password, port, service.
        ''' </summary>
        Public Shared Sub SaveDBSettings(ByVal Provider As String, ByVal DataSource As String, ByVal IsPasswordProtected As String, ByVal password As String)
            ' Server, authentication, user, port and service are written as empty lines, keeping
            ' the nine-line layout.
            WriteDBSettings(Provider, "", DataSource, "", IsPasswordProtected, "", Encryption64.Encrypt(password, DBSettingsKey), "", "")
        End Sub

        ''' <summary>
        ''' The password-protected line is always written as "False" for SQL Server.
        ''' </summary>
        Public Shared Sub SaveSqlDBSettings(ByVal Provider As String, ByVal Server As String, ByVal Database As String, ByVal Authentication As String, ByVal User As String, ByVal password As String)
            WriteDBSettings(Provider, Server, Database, Authentication, "False", User, Encryption64.Encrypt(password, DBSettingsKey), "", "")
        End Sub

        Public Shared Sub SaveOracleDBSettings(ByVal Provider As String, ByVal Server As String, ByVal UserName As String, ByVal Password As String, ByVal Port As String, ByVal Service As String)
            WriteDBSettings(Provider, Server, "", "", "False", UserName, Encryption64.Encrypt(Password, DBSettingsKey), Port, Service)
        End Sub

        Friend Shared Function ReadDBSettings() As String()
            Dim strFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, DBSettingsFileName)
            Dim strLines As New List(Of String)
            If File.Exists(strFile) Then strLines.AddRange(File.ReadAllLines(strFile))
            ' Pads to nine lines so callers can index 0 to 8 even when the file is missing or
            ' short; a missing file gives nine empty strings.
            While strLines.Count < 9
                strLines.Add("")
            End While
            strLines(6) = If(strLines(6) = "", "", Encryption64.Decrypt(strLines(6), DBSettingsKey))
            Return strLines.ToArray()
        End Function
    End Class
End Namespace
