' Gathers unprocessed device punches from the monthly log tables into one DataSet table, and lets
' a caller mark a punch as processed afterwards. GetDeviceLogListForParallelDB steps one month at
' a time, points the log view's SQL at that month's table, and merges the rows into a single
' LogRecords table. Each row carries the name of its source table, which is the TableName that
' UpdateDeviceLogC6 takes. That update sets C6 to '0', so the row no longer passes the C6 filter
' on later reads.
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Utilities.CommonFunctions

Imports System.Data.Common
Imports Microsoft.Win32

Namespace Manage
    Partial Public Class ServiceManagement


        '*************** Logrecords


        Public Shared Sub GetDeviceLogListForParallelDB(ByVal sSource As String, ByVal sPreviousPage As String, ByRef dsDataSet As DataSet, ByVal FromDate1 As Date, ByVal ToDate1 As Date, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)

            Dim cn As OleDbConnection = Nothing
            Dim cmd As OleDbCommand

            Try

                setupDB1(cn, sSource, sPreviousPage)
                cn.Open()

                Dim FromDate As Date = FromDate1
                Dim ToDate As Date = ToDate1

                ' The result table is created before the loop, so a range that yields no rows
                ' still returns an empty LogRecords table; a DataSet that already holds that table
                ' makes Add throw into the outer Catch.
                dsDataSet.Tables.Add("LogRecords")

                ' Both ends are cut to the first of their month, so days are ignored: the 20th of
                ' month 11 to the 5th of month 2 of the next year runs four passes, and an end
                ' month before the start month runs none.
                Do Until CDate(CDate(FromDate.Year & "-" & FromDate.Month).ToString("yyyy-MM")) > CDate(CDate(ToDate.Year & "-" & ToDate.Month).ToString("yyyy-MM"))
                    cmd = New OleDbCommand

                    Dim LogRecordsTableName As String = DatabaseConnection.vw_LogRecords

                    Dim logtable As New DataTable
                    Dim mnth As Integer = Convert.ToDateTime(FromDate).Month
                    Dim yr As Integer = Convert.ToDateTime(FromDate).Year
                    ' The month is not zero-padded, so March gives DeviceLogs_3_ followed by the
                    ' four-digit year.
                    Dim NewtableName As String = CStr(mnth) & "_" & CStr(yr)
                    NewtableName = "DeviceLogs_" & NewtableName
                    LogRecordsTableName = LogRecordsTableName.Replace("DeviceLogs", NewtableName)
                    ' Each pass filters on the whole requested range, not only its own month, and
                    ' keeps only approved employees' rows with C6 null or empty; the 23:59:59
                    ' bound includes the full last day.
                    cmd.CommandText = "select a.*,'" & NewtableName & "' as TableName,Employees.EmployeeCode from  ( " & LogRecordsTableName & " )  a,Employees where a.UserId=Employees.EmployeeCodeInDevice and IsApproved=-1 and a.DeviceId <> '2' and (a.C6 is null or a.C6='')  and  LogDate >= #" & FromDate1.ToString("yyyy-MM-dd") & " 00:00# and LogDate <= #" & ToDate1.ToString("yyyy-MM-dd") & " 23:59:59# "

                    cmd.Connection = cn
                    cmd.CommandText = RefineQueryForWeb(cmd.CommandText, cn)
                    cmd.CommandType = CommandType.Text
                    Dim da As New OleDbDataAdapter
                    da.SelectCommand = cmd
                    ' A month that returns no rows leaves the table empty, so the next month takes
                    ' this branch again.
                    If dsDataSet.Tables("LogRecords").Rows.Count <= 0 Then
                        Try
                            da.Fill(dsDataSet.Tables("LogRecords"))
                            cmd.Dispose()
                            da.Dispose()
                            dsDataSet.Tables("LogRecords").PrimaryKey = New DataColumn() {dsDataSet.Tables("LogRecords").Columns("UserId"), dsDataSet.Tables("LogRecords").Columns("LogDate")}
                        Catch ex As Exception
                        End Try
                    Else
                        ' An error while loading one month is swallowed, so the loop still moves
                        ' on to the later months.
                        Try
                            da.Fill(logtable)
                            cmd.Dispose()
                            da.Dispose()
                            Dim LogTable1 As DataView = logtable.DefaultView
                            For i As Integer = 0 To LogTable1.Count - 1
                                ' A later month's row is copied in only when GetDuplicateLogDetail
                                ' finds no collected row with the same LogDate and UserId, so a
                                ' punch found in several tables appears once.
                                Dim dtrow As DataRow = GetDuplicateLogDetail(LogTable1(i).Item("LogDate"), dsDataSet.Tables("LogRecords"), LogTable1(i).Item("UserId"))
                                If dtrow Is Nothing Then
                                    dsDataSet.Tables("LogRecords").ImportRow(LogTable1(i).Row)
                                End If
                            Next
                        Catch ex As Exception
                        End Try
                    End If

                    ' AddMonths clamps a 31st to the month's last day, but the loop compares only
                    ' year and month, so no month is skipped.
                    FromDate = FromDate.AddMonths(1)
                Loop


            Catch ex As Exception
                objError.Message = ex.Message
                Exit Sub
            Finally
                Try
                    If cn.State <> ConnectionState.Closed Then
                        cn.Close()
                    End If
                    cn.Dispose()
                    cn = Nothing
                Catch exp As Exception

                End Try
            End Try
        End Sub
        ''' <summary>
        ''' Marks one punch as processed by setting C6 to '0' in the given monthly table. Any error
        ''' is passed on to the caller, so a failed update is not silent.
        ''' </summary>
        Public Shared Sub UpdateDeviceLogC6(ByVal sSource As String, ByVal sPreviousPage As String, ByVal DeviceLogId As String, ByVal TableName As String)
            Dim cn As OleDbConnection = Nothing
            Dim cmd As OleDbCommand
            Try
                cmd = New OleDbCommand
                setupDB1(cn, sSource, sPreviousPage)
                cn.Open()
                ' TableName goes into the SQL as given, normally the TableName column returned by
                ' the list query; only DeviceLogId has its quotes doubled.
                cmd.CommandText = "Update " & TableName & " set C6='0' where DeviceLogId='" & Replace(DeviceLogId, "'", "''") & "' "
                cmd.Connection = cn
                cmd.CommandText = RefineQueryForWeb(cmd.CommandText, cn)
                cmd.CommandType = CommandType.Text
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                Throw
            Finally
                Try
                    If cn.State <> ConnectionState.Closed Then
                        cn.Close()
                    End If
                    cn.Dispose()
                    cn = Nothing
                Catch exp As Exception
                End Try
            End Try
        End Sub

    End Class
End Namespace
