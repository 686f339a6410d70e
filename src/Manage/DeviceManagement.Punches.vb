Imports System.Data.OleDb
Imports System.Data.Odbc
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    Partial Public Class DeviceManagement
        Inherits DatabaseConnection

        ''' <summary>
        ''' Values of ParallelDatabaseDetails.IsParallelDatabaseDowload. The settings store the
        ''' check box as an Integer: 0 when off, True (-1) when on.
        ''' </summary>
        Public Enum ParallelDatabasedowload
            No = 0
            Yes = -1
        End Enum

        ''' <summary>
        ''' Copies one punch into PunchTimeDetails: tktno is the device employee code, [date] the
        ''' punch time, hhmm its hour, tmmm its minute, hh_mm both as hh.mm (9:05 gives 9.05), sno
        ''' the device id, INOUT the direction AddDeviceLogs worked out and flag "0" (not yet
        ''' taken). AddDeviceLogs passes duplicates too, so a punch already there is not added
        ''' again. Then the punch goes on to the parallel database when parallel download is on.
        ''' Failures go to objError only when it holds no message yet.
        ''' </summary>
        Public Shared Sub UploadLogsToPunchTimeDetailsTable(ByVal objDeviceLogs As DeviceLogs, ByVal AttDirection As String, ByRef objError As ErrorObj)
            Try
                Dim dtLogDate As DateTime = Convert.ToDateTime(objDeviceLogs.LogDateInString)
                Dim cmd As New OleDbCommand("Select count(1) from PunchTimeDetails where tktno=? and [date]=?")
                cmd.Parameters.AddWithValue("@tktno", Trim("" & objDeviceLogs.DeviceEmpCode))
                cmd.Parameters.AddWithValue("@date", dtLogDate.ToString("yyyy-MM-dd HH:mm:ss"))
                Dim IsRecordExist As Boolean = False
                MyExecuteScalar(cmd, IsRecordExist)
                If IsRecordExist = False Then
                    cmd = New OleDbCommand("Insert into PunchTimeDetails (tktno,hhmm,tmmm,hh_mm,flag,[date],sno,INOUT) values(?,?,?,?,?,?,?,?)")
                    cmd.Parameters.AddWithValue("@tktno", Trim("" & objDeviceLogs.DeviceEmpCode))
                    cmd.Parameters.AddWithValue("@hhmm", dtLogDate.Hour)
                    cmd.Parameters.AddWithValue("@tmmm", dtLogDate.Minute)
                    cmd.Parameters.AddWithValue("@hh_mm", dtLogDate.Hour + dtLogDate.Minute / 100)
                    cmd.Parameters.AddWithValue("@flag", "0")
                    cmd.Parameters.AddWithValue("@date", dtLogDate.ToString("yyyy-MM-dd HH:mm:ss"))
                    cmd.Parameters.AddWithValue("@sno", objDeviceLogs.DeviceId)
                    cmd.Parameters.AddWithValue("@INOUT", "" & AttDirection)
                    MyExecuteNonQuery(cmd)
                End If
            Catch ex As Exception
                If objError Is Nothing Then objError = New ErrorObj
                If objError.Message = "" Then objError.Message = ex.Message
            End Try

            ' The parallel copy has its own duplicate check, so a punch sent twice keeps one row
            ' there. Its failures never reach the caller.
            Try
                Dim oParallelDatabaseDetails As ParallelDatabaseDetails = GetParallelDatabaseSettings()
                If oParallelDatabaseDetails IsNot Nothing AndAlso oParallelDatabaseDetails.IsParallelDatabaseDowload <> ParallelDatabasedowload.No Then
                    Dim sSerialNumb As String = ""
                    Dim sDeviceShortName As String = ""
                    Dim cmd As New OleDbCommand("Select SerialNumber,DeviceSName from Devices where DeviceId=?")
                    cmd.Parameters.AddWithValue("@DeviceId", objDeviceLogs.DeviceId)
                    Dim dt As New DataTable
                    MyTableFill(cmd, dt)
                    If dt.Rows.Count > 0 Then
                        sSerialNumb = "" & dt.Rows(0).Item("SerialNumber").ToString
                        sDeviceShortName = "" & dt.Rows(0).Item("DeviceSName").ToString
                    End If
                    UploadLogsToParallelDatabase(objDeviceLogs, oParallelDatabaseDetails, sSerialNumb, sDeviceShortName)
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Reads the one ParallelDatabaseDetails row that UpdateParallelDatabaseDetails keeps, on
        ''' the open shared connection; Nothing when there is none. SerialNumber and
        ''' VerificationMode are the columns of SerialNumb and VerifyMode.
        ''' </summary>
        Private Shared Function GetParallelDatabaseSettings() As ParallelDatabaseDetails
            Dim dt As New DataTable
            MyTableFill(New OleDbCommand("Select * from ParallelDatabaseDetails"), dt)
            If dt.Rows.Count = 0 Then Return Nothing
            Dim dr As DataRow = dt.Rows(0)
            Dim o As New ParallelDatabaseDetails
            o.IsParallelDatabaseDowload = CInt(Val("" & dr("IsParallelDatabaseDowload").ToString))
            o.DatabaseType = "" & dr("DatabaseType").ToString
            o.Service = "" & dr("Service").ToString
            o.Port = "" & dr("Port").ToString
            o.ServerName = "" & dr("ServerName").ToString
            o.DatabaseName = "" & dr("DatabaseName").ToString
            o.DatabaseUserName = "" & dr("DatabaseUserName").ToString
            o.DatabasePassword = "" & dr("DatabasePassword").ToString
            o.TableName = "" & dr("TableName").ToString
            o.EmployeeCode = "" & dr("EmployeeCode").ToString
            o.EmployeeCodeInDevice = "" & dr("EmployeeCodeInDevice").ToString
            o.LogDate = "" & dr("LogDate").ToString
            o.LogDateFormat = "" & dr("LogDateFormat").ToString
            o.LogTime = "" & dr("LogTime").ToString
            o.LogTimeFormat = "" & dr("LogTimeFormat").ToString
            o.LogDateTime = "" & dr("LogDateTime").ToString
            o.LogDateTimeFormat = "" & dr("LogDateTimeFormat").ToString
            o.Direction = "" & dr("Direction").ToString
            o.InValue = "" & dr("InValue").ToString
            o.OutValue = "" & dr("OutValue").ToString
            o.WorkCode = "" & dr("WorkCode").ToString
            o.SerialNumb = "" & dr("SerialNumber").ToString
            o.DeviceShortName = "" & dr("DeviceShortName").ToString
            o.VerifyMode = "" & dr("VerificationMode").ToString
            o.AttPhoto = "" & dr("AttPhoto").ToString
            o.DownloadDate = "" & dr("DownloadDate").ToString
            o.DownloadDateFormat = "" & dr("DownloadDateFormat").ToString
            o.DeviceId = "" & dr("DeviceId").ToString
            o.IsReservedField1 = CInt(Val("" & dr("IsReservedField1").ToString))
            o.ReservedField1 = "" & dr("ReservedField1").ToString
            o.ReservedField1Value = "" & dr("ReservedField1Value").ToString
            o.IsReservedField2 = CInt(Val("" & dr("IsReservedField2").ToString))
            o.ReservedField2 = "" & dr("ReservedField2").ToString
            o.ReservedField2Value = "" & dr("ReservedField2Value").ToString
            Return o
        End Function

        ''' <summary>
        ''' Runs the duplicate check on the MySQL parallel database through ODBC and the insert only
        ''' when it finds no row, as AddAttendanceLogsToParallelMySqlDatabase does without its
        ''' delete. Failures go to objError.Message.
        ''' </summary>
        Public Shared Sub AddDeviceLogsToParallelMySqlDatabase(ByVal InsertQuery As String, ByVal DuplicacyCheckQuery As String, ByVal strConnectionString As String, ByRef objError As ErrorObj)
            Dim OdbcConnection As OdbcConnection = New OdbcConnection
            Dim OdbcCommand As OdbcCommand = New OdbcCommand
            Dim OdbcReader As OdbcDataReader

            OdbcConnection.ConnectionString = strConnectionString
            Try
                OdbcConnection.Open()
                OdbcCommand.Connection = OdbcConnection
                OdbcCommand.CommandType = CommandType.Text
                OdbcCommand.CommandText = DuplicacyCheckQuery
                OdbcReader = OdbcCommand.ExecuteReader
                Dim IsRecordExist As Boolean = OdbcReader.Read
                OdbcReader.Close()
                If Not IsRecordExist Then
                    OdbcCommand = New OdbcCommand
                    OdbcCommand.Connection = OdbcConnection
                    OdbcCommand.CommandType = CommandType.Text
                    OdbcCommand.CommandText = InsertQuery
                    OdbcCommand.ExecuteNonQuery()
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Try
                    OdbcConnection.Close()
                    OdbcConnection.Dispose()
                Catch ex As Exception
                End Try
            End Try
        End Sub

        ''' <summary>
        ''' The OLE DB form of AddDeviceLogsToParallelMySqlDatabase, for the Oracle and SQL Server
        ''' parallel databases.
        ''' </summary>
        Public Shared Sub AddDeviceLogsToParallelDatabase(ByVal InsertQuery As String, ByVal DuplicacyCheckQuery As String, ByVal strConnectionString As String, ByRef objError As ErrorObj)
            Dim OleDbConnection As OleDbConnection = New OleDbConnection
            Dim OleDbCommand As OleDbCommand = New OleDbCommand
            Dim OleDbReader As OleDbDataReader

            OleDbConnection.ConnectionString = strConnectionString
            Try
                OleDbConnection.Open()
                OleDbCommand.Connection = OleDbConnection
                OleDbCommand.CommandType = CommandType.Text
                OleDbCommand.CommandText = DuplicacyCheckQuery
                OleDbReader = OleDbCommand.ExecuteReader
                Dim IsRecordExist As Boolean = OleDbReader.Read
                OleDbReader.Close()
                If Not IsRecordExist Then
                    OleDbCommand = New OleDbCommand
                    OleDbCommand.Connection = OleDbConnection
                    OleDbCommand.CommandType = CommandType.Text
                    OleDbCommand.CommandText = InsertQuery
                    OleDbCommand.ExecuteNonQuery()
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Try
                    OleDbConnection.Close()
                    OleDbConnection.Dispose()
                Catch ex As Exception
                End Try
            End Try
        End Sub

        ''' <summary>
        ''' Writes a punch photo to the MySQL parallel database through ODBC. InsertCommand holds
        ''' the mapped columns with their values bound under "@" and the column name, the photo
        ''' among them as the one Byte() value. When DuplicacyCheckQuery ("Select 1 from T where
        ''' ...") finds the punch, only the photo column of that row is updated; otherwise the whole
        ''' row is inserted. Failures go to objError.Message.
        ''' </summary>
        Public Shared Sub UpdateAttPhotoToParallelMySqlDatabase(ByVal InsertCommand As OdbcCommand, ByVal DuplicacyCheckQuery As String, ByVal strConnectionString As String, ByRef objError As ErrorObj)
            Dim OdbcConnection As OdbcConnection = New OdbcConnection
            Dim OdbcCommand As OdbcCommand = New OdbcCommand
            Dim OdbcReader As OdbcDataReader

            OdbcConnection.ConnectionString = strConnectionString
            Try
                OdbcConnection.Open()
                OdbcCommand.Connection = OdbcConnection
                OdbcCommand.CommandType = CommandType.Text
                OdbcCommand.CommandText = DuplicacyCheckQuery
                OdbcReader = OdbcCommand.ExecuteReader
                Dim IsRecordExist As Boolean = OdbcReader.Read
                OdbcReader.Close()
                If IsRecordExist Then
                    Dim PhotoColumn As String = ""
                    For Each Column As String In InsertColumns(InsertCommand.CommandText)
                        Try
                            If TypeOf InsertCommand.Parameters("@" & Column).Value Is Byte() Then PhotoColumn = Column
                        Catch ex As Exception
                        End Try
                    Next
                    If PhotoColumn = "" Then Exit Try
                    OdbcCommand = New OdbcCommand(PhotoUpdateQuery(DuplicacyCheckQuery, PhotoColumn), OdbcConnection)
                    OdbcCommand.Parameters.AddWithValue("@" & PhotoColumn, InsertCommand.Parameters("@" & PhotoColumn).Value)
                Else
                    OdbcCommand = InsertCommand
                    OdbcCommand.Connection = OdbcConnection
                End If
                OdbcCommand.CommandType = CommandType.Text
                OdbcCommand.ExecuteNonQuery()
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Try
                    OdbcConnection.Close()
                    OdbcConnection.Dispose()
                Catch ex As Exception
                End Try
            End Try
        End Sub

        ''' <summary>
        ''' The OLE DB form of UpdateAttPhotoToParallelMySqlDatabase, for the Oracle and SQL Server
        ''' parallel databases.
        ''' </summary>
        Public Shared Sub UpdateAttPhotoToParallelDatabase(ByVal InsertCommand As OleDbCommand, ByVal DuplicacyCheckQuery As String, ByVal strConnectionString As String, ByRef objError As ErrorObj)
            Dim OleDbConnection As OleDbConnection = New OleDbConnection
            Dim OleDbCommand As OleDbCommand = New OleDbCommand
            Dim OleDbReader As OleDbDataReader

            OleDbConnection.ConnectionString = strConnectionString
            Try
                OleDbConnection.Open()
                OleDbCommand.Connection = OleDbConnection
                OleDbCommand.CommandType = CommandType.Text
                OleDbCommand.CommandText = DuplicacyCheckQuery
                OleDbReader = OleDbCommand.ExecuteReader
                Dim IsRecordExist As Boolean = OleDbReader.Read
                OleDbReader.Close()
                If IsRecordExist Then
                    Dim PhotoColumn As String = ""
                    For Each Column As String In InsertColumns(InsertCommand.CommandText)
                        Try
                            If TypeOf InsertCommand.Parameters("@" & Column).Value Is Byte() Then PhotoColumn = Column
                        Catch ex As Exception
                        End Try
                    Next
                    If PhotoColumn = "" Then Exit Try
                    OleDbCommand = New OleDbCommand(PhotoUpdateQuery(DuplicacyCheckQuery, PhotoColumn), OleDbConnection)
                    OleDbCommand.Parameters.AddWithValue("@" & PhotoColumn, InsertCommand.Parameters("@" & PhotoColumn).Value)
                Else
                    OleDbCommand = InsertCommand
                    OleDbCommand.Connection = OleDbConnection
                End If
                OleDbCommand.CommandType = CommandType.Text
                OleDbCommand.ExecuteNonQuery()
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Try
                    OleDbConnection.Close()
                    OleDbConnection.Dispose()
                Catch ex As Exception
                End Try
            End Try
        End Sub

        ''' <summary>
        ''' The column names of "Insert Into T(A,B) Values(?,?) ": A and B.
        ''' </summary>
        Private Shared Function InsertColumns(ByVal InsertQuery As String) As String()
            Dim intStart As Integer = InsertQuery.IndexOf("(") + 1
            Return InsertQuery.Substring(intStart, InsertQuery.IndexOf(")") - intStart).Split(","c)
        End Function

        ''' <summary>
        ''' Turns "Select 1 from T where ..." into "Update T set Photo=? where ...".
        ''' </summary>
        Private Shared Function PhotoUpdateQuery(ByVal DuplicacyCheckQuery As String, ByVal PhotoColumn As String) As String
            Return "Update " & DuplicacyCheckQuery.Substring("Select 1 from ".Length).Replace(" where ", " set " & PhotoColumn & "=? where ")
        End Function
    End Class
End Namespace
