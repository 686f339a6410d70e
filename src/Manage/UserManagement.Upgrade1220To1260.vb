' Four shared upgrade steps move the database schema from version string "eTimeTrackLite 12.2" to
' "eTimeTrackLite 12.6", one minor version per method. Each method reads Version from
' MasterSettings and acts only on an exact match with its starting version. It then runs schema
' changes in SQL written for the current DBTypeCode ("123", "789" or "319") and finally writes the
' next version string. Because each step requires its predecessor's result, callers must invoke
' them in ascending order. A step whose version does not match does nothing, so calling the whole
' chain again is harmless.
Imports System.Data.OleDb
Namespace Manage
Partial Public Class UserManagement
    Inherits DatabaseConnection
    ''' <summary>
    ''' Upgrades 12.2 to 12.3 by adding two indexes on DeviceCommands, one on (DeviceCommandId,
    ''' SerialNumber) and one on (Status, SerialNumber). Under "789" and "319" the first index is
    ''' unique; under "123" it is a plain index.
    ''' </summary>
    Public Shared Sub UPdateVersion1220to1230()
        setupDB()
        Dim MyVer As String = ""
        Dim MyCopySetti As String = ""
        Dim MyCmd As New OleDbCommand
        ' The "319" query does not select C15. Reading C15 from that row then throws, and the Try
        ' below catches it and leaves MyCopySetti empty.
        If DBTypeCode = "319" Then
            MyCmd.CommandText = "select Version from MasterSettings"
        Else
            MyCmd.CommandText = "select Version,C15 from MasterSettings"
        End If

        Dim faultyCheck As New DataTable
        MyTableFill(MyCmd, faultyCheck)
        ' An empty MasterSettings leaves MyVer as "", so the version test below fails and no
        ' schema change runs.
        If faultyCheck.Rows.Count > 0 Then
            MyVer = faultyCheck.Rows(0)("Version")
            Try
                MyCopySetti = faultyCheck.Rows(0)("C15")
            Catch ex As Exception
                MyCopySetti = ""
            End Try
        End If
        ' The match is on the exact string. A database already at "eTimeTrackLite 12.3" skips this
        ' block, so a repeated call changes nothing.
        If MyVer = "eTimeTrackLite 12.2" Then
            Dim MyStr As String = ""

            Select Case DBTypeCode
                Case "123"

                    ' Each statement sits in its own Try that swallows errors. An index that
                    ' already exists, from an interrupted earlier run for example, does not stop
                    ' the remaining statements or the version stamp.
                    Try
                        MyCmd.CommandText = "CREATE  INDEX ix_DCommands_DId_SN ON DeviceCommands (DeviceCommandId, SerialNumber)"
                        MyExecuteNonQuery(MyCmd)
                    Catch ex As Exception

                    End Try
                    Try
                        MyCmd.CommandText = "CREATE  INDEX ix_DCommands_DStatus_SN ON DeviceCommands (Status, SerialNumber)"
                        MyExecuteNonQuery(MyCmd)
                    Catch ex As Exception

                    End Try

                Case "789"

                    Try
                        MyCmd.CommandText = "CREATE UNIQUE INDEX ix_DCommands_DId_SN ON DeviceCommands (DeviceCommandId ASC, SerialNumber ASC)"
                        MyExecuteNonQuery(MyCmd)
                    Catch ex As Exception

                    End Try
                    Try
                        MyCmd.CommandText = "CREATE  INDEX ix_DCommands_DStatus_SN ON DeviceCommands (Status ASC, SerialNumber ASC)"
                        MyExecuteNonQuery(MyCmd)
                    Catch ex As Exception

                    End Try
                Case "319"
                    Try
                        MyCmd.CommandText = "CREATE UNIQUE INDEX ix_DCommands_DId_SN ON DeviceCommands (DeviceCommandId ASC, SerialNumber ASC)"
                        MyExecuteNonQuery(MyCmd)
                    Catch ex As Exception

                    End Try
                    Try
                        MyCmd.CommandText = "CREATE  INDEX ix_DCommands_DStatus_SN ON DeviceCommands (Status ASC, SerialNumber ASC)"
                        MyExecuteNonQuery(MyCmd)
                    Catch ex As Exception

                    End Try
            End Select
            ' This statement sits outside any Try and runs even when both index statements failed,
            ' so the version advances whether or not the indexes exist.
            MyCmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 12.3'"
            MyExecuteNonQuery(MyCmd)
        End If
        ' The DataTable is disposed on every path, including when the version did not match.
        faultyCheck.Dispose()
        faultyCheck = Nothing
    End Sub
    ''' <summary>
    ''' Upgrades 12.3 to 12.4 by adding EarlyComingBy to AttendanceLogs and TwoFactor to Users. Both
    ''' columns are integer-typed in each dialect, and the method then backfills them.
    ''' </summary>
    Public Shared Sub UPdateVersion1230to1240()
        setupDB()
        Dim MyVer As String = ""
        Dim MyCopySetti As String = ""
        Dim MyCmd As New OleDbCommand
        If DBTypeCode = "319" Then
            MyCmd.CommandText = "select Version from MasterSettings"
        Else
            MyCmd.CommandText = "select Version,C15 from MasterSettings"
        End If

        Dim faultyCheck As New DataTable
        MyTableFill(MyCmd, faultyCheck)
        If faultyCheck.Rows.Count > 0 Then
            MyVer = faultyCheck.Rows(0)("Version")
            Try
                MyCopySetti = faultyCheck.Rows(0)("C15")
            Catch ex As Exception
                MyCopySetti = ""
            End Try
        End If
        If MyVer = "eTimeTrackLite 12.3" Then
            Dim MyStr As String = ""
            Select Case DBTypeCode
                Case "123"
                    ' Both ADD statements are attempted independently, so a failure on
                    ' AttendanceLogs does not prevent the Users column from being added.
                    Try
                        MyCmd.CommandText = "ALTER TABLE AttendanceLogs ADD ( EarlyComingBy   NUMBER(10,0))"
                        MyExecuteNonQuery(MyCmd)

                    Catch ex As Exception

                    End Try

                    Try
                        MyCmd.CommandText = "ALTER TABLE Users ADD ( TwoFactor  NUMBER(10,0))"
                        MyExecuteNonQuery(MyCmd)

                    Catch ex As Exception

                    End Try
                Case "789"
                    Try
                        MyCmd.CommandText = "ALTER TABLE AttendanceLogs ADD  EarlyComingBy int"
                        MyExecuteNonQuery(MyCmd)

                    Catch ex As Exception

                    End Try
                    Try
                        MyCmd.CommandText = "ALTER TABLE Users ADD  TwoFactor int"
                        MyExecuteNonQuery(MyCmd)

                    Catch ex As Exception

                    End Try
                Case "319"
                    Try
                        MyCmd.CommandText = "ALTER TABLE AttendanceLogs ADD EarlyComingBy Number"
                        MyExecuteNonQuery(MyCmd)

                    Catch ex As Exception

                    End Try
                    Try
                        MyCmd.CommandText = "ALTER TABLE Users ADD TwoFactor Number"
                        MyExecuteNonQuery(MyCmd)

                    Catch ex As Exception

                    End Try
            End Select
            ' Rows that existed before the column was added are set to 0. This update is not
            ' wrapped in a Try. If the column is missing because its ADD failed, the exception
            ' escapes before the version stamp, the database stays at 12.3, and the next call
            ' retries the whole step. On that retry, ADD statements that already succeeded fail
            ' silently.
            MyCmd.CommandText = "Update  AttendanceLogs set EarlyComingBy='0'"
            MyExecuteNonQuery(MyCmd)
            ' The same backfill for Users.TwoFactor; a missing TwoFactor column likewise aborts
            ' before the version is stamped.
            MyCmd.CommandText = "Update  Users set TwoFactor='0'"
            MyExecuteNonQuery(MyCmd)
            MyCmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 12.4'"
            MyExecuteNonQuery(MyCmd)
        End If
        faultyCheck.Dispose()
        faultyCheck = Nothing
    End Sub
    ''' <summary>
    ''' Upgrades 12.4 to 12.5 by adding an integer PreviousDay column to Shifts and setting it to 0
    ''' on existing rows.
    ''' </summary>
    Public Shared Sub UPdateVersion1240to1250()
        setupDB()
        Dim MyVer As String = ""
        Dim MyCopySetti As String = ""
        Dim MyCmd As New OleDbCommand
        If DBTypeCode = "319" Then
            MyCmd.CommandText = "select Version from MasterSettings"
        Else
            MyCmd.CommandText = "select Version,C15 from MasterSettings"
        End If

        Dim faultyCheck As New DataTable
        MyTableFill(MyCmd, faultyCheck)
        If faultyCheck.Rows.Count > 0 Then
            MyVer = faultyCheck.Rows(0)("Version")
            Try
                MyCopySetti = faultyCheck.Rows(0)("C15")
            Catch ex As Exception
                MyCopySetti = ""
            End Try
        End If
        If MyVer = "eTimeTrackLite 12.4" Then
            Dim MyStr As String = ""
            Select Case DBTypeCode
                Case "123"
                    ' The ADD error is swallowed here, but the backfill below fails if the column
                    ' is absent, which keeps the version at 12.4.
                    Try
                        MyCmd.CommandText = "ALTER TABLE Shifts ADD ( PreviousDay   NUMBER(10,0))"
                        MyExecuteNonQuery(MyCmd)

                    Catch ex As Exception

                    End Try
                Case "789"
                    Try
                        MyCmd.CommandText = "ALTER TABLE Shifts ADD  PreviousDay int"
                        MyExecuteNonQuery(MyCmd)

                    Catch ex As Exception

                    End Try
                Case "319"
                    Try
                        MyCmd.CommandText = "ALTER TABLE Shifts ADD PreviousDay Number"
                        MyExecuteNonQuery(MyCmd)

                    Catch ex As Exception

                    End Try
            End Select
            ' The backfill runs before the version stamp, so the version only reaches 12.5 once
            ' PreviousDay exists on Shifts.
            MyCmd.CommandText = "Update  Shifts set PreviousDay='0'"
            MyExecuteNonQuery(MyCmd)
            MyCmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 12.5'"
            MyExecuteNonQuery(MyCmd)
        End If
        faultyCheck.Dispose()
        faultyCheck = Nothing
    End Sub
    ''' <summary>
    ''' Upgrades 12.5 to 12.6 by adding EmployeeAadhaarPhoto and EmployeeIDCardPhoto to Employees.
    ''' Each is a binary column: BLOB, image or OLEOBJECT, depending on the dialect.
    ''' </summary>
    Public Shared Sub UPdateVersion1250to1260()
        setupDB()
        Dim MyVer As String = ""
        Dim MyCopySetti As String = ""
        Dim MyCmd As New OleDbCommand
        If DBTypeCode = "319" Then
            MyCmd.CommandText = "select Version from MasterSettings"
        Else
            MyCmd.CommandText = "select Version,C15 from MasterSettings"
        End If

        Dim faultyCheck As New DataTable
        MyTableFill(MyCmd, faultyCheck)
        If faultyCheck.Rows.Count > 0 Then
            MyVer = faultyCheck.Rows(0)("Version")
            Try
                MyCopySetti = faultyCheck.Rows(0)("C15")
            Catch ex As Exception
                MyCopySetti = ""
            End Try
        End If
        If MyVer = "eTimeTrackLite 12.5" Then
            Dim MyStr As String = ""
            Select Case DBTypeCode
                Case "123"
                    ' Both column additions swallow their errors. No backfill follows, so existing
                    ' employee rows keep whatever default the database gives a new column.
                    Try
                        MyCmd.CommandText = "ALTER TABLE Employees ADD (EmployeeAadhaarPhoto  BLOB)"
                        MyExecuteNonQuery(MyCmd)

                    Catch ex As Exception

                    End Try
                    Try
                        MyCmd.CommandText = "ALTER TABLE Employees ADD (EmployeeIDCardPhoto  BLOB)"
                        MyExecuteNonQuery(MyCmd)

                    Catch ex As Exception

                    End Try
                Case "789"
                    Try
                        MyCmd.CommandText = "ALTER TABLE Employees ADD  EmployeeAadhaarPhoto image"
                        MyExecuteNonQuery(MyCmd)

                    Catch ex As Exception

                    End Try
                    Try
                        MyCmd.CommandText = "ALTER TABLE Employees ADD  EmployeeIDCardPhoto image"
                        MyExecuteNonQuery(MyCmd)

                    Catch ex As Exception

                    End Try
                Case "319"
                    Try
                        MyCmd.CommandText = "ALTER TABLE Employees ADD EmployeeAadhaarPhoto OLEOBJECT"
                        MyExecuteNonQuery(MyCmd)

                    Catch ex As Exception

                    End Try
                    Try
                        MyCmd.CommandText = "ALTER TABLE Employees ADD EmployeeIDCardPhoto OLEOBJECT"
                        MyExecuteNonQuery(MyCmd)

                    Catch ex As Exception

                    End Try
            End Select

            ' With no backfill to fail, this stamp runs even when neither photo column could be
            ' added, so the version reaches 12.6 regardless.
            MyCmd.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 12.6'"
            MyExecuteNonQuery(MyCmd)
        End If
        ' The DataTable is released here after the version check, whether or not the upgrade ran.
        faultyCheck.Dispose()
        faultyCheck = Nothing
    End Sub


End Class
End Namespace
