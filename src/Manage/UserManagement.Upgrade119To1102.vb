' Moves a stored database schema forward one release at a time, from "eTimeTrackLite 10.19"
' through 10.20, 11.0 and 11.1 to 11.2. Each of the four subs reads Version from the first
' MasterSettings row and acts only when it equals the exact string the previous sub writes. It
' then runs column changes and back-fill updates chosen by DBTypeCode ("123", "789" or "319") and
' stamps the next version string. The subs must therefore run in that order, and a sub that finds
' any other version changes nothing. Failed statements are caught and ignored per group, so the
' stamp is written even when a step fails, except in the last sub, where it also depends on a
' migration result.
Namespace Manage
Partial Public Class UserManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Update version 119 to 120
    ''' </summary>
    Public Shared Sub UPdateVersion119to120()
        setupDB()
        Dim dt As DataTable
        Dim Version As String = ""
        Dim MasterKey As String = ""
        Dim objOLECmd As New OleDb.OleDbCommand
        ' The "319" branch selects only Version, while the other codes also fetch C15.
        If DBTypeCode = "319" Then
            objOLECmd.CommandText = "select Version from MasterSettings"
        Else
            objOLECmd.CommandText = "select Version,C15 from MasterSettings"
        End If

        dt = New DataTable
        MyTableFill(objOLECmd, dt)
        ' Only the first row is read. With no rows, Version stays "" and the gate below fails, so
        ' nothing is changed.
        If dt.Rows.Count > 0 Then
            Version = dt.Rows(0)("Version")
            ' For "319", C15 is not in the select, so this lookup throws and MasterKey falls back
            ' to "". The same fallback covers a DBNull C15, which cannot convert to String.
            Try
                MasterKey = dt.Rows(0)("C15")
            Catch ex As Exception
                MasterKey = ""
            End Try
        End If


        ' Exact string match, so once this sub has stamped 10.20, calling it again does nothing.
        If Version = "eTimeTrackLite 10.19" Then
            Dim strInsert = ""
            Select Case DBTypeCode
                Case "123"
                    Try
                        ' The inner Try covers the main DeviceLogs table. If its ALTER fails, for
                        ' example because the columns already exist, the rest of this block is
                        ' skipped, but the scan of the other log tables below still runs.
                        Try
                            objOLECmd.CommandText = "ALTER TABLE DeviceLogs ADD (BodyTemperature FLOAT(126) default 0, IsMaskOn NUMBER(10,0) default 0) "
                            MyExecuteNonQuery(objOLECmd)

                            ' Existing rows are back-filled with 0 explicitly after the columns
                            ' are added with default 0, and LocationAddress rows get an empty
                            ' string.
                            objOLECmd = New OleDb.OleDbCommand("Update DeviceLogs set BodyTemperature=0,IsMaskOn=0 ")
                            MyExecuteNonQuery(objOLECmd)

                            objOLECmd = New OleDb.OleDbCommand("ALTER TABLE DeviceLogs ADD (LocationAddress varchar2(4000))")
                            MyExecuteNonQuery(objOLECmd)
                            objOLECmd = New OleDb.OleDbCommand("Update DeviceLogs set LocationAddress=''")
                            MyExecuteNonQuery(objOLECmd)


                        Catch ex As Exception
                        End Try

                        ' GetSchema restriction array: the fourth slot limits results to type
                        ' "TABLE" and leaves catalog, schema and name open.
                        Dim restrictions2 As String() = New String(3) {Nothing, Nothing, Nothing, "TABLE"}
                        Dim dtTables As DataTable
                        Dim i As Integer
                        Dim objLogCmd As OleDb.OleDbCommand
                        dtTables = objOLEConnection.GetSchema("tables", restrictions2)
                        Dim dv As New DataView()
                        ' In a DataView filter, % is the wildcard and _ is literal. The filter
                        ' therefore matches names containing "DeviceLogs_", such as
                        ' "DeviceLogs_1_2", but not the base DeviceLogs table already handled
                        ' above.
                        dv = New DataView(dtTables, "TABLE_NAME like  '%DeviceLogs_%'", "", DataViewRowState.CurrentRows)
                        ' The loop bound is evaluated once, while each dv.ToTable call inside
                        ' builds a fresh copy of the filtered rows in the same order.
                        For i = 0 To dv.ToTable.Rows.Count - 1
                            ' Each table has its own Try, so a table that fails does not stop the
                            ' others. Within one table, a failed statement skips that table's
                            ' remaining statements.
                            Try
                                objLogCmd = New OleDb.OleDbCommand("ALTER TABLE " & dv.ToTable.Rows.Item(i).Item("TABLE_NAME") & " ADD (BodyTemperature FLOAT(126) default 0, IsMaskOn NUMBER(10,0) default 0) ")
                                MyExecuteNonQuery(objLogCmd)

                                objLogCmd = New OleDb.OleDbCommand("Update " & dv.ToTable.Rows.Item(i).Item("TABLE_NAME") & " set BodyTemperature=0,IsMaskOn=0  ")
                                MyExecuteNonQuery(objLogCmd)

                                objLogCmd = New OleDb.OleDbCommand("ALTER TABLE " & dv.ToTable.Rows.Item(i).Item("TABLE_NAME") & " ADD ( LocationAddress varchar2(4000))")
                                MyExecuteNonQuery(objLogCmd)
                                objLogCmd = New OleDb.OleDbCommand("Update " & dv.ToTable.Rows.Item(i).Item("TABLE_NAME") & " set LocationAddress=''")
                                MyExecuteNonQuery(objLogCmd)
                            Catch ex As Exception

                            End Try
                        Next
                    Catch ex As Exception
                    End Try

                    ' DeviceActivationCode is added to Devices in a separate Try after the log
                    ' work, and existing devices get '0'.
                    Try
                        objOLECmd = New OleDb.OleDbCommand("ALTER TABLE Devices ADD (DeviceActivationCode varchar2(50))")
                        MyExecuteNonQuery(objOLECmd)
                        objOLECmd = New OleDb.OleDbCommand("Update Devices set DeviceActivationCode='0'")
                        MyExecuteNonQuery(objOLECmd)
                    Catch ex As Exception
                    End Try


                ' Same steps as "123", using int and nvarchar column types and ADD without
                ' parentheses.
                Case "789"
                    Try
                        Try
                            objOLECmd.CommandText = "ALTER TABLE DeviceLogs ADD BodyTemperature Float default 0, IsMaskOn int default 0 "
                            MyExecuteNonQuery(objOLECmd)

                            objOLECmd = New OleDb.OleDbCommand("Update DeviceLogs set BodyTemperature=0,IsMaskOn=0 ")
                            MyExecuteNonQuery(objOLECmd)

                            objOLECmd = New OleDb.OleDbCommand("ALTER TABLE DeviceLogs ADD  LocationAddress nvarchar(4000)")
                            MyExecuteNonQuery(objOLECmd)
                            objOLECmd = New OleDb.OleDbCommand("Update DeviceLogs set LocationAddress=''")
                            MyExecuteNonQuery(objOLECmd)
                        Catch ex As Exception
                        End Try


                        Dim restrictions2 As String() = New String(3) {Nothing, Nothing, Nothing, "TABLE"}
                        Dim dtTables As DataTable
                        Dim i As Integer
                        Dim objLogCmd As OleDb.OleDbCommand
                        dtTables = objOLEConnection.GetSchema("tables", restrictions2)
                        Dim dv As New DataView()
                        dv = New DataView(dtTables, "TABLE_NAME like  '%DeviceLogs_%'", "", DataViewRowState.CurrentRows)
                        For i = 0 To dv.ToTable.Rows.Count - 1
                            Try
                                objLogCmd = New OleDb.OleDbCommand("ALTER TABLE " & dv.ToTable.Rows.Item(i).Item("TABLE_NAME") & " ADD BodyTemperature Float default 0, IsMaskOn int default 0")
                                MyExecuteNonQuery(objLogCmd)
                                objLogCmd = New OleDb.OleDbCommand("Update " & dv.ToTable.Rows.Item(i).Item("TABLE_NAME") & " set BodyTemperature=0,IsMaskOn=0")
                                MyExecuteNonQuery(objLogCmd)

                                objLogCmd = New OleDb.OleDbCommand("ALTER TABLE " & dv.ToTable.Rows.Item(i).Item("TABLE_NAME") & " ADD LocationAddress nvarchar(4000)")
                                MyExecuteNonQuery(objLogCmd)
                                objLogCmd = New OleDb.OleDbCommand("Update " & dv.ToTable.Rows.Item(i).Item("TABLE_NAME") & " set LocationAddress=''")
                                MyExecuteNonQuery(objLogCmd)

                            Catch ex As Exception

                            End Try
                        Next
                    Catch ex As Exception
                    End Try

                    Try
                        objOLECmd = New OleDb.OleDbCommand("ALTER TABLE Devices ADD  DeviceActivationCode nvarchar(50)")
                        MyExecuteNonQuery(objOLECmd)
                        objOLECmd = New OleDb.OleDbCommand("Update Devices set DeviceActivationCode='0'")
                        MyExecuteNonQuery(objOLECmd)
                    Catch ex As Exception
                    End Try

                ' Same steps again, using Number columns, Memo for LocationAddress and Text(50)
                ' for the activation code.
                Case "319"
                    Try
                        Try
                            objOLECmd.CommandText = "ALTER TABLE DeviceLogs ADD BodyTemperature Number default 0, IsMaskOn Number default 0 "
                            MyExecuteNonQuery(objOLECmd)
                            objOLECmd = New OleDb.OleDbCommand("Update DeviceLogs set BodyTemperature=0,IsMaskOn=0 ")
                            MyExecuteNonQuery(objOLECmd)

                            objOLECmd = New OleDb.OleDbCommand("ALTER TABLE DeviceLogs ADD LocationAddress Memo")
                            MyExecuteNonQuery(objOLECmd)
                            objOLECmd = New OleDb.OleDbCommand("Update DeviceLogs set LocationAddress='' ")
                            MyExecuteNonQuery(objOLECmd)

                        Catch ex As Exception
                        End Try

                        Dim restrictions2 As String() = New String(3) {Nothing, Nothing, Nothing, "TABLE"}
                        Dim dtTables As DataTable
                        Dim i As Integer
                        Dim objLogCmd As OleDb.OleDbCommand
                        dtTables = objOLEConnection.GetSchema("tables", restrictions2)
                        Dim dv As New DataView()
                        dv = New DataView(dtTables, "TABLE_NAME like  '%DeviceLogs_%'", "", DataViewRowState.CurrentRows)
                        For i = 0 To dv.ToTable.Rows.Count - 1
                            Try
                                objLogCmd = New OleDb.OleDbCommand("ALTER TABLE " & dv.ToTable.Rows.Item(i).Item("TABLE_NAME") & " ADD BodyTemperature Number default 0, IsMaskOn Number default 0")
                                MyExecuteNonQuery(objLogCmd)
                                objLogCmd = New OleDb.OleDbCommand("Update " & dv.ToTable.Rows.Item(i).Item("TABLE_NAME") & " set BodyTemperature=0,IsMaskOn=0")
                                MyExecuteNonQuery(objLogCmd)

                                objLogCmd = New OleDb.OleDbCommand("ALTER TABLE " & dv.ToTable.Rows.Item(i).Item("TABLE_NAME") & " ADD LocationAddress Memo")
                                MyExecuteNonQuery(objLogCmd)
                                objLogCmd = New OleDb.OleDbCommand("Update " & dv.ToTable.Rows.Item(i).Item("TABLE_NAME") & " set LocationAddress=''")
                                MyExecuteNonQuery(objLogCmd)
                            Catch ex As Exception

                            End Try
                        Next
                    Catch ex As Exception
                    End Try

                    Try
                        objOLECmd = New OleDb.OleDbCommand("ALTER TABLE Devices ADD DeviceActivationCode Text(50)")
                        MyExecuteNonQuery(objOLECmd)
                        objOLECmd = New OleDb.OleDbCommand("Update Devices set DeviceActivationCode='0'")
                        MyExecuteNonQuery(objOLECmd)
                    Catch ex As Exception
                    End Try


            End Select
            ' Runs whatever happened above, and reuses the command object last assigned, changing
            ' only its text. There is no Case Else, so an unlisted DBTypeCode gets the new version
            ' with no schema change.
            objOLECmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 10.20'"
            MyExecuteNonQuery(objOLECmd)
        End If

        dt.Dispose()
        dt = Nothing

    End Sub


    ''' <summary>
    ''' Update version 120 to 11.0
    ''' </summary>
    Public Shared Sub UPdateVersion1020to1100()
        setupDB()
        Dim dt As DataTable
        Dim Version As String = ""
        Dim MasterKey As String = ""
        Dim objOLECmd As New OleDb.OleDbCommand
        If DBTypeCode = "319" Then
            objOLECmd.CommandText = "select Version from MasterSettings"
        Else
            objOLECmd.CommandText = "select Version,C15 from MasterSettings"
        End If

        dt = New DataTable
        MyTableFill(objOLECmd, dt)
        If dt.Rows.Count > 0 Then
            Version = dt.Rows(0)("Version")
            Try
                MasterKey = dt.Rows(0)("C15")
            Catch ex As Exception
                MasterKey = ""
            End Try
        End If


        ' Same read-and-gate pattern, keyed on the string the previous sub writes.
        If Version = "eTimeTrackLite 10.20" Then
            Dim strInsert As String = ""
            Select Case DBTypeCode
                Case "123"
                    Try
                        ' Changes ATTENDANCELOGS.PUNCHRECORDS to CLOB. A failure is ignored and
                        ' the version is still stamped.
                        objOLECmd = New System.Data.OleDb.OleDbCommand("ALTER TABLE ATTENDANCELOGS MODIFY PUNCHRECORDS CLOB")
                        MyExecuteNonQuery(objOLECmd)
                    Catch ex As Exception

                    End Try

                ' Neither "789" nor "319" has a schema change at this step, but both still receive
                ' the 11.0 stamp below.
                Case "789"

                Case "319"

            End Select

            ' Writes "eTimeTrackLite 11.0", the exact value UPdateVersion1100to1101 tests for.
            objOLECmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 11.0'"
            MyExecuteNonQuery(objOLECmd)
        End If

        dt.Dispose()
        dt = Nothing

    End Sub

    ''' <summary>
    ''' Update version 11.00 to 11.01 rename column RoleName to Role in Users table
    ''' </summary>
    Public Shared Sub UPdateVersion1100to1101()
        setupDB()
        Dim dt As DataTable
        Dim Version As String = ""
        Dim MasterKey As String = ""
        Dim objOLECmd As New OleDb.OleDbCommand
        If DBTypeCode = "319" Then
            objOLECmd.CommandText = "select Version from MasterSettings"
        Else
            objOLECmd.CommandText = "select Version,C15 from MasterSettings"
        End If

        dt = New DataTable
        MyTableFill(objOLECmd, dt)
        If dt.Rows.Count > 0 Then
            Version = dt.Rows(0)("Version")
            Try
                MasterKey = dt.Rows(0)("C15")
            Catch ex As Exception
                MasterKey = ""
            End Try
        End If


        ' Gate on the 11.0 stamp written by UPdateVersion1020to1100.
        If Version = "eTimeTrackLite 11.0" Then
            Dim strInsert As String = ""
            Select Case DBTypeCode
                Case "123"
                    Try
                        ' Renames the column in place, so existing role values stay with their
                        ' rows.
                        objOLECmd = New System.Data.OleDb.OleDbCommand("ALTER TABLE Users RENAME   COLUMN RoleName TO Role")
                        MyExecuteNonQuery(objOLECmd)
                    Catch ex As Exception

                    End Try

                Case "789"
                    Try
                        ' sp_rename with object type 'COLUMN' renames Users.RoleName to Role,
                        ' keeping the data.
                        objOLECmd = New System.Data.OleDb.OleDbCommand("EXEC sp_RENAME 'Users.RoleName' , 'Role', 'COLUMN'")
                        MyExecuteNonQuery(objOLECmd)
                    Catch ex As Exception

                    End Try


                Case "319"
                    ' All three statements share one Try. If adding Role fails, for example
                    ' because it already exists, the copy and drop are skipped, so RoleName is
                    ' dropped only after Role was added and filled in this run.
                    Try
                        'Rename column 
                        '1. Add a new column
                        objOLECmd = New System.Data.OleDb.OleDbCommand("ALTER TABLE Users ADD Role Text(50)")
                        MyExecuteNonQuery(objOLECmd)

                        '2.  Copy all records from old to new column
                        objOLECmd = New System.Data.OleDb.OleDbCommand("Update  Users set Role=RoleName")
                        MyExecuteNonQuery(objOLECmd)

                        '3. Delete old column 
                        objOLECmd = New System.Data.OleDb.OleDbCommand("ALTER TABLE Users drop column RoleName")
                        MyExecuteNonQuery(objOLECmd)
                    Catch ex As Exception

                    End Try


            End Select

            ' Writes "11.1" rather than "11.01", and UPdateVersion1101to1102 tests for this exact
            ' string.
            objOLECmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 11.1'"
            MyExecuteNonQuery(objOLECmd)
        End If

        dt.Dispose()
        dt = Nothing

    End Sub


    ''' <summary>
    ''' Update version 11.01 to 11.02 add column MigrateToOtherCryptography 
    ''' </summary>
    Public Shared Sub UPdateVersion1101to1102()
        setupDB()
        Dim dt As DataTable
        Dim Version As String = ""
        Dim MasterKey As String = ""
        Dim objOLECmd As New OleDb.OleDbCommand
        If DBTypeCode = "319" Then
            objOLECmd.CommandText = "select Version from MasterSettings"
        Else
            objOLECmd.CommandText = "select Version,C15 from MasterSettings"
        End If

        dt = New DataTable
        MyTableFill(objOLECmd, dt)
        If dt.Rows.Count > 0 Then
            Version = dt.Rows(0)("Version")
            Try
                MasterKey = dt.Rows(0)("C15")
            Catch ex As Exception
                MasterKey = ""
            End Try
        End If


        ' Gate on the 11.1 stamp written by UPdateVersion1100to1101.
        If Version = "eTimeTrackLite 11.1" Then
            Dim strInsert As String = ""
            Dim IsOK As Boolean
            Select Case DBTypeCode
                Case "123"
                    Try
                        ' The column is added with default 1, then every existing user is set to
                        ' 0. Rows already present end at 0, while later inserts that omit the
                        ' column get 1.
                        objOLECmd.CommandText = "ALTER TABLE Users ADD (MigrateToOtherCryptography NUMBER(10,0) default 1)"
                        MyExecuteNonQuery(objOLECmd)
                        objOLECmd.CommandText = "Update Users set MigrateToOtherCryptography=0 "
                        MyExecuteNonQuery(objOLECmd)
                    Catch ex As Exception
                    End Try

                    Try
                        ' Every employee is first set to 1, then 0 where LoginPassword <> ''. For
                        ' example, 'abc' gives 0, while '' or NULL gives 1, because a comparison
                        ' with NULL is never true.
                        objOLECmd.CommandText = "ALTER TABLE Employees ADD (MigrateToOtherCryptography NUMBER(10,0) default 1)"
                        MyExecuteNonQuery(objOLECmd)
                        objOLECmd.CommandText = "Update Employees set MigrateToOtherCryptography=1 "
                        MyExecuteNonQuery(objOLECmd)
                        objOLECmd.CommandText = "Update Employees set MigrateToOtherCryptography=0 where LoginPassword <> '' "
                        MyExecuteNonQuery(objOLECmd)
                    Catch ex As Exception
                    End Try

                ' Same Users and Employees steps as "123", using int columns without parentheses.
                Case "789"
                    Try
                        objOLECmd.CommandText = "ALTER TABLE Users ADD MigrateToOtherCryptography int default 1 "
                        MyExecuteNonQuery(objOLECmd)
                        objOLECmd.CommandText = "Update Users set MigrateToOtherCryptography=0 "
                        MyExecuteNonQuery(objOLECmd)
                    Catch ex As Exception
                    End Try

                    Try
                        objOLECmd.CommandText = "ALTER TABLE Employees ADD MigrateToOtherCryptography int default 1 "
                        MyExecuteNonQuery(objOLECmd)
                        objOLECmd.CommandText = "Update Employees set MigrateToOtherCryptography=1 "
                        MyExecuteNonQuery(objOLECmd)
                        objOLECmd.CommandText = "Update Employees set MigrateToOtherCryptography=0 where LoginPassword <> '' "
                        MyExecuteNonQuery(objOLECmd)
                    Catch ex As Exception
                    End Try


                ' Same steps again, using Number columns.
                Case "319"
                    Try
                        objOLECmd.CommandText = "ALTER TABLE Users ADD MigrateToOtherCryptography Number default 1 "
                        MyExecuteNonQuery(objOLECmd)
                        objOLECmd.CommandText = "Update Users set MigrateToOtherCryptography=0 "
                        MyExecuteNonQuery(objOLECmd)
                    Catch ex As Exception

                    End Try

                    Try
                        objOLECmd.CommandText = "ALTER TABLE Employees ADD MigrateToOtherCryptography Number default 1 "
                        MyExecuteNonQuery(objOLECmd)
                        objOLECmd.CommandText = "Update Employees set MigrateToOtherCryptography=1 "
                        MyExecuteNonQuery(objOLECmd)
                        objOLECmd.CommandText = "Update Employees set MigrateToOtherCryptography=0 where LoginPassword <> '' "
                        MyExecuteNonQuery(objOLECmd)
                    Catch ex As Exception

                    End Try

            End Select
            ' IsOK is reset just before the call, so the version advances only if
            ' MigrateExistingLICFilestoOtherCryptography sets it True.
            IsOK = False

            ' Runs after the column changes for every DBTypeCode, including one that matched no
            ' Case.
            MigrateExistingLICFilestoOtherCryptography(IsOK)

            ' When IsOK is False, the version stays "11.1" and a later call re-enters this block.
            ' The ALTERs then fail if the columns exist, which skips the Update statements in the
            ' same Try, and the migration call runs again.
            If IsOK = True Then
                objOLECmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 11.2'"
                MyExecuteNonQuery(objOLECmd)
            End If
        End If

        dt.Dispose()
        dt = Nothing

    End Sub
End Class
End Namespace
