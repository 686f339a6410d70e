Imports System.Web
Imports System.Web.Services
Imports System.IO
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.dataview
Imports System.Data.SqlClient
Imports eTimeTrackLiteLibrary.Utilities

Namespace Manage
    Public Class WebAPIServiceManagement
        Public Shared objOleDBCommand As New OleDbCommand
        ''' <summary>
        ''' Shared lock that lets only one thread run setupDB at a time, so two requests cannot
        ''' interleave their writes to DBTypeCode.
        ''' </summary>
        Public Shared objLock As New Object
        Public Shared objSMSDetails As New eTimeTrackLiteLibrary.Data.Master.SMSDetails
        ''' <summary>
        ''' Code for the database type chosen by the latest setupDB call. It is shared by all
        ''' callers, so the value from the most recent call is the one seen.
        ''' </summary>
        Public Shared DBTypeCode As String

        ''' <summary>
        ''' Reads the stored database settings for the current request URL and builds an OLE DB
        ''' connection string for the configured type. It returns a new, unopened connection through
        ''' the ByRef argument, and the caller must Open and dispose it. It needs
        ''' HttpContext.Current, so it only works inside a web request. If DbType matches none of
        ''' the three cases, the connection is built from an empty string.
        ''' </summary>
        Protected Shared Sub setupDB(ByRef objOleDbConnection As OleDbConnection)
            SyncLock objLock
                ' Retrieving database settings
                Dim DbType As String = ""
                Dim DbServerName As String = ""
                Dim DbName As String = ""
                Dim DbIntegratedSecurity As String = ""
                Dim BlnDbPasswordAvailable As Boolean
                Dim DbUserName As String = ""
                Dim DbPassword As String = ""
                Dim DbPort As String = ""
                Dim DbServiceName As String = ""
                Dim DbProvider As String = ""
                Dim SQLProviderType As String = ""
                Dim ProcessorArchitecture As String = ""
                Dim DbConnectionString As String = ""
                ' GetDBSettings fills the ByRef locals above. Everything below depends on the
                ' values it returns.
                Call CommonFunctions.GetDBSettings(DbType, DbServerName, DbName, DbIntegratedSecurity, BlnDbPasswordAvailable, DbUserName, DbPassword, DbPort, DbServiceName, "", HttpContext.Current.Request.Url.ToString)

                Select Case DbType
                    Case "MS Access"
                        DBTypeCode = "319"
                        ProcessorArchitecture = Environment.GetEnvironmentVariable("PROCESSOR_ARCHITECTURE")
                        ' IndexOf must be greater than zero, so "64" has to appear after the first
                        ' character. For example, "AMD64" gives 3 and selects ACE, while "x86"
                        ' gives -1 and selects Jet.
                        If ProcessorArchitecture.IndexOf("64") > 0 Then
                            DbProvider = "Microsoft.ACE.OLEDB.12.0"
                        Else
                            DbProvider = "Microsoft.Jet.OLEDB.4.0"
                        End If
                        ' An empty database name falls back to the default .mdb file in the
                        ' application directory.
                        If DbName = "" Then DbName = My.Application.Info.DirectoryPath & "\" & "eTimeTrackLite1.mdb"
                        ' The Jet password clause is added only when the settings say a password
                        ' exists.
                        If BlnDbPasswordAvailable Then
                            DbConnectionString = "Provider=" & DbProvider & ";Data Source=" & DbName & ";Jet OLEDB:Database password=" & DbPassword
                        Else
                            DbConnectionString = "Provider=" & DbProvider & ";Data Source=" & DbName
                        End If

                    Case "MS SQL Server"
                        DBTypeCode = "789"
                        ' Seeded with "sqloledb" and passed to GetSQLProviderType. Whatever
                        ' SQLProviderType holds afterwards becomes the provider.
                        SQLProviderType = "sqloledb"
                        CommonFunctions.GetSQLProviderType(SQLProviderType)
                        DbProvider = SQLProviderType
                        ' Any value other than exactly "Windows Authentication" uses the stored
                        ' user name and password.
                        If DbIntegratedSecurity <> "Windows Authentication" Then
                            DbConnectionString = "Provider=" & DbProvider & ";Server=" & DbServerName & ";database=" & DbName & ";uid=" & DbUserName & ";password=" & DbPassword
                        Else
                            DbConnectionString = "Provider=" & DbProvider & ";Server=" & DbServerName & ";database=" & DbName & ";Integrated Security  = true;Integrated Security  = sspi "
                        End If
                        ' Pool sizing is appended to both SQL Server variants.
                        DbConnectionString = DbConnectionString & ";Min Pool Size=" & "20" & "; Max Pool Size=1000;Incr Pool Size=10; Decr Pool Size=5;"

                    Case "Oracle"
                        DBTypeCode = "123"
                        DbProvider = "OraOLEDB.Oracle"
                        ' Builds an inline connect descriptor from the host, port and service
                        ' name.
                        Dim strOracleConn As String = "(DESCRIPTION=(ADDRESS_LIST=(ADDRESS=(PROTOCOL=TCP)(HOST=" & DbServerName & ")(PORT=" & DbPort & ")))(CONNECT_DATA=(SERVICE_NAME=" & DbServiceName & ")))"
                        DbConnectionString = "Provider=" & DbProvider & ";User ID= " & DbUserName & ";password= " & DbPassword & ";Data Source= " & strOracleConn
                End Select
                objOleDbConnection = New OleDbConnection(DbConnectionString)
            End SyncLock

        End Sub
        ''' <summary>
        ''' Looks for a Users row whose login name and password match, that has RecordStatus = 1,
        ''' and that is flagged IsWebAPI = -1. isValid becomes True only when such a row is read.
        ''' intLoginId gets its UserId, or 0 if that value cannot be converted. Because UserName is
        ''' ByRef, the caller's variable comes back with its quotes doubled. For example, O'Neil
        ''' returns as O''Neil. On any failure the message goes into objError, so objError must not
        ''' be Nothing.
        ''' </summary>
        Public Shared Sub CheckAuthorisedUser(ByRef isValid As Boolean, ByRef UserName As String, ByVal UserPassword As String, ByRef objError As Data.Common.ErrorObj, Optional ByRef intLoginId As Integer = 0)
            UserName = UserName.Replace("'", "''")
            Dim objOleDbConnection As OleDbConnection = Nothing
            ' Reset before the Try, so any exception leaves the user rejected.
            isValid = False
            Try
                Dim objCmd As OleDb.OleDbCommand
                Dim objOraDataReader As OleDbDataReader

                setupDB(objOleDbConnection)
                objOleDbConnection.Open()
                objCmd = New OleDbCommand()
                objCmd.CommandType = CommandType.Text
                objCmd.Connection = objOleDbConnection
                objCmd.CommandText = "select * from Users where LoginName= '" & UserName & "' and LoginPassword= '" & UserPassword.Replace("'", "''") & "' and RecordStatus = 1 and IsWebAPI = -1 "
                objCmd.CommandText = CommonFunctions.RefineQueryForWeb(objCmd.CommandText, objOleDbConnection)
                objOraDataReader = objCmd.ExecuteReader()
                ' Only the first matching row is used.
                If objOraDataReader.Read Then
                    Try
                        ' A UserId that cannot convert to Integer, such as DBNull, gives 0 but
                        ' still counts as a valid login.
                        intLoginId = objOraDataReader("UserId")
                    Catch ex As Exception
                        intLoginId = 0
                    End Try
                    isValid = True
                End If
                objOraDataReader.Close()
                objCmd.Dispose()
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                ' The connection may be Nothing if setupDB threw, so both cleanup steps check it
                ' first.
                If objOleDbConnection IsNot Nothing AndAlso objOleDbConnection.State <> ConnectionState.Closed Then
                    objOleDbConnection.Close()
                End If
                If objOleDbConnection IsNot Nothing Then objOleDbConnection.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Appends one line to a fixed file path, creating the file if it is absent. Using closes
        ''' the writer after each call.
        ''' </summary>
        Public Shared Sub WriteToText(ByVal str As String)
            Using writer As New StreamWriter("C:\log.txt", True)
                writer.WriteLine(str)
            End Using
        End Sub

        ''' <summary>
        ''' Reads the Status of the DeviceCommands row with the given id. If no row matches, Status
        ''' keeps the value the caller passed in. The id is embedded as a quoted literal, so 42
        ''' becomes '42'.
        ''' </summary>
        Public Shared Sub GetDeviceCommandStatus(ByVal DeviceCommandId As Integer, ByRef Status As String, ByRef objError As Data.Common.ErrorObj)
            Dim objOleDbConnection As OleDbConnection = Nothing
            Try
                Dim objCmd As OleDb.OleDbCommand
                Dim objOraDataReader As OleDbDataReader
                setupDB(objOleDbConnection)
                objOleDbConnection.Open()
                objCmd = New OleDbCommand()
                objCmd.CommandType = CommandType.Text
                objCmd.Connection = objOleDbConnection
                objCmd.CommandText = "select Status from DeviceCommands where DeviceCommandId= '" & DeviceCommandId & "'"
                objCmd.CommandText = CommonFunctions.RefineQueryForWeb(objCmd.CommandText, objOleDbConnection)
                objOraDataReader = objCmd.ExecuteReader()
                If objOraDataReader.Read Then
                    ' A DBNull status cannot be assigned to a String. It throws, and the Catch
                    ' below records the message.
                    Status = objOraDataReader(0)
                End If
                objOraDataReader.Close()
                objCmd.Dispose()
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                If objOleDbConnection IsNot Nothing AndAlso objOleDbConnection.State <> ConnectionState.Closed Then
                    objOleDbConnection.Close()
                End If
                If objOleDbConnection IsNot Nothing Then objOleDbConnection.Dispose()
            End Try
        End Sub


        ''' <summary>
        ''' Collects the attendance punches of one device, chosen by serial number, within
        ''' FromDate..ToDate. Rows come first from the main DeviceLogs table and then from each
        ''' monthly table covering the range. All rows land in varDataSet.Tables(0), keyed on
        ''' (UserId, LogDate), so a punch found in several tables is kept once. varDataSet must
        ''' already exist.
        ''' </summary>
        Public Shared Sub GetPunchLogs(ByVal SerialNumber As String, ByVal FromDate As DateTime, ByVal ToDate As DateTime, ByRef varDataSet As DataSet, ByRef objError As Data.Common.ErrorObj)

            Dim objOleDbConnection As OleDbConnection = Nothing
            Dim strPrimaryQuery As String
            ' Template query. The monthly tables reuse it by replacing every "DeviceLogs"
            ' occurrence, which includes the column qualifiers, so the join still lines up.
            strPrimaryQuery = "SELECT DeviceLogs.DownloadDate, DeviceLogs.DeviceLogId, DeviceLogs.DeviceId, DeviceLogs.UserId, " & _
                         "DeviceLogs.Logdate,DeviceLogs.Direction, DeviceLogs.AttDirection, " & _
                         "Devices.DeviceSName , Devices.DeviceType,DeviceLogs.IsApproved,Devices.SerialNumber " & _
                         "FROM DeviceLogs INNER JOIN Devices ON DeviceLogs.DeviceId = Devices.DeviceId"

            Try
                Dim objCmd As OleDbCommand
                Dim objDataAdapter As OleDbDataAdapter
                Dim cmdText As String
                Dim startDate, endDate As DateTime
                Dim DataTable As DataTable
                Dim Totmon, yr As Integer
                Dim tablename As String
                Dim i As Integer
                Dim dv As DataView
                Dim ds As DataSet
                Dim dr As DataRow

                setupDB(objOleDbConnection)
                objOleDbConnection.Open()

                ' Primary Query

                cmdText = "select * from  ( " & strPrimaryQuery & " )  a where  SerialNumber='" & SerialNumber.Replace("'", "''") & "' and  DeviceType='Attendance' and  LogDate >= #" & FromDate.ToString("yyyy-MM-dd HH:mm") & " # and LogDate <= #" & ToDate.ToString("yyyy-MM-dd HH:mm") & " #  order by UserId,Logdate "
                objCmd = New OleDbCommand()
                objCmd.Connection = objOleDbConnection
                ' Dates are written as #...# literals at minute precision before RefineQueryForWeb
                ' processes the text.
                objCmd.CommandText = CommonFunctions.RefineQueryForWeb(cmdText, objOleDbConnection)
                objCmd.CommandType = CommandType.Text
                objDataAdapter = New OleDbDataAdapter
                objDataAdapter.SelectCommand = objCmd
                objDataAdapter.Fill(varDataSet)
                objCmd.Dispose()
                objDataAdapter.Dispose()

                ' The two-column key lets GetDuplicateLogDetail use Rows.Find. If the main query
                ' returned two rows with the same UserId and LogDate, setting the key throws, and
                ' the outer Catch records it.
                varDataSet.Tables(0).PrimaryKey = New DataColumn() {varDataSet.Tables(0).Columns("UserId"), varDataSet.Tables(0).Columns("LogDate")}

                ' Get monthly tables data 
                startDate = FromDate
                'Loop till last month
                Do While CDate(CDate(startDate.Year & "-" & startDate.Month).ToString("yyyy-MM")) <= CDate(CDate(ToDate.Year & "-" & ToDate.Month).ToString("yyyy-MM"))
                    ' The loop condition compares year and month only. For example, a FromDate in
                    ' November and a ToDate in the following January give three passes, for months
                    ' 11, 12 and 1. The day part of startDate never stops the loop early.
                    cmdText = strPrimaryQuery
                    DataTable = New DataTable
                    Totmon = Convert.ToDateTime(startDate).Month
                    yr = Convert.ToDateTime(startDate).Year
                    ' The month is not zero-padded, so March of year Y gives "DeviceLogs_3_Y".
                    tablename = Totmon & "_" & yr
                    tablename = "DeviceLogs_" & tablename
                    cmdText = cmdText.Replace("DeviceLogs", tablename)
                    ' Each monthly query is still filtered by the full FromDate..ToDate range, not
                    ' by its month alone. It has no ORDER BY.
                    cmdText = "select * from  ( " & cmdText & " )  a where SerialNumber='" & SerialNumber.Replace("'", "''") & "'  and DeviceType='Attendance' and  LogDate >= #" & FromDate.ToString("yyyy-MM-dd HH:mm") & "# and LogDate <= #" & ToDate.ToString("yyyy-MM-dd HH:mm") & "# "
                    objCmd = New OleDbCommand()
                    objCmd.Connection = objOleDbConnection
                    objCmd.CommandText = CommonFunctions.RefineQueryForWeb(cmdText, objOleDbConnection)
                    objCmd.CommandType = CommandType.Text
                    objDataAdapter = New OleDbDataAdapter
                    objDataAdapter.SelectCommand = objCmd
                    ' When nothing has been collected yet, rows are filled straight into the
                    ' result and the key is set again. Exceptions are swallowed here, so a monthly
                    ' table that cannot be queried is skipped and the loop continues.
                    If varDataSet.Tables(0).Rows.Count <= 0 Then
                        Try
                            objDataAdapter.Fill(varDataSet)
                            varDataSet.Tables(0).PrimaryKey = New DataColumn() {varDataSet.Tables(0).Columns("UserId"), varDataSet.Tables(0).Columns("LogDate")}
                        Catch ex As Exception
                        End Try
                    Else
                        ' Otherwise the month is filled into a separate DataSet. Only rows whose
                        ' (UserId, LogDate) pair is not already present are imported, so a punch
                        ' stored both in the main table and a monthly table appears once.
                        Try
                            ds = New DataSet
                            objDataAdapter.Fill(ds)
                            DataTable = ds.Tables(0)
                            dv = DataTable.DefaultView
                            For i = 0 To dv.Count - 1
                                dr = GetDuplicateLogDetail(dv(i).Item("LogDate"), varDataSet.Tables(0), dv(i).Item("UserId"))
                                If dr Is Nothing Then
                                    varDataSet.Tables(0).ImportRow(dv(i).Row)
                                End If
                            Next
                        Catch ex As Exception
                        End Try
                    End If
                    objCmd.Dispose()
                    objDataAdapter.Dispose()
                    ' Moves to the next month. AddMonths clamps the day, for example from 31 to
                    ' 30, but only the month and year are used.
                    startDate = startDate.AddMonths(1)
                Loop

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                objOLEDBCommand.Dispose()
                If objOleDbConnection IsNot Nothing AndAlso objOleDbConnection.State <> ConnectionState.Closed Then
                    objOleDbConnection.Close()
                End If
                If objOleDbConnection IsNot Nothing Then objOleDbConnection.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Returns the row of dt_Logs whose key equals (UserId, LogDate), or Nothing if there is
        ''' none. The table's primary key must be exactly those two columns in that order, because
        ''' Find matches the array values by position and throws when the table has no primary key.
        ''' </summary>
        Public Shared Function GetDuplicateLogDetail(ByVal LogDate As String, ByVal dt_Logs As DataTable, ByVal UserId As String) As DataRow

            Return CType(dt_Logs.Rows.Find(New Object() {UserId, LogDate}), DataRow)
        End Function


    End Class

End Namespace
