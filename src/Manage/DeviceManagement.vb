' Records punches downloaded from attendance devices into month-specific log tables and attaches
' photos to those rows. AddDeviceLogs works out the punch direction from the device's configured
' mode and checks the base DeviceLogs table for the same user and second. It then creates the
' DeviceLogs_month_year table in the active database dialect if needed, inserts the punch and
' trims duplicates. Next it stamps the device's last download time, may send an SMS alert for a
' same-day punch, and hands off to UploadLogsToPunchTimeDetailsTable. UpdateAttendancePhoto writes
' an image into the row that AddDeviceLogs created. Both methods open the shared connection with
' setupDB and release it with UnloadDB in Finally.
Option Strict Off
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Data.Common
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
Partial Public Class DeviceManagement
    Inherits DatabaseConnection


    Public Shared ThreadStatus As String

    Private objErrorObj As New ErrorObj

#Region "Add Functions"
    ''' <summary>
    ''' On success objError is replaced with a fresh ErrorObj. For a punch already stored it carries
    ''' the message "duplicate", and on an unhandled exception it carries the exception text.
    ''' </summary>
    Public Shared Sub AddDeviceLogs(ByRef objDeviceLogs As DeviceLogs, ByRef objError As ErrorObj)
        Try
            Call setupDB()
            Dim AttDirection As String = ""

            ' Reads the direction mode configured for the device that produced the punch; if no
            ' device row exists, AttDirection stays empty.
            Dim cmd1 As New OleDbCommand("Select DeviceDirection from Devices where DeviceId=?")
            cmd1.Parameters.AddWithValue("@DeviceId", objDeviceLogs.DeviceId)
            Dim dt12 As New DataTable
            MyTableFill(cmd1, dt12)

            If dt12.Rows.Count > 0 Then

                Dim DeviceDirection As Object = dt12.Rows(0).Item("DeviceDirection")

                ' With Option Strict Off the Object column is compared to strings by late binding.
                ' "in" and "out" force the direction, "altinout" deliberately leaves it blank, and
                ' "inout" trusts the direction the punch itself reported. Any other value keeps it
                ' empty.
                If DeviceDirection = "in" Then
                    AttDirection = "in"

                ElseIf DeviceDirection = "out" Then
                    AttDirection = "out"

                ElseIf DeviceDirection = "altinout" Then
                    AttDirection = ""

                ElseIf DeviceDirection = "inout" Then
                    AttDirection = objDeviceLogs.DeviceDirection

                End If
            End If

            ' A hit here in the base DeviceLogs table means nothing is inserted and objError
            ' reports "duplicate", but the punch-details upload below still runs.
            Dim cmd As New OleDbCommand("Select 1 from DeviceLogs where UserId=? and LogDate=?")
            cmd.Parameters.AddWithValue("@UserId", Trim(objDeviceLogs.DeviceEmpCode))
            ' The log time is parsed with Convert.ToDateTime under the current culture, so an
            ' unparseable string throws and lands in the outer Catch; it is matched as text to the
            ' second.
            cmd.Parameters.AddWithValue("@LogDate", Convert.ToDateTime(objDeviceLogs.LogDateInString).ToString("yyyy-MM-dd HH:mm:ss"))
            Dim dt As New DataTable
            MyTableFill(cmd, dt)

            If dt.Rows.Count <= 0 Then

                Dim strCreateTable As String = ""
                ' The month is not zero-padded, so month 3 gives DeviceLogs_3_ followed by the
                ' four-digit year, while month 11 gives DeviceLogs_11_ and the year.
                Dim intMonth As Integer = Convert.ToDateTime(objDeviceLogs.LogDateInString).Month
                Dim intYear As Integer = Convert.ToDateTime(objDeviceLogs.LogDateInString).Year
                Dim strTableName As String = intMonth & "_" & intYear
                strTableName = "DeviceLogs_" & strTableName

                ' Creation is attempted for every new punch. When the month table already exists
                ' the CREATE fails, the empty Catch absorbs it, and execution continues to the
                ' existence check and insert.
                Try
                    cmd = New OleDbCommand

                    ' DBTypeCode picks the DDL dialect: "123" uses Oracle syntax (VARCHAR2,
                    ' NUMBER, triggers, dual), "789" is MSSQL, and "319" uses Access/Jet types
                    ' (AUTOINCREMENT, Memo, OLEOBJECT). Any other code creates no table, so the
                    ' later queries need it to exist already.
                    Select Case DBTypeCode
                        Case "123"

                            ' Every dialect keys the table on (UserId, LogDate), so the database
                            ' itself rejects a second row for the same user at the same second.
                            strCreateTable = "CREATE TABLE " & strTableName & " (DeviceLogId NUMBER(10,0) NOT NULL ENABLE, " & _
                                             "DownloadDate  DATE, " & _
                                             "DeviceId NUMBER(10,0), " & _
                                             "UserId VARCHAR2(50) NOT NULL ENABLE," & _
                                             "LogDate DATE NOT NULL ENABLE," & _
                                             "Direction   VARCHAR2(100)," & _
                                             "AttDirection   VARCHAR2(255)," & _
                                             "C1   VARCHAR2(255)," & _
                                             "C2   VARCHAR2(255)," & _
                                             "C3   VARCHAR2(255)," & _
                                             "C4   VARCHAR2(255)," & _
                                             "C5   VARCHAR2(255)," & _
                                             "C6   VARCHAR2(255)," & _
                                             "C7   VARCHAR2(255)," & _
                                             "WorkCode VARCHAR2(100)," & _
                                             "UpdateFlag NUMBER(10,0)," & _
                                             "IsApproved NUMBER(10,0) DEFAULT -1," & _
                                             "EmployeeImage BLOB," & _
                                             "FileName VARCHAR2(255)," & _
                                             "Longitude VARCHAR2(255)," & _
                                             "Latitude VARCHAR2(255)," & _
                                             "CreatedDate DATE," & _
                                             "LastModifiedDate DATE," & _
                                             "LocationAddress VARCHAR2(4000)," & _
                                             "BodyTemperature FLOAT(126) default 0," & _
                                             "IsMaskOn NUMBER(10,0) default 0," & _
                                             "Constraint " & strTableName & "_PK Primary Key (UserId, LogDate))"


                            cmd.CommandText = strCreateTable

                            MyExecuteNonQuery(cmd)


                            ' This Oracle table has no identity column, so the trigger fills
                            ' DeviceLogId with MAX+1 whenever an insert leaves it null, as the
                            ' insert below does.
                            strCreateTable = "CREATE OR REPLACE TRIGGER TGR_" & strTableName.ToUpper() & " BEFORE insert on " & strTableName.ToUpper() & " for each row " & _
                            " WHEN (new.DeviceLogId IS NULL) begin" & _
                            " SELECT (SELECT NVL(MAX(DeviceLogId),0)+1  FROM " & strTableName.ToUpper() & ") INTO   :new.DeviceLogId" & _
                            " FROM   dual;" & _
                            " end;"

                            cmd.CommandText = strCreateTable
                            MyExecuteNonQuery(cmd)

                            ' The trigger is explicitly enabled after it is created so the first
                            ' insert already receives an id.
                            strCreateTable = "ALTER TRIGGER  TGR_" & strTableName.ToUpper() & " ENABLE"

                            cmd.CommandText = strCreateTable
                            MyExecuteNonQuery(cmd)

                        Case "789" 'MSSQL

                            ' IDENTITY(1,1) numbers DeviceLogId on insert, which the duplicate
                            ' cleanup below relies on to order rows.
                            strCreateTable = "CREATE TABLE " & strTableName & " (DeviceLogId int IDENTITY(1,1) NOT NULL, " & _
                                             "DownloadDate  datetime NULL, " & _
                                             "DeviceId int NULL, " & _
                                             "UserId nvarchar(50) NOT NULL," & _
                                             "LogDate datetime NOT NULL," & _
                                              "Direction   nvarchar(100)," & _
                                              "AttDirection   nvarchar(255)," & _
                                             "C1   nvarchar(255)," & _
                                             "C2   nvarchar(255)," & _
                                             "C3   nvarchar(255)," & _
                                             "C4   nvarchar(255)," & _
                                             "C5   nvarchar(255)," & _
                                             "C6   nvarchar(255)," & _
                                             "C7   nvarchar(255)," & _
                                             "WorkCode nvarchar(100)," & _
                                             "UpdateFlag int NULL, " & _
                                             "IsApproved int DEFAULT -1," & _
                                             "EmployeeImage IMAGE," & _
                                             "FileName nvarchar(255)," & _
                                             "Longitude nvarchar(255)," & _
                                             "Latitude nvarchar(255)," & _
                                             "CreatedDate datetime NULL," & _
                                             "LastModifiedDate datetime NULL," & _
                                             "LocationAddress nvarchar(4000)," & _
                                             "BodyTemperature Float DEFAULT 0," & _
                                             "IsMaskOn int DEFAULT 0," & _
                                            "CONSTRAINT [PK_" & strTableName & "_1] PRIMARY KEY CLUSTERED " & _
                                            "([UserId] ASC," & _
                                            "[LogDate] ASC)WITH (PAD_INDEX  = OFF, IGNORE_DUP_KEY = OFF) ON [PRIMARY]" & _
                                            ") ON [PRIMARY] "

                            cmd.CommandText = strCreateTable

                            MyExecuteNonQuery(cmd)
                        Case "319"

                            ' AUTOINCREMENT gives Access the same automatic DeviceLogId the other
                            ' dialects get from IDENTITY or the trigger.
                            strCreateTable = "CREATE TABLE " & strTableName & " (DeviceLogId AUTOINCREMENT Not Null, " & _
                                             "DownloadDate  Datetime, " & _
                                             "DeviceId Number, " & _
                                             "UserId Text(50) Not Null," & _
                                             "LogDate Datetime Not Null," & _
                                             "Direction   Text(100)," & _
                                              "AttDirection   Text(255)," & _
                                             "C1   Text(255)," & _
                                             "C2   Text(255)," & _
                                             "C3   Text(255)," & _
                                             "C4   Text(255)," & _
                                             "C5   Text(255)," & _
                                             "C6   Text(255)," & _
                                             "C7   Text(255)," & _
                                             "WorkCode Text(100)," & _
                                             "UpdateFlag Number, " & _
                                             "IsApproved Number DEFAULT -1," & _
                                             "EmployeeImage OLEOBJECT," & _
                                             "FileName Text(255)," & _
                                             "Longitude Text(255)," & _
                                             "Latitude Text(255)," & _
                                             "CreatedDate Datetime," & _
                                             "LastModifiedDate Datetime," & _
                                             "LocationAddress Memo," & _
                                             "BodyTemperature Number DEFAULT 0," & _
                                             "IsMaskOn Number DEFAULT 0," & _
                                              "Constraint " & strTableName & "_PK Primary Key (UserId, LogDate))"

                            cmd.CommandText = strCreateTable

                            MyExecuteNonQuery(cmd)


                    End Select

                Catch ex As Exception

                    Dim I As Integer = 0


                End Try

                ' A second existence check against the month table, which can already hold the
                ' punch even when the base DeviceLogs table does not.
                cmd = New OleDbCommand("Select count(1) from " & strTableName & " where UserId=? and LogDate=?")
                cmd.Parameters.AddWithValue("@UserId", Trim(objDeviceLogs.DeviceEmpCode))
                cmd.Parameters.AddWithValue("@LogDate", Convert.ToDateTime(objDeviceLogs.LogDateInString).ToString("yyyy-MM-dd HH:mm:ss"))

                Dim IsRecordExist As Boolean = False
                MyExecuteScalar(cmd, IsRecordExist)

                If IsRecordExist = False Then
                    ' OleDb parameters are positional: the names given to AddWithValue are
                    ' ignored, so the order of the calls below must match the order of the ?
                    ' markers. UpdateFlag is fixed at 0 and CreatedDate is the local time embedded
                    ' as literal text.
                    Dim cmd2 As New OleDbCommand("Insert into " & strTableName & " (DeviceId,LogDate,UserId,Direction,DownloadDate,WorkCode,C1,C4,C5,UpdateFlag,CreatedDate) values(" & _
                                            "?,?,?,?,?,?,?,?,?,0,'" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "')")
                    cmd2.Parameters.AddWithValue("@DeviceId", objDeviceLogs.DeviceId)
                    ' Values go in as text through AsText. Direction holds the resolved
                    ' AttDirection, while C1 keeps the raw device-reported direction, C4 the punch
                    ' direction id and C5 the verify mode.
                    cmd2.Parameters.AddWithValue("@LogDate", AsText(objDeviceLogs.LogDateInString))
                    cmd2.Parameters.AddWithValue("@UserId", Trim(objDeviceLogs.DeviceEmpCode))
                    cmd2.Parameters.AddWithValue("@Direction", AsText(AttDirection))
                    cmd2.Parameters.AddWithValue("@DownloadDate", AsText(objDeviceLogs.DownloadDate))
                    cmd2.Parameters.AddWithValue("@WorkCode", AsText(objDeviceLogs.WorkCode))
                    cmd2.Parameters.AddWithValue("@C1", AsText(objDeviceLogs.DeviceDirection))
                    cmd2.Parameters.AddWithValue("@C4", AsText(objDeviceLogs.PunchDirectionId))
                    cmd2.Parameters.AddWithValue("@C5", AsText(objDeviceLogs.VerifyMode))
                    MyExecuteNonQuery(cmd2)

                    ' Rows come newest first, and the loop deletes every row except the last one
                    ' listed, keeping the lowest DeviceLogId. For ids 12, 11 and 10 it deletes 12
                    ' and 11 and keeps 10.
                    Dim cmd3 As New OleDbCommand("Select DeviceLogId from " & strTableName & " where UserId=? and LogDate=? order by DeviceLogId desc")
                    cmd3.Parameters.AddWithValue("@UserId", Trim(objDeviceLogs.DeviceEmpCode))
                    cmd3.Parameters.AddWithValue("@LogDate", Convert.ToDateTime(objDeviceLogs.LogDateInString).ToString("yyyy-MM-dd HH:mm:ss"))
                    Dim dt2 As New DataTable
                    MyTableFill(cmd3, dt2)

                    Dim intCount As Integer = 0
                    If dt2.Rows.Count > 1 Then
                        While intCount < dt2.Rows.Count - 1
                            Dim cmd4 As New OleDbCommand("delete  from " & strTableName & " where DeviceLogId=" & dt2.Rows(intCount).Item("DeviceLogId"))
                            MyExecuteNonQuery(cmd4)
                            intCount += 1
                        End While

                    End If


                    ' The device's LastLogDownloadDate is set to this punch's log time, not to the
                    ' current clock time.
                    Dim cmd5 As New OleDbCommand("Update Devices set LastLogDownloadDate=?  where DeviceId= ?")
                    cmd5.Parameters.AddWithValue("@LastLogDownloadDate", AsText(objDeviceLogs.LogDateInString))
                    cmd5.Parameters.AddWithValue("@DeviceId", objDeviceLogs.DeviceId)
                    MyExecuteNonQuery(cmd5)

                    ' Reaching here means the insert path completed, so any earlier error object
                    ' is discarded.
                    objError = New ErrorObj

                    Dim strContactNo As String = ""
                    Dim strEmployeeCode As String = ""
                    Dim strEmployeeName As String = ""

                    ' Looks up the employee by the code stored in the device; only the first
                    ' matching row is used.
                    Dim cmd6 As New OleDbCommand("Select  EmployeeId,ContactNo,EmployeeCode,EmployeeName From Employees Where EmployeeCodeInDevice=? ")
                    cmd6.Parameters.AddWithValue("@EmployeeCodeInDevice", Trim(objDeviceLogs.DeviceEmpCode))
                    Dim dt3 As New DataTable
                    MyTableFill(cmd6, dt3)

                    If dt3.Rows.Count > 0 Then

                        Try

                            ' If any of these reads throws, for example on a null column, the
                            ' Catch blanks the contact number and fields not yet read stay empty.
                            strContactNo = dt3.Rows(0).Item("ContactNo")

                            ' A contact number of a single space is treated the same as no number.
                            If strContactNo = " " Then strContactNo = ""

                            strEmployeeCode = dt3.Rows(0).Item("EmployeeCode")
                            strEmployeeName = dt3.Rows(0).Item("EmployeeName")

                        Catch ex As Exception
                            strContactNo = ""
                        End Try

                    End If

                    Dim IsAttendanceExistForDay As Boolean = False

                    ' Counts this user's rows in the month table for today's calendar day, using #
                    ' date delimiters and a 00:00 to 23:59 range. The count includes the punch
                    ' just inserted when it falls on today.
                    Dim cmdAtt As New OleDbCommand("Select count(1) from " & strTableName & " where UserId=? and LogDate>=#" & Now.ToString("yyyy-MM-dd") & " 00:00# and LogDate<=#" & Now.ToString("yyyy-MM-dd") & " 23:59#")
                    cmdAtt.Parameters.AddWithValue("@UserId", Trim(objDeviceLogs.DeviceEmpCode))
                    MyExecuteScalarSMS(cmdAtt, IsAttendanceExistForDay)

                    ' strLogDate holds today's date and strCurrentDate the punch's date, so only
                    ' punches dated today trigger an SMS; older logs downloaded later do not.
                    Dim strLogDate As String = Now.ToString("yyyy-MM-dd")
                    Dim strCurrentDate As String = CDate(objDeviceLogs.LogDateInString).ToString("yyyy-MM-dd")


                    If strLogDate = strCurrentDate Then
                        SMSALert(strContactNo, strEmployeeCode, strEmployeeName, objDeviceLogs, IsAttendanceExistForDay, AttDirection)

                    End If
                Else

                    ' Reached when the month table already holds this user and second, so no
                    ' insert and no SMS happen.
                    objError = New ErrorObj
                    objError.Message = "duplicate"
                End If

            Else
                ' Reached when the base DeviceLogs table already holds this punch.
                objError = New ErrorObj
                objError.Message = "duplicate"


            End If

            ' Runs for both new and duplicate punches and is skipped only for the OraOLEDB.Oracle
            ' provider; any exception it raises is ignored so the stored punch stands.
            Try

                If objOLEConnection.Provider <> "OraOLEDB.Oracle" Then

                    Call UploadLogsToPunchTimeDetailsTable(objDeviceLogs, AttDirection, objError)

                End If

            Catch ex As Exception

            End Try

        Catch ex As Exception
            ' The exception text is handed back to the caller instead of propagating.
            objError = New ErrorObj
            objError.Message = ex.Message
            UnloadDB(True)

        Finally
            Call UnloadDB(True)
        End Try

    End Sub
    ''' <summary>
    ''' Writes the photo into the month table chosen from the punch's log date, matching the row by
    ''' trimmed device user code and log time to the second. The table and row must already exist,
    ''' which AddDeviceLogs ensures for that punch.
    ''' </summary>
    Public Shared Sub UpdateAttendancePhoto(ByVal objDeviceLogs As DeviceLogs, ByVal ImageByte As Byte(), ByVal oParallelDatabaseDetails As ParallelDatabaseDetails, ByRef objError As ErrorObj)
        Try
            Call setupDB()

            Dim intMonth As Integer = Convert.ToDateTime(objDeviceLogs.LogDateInString).Month
            Dim intYear As Integer = Convert.ToDateTime(objDeviceLogs.LogDateInString).Year
            Dim strTableName As String = intMonth & "_" & intYear
            strTableName = "DeviceLogs_" & strTableName

            Dim cmd As New OleDbCommand()
            cmd.CommandText = "update " & strTableName & " set EmployeeImage=?,FileName=? where UserId=? and LogDate=?"
            ' Positional OleDb parameters again, so this order must follow the ? markers in the
            ' UPDATE text.
            cmd.Parameters.AddWithValue("@EmployeeImage", ImageByte)
            cmd.Parameters.AddWithValue("@FileName", objDeviceLogs.FileName)
            cmd.Parameters.AddWithValue("@UserId", Trim(objDeviceLogs.DeviceEmpCode))
            cmd.Parameters.AddWithValue("@LogDate", Convert.ToDateTime(objDeviceLogs.LogDateInString).ToString("yyyy-MM-dd HH:mm:ss"))
            MyExecuteNonQuery(cmd)
            cmd.Dispose()

            Try

                ' The photo is also copied to the parallel database only when parallel download is
                ' enabled and the AttPhoto setting is neither empty nor a single space. Failures
                ' there are swallowed so the main update is kept.
                If oParallelDatabaseDetails.IsParallelDatabaseDowload <> ParallelDatabasedowload.No Then
                    If oParallelDatabaseDetails.AttPhoto <> "" And oParallelDatabaseDetails.AttPhoto <> " " Then
                        Call UploadAttPhotoToParallelDatabase(objDeviceLogs, ImageByte, oParallelDatabaseDetails, "")
                    End If
                End If
            Catch ex As Exception

            End Try

        Catch ex As Exception
            ' The error is reported through objError and the connection is released.
            objError = New ErrorObj
            objError.Message = ex.Message
            UnloadDB(True)

        Finally
            UnloadDB(True)
        End Try

    End Sub

    ''' <summary>
    ''' Concatenating with "" turns Nothing into an empty string and any other value into its string
    ''' form, so every parameter passed through here is bound as text.
    ''' </summary>
    Private Shared Function AsText(ByVal value As Object) As String
        Return "" & value
    End Function
#End Region

End Class
End Namespace
