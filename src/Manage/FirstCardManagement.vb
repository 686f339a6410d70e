' Stores and reads first-card records for doors and the employees attached to them. Each query is
' built as SQL text and run through the inherited MyFill, MyTableFill and MyExecuteNonQuery
' helpers. Every routine pairs setupDB with an UnloadDB in its Finally block. Failures are not
' thrown; the exception text is written into objError.Message instead. AddFirstCard and
' UpdateFirstCard first call ValidateFirstCard, which runs its own setupDB/UnloadDB pair before
' the caller starts its own. Deletion is soft: rows get RecordStatus 0, and the readers here
' return only rows with RecordStatus 1.
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Data.Master
Namespace Manage
Public Class FirstCardManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Lists the active first cards of one door together with their time zone name. Because of the
    ''' inner join, a card whose time zone is inactive or missing is left out. On error, objdataView
    ''' keeps whatever the caller passed in.
    ''' </summary>
    Public Shared Sub GetFirstCards(ByVal DoorId As Integer, ByRef objdataView As DataView, ByRef objError As Common.ErrorObj)
        Try
            setupDB()
            Dim ObjOleDbCommand As New OleDb.OleDbCommand
            ObjOleDbCommand.CommandText = "SELECT FirstCards.FirstCardId, FirstCards.FirstCardName, FirstCards.TimeZoneId, " & _
                                          "TimeZones.TimeZoneName " & _
                                          "FROM FirstCards INNER JOIN TimeZones ON FirstCards.TimeZoneId = TimeZones.TimeZoneId " & _
                                          "where FirstCards.RecordStatus=1 and TimeZones.RecordStatus=1 and FirstCards.Doorid=" & DoorId
            Dim ObjDataset As New DataSet
            MyFill(ObjOleDbCommand, ObjDataset)
            objdataView = ObjDataset.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Validation happens before any write, and a non-empty message ends the call with nothing
    ''' inserted. On success, the generated id is written back into objFirstCard.
    ''' </summary>
    Public Shared Sub AddFirstCard(ByRef objFirstCard As Master.FirstCard, ByRef objError As Common.ErrorObj)
        objError.Message = ValidateFirstCard(objFirstCard)
        If objError.Message <> "" Then Exit Sub

        Dim objOleDbCommand As OleDb.OleDbCommand
        Try
            setupDB()
            ' The name is trimmed and its single quotes are doubled, so O'Brien is written into
            ' the SQL text as O''Brien. The numeric ids are written inside quotes.
            objOleDbCommand = New OleDb.OleDbCommand("Insert into FirstCards(FirstCardName,TimeZoneId,DoorId,RecordStatus) values('" & Trim(objFirstCard.FirstCardName).Replace("'", "''") & "','" & objFirstCard.TimeZoneId & "','" & objFirstCard.DoorId & "',1)")
            MyExecuteNonQuery(objOleDbCommand)

            ' Get the FirstCard Id of newly added FirstCard 
            objOleDbCommand = New OleDb.OleDbCommand("Select max(FirstCardId) as FirstCardId From FirstCards where FirstCardName='" & Trim(objFirstCard.FirstCardName).Replace("'", "''") & "' and TimeZoneId=" & objFirstCard.TimeZoneId & " and DoorId=" & objFirstCard.DoorId & " and RecordStatus=1")
            Dim objDatatable As New DataTable
            MyTableFill(objOleDbCommand, objDatatable)
            If objDatatable.Rows.Count > 0 Then
                ' The highest FirstCardId of the active card with this name, timezone and door is
                ' written back as the new card's id. With no row
                ' returned, the id keeps its previous value.
                objFirstCard.FirstCardId = objDatatable.Rows(0)("FirstCardId")
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' ValidateFirstCard excludes this card's own FirstCardId, so saving a card with its name
    ''' unchanged does not report a duplicate. The update matches on FirstCardId alone and leaves
    ''' RecordStatus untouched.
    ''' </summary>
    Public Shared Sub UpdateFirstCard(ByRef objFirstCard As Master.FirstCard, ByRef objError As Common.ErrorObj)
        objError.Message = ValidateFirstCard(objFirstCard)
        If objError.Message <> "" Then Exit Sub

        Dim objOleDbCommand As OleDb.OleDbCommand
        Try
            setupDB()
            objOleDbCommand = New OleDb.OleDbCommand("Update FirstCards set FirstCardName='" & Trim(objFirstCard.FirstCardName).Replace("'", "''") & _
                                                     "',TimeZoneId='" & objFirstCard.TimeZoneId & "',DoorId='" & objFirstCard.DoorId & "' where FirstCardId= " & objFirstCard.FirstCardId & "")
            MyExecuteNonQuery(objOleDbCommand)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub


    ''' <summary>
    ''' Performs a soft delete in two steps: first the card, then its members. A card named Main is
    ''' stored as del_Main with RecordStatus 0. If the second update throws, the first has already
    ''' run, and only the error message is returned.
    ''' </summary>
    Public Shared Sub DeleteFirstCard(ByRef FirstCardId As Integer, ByRef objError As Common.ErrorObj)
        Try
            setupDB()
            Dim objOleDbCommand As OleDb.OleDbCommand
            'delete the FirstCard
            objOleDbCommand = New OleDb.OleDbCommand("Update FirstCards set RecordStatus=0, FirstCardName= 'del_'+ FirstCardName   where FirstCardId= " & FirstCardId & "")
            MyExecuteNonQuery(objOleDbCommand)

            'Delete the FirstCard Members
            objOleDbCommand = New OleDb.OleDbCommand("Update FirstCardMembers set RecordStatus=0   where FirstCardId= " & FirstCardId & "")
            MyExecuteNonQuery(objOleDbCommand)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Fills the name, time zone and door of an active card into the passed object. When no active
    ''' row matches, those fields stay as they were and no error is set.
    ''' </summary>
    Public Shared Sub GetFirstCardDetailsById(ByRef objFirstCard As Master.FirstCard, ByRef objError As Common.ErrorObj)
        Try
            setupDB()
            Dim ObjOleDbCommand As New OleDb.OleDbCommand
            ObjOleDbCommand.CommandText = "select * from FirstCards where FirstCardId= " & objFirstCard.FirstCardId & " and RecordStatus=1 "
            Dim ObjDataTable As New DataTable
            MyTableFill(ObjOleDbCommand, ObjDataTable)
            If ObjDataTable.Rows.Count > 0 Then
                objFirstCard.FirstCardName = ObjDataTable.Rows(0)("FirstCardName")
                objFirstCard.TimeZoneId = ObjDataTable.Rows(0)("TimeZoneId")
                objFirstCard.DoorId = ObjDataTable.Rows(0)("DoorId")
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string when the card is acceptable, otherwise the message from the first
    ''' check that fails.
    ''' </summary>
    Public Shared Function ValidateFirstCard(ByVal objFirstCard As Master.FirstCard) As String
        If Trim(objFirstCard.FirstCardName) = "" Then
            Return "Please enter FirstCard Name."
        End If

        ' The length is measured before trimming. A 50-character name passes and a 51-character
        ' one fails, and trailing spaces count toward the length.
        If Len(objFirstCard.FirstCardName) > 50 Then
            Return "Please enter FirstCard Name with less than 50 characters."
        End If

        ' A TimeZoneId of 0 is treated as no time zone selected.
        If objFirstCard.TimeZoneId = 0 Then
            Return "Please select any Timezone."
        End If

        Try
            setupDB()
            'check if the First Card already exists
            Dim ObjOleDbCommand As OleDb.OleDbCommand
            ' Reports a conflict when another active card on the same door shares either the name
            ' or the time zone. Example: door 3 holds card 7 on time zone 2. Any other card for
            ' door 3 on time zone 2 is rejected, even with a different name. So each door keeps at
            ' most one active card per time zone.
            ObjOleDbCommand = New OleDb.OleDbCommand("Select FirstCardId From FirstCards where (FirstCardName='" & Trim(objFirstCard.FirstCardName).Replace("'", "''") & "' or (TimeZoneId=" & objFirstCard.TimeZoneId & "))  and FirstCardId <>" & objFirstCard.FirstCardId & " and DoorId=" & objFirstCard.DoorId & " and  RecordStatus = 1")
            Dim ObjDatatable As New DataTable
            MyTableFill(ObjOleDbCommand, ObjDatatable)
            If ObjDatatable.Rows.Count > 0 Then
                Return "First Card already exists."
            End If
            Return ""
        Catch ex As Exception
            ' Database errors come back as the validation message, so AddFirstCard and
            ' UpdateFirstCard treat them like a failed check and skip the write.
            Return ex.Message
        Finally
            UnloadDB()
        End Try
    End Function

    ''' <summary>
    ''' Each element of EmplyeeIdList is cast to Employee; an element of another type throws inside
    ''' the loop.
    ''' </summary>
    Public Shared Sub AddFirstCardMembers(ByRef objFirstCard As Master.FirstCard, ByRef Message As String, ByRef objError As Common.ErrorObj)
        Dim I As Integer
        Try
            setupDB()
            ' For each employee, insertion is skipped when that employee is already an active
            ' member of a different active card on the same door and time zone. A failure stops
            ' the loop, and the rows inserted before it stay in place.
            For I = 0 To objFirstCard.EmplyeeIdList.Count - 1
                Dim ObjOleDbCommand As OleDb.OleDbCommand = New OleDb.OleDbCommand("SELECT FirstCardMembers.EmployeeId FROM FirstCardMembers " & _
                                                                                    "INNER JOIN FirstCards ON FirstCardMembers.FirstCardId = FirstCards.FirstCardId " & _
                                                                                    "where (FirstCardMembers.FirstCardId <> " & objFirstCard.FirstCardId & " And FirstCardMembers.EmployeeId = " & DirectCast(objFirstCard.EmplyeeIdList(I), Data.Master.Employee).EmployeeId & " And FirstCardMembers.RecordStatus = 1 And FirstCards.TimeZoneId = " & objFirstCard.TimeZoneId & " And FirstCards.RecordStatus = 1   and  FirstCards.DoorId=" & objFirstCard.DoorId & ")")

                Dim ObjDatatable As New DataTable
                MyTableFill(ObjOleDbCommand, ObjDatatable)
                If ObjDatatable.Rows.Count <= 0 Then
                    ObjOleDbCommand = New OleDb.OleDbCommand("Insert into FirstCardMembers(FirstCardId,EmployeeId,RecordStatus) values('" & objFirstCard.FirstCardId & "','" & DirectCast(objFirstCard.EmplyeeIdList(I), Data.Master.Employee).EmployeeId & "',1)")
                    MyExecuteNonQuery(ObjOleDbCommand)
                End If
            Next
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' Returns the active members of one card with their employee, department, category and company
    ''' details. Because of the inner joins, an employee lacking a matching department, category or
    ''' company row is not returned. The card's own RecordStatus is not checked here.
    ''' </summary>
    Public Shared Sub GetFirstCardMembers(ByVal FirstCardId As Integer, ByRef objdataView As DataView, ByRef objError As Common.ErrorObj)
        Try
            setupDB()
            Dim ObjOleDbCommand As New OleDb.OleDbCommand
            ObjOleDbCommand.CommandText = "SELECT Employees.EmployeeName, " & _
                                          "Employees.EmployeeCode, " & _
                                          "Employees.StringCode, " & _
                                          "Employees.NumericCode, " & _
                                          "Employees.EmployeeRFIDNumber, " & _
                                          "Employees.EmployeeCodeInDevice," & _
                                          "Employees.DOJ, " & _
                                          "Employees.DOR, " & _
                                          "Employees.DepartmentId, " & _
                                          "Employees.CompanyId, " & _
                                          "Employees.CategoryId, " & _
                                          "Departments.DepartmentSName, " & _
                                          "Categories.CategorySName, " & _
                                          "Companies.CompanySName, " & _
                                          "FirstCardMembers.FirstCardMemberId, " & _
                                          "FirstCards.FirstCardId, " & _
                                          "FirstCardMembers.EmployeeId " & _
                                          "FROM (FirstCards INNER JOIN FirstCardMembers ON FirstCards.FirstCardId = FirstCardMembers.FirstCardId) INNER JOIN (((Departments INNER JOIN Employees ON Departments.DepartmentId = Employees.DepartmentId) INNER JOIN Categories ON Employees.CategoryId = Categories.CategoryId) INNER JOIN Companies ON Employees.CompanyId = Companies.CompanyId) ON FirstCardMembers.EmployeeId = Employees.EmployeeId " & _
                                          "where FirstCardMembers.RecordStatus=1 and FirstCardMembers.FirstCardId = " & FirstCardId & ""

            Dim ObjDataset As New DataSet
            MyFill(ObjOleDbCommand, ObjDataset)
            objdataView = ObjDataset.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Each listed employee is soft-removed from this card only. An id with no matching membership
    ''' updates nothing. A failure stops the loop, and the earlier updates remain.
    ''' </summary>
    Public Shared Sub DeleteFirstCardMembers(ByVal ObjFirstCard As Master.FirstCard, ByRef objError As Common.ErrorObj)
        Try
            setupDB()
            Dim I As Integer
            For I = 0 To ObjFirstCard.EmplyeeIdList.Count - 1
                Dim objOleDbCommand As New OleDb.OleDbCommand("Update FirstCardMembers set RecordStatus=0   where EmployeeId =" & ObjFirstCard.EmplyeeIdList(I) & " and FirstCardId= " & ObjFirstCard.FirstCardId & "")
                MyExecuteNonQuery(objOleDbCommand)

            Next
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
End Class
End Namespace
