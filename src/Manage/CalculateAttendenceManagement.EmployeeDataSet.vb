' Builds per-employee and then per-day slices of a shared attendance DataSet, so later
' calculations work on small tables. LoadEmployeeDataSet runs first for one employee. It copies
' from the global set the rows that belong to that employee, or to their device code, company and
' department, into a DataSet the caller supplies. LoadLocalDataSet then runs for each attendance
' date against that employee set. It narrows each table to the date and adds synthetic in and out
' punches for an approved special entry. Shift-related tables are copied in both steps only when
' the MasterSettings flag IsFixedShift is false, so both calls must see the same flag.
Imports System.Data
Imports System.Data.SqlClient
Namespace Manage
Partial Public Class CalculateAttendenceManagement

    ''' <summary>
    ''' Fills EmployeeDataSet with one table per source table, each keeping the source's name and
    ''' schema. The caller must pass an existing DataSet that does not already hold these names,
    ''' since Tables.Add refuses a duplicate name. EmployeeDeviceCode is returned ByRef for
    ''' LoadLocalDataSet, which stamps it on the punches it creates.
    ''' </summary>
    Shared Sub LoadEmployeeDataSet(ByVal EmployeeId As Integer, ByVal GlobalDataset As DataSet,
                                        ByRef EmployeeDataSet As DataSet, ByRef EmployeeDeviceCode As String)


        Dim CompanyId As String
        Dim DepartmentId As String

        Dim EmployeeerFullstring As String = ""
        EmployeeerFullstring = "" + vbCrLf + "Employee&CategoryDetails Begin: " + Now.ToString("HH:mm:ss.ffff")
        Dim dt As New DataTable()

        Dim drs() As DataRow
        dt = New DataTable()

        drs = GlobalDataset.Tables("Employee&CategoryDetails").Select(" EmployeeId = " + EmployeeId.ToString + " ", "EmployeeId")

        ' Every block repeats this pattern. CopyToDataTable throws on an empty array, so an empty
        ' clone of the source stands in, and the table name and columns stay present for later
        ' code.
        If drs.Length > 0 Then
            dt = drs.CopyToDataTable
        Else
            dt = GlobalDataset.Tables("Employee&CategoryDetails").Clone
        End If
        dt.TableName = "Employee&CategoryDetails"
        EmployeeDataSet.Tables.Add(dt)

        ' The employee row must exist: with no match, the table above is an empty clone and these
        ' Rows(0) reads raise an exception. The device code links the employee to raw punch rows,
        ' which carry it as UserId. DepartmentId and CompanyId are used only to filter
        ' Departmentshift.
        EmployeeDeviceCode = CStr(EmployeeDataSet.Tables("Employee&CategoryDetails").Rows(0)("EmployeeCodeInDevice"))
        DepartmentId = CStr(EmployeeDataSet.Tables("Employee&CategoryDetails").Rows(0)("DepartmentId"))
        CompanyId = CStr(EmployeeDataSet.Tables("Employee&CategoryDetails").Rows(0)("CompanyId"))


        EmployeeerFullstring += "" + vbCrLf + "HolidayDetails Begin: " + Now.ToString("HH:mm:ss.ffff")
        ' An empty filter returns every row, so the full holiday list is copied for each employee
        ' and narrowed by date later.
        drs = GlobalDataset.Tables("HolidayDetails").Select("")

        If drs.Length > 0 Then
            dt = drs.CopyToDataTable
        Else
            dt = GlobalDataset.Tables("HolidayDetails").Clone
        End If
        dt.TableName = "HolidayDetails"
        EmployeeDataSet.Tables.Add(dt)


        EmployeeerFullstring += "" + vbCrLf + "LogRecords Begin: " + Now.ToString("HH:mm:ss.ffff")
        dt = New DataTable()

        drs = GlobalDataset.Tables("LogRecords").Select(" UserId = '" + EmployeeDeviceCode + "'  ")

        If drs.Length > 0 Then
            dt = drs.CopyToDataTable
        Else
            dt = GlobalDataset.Tables("LogRecords").Clone
        End If
        dt.TableName = "LogRecords"
        EmployeeDataSet.Tables.Add(dt)

        EmployeeerFullstring += "" + vbCrLf + "LeaveEntriesDetails Begin: " + Now.ToString("HH:mm:ss.ffff")
        dt = New DataTable()

        drs = GlobalDataset.Tables("LeaveEntriesDetails").Select(" EmployeeId = " + EmployeeId.ToString + " ")

        If drs.Length > 0 Then
            dt = drs.CopyToDataTable
        Else
            dt = GlobalDataset.Tables("LeaveEntriesDetails").Clone
        End If
        dt.TableName = "LeaveEntriesDetails"
        EmployeeDataSet.Tables.Add(dt)

        EmployeeerFullstring += "" + vbCrLf + "SpecialEntriesDetails Begin: " + Now.ToString("HH:mm:ss.ffff")
        dt = New DataTable()

        drs = GlobalDataset.Tables("SpecialEntriesDetails").Select(" EmployeeId = " + EmployeeId.ToString + " ")

        If drs.Length > 0 Then
            dt = drs.CopyToDataTable
        Else
            dt = GlobalDataset.Tables("SpecialEntriesDetails").Clone
        End If
        dt.TableName = "SpecialEntriesDetails"
        EmployeeDataSet.Tables.Add(dt)

        EmployeeerFullstring += "" + vbCrLf + "AttendanceLogs Begin: " + Now.ToString("HH:mm:ss.ffff")

        EmployeeerFullstring += "" + vbCrLf + "AttendanceUpdatedLogs Begin: " + Now.ToString("HH:mm:ss.ffff")
        dt = New DataTable()

        drs = GlobalDataset.Tables("AttendanceUpdatedLogs").Select(" EmployeeId = " + EmployeeId.ToString + " ")

        If drs.Length > 0 Then
            dt = drs.CopyToDataTable
        Else
            dt = GlobalDataset.Tables("AttendanceUpdatedLogs").Clone
        End If

        dt.TableName = "AttendanceUpdatedLogs"
        EmployeeDataSet.Tables.Add(dt)
        Try
            ' A composite key on EmployeeId and AttendanceDate lets callers look up an updated log
            ' with Rows.Find. If a column is absent or the copied rows repeat a pair, the
            ' assignment throws, the error is caught, and the table has no key.
            EmployeeDataSet.Tables("AttendanceUpdatedLogs").PrimaryKey = New DataColumn() {EmployeeDataSet.Tables("AttendanceUpdatedLogs").Columns.Item("EmployeeId"),
                                                                           EmployeeDataSet.Tables("AttendanceUpdatedLogs").Columns.Item("AttendanceDate")}
        Catch ex As Exception

        End Try

        ' MasterSettings must have at least one row. The flag decides whether the roster,
        ' assigned-shift, department-shift and schedule tables are loaded, and LoadLocalDataSet
        ' reads it again to decide whether to narrow them.
        If Not CBool(GlobalDataset.Tables("MasterSettings").Rows(0)("IsFixedShift")) Then
            '' get rosters of employee

            EmployeeerFullstring += "" + vbCrLf + "EmpShiftFromRosters Begin: " + Now.ToString("HH:mm:ss.ffff")
            dt = New DataTable()

            drs = GlobalDataset.Tables("EmpShiftFromRosters").Select(" EmployeeId = " + EmployeeId.ToString)

            If drs.Length > 0 Then
                dt = drs.CopyToDataTable
            Else
                dt = GlobalDataset.Tables("EmpShiftFromRosters").Clone
            End If
            dt.TableName = "EmpShiftFromRosters"
            EmployeeDataSet.Tables.Add(dt)

            EmployeeerFullstring += "" + vbCrLf + "EmployeeShift Begin: " + Now.ToString("HH:mm:ss.ffff")
            dt = New DataTable()

            drs = GlobalDataset.Tables("EmployeeShift").Select(" EmployeeId = " + EmployeeId.ToString)

            If drs.Length > 0 Then
                dt = drs.CopyToDataTable
            Else
                dt = GlobalDataset.Tables("EmployeeShift").Clone
            End If
            dt.TableName = "EmployeeShift"
            EmployeeDataSet.Tables.Add(dt)

            EmployeeerFullstring += "" + vbCrLf + "Departmentshift Begin: " + Now.ToString("HH:mm:ss.ffff")
            dt = New DataTable()

            ' CompanyId and DepartmentId are inserted unquoted into the filter, so they must be
            ' numeric for the expression to parse.
            drs = GlobalDataset.Tables("Departmentshift").Select(" CompanyId = " + CompanyId + " and  DepartmentId = " + DepartmentId)

            If drs.Length > 0 Then
                dt = drs.CopyToDataTable
            Else
                dt = GlobalDataset.Tables("Departmentshift").Clone
            End If
            dt.TableName = "Departmentshift"
            EmployeeDataSet.Tables.Add(dt)

            EmployeeerFullstring += "" + vbCrLf + "EmployeeShiftSchedule Begin: " + Now.ToString("HH:mm:ss.ffff")
            dt = New DataTable()

            drs = GlobalDataset.Tables("EmployeeShiftSchedule").Select(" EmployeeId = " + EmployeeId.ToString)

            If drs.Length > 0 Then
                dt = drs.CopyToDataTable
            Else
                dt = GlobalDataset.Tables("EmployeeShiftSchedule").Clone
            End If
            dt.TableName = "EmployeeShiftSchedule"
            EmployeeDataSet.Tables.Add(dt)
        End If


        drs = Nothing
    End Sub
    ''' <summary>
    ''' Takes the tables built by LoadEmployeeDataSet and copies into LocalDataset only the rows
    ''' relevant to AttendanceDate. AttendanceDate must be a date string that CDate can read and
    ''' that the DataTable expression parser accepts between # marks. Rows are copied, so the
    ''' punches added below change LocalDataset and not EmployeeDataSet.
    ''' </summary>
    Shared Sub LoadLocalDataSet(ByVal AttendanceDate As String, ByVal GlobalDataset As DataSet,
                                         ByVal EmployeeDataSet As DataSet, ByRef LocalDataset As DataSet, ByVal EmployeeDeviceCode As String)

        Dim dt As New DataTable()

        Dim drs() As DataRow
        dt = New DataTable()

        ' The employee table is copied whole, since it already holds only this employee.
        drs = EmployeeDataSet.Tables("Employee&CategoryDetails").Select("")


        If drs.Length > 0 Then
            dt = drs.CopyToDataTable
        Else
            dt = EmployeeDataSet.Tables("Employee&CategoryDetails").Clone
        End If
        dt.TableName = "Employee&CategoryDetails"
        LocalDataset.Tables.Add(dt)


        ' HolidayDate must equal the date exactly, so a stored time part other than midnight does
        ' not match.
        drs = EmployeeDataSet.Tables("HolidayDetails").Select(" HolidayDate=#" + AttendanceDate + "#")


        If drs.Length > 0 Then
            dt = drs.CopyToDataTable
        Else
            dt = EmployeeDataSet.Tables("HolidayDetails").Clone
        End If
        dt.TableName = "HolidayDetails"
        LocalDataset.Tables.Add(dt)


        dt = New DataTable()

        ' The punch window spans three calendar days, from midnight of the day before to 23:59:59
        ' of the day after. Shifts crossing midnight on either side therefore still find their in
        ' and out punches.
        drs = EmployeeDataSet.Tables("LogRecords").Select("  LogDate >= #" + DateAdd(DateInterval.Day, -1, CDate(AttendanceDate)).ToString("yyyy-MM-dd") + " 00:00# and LogDate <= #" + DateAdd(DateInterval.Day, 1, CDate(AttendanceDate)).ToString("yyyy-MM-dd") + " 23:59:59#")

        If drs.Length > 0 Then
            dt = drs.CopyToDataTable
        Else
            dt = EmployeeDataSet.Tables("LogRecords").Clone
        End If
        dt.TableName = "LogRecords"
        LocalDataset.Tables.Add(dt)


        dt = New DataTable()

        ' Both ends are inclusive, so a leave running from the day before up to the attendance
        ' date matches.
        drs = EmployeeDataSet.Tables("LeaveEntriesDetails").Select(" FromDate <= #" + AttendanceDate + "# and ToDate >= #" + AttendanceDate + " #")


        If drs.Length > 0 Then
            dt = drs.CopyToDataTable
        Else
            dt = EmployeeDataSet.Tables("LeaveEntriesDetails").Clone
        End If
        dt.TableName = "LeaveEntriesDetails"
        LocalDataset.Tables.Add(dt)

        dt = New DataTable()

        drs = EmployeeDataSet.Tables("SpecialEntriesDetails").Select(" FromDate <= #" + AttendanceDate + " # and ToDate >= #" + AttendanceDate + "#")

        If drs.Length > 0 Then
            dt = drs.CopyToDataTable
        Else
            dt = EmployeeDataSet.Tables("SpecialEntriesDetails").Clone
        End If
        dt.TableName = "SpecialEntriesDetails"
        LocalDataset.Tables.Add(dt)

        ' Only the first matching special entry is used, and only when it is approved. Its begin
        ' and end times become synthetic punches tagged DeviceSName OD and DeviceId 2, so the
        ' day's calculation sees them like device punches.
        If LocalDataset.Tables("SpecialEntriesDetails").Rows.Count > 0 AndAlso CBool(LocalDataset.Tables("SpecialEntriesDetails").Rows(0)("IsApproved")) = True Then
            Dim BeginTime As String = ""
            Dim EndTime As String = ""

            BeginTime = AttendanceDate & " " & LocalDataset.Tables("SpecialEntriesDetails").Rows(0)("BeginTime")
            ' Passing through CDate gives a fixed yyyy-MM-dd HH:mm:ss text. The same text is
            ' stored as LogDate and used for the exact-match lookup below.
            BeginTime = CDate(BeginTime).ToString("yyyy-MM-dd HH:mm:ss")

            EndTime = AttendanceDate & " " & LocalDataset.Tables("SpecialEntriesDetails").Rows(0)("EndTime")
            EndTime = CDate(EndTime).ToString("yyyy-MM-dd HH:mm:ss")

            ' A range that wraps midnight, such as 22:00 to 06:00, has its end moved to 06:00 of
            ' the next day so the out punch follows the in punch.
            If CDate(BeginTime) > CDate(EndTime) Then
                EndTime = DateAdd(DateInterval.Day, 1, CDate(EndTime)).ToString("yyyy-MM-dd HH:mm:ss")
            End If
            ' A punch already present at exactly this second is not duplicated. One that is a
            ' second off still gets a synthetic punch added beside it.
            drs = LocalDataset.Tables("LogRecords").Select("logDate =#" + BeginTime + "# ")
            If drs.Count = 0 Then

                Dim dr As DataRow = LocalDataset.Tables("LogRecords").NewRow
                dr.BeginEdit()
                dr("LogDate") = BeginTime
                dr("Direction") = "in"
                dr("DeviceSName") = "OD"
                dr("UserId") = EmployeeDeviceCode
                dr("DeviceId") = 2
                dr.EndEdit()

                LocalDataset.Tables("LogRecords").Rows.Add(dr)

            End If

            drs = LocalDataset.Tables("LogRecords").Select("logDate =#" + EndTime + "# ")

            If drs.Count = 0 Then

                Dim dr2 As DataRow = LocalDataset.Tables("LogRecords").NewRow
                dr2.BeginEdit()
                dr2("LogDate") = EndTime
                dr2("Direction") = "out"
                dr2("DeviceSName") = "OD"
                dr2("UserId") = EmployeeDeviceCode
                dr2("DeviceId") = 2
                dr2.EndEdit()

                LocalDataset.Tables("LogRecords").Rows.Add(dr2)

            End If

            ' A null second begin time is replaced by an empty string in the local row so the Trim
            ' test below can convert it to text. EndTime2 is cleared along with it.
            If IsDBNull(LocalDataset.Tables("SpecialEntriesDetails").Rows(0)("BeginTime2")) Then
                LocalDataset.Tables("SpecialEntriesDetails").Rows(0)("BeginTime2") = ""
                LocalDataset.Tables("SpecialEntriesDetails").Rows(0)("EndTime2") = ""
            End If
            ' The optional second range is handled like the first, including the midnight wrap and
            ' the duplicate checks.
            If Trim(LocalDataset.Tables("SpecialEntriesDetails").Rows(0)("BeginTime2")) <> "" Then
                Dim BeginTime2 As String = ""
                Dim EndTime2 As String = ""
                BeginTime2 = AttendanceDate & " " & LocalDataset.Tables("SpecialEntriesDetails").Rows(0)("BeginTime2")
                BeginTime2 = CDate(BeginTime2).ToString("yyyy-MM-dd HH:mm:ss")

                EndTime2 = AttendanceDate & " " & LocalDataset.Tables("SpecialEntriesDetails").Rows(0)("EndTime2")
                EndTime2 = CDate(EndTime2).ToString("yyyy-MM-dd HH:mm:ss")

                If CDate(BeginTime2) > CDate(EndTime2) Then
                    EndTime2 = DateAdd(DateInterval.Day, 1, CDate(EndTime2)).ToString("yyyy-MM-dd HH:mm:ss")
                End If

                drs = LocalDataset.Tables("LogRecords").Select("logDate =#" + BeginTime2 + "# ")
                If drs.Count = 0 Then

                    Dim dr3 As DataRow = LocalDataset.Tables("LogRecords").NewRow
                    dr3.BeginEdit()
                    dr3("LogDate") = BeginTime2
                    dr3("Direction") = "in"
                    dr3("DeviceSName") = "OD"
                    dr3("UserId") = EmployeeDeviceCode
                    dr3("DeviceId") = 2
                    dr3.EndEdit()

                    LocalDataset.Tables("LogRecords").Rows.Add(dr3)

                End If

                drs = LocalDataset.Tables("LogRecords").Select("logDate =#" + EndTime2 + "# ")

                If drs.Count = 0 Then

                    Dim dr4 As DataRow = LocalDataset.Tables("LogRecords").NewRow
                    dr4.BeginEdit()
                    dr4("LogDate") = EndTime2
                    dr4("Direction") = "out"
                    dr4("DeviceSName") = "OD"
                    dr4("UserId") = EmployeeDeviceCode
                    dr4("DeviceId") = 2
                    dr4.EndEdit()

                    LocalDataset.Tables("LogRecords").Rows.Add(dr4)

                End If
            End If

        End If

        ' This must read the same flag as LoadEmployeeDataSet, since the four shift tables exist
        ' in EmployeeDataSet only when it was false there.
        If Not CBool(GlobalDataset.Tables("MasterSettings").Rows(0)("IsFixedShift")) Then

            dt = New DataTable()

            ' The two bounds together mean ShiftDate equals the date.
            drs = EmployeeDataSet.Tables("EmpShiftFromRosters").Select(" ShiftDate <= #" + AttendanceDate + "# and ShiftDate >= #" + AttendanceDate + "#")


            If drs.Length > 0 Then
                dt = drs.CopyToDataTable
            Else
                dt = EmployeeDataSet.Tables("EmpShiftFromRosters").Clone
            End If
            dt.TableName = "EmpShiftFromRosters"
            LocalDataset.Tables.Add(dt)

            dt = New DataTable()

            drs = EmployeeDataSet.Tables("EmployeeShift").Select(" FromDate <= #" + AttendanceDate + "# and ToDate >= #" + AttendanceDate + "#")


            If drs.Length > 0 Then
                dt = drs.CopyToDataTable
            Else
                dt = EmployeeDataSet.Tables("EmployeeShift").Clone
            End If
            dt.TableName = "EmployeeShift"
            LocalDataset.Tables.Add(dt)

            dt = New DataTable()

            ' Department shifts are chosen by validity range, unlike rosters and schedules, which
            ' are keyed by a single date.
            drs = EmployeeDataSet.Tables("Departmentshift").Select(" FromDate <= #" + AttendanceDate + "# and ToDate >= #" + AttendanceDate + "#")


            If drs.Length > 0 Then
                dt = drs.CopyToDataTable
            Else
                dt = EmployeeDataSet.Tables("Departmentshift").Clone
            End If
            dt.TableName = "Departmentshift"
            LocalDataset.Tables.Add(dt)

            dt = New DataTable()

            drs = EmployeeDataSet.Tables("EmployeeShiftSchedule").Select(" ShiftDate <= #" + AttendanceDate + "# and ShiftDate >= #" + AttendanceDate + "#")


            If drs.Length > 0 Then
                dt = drs.CopyToDataTable
            Else
                dt = EmployeeDataSet.Tables("EmployeeShiftSchedule").Clone
            End If
            dt.TableName = "EmployeeShiftSchedule"
            LocalDataset.Tables.Add(dt)
        End If
        drs = Nothing

     End Sub

End Class
End Namespace
