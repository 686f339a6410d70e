Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.DatabaseLayer

Namespace Manage
Partial Public Class CalculateAttendenceManagement


    ''' <summary>
    ''' Fills GlobalDataSet once with every table the attendance calculation reads by name, covering
    ''' the given range. It does nothing when GlobalDataSet is not Nothing, so reloading for another
    ''' range or filter requires passing Nothing. FromDate/ToDate (text) and FromDate1/ToDate1
    ''' (dates) describe the same range.
    ''' </summary>
    Public Shared Sub LoadGlobalDataSet(ByRef GlobalDataSet As DataSet, ByVal FromDate As String, ByVal ToDate As String, ByVal FilterExpression As String, ByVal FromDate1 As Date, ByVal ToDate1 As Date, ByVal objOLEAttConnection As System.Data.OleDb.OleDbConnection)

        If GlobalDataSet Is Nothing Then
            Dim i As Integer
            Dim objOleCommand As New System.Data.OleDb.OleDbCommand
            GlobalDataSet = New DataSet
            GlobalDataSet.Tables.Add("ShiftDetails")
            GlobalDataSet.Tables.Add("DeviceDetails")
            GlobalDataSet.Tables.Add("MasterSettings")
            GlobalDataSet.Tables.Add("Employee&CategoryDetails")
            GlobalDataSet.Tables.Add("LogRecords")
            GlobalDataSet.Tables.Add("HolidayDetails")
            GlobalDataSet.Tables.Add("LeaveEntriesDetails")
            GlobalDataSet.Tables.Add("SpecialEntriesDetails")
            GlobalDataSet.Tables.Add("AttendanceUpdatedLogs")
            GlobalDataSet.Tables.Add("EmpShiftFromRosters")
            GlobalDataSet.Tables.Add("EmployeeShiftSchedule")

            ' Only shifts with RecordStatus=1 and an id other than 3 or 4 are loaded.
            ' GetShiftDetails fails for any ShiftId missing from this table.
            objOleCommand.CommandText = "select * from Shifts where ShiftId not in (3,4) and RecordStatus=1 "
            MyTableFill(objOleCommand, GlobalDataSet.Tables("ShiftDetails"), objOLEAttConnection)

            'Fill Device Details dataset
            objOleCommand.CommandText = "select * from Devices "
            MyTableFill(objOleCommand, GlobalDataSet.Tables("DeviceDetails"), objOLEAttConnection)
            'Fill MasterSettings dataset
            objOleCommand.CommandText = "select * from MasterSettings "
            MyTableFill(objOleCommand, GlobalDataSet.Tables("MasterSettings"), objOLEAttConnection)
            'Fill Employee Details dataset
            objOleCommand.CommandText = "select * from  ( " & DatabaseConnection.vw_EmployeeAndCategoryDetails & " )  a  where " & "" & FilterExpression & " and RecordStatus=1"

            If FilterExpression = "" Then
                objOleCommand.CommandText = "select * from  ( " & DatabaseConnection.vw_EmployeeAndCategoryDetails & " )  a  where RecordStatus=1"
            End If
            MyTableFill(objOleCommand, GlobalDataSet.Tables("Employee&CategoryDetails"), objOLEAttConnection)
            'Fill Log Details dataset
            objOleCommand.CommandText = "select * from  ( " & DatabaseConnection.vw_LogRecords & " )  a where IsApproved=-1 and  DeviceType='Attendance' and  LogDate >= #" & DateAdd(DateInterval.Day, -1, CDate(FromDate)).ToString("yyyy-MM-dd") & " 00:00# and LogDate <= #" & DateAdd(DateInterval.Day, 1, CDate(ToDate)).ToString("yyyy-MM-dd") & " 23:59:59# order by LogDate "
            MyTableFill(objOleCommand, GlobalDataSet.Tables("LogRecords"), objOLEAttConnection)
            Try

                GlobalDataSet.Tables("LogRecords").PrimaryKey = New DataColumn() {GlobalDataSet.Tables("LogRecords").Columns("UserId"), GlobalDataSet.Tables("LogRecords").Columns("LogDate")}
            Catch ex As Exception
            End Try


            ' Walks month by month across a range widened again by one day on each side. For March
            ' 1 to March 31, FromDate2 starts on the last day of February and ToDate1 becomes
            ' April 1. The loop then queries the DeviceLogs tables for months 2, 3 and 4.
            Dim FromDate2 As Date = DateAdd(DateInterval.Day, -1, FromDate1)
            ToDate1 = DateAdd(DateInterval.Day, 1, ToDate1)
            ' Formatting to yyyy-MM and parsing back keeps only the year and month. The loop
            ' therefore runs while FromDate2's month is not after ToDate1's month, whatever the
            ' day numbers are.
            Do Until CDate(CDate(FromDate2.Year & "-" & FromDate2.Month).ToString("yyyy-MM")) > CDate(CDate(ToDate1.Year & "-" & ToDate1.Month).ToString("yyyy-MM"))
                Dim Sql1 As String = DatabaseConnection.vw_LogRecords
                Dim dt_Logs1 As New DataTable
                Dim Month As Integer = Convert.ToDateTime(FromDate2).Month
                Dim Year As Integer = Convert.ToDateTime(FromDate2).Year
                ' The month is not zero-padded, so March of a year gives a table named
                ' DeviceLogs_3_ followed by the year.
                Dim TableName As String = Month & "_" & Year
                TableName = "DeviceLogs_" & TableName
                ' Every occurrence of "DeviceLogs" in the view text is replaced, so the monthly
                ' view reads the per-month table instead.
                Sql1 = Sql1.Replace("DeviceLogs", TableName)
                ' The date window is the same as in the main query for every month. The monthly
                ' table only changes where the rows come from.
                objOleCommand.CommandText = "select * from  ( " & Sql1 & " )  a where IsApproved=-1  and DeviceType='Attendance' and  LogDate >= #" & DateAdd(DateInterval.Day, -1, CDate(FromDate)).ToString("yyyy-MM-dd") & " 00:00# and LogDate <= #" & DateAdd(DateInterval.Day, 1, CDate(ToDate)).ToString("yyyy-MM-dd") & " 23:59:59# order by LogDate "
                ' An empty LogRecords table is filled directly. Otherwise the month's rows go into
                ' a scratch table, and only rows whose (UserId, LogDate) pair is not already
                ' present are imported. Errors for a month, such as a missing monthly table, are
                ' ignored.
                If GlobalDataSet.Tables("LogRecords").Rows.Count <= 0 Then
                    Try
                        MyTableFill(objOleCommand, GlobalDataSet.Tables("LogRecords"), objOLEAttConnection)
                    Catch ex As Exception
                    End Try
                Else
                    Try
                        MyTableFill(objOleCommand, dt_Logs1, objOLEAttConnection)
                        Dim rowsfromNewDt As DataRow() = dt_Logs1.Select()
                        For i = 0 To rowsfromNewDt.Count - 1 Step 1
                            Dim existRow As DataRow = GetDuplicateLogDetail(rowsfromNewDt(i)("LogDate"), GlobalDataSet.Tables("LogRecords"), rowsfromNewDt(i)("UserId"))
                            If existRow Is Nothing Then
                                GlobalDataSet.Tables("LogRecords").ImportRow(rowsfromNewDt(i))
                            End If
                        Next

                    Catch ex As Exception
                    End Try
                End If
                ' AddMonths clamps the day, for example from the 31st to the 30th. This cannot
                ' change the month-only comparison above.
                FromDate2 = FromDate2.AddMonths(1)
            Loop

            ' Holidays use the unwidened FromDate and ToDate, without the extra day on either side
            ' used for logs.
            objOleCommand.CommandText = "select * from Holidays where HolidayDate  >= #" & CDate(FromDate).ToString("yyyy-MM-dd") & " # and HolidayDate  <= #" & CDate(ToDate).ToString("yyyy-MM-dd") & " # "
            MyTableFill(objOleCommand, GlobalDataSet.Tables("HolidayDetails"), objOLEAttConnection)
            'Fill Leave Details dataset

            objOleCommand.CommandText = "select * from  ( " & DatabaseConnection.vw_LeaveEntries & " )  a  where " & ReportManagement.DatewiseFilterExpressionwithFromDateAndTodate(FilterExpression, FromDate, ToDate)
            MyTableFill(objOleCommand, GlobalDataSet.Tables("LeaveEntriesDetails"), objOLEAttConnection)
            'Fill Special Details dataset
            objOleCommand.CommandText = "select * from  ( " & DatabaseConnection.vw_SpecialEntries & " )  a  where " & ReportManagement.DatewiseFilterExpressionwithFromDateAndTodate(FilterExpression, FromDate, ToDate)
            MyTableFill(objOleCommand, GlobalDataSet.Tables("SpecialEntriesDetails"), objOLEAttConnection)

            Dim strFilterExpression As String = FilterExpression
            If strFilterExpression.Contains("ShiftId In") Then
                ' Removes a "ShiftId In (...)" clause and its neighbouring "and". "CompanyId In
                ' (1) and ShiftId In (2,5)" becomes "CompanyId In (1)", and "ShiftId In (2) and
                ' DepartmentId=3" becomes "DepartmentId=3". The Contains test is case-sensitive,
                ' so the clause is stripped only when it is written exactly as "ShiftId In".
                Dim filterRegx As New System.Text.RegularExpressions.Regex("(\s+and\s+ShiftId In\s*\([^)]*\))|(ShiftId In\s*\([^)]*\)(\s+and\s+)?)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                strFilterExpression = filterRegx.Replace(strFilterExpression, "").Trim()
            End If

            ''Load Attendance Updated logs
            objOleCommand.CommandText = "select *  from  ( " & DatabaseConnection.vw_AttendanceUpdatedLogs & " )  a where AttendanceDate >= #" & DateAdd(DateInterval.Day, -1, CDate(FromDate)).ToString("yyyy-MM-dd") & "# and AttendanceDate <= #" & DateAdd(DateInterval.Day, 1, CDate(ToDate)).ToString("yyyy-MM-dd") & "# and " & strFilterExpression & ""
            If strFilterExpression = "" Then
                objOleCommand.CommandText = "select *  from  ( " & DatabaseConnection.vw_AttendanceUpdatedLogs & " )  a where AttendanceDate >= #" & DateAdd(DateInterval.Day, -1, CDate(FromDate)).ToString("yyyy-MM-dd") & "# and AttendanceDate <= #" & DateAdd(DateInterval.Day, 1, CDate(ToDate)).ToString("yyyy-MM-dd") & "#  "
            End If

            objOleCommand.CommandText = objOleCommand.CommandText & " order by AttendanceDate "
            MyTableFill(objOleCommand, GlobalDataSet.Tables("AttendanceUpdatedLogs"), objOLEAttConnection)


            'Load EmployeeShift ,CompanyDepartmentShifts  and ShiftGroups
            'EmployeeShift
            If Not CBool(GlobalDataSet.Tables("MasterSettings").Rows(0).Item("IsFixedShift")) Then
                ' This block runs only when MasterSettings row 0 has IsFixedShift false.
                ' MasterSettings must therefore hold at least one row, and code reading these four
                ' tables must allow for them being absent.
                objOleCommand.CommandText = "Select EmployeeId,ShiftId,FromDate,ToDate from  ( " & DatabaseConnection.vw_EmployeeShiftDetails & " ) a where " & ReportManagement.DatewiseFilterExpressionwithFromDateAndTodate(FilterExpression, FromDate, ToDate)
                GlobalDataSet.Tables.Add("EmployeeShift")
                MyTableFill(objOleCommand, GlobalDataSet.Tables("EmployeeShift"), objOLEAttConnection)

                objOleCommand.CommandText = "Select DepartmentId,ShiftId,FromDate,ToDate,CompanyId from CompanyDepartmentShifts where " & ReportManagement.DatewiseFilterExpressionwithFromDateAndTodate("DepartmentId>0", FromDate, ToDate)
                GlobalDataSet.Tables.Add("Departmentshift")
                MyTableFill(objOleCommand, GlobalDataSet.Tables("Departmentshift"), objOLEAttConnection)

                'Load ShiftCalendershift
                objOleCommand.CommandText = "Select * from  ShiftCalendarShifts  where ShiftDate  >= #" & DateAdd(DateInterval.Day, -1, CDate(FromDate)).ToString("yyyy-MM-dd") & " # and ShiftDate <= #" & DateAdd(DateInterval.Day, 1, CDate(ToDate)).ToString("yyyy-MM-dd") & "#"
                GlobalDataSet.Tables.Add("ShiftCalendershift")
                MyTableFill(objOleCommand, GlobalDataSet.Tables("ShiftCalendershift"), objOLEAttConnection)

                'Load ShiftGroupShifts
                objOleCommand.CommandText = "Select * from  ShiftGroupShifts"
                GlobalDataSet.Tables.Add("ShiftGroupShifts")
                MyTableFill(objOleCommand, GlobalDataSet.Tables("ShiftGroupShifts"), objOLEAttConnection)

                ' The keys on (Id, ShiftId, FromDate, ToDate) permit lookups by assignment. A
                ' failure to set them is ignored.
                Try
                    GlobalDataSet.Tables("EmployeeShift").PrimaryKey = New DataColumn() {GlobalDataSet.Tables("EmployeeShift").Columns("EmployeeId"), GlobalDataSet.Tables("EmployeeShift").Columns("ShiftId"), GlobalDataSet.Tables("EmployeeShift").Columns("FromDate"), GlobalDataSet.Tables("EmployeeShift").Columns("ToDate")}

                    GlobalDataSet.Tables("Departmentshift").PrimaryKey = New DataColumn() {GlobalDataSet.Tables("Departmentshift").Columns("DepartmentId"), GlobalDataSet.Tables("Departmentshift").Columns("ShiftId"), GlobalDataSet.Tables("Departmentshift").Columns("FromDate"), GlobalDataSet.Tables("Departmentshift").Columns("ToDate")}

                Catch ex As Exception

                End Try
            End If

            ' Roster and schedule shifts are loaded one day either side of the range, matching the
            ' log window.
            objOleCommand.CommandText = "Select * from  EmpShiftFromRosters  where ShiftDate  >= #" & DateAdd(DateInterval.Day, -1, CDate(FromDate)).ToString("yyyy-MM-dd") & " # and ShiftDate <= #" & DateAdd(DateInterval.Day, 1, CDate(ToDate)).ToString("yyyy-MM-dd") & "#"
            MyTableFill(objOleCommand, GlobalDataSet.Tables("EmpShiftFromRosters"), objOLEAttConnection)

            'EmployeeShiftSchedule
            objOleCommand.CommandText = "Select * from  EmployeeShiftSchedule  where ShiftDate  >= #" & DateAdd(DateInterval.Day, -1, CDate(FromDate)).ToString("yyyy-MM-dd") & " # and ShiftDate <= #" & DateAdd(DateInterval.Day, 1, CDate(ToDate)).ToString("yyyy-MM-dd") & "#"
            MyTableFill(objOleCommand, GlobalDataSet.Tables("EmployeeShiftSchedule"), objOLEAttConnection)

            ' These keys let rows be looked up by employee and date. They are all set inside one
            ' Try, so a failure on one, such as duplicate key values, leaves the keys after it
            ' unset.
            Try

                GlobalDataSet.Tables("Employee&CategoryDetails").PrimaryKey = New DataColumn() {GlobalDataSet.Tables("Employee&CategoryDetails").Columns("EmployeeId")}

                GlobalDataSet.Tables("EmpShiftFromRosters").PrimaryKey = New DataColumn() {GlobalDataSet.Tables("EmpShiftFromRosters").Columns("EmployeeId"), GlobalDataSet.Tables("EmpShiftFromRosters").Columns("ShiftId"), GlobalDataSet.Tables("EmpShiftFromRosters").Columns("ShiftDate")}
                GlobalDataSet.Tables("LeaveEntriesDetails").PrimaryKey = New DataColumn() {GlobalDataSet.Tables("LeaveEntriesDetails").Columns("EmployeeId"), GlobalDataSet.Tables("LeaveEntriesDetails").Columns("FromDate"), GlobalDataSet.Tables("LeaveEntriesDetails").Columns("ToDate")}
                GlobalDataSet.Tables("SpecialEntriesDetails").PrimaryKey = New DataColumn() {GlobalDataSet.Tables("SpecialEntriesDetails").Columns("EmployeeId"), GlobalDataSet.Tables("SpecialEntriesDetails").Columns("FromDate"), GlobalDataSet.Tables("SpecialEntriesDetails").Columns("ToDate")}
                GlobalDataSet.Tables("AttendanceUpdatedLogs").PrimaryKey = New DataColumn() {GlobalDataSet.Tables("AttendanceUpdatedLogs").Columns("EmployeeId"), GlobalDataSet.Tables("AttendanceUpdatedLogs").Columns("AttendanceDate")}
                GlobalDataSet.Tables("LogRecords").PrimaryKey = New DataColumn() {GlobalDataSet.Tables("LogRecords").Columns("UserId"), GlobalDataSet.Tables("LogRecords").Columns("LogDate")}
            Catch ex As Exception

            End Try
        End If

    End Sub
    ''' <summary>
    ''' Returns the LogRecords row that has the same UserId and LogDate, or Nothing. The values are
    ''' given in the key's column order (UserId, LogDate), and Find throws when the table has no
    ''' primary key.
    ''' </summary>
    Public Shared Function GetDuplicateLogDetail(ByVal LogDate As String, ByVal dt_Logs As DataTable, ByVal UserId As String) As DataRow
        Return dt_Logs.Rows.Find(New Object() {UserId, LogDate})
    End Function

End Class
End Namespace
