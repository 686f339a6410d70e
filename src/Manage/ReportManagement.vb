Imports eTimeTrackLiteLibrary.Data.Common

Namespace Manage
''' <summary>
''' Every public member is Shared. Each one builds an OleDb command, runs it through the inherited
''' fill or execute helpers, and reports failure only by setting the Message of the error object it
''' is given. Callers must check that message, because exceptions do not reach them.
''' </summary>
Public Class ReportManagement
    Inherits DatabaseConnection

#Region "Methods"
    ''' <summary>
    ''' Loads the full attendance report rows into a new DataSet that replaces whatever the caller
    ''' passed in. The rows are sorted newest date first, then by StringCode and NumericCode.
    ''' </summary>
    Public Shared Sub LoadReportData(ByVal FilterExpression As String, ByRef varErrorObj As ErrorObj, ByRef SourceDataSet As DataSet)
        Try
            setupDB()
            Dim MyCommand As New OleDb.OleDbCommand
            ' FilterExpression is pasted verbatim after WHERE, so it must be a complete boolean
            ' condition over the view's columns. An empty string leaves "where  order by", the
            ' command fails, and the error text lands in varErrorObj. InTime and OutTime are also
            ' returned under the aliases InDateTime and OutDateTime.
            MyCommand.CommandText = "SELECT AttendanceLogId, AttendanceDate, EmployeeId, InTime, InDeviceId, OutTime, OutDeviceId, Duration, LateBy, EarlyBy, IsOnLeave, LeaveType, LeaveDuration, WeeklyOff, Holiday, LeaveRemarks, PunchRecords, ShiftId, Present, Absent, Status, StatusCode,P1Status,P2Status,P3Status, LeaveRemarks, PunchRecords,  StatusCode, IsonSpecialOff, SpecialOffType, SpecialOffRemark, SpecialOffDuration, OverTime, EmployeeName, EmployeeCode, CompanyId, CompanySName, CompanyAddress, CategoryId, CategorySName, DepartmentId, DepartmentSName, Designation, EmployementType, CompanyIsVisible, ShiftFName, ShiftSName, BeginTime, EndTime,DOB,Gender, Break1BeginTime,Break1EndTime, StringCode, NumericCode, ShiftDuration, PermanentAddress, RecordStatus ,MissedOutPunch,Remarks,ShiftSName,ContactNo,Break1Duration,Break2Duration,IsPartialDayApplicable,PartialDay,PartialDayBeginTime,PartialDayEndTime,InDeviceId,OutDeviceId,LeaveTypeId,Logo, InTime as InDateTime,OutTime as OutDateTime,LossOfHours,Grade FROM  ( " & vw_AttendanceLogs & " )  a  where " & FilterExpression & " order by AttendanceDate desc,StringCode,NumericCode "
            SourceDataSet = New DataSet
            MyFill(MyCommand, SourceDataSet)
            Try
                ' The composite key on EmployeeId and AttendanceDate lets callers use Rows.Find
                ' per employee per day. If setting it throws, for example because two rows share
                ' the same pair, the exception is swallowed and the table is returned without a
                ' key.
                SourceDataSet.Tables(0).PrimaryKey = New DataColumn() {SourceDataSet.Tables(0).Columns("EmployeeId"), SourceDataSet.Tables(0).Columns("AttendanceDate")}
            Catch ex As Exception

            End Try
        Catch ex As Exception
            varErrorObj.Message = ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Returns the narrower column set used for matrix-style reports. The query has no ORDER BY, so
    ''' row order is whatever the provider returns and callers must sort it themselves.
    ''' </summary>
    Public Shared Sub LoadReportDataForMatrix(ByVal FilterExpression As String, ByRef varErrorObj As ErrorObj, ByRef SourceDataSet As DataSet)
        Try
            setupDB()
            Dim MyCommand As New OleDb.OleDbCommand
            MyCommand.CommandText = "SELECT AttendanceDate, Duration, Present, Absent,  Status, StatusCode, OverTime, LateBy, EarlyBy , IsOnLeave, LeaveType, LeaveDuration, WeeklyOff, Holiday, EmployeeName, EmployeeCode,EmployementType, EmployeeId,CompanySName,DepartmentSName,Logo FROM  ( " & vw_AttendanceLogs & " )  a  where " & FilterExpression
            SourceDataSet = New DataSet
            MyFill(MyCommand, SourceDataSet)
        Catch ex As Exception
            varErrorObj.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Collects approved device punches from the base log view and then from one monthly table per
    ''' calendar month between strFromDate and strToDate. The result is merged into Tables(0) of the
    ''' caller's DataSet, keyed on UserId and LogDate. The two dates only choose which monthly
    ''' tables are read; rows are limited by date only if FilterExperession does so.
    ''' </summary>
    Public Shared Sub GetEmployeeLogDetailsByDatasset(ByRef SourceDataSet As DataSet, ByVal FilterExperession As String, ByRef objError As ErrorObj, ByVal strFromDate As String, ByVal strToDate As String, Optional ByVal AscDesc As String = " asc")
        Try

            setupDB()
            Dim MyCommand As New OleDb.OleDbCommand
            ' The approval condition is always added. An empty filter becomes just
            ' "IsApproved=-1", and a non-empty one is joined to it with "and".
            If FilterExperession = "" Then
                FilterExperession = FilterExperession & " IsApproved=-1 "
            Else
                FilterExperession = FilterExperession & " and  IsApproved=-1 "
            End If
            ' AscDesc is appended directly after "StringCode" with no separator, so it must start
            ' with a space, as the default " asc" does; "desc" alone would produce
            ' "StringCodedesc".
            MyCommand.CommandText = "select * from  ( " & vw_DeviceLogList & " )  a  where " & FilterExperession & " order by StringCode" & AscDesc & " ,NumericCode " & AscDesc & ",LogDate Desc"
            MyFill(MyCommand, SourceDataSet)
            ' This key is required by GetDuplicateLogDetail further down. If the base rows already
            ' contain a repeated (UserId, LogDate) pair, this line throws, the outer Catch records
            ' the message, and no monthly table is read.
            SourceDataSet.Tables(0).PrimaryKey = New DataColumn() {SourceDataSet.Tables(0).Columns("UserId"), SourceDataSet.Tables(0).Columns("LogDate")}


            ' The string is converted implicitly using the current culture. Text that cannot be
            ' parsed throws straight to the outer Catch.
            Dim datecheck As DateTime = strFromDate
            Dim vw_Attendancedata As String
            ' Both sides are reduced to the first day of their month before comparing, so the loop
            ' runs once per calendar month, inclusive. From 15 Jan to 2 Mar gives three passes:
            ' Jan, Feb and Mar. The fourth value, 15 Apr, ends the loop. A start month later than
            ' the end month runs no passes.
            Do While CDate(CDate(datecheck.Year & "-" & datecheck.Month).ToString("yyyy-MM")) <= CDate(CDate(CDate(strToDate).Year & "-" & CDate(strToDate).Month).ToString("yyyy-MM"))
                vw_Attendancedata = vw_DeviceLogList
                Dim dt_Logs As New DataTable
                Dim CurrentMonth As Integer = Convert.ToDateTime(datecheck).Month
                Dim CurrentYear As Integer = Convert.ToDateTime(datecheck).Year
                Dim MonthYear As String = CurrentMonth & "_" & CurrentYear
                Dim LogTableName As String = "DeviceLogs_" & MonthYear
                ' Every occurrence of "DeviceLogs" in the view text is renamed. The month is not
                ' zero-padded, so March 2024 reads from "DeviceLogs_3_2024".
                vw_Attendancedata = vw_DeviceLogList.Replace("DeviceLogs", LogTableName)

                MyCommand.CommandText = "select * from  ( " & vw_Attendancedata & " )  a  where " & FilterExperession & " order by StringCode" & AscDesc & " ,NumericCode " & AscDesc & ",LogDate Desc"
                ' When nothing has been loaded yet, the month query is filled straight into the
                ' DataSet, the key is set again, and the merge below is skipped. Any failure, such
                ' as a month whose table does not exist, is swallowed and that month is passed
                ' over.
                If SourceDataSet.Tables(0).Rows.Count <= 0 Then

                    Try
                        MyFill(MyCommand, SourceDataSet)
                        SourceDataSet.Tables(0).PrimaryKey = New DataColumn() {SourceDataSet.Tables(0).Columns("UserId"), SourceDataSet.Tables(0).Columns("LogDate")}
                        GoTo ne
                    Catch ex As Exception
                        GoTo ne
                    End Try

                End If
                Try


                    ' Each month is read into its own table first, so only rows that are not
                    ' already present get copied into Tables(0).
                    MyTableFill(MyCommand, dt_Logs)
                    Dim dv As DataView = dt_Logs.DefaultView
                    Dim i1 As Integer

                    For i1 = 0 To dv.Count - 1
                        ' The first copy of a (UserId, LogDate) pair wins. Rows already loaded
                        ' from the base view or from an earlier month are never replaced by a
                        ' later month's row.
                        Dim dr As DataRow = GetDuplicateLogDetail(dv(i1).Item("LogDate"), SourceDataSet.Tables(0), dv(i1).Item("UserId"))
                        If dr Is Nothing Then
                            SourceDataSet.Tables(0).ImportRow(dv(i1).Row)
                        End If
                    Next
                Catch ex As Exception

                End Try
ne:
                datecheck = datecheck.AddMonths(1)
            Loop
            ' Only the DefaultView is sorted. Code that walks Tables(0).Rows directly still sees
            ' the base rows first, followed by imported rows in month order.
            SourceDataSet.Tables(0).DefaultView.Sort = "LogDate Desc"
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Looks up an existing row by the (UserId, LogDate) key. It returns Nothing when there is no
    ''' match, and it throws if dt_Logs has no primary key.
    ''' </summary>
    Public Shared Function GetDuplicateLogDetail(ByVal LogDate As String, ByVal dt_Logs As DataTable, ByVal UserId As String) As DataRow

        ' The key values must be in the same order as the key columns, UserId then LogDate, even
        ' though LogDate is the first parameter. Find converts the string values to the column
        ' types before matching.
        Dim foundRows As DataRow = dt_Logs.Rows.Find(New Object() {UserId, LogDate})
        Return foundRows
    End Function
    ''' <summary>
    ''' Follows the same month-by-month merge as GetEmployeeLogDetailsByDatasset, but reads the
    ''' canteen item-code view and sorts the final view by employee code instead of by time alone.
    ''' </summary>
    Public Shared Sub GetEmployeeCanteenLogsInDatasset(ByRef SourceDataSet As DataSet, ByVal FilterExperession As String, ByRef objError As ErrorObj, ByVal strFromDate As String, ByVal strToDate As String, Optional ByVal AscDesc As String = " asc")
        Try

            setupDB()
            Dim MyCommand As New OleDb.OleDbCommand
            If FilterExperession = "" Then
                FilterExperession = FilterExperession & " IsApproved=-1 "
            Else
                FilterExperession = FilterExperession & " and  IsApproved=-1 "
            End If
            ' The same rules for FilterExperession and AscDesc apply as in the device-log method
            ' above: the approval condition is appended, and AscDesc needs a leading space.
            MyCommand.CommandText = "select * from  ( " & vw_DevicelogsCanteenItemcodeWise & " )  a  where " & FilterExperession & " order by StringCode" & AscDesc & " ,NumericCode " & AscDesc & ",LogDate Desc"
            MyFill(MyCommand, SourceDataSet)
            SourceDataSet.Tables(0).PrimaryKey = New DataColumn() {SourceDataSet.Tables(0).Columns("UserId"), SourceDataSet.Tables(0).Columns("LogDate")}


            Dim datecheck As DateTime = strFromDate
            Dim vw_Attendancedata As String
            Do While CDate(CDate(datecheck.Year & "-" & datecheck.Month).ToString("yyyy-MM")) <= CDate(CDate(CDate(strToDate).Year & "-" & CDate(strToDate).Month).ToString("yyyy-MM"))
                vw_Attendancedata = vw_DevicelogsWorkcodeWise
                Dim dt_Logs As New DataTable
                Dim CurrentMonth As Integer = Convert.ToDateTime(datecheck).Month
                Dim CurrentYear As Integer = Convert.ToDateTime(datecheck).Year
                Dim MonthYear As String = CurrentMonth & "_" & CurrentYear
                Dim LogTableName As String = "DeviceLogs_" & MonthYear
                ' Only the canteen view text is renamed to the monthly table and used for the
                ' month query.
                vw_Attendancedata = vw_DevicelogsCanteenItemcodeWise.Replace("DeviceLogs", LogTableName)

                MyCommand.CommandText = "select * from  ( " & vw_Attendancedata & " )  a  where " & FilterExperession & " order by StringCode" & AscDesc & " ,NumericCode " & AscDesc & ",LogDate Desc"
                If SourceDataSet.Tables(0).Rows.Count <= 0 Then

                    Try
                        MyFill(MyCommand, SourceDataSet)
                        SourceDataSet.Tables(0).PrimaryKey = New DataColumn() {SourceDataSet.Tables(0).Columns("UserId"), SourceDataSet.Tables(0).Columns("LogDate")}
                        GoTo ne
                    Catch ex As Exception
                        GoTo ne
                    End Try

                End If
                Try


                    MyTableFill(MyCommand, dt_Logs)
                    Dim dv As DataView = dt_Logs.DefaultView
                    Dim i1 As Integer

                    For i1 = 0 To dv.Count - 1
                        Dim dr As DataRow = GetDuplicateLogDetail(dv(i1).Item("LogDate"), SourceDataSet.Tables(0), dv(i1).Item("UserId"))
                        If dr Is Nothing Then
                            SourceDataSet.Tables(0).ImportRow(dv(i1).Row)
                        End If
                    Next
                Catch ex As Exception

                End Try
ne:
                datecheck = datecheck.AddMonths(1)
            Loop
            ' The final view order is StringCode then NumericCode, both in the AscDesc direction,
            ' then newest LogDate first within each employee. The table's own row order is left
            ' unchanged.
            SourceDataSet.Tables(0).DefaultView.Sort = "StringCode " & AscDesc & " ,NumericCode " & AscDesc & ",LogDate Desc"
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Works exactly like the canteen method, except that the base query and every monthly query
    ''' use the work-code view.
    ''' </summary>
    Public Shared Sub GetEmployeeCanteenWorkCodeLogsInDatasset(ByRef SourceDataSet As DataSet, ByVal FilterExperession As String, ByRef objError As ErrorObj, ByVal strFromDate As String, ByVal strToDate As String, Optional ByVal AscDesc As String = " asc")
        Try

            setupDB()
            Dim MyCommand As New OleDb.OleDbCommand
            If FilterExperession = "" Then
                FilterExperession = FilterExperession & " IsApproved=-1 "
            Else
                FilterExperession = FilterExperession & " and  IsApproved=-1 "
            End If
            ' The base view is read first. Its rows take priority over any monthly row that has
            ' the same UserId and LogDate.
            MyCommand.CommandText = "select * from  ( " & vw_DevicelogsWorkcodeWise & " )  a  where " & FilterExperession & " order by StringCode" & AscDesc & " ,NumericCode " & AscDesc & ",LogDate Desc"
            MyFill(MyCommand, SourceDataSet)
            SourceDataSet.Tables(0).PrimaryKey = New DataColumn() {SourceDataSet.Tables(0).Columns("UserId"), SourceDataSet.Tables(0).Columns("LogDate")}


            Dim datecheck As DateTime = strFromDate
            Dim vw_Attendancedata As String
            Do While CDate(CDate(datecheck.Year & "-" & datecheck.Month).ToString("yyyy-MM")) <= CDate(CDate(CDate(strToDate).Year & "-" & CDate(strToDate).Month).ToString("yyyy-MM"))
                vw_Attendancedata = vw_DevicelogsWorkcodeWise
                Dim dt_Logs As New DataTable
                Dim CurrentMonth As Integer = Convert.ToDateTime(datecheck).Month
                Dim CurrentYear As Integer = Convert.ToDateTime(datecheck).Year
                Dim MonthYear As String = CurrentMonth & "_" & CurrentYear
                Dim LogTableName As String = "DeviceLogs_" & MonthYear
                ' Here the text that is assigned and the text that is renamed are the same view,
                ' so each month reads "DeviceLogs_M_YYYY" through the work-code view.
                vw_Attendancedata = vw_DevicelogsWorkcodeWise.Replace("DeviceLogs", LogTableName)

                MyCommand.CommandText = "select * from  ( " & vw_Attendancedata & " )  a  where " & FilterExperession & " order by StringCode" & AscDesc & " ,NumericCode " & AscDesc & ",LogDate Desc"
                If SourceDataSet.Tables(0).Rows.Count <= 0 Then

                    Try
                        MyFill(MyCommand, SourceDataSet)
                        SourceDataSet.Tables(0).PrimaryKey = New DataColumn() {SourceDataSet.Tables(0).Columns("UserId"), SourceDataSet.Tables(0).Columns("LogDate")}
                        GoTo ne
                    Catch ex As Exception
                        GoTo ne
                    End Try

                End If
                Try


                    MyTableFill(MyCommand, dt_Logs)
                    Dim dv As DataView = dt_Logs.DefaultView
                    Dim i1 As Integer

                    For i1 = 0 To dv.Count - 1
                        Dim dr As DataRow = GetDuplicateLogDetail(dv(i1).Item("LogDate"), SourceDataSet.Tables(0), dv(i1).Item("UserId"))
                        If dr Is Nothing Then
                            SourceDataSet.Tables(0).ImportRow(dv(i1).Row)
                        End If
                    Next
                Catch ex As Exception

                End Try
ne:
                datecheck = datecheck.AddMonths(1)
            Loop
            ' Sorting is applied to the DefaultView only, so callers must bind to or read from
            ' that view to see this order.
            SourceDataSet.Tables(0).DefaultView.Sort = "StringCode " & AscDesc & " ,NumericCode " & AscDesc & ",LogDate Desc"
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Finds approved punches that have a non-empty AttDirection, logged at or before CheckTime,
    ''' newest first. It reads the base view plus only the monthly table for CheckTime's own month;
    ''' earlier months' tables are not queried.
    ''' </summary>
    Public Shared Sub LoadRandomCheckReportData(ByRef SourceDataSet As DataSet, ByVal CheckTime As Date, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim MyCommand As New OleDb.OleDbCommand

            ' The hash delimiters form an Access-style date literal. CheckTime is cut to the
            ' minute, so a log at 10:30:45 is excluded when CheckTime is 10:30:59, because the
            ' bound becomes 10:30:00.
            MyCommand.CommandText = "select LogDate, UserId, EmployeeId, AttDirection,  EmployeeCode,  EmployeeName, CompanySName, DepartmentSName from  ( " & vw_DeviceLogList & " )  a  where IsApproved=-1 and  AttDirection <> '' and Logdate <= #" & CheckTime.ToString("yyyy-MM-dd HH:mm") & "# order by Logdate Desc"
            MyFill(MyCommand, SourceDataSet)
            SourceDataSet.Tables(0).PrimaryKey = New DataColumn() {SourceDataSet.Tables(0).Columns("UserId"), SourceDataSet.Tables(0).Columns("LogDate")}


            Dim vw_Attendancedata As String
            vw_Attendancedata = vw_DeviceLogList
            Dim dt_Logs As New DataTable
            Dim CurrentMonth As Integer = CheckTime.Month
            Dim CurrentYear As Integer = CheckTime.Year
            Dim MonthYear As String = CurrentMonth & "_" & CurrentYear
            Dim LogTableName As String = "DeviceLogs_" & MonthYear
            ' For a CheckTime in November 2023 the view text is redirected to
            ' "DeviceLogs_11_2023".
            vw_Attendancedata = vw_DeviceLogList.Replace("DeviceLogs", LogTableName)

            MyCommand.CommandText = "select LogDate, UserId, EmployeeId, AttDirection,  EmployeeCode,  EmployeeName, CompanySName, DepartmentSName,IsApproved from  ( " & vw_Attendancedata & " )  a  where IsApproved=-1 and AttDirection <> '' and Logdate <= #" & CheckTime.ToString("yyyy-MM-dd HH:mm") & "# order by Logdate Desc"
            ' The same fill-or-merge rule as the range methods applies. If the base read found
            ' nothing, the month query fills the DataSet directly; otherwise only its new (UserId,
            ' LogDate) pairs are imported.
            If SourceDataSet.Tables(0).Rows.Count <= 0 Then

                Try
                    MyFill(MyCommand, SourceDataSet)
                    SourceDataSet.Tables(0).PrimaryKey = New DataColumn() {SourceDataSet.Tables(0).Columns("UserId"), SourceDataSet.Tables(0).Columns("LogDate")}
                    GoTo ne
                Catch ex As Exception
                    GoTo ne
                End Try

            End If
            Try


                MyTableFill(MyCommand, dt_Logs)
                Dim dv As DataView = dt_Logs.DefaultView
                Dim i1 As Integer

                For i1 = 0 To dv.Count - 1
                    Dim dr As DataRow = GetDuplicateLogDetail(dv(i1).Item("LogDate"), SourceDataSet.Tables(0), dv(i1).Item("UserId"))
                    If dr Is Nothing Then
                        SourceDataSet.Tables(0).ImportRow(dv(i1).Row)
                    End If
                Next
            Catch ex As Exception

            End Try
ne:
            SourceDataSet.Tables(0).DefaultView.Sort = "LogDate  Desc"

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub
    ''' <summary>
    ''' Appends the saved field layout for ReportName to ExportedList in FieldOrder order. Each
    ''' entry is one RecordList, with Valuename from ReportFieldValueName and Name from
    ''' ReportFieldDisplayName. The list is not cleared first, so existing items stay at the front.
    ''' A report with no saved rows adds nothing.
    ''' </summary>
    Public Shared Sub GetCustomReportField(ByVal ReportName As String, ByVal objError As ErrorObj, ByVal ExportedList As System.Collections.ArrayList)
        Try
            setupDB()
            Dim MyCommand As New OleDb.OleDbCommand
            ' Single quotes in ReportName are doubled so the name stays inside one SQL string
            ' literal.
            MyCommand.CommandText = "select * from ReportCustom where ReportName='" & Replace(ReportName, "'", "''") & "' order by FieldOrder asc "
            Dim dt_Logs As New DataTable
            MyTableFill(MyCommand, dt_Logs)
            Dim I As Integer
            For I = 0 To dt_Logs.Rows.Count - 1
                Dim varRecordList As New RecordList
                varRecordList.Valuename = dt_Logs.Rows(I)("ReportFieldValueName")
                varRecordList.Name = dt_Logs.Rows(I)("ReportFieldDisplayName")
                ExportedList.Add(varRecordList)
                varRecordList = Nothing
            Next
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the whole saved layout for ReportName: all of its rows are deleted, then one row is
    ''' inserted per list item. Reading it back through GetCustomReportField returns the same order.
    ''' </summary>
    Public Shared Sub SaveExportedList(ByVal ReportName As String, ByVal ExportedList As System.Collections.ArrayList, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim MyCommand As New OleDb.OleDbCommand
            ' The delete runs before any insert. If a later insert fails, the loop stops and the
            ' Catch records the message; rows deleted and rows already inserted stay as they are.
            MyCommand.CommandText = "Delete From ReportCustom Where ReportName='" & Replace(ReportName, "'", "''") & "'"
            MyExecuteNonQuery(MyCommand)


            Dim i As Integer
            For i = 0 To ExportedList.Count - 1
                MyCommand = New OleDb.OleDbCommand
                ' FieldOrder is the list index plus one, so a list of three items stores orders 1,
                ' 2 and 3. Every item must be a RecordList, otherwise CType throws and the Catch
                ' records the error.
                MyCommand.CommandText = "Insert into ReportCustom(ReportName,ReportFieldDisplayName,ReportFieldValueName,FieldOrder) values('" & Replace(ReportName, "'", "''") & "','" & Replace(CType(ExportedList(i), RecordList).Name, "'", "''") & "','" & Replace(CType(ExportedList(i), RecordList).Valuename, "'", "''") & "'," & i + 1 & ")"
                MyExecuteNonQuery(MyCommand)
            Next


        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Reads attendance joined to employee, company, department and category data for yearly
    ''' summaries. The result goes into a new DataSet, filtered by FilterExpression.
    ''' </summary>
    Public Shared Sub LoadReportDataForYearlySummary(ByVal FilterExpression As String, ByRef varErrorObj As ErrorObj, ByRef SourceDataSet As DataSet)
        Try
            setupDB()
            Dim MyCommand As New OleDb.OleDbCommand
            ' The nested INNER JOINs use the parenthesised form Access requires. An attendance row
            ' appears only if its employee has a matching company, department and category.
            MyCommand.CommandText = " select * from (SELECT Employees.EmployementType,Employees.EmployeeId, Employees.Designation,Employees.EmployeeName, Employees.EmployeeCode,Employees.Location ,Departments.DepartmentSName, Departments.DepartmentId, Companies.CompanyId, Companies.CompanySName, Companies.CompanyIsVisible, Categories.CategoryId, AttendanceLogs.AttendanceDate, AttendanceLogs.Duration, AttendanceLogs.Present, AttendanceLogs.Absent,  AttendanceLogs.Status, AttendanceLogs.StatusCode, AttendanceLogs.OverTime, AttendanceLogs.LateBy, AttendanceLogs.EarlyBy , AttendanceLogs.IsOnLeave, AttendanceLogs.LeaveType, AttendanceLogs.LeaveDuration, AttendanceLogs.WeeklyOff, AttendanceLogs.Holiday,Companies.Logo FROM (Categories INNER JOIN (Departments INNER JOIN (Companies INNER JOIN (AttendanceLogs INNER JOIN Employees ON AttendanceLogs.EmployeeId = Employees.EmployeeId) ON Companies.CompanyId = Employees.CompanyId) ON Departments.DepartmentId = Employees.DepartmentId) ON Categories.CategoryId = Employees.CategoryId))  a   where " & FilterExpression
            SourceDataSet = New DataSet

            MyFill(MyCommand, SourceDataSet)
        Catch ex As Exception
            varErrorObj.Message = ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Lists leave entries with their leave type and every employee column, limited to active
    ''' records (RecordStatus=1), latest leave first. FilterExpression must be non-empty, because it
    ''' follows a fixed "and".
    ''' </summary>
    Public Shared Sub GetLeaveEntryDetailsWithFilterExperession(ByVal FilterExpression As String, ByRef varErrorObj As ErrorObj, ByRef SourceDataSet As DataSet)
        Try
            setupDB()
            Dim MyCommand As New OleDb.OleDbCommand
            ' The leave's Remarks is returned as LeaveRemarks, so callers read it under that name
            ' alongside the Employees.* columns.
            MyCommand.CommandText = "select * from (select LeaveTypes.LeaveTypeSName, LeaveEntries.LeaveStatus, LeaveEntries.FromDate, LeaveEntries.ToDate, LeaveEntries.Remarks as LeaveRemarks,LeaveEntries.IsApproved,LeaveEntries.ApprovedBy,Employees.* FROM ((Employees INNER JOIN LeaveEntries ON Employees.EmployeeId = LeaveEntries.EmployeeId) INNER JOIN LeaveTypes ON LeaveEntries.LeaveTypeId = LeaveTypes.LeaveTypeId) )  a  where RecordStatus=1 and " & FilterExpression & " order by FromDate DESC,ToDate DESC"

            MyFill(MyCommand, SourceDataSet)

        Catch ex As Exception
            ' ex.ToString() includes the stack trace, so this message is longer than the
            ' ex.Message stored by most other methods here.
            varErrorObj.Message = ex.ToString() 'Display Error Message

        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Lists outdoor-duty special entries with employee columns. Only SpecialType 'OD' and
    ''' RecordStatus=1 rows are returned, ordered by FromDate then ToDate, newest first.
    ''' </summary>
    Public Shared Sub GetOutDoorEntryDetailsWithFilterExperession(ByVal FilterExpression As String, ByRef varErrorObj As ErrorObj, ByRef SourceDataSet As DataSet)
        Try
            setupDB()
            Dim MyCommand As New OleDb.OleDbCommand
            ' The leave query's rule applies here too: FilterExpression follows a fixed "and" and
            ' must be a complete condition.
            MyCommand.CommandText = "Select * from (select SpecialEntries.FromDate, SpecialEntries.ToDate, SpecialEntries.SpecialType, SpecialEntries.SpecialEntryStatus,SpecialEntries.Duration,SpecialEntries.IsApproved,SpecialEntries.ApprovedBy, SpecialEntries.Remarks as SpecialEntriesRemarks,Employees.* from  (SpecialEntries INNER JOIN Employees ON SpecialEntries.EmployeeId=Employees.EmployeeId) )  a where RecordStatus=1 and SpecialType='OD' and " & FilterExpression & " order by FromDate DESC,ToDate DESC"

            MyFill(MyCommand, SourceDataSet)

        Catch ex As Exception
            varErrorObj.Message = ex.ToString() 'Display Error Message

        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Fills seven named tables in the caller's DataSet with everything needed to work out shifts
    ''' for each employee between FromDate and ToDate. These cover shift definitions, holidays,
    ''' employee and department shift assignments, calendar shifts, scheduled shifts and employee
    ''' details. The tables are added by name, so the DataSet must not already contain any of them.
    ''' </summary>
    Public Shared Sub GetEmployeeShiftSchedulerDetails(ByVal FilterExpression As String, ByVal FromDate As String, ByVal ToDate As String, ByRef varErrorObj As ErrorObj, ByRef SourceDataSet As DataSet)
        Try
            setupDB()

            Dim MyCommand As New OleDb.OleDbCommand
            MyCommand.CommandText = "select * from Shifts where RecordStatus=1  "
            ' DataTable names are unique within a DataSet. Calling this twice with the same
            ' DataSet throws here, and the Catch records the message.
            SourceDataSet.Tables.Add("ShiftDetails")
            MyTableFill(MyCommand, SourceDataSet.Tables("ShiftDetails"))
            ' FromDate and ToDate are inserted as given into date literals, so they must be text
            ' the database reads as dates. Both bounds are inclusive.
            MyCommand.CommandText = "select * from Holidays where HolidayDate  >= #" & FromDate & " # and HolidayDate  <= #" & ToDate & " # "
            SourceDataSet.Tables.Add("HolidayDetails")
            MyTableFill(MyCommand, SourceDataSet.Tables("HolidayDetails"))
            ' Employee shift assignments are kept when their FromDate to ToDate span overlaps the
            ' requested range, on top of the caller's filter.
            MyCommand.CommandText = "Select EmployeeId,ShiftId,FromDate,ToDate from  ( " & vw_EmployeeShiftDetails & " ) a where " & DatewiseFilterExpressionwithFromDateAndTodate(FilterExpression, FromDate, ToDate)
            SourceDataSet.Tables.Add("EmployeeShift")
            MyTableFill(MyCommand, SourceDataSet.Tables("EmployeeShift"))
            ' The fixed condition DepartmentId>0 takes the place of a caller filter, so every
            ' department's shift assignments that overlap the range are loaded.
            MyCommand.CommandText = "Select DepartmentId,ShiftId,FromDate,ToDate,CompanyId from CompanyDepartmentShifts where " & DatewiseFilterExpressionwithFromDateAndTodate("DepartmentId>0", FromDate, ToDate)
            SourceDataSet.Tables.Add("Departmentshift")
            MyTableFill(MyCommand, SourceDataSet.Tables("Departmentshift"))
            ' The window is widened by one day on each side. For 2024-03-01 to 2024-03-31,
            ' ShiftDate runs from 2024-02-29 to 2024-04-01.
            MyCommand.CommandText = "Select * from  ShiftCalendarShifts  where ShiftDate  >= #" & DateAdd(DateInterval.Day, -1, CDate(FromDate)).ToString("yyyy-MM-dd") & " # and ShiftDate <= #" & DateAdd(DateInterval.Day, 1, CDate(ToDate)).ToString("yyyy-MM-dd") & "#"
            SourceDataSet.Tables.Add("ShiftCalendershift")
            MyTableFill(MyCommand, SourceDataSet.Tables("ShiftCalendershift"))

            MyCommand.CommandText = "Select * from  EmployeeShiftSchedule  where ShiftDate  >= #" & DateAdd(DateInterval.Day, -1, CDate(FromDate)).ToString("yyyy-MM-dd") & " # and ShiftDate <= #" & DateAdd(DateInterval.Day, 1, CDate(ToDate)).ToString("yyyy-MM-dd") & "#"
            SourceDataSet.Tables.Add("EmployeeShiftSchedule")
            MyTableFill(MyCommand, SourceDataSet.Tables("EmployeeShiftSchedule"))

            ' The filter is optional here. Without it, every active employee's details are loaded.
            If FilterExpression <> "" Then
                MyCommand.CommandText = "select * from  ( " & vw_EmployeeAndCategoryDetails & " )  a  where " & FilterExpression & " and RecordStatus=1"
            Else
                MyCommand.CommandText = "select * from  ( " & vw_EmployeeAndCategoryDetails & " )  a  where  RecordStatus=1"
            End If
            SourceDataSet.Tables.Add("Employee&CategoryDetails")
            MyTableFill(MyCommand, SourceDataSet.Tables("Employee&CategoryDetails"))


        Catch ex As Exception
            varErrorObj.Message = ex.ToString() 'Display Error Message

        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Adds to FilterExpression a condition that keeps rows whose own FromDate–ToDate span overlaps
    ''' the given range. It is used by GetEmployeeShiftSchedulerDetails.
    ''' </summary>
    Public Shared Function DatewiseFilterExpressionwithFromDateAndTodate(ByVal FilterExpression As String, ByVal FromDate As String, ByVal ToDate As String) As String
        ' An empty filter gets only the date condition; a non-empty one is joined to it with
        ' "and".
        If FilterExpression <> "" Then

            FilterExpression = FilterExpression & " and ((FromDate >= #" & FromDate & "# and "
        Else
            FilterExpression = FilterExpression & "  ((FromDate >= #" & FromDate & "# and "
        End If
        FilterExpression = FilterExpression & " FromDate <= #" & ToDate & "#) or "
        FilterExpression = FilterExpression & " (ToDate >= #" & FromDate & "# and "
        FilterExpression = FilterExpression & " ToDate <= #" & ToDate & "# ) or "
        FilterExpression = FilterExpression & " (FromDate <= #" & FromDate & "# and "
        ' The three OR branches (starts inside, ends inside, covers the range) together match
        ' every overlap. For the range 1–31 March: 20 Feb–5 Mar matches the second branch, 1
        ' Feb–30 Apr matches the third, and 1 Jan–28 Feb matches none. The outer parentheses keep
        ' the caller's condition applied to all three branches, not just the first.
        FilterExpression = FilterExpression & " ToDate >= #" & ToDate & "# ))"
        Return FilterExpression
    End Function
    ''' <summary>
    ''' Returns, through objdataview, the default view of active attendance rows for the listed
    ''' companies, sorted by StringCode then NumericCode.
    ''' </summary>
    Public Shared Sub GetGenerateMemoDetails(ByRef objdataview As DataView, ByVal ObjCompanyIdList As String, ByVal FilterExpression As String, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim MyCommand As New OleDb.OleDbCommand
            ' ObjCompanyIdList goes inside IN(...), so it must be a comma-separated list such as
            ' "1,4,9". An empty list produces "In()" and the command fails. FilterExpression
            ' follows a fixed "And" and must not be empty.
            MyCommand.CommandText = "select * from ( " & vw_AttendanceLogs & " )  a  where RecordStatus =1 and CompanyId In(" & ObjCompanyIdList & ") And " & FilterExpression & " order By StringCode,NumericCode"
            Dim SourceDataSet As New DataSet
            MyFill(MyCommand, SourceDataSet)
            ' The view is taken from a DataSet local to this method. The caller keeps the data
            ' alive only through the returned view.
            objdataview = SourceDataSet.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.ToString
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Loads vehicle log rows into a new DataSet, latest VehicleIntime first, then latest
    ''' VehicleoutTime.
    ''' </summary>
    Public Shared Sub LoadReportDataForVehicleLogs(ByVal FilterExpression As String, ByRef varErrorObj As ErrorObj, ByRef SourceDataSet As DataSet)
        Try
            setupDB()
            Dim MyCommand As New OleDb.OleDbCommand
            ' vw_VehicleLogs is used as the start of the statement itself, not wrapped as a
            ' subquery, so its text must end where a WHERE clause can follow.
            MyCommand.CommandText = vw_VehicleLogs & " where " & FilterExpression & " order by VehicleIntime desc,VehicleoutTime desc "
            SourceDataSet = New DataSet
            MyFill(MyCommand, SourceDataSet)
        Catch ex As Exception
            varErrorObj.Message = ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Loads payslip rows into the caller's DataSet, ordered by StringCode and NumericCode in the
    ''' AscDesc direction. AscDesc needs a leading space and FilterExperession must be non-empty.
    ''' </summary>
    Public Shared Sub GetEmployeePaySlipRecordInDatasset(ByRef SourceDataSet As DataSet, ByVal FilterExperession As String, ByRef objError As Data.Common.ErrorObj, Optional ByVal AscDesc As String = " asc")
        Try

            setupDB()
            Dim MyCommand As New OleDb.OleDbCommand
            MyCommand.CommandText = "select * from  ( " & vw_Payslip & " )  a  where " & FilterExperession & " order by StringCode" & AscDesc & " ,NumericCode " & AscDesc & ""
            MyFill(MyCommand, SourceDataSet)

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Same shape as the payslip method, reading loan rows instead.
    ''' </summary>
    Public Shared Sub GetEmployeeLoanRecordInDatasset(ByRef SourceDataSet As DataSet, ByVal FilterExperession As String, ByRef objError As Data.Common.ErrorObj, Optional ByVal AscDesc As String = " asc")
        Try

            setupDB()
            Dim MyCommand As New OleDb.OleDbCommand
            MyCommand.CommandText = "select * from  ( " & vw_LoanDetails & " )  a  where " & FilterExperession & " order by StringCode" & AscDesc & " ,NumericCode " & AscDesc & ""
            MyFill(MyCommand, SourceDataSet)

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Same shape as the payslip method, reading reimbursement rows instead.
    ''' </summary>
    Public Shared Sub GetEmployeeReimbursementRecordInDatasset(ByRef SourceDataSet As DataSet, ByVal FilterExperession As String, ByRef objError As Data.Common.ErrorObj, Optional ByVal AscDesc As String = " asc")
        Try

            setupDB()
            Dim MyCommand As New OleDb.OleDbCommand
            MyCommand.CommandText = "select * from  ( " & vw_Reimbursement & " )  a  where " & FilterExperession & " order by StringCode" & AscDesc & " ,NumericCode " & AscDesc & ""
            MyFill(MyCommand, SourceDataSet)

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the StatusCode of the employee's attendance row for one date, or an empty string
    ''' when there is no row. Only the date part of AttendanceDate is used in the match.
    ''' </summary>
    Public Shared Function GetDayStatusByEmployeeIdAndAttDate(ByVal EmployeeId As Integer, ByVal AttendanceDate As Date, ByRef objErrorObj As ErrorObj) As String
        Try
            setupDB()

            Dim cmdGetShiftId As New OleDb.OleDbCommand("Select StatusCode from AttendanceLogs Where EmployeeId=" & EmployeeId & " and AttendanceDate= #" & AttendanceDate.ToString("yyyy-MM-dd") & "#")
            Dim dt_daywisestatus As New DataTable
            MyTableFill(cmdGetShiftId, dt_daywisestatus)
            If dt_daywisestatus.Rows.Count > 0 Then
                ' The Object value is converted to String on return. A DBNull StatusCode fails
                ' that conversion and ends in the Catch below.
                Return dt_daywisestatus.Rows(0)("StatusCode")
            Else
                Return ""
            End If
        Catch ex As Exception
            objErrorObj.Message = ex.Message
            ' In a String function the 0 comes back as "0". Callers can tell failure from a real
            ' status only through objErrorObj.Message.
            Return 0
        Finally
            UnloadDB(False)
        End Try
    End Function

    ''' <summary>
    ''' Loads approved device punches joined to employees, limited by device. It reads the base
    ''' DeviceLogs table first, then one monthly DeviceLogs_M_YYYY table per month from strFromDate
    ''' to strToDate, merged on (UserId, LogDate). The dates choose tables only; they do not filter
    ''' rows.
    ''' </summary>
    Public Shared Sub GetManualEntryDetailsWithFilterExperession(ByVal FilterExpression As String, ByRef varErrorObj As ErrorObj, ByRef SourceDataSet As DataSet, ByVal strFromDate As String, ByVal strToDate As String, Optional ByVal TypeOfLogs As String = "")
        Try

            setupDB()

            Dim MyCommand As New OleDb.OleDbCommand
            Dim DeliceId As Integer = 0
            ' The device registered with DeviceSName 'Mobile' is looked up once. If the lookup
            ' fails or finds nothing, DeliceId stays 0.
            Try
                MyCommand.CommandText = "select DeviceId from Devices where DeviceSName='Mobile'"
                Dim dt1 As New DataTable
                MyTableFill(MyCommand, dt1)
                If dt1.Rows.Count > 0 Then
                    DeliceId = dt1.Rows(0)("DeviceId")

                End If

            Catch ex As Exception

            End Try
            MyCommand = New OleDb.OleDbCommand
            ' The approval condition is always added. An empty filter becomes just
            ' "IsApproved=-1", and a non-empty one is joined with "and".
            If FilterExpression = "" Then
                FilterExpression = FilterExpression & " IsApproved=-1 "
            Else
                FilterExpression = FilterExpression & " and  IsApproved=-1 "
            End If
            ' Which devices count depends on TypeOfLogs. Empty TypeOfLogs takes device 1 plus the
            ' mobile device when it exists, for example "in (1,7)", or device 1 alone when it does
            ' not. Any other value takes only the mobile device, so with DeliceId 0 it matches
            ' DeviceID1=0.
            If TypeOfLogs = "" Then
                If DeliceId > 0 Then
                    MyCommand.CommandText = "Select * from (select DeviceLogs.LogDate,DeviceLogs.DeviceId as DeviceID1,DeviceLogs.C2 as DC2,DeviceLogs.C3 as DC3,Employees.*,DeviceLogs.UserId,DeviceLogs.IsApproved from  (DeviceLogs INNER JOIN Employees ON DeviceLogs.UserId=Employees.EmployeeCodeInDevice) )  a where RecordStatus=1 and DeviceID1 in (1," & DeliceId & ") and " & FilterExpression & " order by LogDate Desc"
                Else

                    MyCommand.CommandText = "Select * from (select DeviceLogs.LogDate,DeviceLogs.DeviceId as DeviceID1,DeviceLogs.C2 as DC2,DeviceLogs.C3 as DC3,Employees.*,DeviceLogs.UserId,DeviceLogs.IsApproved from  (DeviceLogs INNER JOIN Employees ON DeviceLogs.UserId=Employees.EmployeeCodeInDevice) )  a where RecordStatus=1 and DeviceID1=1 and " & FilterExpression & " order by LogDate Desc"

                End If
            Else
                ' Only this branch also returns the image and location columns stored with each
                ' punch.
                MyCommand.CommandText = "Select * from (select DeviceLogs.LogDate,DeviceLogs.DeviceId as DeviceID1,DeviceLogs.C2 as DC2,DeviceLogs.C3 as DC3,Employees.*,DeviceLogs.UserId,DeviceLogs.IsApproved,DeviceLogs.EmployeeImage,DeviceLogs.Longitude,DeviceLogs.Latitude,DeviceLogs.LocationAddress from  (DeviceLogs INNER JOIN Employees ON DeviceLogs.UserId=Employees.EmployeeCodeInDevice) )  a where RecordStatus=1 and DeviceID1=" & DeliceId & " and " & FilterExpression & " order by LogDate Desc"
            End If
            MyFill(MyCommand, SourceDataSet)
            SourceDataSet.Tables(0).PrimaryKey = New DataColumn() {SourceDataSet.Tables(0).Columns("UserId"), SourceDataSet.Tables(0).Columns("LogDate")}


            ' The month loop has the same calendar-month boundaries as the other range methods.
            ' The command text is rebuilt each pass from the same branch choice made above.
            Dim datecheck As DateTime = strFromDate
            Do While CDate(CDate(datecheck.Year & "-" & datecheck.Month).ToString("yyyy-MM")) <= CDate(CDate(CDate(strToDate).Year & "-" & CDate(strToDate).Month).ToString("yyyy-MM"))
                Dim dt_Logs As New DataTable
                Dim CurrentMonth As Integer = Convert.ToDateTime(datecheck).Month
                Dim CurrentYear As Integer = Convert.ToDateTime(datecheck).Year
                Dim MonthYear As String = CurrentMonth & "_" & CurrentYear
                Dim LogTableName As String = "DeviceLogs_" & MonthYear
                If TypeOfLogs = "" Then
                    If DeliceId > 0 Then
                        MyCommand.CommandText = "Select * from (select DeviceLogs.LogDate,DeviceLogs.DeviceId as DeviceID1,DeviceLogs.C2 as DC2,DeviceLogs.C3 as DC3,Employees.*,DeviceLogs.UserId,DeviceLogs.IsApproved from  (DeviceLogs INNER JOIN Employees ON DeviceLogs.UserId=Employees.EmployeeCodeInDevice) )  a where RecordStatus=1 and DeviceID1 in (1," & DeliceId & ") and " & FilterExpression & " order by LogDate Desc"
                    Else

                        MyCommand.CommandText = "Select * from (select DeviceLogs.LogDate,DeviceLogs.DeviceId as DeviceID1,DeviceLogs.C2 as DC2,DeviceLogs.C3 as DC3,Employees.*,DeviceLogs.UserId,DeviceLogs.IsApproved from  (DeviceLogs INNER JOIN Employees ON DeviceLogs.UserId=Employees.EmployeeCodeInDevice) )  a where RecordStatus=1 and DeviceID1=1 and " & FilterExpression & " order by LogDate Desc"

                    End If
                Else
                    MyCommand.CommandText = "Select * from (select DeviceLogs.LogDate,DeviceLogs.DeviceId as DeviceID1,DeviceLogs.C2 as DC2,DeviceLogs.C3 as DC3,Employees.*,DeviceLogs.UserId,DeviceLogs.IsApproved,DeviceLogs.EmployeeImage,DeviceLogs.Longitude,DeviceLogs.Latitude,DeviceLogs.LocationAddress from  (DeviceLogs INNER JOIN Employees ON DeviceLogs.UserId=Employees.EmployeeCodeInDevice) )  a where RecordStatus=1 and DeviceID1=" & DeliceId & " and " & FilterExpression & " order by LogDate Desc"
                End If
                ' The whole statement is rewritten, so both the table name and every "DeviceLogs."
                ' column qualifier point at the same monthly table, for example
                ' "DeviceLogs_3_2024.LogDate".
                MyCommand.CommandText = MyCommand.CommandText.Replace("DeviceLogs", LogTableName)
                ' The fill-or-merge rule is the same as in GetEmployeeLogDetailsByDatasset. A
                ' missing monthly table is skipped silently, and earlier rows win on duplicate
                ' (UserId, LogDate) pairs.
                If SourceDataSet.Tables(0).Rows.Count <= 0 Then

                    Try
                        MyFill(MyCommand, SourceDataSet)
                        SourceDataSet.Tables(0).PrimaryKey = New DataColumn() {SourceDataSet.Tables(0).Columns("UserId"), SourceDataSet.Tables(0).Columns("LogDate")}
                        GoTo ne
                    Catch ex As Exception
                        GoTo ne
                    End Try

                End If
                Try


                    MyTableFill(MyCommand, dt_Logs)
                    Dim dv As DataView = dt_Logs.DefaultView
                    Dim i1 As Integer

                    For i1 = 0 To dv.Count - 1
                        Dim dr As DataRow = GetDuplicateLogDetail(dv(i1).Item("LogDate"), SourceDataSet.Tables(0), dv(i1).Item("UserId"))
                        If dr Is Nothing Then
                            SourceDataSet.Tables(0).ImportRow(dv(i1).Row)
                        End If
                    Next
                Catch ex As Exception

                End Try
ne:
                datecheck = datecheck.AddMonths(1)
            Loop
            ' Only the view is ordered by newest LogDate. Tables(0).Rows keeps base rows first,
            ' then imported rows by month.
            SourceDataSet.Tables(0).DefaultView.Sort = "LogDate Desc"
        Catch ex As Exception
            varErrorObj.Message = ex.ToString() 'Display Error Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Loads every row of the custom overtime settings table into a new DataSet that replaces the
    ''' caller's reference.
    ''' </summary>
    Public Shared Sub GetCustomOTSettings(ByRef varErrorObj As ErrorObj, ByRef SourceDataSet As DataSet)
        Try
            setupDB()
            Dim MyCommand As New OleDb.OleDbCommand
            MyCommand.CommandText = "SELECT * FROM  CustomOTReportSettings "
            SourceDataSet = New DataSet
            MyFill(MyCommand, SourceDataSet)
        Catch ex As Exception
            varErrorObj.Message = ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Stores the overtime transaction codes and multipliers in the custom overtime settings table,
    ''' inserting the first row when the table is empty and updating otherwise. All values are
    ''' written as quoted text, with single quotes doubled.
    ''' </summary>
    Public Shared Sub UpdateCustomOTSettings(ByVal WorkDurationTransactionCode As String, ByVal NormalOTTransactionCode As String, ByVal HolidayOTTransactionCode As String, ByVal WeeklyOffOTTransactionCode As String, ByVal NormalOTValue As String, ByVal HolidayOTValue As String, ByVal WeeklyOffOTValue As String, ByRef objError As ErrorObj)

        Try
            setupDB()
            Dim MyCommand As New OleDb.OleDbCommand
            MyCommand.CommandText = "SELECT * FROM  CustomOTReportSettings "
            Dim SourceDataSet As New DataSet
            MyFill(MyCommand, SourceDataSet)
            ' The existing rows are read only to decide between update and insert; their values
            ' are not used.
            If SourceDataSet.Tables(0).Rows.Count > 0 Then
                MyCommand = New OleDb.OleDbCommand
                ' The UPDATE has no WHERE clause, so every row in the table receives the same
                ' values. Starting from an empty table, the insert branch creates one row and
                ' later calls keep changing that row.
                MyCommand.CommandText = "Update  CustomOTReportSettings set WorkDurationTransactionCode='" & Replace(WorkDurationTransactionCode, "'", "''") & "',NormalOTTransactionCode='" & Replace(NormalOTTransactionCode, "'", "''") & "',HolidayOTTransactionCode='" & Replace(HolidayOTTransactionCode, "'", "''") & "',WeeklyOffOTTransactionCode='" & Replace(WeeklyOffOTTransactionCode, "'", "''") & "',NormalOTMultiplyBy='" & Replace(NormalOTValue, "'", "''") & "',WeekOffOTMultiplyBy='" & Replace(WeeklyOffOTValue, "'", "''") & "',HolidayOTMultiplyBy='" & Replace(HolidayOTValue, "'", "''") & "'"
                MyExecuteNonQuery(MyCommand)
            Else
                MyCommand = New OleDb.OleDbCommand
                ' The column list puts WeekOffOTMultiplyBy before HolidayOTMultiplyBy, and the
                ' values follow the same order. WeeklyOffOTValue is therefore stored as the
                ' week-off multiplier and HolidayOTValue as the holiday one.
                MyCommand.CommandText = "Insert into CustomOTReportSettings(WorkDurationTransactionCode,NormalOTTransactionCode,HolidayOTTransactionCode,WeeklyOffOTTransactionCode,NormalOTMultiplyBy,WeekOffOTMultiplyBy,HolidayOTMultiplyBy) values('" & Replace(WorkDurationTransactionCode, "'", "''") & "','" & Replace(NormalOTTransactionCode, "'", "''") & "','" & Replace(HolidayOTTransactionCode, "'", "''") & "','" & Replace(WeeklyOffOTTransactionCode, "'", "''") & "','" & Replace(NormalOTValue, "'", "''") & "','" & Replace(WeeklyOffOTValue, "'", "''") & "','" & Replace(HolidayOTValue, "'", "''") & "')"
                MyExecuteNonQuery(MyCommand)
            End If


        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
#End Region
End Class
End Namespace
