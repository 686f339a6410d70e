Imports eTimeTrackLiteLibrary.DBase
Imports eTimeTrackLiteLibrary.Data
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.HttpContext
Imports System.Security.Cryptography
Imports System.Web.HttpServerUtility
Imports System.Web.UI.Page
Imports System.IO

Namespace Manage
    Partial Public Class ServiceManagement

        ''' <summary>
        ''' Copies the first row of FTPRecordFormat into objGetFormatSettings and puts a fixed
        ''' default in place of each null column. Failure is reported through objError rather than
        ''' thrown, so callers check its Message after the call.
        ''' </summary>
        Public Shared Sub GetFTPRecordsFormatGlobalPage(ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj, ByRef objGetFormatSettings As eTimeTrackLiteLibrary.Data.Master.FormatSettings, ByVal sSource As String, ByVal sPreviousPage As String)
            ' Clearing the message first means an empty message after the call shows the read
            ' completed without an exception.
            objError.Message = ""
            Dim dbConn As OleDbConnection = Nothing
            Try

                setupDB1(dbConn, sSource, sPreviousPage)
                dbConn.Open()
                Dim dr As OleDbDataReader
                Dim command As OleDbCommand = New OleDbCommand
                Dim strQuery As String
                strQuery = "select * from " & "FTPRecordFormat"

                command.CommandText = strQuery
                command.CommandType = CommandType.Text
                command.Connection = dbConn
                command.CommandText = RefineQueryForWeb(command.CommandText, dbConn)
                dr = command.ExecuteReader()
                ' Only one row is read. If the table is empty, every field of objGetFormatSettings
                ' keeps the value it had before the call.
                If dr.Read() Then
                    ' IIf evaluates both of its arguments, so each column is read even when it is
                    ' null. A column name missing from the result throws here, which leaves the
                    ' fields assigned so far in place and the rest untouched.
                    objGetFormatSettings.UploadlogToTxtFile = IIf(IsDBNull(dr("Status")), "True", dr("Status"))
                    objGetFormatSettings.FileName = IIf(IsDBNull(dr("FileName")), "yyyyMMdd", dr("FileName"))
                    objGetFormatSettings.PrefixFileName = IIf(IsDBNull(dr("PrefixFileName")), "yyyyMMdd", dr("PrefixFileName"))
                    objGetFormatSettings.FileExtenstion = IIf(IsDBNull(dr("FileFormat")), "txt", dr("FileFormat"))
                    objGetFormatSettings.FieldSeperator = IIf(IsDBNull(dr("Separator")), "Space", dr("Separator"))
                    objGetFormatSettings.Field_1_Name = IIf(IsDBNull(dr("DataField1")), "NONE", dr("DataField1"))
                    objGetFormatSettings.Field_2_Name = IIf(IsDBNull(dr("DataField2")), "NONE", dr("DataField2"))
                    objGetFormatSettings.Field_3_Name = IIf(IsDBNull(dr("DataField3")), "NONE", dr("DataField3"))
                    objGetFormatSettings.Field_4_Name = IIf(IsDBNull(dr("DataField4")), "NONE", dr("DataField4"))
                    objGetFormatSettings.Field_5_Name = IIf(IsDBNull(dr("DataField5")), "NONE", dr("DataField5"))
                    objGetFormatSettings.Field_6_Name = IIf(IsDBNull(dr("DataField6")), "NONE", dr("DataField6"))
                    objGetFormatSettings.Field_7_Name = IIf(IsDBNull(dr("DataField7")), "NONE", dr("DataField7"))
                    objGetFormatSettings.Field_8_Name = IIf(IsDBNull(dr("DataField8")), "NONE", dr("DataField8"))
                    objGetFormatSettings.Field_9_Name = IIf(IsDBNull(dr("DataField9")), "NONE", dr("DataField9"))
                    objGetFormatSettings.Field_1_Format = IIf(IsDBNull(dr("Format1")), "", dr("Format1"))
                    objGetFormatSettings.Field_2_Format = IIf(IsDBNull(dr("Format2")), "", dr("Format2"))
                    objGetFormatSettings.Field_3_Format = IIf(IsDBNull(dr("Format3")), "", dr("Format3"))
                    objGetFormatSettings.Field_4_Format = IIf(IsDBNull(dr("Format4")), "", dr("Format4"))
                    objGetFormatSettings.Field_5_Format = IIf(IsDBNull(dr("Format5")), "", dr("Format5"))
                    objGetFormatSettings.Field_6_Format = IIf(IsDBNull(dr("Format6")), "", dr("Format6"))
                    objGetFormatSettings.Field_7_Format = IIf(IsDBNull(dr("Format7")), "", dr("Format7"))
                    objGetFormatSettings.Field_8_Format = IIf(IsDBNull(dr("Format8")), "", dr("Format8"))
                    objGetFormatSettings.Field_9_Format = IIf(IsDBNull(dr("Format9")), "", dr("Format9"))
                    objGetFormatSettings.Out_Dir_lbl_Name = IIf(IsDBNull(dr("Lbl1")), "", dr("Lbl1"))
                    objGetFormatSettings.Out_Dir_txtBox_name = IIf(IsDBNull(dr("Lbl2")), "", dr("Lbl2"))
                    objGetFormatSettings.In_Dir_txtbox_Value = IIf(IsDBNull(dr("InDir")), "", dr("InDir"))
                    objGetFormatSettings.Out_Dir_txtbox_Value = IIf(IsDBNull(dr("OutDir")), "", dr("OutDir"))
                    objGetFormatSettings.BreakIn_txtbx_value = IIf(IsDBNull(dr("BreakIn")), "", dr("BreakIn"))
                    objGetFormatSettings.BreakOut_txtbx_value = IIf(IsDBNull(dr("BreakOut")), "", dr("BreakOut"))
                    ' The three database-status flags default to the Boolean False, while the FTP
                    ' and proxy enable flags default to the string "0".
                    objGetFormatSettings.SqlStatus = IIf(IsDBNull(dr("SqlStatus")), False, dr("SqlStatus"))
                    objGetFormatSettings.MSAccessStatus = IIf(IsDBNull(dr("MSAccessStatus")), False, dr("MSAccessStatus"))
                    objGetFormatSettings.OracleStatus = IIf(IsDBNull(dr("OracleStatus")), False, dr("OracleStatus"))
                    objGetFormatSettings.EnableFTPSettings = IIf(IsDBNull(dr("EnableSettings")), "0", dr("EnableSettings"))
                    objGetFormatSettings.SettingsType = IIf(IsDBNull(dr("SettingsType")), "", dr("SettingsType"))
                    objGetFormatSettings.HostName = IIf(IsDBNull(dr("HostName")), "", dr("HostName"))
                    objGetFormatSettings.UserName = IIf(IsDBNull(dr("UserName")), "", dr("UserName"))
                    objGetFormatSettings.UserPassword = IIf(IsDBNull(dr("UserPassword")), "", dr("UserPassword"))
                    objGetFormatSettings.Port = IIf(IsDBNull(dr("Port")), "", dr("Port"))
                    objGetFormatSettings.Directory = IIf(IsDBNull(dr("Directory")), "", dr("Directory"))
                    objGetFormatSettings.EnableProxy = IIf(IsDBNull(dr("EnableProxy")), "0", dr("EnableProxy"))
                    objGetFormatSettings.ProxyAddress = IIf(IsDBNull(dr("ProxyAddress")), "", dr("ProxyAddress"))
                    objGetFormatSettings.ProxyUserName = IIf(IsDBNull(dr("ProxyUserName")), "", dr("ProxyUserName"))
                    objGetFormatSettings.ProxyPassword = IIf(IsDBNull(dr("ProxyPassword")), "", dr("ProxyPassword"))
                    objGetFormatSettings.DailyRunTime = IIf(IsDBNull(dr("DailyRunTime")), "", dr("DailyRunTime"))
                    ' The default uses the same yyyy-MM-dd HH:mm layout that
                    ' UpdateFTPUploadSettings writes, so both paths give a string of one shape.
                    objGetFormatSettings.LastRunTime = IIf(IsDBNull(dr("LastRunTime")), "1900-01-01 00:00", dr("LastRunTime"))
                    objGetFormatSettings.FTPReportType = IIf(IsDBNull(dr("FTPReportType")), "Custom", dr("FTPReportType"))
                End If
                dr.Close()
                command.Dispose()
            Catch ex As Exception
                ' Because objError is ByRef, the caller's reference is swapped for a new object
                ' carrying the message.
                objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                objError.Message = ex.Message
            Finally
                If dbConn.State <> ConnectionState.Closed Then
                    dbConn.Close()
                End If
                dbConn.Dispose()
                dbConn = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Looks up a log row by the two-column primary key of dt_Logs, passing UserId then LogDate
        ''' to match the key order set in GetEmployeeLogsForCustomExport. It returns Nothing when no
        ''' row matches. Rows.Find throws if the table has no primary key, so the key must be set
        ''' before calling.
        ''' </summary>
        Public Shared Function GetDuplicateLogDetail(ByVal LogDate As String, ByVal dt_Logs As DataTable, ByVal UserId As String) As DataRow
            Return dt_Logs.Rows.Find(New Object() {UserId, LogDate})
        End Function

        ''' <summary>
        ''' Gathers approved logs from DeviceLogs and from one monthly log table per calendar month
        ''' between FromDate and ToDate. It keeps one row per UserId and LogDate and returns them
        ''' sorted through objdataview.
        ''' </summary>
        Public Shared Sub GetEmployeeLogsForCustomExport(ByRef objdataview As DataView, ByVal CompanyIdList As String, ByVal FilterExperession As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj, ByVal FromDate As String, ByVal ToDate As String, ByVal sSource As String, ByVal sPreviousPage As String)

            Dim dbConn As OleDbConnection = Nothing
            ' Every log column is qualified with the DeviceLogs prefix, which lets the monthly
            ' loop retarget the whole query by a plain text replace.
            Dim strNonDynamic As String = "SELECT DeviceLogs.LogDate , DeviceLogs.WorkCode, DeviceLogs.DeviceLogId, Employees.EmployeeId, DeviceLogs.Direction, Devices.DeviceSName, Employees.EmployeeCode, Employees.EmployeeCodeInDevice, Employees.EmployeeName, Companies.CompanySName, Departments.DepartmentSName, Categories.CategorySName, Devices.DeviceId, Devices.DeviceType, Employees.StringCode, Employees.NumericCode, Companies.CompanyIsVisible, Employees.Status as EmployeesStatus, Employees.Designation, Employees.Location,Employees.EmployementType, Departments.DepartmentId, Companies.CompanyId, Categories.CategoryId, DeviceLogs.UserId, Employees.RecordStatus, DeviceLogs.AttDirection , Devices.DeviceFName,DeviceLogs.Downloaddate,DeviceLogs.C2,DeviceLogs.C3,DeviceLogs.C4,DeviceLogs.C5,Devices.SerialNumber,DeviceLogs.IsApproved FROM (DeviceLogs INNER JOIN Devices ON DeviceLogs.DeviceId = Devices.DeviceId) INNER JOIN (((Employees INNER JOIN Categories ON Employees.CategoryId = Categories.CategoryId) INNER JOIN Companies ON Employees.CompanyId = Companies.CompanyId) INNER JOIN Departments ON Employees.DepartmentId = Departments.DepartmentId) ON DeviceLogs.UserId = Employees.EmployeeCodeInDevice "
            Try
                setupDB1(dbConn, sSource, sPreviousPage)
                dbConn.Open()
                Dim objCmd As OleDbCommand
                Dim objda As OleDbDataAdapter
                Dim strquery As String

                ' The join is wrapped as a subquery aliased a, so FilterExperession and the sort
                ' can name its output columns without table prefixes. FilterExperession is
                ' inserted as raw SQL text and must be a complete condition. An empty string
                ' leaves a trailing "and" and the query fails.
                strquery = "select * from  ( " & strNonDynamic & " )  a  where IsApproved=-1 and  CompanyId > 0 and " & FilterExperession & " order by Logdate asc,StringCode,NumericCode"

                objCmd = New OleDbCommand

                objCmd.Connection = dbConn
                objCmd.CommandText = RefineQueryForWeb(strquery, dbConn)
                objCmd.CommandType = CommandType.Text
                objda = New OleDbDataAdapter()
                objda.SelectCommand = objCmd

                Dim ds_Logs As New DataSet
                objda.Fill(ds_Logs)
                ' GetDuplicateLogDetail searches on this key of UserId and LogDate. Setting the
                ' key throws if two rows share both values, and the outer Catch then reports that
                ' through objError.
                ds_Logs.Tables(0).PrimaryKey = New DataColumn() {ds_Logs.Tables(0).Columns("UserId"), ds_Logs.Tables(0).Columns("LogDate")}

                ' FromDate and ToDate are strings converted by the runtime, so they must parse as
                ' dates under the current culture.
                Dim FromDateTime As DateTime = FromDate
                strquery = ""
                ' Both sides are reduced to the first day of their month by formatting year and
                ' month and parsing the result back. The loop therefore runs once per calendar
                ' month, from FromDate's month through ToDate's month inclusive, whatever the day
                ' parts are. Two dates in the same month give one pass. A FromDate in a later
                ' month than ToDate gives none.
                While CDate(CDate(FromDateTime.Year & "-" & FromDateTime.Month).ToString("yyyy-MM")) <= CDate(CDate(CDate(ToDate).Year & "-" & CDate(ToDate).Month).ToString("yyyy-MM"))

                    Dim DynamicDbLogs As String = strNonDynamic
                    Dim dt_Logs_month As New DataTable
                    Dim Logs_Month As Integer = Convert.ToDateTime(FromDateTime).Month
                    Dim Logs_Year As Integer = Convert.ToDateTime(FromDateTime).Year
                    ' The month is not zero-padded, so month 3 of year Y targets DeviceLogs_3_Y
                    ' and month 11 targets DeviceLogs_11_Y.
                    Dim TableFormat As String = Logs_Month & "_" & Logs_Year
                    TableFormat = "DeviceLogs_" & TableFormat
                    ' Replace changes every occurrence of DeviceLogs, including the column
                    ' qualifiers, so the whole query reads from the monthly table.
                    DynamicDbLogs = DynamicDbLogs.Replace("DeviceLogs", TableFormat)

                    objCmd = New OleDbCommand
                    objda = New OleDbDataAdapter

                    strquery = "select * from  ( " & DynamicDbLogs & " )  a  where IsApproved=-1 and CompanyId > 0 and " & FilterExperession & " order by Logdate asc,StringCode,NumericCode"

                    ' While nothing has been collected yet, the month's rows are filled straight
                    ' into the main table. Once it holds rows, later months go through a duplicate
                    ' check instead.
                    If ds_Logs.Tables(0).Rows.Count <= 0 Then
                        ' A missing monthly table or any other error in this month is swallowed,
                        ' so that month simply adds no rows and the loop moves on.
                        Try

                            objCmd.Connection = dbConn
                            objCmd.CommandText = RefineQueryForWeb(strquery, dbConn)
                            objCmd.CommandType = CommandType.Text
                            objda.SelectCommand = objCmd
                            ' Fill adds to the same first table, since the DataSet already holds a
                            ' table of the default name. The key is set again for the lookups in
                            ' later months.
                            objda.Fill(ds_Logs)
                            ds_Logs.Tables(0).PrimaryKey = New DataColumn() {ds_Logs.Tables(0).Columns("UserId"), ds_Logs.Tables(0).Columns("LogDate")}

                        Catch ex As Exception

                        End Try
                    Else

                        Try
                            Dim ClsDBLogs As OleDbCommand = New OleDbCommand
                            ClsDBLogs.Connection = dbConn
                            ClsDBLogs.CommandText = RefineQueryForWeb(strquery, dbConn)
                            ClsDBLogs.CommandType = CommandType.Text
                            Dim DaLogs As OleDbDataAdapter = New OleDbDataAdapter
                            DaLogs.SelectCommand = ClsDBLogs

                            ' The month is filled into its own table first, so each row can be
                            ' checked against the collected rows before it is copied.
                            DaLogs.Fill(dt_Logs_month)

                            ClsDBLogs.Dispose()
                            DaLogs.Dispose()

                            Dim dataView_dbLogs As DataView = dt_Logs_month.DefaultView

                            Dim i As Integer
                            ' Rows are visited in the month table's default view order, which
                            ' decides which of two same-key rows within one month is kept.
                            For i = 0 To dataView_dbLogs.Count - 1

                                Dim dupplicate_LogRow As DataRow = GetDuplicateLogDetail(dataView_dbLogs(i)("LogDate"), ds_Logs.Tables(0), dataView_dbLogs(i)("UserId"))
                                ' Rows already collected win. A key found in DeviceLogs or an
                                ' earlier month keeps that row, and the later one is dropped. Each
                                ' imported row joins the keyed table, so a second row with the
                                ' same key inside the same month is dropped too.
                                If dupplicate_LogRow Is Nothing Then
                                    ds_Logs.Tables(0).ImportRow(dataView_dbLogs(i).Row)
                                End If
                            Next

                        Catch ex As Exception

                        End Try

                    End If
                    ' The loop test uses only the year and month of FromDateTime. A day clamped by
                    ' AddMonths, such as the 31st becoming the 30th or earlier, therefore does not
                    ' skip or repeat a month.
                    FromDateTime = FromDateTime.AddMonths(1)
                End While


                ' objdataview is replaced only on success. On an exception, the caller's view is
                ' left as it was.
                objdataview = ds_Logs.Tables(0).DefaultView

                ' Imported rows are appended after the existing ones, so the view is sorted again
                ' by date, then StringCode and NumericCode, matching the order in each query.
                objdataview.Sort() = " Logdate Asc,StringCode Asc,NumericCode Asc"
                ' These are the command and adapter from the last month pass, or from the first
                ' query when no month was visited.
                objCmd.Dispose()
                objda.Dispose()

            Catch ex As Exception
                objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj
                objError.Message = ex.Message
            Finally
                If dbConn.State <> ConnectionState.Closed Then
                    dbConn.Close()
                End If
                dbConn.Dispose()
                dbConn = Nothing
            End Try

        End Sub

        ''' <summary>
        ''' Stamps the current time, to the minute, into LastRunTime on every row of
        ''' FTPRecordFormat, since the update has no WHERE clause. GetFTPRecordsFormatGlobalPage
        ''' reads this value back.
        ''' </summary>
        Public Shared Sub UpdateFTPUploadSettings(ByRef objErrorObj As eTimeTrackLiteLibrary.Data.Common.ErrorObj, ByVal sSource As String, ByVal sPreviousPage As String)
            Dim dbConn As OleDbConnection = Nothing
            Try
                setupDB1(dbConn, sSource, sPreviousPage)
                dbConn.Open()
                Dim objCmd As OleDbCommand
                objCmd = New OleDbCommand
                objCmd.CommandType = CommandType.Text
                objCmd.Connection = dbConn
                ' The time is embedded as a quoted yyyy-MM-dd HH:mm literal, so the database must
                ' accept that text for the column.
                objCmd.CommandText = "Update FTPRecordFormat set LastRunTime='" & Now.ToString("yyyy-MM-dd HH:mm") & "'"

                objCmd.CommandText = RefineQueryForWeb(objCmd.CommandText, dbConn)
                objCmd.ExecuteNonQuery()
                objCmd.Dispose()

            Catch ex As Exception
                ' Unlike the read methods, this one updates the existing error object in place
                ' rather than replacing it, so the caller's object must not be Nothing.
                objErrorObj.Message = ex.Message
            Finally
                If dbConn.State <> ConnectionState.Closed Then
                    dbConn.Close()
                End If
                dbConn.Dispose()
            End Try
        End Sub

    End Class
End Namespace
