Imports System.Data
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.DatabaseTable
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master


Namespace Manage
''' <summary>
''' Manages access cards and the devices they are assigned to, working through two tables:
''' AccessCards holds each card's number, name and description, and AccessCardDevices holds
''' per-device assignments with date range, time window and time-zone index. Every method is Shared
''' and follows one pattern: open with setupDB, build SQL text, run it through the inherited MyFill,
''' MyTableFill or MyExecuteNonQuery, and call UnloadDB in Finally so the connection is released
''' even on failure. Errors are not thrown; the exception text is written into objError.Message, so
''' callers must check that field after each call. AddAccessCard and UpdateAccessCard run
''' ValidateAccessCard first and never touch the database when it returns a message.
''' </summary>
Public Class AccessCardManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' The filter text is appended verbatim after WHERE. It must be a complete, non-empty condition
    ''' on AccessCards columns, e.g. "AccessCardId=3". An empty filter leaves a dangling WHERE; the
    ''' error then lands in objError.Message and objdataview is left unassigned.
    ''' </summary>
    Public Shared Sub GetAccessCardDetailsWithFilterExperession(ByRef objdataview As DataView, ByVal FilterExperession As String, ByRef objError As ErrorObj)
        Dim ds As DataSet
        Dim objCmd As OleDbCommand
        Try
            setupDB()
            objCmd = New OleDbCommand
            objCmd.CommandText = "select * from  AccessCards where  " & FilterExperession & " order by AccessCardName asc"
            ds = New DataSet
            MyFill(objCmd, ds)
            ' Only the first table of the fill is returned. Handing back its DefaultView lets the
            ' caller sort or filter further without another query.
            objdataview = ds.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    Public Shared Sub GetAccessCardDevicesWithFilterExperession(ByRef objdataview As DataView, ByVal FilterExperession As String, ByRef objError As ErrorObj)
        Dim ds As DataSet
        Dim objCmd As OleDbCommand
        Try
            setupDB()
            objCmd = New OleDbCommand
            ' The query held in vw_AccessCardDevices is wrapped as a derived table aliased a. This
            ' lets the filter and the ORDER BY refer to the columns that query produces.
            objCmd.CommandText = "select * from ( " & vw_AccessCardDevices & " )  a where " & FilterExperession & " order by AccessCardName asc"
            ds = New DataSet
            MyFill(objCmd, ds)
            objdataview = ds.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    Public Shared Sub GetAccessCardDevicesByAccessCardId(ByRef objdataview As DataView, ByVal AccessCardId As Integer, ByRef objError As ErrorObj)
        Dim ds As DataSet
        Dim objCmd As OleDbCommand
        Try
            setupDB()
            objCmd = New OleDbCommand
            ' Returns every assignment row for the card. An id with no assignments yields an empty
            ' view, not an error.
            objCmd.CommandText = "select * from  AccessCardDevices where AccessCardId=" & AccessCardId
            ds = New DataSet
            MyFill(objCmd, ds)
            objdataview = ds.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    Public Shared Sub AddAccessCard(ByRef objAccessCard As AccessCard, ByRef objError As ErrorObj)

        ' Validation happens before any connection is opened. A non-empty message exits at once,
        ' so nothing is inserted and AccessCardId keeps its old value.
        objError.Message = ValidateAccessCard(objAccessCard)

        If objError.Message <> "" Then
            Exit Sub
        End If

        Try
            setupDB()

            ' Doubling single quotes keeps a value such as O'Neil inside the SQL literal as
            ' O''Neil. Values are trimmed when stored, but validation measured their untrimmed
            ' length.
            Dim strName As String = objAccessCard.AccessCardName.Replace("'", "''")
            Dim strNumber As String = objAccessCard.AccessCardNumber.Replace("'", "''")
            Dim strDescription As String = objAccessCard.Description.Replace("'", "''")
            Dim objCmd As New OleDbCommand("Insert into AccessCards(AccessCardNumber,AccessCardName,Description) values('" & Trim(strNumber) & "','" & Trim(strName) & "','" & Trim(strDescription) & "')")
            MyExecuteNonQuery(objCmd)
            ' The new id is read back as MAX(AccessCardId) after the insert and copied into the
            ' ByRef card. This lets the caller go on to assign devices to it.
            Dim objCmd1 As New OleDbCommand("Select max(AccessCardId) as AccessCardId  From AccessCards")
            Dim dt As DataTable
            dt = New DataTable
            MyTableFill(objCmd1, dt)
            If dt.Rows.Count > 0 Then
                objAccessCard.AccessCardId = CInt(dt.Rows(0)("AccessCardId"))
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    Public Shared Sub UpdateAccessCard(ByRef objAccessCard As AccessCard, ByRef objError As ErrorObj)

        objError.Message = ValidateAccessCard(objAccessCard)

        If objError.Message <> "" Then
            Exit Sub
        End If

        Try
            setupDB()
            Dim strName As String = objAccessCard.AccessCardName.Replace("'", "''")
            Dim strNumber As String = objAccessCard.AccessCardNumber.Replace("'", "''")
            Dim strDescription As String = objAccessCard.Description.Replace("'", "''")
            ' Matches on AccessCardId only. If no row has that id, nothing changes and no error is
            ' reported.
            Dim objCmd As New OleDbCommand("update AccessCards set AccessCardNumber='" & Trim(strNumber) & "',AccessCardName='" & Trim(strName) & "',Description='" & Trim(strDescription) & "'  where AccessCardId=" & objAccessCard.AccessCardId)
            MyExecuteNonQuery(objCmd)

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    Public Shared Sub DeleteAccessCard(ByRef AccessCardId As Integer, ByRef objError As ErrorObj)
        Try
            setupDB()
            ' Assignments are deleted before the card itself. This leaves no AccessCardDevices
            ' rows pointing at a card id that no longer exists.
            Dim objCmd1 As New OleDbCommand("Delete from AccessCardDevices where AccessCardId=" & AccessCardId)
            MyExecuteNonQuery(objCmd1)
            Dim objCmd As New OleDbCommand("Delete from AccessCards where AccessCardId=" & AccessCardId)
            MyExecuteNonQuery(objCmd)
            objCmd1.Dispose()
            objCmd.Dispose()
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    Public Shared Sub DeleteAssignAccessCard(ByVal AccessCardDeviceId As Integer, ByRef objError As ErrorObj)
        Try
            setupDB()
            ' Removes one assignment by its own id. The card and its other device assignments
            ' remain.
            Dim objCmd As New OleDbCommand("Delete from AccessCardDevices where AccessCardDeviceId=" & AccessCardDeviceId)
            MyExecuteNonQuery(objCmd)
            objCmd.Dispose()
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    Public Shared Sub GetAccessCardDetailsById(ByRef objAccessCard As AccessCard, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objCmd As New OleDbCommand
            ' The caller must set AccessCardId beforehand. The other fields are filled only when a
            ' row exists; otherwise the object is left unchanged with no error. A NULL column
            ' makes CStr throw, and that text goes to objError.Message.
            objCmd.CommandText = "select * from AccessCards where AccessCardId= " & objAccessCard.AccessCardId
            Dim dt As DataTable
            dt = New DataTable
            MyTableFill(objCmd, dt)
            If dt.Rows.Count > 0 Then
                objAccessCard.AccessCardName = CStr(dt.Rows(0)("AccessCardName"))
                objAccessCard.AccessCardNumber = CStr(dt.Rows(0)("AccessCardNumber"))
                objAccessCard.Description = CStr(dt.Rows(0)("Description"))
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    Public Shared Sub AssignAccessCardToDevice(ByVal AccessCardId As Integer, ByVal DeviceId As Integer, ByVal FromDate As String, ByVal Todate As String, ByVal BeginTime As String, ByVal EndTime As String, ByVal TimeZoneIndex As Integer, ByRef objError As ErrorObj)
        Try
            setupDB()
            ' Deleting before inserting makes this a replace. Reassigning a card to the same
            ' device overwrites its dates, times and zone rather than adding a second row for the
            ' pair.
            Dim objCmd1 As New OleDbCommand("Delete from AccessCardDevices where AccessCardId=" & AccessCardId & " and DeviceId=" & DeviceId)
            MyExecuteNonQuery(objCmd1)
            objCmd1.Dispose()
            Dim objCmd As New OleDbCommand
            ' Dates and times are stored as the strings passed in, with quotes doubled. No format
            ' is checked here.
            objCmd.CommandText = "insert into AccessCardDevices(AccessCardId,DeviceId,FromDate,Todate,BeginTime,EndTime,TimeZoneIndex) values(" & AccessCardId & "," & DeviceId & ",'" & Replace(FromDate, "'", "''") & "','" & Replace(Todate, "'", "''") & "','" & Replace(BeginTime, "'", "''") & "','" & Replace(EndTime, "'", "''") & "'," & TimeZoneIndex & ")"
            MyExecuteNonQuery(objCmd)
            objCmd.Dispose()
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    Public Shared Sub GetTimeZoneIndexesByDeviceId(ByVal DeviceId As Integer, ByVal objArrayList As ArrayList, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim j As Integer
            ' Results are appended to the caller's list, which is not cleared first. There is one
            ' entry per assignment row on the device, so the same index can appear several times.
            Dim objCmd As New OleDbCommand("Select TimeZoneIndex from AccessCardDevices where DeviceId=" & DeviceId)
            Dim dt As DataTable
            dt = New DataTable
            MyTableFill(objCmd, dt)
            For j = 0 To dt.Rows.Count - 1
                objArrayList.Add(CInt(dt.Rows(j)("TimeZoneIndex")))
            Next
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    Public Shared Sub GetAccessCardList(ByRef objAccessCardList As ArrayList, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim j As Integer
            Dim objCmd As New OleDbCommand
            ' Each card becomes a RecordList pairing its id with its name, in name order. The rows
            ' are added after anything already in the list.
            objCmd.CommandText = "select * from AccessCards  order by AccessCardName"
            Dim dt As DataTable
            dt = New DataTable
            MyTableFill(objCmd, dt)
            For j = 0 To dt.Rows.Count - 1
                Dim rList As New RecordList
                rList.Id = CInt(dt.Rows(j)("AccessCardId"))
                rList.Name = CStr(dt.Rows(j)("AccessCardName"))
                objAccessCardList.Add(rList)
                ' Clearing the local variable only drops this reference. The list still holds the
                ' object.
                rList = Nothing
            Next
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' The first failing rule wins, checked in this order: empty name, empty number, name length,
    ''' number length, description length. An empty result means valid. A name of "   " trims to ""
    ''' and fails. The length checks count untrimmed characters, so 48 characters plus 3 spaces
    ''' fails even though 48 would be stored. Description may be empty.
    ''' </summary>
    Public Shared Function ValidateAccessCard(ByVal objAccessCard As AccessCard) As String
        Dim s As String = ""
        If Trim(objAccessCard.AccessCardName) = "" Then
            s = "Please enter Access Card Name."
        ElseIf Trim(objAccessCard.AccessCardNumber) = "" Then
            s = "Please enter Access Card Number."
        ElseIf Len(objAccessCard.AccessCardName) > 50 Then
            s = "Please enter Access Card Name within 50 characters."
        ElseIf Len(objAccessCard.AccessCardNumber) > 50 Then
            s = "Please enter Access Card Number within 50 characters."
        ElseIf Len(objAccessCard.Description) > 500 Then
            s = "Please enter Description within 500 characters."
        End If
        Return s
    End Function

End Class
End Namespace
