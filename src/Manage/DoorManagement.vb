' Reads, validates and saves door settings held in the ControllerDoors table, touching only rows
' whose RecordStatus is 1. Each public method opens the connection with setupDB, runs one command
' through MyTableFill or MyExecuteNonQuery, and closes it with UnloadDB in a Finally block.
' Failures are not thrown: their message goes into the caller's ErrorObj, or ValidateDoor returns
' it as a string. UpdateDoor calls ValidateDoor first. ValidateDoor opens and closes its own
' connection before the update opens another, and nothing is written when it returns a message.
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Utilities
Imports System

Namespace Manage
''' <summary>
''' All members are Shared and use the connection helpers inherited from DatabaseConnection, so no
''' instance is needed.
''' </summary>
Public Class DoorManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Fills the passed Door from the active row matching its ControllerDoorId. When no row
    ''' matches, the object is left as it was and no error message is set.
    ''' </summary>
    Public Shared Sub GetDoorDetailsById(ByRef objDoor As Door, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim dt As DataTable
            Dim ocmd As New OleDbCommand
            ocmd.CommandText = "select * from ControllerDoors where ControllerDoorId= " & objDoor.ControllerDoorId & " and RecordStatus=1 "
            dt = New DataTable
            MyTableFill(ocmd, dt)

            ' Only the first row is read. Flag columns go through CInt then CBool, so any nonzero
            ' stored value, such as -1 or 1, reads back as True. If a conversion fails partway,
            ' the fields already copied keep their new values and the message goes to objError.
            If dt.Rows.Count > 0 Then
                objDoor.LockDriveDuration = CInt(dt.Rows(0).Item("LockDriveDuration"))
                objDoor.PunchInterval = CInt(dt.Rows(0).Item("PunchInterval"))
                objDoor.NormalOpenTimeZoneId = CInt(dt.Rows(0).Item("NormalOpenTimeZoneId"))
                objDoor.ValidTimeZoneId = CInt(dt.Rows(0).Item("ValidTimeZoneId"))
                objDoor.VerifyMode = CStr(dt.Rows(0).Item("VerifyMode"))
                objDoor.SensorType = CStr(dt.Rows(0).Item("SensorType"))
                objDoor.DuressPassword = CInt(dt.Rows(0).Item("DuressPassword"))
                objDoor.EmergencyPassword = CInt(dt.Rows(0).Item("EmergencyPassword"))
                objDoor.CurrentPanel = CBool(CInt(dt.Rows(0).Item("CurrentPanel")))
                objDoor.AllPanel = CBool(CInt(dt.Rows(0).Item("AllPanel")))
                objDoor.DoorStatusDelay = CInt(dt.Rows(0).Item("DoorStatusDelay"))
                objDoor.CloseAndReverseLock = CBool(CInt(dt.Rows(0).Item("CloseAndReverseLock")))
                objDoor.DoorNumber = CStr(dt.Rows(0).Item("DoorNumber"))
                objDoor.IsAttendance = CBool(dt.Rows(0).Item("IsAttendance"))
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub


    ''' <summary>
    ''' Validates the door, then writes its settings to this one door, to every door of its
    ''' controller, or to every active door, depending on the two panel flags.
    ''' </summary>
    Public Shared Sub UpdateDoor(ByRef objDoor As Door, ByRef objError As ErrorObj)
        objError.Message = ValidateDoor(objDoor)
        ' Returning here, before setupDB, means no connection is opened, so there is nothing for
        ' UnloadDB to close.
        If objError.Message <> "" Then
            Exit Sub
        End If

        Try
            setupDB()
            Dim ocmd As OleDbCommand
            ocmd = New OleDbCommand
            ' When AllPanel is set, with or without CurrentPanel, the WHERE clause is only
            ' RecordStatus=1, so every active door gets these settings. CInt turns True into -1
            ' and False into 0, and an empty password string is stored as 0.
            If objDoor.CurrentPanel And objDoor.AllPanel Then
                ocmd.CommandText = "Update ControllerDoors set SensorType=?,VerifyMode=?,ValidTimeZoneId='" & objDoor.ValidTimeZoneId & "',NormalOpenTimeZoneId='" & objDoor.NormalOpenTimeZoneId & "',PunchInterval='" & CInt(objDoor.PunchInterval) & "',LockDriveDuration='" & CInt(objDoor.LockDriveDuration) & "',DuressPassword='" & If(objDoor.DuressPassword = "", 0, CInt(objDoor.DuressPassword)) & "',EmergencyPassword='" & If(objDoor.EmergencyPassword = "", 0, CInt(objDoor.EmergencyPassword)) & "',CurrentPanel='" & CInt(objDoor.CurrentPanel) & "',AllPanel='" & CInt(objDoor.AllPanel) & "', DoorStatusDelay=" & objDoor.DoorStatusDelay & ", CloseAndReverseLock=" & CInt(objDoor.CloseAndReverseLock) & ", IsAttendance=" & CInt(objDoor.IsAttendance) & " where  RecordStatus=1"
            ElseIf objDoor.AllPanel Then
                ocmd.CommandText = "Update ControllerDoors set SensorType=?,VerifyMode=?,ValidTimeZoneId='" & objDoor.ValidTimeZoneId & "',NormalOpenTimeZoneId='" & objDoor.NormalOpenTimeZoneId & "',PunchInterval='" & CInt(objDoor.PunchInterval) & "',LockDriveDuration='" & CInt(objDoor.LockDriveDuration) & "',DuressPassword='" & If(objDoor.DuressPassword = "", 0, CInt(objDoor.DuressPassword)) & "',EmergencyPassword='" & If(objDoor.EmergencyPassword = "", 0, CInt(objDoor.EmergencyPassword)) & "',CurrentPanel='" & CInt(objDoor.CurrentPanel) & "',AllPanel='" & CInt(objDoor.AllPanel) & "', DoorStatusDelay=" & objDoor.DoorStatusDelay & ", CloseAndReverseLock=" & CInt(objDoor.CloseAndReverseLock) & " , IsAttendance=" & CInt(objDoor.IsAttendance) & " where  RecordStatus=1"
            ElseIf objDoor.CurrentPanel Then
                ' With only CurrentPanel set, every active door sharing this door's ControllerId
                ' is updated.
                ocmd.CommandText = "Update ControllerDoors set SensorType=?,VerifyMode=?,ValidTimeZoneId='" & objDoor.ValidTimeZoneId & "',NormalOpenTimeZoneId='" & objDoor.NormalOpenTimeZoneId & "',PunchInterval='" & CInt(objDoor.PunchInterval) & "',LockDriveDuration='" & CInt(objDoor.LockDriveDuration) & "',DuressPassword='" & If(objDoor.DuressPassword = "", 0, CInt(objDoor.DuressPassword)) & "',EmergencyPassword='" & If(objDoor.EmergencyPassword = "", 0, CInt(objDoor.EmergencyPassword)) & "',CurrentPanel='" & CInt(objDoor.CurrentPanel) & "',AllPanel='" & CInt(objDoor.AllPanel) & "', DoorStatusDelay=" & objDoor.DoorStatusDelay & ", CloseAndReverseLock=" & CInt(objDoor.CloseAndReverseLock) & " , IsAttendance=" & CInt(objDoor.IsAttendance) & "  where ControllerId=  " & objDoor.ControllerId & "  and RecordStatus=1"
            Else
                ' This single-door case is the only branch that also sets DoorName, so the bulk
                ' branches leave each door's own name unchanged.
                ocmd.CommandText = "Update ControllerDoors set DoorName=?,SensorType=?,VerifyMode=?,ValidTimeZoneId='" & objDoor.ValidTimeZoneId & "',NormalOpenTimeZoneId='" & objDoor.NormalOpenTimeZoneId & "',PunchInterval='" & CInt(objDoor.PunchInterval) & "',LockDriveDuration='" & CInt(objDoor.LockDriveDuration) & "',DuressPassword='" & If(objDoor.DuressPassword = "", 0, CInt(objDoor.DuressPassword)) & "',EmergencyPassword='" & If(objDoor.EmergencyPassword = "", 0, CInt(objDoor.EmergencyPassword)) & "',CurrentPanel='" & CInt(objDoor.CurrentPanel) & "',AllPanel='" & CInt(objDoor.AllPanel) & "', DoorStatusDelay=" & objDoor.DoorStatusDelay & ", CloseAndReverseLock=" & CInt(objDoor.CloseAndReverseLock) & " , IsAttendance=" & CInt(objDoor.IsAttendance) & "  where ControllerDoorId=  " & objDoor.ControllerDoorId & " and RecordStatus=1"
                ' OleDb binds ? placeholders by position, so DoorName must be added before
                ' SensorType and VerifyMode to match its place first in the SET clause. Any other
                ' order stores values in the wrong columns.
                ocmd.Parameters.AddWithValue("?", Trim(objDoor.DoorName))
            End If
            ' A Nothing SensorType is stored as an empty string.
            ocmd.Parameters.AddWithValue("?", If(objDoor.SensorType, ""))
            ocmd.Parameters.AddWithValue("?", Trim(objDoor.VerifyMode))
            MyExecuteNonQuery(ocmd)

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Adds an Id/Name pair for each active door of the given controller, ordered by door name,
    ''' with the id converted to a string.
    ''' </summary>
    Public Shared Sub GetDoorListByControllerId(ByVal ControllerId As Integer, ByRef objArrDoor As ArrayList, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim dt As DataTable
            Dim ocmd As OleDbCommand
            Dim i As Integer
            Dim obj As RecordList
            ocmd = New OleDbCommand
            ' Rows are appended to the caller's list, which is not cleared first. If a failure
            ' occurs partway, the caller keeps the rows added so far and gets the error message.
            ocmd.CommandText = "Select ControllerDoorId,DoorName from ControllerDoors where ControllerId=" & ControllerId & " and RecordStatus=1 order by DoorName"
            dt = New DataTable
            MyTableFill(ocmd, dt)
            ' An empty result adds nothing and leaves objError untouched.
            For i = 0 To dt.Rows.Count - 1
                obj = New RecordList
                obj.Id = CStr(dt.Rows(i).Item("ControllerDoorId"))
                obj.Name = CStr(dt.Rows(i).Item("DoorName"))
                objArrDoor.Add(obj)
                obj = Nothing
            Next
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the message of the first rule that fails, or an empty string when every check
    ''' passes, so the order of the checks decides which message the user sees.
    ''' </summary>
    Public Shared Function ValidateDoor(ByVal objDoor As Door) As String
        If Trim(objDoor.DoorName) = "" Then
            Return "Please enter Door Name."
        End If
        If Len(objDoor.DoorName) > 50 Then
            Return "Please enter Door Name with in 50 characters."
        End If

        ' A ValidTimeZoneId of 0 counts as no time zone chosen.
        If objDoor.ValidTimeZoneId = 0 Then
            Return "Please Select Timezone."
        End If
        If Trim(objDoor.PunchInterval) = "" Then
            Return "Please enter Punch Interval."
        End If
        If Not ValidateInteger(objDoor.PunchInterval) Then
            Return "Please enter Punch Interval as numeric value."
        End If
        If Trim(objDoor.LockDriveDuration) = "" Then
            Return "Please enter Lock Drive Duration."
        End If
        If Not ValidateInteger(objDoor.LockDriveDuration) Then
            Return "Please enter Lock Drive Duration as numeric value."
        End If

        If Not ValidateInteger(objDoor.LockDriveDuration) Then
            Return "Please enter Lock Drive Duration as numeric value."
        End If
        ' Both passwords are optional, and an empty string skips the numeric check.
        If objDoor.DuressPassword <> "" Then
            If Not ValidateInteger(objDoor.DuressPassword) Then
                Return "Please enter Duress Password as numeric value."
            End If
        End If
        If objDoor.EmergencyPassword <> "" Then
            If Not ValidateInteger(objDoor.EmergencyPassword) Then
                Return "Please enter Emergency Password as numeric value."
            End If
        End If
        If Not ValidateInteger(objDoor.DoorStatusDelay) Then
            Return "Please enter Door Status Delay as numeric value."
        End If
        ' When SensorType is not "None", the lock duration must be strictly shorter than the door
        ' status delay: lock 5 with delay 5 fails, and lock 5 with delay 6 passes. VB compares a
        ' Nothing string as empty, so it also takes this check. Because this check runs before the
        ' range checks, lock 300 with delay 10 gets this message rather than the 0-254 one.
        If objDoor.SensorType <> "None" Then
            If objDoor.LockDriveDuration >= objDoor.DoorStatusDelay Then
                Return "The door sensor delay must be longer than the lock driving duration."
            End If
        End If
        ' Only upper bounds are checked: 254 seconds for lock duration and status delay, and 10
        ' for the punch interval.
        If objDoor.LockDriveDuration > 254 Then
            Return "The range of Lock Driving Duration is 0-254(second)."
        End If
        If objDoor.PunchInterval > 10 Then
            Return "The card punch interval must range from 0s to 10(second)."
        End If
        If objDoor.DoorStatusDelay > 254 Then
            Return "The range of Door Status Delay is 0-254(second)."
        End If

        Dim strRet As String
        Try
            setupDB()
            Dim dt As DataTable
            Dim ocmd As OleDbCommand
            ' The duplicate-name lookup skips the door's own ControllerDoorId, so saving a door
            ' under its current name passes. Only active rows count as clashes.
            ocmd = New OleDbCommand("Select ControllerDoorId From ControllerDoors where (DoorName=?) and ControllerDoorId <>" & objDoor.ControllerDoorId & " and  RecordStatus = 1")
            ocmd.Parameters.AddWithValue("?", Trim(objDoor.DoorName))
            dt = New DataTable
            MyTableFill(ocmd, dt)
            If dt.Rows.Count > 0 Then
                strRet = "Door Name already exists."
                Return strRet
            End If
        Catch ex As Exception
            ' A database error is returned as the validation message, which makes UpdateDoor stop
            ' without writing.
            strRet = ex.Message
            Return strRet
        Finally
            UnloadDB()
        End Try
        Return ""
    End Function

End Class
End Namespace
