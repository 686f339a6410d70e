Option Strict Off
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    Partial Public Class DeviceManagement
        Inherits DatabaseConnection

#Region "Web Services"

        Public Shared Sub AddDeviceLogsForWeb(ByVal objDeviceLogs As DeviceLogs, ByRef objError As ErrorObj)
            ' The connection is declared outside the Try so the Finally block can close and
            ' dispose it whichever step fails.
            Dim objOleDBConnectionAddDeviceLogs As OleDbConnection = Nothing

            Try
                ' The connection set up here is shared by every command in this method, including
                ' the table-creation statements further down.
                setupDB1(objOleDBConnectionAddDeviceLogs)
                objOleDBConnectionAddDeviceLogs.Open()

                Dim SetDirection As String = ""
                ' DeviceId goes through Convert.ToInt64, so only a number is spliced into the SQL;
                ' a non-numeric id throws and ends in the outer Catch.
                Dim objDeviceDirectionCommand As OleDbCommand = New OleDbCommand("Select DeviceDirection from Devices where DeviceId=" & Convert.ToInt64(objDeviceLogs.DeviceId))
                objDeviceDirectionCommand.CommandType = CommandType.Text
                objDeviceDirectionCommand.Connection = objOleDBConnectionAddDeviceLogs
                ' Each query except the CREATE and ALTER statements is passed through
                ' RefineQueryForWeb, together with the open connection, before it runs.
                objDeviceDirectionCommand.CommandText = RefineQueryForWeb(objDeviceDirectionCommand.CommandText, objOleDBConnectionAddDeviceLogs)
                Dim objDeviceDirectionReader As OleDbDataReader = objDeviceDirectionCommand.ExecuteReader()
                ' Direction mapping: "in" and "out" force that value, "altinout" leaves it empty,
                ' and "inout" takes the direction sent with the log. Any other value, or no
                ' matching device row, also leaves SetDirection as "". For example, a device set
                ' to "out" stores "out" even when the punch itself says "in".
                If objDeviceDirectionReader.Read = True Then
                    Dim direction = objDeviceDirectionReader.Item("DeviceDirection")

                    If direction = "in" Then
                        SetDirection = "in"
                    ElseIf direction = "out" Then
                        SetDirection = "out"
                    ElseIf direction = "altinout" Then
                        SetDirection = ""
                    ElseIf direction = "inout" Then
                        SetDirection = objDeviceLogs.DeviceDirection
                    End If

                End If
                objDeviceDirectionCommand.Dispose()
                objDeviceDirectionReader.Close()
                ' The first duplicate check runs against the DeviceLogs table, using the code as
                ' sent (untrimmed, unlike the monthly checks below) and the log date text. Single
                ' quotes are doubled so each value stays inside its literal. A matching row skips
                ' everything else and reports "duplicate".
                Dim objCommand As OleDbCommand = New OleDbCommand("Select 1 from DeviceLogs where UserId='" & Replace(objDeviceLogs.DeviceEmpCode, "'", "''") & "' and LogDate='" & Replace(objDeviceLogs.LogDateInString, "'", "''") & "'")
                objCommand.CommandType = CommandType.Text
                objCommand.Connection = objOleDBConnectionAddDeviceLogs
                objCommand.CommandText = RefineQueryForWeb(objCommand.CommandText, objOleDBConnectionAddDeviceLogs)
                Dim objOleDBDataReader As OleDbDataReader = objCommand.ExecuteReader
                If objOleDBDataReader.Read = False Then
                    Dim blnExists As Boolean
                    ' The command and reader are released here because the same connection is
                    ' reused for the table creation and the queries that follow.
                    objCommand.Dispose()
                    objOleDBDataReader.Close()

                    ' The table name comes from the log date: month 3 and year Y give
                    ' "DeviceLogs_3_Y", with no zero padding on the month. Convert.ToDateTime
                    ' parses LogDateInString with the current culture, and an unparsable date
                    ' throws into the outer Catch.
                    Dim LogMonth As Integer = Convert.ToDateTime(objDeviceLogs.LogDateInString).Month
                    Dim LogYear As Integer = Convert.ToDateTime(objDeviceLogs.LogDateInString).Year
                    Dim DeviceMonthlyLogs As String = LogMonth & "_" & LogYear
                    DeviceMonthlyLogs = "DeviceLogs" & "_" & DeviceMonthlyLogs
                    ' Creation is attempted for every new punch. When the table already exists, or
                    ' the DDL fails for any other reason, the exception is swallowed and the code
                    ' goes on to query the table. For DBTypeCode values other than the three
                    ' cases, nothing is created.
                    Try
                        objCommand = New OleDbCommand
                        Select Case DatabaseConnection.DBTypeCode
                            Case "123"
                                ' In this branch DeviceLogId is a plain NUMBER column. The primary
                                ' key on (UserId, LogDate) rejects a second row with the same key
                                ' at insert time.
                                Dim TableQuery As String = "CREATE TABLE " & DeviceMonthlyLogs & " (DeviceLogId NUMBER(10,0) NOT NULL ENABLE, DownloadDate  DATE, DeviceId NUMBER(10,0), UserId VARCHAR2(50) NOT NULL ENABLE,LogDate DATE NOT NULL ENABLE,Direction   VARCHAR2(100),AttDirection   VARCHAR2(255),C1   VARCHAR2(255),C2   VARCHAR2(255),C3   VARCHAR2(255),C4   VARCHAR2(255),C5   VARCHAR2(255),C6   VARCHAR2(255),C7   VARCHAR2(255),WorkCode VARCHAR2(100),UpdateFlag NUMBER(10,0),IsApproved NUMBER(10,0) DEFAULT -1,EmployeeImage BLOB,FileName VARCHAR2(255),Longitude VARCHAR2(255),Latitude VARCHAR2(255),CreatedDate  DATE, LastModifiedDate  DATE, LocationAddress VARCHAR2(4000),BodyTemperature FLOAT(126) default 0,IsMaskOn NUMBER(10,0) default 0,Constraint " & DeviceMonthlyLogs & "_PK Primary Key (UserId, LogDate))"
                                objCommand.CommandText = TableQuery
                                objCommand.CommandType = CommandType.Text
                                objCommand.Connection = objOleDBConnectionAddDeviceLogs
                                objCommand.ExecuteNonQuery()
                                ' The trigger fills DeviceLogId with the current maximum plus one
                                ' whenever an insert leaves it null, which the insert below always
                                ' does. On an empty table, NVL turns the null MAX into 0, so the
                                ' first id is 1.
                                TableQuery = "CREATE OR REPLACE TRIGGER TGR_" & DeviceMonthlyLogs.ToUpper & " BEFORE insert on " & DeviceMonthlyLogs.ToUpper & " for each row  WHEN (new.DeviceLogId IS NULL) begin SELECT (SELECT NVL(MAX(DeviceLogId),0)+1  FROM " & DeviceMonthlyLogs.ToUpper & ") INTO   :new.DeviceLogId FROM   dual; end;"
                                objCommand.CommandText = TableQuery
                                objCommand.CommandType = CommandType.Text
                                objCommand.Connection = objOleDBConnectionAddDeviceLogs
                                objCommand.ExecuteNonQuery()
                                ' The trigger is explicitly enabled right after it is created or
                                ' replaced.
                                TableQuery = "ALTER TRIGGER  TGR_" & DeviceMonthlyLogs.ToUpper & " ENABLE"
                                objCommand.CommandText = TableQuery
                                objCommand.CommandType = CommandType.Text
                                objCommand.Connection = objOleDBConnectionAddDeviceLogs
                                objCommand.ExecuteNonQuery()
                            Case "789"
                                ' Here DeviceLogId is an IDENTITY(1,1) column, so the insert can
                                ' omit it; the clustered key is again (UserId, LogDate).
                                Dim TableQuery As String = "CREATE TABLE " & DeviceMonthlyLogs & " (DeviceLogId int IDENTITY(1,1) NOT NULL, DownloadDate  datetime NULL, DeviceId int NULL, UserId nvarchar(50) NOT NULL,LogDate datetime NOT NULL,Direction   nvarchar(100),AttDirection   nvarchar(255),C1   nvarchar(255),C2   nvarchar(255),C3   nvarchar(255),C4   nvarchar(255),C5   nvarchar(255),C6   nvarchar(255),C7   nvarchar(255),WorkCode nvarchar(100),UpdateFlag int NULL, IsApproved int DEFAULT -1,EmployeeImage IMAGE,FileName nvarchar(255),Longitude nvarchar(255),Latitude nvarchar(255),CreatedDate  datetime NULL, LastModifiedDate  datetime NULL, LocationAddress nvarchar(4000),BodyTemperature Float DEFAULT 0,IsMaskOn int DEFAULT 0,CONSTRAINT [PK_" & DeviceMonthlyLogs & "_1] PRIMARY KEY CLUSTERED ([UserId] ASC,[LogDate] ASC)WITH (PAD_INDEX  = OFF, IGNORE_DUP_KEY = OFF) ON [PRIMARY]) ON [PRIMARY] "
                                objCommand.CommandText = TableQuery
                                objCommand.CommandType = CommandType.Text
                                objCommand.Connection = objOleDBConnectionAddDeviceLogs
                                objCommand.ExecuteNonQuery()
                            Case "319"
                                ' AUTOINCREMENT supplies DeviceLogId without a trigger; the
                                ' columns and the (UserId, LogDate) key match the other branches.
                                Dim TableQuery As String = "CREATE TABLE " & DeviceMonthlyLogs & " (DeviceLogId AUTOINCREMENT Not Null, DownloadDate  Datetime, DeviceId Number, UserId Text(50) Not Null,LogDate Datetime Not Null,Direction   Text(100),AttDirection   Text(255),C1   Text(255),C2   Text(255),C3   Text(255),C4   Text(255),C5   Text(255),C6   Text(255),C7   Text(255),WorkCode Text(100),UpdateFlag Number, IsApproved Number DEFAULT -1,EmployeeImage OLEOBJECT,FileName Text(255),Longitude Text(255),Latitude Text(255),CreatedDate  Datetime, LastModifiedDate  Datetime, LocationAddress Memo,BodyTemperature Number DEFAULT 0,IsMaskOn Number DEFAULT 0,Constraint " & DeviceMonthlyLogs & "_PK Primary Key (UserId, LogDate))"
                                objCommand.CommandText = TableQuery
                                objCommand.CommandType = CommandType.Text
                                objCommand.Connection = objOleDBConnectionAddDeviceLogs
                                objCommand.ExecuteNonQuery()
                        End Select
                    Catch ex As Exception

                    End Try

                    ' The second duplicate check runs against the month table, this time with the
                    ' employee code trimmed, the same way it is inserted.
                    objCommand = New OleDbCommand("Select 1 from " & DeviceMonthlyLogs & " where UserId='" & Replace(Trim(objDeviceLogs.DeviceEmpCode), "'", "''") & "' and LogDate='" & Replace(objDeviceLogs.LogDateInString, "'", "''") & "'")
                    objCommand.CommandText = RefineQueryForWeb(objCommand.CommandText, objOleDBConnectionAddDeviceLogs)
                    objCommand.CommandType = CommandType.Text
                    objCommand.Connection = objOleDBConnectionAddDeviceLogs
                    ' ExecuteScalar returns Nothing when no row matches. With Option Strict Off,
                    ' that late-bound comparison treats Nothing as zero, so blnExists is False and
                    ' the insert goes ahead.
                    blnExists = objCommand.ExecuteScalar() > 0

                    If blnExists = False Then
                        ' DeviceLogId is omitted so the table fills it. Direction gets the mapped
                        ' SetDirection, while C1 keeps the raw direction from the log, C4 the
                        ' punch direction id and C5 the verify mode. UpdateFlag starts at 0, and
                        ' CreatedDate is the server's local time as yyyy-MM-dd HH:mm:ss.
                        Dim objInsertCommand As OleDbCommand = New OleDbCommand("Insert into " & DeviceMonthlyLogs & "(DeviceId,LogDate,UserId,Direction,DownloadDate,WorkCode,C1,C4,C5,UpdateFlag,CreatedDate) values(" & Convert.ToInt64(objDeviceLogs.DeviceId) & ",'" & Replace(objDeviceLogs.LogDateInString, "'", "''") & "','" & Replace(Trim(objDeviceLogs.DeviceEmpCode), "'", "''") & "','" & Replace(SetDirection, "'", "''") & "','" & Replace(objDeviceLogs.DownloadDate, "'", "''") & "','" & Replace(objDeviceLogs.WorkCode, "'", "''") & "','" & Replace(objDeviceLogs.DeviceDirection, "'", "''") & "','" & Replace(objDeviceLogs.PunchDirectionId, "'", "''") & "','" & Replace(objDeviceLogs.VerifyMode, "'", "''") & "',0,'" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "')")
                        objInsertCommand.CommandType = CommandType.Text
                        objInsertCommand.Connection = objOleDBConnectionAddDeviceLogs
                        objInsertCommand.CommandText = RefineQueryForWeb(objInsertCommand.CommandText, objOleDBConnectionAddDeviceLogs)
                        objInsertCommand.ExecuteNonQuery()

                        objInsertCommand.Dispose()
                        ' Rows for this UserId and LogDate are read in descending id order, so the
                        ' row with the highest DeviceLogId comes first.
                        Dim objSelectCommand As OleDbCommand = New OleDbCommand("Select DeviceLogId from " & DeviceMonthlyLogs & " where UserId='" & Replace(Trim(objDeviceLogs.DeviceEmpCode), "'", "''") & "' and LogDate='" & Replace(objDeviceLogs.LogDateInString, "'", "''") & "'  order by DeviceLogId desc")
                        objSelectCommand.CommandType = CommandType.Text
                        objSelectCommand.Connection = objOleDBConnectionAddDeviceLogs
                        objSelectCommand.CommandText = RefineQueryForWeb(objSelectCommand.CommandText, objOleDBConnectionAddDeviceLogs)
                        Dim objOleDBDataReader1 As OleDbDataReader = objSelectCommand.ExecuteReader
                        ' This first Read consumes the highest-DeviceLogId row, so the loop below
                        ' never deletes that row.
                        objOleDBDataReader1.Read()
                        Dim objOleDBCommand1 As OleDbCommand
                        While objOleDBDataReader1.Read
                            ' A row reached inside the loop is deleted by its DeviceLogId. The
                            ' select command and reader are released before the delete runs on the
                            ' shared connection.
                            objOleDBCommand1 = New OleDbCommand("delete  from " & DeviceMonthlyLogs & " where DeviceLogId=" & objOleDBDataReader1("DeviceLogId"))
                            objOleDBCommand1.CommandType = CommandType.Text
                            objOleDBCommand1.Connection = objOleDBConnectionAddDeviceLogs
                            objSelectCommand.Dispose()
                            objOleDBDataReader1.Close()
                            objOleDBCommand1.CommandText = RefineQueryForWeb(objOleDBCommand1.CommandText, objOleDBConnectionAddDeviceLogs)
                            objOleDBCommand1.ExecuteNonQuery()

                            objOleDBCommand1.Dispose()
                        End While
                        ' Only after a successful insert, the device's LastLogDownloadDate is set
                        ' to this punch's log date text, not to DownloadDate.
                        Dim objUpdateCommand As OleDbCommand = New OleDbCommand("Update Devices set LastLogDownloadDate='" & Replace(objDeviceLogs.LogDateInString, "'", "''") & "'  where DeviceId= " & Convert.ToInt64(objDeviceLogs.DeviceId) & "")
                        objUpdateCommand.CommandType = CommandType.Text
                        objUpdateCommand.Connection = objOleDBConnectionAddDeviceLogs
                        objUpdateCommand.CommandText = RefineQueryForWeb(objUpdateCommand.CommandText, objOleDBConnectionAddDeviceLogs)
                        ' The UPDATE is executed through ExecuteReader, and the reader is closed
                        ' immediately.
                        Dim objOleDBDataReader2 As OleDbDataReader = objUpdateCommand.ExecuteReader
                        objOleDBDataReader2.Close()
                        objUpdateCommand.Dispose()
                        ' Success is signalled by a fresh ErrorObj whose Message is not set here;
                        ' callers tell the outcomes apart by "duplicate" or exception text.
                        objError = New ErrorObj
                    Else
                        objError = New ErrorObj
                        objError.Message = "duplicate"
                    End If
                Else
                    objError = New ErrorObj
                    objError.Message = "duplicate"
                End If
            Catch ex As Exception
                ' Failures such as a bad date or a rejected insert come back to the caller as the
                ' exception message instead of being raised.
                objError = New ErrorObj
                objError.Message = ex.Message
            Finally
                ' Cleanup errors are swallowed so they do not replace the result already placed in
                ' objError.
                Try
                    objOleDBCommand.Dispose()
                    ' The connection is closed only when it is not already Closed, and is then
                    ' disposed.
                    If objOleDBConnectionAddDeviceLogs.State <> ConnectionState.Closed Then
                        objOleDBConnectionAddDeviceLogs.Close()
                    End If
                    objOleDBConnectionAddDeviceLogs.Dispose()
                Catch ex As Exception

                End Try
            End Try
        End Sub

#End Region

    End Class

End Namespace
