Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Net.Sockets
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data

Namespace Manage

    Partial Public Class ServiceManagement


        ''' <summary>
        ''' Writes one punch and its photo to an external parallel database. The column mapping in
        ''' oParallelDatabaseDetails is used to build a positional INSERT and a "Select 1" lookup on
        ''' the same table. A connection string is then chosen by DatabaseType, and the command,
        ''' lookup and connection string go to DeviceManagement, which runs them. Every exception in
        ''' the block ends in the empty Catch, so the Sub returns normally either way.
        ''' </summary>
        Public Shared Sub UploadAttPhotoToParallelDatabase(ByVal objDeviceLogs As DeviceLogs, _
                                                           ByVal ImageByte() As Byte, _
                                                           ByVal oParallelDatabaseDetails As ParallelDatabaseDetails)

            ' strInsertQuery collects column names and strValuesQuery collects one "?" per
            ' included column. Both grow in the same order, with a trailing comma that is trimmed
            ' later.
            Dim strInsertQuery As String = ""
            Dim strValuesQuery As String = ""
            With oParallelDatabaseDetails
                Try

                    ' objErr is handed to the DeviceManagement call at the end and is not read
                    ' again in this Sub.
                    Dim objErr As New Common.ErrorObj
                    strInsertQuery = "Insert Into " & .TableName & "("
                    ' The lookup starts with no conditions. The first employee column that is
                    ' mapped adds the WHERE, and the date and time columns after it append " and"
                    ' clauses.
                    Dim strCheckQuery As String = "Select 1 from " & .TableName
                    Dim IsWhereApply As Boolean = False

                    ' A column counts as mapped only when its name is neither empty nor a single
                    ' space. The parameter block below repeats every test exactly, so each column
                    ' gets both a "?" and a value, or neither.
                    If .EmployeeCodeInDevice <> "" And .EmployeeCodeInDevice <> " " Then
                        strInsertQuery = strInsertQuery & .EmployeeCodeInDevice & ","
                        strValuesQuery = strValuesQuery & "?" & ","
                        ' Single quotes in the employee code are doubled so the value stays inside
                        ' its literal. IsWhereApply records that the device code already opened
                        ' the WHERE clause.
                        strCheckQuery = strCheckQuery & " where " & .EmployeeCodeInDevice & "='" & Replace(objDeviceLogs.DeviceEmpCode, "'", "''") & "'"
                        IsWhereApply = True
                    End If
                    If .EmployeeCode <> "" And .EmployeeCode <> " " Then
                        strInsertQuery = strInsertQuery & .EmployeeCode & ","
                        strValuesQuery = strValuesQuery & "?" & ","
                        ' EmployeeCode filters the lookup only when no device-code column is
                        ' mapped. Otherwise it is inserted but not matched on.
                        If Not IsWhereApply Then strCheckQuery = strCheckQuery & " where " & .EmployeeCode & "='" & Replace(objDeviceLogs.EmployeeCode, "'", "''") & "'"
                    End If

                    If .LogDateTime <> "" And .LogDateTime <> " " Then
                        strInsertQuery = strInsertQuery & .LogDateTime & ","
                        strValuesQuery = strValuesQuery & "?" & ","
                        ' Each date or time column is formatted from LogDateInString with its own
                        ' format string, here and again when its parameter is added. The lookup
                        ' therefore compares the same text that the insert stores. For example, a
                        ' LogTimeFormat of "HH:mm" turns a punch at 2:05:09 PM into "14:05".
                        strCheckQuery = strCheckQuery & " and " & .LogDateTime & "='" & CDate(objDeviceLogs.LogDateInString).ToString(.LogDateTimeFormat) & "'"
                    End If
                    If .LogDate <> "" And .LogDate <> " " Then
                        strInsertQuery = strInsertQuery & .LogDate & ","
                        strValuesQuery = strValuesQuery & "?" & ","
                        strCheckQuery = strCheckQuery & " and " & .LogDate & "='" & CDate(objDeviceLogs.LogDateInString).ToString(.LogDateFormat) & "'"
                    End If
                    If .LogTime <> "" And .LogTime <> " " Then
                        strInsertQuery = strInsertQuery & .LogTime & ","
                        strValuesQuery = strValuesQuery & "?" & ","
                        strCheckQuery = strCheckQuery & " and " & .LogTime & "='" & CDate(objDeviceLogs.LogDateInString).ToString(.LogTimeFormat) & "'"
                    End If
                    ' DownloadDate is inserted but adds no lookup condition, so the time a punch
                    ' was downloaded never affects whether it matches an existing row.
                    If .DownloadDate <> "" And .DownloadDate <> " " Then
                        strInsertQuery = strInsertQuery & .DownloadDate & ","
                        strValuesQuery = strValuesQuery & "?" & ","
                    End If
                    If .LogDateTime2 <> "" And .LogDateTime2 <> " " Then
                        strInsertQuery = strInsertQuery & .LogDateTime2 & ","
                        strValuesQuery = strValuesQuery & "?" & ","
                        strCheckQuery = strCheckQuery & " and " & .LogDateTime2 & "='" & CDate(objDeviceLogs.LogDateInString).ToString(.LogDateTime2Format) & "'"
                    End If
                    If .LogDate2 <> "" And .LogDate2 <> " " Then
                        strInsertQuery = strInsertQuery & .LogDate2 & ","
                        strValuesQuery = strValuesQuery & "?" & ","
                        strCheckQuery = strCheckQuery & " and " & .LogDate2 & "='" & CDate(objDeviceLogs.LogDateInString).ToString(.LogDate2Format) & "'"
                    End If
                    If .LogTime2 <> "" And .LogTime2 <> " " Then
                        strInsertQuery = strInsertQuery & .LogTime2 & ","
                        strValuesQuery = strValuesQuery & "?" & ","
                        strCheckQuery = strCheckQuery & " and " & .LogTime2 & "='" & CDate(objDeviceLogs.LogDateInString).ToString(.LogTime2Format) & "'"
                    End If
                    ' Direction and every column after it are insert-only, with no lookup
                    ' condition.
                    If .Direction <> "" And .Direction <> " " Then
                        strInsertQuery = strInsertQuery & .Direction & ","
                        strValuesQuery = strValuesQuery & "?" & ","
                    End If
                    If .WorkCode <> "" And .WorkCode <> " " Then
                        strInsertQuery = strInsertQuery & .WorkCode & ","
                        strValuesQuery = strValuesQuery & "?" & ","
                    End If
                    If .SerialNumb <> "" And .SerialNumb <> " " Then
                        strInsertQuery = strInsertQuery & .SerialNumb & ","
                        strValuesQuery = strValuesQuery & "?" & ","
                    End If
                    If .DeviceShortName <> "" And .DeviceShortName <> " " Then
                        strInsertQuery = strInsertQuery & .DeviceShortName & ","
                        strValuesQuery = strValuesQuery & "?" & ","
                    End If
                    If .DeviceId <> "" And .DeviceId <> " " Then
                        strInsertQuery = strInsertQuery & .DeviceId & ","
                        strValuesQuery = strValuesQuery & "?" & ","
                    End If
                    If .VerifyMode <> "" And .VerifyMode <> " " Then
                        strInsertQuery = strInsertQuery & .VerifyMode & ","
                        strValuesQuery = strValuesQuery & "?" & ","
                    End If
                    ' AttPhoto is the column that receives the image bytes.
                    If .AttPhoto <> "" And .AttPhoto <> " " Then
                        strInsertQuery = strInsertQuery & .AttPhoto & ","
                        strValuesQuery = strValuesQuery & "?" & ","
                    End If
                    ' A reserved field is included only when its Is flag differs from the type's
                    ' default value and a column name is mapped. The same pair of tests guards its
                    ' parameter below.
                    If .IsReservedField1 <> Nothing Then
                        If .ReservedField1 <> "" And .ReservedField1 <> " " Then
                            strInsertQuery = strInsertQuery & .ReservedField1 & ","
                            strValuesQuery = strValuesQuery & "?" & ","
                        End If
                    End If
                    If .IsReservedField2 <> Nothing Then
                        If .ReservedField2 <> "" And .ReservedField2 <> " " Then
                            strInsertQuery = strInsertQuery & .ReservedField2 & ","
                            strValuesQuery = strValuesQuery & "?" & ","
                        End If
                    End If
                    ' Only the last comma is removed from each list. If no column is mapped,
                    ' LastIndexOf returns -1, Remove throws, and the outer Catch ends the Sub
                    ' before anything is written.
                    strInsertQuery = strInsertQuery.Remove(strInsertQuery.LastIndexOf(","))
                    strValuesQuery = strValuesQuery.Remove(strValuesQuery.LastIndexOf(","))
                    strInsertQuery = strInsertQuery & ") "
                    ' For example, if table Att maps EmployeeCodeInDevice to EmpId and LogDateTime
                    ' to PunchTime, the result is "Insert Into Att(EmpId,PunchTime) Values(?,?) ".
                    strInsertQuery = strInsertQuery & "Values(" & strValuesQuery & "" & ") "

                    ' Two commands are given the same text and parameters. Only one of them is
                    ' executed, chosen by DatabaseType near the end: ODBC for "My Sql" and OLE DB
                    ' for everything else.
                    Dim objOldfordatabase As OleDbCommand = Nothing
                    objOldfordatabase = New OleDbCommand
                    objOldfordatabase.CommandType = CommandType.Text
                    objOldfordatabase.CommandText = strInsertQuery

                    Dim CmdOdbc As Odbc.OdbcCommand = Nothing
                    CmdOdbc = New Odbc.OdbcCommand
                    CmdOdbc.CommandType = CommandType.Text
                    CmdOdbc.CommandText = strInsertQuery

                    ' OLE DB and ODBC bind "?" markers by position and ignore the "@" names. The
                    ' order of these blocks must therefore match the column order above exactly.
                    If .EmployeeCodeInDevice <> "" And .EmployeeCodeInDevice <> " " Then
                        objOldfordatabase.Parameters.AddWithValue("@" & .EmployeeCodeInDevice & "", objDeviceLogs.DeviceEmpCode)
                        CmdOdbc.Parameters.AddWithValue("@" & .EmployeeCodeInDevice & "", objDeviceLogs.DeviceEmpCode)
                    End If
                    If .EmployeeCode <> "" And .EmployeeCode <> " " Then
                        objOldfordatabase.Parameters.AddWithValue("@" & .EmployeeCode & "", objDeviceLogs.EmployeeCode)
                        CmdOdbc.Parameters.AddWithValue("@" & .EmployeeCode & "", objDeviceLogs.EmployeeCode)
                    End If

                    If .LogDateTime <> "" And .LogDateTime <> " " Then
                        objOldfordatabase.Parameters.AddWithValue("@" & .LogDateTime & "", CDate(objDeviceLogs.LogDateInString).ToString(.LogDateTimeFormat))
                        CmdOdbc.Parameters.AddWithValue("@" & .LogDateTime & "", CDate(objDeviceLogs.LogDateInString).ToString(.LogDateTimeFormat))
                    End If
                    If .LogDate <> "" And .LogDate <> " " Then
                        objOldfordatabase.Parameters.AddWithValue("@" & .LogDate & "", CDate(objDeviceLogs.LogDateInString).ToString(.LogDateFormat))
                        CmdOdbc.Parameters.AddWithValue("@" & .LogDate & "", CDate(objDeviceLogs.LogDateInString).ToString(.LogDateFormat))
                    End If
                    If .LogTime <> "" And .LogTime <> " " Then
                        objOldfordatabase.Parameters.AddWithValue("@" & .LogTime & "", CDate(objDeviceLogs.LogDateInString).ToString(.LogTimeFormat))
                        CmdOdbc.Parameters.AddWithValue("@" & .LogTime & "", CDate(objDeviceLogs.LogDateInString).ToString(.LogTimeFormat))
                    End If
                    If .DownloadDate <> "" And .DownloadDate <> " " Then
                        ' DownloadDate is the only date value taken from
                        ' objDeviceLogs.DownloadDate and not from LogDateInString. It uses
                        ' DownloadDateFormat.
                        objOldfordatabase.Parameters.AddWithValue("@" & .DownloadDate & "", CDate(objDeviceLogs.DownloadDate).ToString(.DownloadDateFormat))
                        CmdOdbc.Parameters.AddWithValue("@" & .DownloadDate & "", CDate(objDeviceLogs.DownloadDate).ToString(.DownloadDateFormat))
                    End If
                    If .LogDateTime2 <> "" And .LogDateTime2 <> " " Then
                        objOldfordatabase.Parameters.AddWithValue("@" & .LogDateTime2 & "", CDate(objDeviceLogs.LogDateInString).ToString(.LogDateTime2Format))
                        CmdOdbc.Parameters.AddWithValue("@" & .LogDateTime2 & "", CDate(objDeviceLogs.LogDateInString).ToString(.LogDateTime2Format))
                    End If
                    If .LogDate2 <> "" And .LogDate2 <> " " Then
                        objOldfordatabase.Parameters.AddWithValue("@" & .LogDate2 & "", CDate(objDeviceLogs.LogDateInString).ToString(.LogDate2Format))
                        CmdOdbc.Parameters.AddWithValue("@" & .LogDate2 & "", CDate(objDeviceLogs.LogDateInString).ToString(.LogDate2Format))
                    End If
                    If .LogTime2 <> "" And .LogTime2 <> " " Then
                        objOldfordatabase.Parameters.AddWithValue("@" & .LogTime2 & "", CDate(objDeviceLogs.LogDateInString).ToString(.LogTime2Format))
                        CmdOdbc.Parameters.AddWithValue("@" & .LogTime2 & "", CDate(objDeviceLogs.LogDateInString).ToString(.LogTime2Format))
                    End If
                    If .Direction <> "" And .Direction <> " " Then
                        Dim Direction As String = ""
                        ' InValue is written when DeviceDirection equals "in". Any other value,
                        ' including an empty one, writes OutValue.
                        objOldfordatabase.Parameters.AddWithValue("@" & .Direction & "", IIf(objDeviceLogs.DeviceDirection = "in", .InValue, .OutValue))
                        CmdOdbc.Parameters.AddWithValue("@" & .Direction & "", IIf(objDeviceLogs.DeviceDirection = "in", .InValue, .OutValue))
                    End If
                    If .WorkCode <> "" And .WorkCode <> " " Then
                        objOldfordatabase.Parameters.AddWithValue("@" & .WorkCode & "", objDeviceLogs.WorkCode)
                        CmdOdbc.Parameters.AddWithValue("@" & .WorkCode & "", objDeviceLogs.WorkCode)
                    End If
                    If .SerialNumb <> "" And .SerialNumb <> " " Then
                        objOldfordatabase.Parameters.AddWithValue("@" & .SerialNumb & "", objDeviceLogs.DeviceSerialNumber)
                        CmdOdbc.Parameters.AddWithValue("@" & .SerialNumb & "", objDeviceLogs.DeviceSerialNumber)
                    End If
                    If .DeviceShortName <> "" And .DeviceShortName <> " " Then
                        objOldfordatabase.Parameters.AddWithValue("@" & .DeviceShortName & "", objDeviceLogs.DeviceSName)
                        CmdOdbc.Parameters.AddWithValue("@" & .DeviceShortName & "", objDeviceLogs.DeviceSName)
                    End If
                    If .DeviceId <> "" And .DeviceId <> " " Then
                        objOldfordatabase.Parameters.AddWithValue("@" & .DeviceId & "", objDeviceLogs.DeviceId)
                        CmdOdbc.Parameters.AddWithValue("@" & .DeviceId & "", objDeviceLogs.DeviceId)
                    End If
                    If .VerifyMode <> "" And .VerifyMode <> " " Then
                        objOldfordatabase.Parameters.AddWithValue("@" & .VerifyMode & "", objDeviceLogs.VerifyModeName)
                        CmdOdbc.Parameters.AddWithValue("@" & .VerifyMode & "", objDeviceLogs.VerifyModeName)
                    End If
                    If .AttPhoto <> "" And .AttPhoto <> " " Then
                        ' The image bytes are passed through unchanged as the parameter value.
                        objOldfordatabase.Parameters.AddWithValue("@" & .AttPhoto & "", ImageByte)
                        CmdOdbc.Parameters.AddWithValue("@" & .AttPhoto & "", ImageByte)
                    End If
                    If .IsReservedField1 <> Nothing Then
                        If .ReservedField1 <> "" And .ReservedField1 <> " " Then
                            ' Reserved fields take their values from the mapping itself, not from
                            ' the punch.
                            objOldfordatabase.Parameters.AddWithValue("@" & .ReservedField1 & "", .ReservedField1Value)
                            CmdOdbc.Parameters.AddWithValue("@" & .ReservedField1 & "", .ReservedField1Value)
                        End If
                    End If
                    If .IsReservedField2 <> Nothing Then
                        If .ReservedField2 <> "" And .ReservedField2 <> " " Then
                            objOldfordatabase.Parameters.AddWithValue("@" & .ReservedField2 & "", .ReservedField2Value)
                            CmdOdbc.Parameters.AddWithValue("@" & .ReservedField2 & "", .ReservedField2Value)
                        End If
                    End If

                    Dim ConnStr As String = ""
                    Dim Provider As String = ""
                    Dim DataSrc As String = ""

                    ' The stored database password is decrypted here and embedded as plain text in
                    ' the connection strings below.
                    Dim pwd As String = Utilities.Encryption64.Decrypt(.DatabasePassword, "YOUR_ENCRYPTION_KEY")
                    If .DatabaseType = "Oracle" Then
                        Provider = "OraOLEDB.Oracle"
                        ' The Oracle data source is a full connect descriptor built from
                        ' ServerName, Port and Service.
                        DataSrc = "(DESCRIPTION=" & "(ADDRESS_LIST=" & "(ADDRESS=(PROTOCOL=TCP)(HOST=" & .ServerName & ")(PORT=" & .Port & ")))" & "(CONNECT_DATA=(SERVICE_NAME=" & .Service & ")))"
                        ConnStr = "Provider=" & Provider & ";User ID= " & Trim(.DatabaseUserName) & ";password= " & pwd & ";Data Source= " & DataSrc
                    ElseIf .DatabaseType = "MS SQL Server" Then
                        ' An empty user name selects integrated Windows security. Any other name
                        ' uses SQL Server login credentials with the decrypted password. Port is
                        ' not used for SQL Server.
                        Dim AuthenticationType As String = IIf(.DatabaseUserName = "", "Windows Authentication", "SQL Server Authentication")
                        Dim strSQLProvider As String = "sqloledb"
                        ' The provider starts as "sqloledb". Whatever value strSQLProvider holds
                        ' after this call becomes the provider.
                        Utilities.CommonFunctions.GetSQLProviderType(strSQLProvider)
                        Provider = strSQLProvider
                        If (AuthenticationType <> "Windows Authentication") Then
                            ConnStr = "Provider=" & Provider & ";Server=" & .ServerName & ";database=" & .DatabaseName & ";uid=" & .DatabaseUserName & ";password=" & pwd
                        Else
                            ConnStr = "Provider=" & Provider & ";Server=" & .ServerName & ";database=" & .DatabaseName & ";Integrated Security = true;Integrated Security = sspi"
                        End If
                    ElseIf .DatabaseType = "My Sql" Then
                        ' For "My Sql" the string is in ODBC form, matching the OdbcCommand built
                        ' above. For a DatabaseType other than these three, ConnStr stays empty
                        ' and still goes to the OLE DB path.
                        ConnStr = "DRIVER={MySQL ODBC 5.1 Driver};SERVER=" & .ServerName & ";Port=" & .Port & ";DATABASE=" & .DatabaseName & ";UID=" & .DatabaseUserName & ";PASSWORD=" & pwd & ";"
                    End If

                    ' The lookup query is passed with the insert, so DeviceManagement receives
                    ' both for the same row. The exact match on "My Sql" decides between the ODBC
                    ' and OLE DB paths.
                    If .DatabaseType = "My Sql" Then
                        DeviceManagement.UpdateAttPhotoToParallelMySqlDatabase(CmdOdbc, strCheckQuery, ConnStr, objErr)
                    Else
                        DeviceManagement.UpdateAttPhotoToParallelDatabase(objOldfordatabase, strCheckQuery, ConnStr, objErr)
                    End If

                Catch ex As Exception

                End Try
            End With
        End Sub


    End Class

End Namespace
