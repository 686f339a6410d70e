' Four shared methods step the database schema forward one release each: 10.2 to 10.3, 10.3 to
' 10.4, 10.4 to 10.5 and 10.5 to 10.6. Each one calls setupDB and reads the Version column from
' the first MasterSettings row. It acts only if that value equals its expected starting version.
' It then runs the DDL written for the current DBTypeCode through MyExecuteNonQuery, swallowing
' each statement's failure in its own Try, and finally stores the next version string. That final
' write is what lets the next method run, so calling them in ascending order takes a database from
' 10.2 to 10.6, and calling one whose version doesn't match only reads MasterSettings.
Imports System.Data.OleDb


Namespace Manage
Partial Public Class UserManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Adds the IsApproved, EmployeeImage, FileName, Longitude and Latitude columns to DeviceLogs
    ''' and to every table named like DeviceLogs_ followed by more text. It also adds a single
    ''' Devices row with DeviceSName 'Mobile' if none exists, then records version 10.3.
    ''' </summary>
    Public Shared Sub UPdateVersion102to103()

        setupDB()
        Dim versionDT As DataTable
        Dim versionStr As String = ""
        Dim licStr As String = ""
        Dim versionCmd As New OleDbCommand
        ' The 319 query leaves out C15. Both queries return Version, which is the only column the
        ' upgrade decision uses.
        If DBTypeCode = "319" Then
            versionCmd.CommandText = "select Version from MasterSettings"
        Else
            versionCmd.CommandText = "select Version,C15 from MasterSettings"
        End If
        versionDT = New DataTable
        MyTableFill(versionCmd, versionDT)
        If versionDT.Rows.Count > 0 Then
            ' Only the first MasterSettings row is read. With no rows, versionStr stays "" and the
            ' version test below fails, so nothing is changed.
            versionStr = versionDT.Rows(0).Item("Version")
            Try
                ' On the 319 query C15 isn't in the result, so Item throws and licStr falls back
                ' to "".
                licStr = versionDT.Rows(0).Item("C15")
            Catch ex As Exception
                licStr = ""
            End Try
        End If

        ' The comparison is an exact string match. A database already at 10.3 or later skips the
        ' whole block, so running this method twice changes nothing the second time.
        If versionStr = "eTimeTrackLite 10.2" Then
            Dim key As String = ""
            ' A DBTypeCode other than the three listed matches no Case. No columns are added, but
            ' the Mobile device step and the version write below still run.
            Select Case DBTypeCode
                Case "123"
                    Try
                        Try
                            ' These statements use Oracle syntax (NUMBER, VARCHAR2, BLOB,
                            ' parenthesised ADD). The image and location columns have their own
                            ' Try, so they are still added to DeviceLogs when this first ALTER
                            ' fails, for example because IsApproved already exists.
                            versionCmd.CommandText = "ALTER TABLE DeviceLogs ADD ( IsApproved NUMBER(10,0) default -1) "
                            MyExecuteNonQuery(versionCmd)
                            ' This update sits in the same Try as the ALTER, so it runs only when
                            ' IsApproved was just added. Every row, including rows that existed
                            ' before the column, then holds -1.
                            versionCmd = New OleDbCommand("Update DeviceLogs set IsApproved=-1 ")
                            MyExecuteNonQuery(versionCmd)
                        Catch ex As Exception

                        End Try
                        Try
                            versionCmd = New OleDbCommand("ALTER TABLE DeviceLogs ADD ( EmployeeImage BLOB,FileName VARCHAR2(255),Longitude VARCHAR2(255),Latitude VARCHAR2(255))")
                            MyExecuteNonQuery(versionCmd)
                        Catch ex As Exception

                        End Try
                        Dim tableDT As DataTable
                        Dim restritions() As String = {Nothing, Nothing, Nothing, "TABLE"}
                        ' The fourth restriction of the OleDb Tables schema collection is
                        ' TABLE_TYPE, so only base tables come back, not views or system tables.
                        tableDT = objOLEConnection.GetSchema("tables", restritions)
                        Dim tableView As New DataView

                        ' In a DataView filter only % and * are wildcards, so the underscore is
                        ' literal. A name must contain "DeviceLogs_" to match, which is why plain
                        ' DeviceLogs is altered separately above.
                        tableView = New DataView(tableDT, "TABLE_NAME like  '%DeviceLogs_%'", "", DataViewRowState.CurrentRows)
                        Dim c As Integer
                        For c = 0 To tableView.ToTable.Rows.Count - 1
                            Try
                                ' Unlike plain DeviceLogs, the three statements for each matching
                                ' table share one Try. If that table's IsApproved ALTER fails, its
                                ' update and image-column ALTER are skipped too.
                                Dim Cmd6 As New OleDbCommand("ALTER TABLE " & tableView.ToTable.Rows(c).Item("TABLE_NAME") & " ADD ( IsApproved NUMBER(10,0) default -1)  ")
                                MyExecuteNonQuery(Cmd6)
                                Cmd6 = New OleDbCommand("Update " & tableView.ToTable.Rows(c).Item("TABLE_NAME") & " set IsApproved=-1 ")
                                MyExecuteNonQuery(Cmd6)
                                Cmd6 = New OleDbCommand("ALTER TABLE " & tableView.ToTable.Rows(c).Item("TABLE_NAME") & " ADD ( EmployeeImage BLOB,FileName VARCHAR2(255),Longitude VARCHAR2(255),Latitude VARCHAR2(255))")
                                MyExecuteNonQuery(Cmd6)


                            Catch ex As Exception

                            End Try
                        Next
                    Catch ex As Exception

                    End Try


                Case "789"
                    Try
                        Try
                            ' This branch uses T-SQL column types (int, IMAGE, nvarchar). ADD
                            ' lists several columns after one ADD keyword, without parentheses.
                            versionCmd.CommandText = "ALTER TABLE DeviceLogs ADD  IsApproved int default -1 "
                            MyExecuteNonQuery(versionCmd)
                            versionCmd = New OleDbCommand("Update DeviceLogs set IsApproved=-1 ")
                            MyExecuteNonQuery(versionCmd)
                        Catch ex As Exception

                        End Try
                        Try
                            ' Its own Try keeps this ALTER running when the IsApproved ALTER above
                            ' failed.
                            versionCmd = New OleDbCommand("ALTER TABLE DeviceLogs ADD  EmployeeImage IMAGE,FileName nvarchar(255),Longitude nvarchar(255),Latitude nvarchar(255)")
                            MyExecuteNonQuery(versionCmd)
                        Catch ex As Exception

                        End Try
                        Dim tableDT As DataTable
                        Dim restritions() As String = {Nothing, Nothing, Nothing, "TABLE"}
                        tableDT = objOLEConnection.GetSchema("tables", restritions)
                        Dim tableView As New DataView

                        tableView = New DataView(tableDT, "TABLE_NAME like  '%DeviceLogs_%'", "", DataViewRowState.CurrentRows)
                        Dim c As Integer
                        For c = 0 To tableView.ToTable.Rows.Count - 1
                            Try
                                Dim Cmd6 As New OleDbCommand("ALTER TABLE " & tableView.ToTable.Rows(c).Item("TABLE_NAME") & " ADD IsApproved int default -1 ")
                                MyExecuteNonQuery(Cmd6)
                                Cmd6 = New OleDbCommand("Update " & tableView.ToTable.Rows(c).Item("TABLE_NAME") & " set IsApproved=-1 ")
                                MyExecuteNonQuery(Cmd6)
                                ' The per-table statements mirror the plain DeviceLogs ones, but
                                ' failures are grouped per table as in the first branch.
                                Cmd6 = New OleDbCommand("ALTER TABLE " & tableView.ToTable.Rows(c).Item("TABLE_NAME") & " ADD  EmployeeImage IMAGE,FileName nvarchar(255),Longitude nvarchar(255),Latitude nvarchar(255)")
                                MyExecuteNonQuery(Cmd6)


                            Catch ex As Exception

                            End Try
                        Next
                    Catch ex As Exception

                    End Try
                Case "319"
                    Try
                        Try
                            ' This branch uses Access/Jet column types (Number, OLEOBJECT,
                            ' Text(255)). Otherwise its steps match the other two branches.
                            versionCmd.CommandText = "ALTER TABLE DeviceLogs ADD  IsApproved Number default -1 "
                            MyExecuteNonQuery(versionCmd)
                            versionCmd = New OleDbCommand("Update DeviceLogs set IsApproved=-1 ")
                            MyExecuteNonQuery(versionCmd)
                        Catch ex As Exception

                        End Try
                        Try
                            versionCmd = New OleDbCommand("ALTER TABLE DeviceLogs ADD EmployeeImage OLEOBJECT,FileName Text(255),Longitude Text(255),Latitude Text(255)")
                            MyExecuteNonQuery(versionCmd)
                        Catch ex As Exception

                        End Try
                        Dim tableDT As DataTable
                        Dim restritions() As String = {Nothing, Nothing, Nothing, "TABLE"}
                        tableDT = objOLEConnection.GetSchema("tables", restritions)
                        Dim tableView As New DataView

                        tableView = New DataView(tableDT, "TABLE_NAME like  '%DeviceLogs_%'", "", DataViewRowState.CurrentRows)
                        Dim c As Integer
                        For c = 0 To tableView.ToTable.Rows.Count - 1
                            Try
                                ' The per-table loop for this branch follows the same pattern,
                                ' with the same shared Try for each table.
                                Dim Cmd6 As New OleDbCommand("ALTER TABLE " & tableView.ToTable.Rows(c).Item("TABLE_NAME") & " ADD IsApproved Number default -1 ")
                                MyExecuteNonQuery(Cmd6)
                                Cmd6 = New OleDbCommand("Update " & tableView.ToTable.Rows(c).Item("TABLE_NAME") & " set IsApproved=-1 ")
                                MyExecuteNonQuery(Cmd6)
                                Cmd6 = New OleDbCommand("ALTER TABLE " & tableView.ToTable.Rows(c).Item("TABLE_NAME") & " ADD EmployeeImage OLEOBJECT,FileName Text(255),Longitude Text(255),Latitude Text(255)")
                                MyExecuteNonQuery(Cmd6)


                            Catch ex As Exception

                            End Try
                        Next
                    Catch ex As Exception

                    End Try
            End Select
            Try
                Dim Isexists As Boolean = False
                Dim versionCmd1 As New OleDbCommand
                ' The lookup is by short name only. If any Devices row already has DeviceSName
                ' 'Mobile', no second one is inserted.
                versionCmd1.CommandText = "select * from Devices where DeviceSName='Mobile'"

                versionDT = New DataTable
                MyTableFill(versionCmd1, versionDT)
                If versionDT.Rows.Count > 0 Then
                    Isexists = True
                End If
                If Isexists = False Then
                    ' Every value is a fixed literal except LastPing, which gets today's date as
                    ' yyyy-MM-dd between # delimiters. Any failure here is swallowed, so the
                    ' version is still bumped.
                    Dim strQuery As String = "Insert into Devices(DeviceFName,DeviceSName,DeviceDirection,ConnectionType,CommKey,TransactionStamp,OpStamp,DeviceType,DownLoadType,Timezone,TimeOut,SerialNumber,IpAddress,DeviceLocation,LastPing) Values('Mobile','Mobile','altinout','Tcp/IP','0','0','0','Attendance','1','330','300','','','',#" & Now.ToString("yyyy-MM-dd") & "#)"
                    Dim objCmd1 As New OleDbCommand(strQuery)
                    MyExecuteNonQuery(objCmd1)
                End If
            Catch ex As Exception

            End Try
            ' This runs whether or not the statements above succeeded, because each one swallowed
            ' its own error. The database is marked 10.3 either way.
            versionCmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 10.3'"
            MyExecuteNonQuery(versionCmd)

        End If
        versionDT.Dispose()
        versionDT = Nothing
    End Sub
    ''' <summary>
    ''' Changes DeviceCommands.DeviceCommand to a large-text type, adds a DeviceCommandFace column
    ''' of the same type, and records version 10.4.
    ''' </summary>
    Public Shared Sub UPdateVersion103to104()

        setupDB()
        Dim versionDT As DataTable
        Dim versionStr As String = ""
        Dim licStr As String = ""
        Dim versionCmd As New OleDbCommand
        If DBTypeCode = "319" Then
            versionCmd.CommandText = "select Version from MasterSettings"
        Else
            versionCmd.CommandText = "select Version,C15 from MasterSettings"
        End If
        versionDT = New DataTable
        MyTableFill(versionCmd, versionDT)
        If versionDT.Rows.Count > 0 Then
            versionStr = versionDT.Rows(0).Item("Version")
            Try
                licStr = versionDT.Rows(0).Item("C15")
            Catch ex As Exception
                licStr = ""
            End Try
        End If

        If versionStr = "eTimeTrackLite 10.3" Then
            Dim key As String = ""
            Select Case DBTypeCode
                ' In this branch the column type isn't altered in place. The table is emptied,
                ' DeviceCommand is dropped and then re-added as CLOB.
                Case "123"
                    Try
                        Try
                            ' Every row is deleted, not only some. Any pending device commands are
                            ' gone before the column is dropped.
                            versionCmd.CommandText = "Delete  from Devicecommands  "
                            MyExecuteNonQuery(versionCmd)
                        Catch ex As Exception

                        End Try
                        Try
                            versionCmd.CommandText = "ALTER TABLE DeviceCommands DROP COLUMN  DeviceCommand "
                            MyExecuteNonQuery(versionCmd)
                        Catch ex As Exception

                        End Try

                        Try
                            ' Each step has its own Try. If the drop failed because the column was
                            ' missing, the ADD still creates it as CLOB.
                            versionCmd.CommandText = "ALTER TABLE DeviceCommands Add DeviceCommand CLOB "
                            MyExecuteNonQuery(versionCmd)
                        Catch ex As Exception

                        End Try
                        Try
                            versionCmd.CommandText = "ALTER TABLE DeviceCommands Add DeviceCommandFace CLOB "
                            MyExecuteNonQuery(versionCmd)
                        Catch ex As Exception

                        End Try
                    Catch ex As Exception

                    End Try
                Case "789"
                    Try
                        Try
                            ' ALTER COLUMN changes the type in place, so existing DeviceCommands
                            ' rows and their command text are kept, unlike in the first branch.
                            versionCmd.CommandText = "ALTER TABLE DeviceCommands ALTER COLUMN DeviceCommand ntext "
                            MyExecuteNonQuery(versionCmd)
                        Catch ex As Exception

                        End Try

                        Try
                            versionCmd.CommandText = "ALTER TABLE DeviceCommands ADD DeviceCommandFace ntext "
                            MyExecuteNonQuery(versionCmd)
                        Catch ex As Exception

                        End Try
                    Catch ex As Exception

                    End Try
                Case "319"
                    Try
                        Try
                            ' This is the Access/Jet form of the same in-place change, using the
                            ' memo long-text type.
                            versionCmd.CommandText = "ALTER TABLE DeviceCommands ALTER COLUMN DeviceCommand memo "
                            MyExecuteNonQuery(versionCmd)
                        Catch ex As Exception

                        End Try

                        Try
                            versionCmd.CommandText = "ALTER TABLE DeviceCommands ADD DeviceCommandFace Memo "
                            MyExecuteNonQuery(versionCmd)
                        Catch ex As Exception

                        End Try
                    Catch ex As Exception

                    End Try
            End Select

            ' The version is written even if any ALTER above failed, since every step's error is
            ' swallowed.
            versionCmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 10.4'"
            MyExecuteNonQuery(versionCmd)
        End If
        versionDT.Dispose()
        versionDT = Nothing
    End Sub
    ''' <summary>
    ''' Creates the EmployeeShiftSchedule table with an automatically assigned id. It adds
    ''' FaceDeviceType to Devices, set to 'Normal' on every row, then records version 10.5.
    ''' </summary>
    Public Shared Sub UPdateVersion104to105()

        setupDB()
        Dim versionDT As DataTable
        Dim versionStr As String = ""
        Dim licStr As String = ""
        Dim versionCmd As New OleDbCommand
        If DBTypeCode = "319" Then
            versionCmd.CommandText = "select Version from MasterSettings"
        Else
            versionCmd.CommandText = "select Version,C15 from MasterSettings"
        End If
        versionDT = New DataTable
        MyTableFill(versionCmd, versionDT)
        If versionDT.Rows.Count > 0 Then
            versionStr = versionDT.Rows(0).Item("Version")
            Try
                licStr = versionDT.Rows(0).Item("C15")
            Catch ex As Exception
                licStr = ""
            End Try
        End If

        If versionStr = "eTimeTrackLite 10.4" Then
            Dim key As String = ""
            Select Case DBTypeCode
                Case "123"
                    Try
                        ' If the table already exists, this CREATE throws; the trigger below has
                        ' its own Try, so it is still created.
                        versionCmd.CommandText = "CREATE TABLE EmployeeShiftSchedule ( EmployeeShiftScheduleId   NUMBER(10,0) NOT NULL ENABLE, EmployeeId NUMBER(10,0), ShiftId NUMBER(10,0) ,ShiftDate DATE NOT NULL ENABLE,CONSTRAINT EmployeeShiftSchedule_PK PRIMARY KEY (EmployeeShiftScheduleId))"
                        MyExecuteNonQuery(versionCmd)
                    Catch ex As Exception

                    End Try
                    Try
                        ' The trigger fires only when a row is inserted with a null
                        ' EmployeeShiftScheduleId. It assigns the current maximum plus one: an
                        ' empty table gives NVL(NULL,0)+1 = 1, and a table whose highest id is 7
                        ' gives 8.
                        versionCmd.CommandText = "CREATE OR REPLACE TRIGGER  TGR_EMPLOYEESHIFTSCHEDULE BEFORE insert on EMPLOYEESHIFTSCHEDULE for each row WHEN (new.EmployeeShiftScheduleId IS NULL) begin SELECT (SELECT NVL(MAX(EmployeeShiftScheduleId),0)+1  FROM EMPLOYEESHIFTSCHEDULE) INTO :new.EmployeeShiftScheduleId FROM   dual; end;"
                        MyExecuteNonQuery(versionCmd)

                    Catch ex As Exception

                    End Try
                    Try
                        ' The update shares this Try, so every device is set to 'Normal' only when
                        ' the column was just added. If FaceDeviceType already existed, the ALTER
                        ' throws and existing values stay as they are.
                        versionCmd.CommandText = "ALTER TABLE Devices ADD ( FaceDeviceType  VARCHAR2(255))"
                        MyExecuteNonQuery(versionCmd)
                        versionCmd.CommandText = "Update Devices set FaceDeviceType='Normal' "
                        MyExecuteNonQuery(versionCmd)
                    Catch ex As Exception

                    End Try

                Case "789"
                    Try
                        ' identity(1,1) makes the server number rows from 1 upward by 1, which
                        ' does the same job as the trigger in the first branch.
                        versionCmd.CommandText = "CREATE TABLE EmployeeShiftSchedule ( EmployeeShiftScheduleId  Int identity(1,1), EmployeeId Int,ShiftId Int, ShiftDate datetime NOT NULL)"
                        MyExecuteNonQuery(versionCmd)
                    Catch ex As Exception

                    End Try


                    Try
                        versionCmd.CommandText = "ALTER TABLE Devices ADD   FaceDeviceType nvarchar(255) "
                        MyExecuteNonQuery(versionCmd)
                        versionCmd.CommandText = "Update Devices set FaceDeviceType='Normal' "
                        MyExecuteNonQuery(versionCmd)

                    Catch ex As Exception

                    End Try
                Case "319"
                    Try
                        ' AUTOINCREMENT gives the id column Access/Jet automatic numbering, and it
                        ' is also declared the primary key.
                        versionCmd.CommandText = "CREATE TABLE EmployeeShiftSchedule ( EmployeeShiftScheduleId   AUTOINCREMENT Not Null Primary key, EmployeeId Number, ShiftId Number,ShiftDate Datetime)"
                        MyExecuteNonQuery(versionCmd)
                    Catch ex As Exception

                    End Try


                    Try
                        ' As in the other branches, the 'Normal' update runs only when this ALTER
                        ' succeeds.
                        versionCmd.CommandText = "ALTER TABLE Devices ADD FaceDeviceType text(255) "
                        MyExecuteNonQuery(versionCmd)
                        versionCmd.CommandText = "Update Devices set FaceDeviceType='Normal' "
                        MyExecuteNonQuery(versionCmd)

                    Catch ex As Exception

                    End Try
            End Select

            ' This moves the stored version to 10.5, which is what UPdateVersion105to106 checks
            ' for.
            versionCmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 10.5'"
            MyExecuteNonQuery(versionCmd)
        End If
        versionDT.Dispose()
        versionDT = Nothing
    End Sub
    ''' <summary>
    ''' Adds a Logo image column to Companies and an IsWebAPI flag defaulting to 0 to Users. It then
    ''' sets IsWebAPI to 0 for every user and records version 10.6.
    ''' </summary>
    Public Shared Sub UPdateVersion105to106()

        setupDB()
        Dim versionDT As DataTable
        Dim versionStr As String = ""
        Dim licStr As String = ""
        Dim versionCmd As New OleDbCommand
        If DBTypeCode = "319" Then
            versionCmd.CommandText = "select Version from MasterSettings"
        Else
            versionCmd.CommandText = "select Version,C15 from MasterSettings"
        End If
        versionDT = New DataTable
        MyTableFill(versionCmd, versionDT)
        If versionDT.Rows.Count > 0 Then
            versionStr = versionDT.Rows(0).Item("Version")
            Try
                licStr = versionDT.Rows(0).Item("C15")
            Catch ex As Exception
                licStr = ""
            End Try
        End If

        If versionStr = "eTimeTrackLite 10.5" Then
            Dim key As String = ""
            Select Case DBTypeCode
                Case "123"
                    Try
                        ' Logo and IsWebAPI are added in separate Trys, so one already existing
                        ' doesn't stop the other from being added.
                        versionCmd.CommandText = "ALTER TABLE Companies ADD ( Logo  BLOB)"
                        MyExecuteNonQuery(versionCmd)

                    Catch ex As Exception

                    End Try
                    Try
                        versionCmd.CommandText = "ALTER TABLE Users ADD ( IsWebAPI  NUMBER(10,0) DEFAULT 0)"
                        MyExecuteNonQuery(versionCmd)

                    Catch ex As Exception

                    End Try

                Case "789"
                    Try
                        versionCmd.CommandText = "ALTER TABLE Companies ADD   Logo image "
                        MyExecuteNonQuery(versionCmd)
                    Catch ex As Exception

                    End Try

                    Try
                        ' DEFAULT 0 covers rows inserted later. The shared update after the Select
                        ' covers rows that already exist.
                        versionCmd.CommandText = "ALTER TABLE Users ADD  IsWebAPI  int DEFAULT 0 "
                        MyExecuteNonQuery(versionCmd)
                    Catch ex As Exception

                    End Try
                Case "319"
                    Try
                        versionCmd.CommandText = "ALTER TABLE Companies ADD Logo OLEOBJECT "
                        MyExecuteNonQuery(versionCmd)
                    Catch ex As Exception

                    End Try


                    Try
                        versionCmd.CommandText = "ALTER TABLE Users ADD IsWebAPI  Number DEFAULT 0 "
                        MyExecuteNonQuery(versionCmd)
                    Catch ex As Exception

                    End Try
            End Select
            Try
                ' This sits outside the Select and has its own Try, so it runs for every
                ' DBTypeCode even when the ADD above failed. Every Users row is set to 0,
                ' including any value already stored in an existing IsWebAPI column.
                versionCmd.CommandText = "Update Users set IsWebAPI=0 "
                MyExecuteNonQuery(versionCmd)
            Catch ex As Exception

            End Try


            ' After this write the stored version no longer equals 10.5, so later calls to this
            ' method do nothing.
            versionCmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 10.6'"
            MyExecuteNonQuery(versionCmd)
        End If
        versionDT.Dispose()
        versionDT = Nothing
    End Sub

End Class
End Namespace
