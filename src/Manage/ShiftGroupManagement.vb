' Stores, validates, reads and deletes shift groups and the links between each group and its
' shifts in the ShiftGroups and ShiftGroupShifts tables. Every public method is shared and follows
' the same pattern: open the inherited connection with setupDB, run OLE DB commands through
' MyExecuteNonQuery, MyTableFill or MyFill, and call UnloadDB(False) in a Finally block. Failures
' reach the caller as text in ErrorObj.Message rather than as exceptions, and an empty message
' means success. Add and Update run ValidateShiftGroup first, and both rewrite a group's links by
' deleting them and inserting one row per ShiftList item.
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Utilities

Namespace Manage
    Public Class ShiftGroupManagement
        Inherits DatabaseConnection
        'Add ShiftGroup
        Public Shared Sub AddShiftGroup(ByRef objShiftGroup As Data.Master.ShiftGroup, ByRef objError As Data.Common.ErrorObj)
            'Validate before Insert
            objError.Message = ValidateShiftGroup(objShiftGroup)
            ' Validation runs before setupDB, so a rejected group never reaches the write
            ' statements. The duplicate-name lookups inside it have already opened and unloaded
            ' their own connection by this point.
            If objError.Message <> "" Then Exit Sub
            Try
                'Database Connection
                setupDB()
                Dim MyCommand As OleDb.OleDbCommand
                MyCommand = New OleDb.OleDbCommand("Insert into ShiftGroups(ShiftGroupFName,ShiftGroupSName) values(?,?)")
                ' Names are trimmed on insert, so " Day " is stored as "Day". The id lookup below
                ' must trim the same way to match the new row.
                MyCommand.Parameters.AddWithValue("?", Trim(objShiftGroup.ShiftGroupFName))
                MyCommand.Parameters.AddWithValue("?", Trim(objShiftGroup.ShiftGroupSName))
                'runs command to insert data into table
                MyExecuteNonQuery(MyCommand)
                'get new max shiftid
                Dim ObjTable As DataTable
                ' The new id is read back as the largest ShiftGroupId with the inserted names, so
                ' this must run after the insert. Once the row is in, MAX returns exactly one row.
                MyCommand = New OleDb.OleDbCommand("Select max(ShiftGroupId) as ShiftGroupId From ShiftGroups where ShiftGroupFName=? and ShiftGroupSName=?")
                MyCommand.Parameters.AddWithValue("?", Trim(objShiftGroup.ShiftGroupFName))
                MyCommand.Parameters.AddWithValue("?", Trim(objShiftGroup.ShiftGroupSName))
                ObjTable = New DataTable
                MyTableFill(MyCommand, ObjTable)
                If ObjTable.Rows.Count > 0 Then
                    'assign ID to ShiftGroup
                    objShiftGroup.ShiftGroupId = ObjTable.Rows(0).Item("ShiftGroupId")
                End If
                ' Clears any link rows already carrying the new id before inserting, so the group
                ' ends up linked to exactly the shifts in ShiftList.
                MyCommand = New OleDb.OleDbCommand("Delete from ShiftGroupShifts where ShiftGroupId=" & objShiftGroup.ShiftGroupId & "")
                MyExecuteNonQuery(MyCommand)
                For i As Integer = 0 To objShiftGroup.ShiftList.Count - 1
                    ' Add expects each ShiftList item to be a RecordList and takes its Id. Update
                    ' goes through ShiftIdOf instead, which also accepts plain Integer ids.
                    MyCommand = New OleDb.OleDbCommand("insert into ShiftGroupShifts(ShiftGroupId,ShiftId) values(" & objShiftGroup.ShiftGroupId & "," & CType(objShiftGroup.ShiftList.Item(i), Data.Common.RecordList).Id & ")")
                    'runs command to insert data into table
                    MyExecuteNonQuery(MyCommand)
                Next
            Catch ex As Exception
                ' An exception part way through leaves earlier statements applied. For example,
                ' the group row may exist with only some of its links, and ShiftGroupId may
                ' already hold the new id.
                objError.Message = ex.Message
            Finally
                'Unload Database
                UnloadDB(False)
            End Try
        End Sub
        'Update ShiftGroup
        Public Shared Sub UpdateShiftGroup(ByRef objShiftGroup As Data.Master.ShiftGroup, ByRef objError As Data.Common.ErrorObj)
            'Validate before Update
            objError.Message = ValidateShiftGroup(objShiftGroup)
            If objError.Message <> "" Then Exit Sub
            Try
                'setting connection to Database
                setupDB()
                Dim MyCommand As OleDb.OleDbCommand
                ' The row is chosen by the caller's ShiftGroupId. If no row has that id, the
                ' update statement matches nothing, but the link rows below are still rewritten
                ' under that id.
                MyCommand = New OleDb.OleDbCommand("Update  ShiftGroups set ShiftGroupFName=?,ShiftGroupSName=? where ShiftGroupId=  " & objShiftGroup.ShiftGroupId & "")
                MyCommand.Parameters.AddWithValue("?", Trim(objShiftGroup.ShiftGroupFName))
                ' A Nothing short name is stored as an empty string, and the short name is not
                ' trimmed here. The full name is trimmed, whereas AddShiftGroup trims both.
                MyCommand.Parameters.AddWithValue("?", If(objShiftGroup.ShiftGroupSName, ""))
                'runs command to Update ShiftGroups Record
                MyExecuteNonQuery(MyCommand)
                ' Links are replaced wholesale: all existing rows for the group are removed, then
                ' one row per ShiftList item is inserted. Dropping a shift from the list therefore
                ' drops its link.
                MyCommand = New OleDb.OleDbCommand("Delete from ShiftGroupShifts  where ShiftGroupId=" & objShiftGroup.ShiftGroupId & "")
                MyExecuteNonQuery(MyCommand)
                For i As Integer = 0 To objShiftGroup.ShiftList.Count - 1
                    MyCommand = New OleDb.OleDbCommand("insert into ShiftGroupShifts(ShiftGroupId,ShiftId) values(" & objShiftGroup.ShiftGroupId & "," & ShiftIdOf(objShiftGroup.ShiftList.Item(i)) & ")")
                    'runs command to insert data into table
                    MyExecuteNonQuery(MyCommand)
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                'Unload Database
                UnloadDB(False)
            End Try
        End Sub
        'Shift id of a ShiftList item, which is either a RecordList or an Integer id
        Private Shared Function ShiftIdOf(ByVal item As Object) As Integer
            ' ShiftList can hold RecordList items, as AddShiftGroup expects, or Integer ids as
            ' filled by GetShiftListByShiftGroupId. This lets a loaded group be updated without
            ' converting its list.
            If TypeOf item Is Data.Common.RecordList Then
                Return CType(item, Data.Common.RecordList).Id
            End If
            ' Any other item is converted with CInt, which throws for values that cannot be read
            ' as an integer. Inside UpdateShiftGroup that exception becomes the error message.
            Return CInt(item)
        End Function
        'Validate ShiftGroup before Add and Update
        Public Shared Function ValidateShiftGroup(ByVal objShiftGroup As Data.Master.ShiftGroup) As String
            ' Checks run in order and the first failure is returned, so a blank full name is
            ' reported even if the short name is also bad. Emptiness is tested on the trimmed
            ' value, so three spaces count as blank.
            If Trim(objShiftGroup.ShiftGroupFName) = "" Then
                Return "Please enter Shift Group Name."
            ElseIf Len(objShiftGroup.ShiftGroupFName) > 250 Then
                ' Length is measured on the untrimmed name: 250 characters pass and 251 fail, even
                ' if some of them are spaces.
                Return "Please enter Shift Group Name with less than 250 characters."
            ElseIf CommonFunctions.CheckSpecialCharacters(objShiftGroup.ShiftGroupFName) Then
                Return "Special characters are not allowed. [  ] ' ! @ % # + = - : ( ) / ,"
            ElseIf Trim(objShiftGroup.ShiftGroupSName) = "" Then
                Return "Please enter Shift Short Name."
            ElseIf Len(objShiftGroup.ShiftGroupSName) > 250 Then
                Return "Please enter Shift Short Name with less than 250 characters."
            ElseIf CommonFunctions.CheckSpecialCharacters(objShiftGroup.ShiftGroupSName) Then
                Return "Special characters are not allowed. [  ] ' ! @ % # + = - : ( ) / ,"
            ElseIf objShiftGroup.ShiftList.Count = 0 Then
                ' An empty ShiftList is rejected, so every group saved through Add or Update has
                ' at least one link row.
                Return "Please Select atleast one Shift."
            ElseIf ValidateShiftGroupFullName(objShiftGroup.ShiftGroupId, objShiftGroup.ShiftGroupFName) <> "" Then
                ' The database lookup runs a second time here to obtain the message text. Both
                ' calls exclude the group's own id.
                Return ValidateShiftGroupFullName(objShiftGroup.ShiftGroupId, objShiftGroup.ShiftGroupFName)
            ElseIf ValidateShiftGroupShortName(objShiftGroup.ShiftGroupId, objShiftGroup.ShiftGroupSName) <> "" Then
                Return ValidateShiftGroupShortName(objShiftGroup.ShiftGroupId, objShiftGroup.ShiftGroupSName)
            End If
            Return ""
        End Function
        'Validate Shift Group FullName
        Public Shared Function ValidateShiftGroupFullName(ByVal ShiftGroupId As Integer, ByVal ShiftGroupFName As String) As String
            Try
                setupDB()
                Dim MyCommand As OleDb.OleDbCommand
                'Create new Datatable
                Dim ObjTable As DataTable
                ' The row with the given id is excluded, so an update that keeps its own name is
                ' not flagged. Any other row with the same full name makes the check fail, for
                ' example id 7 while saving id 3.
                MyCommand = New OleDb.OleDbCommand("Select ShiftGroupId From ShiftGroups  Where ShiftGroupFName=  ?  and ShiftGroupId <> " & ShiftGroupId)
                MyCommand.Parameters.AddWithValue("?", If(ShiftGroupFName, ""))
                'Runs Command to Fill Table
                ObjTable = New DataTable
                MyTableFill(MyCommand, ObjTable)
                ' Checks the ObjTable should not be nothing
                If ObjTable.Rows.Count > 0 Then
                    Return "Shift Group Full Name is Already Exists"
                End If
            Catch ex As Exception
                ' A lookup failure is returned as the validation message, so the save stops with
                ' the exception text instead of proceeding.
                Return ex.Message
            Finally
                'unload database
                UnloadDB(False)
            End Try
            Return ""
        End Function
        'Validate Shift Group ShortName
        Public Shared Function ValidateShiftGroupShortName(ByVal ShiftGroupId As Integer, ByVal ShiftGroupSName As String) As String
            Try
                setupDB()
                Dim MyCommand As OleDb.OleDbCommand
                'Create new Datatable
                Dim ObjTable As DataTable
                ' Same rule as the full-name check, applied to the short name. The comparison uses
                ' the value exactly as passed, without trimming.
                MyCommand = New OleDb.OleDbCommand("Select ShiftGroupId From ShiftGroups  Where ShiftGroupSName=  ?  and ShiftGroupId <> " & ShiftGroupId)
                MyCommand.Parameters.AddWithValue("?", If(ShiftGroupSName, ""))
                'Runs Command to Fill Table
                ObjTable = New DataTable
                MyTableFill(MyCommand, ObjTable)
                ' Checks the ObjTable should not be nothing
                If ObjTable.Rows.Count > 0 Then
                    Return "Shift Group Short Name is Already Exists"
                End If
            Catch ex As Exception
                Return ex.Message
            Finally
                'unload database
                UnloadDB(False)
            End Try
            Return ""
        End Function
        'Delete ShiftGroup
        Public Shared Sub DeleteShiftGroup(ByRef ShiftGroupId As Integer, ByRef objError As Data.Common.ErrorObj)
            Try
                setupDB()
                Dim MyCommand As OleDb.OleDbCommand
                ' The group row is deleted before its links. If the first statement throws, the
                ' second is skipped and the link rows remain.
                MyCommand = New OleDb.OleDbCommand("Delete  From ShiftGroups where ShiftGroupId= " & ShiftGroupId & "")
                'runs command to delete record from ShiftGroup table
                MyExecuteNonQuery(MyCommand)
                MyCommand = New OleDb.OleDbCommand("Delete from ShiftGroupShifts  where ShiftGroupId=" & ShiftGroupId & "")
                'runs command to delete record from ShiftGroupShifts table
                MyExecuteNonQuery(MyCommand)
            Catch ex As Exception
                ' Errors are reported only through objError. ShiftGroupId is not changed, even
                ' though it is passed ByRef.
                objError.Message = ex.Message
            Finally
                'Unload Database
                UnloadDB(False)
            End Try
        End Sub
        'Get ShiftGroup Details
        Public Shared Sub GetShiftGroupDetailsById(ByRef objShiftGroup As Data.Master.ShiftGroup, ByRef objError As Data.Common.ErrorObj)
            Try
                'Database Connection
                setupDB()
                Dim MyCommand As OleDb.OleDbCommand
                MyCommand = New OleDb.OleDbCommand
                MyCommand.CommandText = "select * from ShiftGroups where ShiftGroupId= " & objShiftGroup.ShiftGroupId & ""
                'new datatable
                Dim ObjTable As DataTable
                'number of records to be filled in the datatable
                ObjTable = New DataTable
                MyTableFill(MyCommand, ObjTable)
                ' Checks the ObjTable should not be nothing
                If ObjTable.Rows.Count > 0 Then
                    ' If no row has the id, the names keep their incoming values while the shift
                    ' list is still loaded below.
                    objShiftGroup.ShiftGroupFName = ObjTable.Rows(0).Item("ShiftGroupFName")
                    objShiftGroup.ShiftGroupSName = ObjTable.Rows(0).Item("ShiftGroupSName")
                End If
                'Populate ShiftGroup List
                GetShiftListByShiftGroupId(objShiftGroup, objError)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                'Unload Database
                UnloadDB(False)
            End Try
        End Sub
        'Get ShiftGroup DatafillView
        Public Shared Sub GetShiftGroupList(ByRef ObjDataview As DataView, ByRef objError As Data.Common.ErrorObj)
            Try
                'setting connection to Database
                setupDB()
                Dim MyCommand As OleDb.OleDbCommand
                MyCommand = New OleDb.OleDbCommand
                MyCommand.CommandText = "select * from ShiftGroups order by ShiftGroupSName"
                Dim ObjDataset As DataSet
                ObjDataset = New DataSet()
                MyFill(MyCommand, ObjDataset)
                ' The caller receives the default view of the first returned table, already
                ' ordered by short name. On failure, ObjDataview keeps the value it was passed.
                ObjDataview = ObjDataset.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                'Unload Database
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Fills the group's ShiftList with the shift ids linked to its ShiftGroupId.
        ''' GetShiftGroupDetailsById calls it while its own connection is still set up.
        ''' </summary>
        Public Shared Sub GetShiftListByShiftGroupId(ByRef objShiftGroup As Data.Master.ShiftGroup, ByRef objErrorObj As Data.Common.ErrorObj)
            Try
                ' ShiftList is replaced before querying, so a failed query leaves an empty list
                ' rather than the previous items.
                objShiftGroup.ShiftList = New ArrayList
                'setting connection to Database
                setupDB()
                'Create new Datatable
                Dim ObjTable As DataTable
                'Create new command
                Dim Mycommand As OleDb.OleDbCommand
                Mycommand = New OleDb.OleDbCommand("Select ShiftId From ShiftGroupShifts where ShiftGroupId =" & objShiftGroup.ShiftGroupId)
                'Runs Command to Fill Table
                ObjTable = New DataTable
                MyTableFill(Mycommand, ObjTable)
                For i As Integer = 0 To ObjTable.Rows.Count - 1
                    ' Ids are stored as plain Integers, not RecordList objects. UpdateShiftGroup
                    ' accepts these through ShiftIdOf.
                    objShiftGroup.ShiftList.Add(CInt(ObjTable.Rows(i).Item("ShiftId")))
                Next
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                'unload database
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Appends one RecordList per group to the caller's list, in short-name order, with Id from
        ''' ShiftGroupId and Name from the short name. The list is not cleared first, so calling
        ''' twice on the same list yields each group twice.
        ''' </summary>
        Public Shared Sub GetShiftGroupNamesList(ByRef objShiftGroupList As ArrayList, ByRef objError As Data.Common.ErrorObj)
            Try
                'setting connection to Database
                setupDB()
                Dim MyCommand As OleDb.OleDbCommand
                MyCommand = New OleDb.OleDbCommand()
                MyCommand.CommandType = CommandType.Text
                MyCommand.CommandText = "select * from ShiftGroups order by ShiftGroupSName"
                'new datatable
                Dim ObjTable As DataTable
                'number of records to be filled in the datatable
                ObjTable = New DataTable
                MyTableFill(MyCommand, ObjTable)
                ' Checks the ObjTable should not be nothing
                Dim i As Integer
                For i = 0 To ObjTable.Rows.Count - 1
                    Dim objRecord As Data.Common.RecordList = New Data.Common.RecordList
                    objRecord.Id = CInt(ObjTable.Rows(i).Item("ShiftGroupId"))
                    objRecord.Name = CStr(ObjTable.Rows(i).Item("ShiftGroupSName"))
                    objShiftGroupList.Add(objRecord)
                    objRecord = Nothing
                Next
            Catch ex As Exception
                'return error
                objError.Message = ex.Message
            Finally
                'unload database
                UnloadDB(False)
            End Try
        End Sub
    End Class
End Namespace
