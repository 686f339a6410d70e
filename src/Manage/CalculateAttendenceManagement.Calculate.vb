Imports eTimeTrackLiteLibrary.Data.Common
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    Partial Public Class CalculateAttendenceManagement
        ''' <summary>
        ''' Deletes AttendanceLogs rows whose AttendanceDate lies from FromDate to ToDate, both ends
        ''' included. Only employees with RecordStatus=1 in the listed companies are affected,
        ''' optionally narrowed further by FilterExperession. Failures are not thrown; they come
        ''' back through objError.Message.
        ''' </summary>
        Public Shared Sub DeleteAttendanceLogByFilter(ByVal ObjCompanyIdList As String, ByVal FilterExperession As String, ByVal FromDate As Date, ByVal ToDate As Date, ByRef objError As ErrorObj)
            '' if need to delete attendance log by filters like employee, paybility etc
            Dim OLEAttConnection As OleDbConnection = Nothing
            ' setupDB fills the ByRef connection. The Finally block below closes and disposes it
            ' on both the success and the error path.
            setupDB(OLEAttConnection)
            Try
                Dim objOLECommand As New OleDb.OleDbCommand
                Dim EmployeeIdSQL As String = ""
                ' ObjCompanyIdList goes straight inside IN ( ), so it must already be a
                ' comma-separated id list such as "1,2".
                EmployeeIdSQL = "select EmployeeId from Employees  where RecordStatus=1 and CompanyId In (" + ObjCompanyIdList + ")"
                If FilterExperession <> "" Then
                    ' The filter is appended after " and ", so it must be a bare condition on
                    ' Employees columns with no leading "and".
                    EmployeeIdSQL &= " and " + FilterExperession
                End If

                ' Dates are written as #yyyy-MM-dd# literals, which is the OLE DB Access date
                ' syntax. A one-day delete passes the same date as FromDate and ToDate.
                objOLECommand.CommandText = "Delete  from AttendanceLogs where  EmployeeId in (" & EmployeeIdSQL & ") and AttendanceDate >= #" & FromDate.ToString("yyyy-MM-dd") & "# and AttendanceDate <= #" & ToDate.ToString("yyyy-MM-dd") & "# "
                MyExecuteNonQuery(objOLECommand, OLEAttConnection)

            Catch ex As Exception
                ' The exception is swallowed here, so callers must test objError.Message to learn
                ' that nothing was deleted.
                objError.Message = ex.Message
            Finally
                ' Errors while closing are ignored, for example when setupDB left the connection
                ' as Nothing.
                Try
                    OLEAttConnection.Close()
                    OLEAttConnection.Dispose()
                    OLEAttConnection = Nothing
                Catch ex As Exception

                End Try
            End Try

        End Sub
        ''' <summary>
        ''' Opens one connection that a caller can pass to CalculateEmployeeAttendance for many
        ''' employees and then release with CloseCalculateEmployeeAttendanceConnection.
        ''' </summary>
        Public Shared Function OpenCalculateEmployeeAttendanceConnection() As OleDbConnection
            Dim OLEAttConnection As OleDbConnection = Nothing
            setupDB(OLEAttConnection)
            Return OLEAttConnection
        End Function
        ''' <summary>
        ''' Close and Dispose errors are swallowed, so calling this on an already closed or Nothing
        ''' connection does not throw.
        ''' </summary>
        Public Shared Sub CloseCalculateEmployeeAttendanceConnection(ByVal objOLEAttConnection As OleDbConnection)
            Try
                objOLEAttConnection.Close()
                objOLEAttConnection.Dispose()
                objOLEAttConnection = Nothing
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Recalculates one employee's attendance day by day. It returns "" on success or the error
        ''' text. GlobalDataSet is ByRef: pass Nothing on the first call so duplicates are cleaned
        ''' and the shared tables are loaded. Later calls over the same range can reuse the filled
        ''' set.
        ''' </summary>
        Public Shared Function CalculateEmployeeAttendance(ByVal EmployeeId As Integer, ByVal FromDate As Date, ByVal ToDate As Date, ByRef GlobalDataSet As DataSet, ByVal FilterExpression As String, ByVal objOLEAttConnection As OleDbConnection, Optional ByVal Recalculate As Boolean = True, Optional ByVal RandomCheckPurpose As Boolean = False) As String
            Dim ErrorMessage As String = ""
            Dim Log As String = "EMPLOYEE ID" & EmployeeId & " Begin " & Now.ToString("HH:mm:ss.ffff") & vbNewLine
            ' Processing starts one day early. A request for the 5th to the 7th computes the 4th,
            ' 5th, 6th and 7th, and every later load and insert uses this shifted FromDate.
            FromDate = FromDate.AddDays(-1)
            ' This shared late-streak counter is reset so that a previous employee's streak never
            ' carries into this one.
            ContinousLateCount = 0
            If dsGlobalAttendanceLogs Is Nothing Then
                dsGlobalAttendanceLogs = New DataSet
                GetAttendanceLogEmptyTable(dsGlobalAttendanceLogs)
                Try
                    ' The key (EmployeeId, AttendanceDate) allows only one computed row per
                    ' employee per date. A failure to set it is ignored.
                    Dim arrColPrimaryKey(1) As DataColumn
                    arrColPrimaryKey(0) = dsGlobalAttendanceLogs.Tables(0).Columns("EmployeeId")
                    arrColPrimaryKey(1) = dsGlobalAttendanceLogs.Tables(0).Columns("AttendanceDate")
                    dsGlobalAttendanceLogs.Tables(0).PrimaryKey = arrColPrimaryKey
                Catch ex As Exception
                End Try

            Else
                dsGlobalAttendanceLogs.Tables(0).Rows.Clear()
            End If
            Try


                ' Duplicate attendance and device logs are removed only on the first call, while
                ' GlobalDataSet is still Nothing. Any error from either cleanup returns before
                ' anything is loaded.
                If GlobalDataSet Is Nothing Then
                    Dim ApplyFilterExperession As String = ""
                    Dim objResultError As New ErrorObj
                    DeleteDuplicateAttendanceLogs("AttendanceLogId > 0 " & DatewiseFilterExpressionwithAttdate(ApplyFilterExperession, FromDate, ToDate), objResultError)
                    DeleteDuplicateDeviceLogs("DeviceLogId > 0 " & DatewiseFilterExpressionwithLogdate(ApplyFilterExperession, FromDate, ToDate), objResultError, FromDate, ToDate)
                    If objResultError.Message <> "" Then
                        Return objResultError.Message
                    End If

                End If

                Log &= vbNewLine & "LoadGlobalDataSet Begin: " & Now.ToString("HH:mm:ss.ffff")
                ' LoadGlobalDataSet returns at once when GlobalDataSet is already filled. The
                ' range and filter therefore only matter on the first call.
                LoadGlobalDataSet(GlobalDataSet, FromDate.ToString("yyyy-MM-dd"), ToDate.ToString("yyyy-MM-dd"), FilterExpression, FromDate, ToDate, objOLEAttConnection)
                Log &= vbNewLine & "LoadGlobalDataSet End: " & Now.ToString("HH:mm:ss.ffff")
                Dim dsEmployeeData As New DataSet
                Dim UserId As String = ""

                Log &= vbNewLine & "LoadEmployeeDataSet Begin: " & Now.ToString("HH:mm:ss.ffff")
                LoadEmployeeDataSet(EmployeeId, GlobalDataSet, dsEmployeeData, UserId)
                Log &= vbNewLine & "LoadEmployeeDataSet End: " & Now.ToString("HH:mm:ss.ffff")
                Dim Index As Integer = 0
                Dim objOLECommand As New OleDbCommand
                objOLECommand.CommandText = ""

                Dim dtCurrentDate As Date = FromDate
                While dtCurrentDate <= ToDate
                    Log &= vbNewLine & "Date Begin: " & dtCurrentDate.ToShortDateString & " -----" & Now.ToString("HH:mm:ss.ffff")
                    Dim AttendanceDate As String = dtCurrentDate.ToString("yyyy-MM-dd")
                    If Recalculate = True Then


                        If Recalculate = False AndAlso Index <> 0 Then
                            objOLECommand.CommandText &= Index & ","
                        End If
                        ' The per-day steps run in a fixed order. LoadLocalDataSet builds the
                        ' day's data, IntialializeAttendanceLogs and ProcessAttendanceLogs fill
                        ' objAttendanceLog from it, and SaveAttendanceLogNew receives
                        ' dsGlobalAttendanceLogs for the insert after the loop.
                        Dim objAttendanceLog As New AttendenceLogs
                        objAttendanceLog.EmployeeId = EmployeeId
                        objAttendanceLog.AttendanceDate = AttendanceDate
                        objAttendanceLog.EmployeeCode = UserId
                        Dim dsLocalDataSet As New DataSet
                        Log &= vbNewLine & "LoadLocalDataSet Begin: " & Now.ToString("HH:mm:ss.ffff")

                        LoadLocalDataSet(AttendanceDate, GlobalDataSet, dsEmployeeData, dsLocalDataSet, UserId)
                        Log &= vbNewLine & "LoadLocalDataSet End: " & Now.ToString("HH:mm:ss.ffff")

                        Log &= vbNewLine & "IntialializeAttendanceLogs Begin: " & Now.ToString("HH:mm:ss.ffff")

                        IntialializeAttendanceLogs(objAttendanceLog, GlobalDataSet, dsLocalDataSet, dsGlobalAttendanceLogs)

                        Log &= vbNewLine & "IntialializeAttendanceLogs End: " & Now.ToString("HH:mm:ss.ffff")
                        Log &= vbNewLine & "ProcessAttendanceLogs Begin: " & Now.ToString("HH:mm:ss.ffff")
                        ProcessAttendanceLogs(objAttendanceLog, GlobalDataSet, dsLocalDataSet)


                        Log &= vbNewLine & "ProcessAttendanceLogs End: " & Now.ToString("HH:mm:ss.ffff")
                        Log &= vbNewLine & "SaveAttendanceLogNew Begin: " & Now.ToString("HH:mm:ss.ffff")
                        SaveAttendanceLogNew(objAttendanceLog, dsEmployeeData, RandomCheckPurpose, dsGlobalAttendanceLogs, objOLEAttConnection)
                        Log &= vbNewLine & "SaveAttendanceLogNew End: " & Now.ToString("HH:mm:ss.ffff")
                        dsLocalDataSet.Dispose()
                        dsLocalDataSet = Nothing
                        objAttendanceLog = Nothing
                    End If
                    dtCurrentDate = DateAdd(DateInterval.Day, 1, dtCurrentDate)
                End While
                Dim objInsertError As New ErrorObj
                ' Drops any trailing comma from a comma list held in CommandText before the
                ' command is passed to InsertInToAttendanceLogs.
                objOLECommand.CommandText = objOLECommand.CommandText.TrimEnd(","c)
                Log &= vbNewLine & "InsertInToAttendanceLogs Begin: " & Now.ToString("HH:mm:ss.ffff")
                ' All computed days for this employee are written in one call over the shifted
                ' FromDate to ToDate range. The call is skipped when no rows were produced.
                If dsGlobalAttendanceLogs.Tables(0).Rows.Count > 0 Then
                    InsertInToAttendanceLogs(dsGlobalAttendanceLogs, objInsertError, objOLECommand, FromDate, ToDate, dsEmployeeData, objOLEAttConnection)

                End If
                If objInsertError.Message <> "" Then
                    ErrorMessage = objInsertError.Message
                End If
                Log &= vbNewLine & "InsertInToAttendanceLogs End: " & Now.ToString("HH:mm:ss.ffff")
                Log &= vbNewLine & "LogRecords Begin: " & Now.ToString("HH:mm:ss.ffff")
                ' This employee's punches are removed from the shared LogRecords table, so it
                ' shrinks as employees finish. A later call for the same UserId on this
                ' GlobalDataSet would find no punches.
                Dim drLogs() As DataRow = GlobalDataSet.Tables("LogRecords").Select("UserId='" & UserId & "'")
                For LogIndex As Integer = 0 To drLogs.Length - 1
                    GlobalDataSet.Tables("LogRecords").Rows.Remove(drLogs(LogIndex))
                Next
                Log &= vbNewLine & "LogRecords End: " & Now.ToString("HH:mm:ss.ffff")
                dsEmployeeData.Dispose()
                dsEmployeeData = Nothing
            Catch ex As Exception
                ' The stack trace is appended so the returned text shows where the failure
                ' happened.
                ErrorMessage = ex.Message & vbNewLine & ex.StackTrace
            End Try
            ' The buffer is cleared whether or not an error occurred, so the next call starts with
            ' an empty one.
            dsGlobalAttendanceLogs = Nothing
            Return ErrorMessage
        End Function

    End Class
End Namespace
