' Writes computed daily attendance rows into the AttendanceLogs table, issuing one SQL statement
' per row through MyExecuteNonQuery on the supplied connection. For each source row it first looks
' for a matching employee-and-date entry in the employee dataset's AttendanceUpdatedLogs table. A
' found entry supplies the remarks and either overrides the two overtime values or has its own
' overtime written back to AttendanceLogUpdateDetails. The row is then inserted, and if that
' throws, the same values are written with an UPDATE keyed on date and employee. SQL text is built
' by string concatenation, with SqlLiteralText doubling quotes in text columns, and both input
' datasets are disposed when the method ends.
Imports eTimeTrackLiteLibrary.Data.Common
Imports System.Data.OleDb

Namespace Manage
    Partial Public Class CalculateAttendenceManagement

        ''' <summary>
        ''' Rows are taken from the first table of dsAttendanceLogs in order, and a failing row
        ''' never stops the rows after it. EmployeeDataSet must hold a table named
        ''' AttendanceUpdatedLogs. objError is left as passed when nothing fails; each failure
        ''' replaces it with a new object, so only the last message survives.
        ''' </summary>
        Public Shared Sub InsertInToAttendanceLogs(ByVal dsAttendanceLogs As DataSet, ByRef objError As ErrorObj, ByVal objOleDBDeleteCommand As OleDbCommand, ByVal FromDate As DateTime, ByVal ToDate As DateTime, ByVal EmployeeDataSet As DataSet, ByVal objOLETransConnection As OleDbConnection)
            ' Collects timestamps in HH:mm:ss.fff form for each stage of each row: Begin1 before
            ' the lookup, Begin2 after it, Begin3 before the insert text is built, Begin4 before
            ' it runs, End after it.
            Dim strDebugLog As String = ""

            strDebugLog &= vbCrLf & "InsertInToAttendanceLogs Begin: " & Now.ToString("HH:mm:ss.fff")
            Dim objOleDBCommand As New OleDbCommand
            Try
                Dim iOverTime As Integer = 0
                Dim iOverTimeE As Integer = 0
                Dim Remarks As String = ""

                ' An empty first table means no statements run, but the datasets are still
                ' disposed in Finally.
                For iCounter1 As Integer = 0 To dsAttendanceLogs.Tables(0).Rows.Count - 1
                    ' An exception anywhere in this block, including the overtime reads and the
                    ' lookup, not only in the insert, is handled by the UPDATE fallback below.
                    Try
                        Dim dsAttendanceLogsUpdated As DataRow = Nothing
                        ' Reset on every row so nothing carries over from the previous row; if
                        ' reading OverTime below throws, the fallback UPDATE writes these zero
                        ' values and an empty remark.
                        iOverTime = 0
                        iOverTimeE = 0
                        Remarks = ""
                        ' These calculated values are the defaults; an updated-detail entry can
                        ' replace both of them below.
                        iOverTime = dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("OverTime")

                        iOverTimeE = dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("OverTimeE")

                        Remarks = ""
                        strDebugLog &= vbCrLf & "dsAttendanceLogs.Tables(0).Rows.Count = " & iCounter1 & " Begin1: " & Now.ToString("HH:mm:ss.fff")
                        ' The lookup key is the attendance date formatted as yyyy-MM-dd plus the
                        ' employee id as a string; a result of Nothing means no manual entry
                        ' exists for that day.
                        dsAttendanceLogsUpdated = GetAttendanceUpdatedDetail(CDate(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("AttendanceDate")).ToString("yyyy-MM-dd"), EmployeeDataSet.Tables("AttendanceUpdatedLogs"), CStr(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("EmployeeId")))
                        strDebugLog &= vbCrLf & "dsAttendanceLogs.Tables(0).Rows.Count = " & iCounter1 & " Begin2: " & Now.ToString("HH:mm:ss.fff")
                        ' No entry: the calculated overtime is kept and Remarks stays empty, so
                        ' the day is written with a blank remark.
                        If dsAttendanceLogsUpdated Is Nothing Then

                        Else
                            ' A null remark becomes an empty string so the quote doubling applied
                            ' before the insert and update always has a string to work on.
                            If IsDBNull(dsAttendanceLogsUpdated.Item("AttendanceRemarks")) Then
                                Remarks = ""
                            Else
                                Remarks = CType(dsAttendanceLogsUpdated.Item("AttendanceRemarks"), String)
                            End If

                            ' Example: calculated OverTime 30 and OverTimeE 20, entry with
                            ' AttendanceOverTime 60 and OTPreserved 45, so the day is written with
                            ' 60 and 45. If OTPreserved is "-1", 30 and 20 are kept and the
                            ' entry's AttendanceOverTime is set to '30'.
                            If (dsAttendanceLogsUpdated.Item("OTPreserved") <> "-1") Then
                                iOverTime = dsAttendanceLogsUpdated.Item("AttendanceOverTime")
                                iOverTimeE = dsAttendanceLogsUpdated.Item("OTPreserved")
                            Else
                                'Update Process to get the details from AttendanceLogsUpdateDetails using the record from AttendanceLogs 
                                objOleDBCommand.CommandText = "Update AttendanceLogUpdateDetails set AttendanceOverTime='" & Trim(iOverTime) & "',OTPreserved='-1'" & " where EmployeeId =" & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("EmployeeId").ToString() & " and AttendanceDate=#" & CDate(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("AttendanceDate").ToString()).ToString("yyyy-MM-dd") & "#"
                                ' A failure of this detail-table update is swallowed and the row
                                ' is still inserted with the calculated overtime. Its WHERE clause
                                ' delimits the date with #, the Access date literal form, while
                                ' the AttendanceLogs statements use quoted text.
                                Try
                                    MyExecuteNonQuery(objOleDBCommand, objOLETransConnection)
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                        strDebugLog &= vbCrLf & "dsAttendanceLogs.Tables(0).Rows.Count = " & iCounter1 & " Begin3: " & Now.ToString("HH:mm:ss.fff")
                        ' A fresh command for each row's insert; the catch block below overwrites
                        ' this same object's text for the UPDATE.
                        objOleDBCommand = New OleDbCommand()
                        ' The column list and the values list must keep the same order and count.
                        ' Text columns are wrapped in quotes with embedded quotes doubled, and
                        ' numeric and flag columns are concatenated unquoted. OverTime, OverTimeE
                        ' and Remarks come from the locals set above, not from the source row.
                        objOleDBCommand.CommandText = "Insert into AttendanceLogs(" _
                                                                        & "AttendanceDate" _
                                                                        & ",EmployeeId" _
                                                                        & ",InTime" _
                                                                        & ",InDeviceId" _
                                                                        & ",OutTime" _
                                                                        & ",OutDeviceId" _
                                                                        & ",Duration" _
                                                                        & ",LateBy" _
                                                                        & ",EarlyBy" _
                                                                        & ",EarlyComingBy" _
                                                                        & ",IsOnLeave" _
                                                                        & ",LeaveTypeId" _
                                                                        & ", LeaveType" _
                                                                        & ",LeaveDuration" _
                                                                        & ",LeaveRemarks" _
                                                                        & ",PunchRecords" _
                                                                        & ",ShiftId" _
                                                                        & ",Status" _
                                                                        & ",StatusCode" _
                                                                        & ",P1Status" _
                                                                        & ",P2Status" _
                                                                        & ",P3Status" _
                                                                        & ",IsonSpecialOff" _
                                                                        & ",SpecialOffType" _
                                                                        & ",SpecialOffRemark" _
                                                                        & ",SpecialOffDuration" _
                                                                        & ",OverTime" _
                                                                        & ",OverTimeE" _
                                                                        & ",Holiday" _
                                                                        & ",WeeklyOff" _
                                                                        & ",Absent" _
                                                                        & ",Present" _
                                                                        & ",MissedOutPunch" _
                                                                        & ",Remarks" _
                                                                        & ",LossOfHours" _
                                                                        & ") values( '" _
                                                                        & CDate(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("AttendanceDate")).ToString("yyyy-MM-dd") & "'," _
                                                                        & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("EmployeeId") & ",'" _
                                                                        & SqlLiteralText(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("InTime")) & "','" _
                                                                        & SqlLiteralText(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("InDeviceId")) & "','" _
                                                                        & SqlLiteralText(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("OutTime")) & "','" _
                                                                        & SqlLiteralText(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("OutDeviceId")) & "'," _
                                                                        & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("Duration") & "," _
                                                                        & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("LateBy") & "," _
                                                                        & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("EarlyBy") & "," _
                                                                        & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("EarlyComingBy") & "," _
                                                                        & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("IsOnLeave") & "," _
                                                                        & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("LeaveTypeId") & ",'" _
                                                                        & SqlLiteralText(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("LeaveType")) & "'," _
                                                                        & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("LeaveDuration") & "," _
                                                                        & "'" & Replace(Convert.ToString(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("LeaveRemarks")), "'", "''") & "','" _
                                                                        & SqlLiteralText(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("PunchRecords")) & "'," _
                                                                        & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("ShiftId") & ",'" _
                                                                        & SqlLiteralText(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("Status")) & "','" _
                                                                        & SqlLiteralText(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("StatusCode")) & "','" _
                                                                        & SqlLiteralText(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("P1Status")) & "','" _
                                                                        & SqlLiteralText(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("P2Status")) & "','" _
                                                                        & SqlLiteralText(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("P3Status")) & "'," _
                                                                        & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("IsonSpecialOff") & ",'" _
                                                                        & SqlLiteralText(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("SpecialOffType")) & "','" _
                                                                        & Replace(Convert.ToString(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("SpecialOffRemark")), "'", "''") & "'," _
                                                                        & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("SpecialOffDuration") & "," _
                                                                        & iOverTime & "," _
                                                                        & iOverTimeE & "," _
                                                                        & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("Holiday") & "," _
                                                                        & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("WeeklyOff") & "," _
                                                                        & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("Absent") & "," _
                                                                        & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("Present") & "," _
                                                                        & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("MissedOutPunch") & ",'" _
                                                                        & Replace(Remarks, "'", "''") & "'," _
                                                                        & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("LossOfHours") & ")"
                        strDebugLog &= vbCrLf & "dsAttendanceLogs.Tables(0).Rows.Count = " & iCounter1 & " Begin4: " & Now.ToString("HH:mm:ss.fff")
                        ' If this throws, for example because a row for this date and employee
                        ' already exists, control moves to the catch, which rewrites that day
                        ' instead.
                        MyExecuteNonQuery(objOleDBCommand, objOLETransConnection)
                        strDebugLog &= vbCrLf & "dsAttendanceLogs.Tables(0).Rows.Count = " & iCounter1 & " End: " & Now.ToString("HH:mm:ss.fff")
                    Catch ex As Exception
                        ' Any insert failure, not only a duplicate key, lands here and is treated
                        ' as "the day's record already exists". If the UPDATE also fails, that row
                        ' keeps its stored values, objError is set and the loop moves on.
                        Try
                            ' Assigning CommandText discards the insert text. The UPDATE sets
                            ' every inserted column except the two key columns, using the same
                            ' locals, so either path stores the same values.
                            objOleDBCommand.CommandText = "UPDATE AttendanceLogs SET "
                            'These Fields May Change
                            objOleDBCommand.CommandText &= "InTime = '" & SqlLiteralText(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("InTime")) & "', "
                            objOleDBCommand.CommandText &= "InDeviceId = '" & SqlLiteralText(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("InDeviceId")) & "', "
                            objOleDBCommand.CommandText &= "OutTime = '" & SqlLiteralText(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("OutTime")) & "', "
                            objOleDBCommand.CommandText &= "OutDeviceId = '" & SqlLiteralText(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("OutDeviceId")) & "', "
                            ' Numeric columns are concatenated without quotes, exactly as in the
                            ' insert.
                            objOleDBCommand.CommandText &= "Duration = " & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("Duration") & ", "
                            objOleDBCommand.CommandText &= "LateBy = " & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("LateBy") & ", "
                            objOleDBCommand.CommandText &= "EarlyBy = " & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("EarlyBy") & ", "
                            objOleDBCommand.CommandText &= "EarlyComingBy = " & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("EarlyComingBy") & ", "
                            objOleDBCommand.CommandText &= "IsOnLeave = " & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("IsOnLeave") & ", "
                            objOleDBCommand.CommandText &= "LeaveTypeId = " & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("LeaveTypeId") & ", "
                            objOleDBCommand.CommandText &= "LeaveType = '" & SqlLiteralText(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("LeaveType")) & "', "
                            objOleDBCommand.CommandText &= "LeaveDuration = " & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("LeaveDuration") & ", "
                            ' Convert.ToString turns a null remark into an empty string, giving
                            ' the same result as SqlLiteralText on the other text columns.
                            objOleDBCommand.CommandText &= "LeaveRemarks = '" & Replace(Convert.ToString(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("LeaveRemarks")), "'", "''") & "', "
                            objOleDBCommand.CommandText &= "PunchRecords = '" & SqlLiteralText(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("PunchRecords")) & "', "
                            objOleDBCommand.CommandText &= "ShiftId = " & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("ShiftId") & ", "
                            objOleDBCommand.CommandText &= "Status = '" & SqlLiteralText(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("Status")) & "', "
                            objOleDBCommand.CommandText &= "StatusCode = '" & SqlLiteralText(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("StatusCode")) & "', "
                            objOleDBCommand.CommandText &= "P1Status = '" & SqlLiteralText(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("P1Status")) & "', "
                            objOleDBCommand.CommandText &= "P2Status = '" & SqlLiteralText(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("P2Status")) & "', "
                            objOleDBCommand.CommandText &= "P3Status = '" & SqlLiteralText(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("P3Status")) & "', "
                            objOleDBCommand.CommandText &= "IsonSpecialOff = " & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("IsonSpecialOff") & ", "
                            objOleDBCommand.CommandText &= "SpecialOffType = '" & SqlLiteralText(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("SpecialOffType")) & "', "
                            objOleDBCommand.CommandText &= "SpecialOffRemark = '" & Replace(Convert.ToString(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("SpecialOffRemark")), "'", "''") & "', "
                            objOleDBCommand.CommandText &= "SpecialOffDuration = " & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("SpecialOffDuration") & ", "
                            ' The adjusted overtime from the updated-detail step, not the raw row
                            ' value, so an existing row gets the same override as a new one.
                            objOleDBCommand.CommandText &= "OverTime = " & iOverTime & ", "
                            objOleDBCommand.CommandText &= "OverTimeE = " & iOverTimeE & ", "
                            objOleDBCommand.CommandText &= "Holiday = " & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("Holiday") & ", "
                            objOleDBCommand.CommandText &= "WeeklyOff = " & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("WeeklyOff") & ", "
                            objOleDBCommand.CommandText &= "Absent = " & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("Absent") & ", "
                            objOleDBCommand.CommandText &= "Present = " & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("Present") & ", "
                            objOleDBCommand.CommandText &= "MissedOutPunch = " & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("MissedOutPunch") & ", "
                            objOleDBCommand.CommandText &= "Remarks = '" & Replace(Remarks, "'", "''") & "', "
                            ' The last SET item has no trailing comma; the space at its end
                            ' separates it from WHERE.
                            objOleDBCommand.CommandText &= "LossOfHours = " & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("LossOfHours") & " "

                            'This Field Will Not Change
                            objOleDBCommand.CommandText &= "WHERE AttendanceDate = '" & CDate(dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("AttendanceDate")).ToString("yyyy-MM-dd") & "' "
                            ' Date and employee together identify one day's record. The date uses
                            ' the same yyyy-MM-dd text as the insert, so the row written earlier
                            ' is the one matched.
                            objOleDBCommand.CommandText &= "AND EmployeeId = " & dsAttendanceLogs.Tables(0).Rows(iCounter1).Item("EmployeeId")
                            MyExecuteNonQuery(objOleDBCommand, objOLETransConnection)
                        Catch ex1 As Exception
                            ' Only the message is kept. A later failing row replaces this object,
                            ' so earlier messages are lost.
                            objError = New ErrorObj
                            objError.Message = ex1.Message
                        End Try
                    End Try
                Next
                ' Reached only when the loop finishes without an exception outside the per-row
                ' handling.
                strDebugLog &= vbCrLf & "InsertInToAttendanceLogs End: " & Now.ToString("HH:mm:ss.fff")
            Catch ex As Exception
                ' Only failures outside the per-row handling reach here. A row whose insert
                ' and update both fail sets objError in the per-row handling.
                objError = New ErrorObj
                objError.Message = ex.Message
            Finally
                Try
                    ' The caller's datasets are disposed here, so the caller must not use them
                    ' after this call. Setting the ByVal parameters to Nothing clears only the
                    ' local references, and an error while disposing is swallowed.
                    dsAttendanceLogs.Dispose()
                    dsAttendanceLogs = Nothing

                    EmployeeDataSet.Dispose()
                    EmployeeDataSet = Nothing
                Catch ex As Exception
                End Try
            End Try
        End Sub

        ''' <summary>
        ''' Returns text for placement between single quotes; the caller adds the quotes. Example:
        ''' O'Brien becomes O''Brien. A database null gives an empty string, and other values go
        ''' through CStr, so dates and numbers take the current culture's format.
        ''' </summary>
        Private Shared Function SqlLiteralText(ByVal value As Object) As String
            If IsDBNull(value) Then Return ""
            Return Replace(CStr(value), "'", "''")
        End Function

    End Class
End Namespace
