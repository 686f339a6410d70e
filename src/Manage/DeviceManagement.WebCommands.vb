Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Utils
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data.Transaction
Imports eTimeTrackLiteLibrary.Data.Reporting
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.ServerConfiguration
Imports System.Security.Cryptography
Imports System.Data.Odbc

Imports System

Imports System.Data.SqlClient
Imports eTimeTrackLiteLibrary.Data.SystemAdmin

Namespace Manage
Partial Public Class DeviceManagement
     Inherits DatabaseConnection

    ''' <summary>
    ''' Runs three caller-built SQL statements in a fixed order over one ODBC connection: the delete
    ''' first, then the duplicate check, and the insert only when the check returns no row. No
    ''' parameters are attached, so each string must be complete SQL. Any failure stops the sequence
    ''' and leaves its message in objError. The connection is closed whatever happens, and an error
    ''' raised while closing it is ignored.
    ''' </summary>
    Public Shared Sub AddAttendanceLogsToParallelMySqlDatabase(ByVal InsertQuery As String, ByVal DuplicacyCheckQuery As String, ByVal DeleteQuery As String, ByVal strConnectionString As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)

        Dim OdbcConnection As OdbcConnection = New OdbcConnection
        Dim OdbcCommand As OdbcCommand = New OdbcCommand
        Dim OdbcCommandDelete As OdbcCommand = New OdbcCommand

        Dim OdbcReader As OdbcDataReader

        ' The connection string is assigned outside the Try, so an exception from this assignment
        ' is not caught here and does not reach objError.
        OdbcConnection.ConnectionString = strConnectionString
        Try

            OdbcConnection.Open()
            OdbcCommandDelete.Connection = OdbcConnection
            OdbcCommandDelete.CommandType = CommandType.Text

            ' The delete runs before the duplicate check, so the check sees the table after the
            ' delete has taken effect. A row the delete removes no longer blocks the insert.
            OdbcCommandDelete.CommandText = DeleteQuery
            OdbcCommandDelete.ExecuteNonQuery()

            OdbcCommand.Connection = OdbcConnection
            OdbcCommand.CommandType = CommandType.Text

            OdbcCommand.CommandText = DuplicacyCheckQuery
            ' Any returned row counts as a duplicate and its columns are never read. The check
            ' query only has to return at least one row when the record already exists.
            OdbcReader = OdbcCommand.ExecuteReader
            If Not OdbcReader.Read Then
                ' A new command object is built for the insert because the first command still
                ' owns the open reader from the duplicate check. The insert runs on the same
                ' connection.
                OdbcCommand = New OdbcCommand
                OdbcCommand.Connection = OdbcConnection
                OdbcCommand.CommandType = CommandType.Text
                OdbcCommand.CommandText = InsertQuery
                OdbcCommand.ExecuteNonQuery()
            End If

            OdbcReader.Close()

        Catch ex As Exception
            ' Only the message is kept and the exception is not rethrown, so callers detect
            ' failure by inspecting objError.Message.
            objError.Message = ex.Message
        Finally
            ' Close and Dispose are wrapped in their own Try so that a cleanup error cannot escape
            ' the Finally block.
            Try
                OdbcConnection.Close()
                OdbcConnection.Dispose()
            Catch ex As Exception

            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Queues a command for one device as a 'Pending' row in DeviceCommands, then reports a
    ''' DeviceCommandId through CommandId. Unlike the other methods here, it does not open a local
    ''' connection. It runs between setupDB and UnloadDB and executes through MyExecuteNonQuery or
    ''' MyExecuteOracleDeviceCommandQuery. When DBTypeCode is "123", face, "MUAI" and 'Add User Pic'
    ''' commands go to MyExecuteOracleDeviceCommandQuery instead of the parameterised insert.
    ''' </summary>
    Public Shared Sub AddDeviceCommand(ByVal SerialNumber As String, ByVal objDeviceCommand As eTimeTrackLiteLibrary.Data.Master.DeviceCommand, ByVal CreationDate As String, ByVal ExecutionDate As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj, Optional ByRef CommandId As Integer = 0, Optional ByVal FaceDeviceType As String = "")

        Try
            setupDB()
            Dim objDBCommand As OleDb.OleDbCommand
            ' The status is fixed to 'Pending' in the SQL. That is one of the two statuses
            ' GetDeviceCommandsBySerialNumber selects, so the new row is returned on the device's
            ' next fetch.
            objDBCommand = New OleDb.OleDbCommand("insert into DeviceCommands(Title, DeviceCommand, SerialNumber, Status, Type, CreationDate, ExecutionDate) values(?,?,?,'Pending',?,?,?)")
            ' OleDb binds '?' markers by position, so these AddWithValue calls must stay in the
            ' same order as the column list; the @ names are only labels. A Nothing value is sent
            ' as an empty string.
            objDBCommand.Parameters.AddWithValue("@Title", If(CStr(objDeviceCommand.Title), ""))
            objDBCommand.Parameters.AddWithValue("@DeviceCommand", If(CStr(objDeviceCommand.DeviceCommand), ""))
            objDBCommand.Parameters.AddWithValue("@SerialNumber", If(SerialNumber, ""))
            objDBCommand.Parameters.AddWithValue("@Type", If(CStr(objDeviceCommand.Type), ""))
            objDBCommand.Parameters.AddWithValue("@CreationDate", If(CreationDate, ""))
            objDBCommand.Parameters.AddWithValue("@ExecutionDate", If(ExecutionDate, ""))
            If DBTypeCode = "123" Then
                ' Contains is case-sensitive. For example, the title "Add Face 12" takes this path
                ' even when FaceDeviceType is not "MUAI", while "add face 12" does not.
                If objDeviceCommand.Title.Contains("Face") Or FaceDeviceType = "MUAI" Then
                    MyExecuteOracleDeviceCommandQuery(SerialNumber, objDeviceCommand, CreationDate, ExecutionDate)
                ElseIf objDeviceCommand.Title.Contains("Add User Pic") Then
                    MyExecuteOracleDeviceCommandQuery(SerialNumber, objDeviceCommand, CreationDate, ExecutionDate)
                Else
                    MyExecuteNonQuery(objDBCommand)
                End If
            Else
                ' For every DBTypeCode other than "123", the parameterised insert is used
                ' regardless of the title.
                MyExecuteNonQuery(objDBCommand)
            End If
            ' An error while reading the new id is swallowed. CommandId then keeps its incoming
            ' value (0 by default), objError stays untouched, and the command row still counts as
            ' added.
            Try

                ' CommandId becomes the largest DeviceCommandId in the whole table at this moment.
                ' That is the row just inserted only if no other row was added between the two
                ' statements.
                Dim strQuery As String = "select max(DeviceCommandId) as DeviceCommandId  from DeviceCommands"

                objDBCommand = New OleDb.OleDbCommand(strQuery)

                Dim tableLeavesProcced As New DataTable()
                MyTableFill(objDBCommand, tableLeavesProcced)
                If tableLeavesProcced.Rows.Count > 0 Then
                    ' MAX returns a single row, so only Rows(0) is read. Its value is converted
                    ' implicitly to Integer.
                    CommandId = tableLeavesProcced.Rows(0)("DeviceCommandId")
                End If

            Catch ex As Exception
            End Try
        Catch ex As Exception
            ' Failures from setupDB or the insert end up here as a message only.
            objError.Message = ex.Message
        Finally
            ' UnloadDB runs on every path, including when setupDB itself failed.
            UnloadDB(False)
        End Try
    End Sub


    ''' <summary>
    ''' Appends to the caller's list up to SelectTopRows commands for one device whose Status is
    ''' 'Pending' or 'W-Error', ordered by ascending DeviceCommandId. The list is not cleared first.
    ''' If reading fails midway, the rows read before the failure stay in the list and the message
    ''' is set on objError. The row limit is written into the SQL text in a form chosen by
    ''' DBTypeCode, while the serial number is bound as a parameter.
    ''' </summary>
    Public Shared Sub GetDeviceCommandsBySerialNumber(ByVal SerialNumber As String, ByVal objDeviceCommands As ArrayList, ByVal objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj, Optional ByVal SelectTopRows As Integer = 25)
        Dim OleDbConnection As OleDbConnection = Nothing
        Dim OleDbDataReader As OleDbDataReader
        Dim objDeviceCommand As eTimeTrackLiteLibrary.Data.Master.DeviceCommand
        Dim OleDbCommand As OleDbCommand

        Try
            ' setupDB1 fills in the connection variable, which starts as Nothing. The method then
            ' opens that connection itself and closes it in Finally.
            setupDB1(OleDbConnection)
            OleDbConnection.Open()
            Dim strQuery As String = ""
            If DBTypeCode = "123" Then
                ' For "123" the limit is a ROWNUM condition inside the WHERE clause; the other
                ' branches use TOP. With the default of 25, for example, the last branch produces
                ' "SELECT top 25 * FROM DeviceCommands WHERE ...".
                strQuery = "SELECT * FROM DeviceCommands WHERE SerialNumber=? AND (Status='Pending' OR Status='W-Error') and ROWNUM <=" & SelectTopRows & "  "
                strQuery = strQuery & " ORDER BY DeviceCommandId asc"
            ElseIf DBTypeCode = "789" Then
                ' The "789" branch adds a NOLOCK table hint, so this read does not wait on locks
                ' held by writers.
                strQuery = "SELECT top " & SelectTopRows & " * FROM DeviceCommands with(NOLOCK) WHERE SerialNumber=? AND (Status='Pending' OR Status='W-Error') "
                strQuery = strQuery & " ORDER BY DeviceCommandId asc"
            Else
                strQuery = "SELECT top " & SelectTopRows & " * FROM DeviceCommands WHERE SerialNumber=? AND (Status='Pending' OR Status='W-Error') "
                strQuery = strQuery & " ORDER BY DeviceCommandId asc"
            End If

            OleDbCommand = New OleDb.OleDbCommand(strQuery)
            OleDbCommand.CommandType = CommandType.Text
            OleDbCommand.Connection = OleDbConnection
            OleDbCommand.Parameters.AddWithValue("@SerialNumber", If(SerialNumber, ""))
            ' The text returned by RefineQueryForWeb replaces the command text after the parameter
            ' has been added. The bound serial number stays attached to the command.
            OleDbCommand.CommandText = RefineQueryForWeb(OleDbCommand.CommandText, OleDbConnection)
            OleDbDataReader = OleDbCommand.ExecuteReader

            While OleDbDataReader.Read
                objDeviceCommand = New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
                ' Type, Title, DeviceCommand and CreationDate are assigned straight from the
                ' reader. A DBNull in any of them raises a cast error, which ends the loop and is
                ' reported through objError.
                objDeviceCommand.DeviceCommandId = OleDbDataReader("DeviceCommandId")
                objDeviceCommand.Type = OleDbDataReader("Type")
                objDeviceCommand.Title = OleDbDataReader("Title")
                objDeviceCommand.DeviceCommand = OleDbDataReader("DeviceCommand")


                ' DeviceCommandFace is read on a best-effort basis. If the column is absent or its
                ' value cannot be assigned, the property keeps the new object's default and
                ' reading continues.
                Try
                    objDeviceCommand.DeviceCommandFace = OleDbDataReader("DeviceCommandFace")
                Catch ex As Exception

                End Try


                objDeviceCommand.CreationDate = OleDbDataReader("CreationDate")
                objDeviceCommands.Add(objDeviceCommand)
            End While
            ' The reader and command are disposed only on the success path; the connection is
            ' closed in every case by the Finally block.
            OleDbDataReader.Close()
            OleDbCommand.Dispose()
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            Try
                ' If setupDB1 failed before assigning the connection, this call on Nothing throws,
                ' and the inner Catch absorbs it.
                If OleDbConnection.State <> ConnectionState.Closed Then
                    OleDbConnection.Close()
                End If
                OleDbConnection.Dispose()
            Catch ex As Exception

            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Sets Status and ExecutionDate on one DeviceCommands row. When the new status is exactly
    ''' "Success" and the command's title contains "Delete User", it also removes that employee's
    ''' link to the device from DeviceUsers. Any other status only updates the row, so
    ''' GetDeviceCommandsBySerialNumber stops returning it unless the status is 'Pending' or
    ''' 'W-Error'.
    ''' </summary>
    Public Shared Sub UpdateDeviceCommandStatus(ByVal DeviceCommandId As Integer, ByVal Status As String, ByVal ExecutionDate As String, ByRef objErrorObj As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Dim OleDbConnection As OleDbConnection = Nothing
        Try
            setupDB1(OleDbConnection)
            OleDbConnection.Open()
            Dim OleDbCommand As OleDbCommand
            Dim OleDbDataReader As OleDbDataReader
            OleDbCommand = New OleDb.OleDbCommand
            OleDbCommand.CommandType = CommandType.Text
            OleDbCommand.Connection = OleDbConnection
            ' DeviceCommandId is an Integer, so concatenating it yields digits only. Status and
            ' ExecutionDate are bound to the two markers in that order.
            OleDbCommand.CommandText = "update DeviceCommands set Status=? , ExecutionDate=? WHERE DeviceCommandId=" & DeviceCommandId
            OleDbCommand.Parameters.AddWithValue("@Status", If(Status, ""))
            OleDbCommand.Parameters.AddWithValue("@ExecutionDate", If(ExecutionDate, ""))
            OleDbCommand.CommandText = RefineQueryForWeb(OleDbCommand.CommandText, OleDbConnection)
            OleDbCommand.ExecuteNonQuery()
            ' This comparison is case-sensitive, so a status such as "success" updates the row but
            ' skips the follow-up work.
            If Status = "Success" Then
                Dim objDeviceCommand As eTimeTrackLiteLibrary.Data.Master.DeviceCommand = New eTimeTrackLiteLibrary.Data.Master.DeviceCommand
                Dim strQuery As String = ""
                If DBTypeCode = "789" Then
                    ' The join on SerialNumber supplies DeviceId and MasterId from Devices. The id
                    ' is quoted here, so the database converts the text when comparing.
                    strQuery = "SELECT DeviceCommands.Type,DeviceCommands.Title,DeviceCommands.CreationDate,Devices.DeviceId,Devices.MasterId FROM DeviceCommands with(nolock)  inner join devices with(nolock)  on DeviceCommands.SerialNumber=devices.SerialNumber where DeviceCommands.DeviceCommandId='" & DeviceCommandId & "'"
                Else
                    strQuery = "SELECT DeviceCommands.Type,DeviceCommands.Title,DeviceCommands.CreationDate,Devices.DeviceId,Devices.MasterId FROM DeviceCommands inner join devices on DeviceCommands.SerialNumber=devices.SerialNumber where DeviceCommands.DeviceCommandId='" & DeviceCommandId & "'"
                End If

                OleDbCommand = New OleDb.OleDbCommand(strQuery)


                OleDbCommand.CommandType = CommandType.Text
                OleDbCommand.Connection = OleDbConnection
                OleDbCommand.CommandText = RefineQueryForWeb(OleDbCommand.CommandText, OleDbConnection)
                OleDbDataReader = OleDbCommand.ExecuteReader
                ' If several Devices rows share the serial number, each row read overwrites the
                ' fields, so the last one wins.
                While OleDbDataReader.Read

                    objDeviceCommand.Type = OleDbDataReader("Type")
                    objDeviceCommand.Title = OleDbDataReader("Title")
                    ' DeviceId and MasterId go through CStr and then CInt, so both numeric and
                    ' numeric-text columns convert. A non-numeric value raises and ends in
                    ' objErrorObj, after the status update has already been written.
                    objDeviceCommand.DeviceId = CInt(CStr(OleDbDataReader("DeviceId")))
                    objDeviceCommand.MasterId = CInt(CStr(OleDbDataReader("MasterId")))
                    objDeviceCommand.CreationDate = OleDbDataReader("CreationDate")

                End While
                OleDbDataReader.Close()

                Dim arr() As String
                ' The title is split on single spaces, so arr(2) is its third word. For the title
                ' "Delete User 1005", arr(2) is "1005", which is matched against
                ' EmployeeCodeInDevice. A title with fewer than three words raises here after the
                ' status change is already stored.
                arr = objDeviceCommand.Title.Split(" ")
                If objDeviceCommand.Title.Contains("Delete User") Then
                    OleDbCommand = New OleDb.OleDbCommand("SELECT EmployeeId FROM Employees WHERE EmployeeCodeInDevice ='" & arr(2).ToString() & "'")
                    OleDbCommand.CommandType = CommandType.Text
                    OleDbCommand.Connection = OleDbConnection
                    OleDbCommand.CommandText = RefineQueryForWeb(OleDbCommand.CommandText, OleDbConnection)
                    OleDbDataReader = OleDbCommand.ExecuteReader
                    ' EmployeeId starts as "0", so an unknown device code still issues the delete,
                    ' this time for EmployeeId '0'. If several employees match, the last one read
                    ' is used.
                    Dim EmployeeId = "0"
                    While OleDbDataReader.Read
                        EmployeeId = OleDbDataReader("EmployeeId")
                    End While
                    OleDbDataReader.Close()
                    ' Only the link between this employee and this one device is removed; the
                    ' employee's DeviceUsers rows for other devices remain.
                    OleDbCommand = New OleDb.OleDbCommand("Delete From  DeviceUsers   WHERE EmployeeId='" & EmployeeId & "' and DeviceId=" & objDeviceCommand.DeviceId)
                    OleDbCommand.CommandType = CommandType.Text
                    OleDbCommand.Connection = OleDbConnection
                    OleDbCommand.CommandText = RefineQueryForWeb(OleDbCommand.CommandText, OleDbConnection)
                    OleDbCommand.ExecuteNonQuery()
                End If
            End If
            ' Disposes whichever command was created last.
            OleDbCommand.Dispose()
        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            Try
                If OleDbConnection.State <> ConnectionState.Closed Then
                    OleDbConnection.Close()
                End If
                OleDbConnection.Dispose()
            Catch ex As Exception

            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Stores one error report from a device, together with its raw log text, as a new
    ''' DeviceErrorMessages row. Each Nothing argument is stored as an empty string, and repeated
    ''' reports are inserted again without any check.
    ''' </summary>
    Public Shared Sub AddDeviceErrorMessage(ByVal SerialNumber As String, ByVal ErrorMessage As String, ByVal LogStream As String, ByVal CreatedDate As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Dim OleDbConnection As OleDbConnection = Nothing
        Try
            setupDB1(OleDbConnection)
            OleDbConnection.Open()
            Dim objDBCommand As OleDb.OleDbCommand
            objDBCommand = New OleDb.OleDbCommand()
            objDBCommand.CommandType = CommandType.Text
            objDBCommand.Connection = OleDbConnection
            objDBCommand.CommandText = "insert into DeviceErrorMessages(SerialNumber,ErrorMessage,LogStream,CreatedDate) values(?,?,?,?)"
            objDBCommand.Parameters.AddWithValue("@SerialNumber", If(SerialNumber, ""))
            objDBCommand.Parameters.AddWithValue("@ErrorMessage", If(ErrorMessage, ""))
            objDBCommand.Parameters.AddWithValue("@LogStream", If(LogStream, ""))
            objDBCommand.Parameters.AddWithValue("@CreatedDate", If(CreatedDate, ""))
            objDBCommand.CommandText = RefineQueryForWeb(objDBCommand.CommandText, OleDbConnection)
            objDBCommand.ExecuteNonQuery()
            objDBCommand.Dispose()
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            Try
                If OleDbConnection.State <> ConnectionState.Closed Then
                    OleDbConnection.Close()
                End If
                OleDbConnection.Dispose()
            Catch ex As Exception

            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Writes OpStamp to every Devices row with the given serial number. OpStamp is passed ByRef
    ''' but is never changed here. A serial number with no matching row updates nothing and sets no
    ''' error.
    ''' </summary>
    Public Shared Sub UpdateDeviceOpStampBySerialNumber(ByVal SerialNumber As String, ByRef OpStamp As String, ByRef objErrorObj As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Dim OleDbConnection As OleDbConnection = Nothing
        Try
            setupDB1(OleDbConnection)
            OleDbConnection.Open()
            Dim OleDbCommand As OleDb.OleDbCommand
            OleDbCommand = New OleDb.OleDbCommand()
            OleDbCommand.CommandType = CommandType.Text
            OleDbCommand.Connection = OleDbConnection
            ' The markers bind by position, so OpStamp must be added before SerialNumber.
            OleDbCommand.CommandText = "Update Devices set OpStamp=? where SerialNumber= ?"
            OleDbCommand.Parameters.AddWithValue("@OpStamp", If(OpStamp, ""))
            OleDbCommand.Parameters.AddWithValue("@SerialNumber", If(SerialNumber, ""))
            OleDbCommand.CommandText = RefineQueryForWeb(OleDbCommand.CommandText, OleDbConnection)
            OleDbCommand.ExecuteNonQuery()
            OleDbCommand.Dispose()
        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            Try
                If OleDbConnection.State <> ConnectionState.Closed Then
                    OleDbConnection.Close()
                End If
                OleDbConnection.Dispose()
            Catch ex As Exception

            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Sets IsExists to True when at least one Devices row has the serial number. It never sets the
    ''' flag to False, so the caller must initialise it. After a query error, the flag keeps its
    ''' incoming value and the message goes to objErrorObj.
    ''' </summary>
    Public Shared Sub CheckExistenceOfDevice(ByVal SerialNumber As String, ByRef IsExists As Boolean, ByRef objErrorObj As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Dim OleDbConnection As OleDbConnection = Nothing
        Try
            setupDB1(OleDbConnection)
            OleDbConnection.Open()
            Dim OleDbCommand As OleDb.OleDbCommand
            Dim OleDbDataReader As OleDb.OleDbDataReader
            OleDbCommand = New OleDb.OleDbCommand()
            OleDbCommand.CommandType = CommandType.Text
            OleDbCommand.Connection = OleDbConnection
            OleDbCommand.CommandText = "select * from Devices where SerialNumber= ?"
            OleDbCommand.Parameters.AddWithValue("@SerialNumber", If(SerialNumber, ""))
            OleDbCommand.CommandText = RefineQueryForWeb(OleDbCommand.CommandText, OleDbConnection)
            OleDbDataReader = OleDbCommand.ExecuteReader
            ' Only the presence of a row matters; the selected columns are not read.
            If OleDbDataReader.Read Then
                IsExists = True
            End If
            OleDbDataReader.Close()
            OleDbCommand.Dispose()
        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            Try
                If OleDbConnection.State <> ConnectionState.Closed Then
                    OleDbConnection.Close()
                End If
                OleDbConnection.Dispose()
            Catch ex As Exception

            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Reads the first Devices row with the serial number into the ByRef outputs. When no row
    ''' matches, no output is touched and no error is set, so callers should pre-set DeviceId and
    ''' test it afterwards. MasterId and DeviceActivationCode fall back to "0" and "" when they
    ''' cannot be read. A failure on DeviceId or FaceDeviceType ends the lookup with objError set.
    ''' </summary>
    Public Shared Sub GetDeviceIdBySerialNumber(ByVal SerialNumber As String, ByRef DeviceId As Integer, ByRef MasterId As String, ByRef FaceDeviceType As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj, Optional ByRef DeviceActivationCode As String = "")
        Dim OleDbConnection As OleDbConnection = Nothing
        Try
            setupDB1(OleDbConnection)
            OleDbConnection.Open()
            Dim OleDbCommand As OleDb.OleDbCommand
            Dim OleDbDataReader As OleDb.OleDbDataReader
            OleDbCommand = New OleDb.OleDbCommand()
            OleDbCommand.CommandType = CommandType.Text
            OleDbCommand.Connection = OleDbConnection
            ' As in the other reads, the "789" branch adds a NOLOCK table hint; otherwise the
            ' statement is identical.
            If DBTypeCode = "789" Then
                OleDbCommand.CommandText = "select * from Devices with(nolock)  where SerialNumber= ?"
            Else
                OleDbCommand.CommandText = "select * from Devices where SerialNumber= ?"
            End If
            OleDbCommand.Parameters.AddWithValue("@SerialNumber", If(SerialNumber, ""))

            OleDbCommand.CommandText = RefineQueryForWeb(OleDbCommand.CommandText, OleDbConnection)
            OleDbDataReader = OleDbCommand.ExecuteReader
            If OleDbDataReader.Read Then
                DeviceId = CInt(CStr(OleDbDataReader("DeviceId")))
                ' FaceDeviceType is assigned directly, so a DBNull value raises here. In that case
                ' DeviceId is already set while MasterId and DeviceActivationCode keep their
                ' incoming values.
                FaceDeviceType = OleDbDataReader("FaceDeviceType")
                MasterId = "0"
                Try
                    MasterId = OleDbDataReader("MasterId")
                Catch ex As Exception
                    MasterId = "0"
                End Try
                Try
                    DeviceActivationCode = OleDbDataReader("DeviceActivationCode")
                Catch ex As Exception
                    DeviceActivationCode = ""
                End Try
            End If
            OleDbDataReader.Close()
            OleDbCommand.Dispose()
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            Try
                If OleDbConnection.State <> ConnectionState.Closed Then
                    OleDbConnection.Close()
                End If
                OleDbConnection.Dispose()
            Catch ex As Exception

            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Merges identity and biometric data reported for one employee into Employees and
    ''' EmployeesBio. Each scalar field is written only when it carries a value, so blank device
    ''' values never overwrite stored ones. Fingerprints and the face template are replaced by first
    ''' deleting the existing row for the same type, version and slot, then inserting the new one.
    ''' No transaction groups the statements, so updates made before a failure stay applied.
    ''' </summary>
    Public Shared Sub SaveEmployeeBioForWeb(ByVal EmployeeId As Integer, ByVal EmployeeName As String, ByVal Password As String, ByVal Card As String, ByVal Group As Integer, ByVal arrFP As ArrayList, ByVal Face As String, ByVal BioVer As String, ByRef objErrorObj As eTimeTrackLiteLibrary.Data.Common.ErrorObj, Optional ByVal FromSensorId As Integer = -1)

        Dim OleDbConnection As OleDbConnection = Nothing
        Try
            setupDB1(OleDbConnection)
            OleDbConnection.Open()
            Dim OleDbCommand As OleDb.OleDbCommand
            ' In VB string comparison Nothing equals "", so a Nothing name is skipped as well.
            If EmployeeName <> "" Then
                OleDbCommand = New OleDb.OleDbCommand("Update Employees set EmployeeName=? where EmployeeId=" & EmployeeId)
                OleDbCommand.CommandType = CommandType.Text
                OleDbCommand.Connection = OleDbConnection
                OleDbCommand.Parameters.AddWithValue("@EmployeeName", EmployeeName)
                OleDbCommand.CommandText = RefineQueryForWeb(OleDbCommand.CommandText, OleDbConnection)
                OleDbCommand.ExecuteNonQuery()
                OleDbCommand.Dispose()
            End If
            ' A password of "" or "0" counts as "no password" and leaves the stored value
            ' unchanged.
            If Password <> "" And Password <> "0" Then
                OleDbCommand = New OleDb.OleDbCommand("Update Employees set EmployeeDevicePassword=? where EmployeeId=" & EmployeeId)
                OleDbCommand.CommandType = CommandType.Text
                OleDbCommand.Connection = OleDbConnection
                OleDbCommand.Parameters.AddWithValue("@EmployeeDevicePassword", Password)
                OleDbCommand.CommandText = RefineQueryForWeb(OleDbCommand.CommandText, OleDbConnection)
                OleDbCommand.ExecuteNonQuery()
                OleDbCommand.Dispose()
            End If
            ' Likewise, "", "0" and "[0000000000]" all count as "no card". Any other text is
            ' stored as given.
            If Card <> "" And Card <> "0" And Card <> "[0000000000]" Then
                OleDbCommand = New OleDb.OleDbCommand("Update Employees set EmployeeRFIDNumber=? where EmployeeId=" & EmployeeId)
                OleDbCommand.CommandType = CommandType.Text
                OleDbCommand.Connection = OleDbConnection
                OleDbCommand.Parameters.AddWithValue("@EmployeeRFIDNumber", Card)
                OleDbCommand.CommandText = RefineQueryForWeb(OleDbCommand.CommandText, OleDbConnection)
                OleDbCommand.ExecuteNonQuery()
                OleDbCommand.Dispose()
            End If
            ' A Group of 0 means no group was reported. Otherwise the integer is written as quoted
            ' text into EmployeeDeviceGroup.
            If Group <> 0 Then
                OleDbCommand = New OleDb.OleDbCommand("Update Employees set EmployeeDeviceGroup='" & Group & "' where EmployeeId=" & EmployeeId)
                OleDbCommand.CommandType = CommandType.Text
                OleDbCommand.Connection = OleDbConnection
                OleDbCommand.CommandText = RefineQueryForWeb(OleDbCommand.CommandText, OleDbConnection)
                OleDbCommand.ExecuteNonQuery()
                OleDbCommand.Dispose()
            End If
            If arrFP.Count > 0 Then
                Dim i As Integer = 0
                ' When FromSensorId is -1, entry i of arrFP is stored under BioId i, so three
                ' templates go to slots 0, 1 and 2. With any other FromSensorId, only arrFP(0) is
                ' stored, under BioId FromSensorId, and the loop exits after that pass.
                Dim j As Integer = FromSensorId
                While i < arrFP.Count
                    If FromSensorId = -1 Then
                        j = i
                    End If

                    ' Deleting first keeps a single fingerprint row per employee, version and slot
                    ' from this path. BioVersion is part of the match, so a template of another
                    ' version in the same slot is kept.
                    OleDbCommand = New OleDb.OleDbCommand("Delete from EmployeesBio where EmployeeId=" & EmployeeId & " and BioType='Fingerprint' and BioVersion=? and BioId=" & j)
                    OleDbCommand.CommandType = CommandType.Text
                    OleDbCommand.Connection = OleDbConnection
                    OleDbCommand.Parameters.AddWithValue("@BioVersion", If(BioVer, ""))
                    OleDbCommand.CommandText = RefineQueryForWeb(OleDbCommand.CommandText, OleDbConnection)
                    OleDbCommand.ExecuteNonQuery()
                    OleDbCommand = New OleDb.OleDbCommand("Insert into EmployeesBio(EmployeeId,BioType,BioVersion,BioId,Bio) values(" & EmployeeId & ",'Fingerprint',?," & j & ",?)")
                    OleDbCommand.CommandType = CommandType.Text
                    OleDbCommand.Connection = OleDbConnection
                    OleDbCommand.Parameters.AddWithValue("@BioVersion", If(BioVer, ""))
                    OleDbCommand.Parameters.AddWithValue("@Bio", If(CStr(arrFP(i)), ""))
                    OleDbCommand.CommandText = RefineQueryForWeb(OleDbCommand.CommandText, OleDbConnection)
                    ' An insert failure is swallowed so that the remaining fingerprints and the
                    ' face are still processed. The delete above has already removed the old
                    ' template for that slot.
                    Try
                        OleDbCommand.ExecuteNonQuery()
                    Catch ex As Exception

                    End Try

                    OleDbCommand.Dispose()
                    i = i + 1
                    If FromSensorId <> -1 Then
                        Exit While
                    End If
                End While
            End If
            ' Face templates always use BioId 0. The delete removes every Face row of this version
            ' for the employee before the new one is inserted.
            If Face <> "" Then
                OleDbCommand = New OleDb.OleDbCommand("Delete  from EmployeesBio where EmployeeId=" & EmployeeId & " and BioType='Face' and BioVersion=?")
                OleDbCommand.CommandType = CommandType.Text
                OleDbCommand.Connection = OleDbConnection
                OleDbCommand.Parameters.AddWithValue("@BioVersion", If(BioVer, ""))
                OleDbCommand.CommandText = RefineQueryForWeb(OleDbCommand.CommandText, OleDbConnection)
                OleDbCommand.ExecuteNonQuery()
                OleDbCommand.Dispose()
                OleDbCommand = New OleDb.OleDbCommand("Insert into EmployeesBio(EmployeeId,BioType,BioVersion,BioId,Bio) values(" & EmployeeId & ",'Face',?,0,?)")
                OleDbCommand.CommandType = CommandType.Text
                OleDbCommand.Connection = OleDbConnection
                OleDbCommand.Parameters.AddWithValue("@BioVersion", If(BioVer, ""))
                OleDbCommand.Parameters.AddWithValue("@Bio", Face)
                OleDbCommand.CommandText = RefineQueryForWeb(OleDbCommand.CommandText, OleDbConnection)
                Try
                    OleDbCommand.ExecuteNonQuery()
                Catch ex As Exception

                End Try

                OleDbCommand.Dispose()
            End If
        Catch ex As Exception
            ' The method reports only the message; statements that completed before the failure
            ' are not rolled back.
            objErrorObj.Message = ex.Message
        Finally
            Try
                If OleDbConnection.State <> ConnectionState.Closed Then
                    OleDbConnection.Close()
                End If
                OleDbConnection.Dispose()
            Catch ex As Exception

            End Try
        End Try

    End Sub

End Class
End Namespace
