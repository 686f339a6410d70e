' Reads and writes yearly leave allowances per employee and leave type in the EmployeeLeaves
' table, and reads approved leave entries that overlap the current attendance year. Every method
' opens the shared connection with setupDB, runs its queries through the inherited fill and
' execute helpers, and closes it with UnloadDB in a Finally block. Three readers work out the
' attendance year from the start month and day in MasterSettings, falling back a year when today
' is before that start. Failures are not thrown to callers: the exception text goes into the
' ErrorObj, and any ByRef DataView is left as passed in.
Imports eTimeTrackLiteLibrary.Utilities.DatabaseUtilities
Imports eTimeTrackLiteLibrary.Utilities
Imports eTimeTrackLiteLibrary.Utilities.CommonFunctions
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Imports System.Data.OleDb

Namespace Manage
''' <summary>
''' Holds only Shared methods, so callers use it without an instance and every call builds its own
''' commands.
''' </summary>
Public Class EmployeeLeaveManagement
    Inherits DatabaseConnection


    ''' <summary>
    ''' Employee Leave Summary using Usage Based and Entitlement
    ''' </summary>
    ''' <param name="EmployeeId">EmployeeId</param>
    ''' <param name="Year">Year</param>
    ''' <param name="objdataview">DataView</param>
    ''' <param name="objError">ErrorObj</param>
    Public Overloads Shared Sub GetEmployeeLeaveSummary(ByVal EmployeeId As Integer, ByVal Year As String, ByRef objdataview As DataView, ByRef objError As ErrorObj, ByVal LeaveTypeId As String)
        Try
            ' The connection opened here is the one the inherited MyTableFill and MyFill helpers
            ' use, so it must be set up before either query runs.
            setupDB()
            Dim objcmdAttendanceConfig As New OleDbCommand
            objcmdAttendanceConfig.CommandText = "Select AttendanceYearStartMonth,AttendanceYearStartDate From MasterSettings"
            Dim dtAttendanceConfig As DataTable = New DataTable()
            MyTableFill(objcmdAttendanceConfig, dtAttendanceConfig)
            Dim j As Integer = 0
            Dim i As Integer = 0
            Dim sysdate As Date
            ' Building the date from year, month and day drops the time of day, so the comparison
            ' below is by calendar date only.
            sysdate = Now().Year & "-" & Now().Month & "-" & Now().Day


            Dim strstartyear As String = ""
            Dim stryear As String = ""
            Dim objLeaveEntry As New LeaveEntry
            Dim yr As Integer = CInt(Year)

            If dtAttendanceConfig.Rows.Count > 0 Then
                ' The start of the attendance year in the requested year, made from the
                ' MasterSettings month and day and then normalised to yyyy-MM-dd.
                strstartyear = Year & " " & dtAttendanceConfig.Rows(0)("AttendanceYearStartMonth") & " " & dtAttendanceConfig.Rows(0)("AttendanceYearStartDate")
                strstartyear = CDate(strstartyear).ToString("yyyy-MM-dd")
                ' Example: with a start of 1 April and Year "2024", if today is 10 February 2024,
                ' today is before 2024-04-01, so the current attendance year is taken to begin on
                ' 2023-04-01.
                If sysdate < CDate(strstartyear) Then
                    strstartyear = (CInt(Year) - 1) & "-" & dtAttendanceConfig.Rows(0)("AttendanceYearStartMonth") & "-" & dtAttendanceConfig.Rows(0)("AttendanceYearStartDate")
                    strstartyear = CDate(strstartyear).ToString("yyyy-MM-dd")

                    ' LeaveYear rows are looked up by the year in which the attendance year began,
                    ' so in the example above the query uses 2023.
                    yr = CInt(Year) - 1
                End If
                ' The end is one day before the next start, e.g. 2023-04-01 gives 2024-03-31.
                stryear = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Year, 1, CDate(strstartyear))).ToString("yyyy-MM-dd")

            End If

            Dim strCondition As String = ""
            Dim cmd As New OleDbCommand

            ' If MasterSettings has no row, yr stays equal to Year and no shift is applied.
            strCondition = "select * from EmployeeLeaves where EmployeeId=" & EmployeeId & " and LeaveYear=" & yr & ""
            ' An empty LeaveTypeId returns every leave type for the year, and a non-numeric one
            ' makes CInt throw, which ends up in objError.
            If LeaveTypeId <> "" Then
                strCondition = strCondition & " and LeaveTypeId=" & CInt(LeaveTypeId) & ""
            End If
            cmd.CommandText = strCondition

            Dim objDataSet As New DataSet
            MyFill(cmd, objDataSet)

            ' The view wraps the first and only table filled by the select.
            objdataview = objDataSet.Tables(0).DefaultView

        Catch ex As Exception
            ' Only the message is passed back, without the stack trace.
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub


    ''' <summary>
    ''' UpdateActualLeavesByEmployeeIdAndYear
    ''' </summary>
    ''' <param name="EmployeeId"></param>
    ''' <param name="LeaveTypeId"></param>
    ''' <param name="Year"></param>
    ''' <param name="AllowedLeaves"></param>
    ''' <param name="objErrorObj"></param>
    Public Overloads Shared Sub UpdateActualLeavesByEmployeeIdAndYear(ByVal EmployeeId As Integer, ByVal LeaveTypeId As Integer, ByVal Year As String, ByVal AllowedLeaves As Double, ByRef objErrorObj As ErrorObj)
        Try
            If ValidateNumeric(Trim(AllowedLeaves)) = False Then
                objErrorObj.Message = "Please enter Allowed Leaves as a Numeric value."
            End If


            setupDB()

            Dim cmdCheckLeave As OleDbCommand
            ' Looks for an existing row for this employee, year and type so the allowance is
            ' updated in place rather than duplicated. Year is used as given, with no
            ' attendance-year shift.
            cmdCheckLeave = New OleDbCommand("Select EmployeeLeavesId from EmployeeLeaves where EmployeeId= " & EmployeeId & " and LeaveYear=" & CInt(Year) & " and LeaveTypeId=" & LeaveTypeId)
            Dim dtLeave As New DataTable
            MyTableFill(cmdCheckLeave, dtLeave)

            If dtLeave.Rows.Count > 0 Then
                'Update
                Dim cmdUpdateLeave As OleDbCommand
                ' Invariant culture keeps a point as the decimal separator in the SQL text, e.g.
                ' 1.5 is written as 1.5 and never as 1,5. Only the first matching row is changed.
                cmdUpdateLeave = New OleDbCommand("Update EmployeeLeaves set AllowedLeaves=" & AllowedLeaves.ToString(System.Globalization.CultureInfo.InvariantCulture) & " where EmployeeLeavesId=" & dtLeave.Rows(0).Item("EmployeeLeavesId"))
                MyExecuteNonQuery(cmdUpdateLeave)
            Else
                'Insert
                Dim cmdInsertLeave As OleDbCommand
                ' With no existing row, a new one is created holding just the four columns listed.
                cmdInsertLeave = New OleDbCommand("Insert into EmployeeLeaves(EmployeeId,LeaveTypeId,LeaveYear,AllowedLeaves) values(" & EmployeeId & "," & LeaveTypeId & "," & CInt(Year) & "," & AllowedLeaves.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")")
                MyExecuteNonQuery(cmdInsertLeave)
            End If

        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            UnloadDB(True)
        End Try

    End Sub

    ''' <summary>
    ''' Bulk form of the method above: entries of arrEmployeeId and arrLeaveTypeId are paired by
    ''' index, and every pair gets the same AllowedLeaves for Year.
    ''' </summary>
    Public Overloads Shared Sub UpdateActualLeavesByEmployeeIdAndYear(ByVal arrEmployeeId As ArrayList, ByVal arrLeaveTypeId As ArrayList, ByVal Year As String, ByVal AllowedLeaves As Double, ByRef objErrorObj As ErrorObj)
        Try
            If ValidateNumeric(Trim(AllowedLeaves)) = False Then
                objErrorObj.Message = "Please enter Allowed Leaves  a Numeric value."
            End If


            setupDB()
            Dim i As Integer = 0

            ' Each pair runs its own select followed by an update or insert, so the pass costs two
            ' statements per pair. arrLeaveTypeId needs at least as many items as arrEmployeeId,
            ' or the index access throws and the exception text goes into objErrorObj.
            While arrEmployeeId.Count > i

                Dim cmdCheckLeave As OleDbCommand
                cmdCheckLeave = New OleDbCommand("Select EmployeeLeavesId from EmployeeLeaves where EmployeeId= " & CInt(arrEmployeeId(i)) & " and LeaveYear=" & CInt(Year) & " and LeaveTypeId=" & CInt(arrLeaveTypeId(i)))
                Dim dtLeave As New DataTable
                MyTableFill(cmdCheckLeave, dtLeave)

                If dtLeave.Rows.Count > 0 Then
                    'Update
                    Dim cmdUpdateLeave As OleDbCommand
                    cmdUpdateLeave = New OleDbCommand("Update EmployeeLeaves set AllowedLeaves=" & AllowedLeaves.ToString(System.Globalization.CultureInfo.InvariantCulture) & " where EmployeeLeavesId=" & dtLeave.Rows(0).Item("EmployeeLeavesId"))
                    MyExecuteNonQuery(cmdUpdateLeave)
                Else
                    'Insert
                    Dim cmdInsertLeave As OleDbCommand
                    cmdInsertLeave = New OleDbCommand("Insert into EmployeeLeaves(EmployeeId,LeaveTypeId,LeaveYear,AllowedLeaves) values(" & CInt(arrEmployeeId(i)) & "," & CInt(arrLeaveTypeId(i)) & "," & CInt(Year) & "," & AllowedLeaves.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")")
                    MyExecuteNonQuery(cmdInsertLeave)
                End If
                i = i + 1
            End While

        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            UnloadDB()
        End Try

    End Sub

    ''' <summary>
    ''' Employee Leave Summary by year
    ''' </summary>
    ''' <param name="EmployeeId">EmployeeId</param>
    ''' <param name="Year">Year</param>
    ''' <param name="objdataview">DataView</param>
    ''' <param name="objError">ErrorObj</param>
    Public Overloads Shared Sub GetLeaveSummary(ByVal EmployeeId As Integer, ByVal Year As String, ByRef objdataview As DataView, ByRef objError As ErrorObj)
        ' Returns the approved leave entries of one employee that start or end inside the current
        ' attendance year, with their dates clipped to that year.
        Try
            setupDB()
            Dim objcmdAttendanceConfig As New OleDbCommand
            objcmdAttendanceConfig.CommandText = "Select AttendanceYearStartMonth,AttendanceYearStartDate From MasterSettings"
            Dim dtAttendanceConfig As DataTable = New DataTable()
            MyTableFill(objcmdAttendanceConfig, dtAttendanceConfig)
            Dim j As Integer = 0
            Dim i As Integer = 0
            Dim sysdate As Date
            sysdate = Now().Year & "-" & Now().Month & "-" & Now().Day


            Dim strstartyear As String = ""
            Dim stryear As String = ""
            Dim objLeaveEntry As New LeaveEntry

            If dtAttendanceConfig.Rows.Count > 0 Then
                strstartyear = Year & " " & dtAttendanceConfig.Rows(0)("AttendanceYearStartMonth") & " " & dtAttendanceConfig.Rows(0)("AttendanceYearStartDate")
                strstartyear = CDate(strstartyear).ToString("yyyy-MM-dd")
                ' The same fallback as in GetEmployeeLeaveSummary, but no year number is kept
                ' because the filter here is on dates.
                If sysdate < CDate(strstartyear) Then
                    strstartyear = (CInt(Year) - 1) & "-" & dtAttendanceConfig.Rows(0)("AttendanceYearStartMonth") & "-" & dtAttendanceConfig.Rows(0)("AttendanceYearStartDate")
                    strstartyear = CDate(strstartyear).ToString("yyyy-MM-dd")
                End If
                stryear = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Year, 1, CDate(strstartyear))).ToString("yyyy-MM-dd")

            End If


            Dim ActualFromDate As String
            ActualFromDate = strstartyear
            Dim ActualToDate As String
            ActualToDate = stryear

            Dim strCondition As String
            ' The # delimiters are Access date literals. An entry qualifies when either its
            ' FromDate or its ToDate lies inside the period.
            strCondition = "EmployeeId =" & EmployeeId & " and (FromDate Between #" & ActualFromDate & "# And #" & ActualToDate & "# or ToDate  between #" & ActualFromDate & "# And #" & ActualToDate & "#)"

            Dim cmd As New OleDbCommand
            ' vw_LeaveEntries supplies SQL text that is wrapped as a subquery aliased a.
            ' IsApproved is compared with -1, the value Access stores for True.
            cmd.CommandText = "select * from  ( " & vw_LeaveEntries & " )  a  where " & strCondition & " and IsApproved=" & -1

            Dim objDataSet As New DataSet
            MyFill(cmd, objDataSet)

            objdataview = objDataSet.Tables(0).DefaultView

            ' Clips each entry to the period so that day counts made from the view cover only days
            ' inside it. Example: with a period from 2024-04-01 to 2025-03-31, an entry from
            ' 2024-03-28 to 2024-04-03 becomes 2024-04-01 to 2024-04-03. Only the rows of the view
            ' change; nothing is written back to the database.
            While objdataview.Count <> j

                If (objdataview(j).Item("FromDate") < ActualFromDate) Then
                    objdataview(j).Item("FromDate") = ActualFromDate
                End If
                If (objdataview(j).Item("ToDate") > ActualToDate) Then
                    objdataview(j).Item("ToDate") = ActualToDate
                End If
                j = j + 1
            End While
        Catch ex As Exception
            ' Unlike the other methods, this one returns the full exception text, including the
            ' stack trace.
            objError.Message = ex.ToString
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' To Get Leave Type Details By Gender
    ''' </summary>
    ''' <param name="objdataView"></param>
    ''' <param name="Gender"></param>
    ''' <param name="objError"></param>
    Public Overloads Shared Sub GetLeaveTypeDetailsByGender(ByRef objdataView As DataView, ByVal Gender As String, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim cmd As New OleDbCommand
            ' The gender is passed as a positional OleDb parameter rather than joined into the
            ' SQL. Leave types marked 'All' always match, and results are ordered by short name.
            cmd.CommandText = "select * from LeaveTypes where Recordstatus=1 and (Gender = 'All' or Gender = ?) order by LeaveTypeSName"
            ' A Nothing gender becomes an empty string, so only types marked 'All' or with an
            ' empty Gender are returned.
            cmd.Parameters.AddWithValue("?", If(Gender, ""))

            Dim objDataSet As New DataSet
            MyFill(cmd, objDataSet)

            objdataView = objDataSet.Tables(0).DefaultView

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub


    ''' <summary>
    ''' Get Employee Leave Limit By Leave Type ID
    ''' </summary>
    ''' <param name="EmployeeId"></param>
    ''' <param name="LeaveTypeId"></param>
    ''' <param name="Year"></param>
    ''' <param name="objError"></param>
    ''' <returns></returns>
    Public Overloads Shared Function GetEmployeeLeaveLimitByLeaveTypeID(ByVal EmployeeId As Integer, ByVal LeaveTypeId As Integer, ByVal Year As String, ByRef objError As ErrorObj) As Double
        ' -1 is returned when no allowance row exists or when a query fails, which lets callers
        ' tell that apart from a real limit of 0.
        Dim AllowedLeaves As Double = -1

        Try
            setupDB()
            Dim objcmdAttendanceConfig As New OleDbCommand
            objcmdAttendanceConfig.CommandText = "Select AttendanceYearStartMonth,AttendanceYearStartDate From MasterSettings"
            Dim dtAttendanceConfig As DataTable = New DataTable()
            MyTableFill(objcmdAttendanceConfig, dtAttendanceConfig)
            Dim j As Integer = 0
            Dim i As Integer = 0
            Dim sysdate As Date
            sysdate = Now().Year & "-" & Now().Month & "-" & Now().Day


            Dim strstartyear As String = ""
            Dim stryear As String = ""
            Dim objLeaveEntry As New LeaveEntry
            Dim yr As Integer = CInt(Year)

            If dtAttendanceConfig.Rows.Count > 0 Then
                strstartyear = Year & " " & dtAttendanceConfig.Rows(0)("AttendanceYearStartMonth") & " " & dtAttendanceConfig.Rows(0)("AttendanceYearStartDate")
                strstartyear = CDate(strstartyear).ToString("yyyy-MM-dd")
                If sysdate < CDate(strstartyear) Then
                    strstartyear = (CInt(Year) - 1) & "-" & dtAttendanceConfig.Rows(0)("AttendanceYearStartMonth") & "-" & dtAttendanceConfig.Rows(0)("AttendanceYearStartDate")
                    strstartyear = CDate(strstartyear).ToString("yyyy-MM-dd")

                    ' As in GetEmployeeLeaveSummary, the year falls back by one when today
                    ' precedes the attendance-year start, so this limit matches the row that
                    ' summary reads.
                    yr = CInt(Year) - 1
                End If
                stryear = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Year, 1, CDate(strstartyear))).ToString("yyyy-MM-dd")

            End If

            Dim cmdGetData As New OleDbCommand
            cmdGetData.CommandText = "select AllowedLeaves from EmployeeLeaves where EmployeeId=" & EmployeeId & " and LeaveYear=" & yr & " and LeaveTypeId=" & LeaveTypeId
            Dim dtLimit As DataTable = New DataTable()
            MyTableFill(cmdGetData, dtLimit)
            If dtLimit.Rows.Count > 0 Then
                ' Only the first matching row is read.
                AllowedLeaves = dtLimit.Rows(0).Item("AllowedLeaves")
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(True)
        End Try

        Return AllowedLeaves


    End Function

End Class
End Namespace
