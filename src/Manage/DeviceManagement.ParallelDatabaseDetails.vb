' Stores and reads a device-punch configuration and derives a punch direction from existing logs.
' GetLastDirection counts a user's earlier punches on the same day, first in DeviceLogs and then,
' if none are found, in a per-month DeviceLogs table, and turns the count's parity into "in" or
' "out". UpdateParallelDatabaseDetails validates a ParallelDatabaseDetails object, doubles the
' single quotes in its text fields, and then inserts it when the ParallelDatabaseDetails table is
' empty or overwrites the existing rows otherwise. Both methods open the connection with setupDB,
' close it with UnloadDB in a Finally block, and report failures through objError.Message rather
' than by throwing.
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Utilities
Imports eTimeTrackLiteLibrary.Data.Management
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data.Transaction
Imports eTimeTrackLiteLibrary.Data.Collection
Imports eTimeTrackLiteLibrary.Data.Modules
Imports System.IO.Ports

Namespace Manage
Partial Public Class DeviceManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Returns "out" when the user has an even number of punches earlier on Logdate's day and "in"
    ''' when the number is odd. It returns an empty string if an exception escapes the outer Try,
    ''' for example from setupDB or the main query.
    ''' </summary>
    Public Overloads Shared Function GetLastDirection(ByVal Logdate As Date, ByVal UserId As String, ByRef objError As ErrorObj) As String
        Dim Direction As String = ""
        Try
            setupDB()
            Dim upcount As Integer = 0
            Dim mycmd As OleDbCommand = New OleDbCommand
            ' Counts the punches from midnight of Logdate's day up to, but not including,
            ' Logdate's own time, so the punch being classified is never counted. Access-style #
            ' delimiters wrap the date literals. UserId is quoted with its single quotes doubled.
            mycmd.CommandText = "select Count(DeviceLogId) as DeviceLogId from  DeviceLogs where LogDate >= #" & Logdate.ToString("yyyy-MM-dd") & " 00:00# and LogDate < #" & Logdate.ToString("yyyy-MM-dd HH:mm:ss") & "# and UserId='" & Replace(UserId, "'", "''") & "'"
            Dim mytable As DataTable = New DataTable
            MyTableFill(mycmd, mytable)
            If mytable.Rows.Count > 0 Then
                upcount = CInt(mytable.Rows(0)("DeviceLogId"))
            End If
            ' The monthly table is queried only when the main table has no punches. When
            ' DeviceLogs has any, its count alone decides the result, and the two counts are never
            ' added together.
            If upcount = 0 Then
                ' No punch in the main table: the day's punches may stand in the monthly table.
                ' Any error from it, including a missing table, is swallowed here. upcount then
                ' stays 0 and the result is "out".
                Try
                    ' The month has no leading zero. For month 3 the name is DeviceLogs_3_
                    ' followed by the four-digit year.
                    Dim DeviceLogs As String = "DeviceLogs_" & Logdate.Month.ToString & "_" & Logdate.Year.ToString
                    mycmd.CommandText = "select Count(DeviceLogId) as DeviceLogId from  " & DeviceLogs & " where LogDate >= #" & Logdate.ToString("yyyy-MM-dd") & " 00:00# and LogDate < #" & Logdate.ToString("yyyy-MM-dd HH:mm:ss") & "# and UserId='" & Replace(UserId, "'", "''") & "'"
                    mytable = New DataTable
                    MyTableFill(mycmd, mytable)
                    If mytable.Rows.Count > 0 Then
                        upcount = CInt(mytable.Rows(0)("DeviceLogId"))
                    End If
                Catch ex As Exception

                End Try
            End If
            ' Worked example: no earlier punches gives 0, which is even, so the result is "out".
            ' One earlier punch gives 1, which is odd, so the result is "in". Two earlier punches
            ' give "out" again.
            If upcount Mod 2 = 0 Then
                Direction = "out"
            Else
                Direction = "in"
            End If
        Catch ex As Exception
            ' Direction is not assigned on this path, so the caller receives "" together with the
            ' error message.
            objError.Message = ex.Message
        Finally
            ' This always runs, on success and on error, so the connection opened by setupDB is
            ' released.
            UnloadDB(True)
        End Try
        Return Direction
    End Function
    ''' <summary>
    ''' Saves one configuration record. The parameter is ByRef and its string fields are rewritten
    ''' in place, so after the call the caller's object holds the quote-doubled values. On success
    ''' objError.Message is left as set by validation.
    ''' </summary>
    Public Shared Sub UpdateParallelDatabaseDetails(ByRef ObjParallelDatabaseDetails As ParallelDatabaseDetails, ByRef objError As ErrorObj)
        Try
            ' A non-empty validation message ends the method before any database work. Exit Sub
            ' inside the Try still passes through Finally, so UnloadDB(False) runs even though
            ' setupDB was not called.
            objError.Message = ValidateParallelDatabaseDetails(ObjParallelDatabaseDetails)
            If objError.Message <> "" Then
                Exit Sub
            End If
            setupDB()
            Dim cmd As OleDbCommand
            ' Each single quote is doubled so the value can sit inside the quoted SQL literals
            ' built below; for example O'Brien becomes O''Brien. If any of these fields is
            ' Nothing, Replace throws and the Catch reports the error, leaving the fields before
            ' it already changed.
            ObjParallelDatabaseDetails.Service = ObjParallelDatabaseDetails.Service.Replace("'", "''")
            ObjParallelDatabaseDetails.Port = ObjParallelDatabaseDetails.Port.Replace("'", "''")
            ObjParallelDatabaseDetails.ServerName = ObjParallelDatabaseDetails.ServerName.Replace("'", "''")
            ObjParallelDatabaseDetails.DatabaseUserName = ObjParallelDatabaseDetails.DatabaseUserName.Replace("'", "''")
            ObjParallelDatabaseDetails.AttPhoto = ObjParallelDatabaseDetails.AttPhoto.Replace("'", "''")
            ObjParallelDatabaseDetails.DatabaseName = ObjParallelDatabaseDetails.DatabaseName.Replace("'", "''")
            ObjParallelDatabaseDetails.DatabasePassword = ObjParallelDatabaseDetails.DatabasePassword.Replace("'", "''")
            ObjParallelDatabaseDetails.DatabaseType = ObjParallelDatabaseDetails.DatabaseType.Replace("'", "''")
            ObjParallelDatabaseDetails.DeviceShortName = ObjParallelDatabaseDetails.DeviceShortName.Replace("'", "''")
            ObjParallelDatabaseDetails.Direction = ObjParallelDatabaseDetails.Direction.Replace("'", "''")
            ObjParallelDatabaseDetails.DownloadDate = ObjParallelDatabaseDetails.DownloadDate.Replace("'", "''")
            ObjParallelDatabaseDetails.DownloadDateFormat = ObjParallelDatabaseDetails.DownloadDateFormat.Replace("'", "''")
            ObjParallelDatabaseDetails.EmployeeCode = ObjParallelDatabaseDetails.EmployeeCode.Replace("'", "''")
            ObjParallelDatabaseDetails.EmployeeCodeInDevice = ObjParallelDatabaseDetails.EmployeeCodeInDevice.Replace("'", "''")
            ObjParallelDatabaseDetails.InValue = ObjParallelDatabaseDetails.InValue.Replace("'", "''")
            ObjParallelDatabaseDetails.LogDate = ObjParallelDatabaseDetails.LogDate.Replace("'", "''")
            ObjParallelDatabaseDetails.LogDate2 = ObjParallelDatabaseDetails.LogDate2.Replace("'", "''")
            ObjParallelDatabaseDetails.LogDate2Format = ObjParallelDatabaseDetails.LogDate2Format.Replace("'", "''")
            ObjParallelDatabaseDetails.LogDateFormat = ObjParallelDatabaseDetails.LogDateFormat.Replace("'", "''")
            ObjParallelDatabaseDetails.LogDateTime = ObjParallelDatabaseDetails.LogDateTime.Replace("'", "''")
            ObjParallelDatabaseDetails.LogDateTime2 = ObjParallelDatabaseDetails.LogDateTime2.Replace("'", "''")
            ObjParallelDatabaseDetails.LogDateTime2Format = ObjParallelDatabaseDetails.LogDateTime2Format.Replace("'", "''")
            ObjParallelDatabaseDetails.LogDateTimeFormat = ObjParallelDatabaseDetails.LogDateTimeFormat.Replace("'", "''")
            ObjParallelDatabaseDetails.LogTime = ObjParallelDatabaseDetails.LogTime.Replace("'", "''")
            ObjParallelDatabaseDetails.LogTime2 = ObjParallelDatabaseDetails.LogTime2.Replace("'", "''")
            ObjParallelDatabaseDetails.LogTime2Format = ObjParallelDatabaseDetails.LogTime2Format.Replace("'", "''")
            ObjParallelDatabaseDetails.LogTimeFormat = ObjParallelDatabaseDetails.LogTimeFormat.Replace("'", "''")
            ObjParallelDatabaseDetails.OutValue = ObjParallelDatabaseDetails.OutValue.Replace("'", "''")
            ObjParallelDatabaseDetails.ReservedField1 = ObjParallelDatabaseDetails.ReservedField1.Replace("'", "''")
            ObjParallelDatabaseDetails.ReservedField1Value = ObjParallelDatabaseDetails.ReservedField1Value.Replace("'", "''")
            ObjParallelDatabaseDetails.ReservedField2 = ObjParallelDatabaseDetails.ReservedField2.Replace("'", "''")
            ObjParallelDatabaseDetails.ReservedField2Value = ObjParallelDatabaseDetails.ReservedField2Value.Replace("'", "''")
            ObjParallelDatabaseDetails.SerialNumb = ObjParallelDatabaseDetails.SerialNumb.Replace("'", "''")
            ObjParallelDatabaseDetails.TableName = ObjParallelDatabaseDetails.TableName.Replace("'", "''")
            ObjParallelDatabaseDetails.VerifyMode = ObjParallelDatabaseDetails.VerifyMode.Replace("'", "''")
            ObjParallelDatabaseDetails.WorkCode = ObjParallelDatabaseDetails.WorkCode.Replace("'", "''")
            ObjParallelDatabaseDetails.DeviceId = ObjParallelDatabaseDetails.DeviceId.Replace("'", "''")
            ' The row count chooses between insert and update. The table is handled as holding one
            ' settings record rather than one record per device.
            cmd = New OleDbCommand("select count(*) as count1 from ParallelDatabaseDetails")

            Dim mytable As DataTable = New DataTable
            MyTableFill(cmd, mytable)
            If mytable.Rows.Count > 0 Then
                ' The count is read as text and converted with CDbl, so any numeric type the
                ' provider returns works. Only an exact zero leads to the insert.
                If CDbl(mytable.Rows(0)("count1").ToString()) = 0 Then
                    ' Values are listed in the same order as the columns, so adding a field means
                    ' adding it in both places at matching positions. SerialNumb goes to column
                    ' SerialNumber and VerifyMode to VerificationMode. IsReservedField1,
                    ' IsReservedField2 and IsParallelDatabaseDowload are concatenated without
                    ' quotes, so their string form must already be a literal the database accepts.
                    Dim sqlStr As String = "Insert Into ParallelDatabaseDetails(DatabaseName,DatabasePassword,DatabaseType,DatabaseUserName,Direction,EmployeeCode,EmployeeCodeInDevice,IsReservedField1,IsReservedField2,LogDate,Port,ReservedField1,ReservedField1Value,ReservedField2,ReservedField2Value,Service,ServerName,TableName,WorkCode,IsParallelDatabaseDowload,LogTime,LogDateTime,LogTimeFormat,LogDateTimeFormat,LogDateFormat,InValue,OutValue,SerialNumber,DeviceShortName,VerificationMode,AttPhoto,DownloadDate,DownloadDateFormat,DeviceId,LogDateTime2,LogDateTime2Format,LogDate2,LogDate2Format,LogTime2,LogTime2Format) values('" & ObjParallelDatabaseDetails.DatabaseName & "','" & ObjParallelDatabaseDetails.DatabasePassword & "','" & ObjParallelDatabaseDetails.DatabaseType & "','" & ObjParallelDatabaseDetails.DatabaseUserName & "','" & ObjParallelDatabaseDetails.Direction & "','" & ObjParallelDatabaseDetails.EmployeeCode & "','" & ObjParallelDatabaseDetails.EmployeeCodeInDevice & "'," & ObjParallelDatabaseDetails.IsReservedField1 & "," & ObjParallelDatabaseDetails.IsReservedField2 & ",'" & ObjParallelDatabaseDetails.LogDate & "','" & ObjParallelDatabaseDetails.Port & "','" & ObjParallelDatabaseDetails.ReservedField1 & "','" & ObjParallelDatabaseDetails.ReservedField1Value & "','" & ObjParallelDatabaseDetails.ReservedField2 & "','" & ObjParallelDatabaseDetails.ReservedField2Value & "','" & ObjParallelDatabaseDetails.Service & "','" & ObjParallelDatabaseDetails.ServerName & "','" & ObjParallelDatabaseDetails.TableName & "','" & ObjParallelDatabaseDetails.WorkCode & "'," & ObjParallelDatabaseDetails.IsParallelDatabaseDowload & ",'" & ObjParallelDatabaseDetails.LogTime & "','" & ObjParallelDatabaseDetails.LogDateTime & "','" & ObjParallelDatabaseDetails.LogTimeFormat & "','" & ObjParallelDatabaseDetails.LogDateTimeFormat & "','" & ObjParallelDatabaseDetails.LogDateFormat & "','" & ObjParallelDatabaseDetails.InValue & "','" & ObjParallelDatabaseDetails.OutValue & "','" & ObjParallelDatabaseDetails.SerialNumb & "','" & ObjParallelDatabaseDetails.DeviceShortName & "','" & ObjParallelDatabaseDetails.VerifyMode & "','" & ObjParallelDatabaseDetails.AttPhoto & "','" & ObjParallelDatabaseDetails.DownloadDate & "','" & ObjParallelDatabaseDetails.DownloadDateFormat & "','" & ObjParallelDatabaseDetails.DeviceId & "','" & ObjParallelDatabaseDetails.LogDateTime2 & "','" & ObjParallelDatabaseDetails.LogDateTime2Format & "','" & ObjParallelDatabaseDetails.LogDate2 & "','" & ObjParallelDatabaseDetails.LogDate2Format & "','" & ObjParallelDatabaseDetails.LogTime2 & "','" & ObjParallelDatabaseDetails.LogTime2Format & "')"
                    cmd = New OleDbCommand(sqlStr)
                    MyExecuteNonQuery(cmd)
                Else
                    ' There is no WHERE clause, so every existing row receives these values. With
                    ' the usual single row, this overwrites the stored settings. The same unquoted
                    ' handling applies to the three Is fields here as in the insert.
                    Dim sqlStr As String = "Update ParallelDatabaseDetails set DatabaseName = '" & ObjParallelDatabaseDetails.DatabaseName & "', DatabasePassword='" & ObjParallelDatabaseDetails.DatabasePassword & "',DatabaseType='" & ObjParallelDatabaseDetails.DatabaseType & "',DatabaseUserName='" & ObjParallelDatabaseDetails.DatabaseUserName & "',Direction='" & ObjParallelDatabaseDetails.Direction & "',EmployeeCode='" & ObjParallelDatabaseDetails.EmployeeCode & "',EmployeeCodeInDevice='" & ObjParallelDatabaseDetails.EmployeeCodeInDevice & "',IsReservedField1=" & ObjParallelDatabaseDetails.IsReservedField1 & ",IsReservedField2= " & ObjParallelDatabaseDetails.IsReservedField2 & ",LogDate= '" & ObjParallelDatabaseDetails.LogDate & "',Port = '" & ObjParallelDatabaseDetails.Port & "',ReservedField1='" & ObjParallelDatabaseDetails.ReservedField1 & "',ReservedField1Value='" & ObjParallelDatabaseDetails.ReservedField1Value & "', ReservedField2='" & ObjParallelDatabaseDetails.ReservedField2 & "',ReservedField2Value='" & ObjParallelDatabaseDetails.ReservedField2Value & "',ServerName='" & ObjParallelDatabaseDetails.ServerName & "',Service='" & ObjParallelDatabaseDetails.Service & "',TableName='" & ObjParallelDatabaseDetails.TableName & "',WorkCode='" & ObjParallelDatabaseDetails.WorkCode & "',IsParallelDatabaseDowload=" & ObjParallelDatabaseDetails.IsParallelDatabaseDowload & ",LogTime='" & ObjParallelDatabaseDetails.LogTime & "',LogDateTime='" & ObjParallelDatabaseDetails.LogDateTime & "',LogTimeFormat='" & ObjParallelDatabaseDetails.LogTimeFormat & "',LogDateTimeFormat='" & ObjParallelDatabaseDetails.LogDateTimeFormat & "',LogDateFormat='" & ObjParallelDatabaseDetails.LogDateFormat & "',InValue='" & ObjParallelDatabaseDetails.InValue & "',OutValue='" & ObjParallelDatabaseDetails.OutValue & "',SerialNumber='" & ObjParallelDatabaseDetails.SerialNumb & "',DeviceShortName='" & ObjParallelDatabaseDetails.DeviceShortName & "',VerificationMode='" & ObjParallelDatabaseDetails.VerifyMode & "',AttPhoto='" & ObjParallelDatabaseDetails.AttPhoto & "',DownloadDate='" & ObjParallelDatabaseDetails.DownloadDate & "',DownloadDateFormat='" & ObjParallelDatabaseDetails.DownloadDateFormat & "',DeviceId='" & ObjParallelDatabaseDetails.DeviceId & "',LogDateTime2='" & ObjParallelDatabaseDetails.LogDateTime2 & "',LogDateTime2Format='" & ObjParallelDatabaseDetails.LogDateTime2Format & "',LogDate2='" & ObjParallelDatabaseDetails.LogDate2 & "',LogDate2Format='" & ObjParallelDatabaseDetails.LogDate2Format & "',LogTime2='" & ObjParallelDatabaseDetails.LogTime2 & "',LogTime2Format='" & ObjParallelDatabaseDetails.LogTime2Format & "' "
                    cmd = New OleDbCommand(sqlStr)
                    MyExecuteNonQuery(cmd)
                End If
            End If
        Catch ex As Exception
            ' Any exception from the queries or from the quote doubling ends the method here, and
            ' its text is passed back through objError.Message.
            objError.Message = ex.Message
        Finally
            ' Runs on every exit path, including the early return after failed validation.
            UnloadDB(False)
        End Try
    End Sub

End Class
End Namespace
