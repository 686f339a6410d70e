' Writes one device punch record, with its attendance photo, into an external database whose table
' and column names come from a ParallelDatabaseDetails settings object, and resets C6 on one local
' device log row. UploadAttPhotoToParallelDatabase builds three things from whichever mapped
' columns are set: a column list, a matching list of "?" placeholders, and a lookup SELECT. It
' binds the same values to both an OLE DB and an ODBC command and picks a connection string by
' database type. It then hands the chosen command, the SELECT and the connection string to
' UpdateAttPhotoToParallelMySqlDatabase or UpdateAttPhotoToParallelDatabase. EscapeSelectLiteral
' quotes the employee codes placed in that SELECT text. UpdateDeviceLogC6 places one parameterised
' UPDATE between setupDB and UnloadDB.
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Transaction
Imports eTimeTrackLiteLibrary.Data.ProcessedData
Imports eTimeTrackLiteLibrary.Data.UtilityData
Imports eTimeTrackLiteLibrary.Data.PayRoll
Imports eTimeTrackLiteLibrary.Data.Administration
Imports eTimeTrackLiteLibrary.Data.Master
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports eTimeTrackLiteLibrary.Utilities
Imports System.Data
Imports eTimeTrackLiteLibrary.Data.UserManagement
Imports eTimeTrackLiteLibrary.Data.Reports
Imports eTimeTrackLiteLibrary.Data.DeviceComm
Imports System.Drawing.Drawing2D
Imports System.Security

Namespace Manage
Partial Public Class DeviceManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Reports its outcome only through ErrorMessage. Any exception raised here, including a bad
    ''' date string or an empty column list, becomes "Error Occured". Otherwise ErrorMessage takes
    ''' the Message that the called update method leaves on objErrorObj.
    ''' </summary>
    Public Shared Sub UploadAttPhotoToParallelDatabase(ByVal objDeviceLogs As eTimeTrackLiteLibrary.Data.Master.DeviceLogs, ByVal ImageByte As Byte(), ByVal oParallelDatabaseDetails As ParallelDatabaseDetails, ByRef ErrorMessage As String)
        Dim insertQuery As String = ""
        Dim ValuesInsertQuery As String = ""
        Dim selectQuery As String

        ' Cleared first, so the caller never sees text left over from an earlier call on the same
        ' variable.
        ErrorMessage = ""
        Dim objParallelDatabaseDetails As ParallelDatabaseDetails = oParallelDatabaseDetails
        Try

            Dim objErrorObj As New ErrorObj
            ' Each mapped column that is set appends "name," here and "?," to ValuesInsertQuery,
            ' so the column list and the placeholder list always have the same number of entries.
            insertQuery = "Insert Into " + objParallelDatabaseDetails.TableName + "("

            ' This SELECT returns 1 for each row that matches the record's employee code and its
            ' formatted log date and time columns; it is passed on unchanged to the update method.
            selectQuery = "Select 1 from " & objParallelDatabaseDetails.TableName
            Dim EnrollDeviceThisRecord As Boolean = False
            ' A mapping counts as unset when its name is "" or a single space, and a Nothing name
            ' compares equal to "" in VB, so it is unset too. EnrollDeviceThisRecord notes that
            ' the WHERE clause was opened on the device employee code.
            If objParallelDatabaseDetails.EmployeeCodeInDevice <> "" And objParallelDatabaseDetails.EmployeeCodeInDevice <> " " Then
                insertQuery += objParallelDatabaseDetails.EmployeeCodeInDevice + ","
                ValuesInsertQuery += "?,"
                selectQuery += " where " & objParallelDatabaseDetails.EmployeeCodeInDevice & "='" & EscapeSelectLiteral(objDeviceLogs.DeviceEmpCode, objParallelDatabaseDetails.DatabaseType) & "'"
                EnrollDeviceThisRecord = True
            End If
            If objParallelDatabaseDetails.EmployeeCode <> "" And objParallelDatabaseDetails.EmployeeCode <> " " Then
                insertQuery += objParallelDatabaseDetails.EmployeeCode + ","
                ValuesInsertQuery += "?,"
                ' When both code columns are mapped, the INSERT gets both values but the SELECT
                ' keys on the device employee code alone.
                If EnrollDeviceThisRecord = False Then
                    selectQuery += " where " & objParallelDatabaseDetails.EmployeeCode & "='" & EscapeSelectLiteral(objDeviceLogs.EmployeeCode, objParallelDatabaseDetails.DatabaseType) & "'"
                End If
            End If

            If objParallelDatabaseDetails.LogDateTime <> "" And objParallelDatabaseDetails.LogDateTime <> " " Then
                insertQuery += objParallelDatabaseDetails.LogDateTime + ","
                ValuesInsertQuery += "?,"
                ' The date and time conditions are joined with " and ", so they extend the WHERE
                ' clause opened by an employee-code column. The format string decides what is
                ' compared: a LogTimeFormat of "HH:mm" yields only hours and minutes, so any row
                ' with the same minute matches.
                selectQuery += " and " & objParallelDatabaseDetails.LogDateTime & "='" & CDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogDateTimeFormat) & "'"
            End If

            If objParallelDatabaseDetails.LogDate <> "" And objParallelDatabaseDetails.LogDate <> " " Then
                insertQuery += objParallelDatabaseDetails.LogDate + ","
                ValuesInsertQuery += "?,"
                selectQuery += " and " & objParallelDatabaseDetails.LogDate & "='" & CDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogDateFormat) & "'"
            End If

            If objParallelDatabaseDetails.LogTime <> "" And objParallelDatabaseDetails.LogTime <> " " Then
                insertQuery += objParallelDatabaseDetails.LogTime + ","
                ValuesInsertQuery += "?,"
                selectQuery += " and " & objParallelDatabaseDetails.LogTime & "='" & CDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogTimeFormat) & "'"
            End If
            ' DownloadDate, Direction, WorkCode, SerialNumb, DeviceShortName, DeviceId,
            ' VerifyMode, AttPhoto and the reserved fields go into the INSERT only. The lookup
            ' SELECT ignores them.
            If objParallelDatabaseDetails.DownloadDate <> "" And objParallelDatabaseDetails.DownloadDate <> " " Then
                insertQuery += objParallelDatabaseDetails.DownloadDate + ","
                ValuesInsertQuery += "?,"
            End If

            If objParallelDatabaseDetails.LogDateTime2 <> "" And objParallelDatabaseDetails.LogDateTime2 <> " " Then
                insertQuery += objParallelDatabaseDetails.LogDateTime2 + ","
                ValuesInsertQuery += "?,"
                selectQuery += " and " & objParallelDatabaseDetails.LogDateTime2 & "='" & CDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogDateTime2Format) & "'"
            End If
            If objParallelDatabaseDetails.LogDate2 <> "" And objParallelDatabaseDetails.LogDate2 <> " " Then
                insertQuery += objParallelDatabaseDetails.LogDate2 + ","
                ValuesInsertQuery += "?,"
                selectQuery += " and " & objParallelDatabaseDetails.LogDate2 & "='" & CDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogDate2Format) & "'"
            End If
            If objParallelDatabaseDetails.LogTime2 <> "" And objParallelDatabaseDetails.LogTime2 <> " " Then
                insertQuery += objParallelDatabaseDetails.LogTime2 + ","
                ValuesInsertQuery += "?,"
                selectQuery += " and " & objParallelDatabaseDetails.LogTime2 & "='" & CDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogTime2Format) & "'"
            End If

            If objParallelDatabaseDetails.Direction <> "" And objParallelDatabaseDetails.Direction <> " " Then
                insertQuery += objParallelDatabaseDetails.Direction + ","
                ValuesInsertQuery += "?,"
            End If
            If objParallelDatabaseDetails.WorkCode <> "" And objParallelDatabaseDetails.WorkCode <> " " Then
                insertQuery += objParallelDatabaseDetails.WorkCode + ","
                ValuesInsertQuery += "?,"
            End If
            If objParallelDatabaseDetails.SerialNumb <> "" And objParallelDatabaseDetails.SerialNumb <> " " Then
                insertQuery += objParallelDatabaseDetails.SerialNumb + ","
                ValuesInsertQuery += "?,"
            End If
            If objParallelDatabaseDetails.DeviceShortName <> "" And objParallelDatabaseDetails.DeviceShortName <> " " Then
                insertQuery += objParallelDatabaseDetails.DeviceShortName + ","
                ValuesInsertQuery += "?,"
            End If
            If objParallelDatabaseDetails.DeviceId <> "" And objParallelDatabaseDetails.DeviceId <> " " Then
                insertQuery += objParallelDatabaseDetails.DeviceId + ","
                ValuesInsertQuery += "?,"
            End If
            If objParallelDatabaseDetails.VerifyMode <> "" And objParallelDatabaseDetails.VerifyMode <> " " Then
                insertQuery += objParallelDatabaseDetails.VerifyMode + ","
                ValuesInsertQuery += "?,"
            End If
            If objParallelDatabaseDetails.AttPhoto <> "" And objParallelDatabaseDetails.AttPhoto <> " " Then
                insertQuery += objParallelDatabaseDetails.AttPhoto + ","
                ValuesInsertQuery += "?,"
            End If
            ' A reserved field is written only when both its IsReservedField flag is on and its
            ' column name is set. Its value comes from the settings object, not from the log
            ' record.
            If objParallelDatabaseDetails.IsReservedField1 <> False Then

                If objParallelDatabaseDetails.ReservedField1 <> "" And objParallelDatabaseDetails.ReservedField1 <> " " Then
                    insertQuery += objParallelDatabaseDetails.ReservedField1 + ","
                    ValuesInsertQuery += "?,"
                End If
            End If

            If objParallelDatabaseDetails.IsReservedField2 <> False Then

                If objParallelDatabaseDetails.ReservedField2 <> "" And objParallelDatabaseDetails.ReservedField2 <> " " Then
                    insertQuery += objParallelDatabaseDetails.ReservedField2 + ","
                    ValuesInsertQuery += "?,"
                End If
            End If

            ' Strips the trailing comma from both lists. For example, with only EmployeeCode
            ' "EmpCode" and AttPhoto "Photo" mapped, the text becomes "Insert Into
            ' T(EmpCode,Photo) Values(?,?) ". If no column is mapped, LastIndexOf returns -1,
            ' Remove(-1) throws ArgumentOutOfRangeException, and the Catch block reports "Error
            ' Occured".
            insertQuery = insertQuery.Remove(insertQuery.LastIndexOf(","))
            ValuesInsertQuery = ValuesInsertQuery.Remove(ValuesInsertQuery.LastIndexOf(","))
            insertQuery += ") "
            insertQuery += "Values(" & ValuesInsertQuery & ""
            insertQuery += ") "

            ' Both commands get the same text and the same parameters, but only one of them is
            ' executed; the DatabaseType test near the end decides which.
            Dim MyParallelOleDbCommand As OleDbCommand
            MyParallelOleDbCommand = Nothing
            MyParallelOleDbCommand = New OleDbCommand
            MyParallelOleDbCommand.CommandType = CommandType.Text
            MyParallelOleDbCommand.CommandText = insertQuery

            Dim MyParallelOdbcCommand As OdbcCommand
            MyParallelOdbcCommand = Nothing
            MyParallelOdbcCommand = New OdbcCommand
            MyParallelOdbcCommand.CommandType = CommandType.Text
            MyParallelOdbcCommand.CommandText = insertQuery

            ' OLE DB and ODBC bind "?" placeholders by position, not by name, so the "@" names are
            ' only labels. These blocks must test the same conditions in the same order as the
            ' column blocks above. Adding or moving a column in one place only would shift every
            ' later value into the wrong column.
            If objParallelDatabaseDetails.EmployeeCodeInDevice <> "" And objParallelDatabaseDetails.EmployeeCodeInDevice <> " " Then
                MyParallelOleDbCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.EmployeeCodeInDevice & "", objDeviceLogs.DeviceEmpCode)
                MyParallelOdbcCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.EmployeeCodeInDevice & "", objDeviceLogs.DeviceEmpCode)
            End If
            If objParallelDatabaseDetails.EmployeeCode <> "" And objParallelDatabaseDetails.EmployeeCode <> " " Then
                MyParallelOleDbCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.EmployeeCode & "", objDeviceLogs.EmployeeCode)
                MyParallelOdbcCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.EmployeeCode & "", objDeviceLogs.EmployeeCode)
            End If
            If objParallelDatabaseDetails.LogDateTime <> "" And objParallelDatabaseDetails.LogDateTime <> " " Then
                ' The bound value is the same formatted string used in the SELECT, so the inserted
                ' text and the lookup text agree. CDate parses LogDateInString with the current
                ' culture and throws InvalidCastException on text it cannot read.
                MyParallelOleDbCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.LogDateTime & "", CDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogDateTimeFormat))
                MyParallelOdbcCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.LogDateTime & "", CDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogDateTimeFormat))

            End If
            If objParallelDatabaseDetails.LogDate <> "" And objParallelDatabaseDetails.LogDate <> " " Then
                MyParallelOleDbCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.LogDate & "", CDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogDateFormat))
                MyParallelOdbcCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.LogDate & "", CDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogDateFormat))
            End If
            If objParallelDatabaseDetails.LogTime <> "" And objParallelDatabaseDetails.LogTime <> " " Then
                MyParallelOleDbCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.LogTime & "", CDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogTimeFormat))
                MyParallelOdbcCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.LogTime & "", CDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogTimeFormat))
            End If

            If objParallelDatabaseDetails.DownloadDate <> "" And objParallelDatabaseDetails.DownloadDate <> " " Then
                ' Download date is parsed from the log's own DownloadDate and formatted with
                ' DownloadDateFormat, independently of the punch time.
                MyParallelOleDbCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.DownloadDate & "", CDate(objDeviceLogs.DownloadDate).ToString(objParallelDatabaseDetails.DownloadDateFormat))
                MyParallelOdbcCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.DownloadDate & "", CDate(objDeviceLogs.DownloadDate).ToString(objParallelDatabaseDetails.DownloadDateFormat))
            End If

            If objParallelDatabaseDetails.LogDateTime2 <> "" And objParallelDatabaseDetails.LogDateTime2 <> " " Then
                MyParallelOleDbCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.LogDateTime2 & "", CDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogDateTime2Format))
                MyParallelOdbcCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.LogDateTime2 & "", CDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogDateTime2Format))
            End If
            If objParallelDatabaseDetails.LogDate2 <> "" And objParallelDatabaseDetails.LogDate2 <> " " Then
                MyParallelOleDbCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.LogDate2 & "", CDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogDate2Format))
                MyParallelOdbcCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.LogDate2 & "", CDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogDate2Format))
            End If
            If objParallelDatabaseDetails.LogTime2 <> "" And objParallelDatabaseDetails.LogTime2 <> " " Then
                MyParallelOleDbCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.LogTime2 & "", CDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogTime2Format))
                MyParallelOdbcCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.LogTime2 & "", CDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogTime2Format))
            End If

            If objParallelDatabaseDetails.Direction <> "" And objParallelDatabaseDetails.Direction <> " " Then
                Dim TmpInOutReason As String = ""
                ' Ids 0 and 1 are translated: a DeviceDirection of exactly "in" gives the
                ' configured InValue, and any other text, "out" included, gives OutValue. Every
                ' other id is written as the bare number, so id 1 with "in" binds InValue while id
                ' 3 binds 3.
                If objDeviceLogs.PunchDirectionId = 0 Or objDeviceLogs.PunchDirectionId = 1 Then
                    MyParallelOleDbCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.Direction & "", IIf(objDeviceLogs.DeviceDirection = "in", objParallelDatabaseDetails.InValue, objParallelDatabaseDetails.OutValue))
                    MyParallelOdbcCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.Direction & "", IIf(objDeviceLogs.DeviceDirection = "in", objParallelDatabaseDetails.InValue, objParallelDatabaseDetails.OutValue))
                Else
                    MyParallelOleDbCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.Direction & "", objDeviceLogs.PunchDirectionId)
                    MyParallelOdbcCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.Direction & "", objDeviceLogs.PunchDirectionId)
                End If
            End If
            If objParallelDatabaseDetails.WorkCode <> "" And objParallelDatabaseDetails.WorkCode <> " " Then
                MyParallelOleDbCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.WorkCode & "", objDeviceLogs.WorkCode)
                MyParallelOdbcCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.WorkCode & "", objDeviceLogs.WorkCode)
            End If

            If objParallelDatabaseDetails.SerialNumb <> "" And objParallelDatabaseDetails.SerialNumb <> " " Then
                MyParallelOleDbCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.SerialNumb & "", objDeviceLogs.DeviceSerialNumber)
                MyParallelOdbcCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.SerialNumb & "", objDeviceLogs.DeviceSerialNumber)
            End If

            If objParallelDatabaseDetails.DeviceShortName <> "" And objParallelDatabaseDetails.DeviceShortName <> " " Then
                MyParallelOleDbCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.DeviceShortName & "", objDeviceLogs.DeviceSName)
                MyParallelOdbcCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.DeviceShortName & "", objDeviceLogs.DeviceSName)
            End If

            If objParallelDatabaseDetails.DeviceId <> "" And objParallelDatabaseDetails.DeviceId <> " " Then
                ' DeviceId is bound as text through ToString, whatever its numeric type.
                MyParallelOleDbCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.DeviceId & "", objDeviceLogs.DeviceId.ToString)
                MyParallelOdbcCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.DeviceId & "", objDeviceLogs.DeviceId.ToString)
            End If

            If objParallelDatabaseDetails.VerifyMode <> "" And objParallelDatabaseDetails.VerifyMode <> " " Then
                MyParallelOleDbCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.VerifyMode & "", objDeviceLogs.VerifyModeName)
                MyParallelOdbcCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.VerifyMode & "", objDeviceLogs.VerifyModeName)
            End If

            If objParallelDatabaseDetails.AttPhoto <> "" And objParallelDatabaseDetails.AttPhoto <> " " Then
                ' The photo bytes are bound as given. AddWithValue infers a binary parameter type
                ' from the Byte() value.
                MyParallelOleDbCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.AttPhoto & "", ImageByte)
                MyParallelOdbcCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.AttPhoto & "", ImageByte)
            End If
            If objParallelDatabaseDetails.IsReservedField1 <> False Then
                If objParallelDatabaseDetails.ReservedField1 <> "" And objParallelDatabaseDetails.ReservedField1 <> " " Then
                    MyParallelOleDbCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.ReservedField1 & "", objParallelDatabaseDetails.ReservedField1Value)
                    MyParallelOdbcCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.ReservedField1 & "", objParallelDatabaseDetails.ReservedField1Value)
                End If
            End If
            If objParallelDatabaseDetails.IsReservedField2 <> False Then
                If objParallelDatabaseDetails.ReservedField2 <> "" And objParallelDatabaseDetails.ReservedField2 <> " " Then
                    MyParallelOleDbCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.ReservedField2 & "", objParallelDatabaseDetails.ReservedField2Value)
                    MyParallelOdbcCommand.Parameters.AddWithValue("@" & objParallelDatabaseDetails.ReservedField2 & "", objParallelDatabaseDetails.ReservedField2Value)
                End If
            End If

            Dim oConnectionString As String = "", oProvider As String = ""
            Dim oDatSource As String, ODatasourceName As String
            ' The stored password is decrypted here and the result is embedded in whichever
            ' connection string is built below.
            Dim DecryptSqlPassword As String = Encryption64.Decrypt(objParallelDatabaseDetails.DatabasePassword, "YOUR_ENCRYPTION_KEY")

            ' DatabaseType is matched exactly against "Oracle", "MS SQL Server" and "My Sql". Any
            ' other value leaves oConnectionString empty and falls through to the OLE DB branch at
            ' the end.
            If objParallelDatabaseDetails.DatabaseType = "Oracle" Then
                oProvider = "OraOLEDB.Oracle"
                ' Builds the Oracle data source as an inline connect descriptor from ServerName,
                ' Port and Service.
                oDatSource = "(DESCRIPTION=(ADDRESS_LIST=(ADDRESS=(PROTOCOL=TCP)(HOST=" & objParallelDatabaseDetails.ServerName & ")(PORT=" & objParallelDatabaseDetails.Port & ")))(CONNECT_DATA=(SERVICE_NAME=" & objParallelDatabaseDetails.Service & ")))"
                oConnectionString = "Provider=" & oProvider & ";User ID= " & Trim(objParallelDatabaseDetails.DatabaseUserName) & ";password= " & _
                                     DecryptSqlPassword & ";Data Source= " & oDatSource

            ElseIf objParallelDatabaseDetails.DatabaseType = "MS SQL Server" Then
                Dim ConnectionMode As String, SqProvidertype As String

                ' A blank user name selects Windows Authentication, which puts integrated security
                ' in the connection string and leaves out uid and password; any other user name
                ' uses uid with the decrypted password.
                ConnectionMode = IIf(objParallelDatabaseDetails.DatabaseUserName = "", "Windows Authentication", "SQL Server Authentication")
                SqProvidertype = "sqloledb"
                ' SqProvidertype starts as "sqloledb" and is passed to
                ' CommonFunctions.GetSQLProviderType. Whatever it holds after that call becomes
                ' the OLE DB provider name.
                CommonFunctions.GetSQLProviderType(SqProvidertype)
                ODatasourceName = SqProvidertype

                If ConnectionMode <> "Windows Authentication" Then
                    oProvider = ODatasourceName
                    oConnectionString = "Provider=" & oProvider & ";Server=" & objParallelDatabaseDetails.ServerName & ";database=" & _
                                         objParallelDatabaseDetails.DatabaseName & ";uid=" & objParallelDatabaseDetails.DatabaseUserName & ";password=" & _
                                         DecryptSqlPassword
                Else
                    oProvider = ODatasourceName
                    oConnectionString = "Provider=" & oProvider & ";Server=" & objParallelDatabaseDetails.ServerName & ";database=" & _
                                    objParallelDatabaseDetails.DatabaseName & ";Integrated Security = true" & ";Integrated Security = sspi"
                End If

            ElseIf objParallelDatabaseDetails.DatabaseType = "My Sql" Then
                ' MySQL is reached over ODBC, and the driver name is fixed in the string. The
                ' connection works only where an ODBC driver with exactly that name is installed.
                oConnectionString = "DRIVER={MySQL ODBC 5.1 Driver};SERVER=" & objParallelDatabaseDetails.ServerName & ";Port=" & objParallelDatabaseDetails.Port & _
                      ";DATABASE=" & objParallelDatabaseDetails.DatabaseName & _
                      ";UID=" & objParallelDatabaseDetails.DatabaseUserName & ";PASSWORD=" & DecryptSqlPassword & ";"
            End If

            ' MySQL uses the ODBC command and every other type uses the OLE DB command. The SELECT
            ' and the connection string go along with it, and objErrorObj collects the result
            ' message.
            If objParallelDatabaseDetails.DatabaseType = "My Sql" Then
                UpdateAttPhotoToParallelMySqlDatabase(MyParallelOdbcCommand, selectQuery, oConnectionString, objErrorObj)
            Else
                UpdateAttPhotoToParallelDatabase(MyParallelOleDbCommand, selectQuery, oConnectionString, objErrorObj)
            End If
            ErrorMessage = objErrorObj.Message
        Catch ex As Exception
            ' The exception detail is dropped; the caller only ever sees this fixed text.
            ErrorMessage = "Error Occured"
        End Try
    End Sub

    ''' <summary>
    ''' Makes a value usable inside a single-quoted SQL literal by doubling each single quote, so
    ''' O'Brien becomes O''Brien. For "My Sql", backslashes are doubled as well, because MySQL reads
    ''' a backslash as an escape inside string literals; a\b' becomes a\\b''.
    ''' </summary>
    Private Shared Function EscapeSelectLiteral(ByVal Value As String, ByVal DatabaseType As String) As String
        Dim Escaped As String = Value
        If DatabaseType = "My Sql" Then
            Escaped = Replace(Escaped, "\", "\\")
        End If
        Return Replace(Escaped, "'", "''")
    End Function

    ''' <summary>
    ''' Sets C6 to '0' on the row with the given DeviceLogId. TableName is placed into the SQL text
    ''' as is, so it must be a plain table name. A Nothing id is bound as "". Errors are passed
    ''' on to the caller.
    ''' </summary>
    Public Shared Sub UpdateDeviceLogC6(ByVal DeviceLogId As String, ByVal TableName As String)
        ' The Catch block rethrows with Throw, which keeps the original stack trace. The Finally
        ' block calls UnloadDB(False) after setupDB whether the update succeeds or fails.
        Try
            setupDB()
            Dim oOleDbCommand As OleDbCommand
            oOleDbCommand = New OleDbCommand
            oOleDbCommand.CommandText = "Update " & TableName & " set C6='0' where DeviceLogId=? "
            oOleDbCommand.Parameters.AddWithValue("@DeviceLogId", IIf(DeviceLogId Is Nothing, "", DeviceLogId))
            MyExecuteNonQuery(oOleDbCommand)

        Catch ex As Exception
            Throw
        Finally
            UnloadDB(False)
        End Try
    End Sub
End Class
End Namespace
