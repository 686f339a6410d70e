' Reads and writes the LogRecordFormat table, which holds the settings for exporting log records:
' file naming, extension, separator, nine data fields with their formats, directories, break
' values and three database flags. The getter opens the connection with setupDB, fills a DataTable
' and copies row zero into ByRef outputs, putting defaults in place of null columns. Saving
' validates a FormatSettings object, deletes every row and then inserts one new row built as a SQL
' string, so the getter reads just row zero. Both methods report failures as a message on a newly
' created ErrorObj instead of throwing, and both close through UnloadDB(False).
Imports System.Data
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.DataAccess
Namespace Manage
Partial Public Class DeviceManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Every output is ByRef. If the table is empty or the query fails, the caller's existing
    ''' values stay as they were, and only objErrorObj.Message shows that anything went wrong.
    ''' </summary>
    Public Shared Sub GetLogRecordsFormatSettings(ByRef Status As Boolean, ByRef FileName As String, ByRef PrefixFileName As String, ByRef FileFormat As String, ByRef Separator As String, ByRef DataField1 As String, ByRef DataField2 As String, ByRef DataField3 As String, ByRef DataField4 As String, ByRef DataField5 As String, ByRef DataField6 As String, ByRef DataField7 As String, ByRef DataField8 As String, ByRef DataField9 As String, ByRef Format1 As String, ByRef Format2 As String, ByRef Format3 As String, ByRef Format4 As String, ByRef Format5 As String, ByRef Format6 As String, ByRef Format7 As String, ByRef Format8 As String, ByRef Format9 As String, ByRef Lbl1 As String, ByRef Lbl2 As String, ByRef InDir As String, ByRef OutDir As String, ByRef BreakIn As String, ByRef BreakOut As String, ByRef SqlStatus As Boolean, ByRef MSAccessStatus As Boolean, ByRef OracleStatus As Boolean, ByRef objErrorObj As Data.Common.ErrorObj)


        ' The connection has to be set up before MyTableFill runs. The Finally block below calls
        ' UnloadDB(False) on every path out of the Try.
        setupDB()
        Dim cmdMaster As New OleDb.OleDbCommand
        ' A fresh ErrorObj is created for each call, so a Message left over from an earlier call
        ' never reaches this caller.
        objErrorObj = New Data.Common.ErrorObj

        Try

            ' No WHERE clause is used because SaveFormatSettings keeps the table at a single row.
            ' If more rows ever exist, only the first one returned is read.
            cmdMaster = New OleDbCommand("select  *  from   LogRecordFormat")
            Dim toTable As New DataTable
            ' MyTableFill loads the whole result into toTable. All later reads come from this
            ' in-memory copy.
            MyTableFill(cmdMaster, toTable)

            If toTable.Rows.Count > 0 Then
                ' A null Status becomes the string "True". IIf returns Object, and the late-bound
                ' assignment turns that string into the Boolean True. IIf always evaluates both
                ' branches, which causes no problem here because reading a null field returns
                ' DBNull.Value instead of throwing.
                Status = IIf(IsDBNull(toTable.Rows(0)("Status")) = True, "True", toTable.Rows(0)("Status"))
                ' FileName and PrefixFileName both fall back to the pattern "yyyyMMdd", FileFormat
                ' to "txt" and Separator to "Space". The nine DataFields fall back to "NONE".
                FileName = IIf(IsDBNull(toTable.Rows(0)("FileName")) = True, "yyyyMMdd", toTable.Rows(0)("FileName"))
                PrefixFileName = IIf(IsDBNull(toTable.Rows(0)("PrefixFileName")) = True, "yyyyMMdd", toTable.Rows(0)("PrefixFileName"))
                FileFormat = IIf(IsDBNull(toTable.Rows(0)("FileFormat")) = True, "txt", toTable.Rows(0)("FileFormat"))
                Separator = IIf(IsDBNull(toTable.Rows(0)("Separator")) = True, "Space", toTable.Rows(0)("Separator"))
                DataField1 = IIf(IsDBNull(toTable.Rows(0)("DataField1")) = True, "NONE", toTable.Rows(0)("DataField1"))
                DataField2 = IIf(IsDBNull(toTable.Rows(0)("DataField2")) = True, "NONE", toTable.Rows(0)("DataField2"))
                DataField3 = IIf(IsDBNull(toTable.Rows(0)("DataField3")) = True, "NONE", toTable.Rows(0)("DataField3"))
                DataField4 = IIf(IsDBNull(toTable.Rows(0)("DataField4")) = True, "NONE", toTable.Rows(0)("DataField4"))
                DataField5 = IIf(IsDBNull(toTable.Rows(0)("DataField5")) = True, "NONE", toTable.Rows(0)("DataField5"))
                DataField6 = IIf(IsDBNull(toTable.Rows(0)("DataField6")) = True, "NONE", toTable.Rows(0)("DataField6"))
                DataField7 = IIf(IsDBNull(toTable.Rows(0)("DataField7")) = True, "NONE", toTable.Rows(0)("DataField7"))
                DataField8 = IIf(IsDBNull(toTable.Rows(0)("DataField8")) = True, "NONE", toTable.Rows(0)("DataField8"))
                DataField9 = IIf(IsDBNull(toTable.Rows(0)("DataField9")) = True, "NONE", toTable.Rows(0)("DataField9"))

                ' Formats, labels, directories and break values fall back to an empty string
                ' instead of a named default.
                Format1 = IIf(IsDBNull(toTable.Rows(0)("Format1")) = True, "", toTable.Rows(0)("Format1"))
                Format2 = IIf(IsDBNull(toTable.Rows(0)("Format2")) = True, "", toTable.Rows(0)("Format2"))
                Format3 = IIf(IsDBNull(toTable.Rows(0)("Format3")) = True, "", toTable.Rows(0)("Format3"))
                Format4 = IIf(IsDBNull(toTable.Rows(0)("Format4")) = True, "", toTable.Rows(0)("Format4"))
                Format5 = IIf(IsDBNull(toTable.Rows(0)("Format5")) = True, "", toTable.Rows(0)("Format5"))
                Format6 = IIf(IsDBNull(toTable.Rows(0)("Format6")) = True, "", toTable.Rows(0)("Format6"))
                Format7 = IIf(IsDBNull(toTable.Rows(0)("Format7")) = True, "", toTable.Rows(0)("Format7"))
                Format8 = IIf(IsDBNull(toTable.Rows(0)("Format8")) = True, "", toTable.Rows(0)("Format8"))
                Format9 = IIf(IsDBNull(toTable.Rows(0)("Format9")) = True, "", toTable.Rows(0)("Format9"))

                Lbl1 = IIf(IsDBNull(toTable.Rows(0)("Lbl1")) = True, "", toTable.Rows(0)("Lbl1"))
                Lbl2 = IIf(IsDBNull(toTable.Rows(0)("Lbl2")) = True, "", toTable.Rows(0)("Lbl2"))
                InDir = IIf(IsDBNull(toTable.Rows(0)("InDir")) = True, "", toTable.Rows(0)("InDir"))
                OutDir = IIf(IsDBNull(toTable.Rows(0)("OutDir")) = True, "", toTable.Rows(0)("OutDir"))
                BreakIn = IIf(IsDBNull(toTable.Rows(0)("BreakIn")) = True, "", toTable.Rows(0)("BreakIn"))
                BreakOut = IIf(IsDBNull(toTable.Rows(0)("BreakOut")) = True, "", toTable.Rows(0)("BreakOut"))
                ' These three flags are read with no null check. A value that cannot convert to
                ' Boolean raises an exception, which the Catch below turns into
                ' objErrorObj.Message.
                SqlStatus = toTable.Rows(0)("SqlStatus")
                MSAccessStatus = toTable.Rows(0)("MSAccessStatus")
                OracleStatus = toTable.Rows(0)("OracleStatus")
            Else
                ' The ByRef outputs are not touched on this path, so callers must check Message to
                ' tell "no settings saved" apart from real data.
                objErrorObj.Message = "LogFormat  Setting Details Is Missing In Database"
            End If
        Catch ex As Exception
            ' Only the exception text is kept. Outputs assigned before the failing column keep
            ' their new values, and the later outputs keep their old ones.
            objErrorObj.Message = ex.Message
        Finally
            ' This runs after success, an empty table or an exception, so the connection opened by
            ' setupDB is always released.
            UnloadDB(False)

        End Try

    End Sub

    ''' <summary>
    ''' The save replaces the settings row in two separate statements: delete all, then insert one.
    ''' The DataField, Format, Lbl and directory columns are filled from the FormatSettings
    ''' properties in the listed column order.
    ''' </summary>
    Public Shared Sub SaveFormatSettings(ByVal objFormatSettings As Data.Master.FormatSettings, ByRef objErrorObj As Data.Common.ErrorObj)
        Dim RecordStatus As Boolean
        ' The error object is reset before Validation runs, so any message Validation sets is what
        ' the caller sees when RecordStatus is False.
        objErrorObj = New Data.Common.ErrorObj
        RecordStatus = Validation(objFormatSettings, objErrorObj)
        ' When validation fails the method returns without opening the connection or changing the
        ' table.
        If RecordStatus = True Then
            Dim SqlQuery, DeleteQuery As String
            setupDB()
            ' The DELETE has no WHERE clause and clears every row, which keeps LogRecordFormat at
            ' one row after the insert.
            DeleteQuery = " Delete from LogRecordFormat "
            Dim cmd As New OleDbCommand
            Try
                cmd = New OleDbCommand(DeleteQuery)
                ' If the delete fails, its message is recorded but execution still goes on to the
                ' insert. A failing insert then overwrites that message.
                MyExecuteNonQuery(cmd)
            Catch ex As Exception
                ' No UnloadDB is called here. The connection stays open for the insert and is
                ' released in that block's Finally.
                objErrorObj.Message = ex.Message
            End Try
            ' Each string value is put in single quotes, and any embedded quote is doubled by
            ' Replace, so a'b is written as 'a''b'. For strings, "= Nothing" is true for both
            ' Nothing and "", so either is stored as an empty string. Status and the three
            ' database flags are stored as Boolean.ToString text, "True" or "False", and each IIf
            ' branch yields the same text. The properties map to columns by position:
            ' Out_Dir_lbl_Name to Lbl1, Out_Dir_txtBox_name to Lbl2, then InDir, OutDir, BreakIn
            ' and BreakOut.
            SqlQuery = "Insert into  LogRecordFormat(Status,FileName,PrefixFileName,FileFormat,Separator,DataField1,DataField2,DataField3,DataField4,DataField5,DataField6,DataField7,DataField8,DataField9,Format1,Format2,Format3,Format4,Format5,Format6,Format7,Format8,Format9,Lbl1,Lbl2,InDir,OutDir,BreakIn,BreakOut,SqlStatus,MSAccessStatus,OracleStatus)values('" & IIf(objFormatSettings.UploadlogToTxtFile.ToString = Nothing, "", objFormatSettings.UploadlogToTxtFile.ToString) _
                                      & "','" & IIf(objFormatSettings.FileName = Nothing, "", Replace(objFormatSettings.FileName, "'", "''")) _
                                      & "','" & IIf(objFormatSettings.PrefixFileName = Nothing, "", Replace(objFormatSettings.PrefixFileName, "'", "''")) _
                                       & "','" & IIf(objFormatSettings.FileExtenstion = Nothing, "", Replace(objFormatSettings.FileExtenstion, "'", "''")) _
                                       & "','" & IIf(objFormatSettings.FieldSeperator = Nothing, "", Replace(objFormatSettings.FieldSeperator, "'", "''")) _
                                       & "','" & IIf(objFormatSettings.Field_1_Name = Nothing, "", Replace(objFormatSettings.Field_1_Name, "'", "''")) _
                                       & "','" & IIf(objFormatSettings.Field_2_Name = Nothing, "", Replace(objFormatSettings.Field_2_Name, "'", "''")) _
                                       & "','" & IIf(objFormatSettings.Field_3_Name = Nothing, "", Replace(objFormatSettings.Field_3_Name, "'", "''")) _
                                       & "','" & IIf(objFormatSettings.Field_4_Name = Nothing, "", Replace(objFormatSettings.Field_4_Name, "'", "''")) _
                                       & "','" & IIf(objFormatSettings.Field_5_Name = Nothing, "", Replace(objFormatSettings.Field_5_Name, "'", "''")) _
                                       & "','" & IIf(objFormatSettings.Field_6_Name = Nothing, "", Replace(objFormatSettings.Field_6_Name, "'", "''")) _
                                       & "','" & IIf(objFormatSettings.Field_7_Name = Nothing, "", Replace(objFormatSettings.Field_7_Name, "'", "''")) _
                                       & "','" & IIf(objFormatSettings.Field_8_Name = Nothing, "", Replace(objFormatSettings.Field_8_Name, "'", "''")) _
                                       & "','" & IIf(objFormatSettings.Field_9_Name = Nothing, "", Replace(objFormatSettings.Field_9_Name, "'", "''")) _
                                        & "','" & IIf(objFormatSettings.Field_1_Format = Nothing, "", Replace(objFormatSettings.Field_1_Format, "'", "''")) _
                                       & "','" & IIf(objFormatSettings.Field_2_Format = Nothing, "", Replace(objFormatSettings.Field_2_Format, "'", "''")) _
                                       & "','" & IIf(objFormatSettings.Field_3_Format = Nothing, "", Replace(objFormatSettings.Field_3_Format, "'", "''")) _
                                       & "','" & IIf(objFormatSettings.Field_4_Format = Nothing, "", Replace(objFormatSettings.Field_4_Format, "'", "''")) _
                                       & "','" & IIf(objFormatSettings.Field_5_Format = Nothing, "", Replace(objFormatSettings.Field_5_Format, "'", "''")) _
                                       & "','" & IIf(objFormatSettings.Field_6_Format = Nothing, "", Replace(objFormatSettings.Field_6_Format, "'", "''")) _
                                       & "','" & IIf(objFormatSettings.Field_7_Format = Nothing, "", Replace(objFormatSettings.Field_7_Format, "'", "''")) _
                                       & "','" & IIf(objFormatSettings.Field_8_Format = Nothing, "", Replace(objFormatSettings.Field_8_Format, "'", "''")) _
                                       & "','" & IIf(objFormatSettings.Field_9_Format = Nothing, "", Replace(objFormatSettings.Field_9_Format, "'", "''")) _
                                         & "','" & IIf(objFormatSettings.Out_Dir_lbl_Name = Nothing, "", Replace(objFormatSettings.Out_Dir_lbl_Name, "'", "''")) _
                                       & "','" & IIf(objFormatSettings.Out_Dir_txtBox_name = Nothing, "", Replace(objFormatSettings.Out_Dir_txtBox_name, "'", "''")) _
                                       & "','" & IIf(objFormatSettings.In_Dir_txtbox_Value = Nothing, "", Replace(objFormatSettings.In_Dir_txtbox_Value, "'", "''")) _
                                       & "','" & IIf(objFormatSettings.Out_Dir_txtbox_Value = Nothing, "", Replace(objFormatSettings.Out_Dir_txtbox_Value, "'", "''")) _
                                       & "','" & IIf(objFormatSettings.BreakIn_txtbx_value = Nothing, "", Replace(objFormatSettings.BreakIn_txtbx_value, "'", "''")) _
                                       & "','" & IIf(objFormatSettings.BreakOut_txtbx_value = Nothing, "", Replace(objFormatSettings.BreakOut_txtbx_value, "'", "''")) _
                                       & "','" & IIf(objFormatSettings.SqlStatus = False, objFormatSettings.SqlStatus.ToString, objFormatSettings.SqlStatus.ToString) _
                                      & "','" & IIf(objFormatSettings.MSAccessStatus = False, objFormatSettings.MSAccessStatus.ToString, objFormatSettings.MSAccessStatus.ToString) _
                                      & "','" & IIf(objFormatSettings.OracleStatus = False, objFormatSettings.OracleStatus.ToString, objFormatSettings.OracleStatus.ToString) _
                                        & "')"

            ' This replaces the command that ran the DELETE. The object created here is itself
            ' replaced on the next line before it is ever used.
            cmd = New OleDbCommand
            Try
                cmd = New OleDbCommand(SqlQuery)
                ' The insert runs on the same connection that setupDB opened. Any failure is
                ' reported only through objErrorObj.
                MyExecuteNonQuery(cmd)
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                ' The connection is released here whether the insert succeeds or fails, including
                ' after a failed delete, because the insert block always runs once validation has
                ' passed.
                UnloadDB(False)
            End Try

        End If


    End Sub

End Class
End Namespace
