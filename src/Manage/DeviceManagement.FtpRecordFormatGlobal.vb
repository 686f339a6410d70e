' Loads the FTP log-upload settings from the FTPRecordFormat table into a FormatSettings object
' and reports problems through an ErrorObj instead of throwing. The one shared method opens the
' connection with setupDB and fills a DataTable through MyTableFill. It then copies the first row
' column by column, putting a fixed default in place of each null, and closes the connection with
' UnloadDB in a Finally block. Both ByRef arguments are replaced with new objects, so whatever the
' caller passed in is discarded. A missing row or a failed query is reported only through the
' Message text.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Windows.Forms
Imports eTimeTrackLiteLibrary.DatabaseConnection
Imports eTimeTrackLiteLibrary.Data.Common
Imports System.IO

Namespace Manage
    Partial Public Class DeviceManagement
        Inherits DatabaseConnection

#Region " FTP Record Section "
        ''' <summary>
        ''' Only row 0 is read, and any further rows in the table are ignored. If the table is
        ''' empty, objGetFormatSettings stays exactly as its constructor leaves it and only the
        ''' error message is set.
        ''' </summary>
        Public Shared Sub GetFTPRecordsFormatGlobalPage(ByRef objErrorObj As ErrorObj, ByRef objGetFormatSettings As Global.eTimeTrackLiteLibrary.Data.Master.FormatSettings)
            ' The settings object is replaced before the query runs, so the caller gets a new
            ' instance even when no row is found or the read fails.
            objGetFormatSettings = New Global.eTimeTrackLiteLibrary.Data.Master.FormatSettings
            setupDB()
            Dim myCMD As New OleDb.OleDbCommand
            objErrorObj = New ErrorObj

            Try
                ' Because this is SELECT *, every column name read below must exist. If one is
                ' missing, Item throws, the Catch takes over, and fields assigned earlier keep the
                ' values already read while later fields keep their constructor values.
                myCMD = New OleDb.OleDbCommand("select  *  from   FTPRecordFormat")
                Dim myTable As New DataTable
                MyTableFill(myCMD, myTable)
                If myTable.Rows.Count > 0 Then
                    ' IIf evaluates both branches and returns Object. For a null Status, the
                    ' string "True" goes to CBool and gives True. A stored value is converted
                    ' directly, so a stored 0 or "False" gives False.
                    objGetFormatSettings.UploadlogToTxtFile = CBool(IIf(IsDBNull(myTable.Rows(0).Item("Status")), "True", myTable.Rows(0).Item("Status")))
                    ' FileName and PrefixFileName both fall back to the pattern text "yyyyMMdd".
                    ' The extension falls back to "txt" with no leading dot. The separator falls
                    ' back to the word "Space", not a space character.
                    objGetFormatSettings.FileName = CStr(IIf(IsDBNull(myTable.Rows(0).Item("FileName")), "yyyyMMdd", myTable.Rows(0).Item("FileName")))
                    objGetFormatSettings.PrefixFileName = CStr(IIf(IsDBNull(myTable.Rows(0).Item("PrefixFileName")), "yyyyMMdd", myTable.Rows(0).Item("PrefixFileName")))
                    objGetFormatSettings.FileExtenstion = CStr(IIf(IsDBNull(myTable.Rows(0).Item("FileFormat")), "txt", myTable.Rows(0).Item("FileFormat")))
                    objGetFormatSettings.FieldSeperator = CStr(IIf(IsDBNull(myTable.Rows(0).Item("Separator")), "Space", myTable.Rows(0).Item("Separator")))
                    ' Each of the nine DataField columns falls back to "NONE". Its matching Format
                    ' column falls back to an empty string.
                    objGetFormatSettings.Field_1_Name = CStr(IIf(IsDBNull(myTable.Rows(0).Item("DataField1")), "NONE", myTable.Rows(0).Item("DataField1")))
                    objGetFormatSettings.Field_2_Name = CStr(IIf(IsDBNull(myTable.Rows(0).Item("DataField2")), "NONE", myTable.Rows(0).Item("DataField2")))
                    objGetFormatSettings.Field_3_Name = CStr(IIf(IsDBNull(myTable.Rows(0).Item("DataField3")), "NONE", myTable.Rows(0).Item("DataField3")))
                    objGetFormatSettings.Field_4_Name = CStr(IIf(IsDBNull(myTable.Rows(0).Item("DataField4")), "NONE", myTable.Rows(0).Item("DataField4")))
                    objGetFormatSettings.Field_5_Name = CStr(IIf(IsDBNull(myTable.Rows(0).Item("DataField5")), "NONE", myTable.Rows(0).Item("DataField5")))
                    objGetFormatSettings.Field_6_Name = CStr(IIf(IsDBNull(myTable.Rows(0).Item("DataField6")), "NONE", myTable.Rows(0).Item("DataField6")))
                    objGetFormatSettings.Field_7_Name = CStr(IIf(IsDBNull(myTable.Rows(0).Item("DataField7")), "NONE", myTable.Rows(0).Item("DataField7")))
                    objGetFormatSettings.Field_8_Name = CStr(IIf(IsDBNull(myTable.Rows(0).Item("DataField8")), "NONE", myTable.Rows(0).Item("DataField8")))
                    objGetFormatSettings.Field_9_Name = CStr(IIf(IsDBNull(myTable.Rows(0).Item("DataField9")), "NONE", myTable.Rows(0).Item("DataField9")))
                    objGetFormatSettings.Field_1_Format = CStr(IIf(IsDBNull(myTable.Rows(0).Item("Format1")), "", myTable.Rows(0).Item("Format1")))
                    objGetFormatSettings.Field_2_Format = CStr(IIf(IsDBNull(myTable.Rows(0).Item("Format2")), "", myTable.Rows(0).Item("Format2")))
                    objGetFormatSettings.Field_3_Format = CStr(IIf(IsDBNull(myTable.Rows(0).Item("Format3")), "", myTable.Rows(0).Item("Format3")))
                    objGetFormatSettings.Field_4_Format = CStr(IIf(IsDBNull(myTable.Rows(0).Item("Format4")), "", myTable.Rows(0).Item("Format4")))
                    objGetFormatSettings.Field_5_Format = CStr(IIf(IsDBNull(myTable.Rows(0).Item("Format5")), "", myTable.Rows(0).Item("Format5")))
                    objGetFormatSettings.Field_6_Format = CStr(IIf(IsDBNull(myTable.Rows(0).Item("Format6")), "", myTable.Rows(0).Item("Format6")))
                    objGetFormatSettings.Field_7_Format = CStr(IIf(IsDBNull(myTable.Rows(0).Item("Format7")), "", myTable.Rows(0).Item("Format7")))
                    objGetFormatSettings.Field_8_Format = CStr(IIf(IsDBNull(myTable.Rows(0).Item("Format8")), "", myTable.Rows(0).Item("Format8")))
                    objGetFormatSettings.Field_9_Format = CStr(IIf(IsDBNull(myTable.Rows(0).Item("Format9")), "", myTable.Rows(0).Item("Format9")))
                    ' Lbl1 and Lbl2 are read into the output-directory label and text box names.
                    ' Like the directory and break values that follow, they become empty strings
                    ' when null.
                    objGetFormatSettings.Out_Dir_lbl_Name = CStr(IIf(IsDBNull(myTable.Rows(0).Item("Lbl1")), "", myTable.Rows(0).Item("Lbl1")))
                    objGetFormatSettings.Out_Dir_txtBox_name = CStr(IIf(IsDBNull(myTable.Rows(0).Item("Lbl2")), "", myTable.Rows(0).Item("Lbl2")))
                    objGetFormatSettings.In_Dir_txtbox_Value = CStr(IIf(IsDBNull(myTable.Rows(0).Item("InDir")), "", myTable.Rows(0).Item("InDir")))
                    objGetFormatSettings.Out_Dir_txtbox_Value = CStr(IIf(IsDBNull(myTable.Rows(0).Item("OutDir")), "", myTable.Rows(0).Item("OutDir")))
                    objGetFormatSettings.BreakIn_txtbx_value = CStr(IIf(IsDBNull(myTable.Rows(0).Item("BreakIn")), "", myTable.Rows(0).Item("BreakIn")))
                    objGetFormatSettings.BreakOut_txtbx_value = CStr(IIf(IsDBNull(myTable.Rows(0).Item("BreakOut")), "", myTable.Rows(0).Item("BreakOut")))
                    ' A null in SqlStatus, MSAccessStatus or OracleStatus becomes False, so the
                    ' fields after these flags are still read.
                    objGetFormatSettings.SqlStatus = CBool(IIf(IsDBNull(myTable.Rows(0).Item("SqlStatus")), "False", myTable.Rows(0).Item("SqlStatus")))
                    objGetFormatSettings.MSAccessStatus = CBool(IIf(IsDBNull(myTable.Rows(0).Item("MSAccessStatus")), "False", myTable.Rows(0).Item("MSAccessStatus")))
                    objGetFormatSettings.OracleStatus = CBool(IIf(IsDBNull(myTable.Rows(0).Item("OracleStatus")), "False", myTable.Rows(0).Item("OracleStatus")))
                    ' EnableSettings and EnableProxy are kept as strings with the text "0" as
                    ' their default. They are not converted with CBool like the status flags
                    ' above, so callers compare them as text.
                    objGetFormatSettings.EnableFTPSettings = CStr(IIf(IsDBNull(myTable.Rows(0).Item("EnableSettings")), "0", myTable.Rows(0).Item("EnableSettings")))
                    objGetFormatSettings.SettingsType = CStr(IIf(IsDBNull(myTable.Rows(0).Item("SettingsType")), "", myTable.Rows(0).Item("SettingsType")))
                    objGetFormatSettings.HostName = CStr(IIf(IsDBNull(myTable.Rows(0).Item("HostName")), "", myTable.Rows(0).Item("HostName")))
                    objGetFormatSettings.UserName = CStr(IIf(IsDBNull(myTable.Rows(0).Item("UserName")), "", myTable.Rows(0).Item("UserName")))
                    ' The user and proxy passwords are copied exactly as the column holds them.
                    ' This method applies no transformation to them.
                    objGetFormatSettings.UserPassword = CStr(IIf(IsDBNull(myTable.Rows(0).Item("UserPassword")), "", myTable.Rows(0).Item("UserPassword")))
                    objGetFormatSettings.Port = CStr(IIf(IsDBNull(myTable.Rows(0).Item("Port")), "", myTable.Rows(0).Item("Port")))
                    objGetFormatSettings.Directory = CStr(IIf(IsDBNull(myTable.Rows(0).Item("Directory")), "", myTable.Rows(0).Item("Directory")))
                    objGetFormatSettings.EnableProxy = CStr(IIf(IsDBNull(myTable.Rows(0).Item("EnableProxy")), "0", myTable.Rows(0).Item("EnableProxy")))
                    objGetFormatSettings.ProxyAddress = CStr(IIf(IsDBNull(myTable.Rows(0).Item("ProxyAddress")), "", myTable.Rows(0).Item("ProxyAddress")))
                    objGetFormatSettings.ProxyUserName = CStr(IIf(IsDBNull(myTable.Rows(0).Item("ProxyUserName")), "", myTable.Rows(0).Item("ProxyUserName")))
                    objGetFormatSettings.ProxyPassword = CStr(IIf(IsDBNull(myTable.Rows(0).Item("ProxyPassword")), "", myTable.Rows(0).Item("ProxyPassword")))
                    objGetFormatSettings.DailyRunTime = CStr(IIf(IsDBNull(myTable.Rows(0).Item("DailyRunTime")), "", myTable.Rows(0).Item("DailyRunTime")))
                    ' FTPReportType is the last column read. When it is null it falls back to
                    ' "Custom", where every other text field here falls back to an empty string.
                    objGetFormatSettings.FTPReportType = CStr(IIf(IsDBNull(myTable.Rows(0).Item("FTPReportType")), "Custom", myTable.Rows(0).Item("FTPReportType")))
                Else
                    ' An empty table is not an exception. The caller learns of it only from this
                    ' message, and the settings object keeps its constructor values.
                    objErrorObj.Message = "FTP Upload  Setting Details Is Missing In Database"
                End If
            Catch ex As Exception
                ' Only the exception text reaches the caller, and the exception itself is
                ' swallowed. The settings object may be partly filled, up to the column that
                ' failed.
                objErrorObj.Message = ex.Message
            Finally
                ' This runs after success, after an empty table and after an exception alike, so
                ' the connection opened by setupDB is always released here.
                UnloadDB(False)
            End Try
        End Sub
#End Region

    End Class
End Namespace
