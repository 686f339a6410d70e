' Loads the FTP upload and record-format settings from the FTPRecordFormat table and returns them
' twice: through the many ByRef parameters and through a new FormatSettings object, with each null
' column replaced by a fixed default. The method opens the database with setupDB, fills a
' DataTable from an unfiltered select, and reads only the first row. UnloadDB always runs in
' Finally. Failures are not thrown to the caller; they are reported through objErrorObj.Message,
' so callers must check that message before they trust the outputs.
Imports System.Data.OleDb
Imports System
Imports System.Data
Imports System.Convert
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Namespace Manage
Partial Public Class DeviceManagement

    Inherits DatabaseConnection


#Region "FTP REcords FormatSetings"
    ''' <summary>
    ''' Every ByRef output comes from row 0 of the table, and any further rows are ignored. When the
    ''' table is empty, the ByRef parameters keep whatever the caller passed in. In that case
    ''' objGetFormatSettings is a fresh object with its own property defaults, and only the error
    ''' message is set. Each column and its FormatSettings property can differ in name, such as Lbl1
    ''' and Out_Dir_lbl_Name, so a new setting needs the column name, the parameter and the property
    ''' kept in step.
    ''' </summary>
    Public Shared Sub GetFTPRecordsFormatSettings(ByRef Status As Boolean, ByRef FileName As String, ByRef PrefixFileName As String, ByRef FileFormat As String, ByRef Separator As String, ByRef DataField1 As String, ByRef DataField2 As String, ByRef DataField3 As String, ByRef DataField4 As String, ByRef DataField5 As String, ByRef DataField6 As String, ByRef DataField7 As String, ByRef DataField8 As String, ByRef DataField9 As String, ByRef Format1 As String, ByRef Format2 As String, ByRef Format3 As String, ByRef Format4 As String, ByRef Format5 As String, ByRef Format6 As String, ByRef Format7 As String, ByRef Format8 As String, ByRef Format9 As String, ByRef Lbl1 As String, ByRef Lbl2 As String, ByRef InDir As String, ByRef OutDir As String, ByRef BreakIn As String, ByRef BreakOut As String, ByRef SqlStatus As Boolean, ByRef MSAccessStatus As Boolean, ByRef OracleStatus As Boolean, ByRef EnableFTP As String, ByRef SettingsType As String, ByRef HostName As String, ByRef UserName As String, ByRef UserPassword As String, ByRef Port As String, ByRef Directory As String, ByRef EnableProxy As String, ByRef ProxyAddress As String, ByRef ProxyUserName As String, ByRef ProxyPassword As String, ByRef DailyRunTime As String, ByRef FTPReportType As String, ByRef LastRunDate As String, ByRef objErrorObj As Data.Common.ErrorObj, ByRef objGetFormatSettings As Data.Master.FormatSettings)


        ' The caller's FormatSettings reference is always replaced, so an object passed in is
        ' never updated in place.
        objGetFormatSettings = New Data.Master.FormatSettings
        setupDB()
        Dim mySelectQuery As New OleDbCommand
        ' A fresh error object is created on each call, so a message from an earlier call can't
        ' leak into this result.
        objErrorObj = New Data.Common.ErrorObj
        Try
            ' The query has no WHERE or ORDER BY clause. If the table ever holds several rows,
            ' which one counts as "first" depends on the order the provider returns them.
            mySelectQuery = New OleDbCommand("select  *  from   FTPRecordFormat")
            Dim mytable As New DataTable
            ' Row access below assumes the table passed to myTableFill now holds the query result.
            ' A missing column raises an exception on the line that reads it, and the Catch block
            ' handles it.
            myTableFill(mySelectQuery, mytable)
            If (mytable.Rows.Count > 0) Then
                ' A null Status becomes the string "True", and CType then turns it into the
                ' Boolean True. A non-null value that can't convert to Boolean throws, and that
                ' stops all later assignments.
                Status = CType(IIf(IsDBNull(mytable.Rows(0).Item("Status")), "True", mytable.Rows(0).Item("Status")), Boolean)
                ' UploadlogToTxtFile mirrors the Status column, so both outputs always agree.
                objGetFormatSettings.UploadlogToTxtFile = CType(IIf(IsDBNull(mytable.Rows(0).Item("Status")), "True", mytable.Rows(0).Item("Status")), Boolean)
                ' FileName and PrefixFileName both fall back to the literal "yyyyMMdd" when null.
                FileName = CType(IIf(IsDBNull(mytable.Rows(0).Item("FileName")), "yyyyMMdd", mytable.Rows(0).Item("FileName")), String)
                objGetFormatSettings.FileName = CType(IIf(IsDBNull(mytable.Rows(0).Item("FileName")), "yyyyMMdd", mytable.Rows(0).Item("FileName")), String)
                PrefixFileName = CType(IIf(IsDBNull(mytable.Rows(0).Item("PrefixFileName")), "yyyyMMdd", mytable.Rows(0).Item("PrefixFileName")), String)
                objGetFormatSettings.PrefixFileName = CType(IIf(IsDBNull(mytable.Rows(0).Item("PrefixFileName")), "yyyyMMdd", mytable.Rows(0).Item("PrefixFileName")), String)
                ' The FileFormat column feeds both FileFormat and the FileExtenstion property, and
                ' a null gives "txt".
                FileFormat = CType(IIf(IsDBNull(mytable.Rows(0).Item("FileFormat")), "txt", mytable.Rows(0).Item("FileFormat")), String)
                objGetFormatSettings.FileExtenstion = CType(IIf(IsDBNull(mytable.Rows(0).Item("FileFormat")), "txt", mytable.Rows(0).Item("FileFormat")), String)
                ' The default separator is the word "Space", not a space character, so whatever
                ' reads FieldSeperator has to map that name to the real delimiter.
                Separator = CType(IIf(IsDBNull(mytable.Rows(0).Item("Separator")), "Space", mytable.Rows(0).Item("Separator")), String)
                objGetFormatSettings.FieldSeperator = CType(IIf(IsDBNull(mytable.Rows(0).Item("Separator")), "Space", mytable.Rows(0).Item("Separator")), String)
                ' DataField1 through DataField9 each default to "NONE" when null. Each one lines
                ' up by number with Format1 through Format9 and with the Field_n_Name and
                ' Field_n_Format properties.
                DataField1 = CType(IIf(IsDBNull(mytable.Rows(0).Item("DataField1")), "NONE", mytable.Rows(0).Item("DataField1")), String)
                objGetFormatSettings.Field_1_Name = CType(IIf(IsDBNull(mytable.Rows(0).Item("DataField1")), "NONE", mytable.Rows(0).Item("DataField1")), String)
                DataField2 = CType(IIf(IsDBNull(mytable.Rows(0).Item("DataField2")), "NONE", mytable.Rows(0).Item("DataField2")), String)
                objGetFormatSettings.Field_2_Name = CType(IIf(IsDBNull(mytable.Rows(0).Item("DataField2")), "NONE", mytable.Rows(0).Item("DataField2")), String)
                DataField3 = CType(IIf(IsDBNull(mytable.Rows(0).Item("DataField3")), "NONE", mytable.Rows(0).Item("DataField3")), String)
                objGetFormatSettings.Field_3_Name = CType(IIf(IsDBNull(mytable.Rows(0).Item("DataField3")), "NONE", mytable.Rows(0).Item("DataField3")), String)
                DataField4 = CType(IIf(IsDBNull(mytable.Rows(0).Item("DataField4")), "NONE", mytable.Rows(0).Item("DataField4")), String)
                objGetFormatSettings.Field_4_Name = CType(IIf(IsDBNull(mytable.Rows(0).Item("DataField4")), "NONE", mytable.Rows(0).Item("DataField4")), String)
                DataField5 = CType(IIf(IsDBNull(mytable.Rows(0).Item("DataField5")), "NONE", mytable.Rows(0).Item("DataField5")), String)
                objGetFormatSettings.Field_5_Name = CType(IIf(IsDBNull(mytable.Rows(0).Item("DataField5")), "NONE", mytable.Rows(0).Item("DataField5")), String)
                DataField6 = CType(IIf(IsDBNull(mytable.Rows(0).Item("DataField6")), "NONE", mytable.Rows(0).Item("DataField6")), String)
                objGetFormatSettings.Field_6_Name = CType(IIf(IsDBNull(mytable.Rows(0).Item("DataField6")), "NONE", mytable.Rows(0).Item("DataField6")), String)
                DataField7 = CType(IIf(IsDBNull(mytable.Rows(0).Item("DataField7")), "NONE", mytable.Rows(0).Item("DataField7")), String)
                objGetFormatSettings.Field_7_Name = CType(IIf(IsDBNull(mytable.Rows(0).Item("DataField7")), "NONE", mytable.Rows(0).Item("DataField7")), String)
                DataField8 = CType(IIf(IsDBNull(mytable.Rows(0).Item("DataField8")), "NONE", mytable.Rows(0).Item("DataField8")), String)
                objGetFormatSettings.Field_8_Name = CType(IIf(IsDBNull(mytable.Rows(0).Item("DataField8")), "NONE", mytable.Rows(0).Item("DataField8")), String)
                DataField9 = CType(IIf(IsDBNull(mytable.Rows(0).Item("DataField9")), "NONE", mytable.Rows(0).Item("DataField9")), String)
                objGetFormatSettings.Field_9_Name = CType(IIf(IsDBNull(mytable.Rows(0).Item("DataField9")), "NONE", mytable.Rows(0).Item("DataField9")), String)
                ' Format columns default to an empty string rather than "NONE", so an unset format
                ' and an unset field name carry different sentinels.
                Format1 = CType(IIf(IsDBNull(mytable.Rows(0).Item("Format1")), "", mytable.Rows(0).Item("Format1")), String)
                objGetFormatSettings.Field_1_Format = CType(IIf(IsDBNull(mytable.Rows(0).Item("Format1")), "", mytable.Rows(0).Item("Format1")), String)
                Format2 = CType(IIf(IsDBNull(mytable.Rows(0).Item("Format2")), "", mytable.Rows(0).Item("Format2")), String)
                objGetFormatSettings.Field_2_Format = CType(IIf(IsDBNull(mytable.Rows(0).Item("Format2")), "", mytable.Rows(0).Item("Format2")), String)
                Format3 = CType(IIf(IsDBNull(mytable.Rows(0).Item("Format3")), "", mytable.Rows(0).Item("Format3")), String)
                objGetFormatSettings.Field_3_Format = CType(IIf(IsDBNull(mytable.Rows(0).Item("Format3")), "", mytable.Rows(0).Item("Format3")), String)
                Format4 = CType(IIf(IsDBNull(mytable.Rows(0).Item("Format4")), "", mytable.Rows(0).Item("Format4")), String)
                objGetFormatSettings.Field_4_Format = CType(IIf(IsDBNull(mytable.Rows(0).Item("Format4")), "", mytable.Rows(0).Item("Format4")), String)
                Format5 = CType(IIf(IsDBNull(mytable.Rows(0).Item("Format5")), "", mytable.Rows(0).Item("Format5")), String)
                objGetFormatSettings.Field_5_Format = CType(IIf(IsDBNull(mytable.Rows(0).Item("Format5")), "", mytable.Rows(0).Item("Format5")), String)
                Format6 = CType(IIf(IsDBNull(mytable.Rows(0).Item("Format6")), "", mytable.Rows(0).Item("Format6")), String)
                objGetFormatSettings.Field_6_Format = CType(IIf(IsDBNull(mytable.Rows(0).Item("Format6")), "", mytable.Rows(0).Item("Format6")), String)
                Format7 = CType(IIf(IsDBNull(mytable.Rows(0).Item("Format7")), "", mytable.Rows(0).Item("Format7")), String)
                objGetFormatSettings.Field_7_Format = CType(IIf(IsDBNull(mytable.Rows(0).Item("Format7")), "", mytable.Rows(0).Item("Format7")), String)
                Format8 = CType(IIf(IsDBNull(mytable.Rows(0).Item("Format8")), "", mytable.Rows(0).Item("Format8")), String)
                objGetFormatSettings.Field_8_Format = CType(IIf(IsDBNull(mytable.Rows(0).Item("Format8")), "", mytable.Rows(0).Item("Format8")), String)
                Format9 = CType(IIf(IsDBNull(mytable.Rows(0).Item("Format9")), "", mytable.Rows(0).Item("Format9")), String)
                objGetFormatSettings.Field_9_Format = CType(IIf(IsDBNull(mytable.Rows(0).Item("Format9")), "", mytable.Rows(0).Item("Format9")), String)
                ' Lbl1 fills Out_Dir_lbl_Name and Lbl2 fills Out_Dir_txtBox_name. Both default to
                ' an empty string.
                Lbl1 = CType(IIf(IsDBNull(mytable.Rows(0).Item("Lbl1")), "", mytable.Rows(0).Item("Lbl1")), String)
                objGetFormatSettings.Out_Dir_lbl_Name = CType(IIf(IsDBNull(mytable.Rows(0).Item("Lbl1")), "", mytable.Rows(0).Item("Lbl1")), String)
                Lbl2 = CType(IIf(IsDBNull(mytable.Rows(0).Item("Lbl2")), "", mytable.Rows(0).Item("Lbl2")), String)
                objGetFormatSettings.Out_Dir_txtBox_name = CType(IIf(IsDBNull(mytable.Rows(0).Item("Lbl2")), "", mytable.Rows(0).Item("Lbl2")), String)
                ' The InDir, OutDir, BreakIn and BreakOut columns map to the In_Dir_txtbox_Value,
                ' Out_Dir_txtbox_Value, BreakIn_txtbx_value and BreakOut_txtbx_value properties.
                ' All four fall back to an empty string.
                InDir = CType(IIf(IsDBNull(mytable.Rows(0).Item("InDir")), "", mytable.Rows(0).Item("InDir")), String)
                objGetFormatSettings.In_Dir_txtbox_Value = CType(IIf(IsDBNull(mytable.Rows(0).Item("InDir")), "", mytable.Rows(0).Item("InDir")), String)
                OutDir = CType(IIf(IsDBNull(mytable.Rows(0).Item("OutDir")), "", mytable.Rows(0).Item("OutDir")), String)
                objGetFormatSettings.Out_Dir_txtbox_Value = CType(IIf(IsDBNull(mytable.Rows(0).Item("OutDir")), "", mytable.Rows(0).Item("OutDir")), String)
                BreakIn = CType(IIf(IsDBNull(mytable.Rows(0).Item("BreakIn")), "", mytable.Rows(0).Item("BreakIn")), String)
                objGetFormatSettings.BreakIn_txtbx_value = CType(IIf(IsDBNull(mytable.Rows(0).Item("BreakIn")), "", mytable.Rows(0).Item("BreakIn")), String)
                BreakOut = CType(IIf(IsDBNull(mytable.Rows(0).Item("BreakOut")), "", mytable.Rows(0).Item("BreakOut")), String)
                objGetFormatSettings.BreakOut_txtbx_value = CType(IIf(IsDBNull(mytable.Rows(0).Item("BreakOut")), "", mytable.Rows(0).Item("BreakOut")), String)
                ' A null in SqlStatus, MSAccessStatus or OracleStatus becomes False, so the
                ' outputs after these flags are still read.
                SqlStatus = CType(IIf(IsDBNull(mytable.Rows(0).Item("SqlStatus")), "False", mytable.Rows(0).Item("SqlStatus")), Boolean)
                ' The property takes the already converted local value instead of reading the row
                ' again, so it always matches the ByRef output.
                objGetFormatSettings.SqlStatus = SqlStatus
                MSAccessStatus = CType(IIf(IsDBNull(mytable.Rows(0).Item("MSAccessStatus")), "False", mytable.Rows(0).Item("MSAccessStatus")), Boolean)
                objGetFormatSettings.MSAccessStatus = MSAccessStatus
                OracleStatus = CType(IIf(IsDBNull(mytable.Rows(0).Item("OracleStatus")), "False", mytable.Rows(0).Item("OracleStatus")), Boolean)
                objGetFormatSettings.OracleStatus = OracleStatus
                ' The EnableSettings column fills EnableFTP and EnableFTPSettings as strings, not
                ' Booleans. A null gives "0", so callers compare text rather than test a flag.
                EnableFTP = CType(IIf(IsDBNull(mytable.Rows(0).Item("EnableSettings")), "0", mytable.Rows(0).Item("EnableSettings")), String)
                objGetFormatSettings.EnableFTPSettings = CType(IIf(IsDBNull(mytable.Rows(0).Item("EnableSettings")), "0", mytable.Rows(0).Item("EnableSettings")), String)
                SettingsType = CType(IIf(IsDBNull(mytable.Rows(0).Item("SettingsType")), "", mytable.Rows(0).Item("SettingsType")), String)
                objGetFormatSettings.SettingsType = CType(IIf(IsDBNull(mytable.Rows(0).Item("SettingsType")), "", mytable.Rows(0).Item("SettingsType")), String)
                ' Host, user, password, port and directory are passed through exactly as stored.
                ' Port stays a string whose default is "", so any numeric use has to handle the
                ' empty case.
                HostName = CType(IIf(IsDBNull(mytable.Rows(0).Item("HostName")), "", mytable.Rows(0).Item("HostName")), String)
                objGetFormatSettings.HostName = CType(IIf(IsDBNull(mytable.Rows(0).Item("HostName")), "", mytable.Rows(0).Item("HostName")), String)
                UserName = CType(IIf(IsDBNull(mytable.Rows(0).Item("UserName")), "", mytable.Rows(0).Item("UserName")), String)
                objGetFormatSettings.UserName = CType(IIf(IsDBNull(mytable.Rows(0).Item("UserName")), "", mytable.Rows(0).Item("UserName")), String)
                UserPassword = CType(IIf(IsDBNull(mytable.Rows(0).Item("UserPassword")), "", mytable.Rows(0).Item("UserPassword")), String)
                objGetFormatSettings.UserPassword = CType(IIf(IsDBNull(mytable.Rows(0).Item("UserPassword")), "", mytable.Rows(0).Item("UserPassword")), String)
                Port = CType(IIf(IsDBNull(mytable.Rows(0).Item("Port")), "", mytable.Rows(0).Item("Port")), String)
                objGetFormatSettings.Port = CType(IIf(IsDBNull(mytable.Rows(0).Item("Port")), "", mytable.Rows(0).Item("Port")), String)
                Directory = CType(IIf(IsDBNull(mytable.Rows(0).Item("Directory")), "", mytable.Rows(0).Item("Directory")), String)
                objGetFormatSettings.Directory = CType(IIf(IsDBNull(mytable.Rows(0).Item("Directory")), "", mytable.Rows(0).Item("Directory")), String)
                ' EnableProxy follows the same pattern as EnableSettings: it stays a string and
                ' defaults to "0" when null.
                EnableProxy = CType(IIf(IsDBNull(mytable.Rows(0).Item("EnableProxy")), "0", mytable.Rows(0).Item("EnableProxy")), String)
                objGetFormatSettings.EnableProxy = CType(IIf(IsDBNull(mytable.Rows(0).Item("EnableProxy")), "0", mytable.Rows(0).Item("EnableProxy")), String)
                ' Proxy address and credentials default to an empty string and are copied as
                ' stored.
                ProxyAddress = CType(IIf(IsDBNull(mytable.Rows(0).Item("ProxyAddress")), "", mytable.Rows(0).Item("ProxyAddress")), String)
                objGetFormatSettings.ProxyAddress = CType(IIf(IsDBNull(mytable.Rows(0).Item("ProxyAddress")), "", mytable.Rows(0).Item("ProxyAddress")), String)
                ProxyUserName = CType(IIf(IsDBNull(mytable.Rows(0).Item("ProxyUserName")), "", mytable.Rows(0).Item("ProxyUserName")), String)
                objGetFormatSettings.ProxyUserName = CType(IIf(IsDBNull(mytable.Rows(0).Item("ProxyUserName")), "", mytable.Rows(0).Item("ProxyUserName")), String)
                ProxyPassword = CType(IIf(IsDBNull(mytable.Rows(0).Item("ProxyPassword")), "", mytable.Rows(0).Item("ProxyPassword")), String)
                objGetFormatSettings.ProxyPassword = CType(IIf(IsDBNull(mytable.Rows(0).Item("ProxyPassword")), "", mytable.Rows(0).Item("ProxyPassword")), String)
                ' DailyRunTime stays a string, and a null gives "".
                DailyRunTime = CType(IIf(IsDBNull(mytable.Rows(0).Item("DailyRunTime")), "", mytable.Rows(0).Item("DailyRunTime")), String)
                objGetFormatSettings.DailyRunTime = CType(IIf(IsDBNull(mytable.Rows(0).Item("DailyRunTime")), "", mytable.Rows(0).Item("DailyRunTime")), String)
                ' For a null FTPReportType, both the parameter and the object property on the
                ' next line get "Custom".
                FTPReportType = CType(IIf(IsDBNull(mytable.Rows(0).Item("FTPReportType")), "Custom", mytable.Rows(0).Item("FTPReportType")), String)
                objGetFormatSettings.FTPReportType = CType(IIf(IsDBNull(mytable.Rows(0).Item("FTPReportType")), "Custom", mytable.Rows(0).Item("FTPReportType")), String)
                ' The LastRunTime column fills the LastRunDate parameter and the LastRunTime
                ' property. A null yields the literal "1900-01-01". A stored value is converted to
                ' String by CType, so its text form depends on the column's type and not on a
                ' fixed pattern.
                LastRunDate = CType(IIf(IsDBNull(mytable.Rows(0).Item("LastRunTime")), "1900-01-01", mytable.Rows(0).Item("LastRunTime")), String)
                objGetFormatSettings.LastRunTime = CType(IIf(IsDBNull(mytable.Rows(0).Item("LastRunTime")), "1900-01-01", mytable.Rows(0).Item("LastRunTime")), String)

            Else
                ' Only this message tells the caller that no settings row exists, because the
                ' method sets no status flag for this case.
                objErrorObj.Message = "FTP Upload  Setting Details Is Missing In Database"
            End If
        Catch ex As Exception
            ' Any exception is swallowed here. Outputs assigned before the failing line keep their
            ' new values, and later ones keep the caller's values. For example, if the Port column
            ' were missing, the read at the Port line would throw after HostName, UserName and
            ' UserPassword were already set, but Port, Directory and the rest would be left
            ' untouched.
            objErrorObj.Message = ex.Message

        Finally
            ' This runs on the success, empty-table and error paths alike, which pairs it with the
            ' setupDB call at the start of the method.
            UnloadDB(False)
        End Try
    End Sub
#End Region

End Class
End Namespace
