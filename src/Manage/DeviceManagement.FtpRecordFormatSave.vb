' Saves the single FTP record-format settings row, validates format settings, and reads a few
' settings from the database and from text files. SaveFTPFormatSettings first calls ValidationFTP,
' which in turn calls ValidateForDistinctDataFieldName. Only when validation passes does it open
' the database, delete every FTPRecordFormat row and insert one new row built from the settings
' object. Query exceptions are caught, and their message is passed back through the ByRef
' ErrorObj. GetTableName and GetMDBFileLocation read files in the application base directory and
' fall back to fixed defaults when a file is missing, unreadable or empty.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.IO

Namespace Manage

    Partial Public Class DeviceManagement
        Inherits DatabaseConnection

        ''' <summary>
        ''' Replaces the whole FTPRecordFormat table with one row. If validation fails, the database
        ''' is never opened and the caller gets the validation message. The delete and the insert
        ''' run as two separate commands. A failed insert after a successful delete therefore leaves
        ''' the table empty, with the insert's error in the message.
        ''' </summary>
        Public Shared Sub SaveFTPFormatSettings(ByVal objFormatSettings As Data.Master.FormatSettings, ByRef objErrorObj As Data.Common.ErrorObj)
            objErrorObj = New Data.Common.ErrorObj
            ' ValidationFTP assigns a new ErrorObj to the same ByRef variable, so the instance
            ' created above is replaced by the one holding the validation message.
            If ValidationFTP(objFormatSettings, objErrorObj) Then
                ' setupDB sits outside the Try blocks and is paired with the single UnloadDB in
                ' the Finally of the insert block.
                setupDB()
                Dim _SQL As String = " Delete from FTPRecordFormat "
                Dim _OleDbCommand As New OleDbCommand

                Try
                    _OleDbCommand = New OleDbCommand(_SQL)
                    ' If the delete fails, its message is recorded but the insert still runs. A
                    ' later successful insert does not clear that message, so the caller can see
                    ' an error even though the new row was written.
                    MyExecuteNonQuery(_OleDbCommand)
                Catch ex As Exception
                    objErrorObj.Message = ex.Message
                End Try

                Dim cmd As New OleDbCommand
                Try
                ' Every value is quoted and joined with Chr(39) (') and Chr(44) (,), and Chr(41)
                ' closes the list. The 46 values must stay in the same order as the 46 columns.
                ' Some columns take differently named properties: Status gets UploadlogToTxtFile,
                ' FileFormat gets FileExtenstion, and Lbl1/Lbl2 get
                ' Out_Dir_lbl_Name/Out_Dir_txtBox_name. The three Status flags are written as
                ' Boolean ToString text without SqlText, because both IIf branches are identical.
                ' A Nothing value concatenated with & becomes an empty string, so it is stored as
                ' ''.
                _SQL = "Insert into  FTPRecordFormat" & _
                        "(Status,FileName,PrefixFileName,FileFormat,Separator,DataField1,DataField2,DataField3,DataField4,DataField5,DataField6,DataField7,DataField8,DataField9," & _
                        "Format1,Format2,Format3,Format4,Format5,Format6,Format7,Format8,Format9,Lbl1,Lbl2,InDir,OutDir,BreakIn,BreakOut,SqlStatus,MSAccessStatus," & _
                        "OracleStatus,EnableSettings,SettingsType,HostName,UserName,UserPassword,Port,Directory,EnableProxy,ProxyAddress," & _
                        "ProxyUserName,ProxyPassword,DailyRunTime,LastRunTime,FTPReportType)" & _
                        "values('" & SqlText(IIf(objFormatSettings.UploadlogToTxtFile.ToString = Nothing, "", objFormatSettings.UploadlogToTxtFile.ToString)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.FileName = Nothing, "", objFormatSettings.FileName)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.PrefixFileName = Nothing, "", objFormatSettings.PrefixFileName)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.FileExtenstion = Nothing, "", objFormatSettings.FileExtenstion)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.FieldSeperator = Nothing, "", objFormatSettings.FieldSeperator)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.Field_1_Name = Nothing, "", objFormatSettings.Field_1_Name)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.Field_2_Name = Nothing, "", objFormatSettings.Field_2_Name)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.Field_3_Name = Nothing, "", objFormatSettings.Field_3_Name)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.Field_4_Name = Nothing, "", objFormatSettings.Field_4_Name)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.Field_5_Name = Nothing, "", objFormatSettings.Field_5_Name)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.Field_6_Name = Nothing, "", objFormatSettings.Field_6_Name)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.Field_7_Name = Nothing, "", objFormatSettings.Field_7_Name)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.Field_8_Name = Nothing, "", objFormatSettings.Field_8_Name)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.Field_9_Name = Nothing, "", objFormatSettings.Field_9_Name)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.Field_1_Format = Nothing, "", objFormatSettings.Field_1_Format)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.Field_2_Format = Nothing, "", objFormatSettings.Field_2_Format)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.Field_3_Format = Nothing, "", objFormatSettings.Field_3_Format)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.Field_4_Format = Nothing, "", objFormatSettings.Field_4_Format)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.Field_5_Format = Nothing, "", objFormatSettings.Field_5_Format)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.Field_6_Format = Nothing, "", objFormatSettings.Field_6_Format)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.Field_7_Format = Nothing, "", objFormatSettings.Field_7_Format)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.Field_8_Format = Nothing, "", objFormatSettings.Field_8_Format)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.Field_9_Format = Nothing, "", objFormatSettings.Field_9_Format)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.Out_Dir_lbl_Name = Nothing, "", objFormatSettings.Out_Dir_lbl_Name)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.Out_Dir_txtBox_name = Nothing, "", objFormatSettings.Out_Dir_txtBox_name)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.In_Dir_txtbox_Value = Nothing, "", objFormatSettings.In_Dir_txtbox_Value)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.Out_Dir_txtbox_Value = Nothing, "", objFormatSettings.Out_Dir_txtbox_Value)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.BreakIn_txtbx_value = Nothing, "", objFormatSettings.BreakIn_txtbx_value)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(IIf(objFormatSettings.BreakOut_txtbx_value = Nothing, "", objFormatSettings.BreakOut_txtbx_value)) & Chr(39) & Chr(44) & Chr(39) & _
                        IIf(Not objFormatSettings.SqlStatus, objFormatSettings.SqlStatus.ToString(), objFormatSettings.SqlStatus.ToString()) & Chr(39) & Chr(44) & Chr(39) & _
                        IIf(Not objFormatSettings.MSAccessStatus, objFormatSettings.MSAccessStatus.ToString, objFormatSettings.MSAccessStatus.ToString) & Chr(39) & Chr(44) & Chr(39) & _
                        IIf(Not objFormatSettings.OracleStatus, objFormatSettings.OracleStatus.ToString, objFormatSettings.OracleStatus.ToString()) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(Convert.ToString(objFormatSettings.EnableFTPSettings)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(Convert.ToString(objFormatSettings.SettingsType)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(Convert.ToString(objFormatSettings.HostName)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(Convert.ToString(objFormatSettings.UserName)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(Convert.ToString(objFormatSettings.UserPassword)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(Convert.ToString(objFormatSettings.Port)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(Convert.ToString(objFormatSettings.Directory)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(Convert.ToString(objFormatSettings.EnableProxy)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(Convert.ToString(objFormatSettings.ProxyAddress)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(Convert.ToString(objFormatSettings.ProxyUserName)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(Convert.ToString(objFormatSettings.ProxyPassword)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(Convert.ToString(objFormatSettings.DailyRunTime)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(Convert.ToString(objFormatSettings.LastRunTime)) & Chr(39) & Chr(44) & Chr(39) & _
                        SqlText(Convert.ToString(objFormatSettings.FTPReportType)) & Chr(39) & Chr(41)

                    cmd = New OleDbCommand(_SQL)
                    MyExecuteNonQuery(cmd)

                Catch ex As Exception
                    objErrorObj.Message = ex.Message
                Finally

                    ' Runs whether the insert succeeded or threw, balancing the setupDB call made
                    ' before the delete.
                    UnloadDB(False)
                End Try

            End If
        End Sub

        ''' <summary>
        ''' Doubles each single quote so a value stays inside its quoted literal in the INSERT text.
        ''' For example, O'Brien becomes O''Brien and is written as 'O''Brien'.
        ''' </summary>
        Private Shared Function SqlText(ByVal value As Object) As String
            Return Replace(CStr(value), "'", "''")
        End Function

        ''' <summary>
        ''' Stricter than ValidationFTP because a file extension is required whatever the report
        ''' type. In VB string comparison, Nothing equals "", so a missing extension takes the first
        ''' branch, and .Length is never reached on Nothing. "csv" passes, while "xlsx" (length 4)
        ''' fails.
        ''' </summary>
        Public Shared Function Validation(ByVal objFormatSettings As Data.Master.FormatSettings, ByRef objErrorObj As Data.Common.ErrorObj) As Boolean
            objErrorObj = New Data.Common.ErrorObj
            If objFormatSettings.FileExtenstion = "" Then
                objErrorObj.Message = "Please Enter File Extension."
                Return False
            ElseIf objFormatSettings.FileExtenstion.Length > 3 Then
                objErrorObj.Message = "File Extension Length must not be greater than 3"
                Return False
            End If

            If Not ValidateForDistinctDataFieldName(objFormatSettings, objErrorObj) Then
                Return False
            End If

            Return True
        End Function


        ''' <summary>
        ''' Checks the extension only when FTPReportType is exactly "Custom", so other report types
        ''' may have no extension. In the ElseIf, AndAlso tests the report type first, so a Nothing
        ''' extension on a non-Custom report never reaches .Length.
        ''' </summary>
        Public Shared Function ValidationFTP(ByVal objFormatSettings As Data.Master.FormatSettings, ByRef objErrorObj As Data.Common.ErrorObj) As Boolean
            objErrorObj = New Data.Common.ErrorObj
            If objFormatSettings.FileExtenstion = "" AndAlso objFormatSettings.FTPReportType = "Custom" Then
                objErrorObj.Message = "Please Enter File Extension."
                Return False
            ElseIf objFormatSettings.FTPReportType = "Custom" AndAlso objFormatSettings.FileExtenstion.Length > 3 Then
                objErrorObj.Message = "File Extension Length must not be greater than 3"
                Return False
            End If

            ' ValidateForDistinctDataFieldName also replaces the ByRef ErrorObj, so its message is
            ' the one the caller receives.
            If Not ValidateForDistinctDataFieldName(objFormatSettings, objErrorObj) Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Fails when "Direction" is chosen for more than one of the first seven data field names,
        ''' or when it is chosen once and either the In or Out direction value is blank. For
        ''' example, Field_1_Name = Field_4_Name = "Direction" gives total3 = 2 and the
        ''' distinct-field message. Field_8_Name and Field_9_Name are not part of this check.
        ''' </summary>
        Public Shared Function ValidateForDistinctDataFieldName(ByVal objFormatSettings As Data.Master.FormatSettings, ByRef objErrorObj As Data.Common.ErrorObj) As Boolean
            objErrorObj = New Data.Common.ErrorObj
            Dim total, total1, total2, total3, total4, total5, total6, total7 As Integer
            total = 0 : total1 = 0 : total2 = 0 : total3 = 0 : total4 = 0 : total5 = 0 : total6 = 0 : total7 = 0
            ' New String(6) declares indices 0 to 6, which is the seven elements listed. Matching
            ' is exact and case-sensitive, so "direction" is not counted.
            Dim arr As String() = New String(6) {objFormatSettings.Field_1_Name, objFormatSettings.Field_2_Name, _
                                                 objFormatSettings.Field_3_Name, objFormatSettings.Field_4_Name, _
                                                 objFormatSettings.Field_5_Name, objFormatSettings.Field_6_Name, _
                                                 objFormatSettings.Field_7_Name}
            For Each str As String In arr
                If str = "Direction" Then total3 += 1
                If str = "Punch DateTime" Then total2 += 1
                If str = "Employee code" Then total1 += 1
                If str = "Device Id" Then total5 += 1
                If str = "Device Name" Then total4 += 1
                If str = "Time In Minutes" Then total7 += 1
                If str = "Reserved Field" Then total6 += 1
            Next

            If total3 > 1 Then
                objErrorObj.Message = "Please Select  distinct DIRECTION Data field."
                Return False
            ElseIf total3 = 1 AndAlso (objFormatSettings.Out_Dir_txtbox_Value = "" Or objFormatSettings.In_Dir_txtbox_Value = "") Then
                objErrorObj.Message = "In Direction Field Vlaue or Out Direction field Value Cannot be Blank."
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Reads one FormatN column from LogRecordFormat, a different table from the one
        ''' SaveFTPFormatSettings writes. Integer.Parse turns "3" into the query "select Format3 as
        ''' FieldValue from LogRecordFormat", and it lets only integer text into the column name.
        ''' Non-numeric input throws inside the Try, and its message is recorded. Only the first row
        ''' is read. When the table is empty, FieldValue keeps whatever the caller passed in.
        ''' </summary>
        Public Shared Sub GetFieldValueBySequenceNumber(ByVal SequenceNumber As String, ByRef FieldValue As String, ByRef objErrorObj As Data.Common.ErrorObj)
            objErrorObj = New Data.Common.ErrorObj
            setupDB()
            Dim cmd As New OleDbCommand
            Try
                cmd = New OleDbCommand("select " + " " + "Format" + Integer.Parse(SequenceNumber).ToString() + " as FieldValue" + " " + " from " + " " + " LogRecordFormat ")
                Dim _datatable As DataTable = New DataTable
                MyTableFill(cmd, _datatable)

                If _datatable.Rows.Count > 0 Then
                    ' A DBNull column value is returned as an empty string instead of DBNull.
                    FieldValue = IIf(IsDBNull(_datatable.Rows(0).Item("FieldValue")), "", _datatable.Rows(0).Item("FieldValue"))
                End If

            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                Try
                    ' Disposal has its own Try so that an exception here cannot stop UnloadDB from
                    ' running.
                    cmd.Dispose()
                Catch ex As Exception

                End Try
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the first line of TableName.txt, or "LogRecords" if the file cannot be opened or
        ''' read.
        ''' </summary>
        Public Shared Sub GetTableName(ByRef TableName As String)
            Dim strLine As String = ""

            Try
                Using sr As StreamReader = File.OpenText(AppDomain.CurrentDomain.BaseDirectory & "\TableName.txt")
                    sr.BaseStream.Seek(0, SeekOrigin.Begin)
                    TableName = sr.ReadLine()
                End Using
            Catch ex As Exception
                TableName = "LogRecords"
            End Try

            ' ReadLine returns Nothing for an empty file, and an empty first line also equals
            ' Nothing in VB comparison, so both cases fall back to "LogRecords".
            If TableName = Nothing Then
                TableName = "LogRecords"
            End If
        End Sub

        ''' <summary>
        ''' The first line of MDBDatabaseSettings.txt is read as a flag, and the second line is
        ''' returned as the database file name. "DB_Downloader.mdb" is used when reading fails or
        ''' the second line is missing or empty.
        ''' </summary>
        Public Shared Sub GetMDBFileLocation(ByRef FileName As String)
            Dim strLine As String = ""
            Dim EnableExternalMDBSettings As Boolean
            Try
                Using sr As StreamReader = File.OpenText(AppDomain.CurrentDomain.BaseDirectory & "MDBDatabaseSettings.txt")
                    sr.BaseStream.Seek(0, SeekOrigin.Begin)
                    ' Assigning the line to a Boolean relies on implicit conversion. "True" and
                    ' "False" convert, but text that cannot convert throws and is caught. In that
                    ' case FileName falls back to the default even if the second line holds a
                    ' name.
                    EnableExternalMDBSettings = sr.ReadLine()
                    FileName = sr.ReadLine()
                End Using
            Catch ex As Exception
                FileName = "DB_Downloader.mdb"
            End Try

            ' Covers a file with fewer than two lines or an empty second line, since both leave
            ' FileName equal to Nothing in VB comparison.
            If FileName = Nothing Then
                FileName = "DB_Downloader.mdb"
            End If
        End Sub

    End Class
End Namespace
