' Maintains geofence records and hands them out as views or as Id/Name lists. Unlike first cards,
' the writes bind name, description and locations as positional ? parameters, while ids are still
' concatenated into the SQL text. Deletion removes the row outright and is refused while an active
' employee refers to the geofence. Most routines pair setupDB with UnloadDB in Finally.
' GetGeofenceDetailsById instead obtains its own connection through setupDB1 and opens, closes and
' disposes it itself. Errors are reported through objError.Message.
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Data.Master
Namespace Manage
Public Class GeofenceManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Returns every geofence sorted by name, with no status filter.
    ''' </summary>
    Public Shared Sub GetGeofenceList(ByRef ObjDataview As DataView, ByRef objError As Common.ErrorObj)
        Try
            setupDB()
            Dim ObjOleDbCommand As New OleDb.OleDbCommand
            ObjOleDbCommand.CommandText = "select * from Geofences " & _
                                          " order by GeofenceName"
            Dim objDataset As New DataSet
            MyFill(ObjOleDbCommand, objDataset)
            ObjDataview = objDataset.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Appends one RecordList with Id and Name per geofence to the caller's list, without clearing
    ''' what the list already holds. If a row fails, the entries added before it stay in the list.
    ''' </summary>
    Public Shared Sub GetGeofenceNamesList(ByRef objGeofenceList As ArrayList, ByRef objError As Common.ErrorObj)
        Try
            setupDB()
            Dim ObjOleDbCommand As New OleDb.OleDbCommand
            ObjOleDbCommand.CommandText = "select * from Geofences order by GeofenceName"
            Dim objTable As New DataTable
            Dim intRowIndex As Integer
            MyTableFill(ObjOleDbCommand, objTable)
            For intRowIndex = 0 To objTable.Rows.Count - 1
                Dim objRecordList As New Common.RecordList
                With objTable.Rows(intRowIndex)
                    objRecordList.Id = .Item("GeofenceId")
                    objRecordList.Name = .Item("GeofenceName")
                End With
                objGeofenceList.Add(objRecordList)
                objRecordList = Nothing
            Next

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' After validation, the new id is read back as the table's highest GeofenceId and stored in
    ''' objGeofence.
    ''' </summary>
    Public Shared Sub AddGeofence(ByRef objGeofence As Master.Geofence, ByRef objError As Common.ErrorObj)
        objError.Message = ValidateGeofence(objGeofence)
        If objError.Message <> "" Then Exit Sub
        Dim objOleDbCommand As OleDb.OleDbCommand
        Try
            setupDB()

            ' OleDb binds ? placeholders by position, so the three AddWithValue calls must stay in
            ' the same order as the column list.
            objOleDbCommand = New OleDb.OleDbCommand("Insert into Geofences(GeofenceName,Description,Locations) values(?,?,?)")
            objOleDbCommand.Parameters.AddWithValue("?", Trim(objGeofence.GeofenceName))
            objOleDbCommand.Parameters.AddWithValue("?", Trim(objGeofence.Description))
            objOleDbCommand.Parameters.AddWithValue("?", Trim(objGeofence.Locations))
            MyExecuteNonQuery(objOleDbCommand)

            ' Get the Geofence Id 
            objOleDbCommand = New OleDb.OleDbCommand("Select max(GeofenceId) as GeofenceId From Geofences")
            Dim objDatatable As New DataTable
            MyTableFill(objOleDbCommand, objDatatable)
            If objDatatable.Rows.Count > 0 Then
                objGeofence.GeofenceId = objDatatable.Rows(0)("GeofenceId")
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    Public Shared Sub UpdateGeofence(ByRef objGeofence As Master.Geofence, ByRef objError As Common.ErrorObj)
        objError.Message = ValidateGeofence(objGeofence)
        If objError.Message <> "" Then Exit Sub
        Dim objOleDbCommand As OleDb.OleDbCommand
        Try
            setupDB()
            ' Parameter order again follows the placeholders: name, description, then locations.
            ' The id is placed directly into the text.
            objOleDbCommand = New OleDb.OleDbCommand("Update Geofences set GeofenceName=?" & _
                                                     ",Description=?,Locations=? where GeofenceId=  " & objGeofence.GeofenceId & "")
            objOleDbCommand.Parameters.AddWithValue("?", Trim(objGeofence.GeofenceName))
            objOleDbCommand.Parameters.AddWithValue("?", Trim(objGeofence.Description))
            objOleDbCommand.Parameters.AddWithValue("?", Trim(objGeofence.Locations))
            MyExecuteNonQuery(objOleDbCommand)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' The delete runs only when no active employee refers to this GeofenceId. Exit Sub inside Try
    ''' still runs the Finally block, so UnloadDB is called on the refusal path too.
    ''' </summary>
    Public Shared Sub DeleteGeofence(ByRef GeofenceId As Integer, ByRef objError As Common.ErrorObj)
        Try
            setupDB()
            Dim objDataTable As DataTable
            Dim objOleDbCommand As OleDb.OleDbCommand
            objOleDbCommand = New OleDb.OleDbCommand("select 1 as GeofenceId   From Employees where GeofenceId= " & GeofenceId & " and RecordStatus=1")
            objDataTable = New DataTable
            MyTableFill(objOleDbCommand, objDataTable)
            If objDataTable.Rows.Count > 0 Then
                objError.Message = "You Can't delete. Employee exists for selected Geofence."
                Exit Sub
            End If

            'if no employee exists for the Geofence then delete it
            objOleDbCommand = New OleDb.OleDbCommand("Delete from  Geofences where  GeofenceId= " & GeofenceId & "")
            MyExecuteNonQuery(objOleDbCommand)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' Checks run in order: blank name, special characters, length over 50, then a database lookup
    ''' for duplicates. The first failure's message is returned, or an empty string when all pass.
    ''' </summary>
    Public Shared Function ValidateGeofence(ByVal objGeofence As Master.Geofence) As String
        If Trim(objGeofence.GeofenceName) = "" Then
            Return "Please enter Geofence Name."
        End If

        If Utilities.CommonFunctions.CheckSpecialCharacters(objGeofence.GeofenceName) Then
            Return "Special characters are not allowed. [  ] ' ! @ % # + = - : ( ) / ,"
        End If

        If Len(objGeofence.GeofenceName) > 50 Then
            Return "Please enter Geofence Name with less than 50 characters."
        End If

        Dim ObjOleDbCommand As OleDb.OleDbCommand
        Try
            'check if the Geofence already exists
            setupDB()
            ' The duplicate check compares the trimmed name against every geofence except this
            ' one's own id. There is no RecordStatus filter, so any existing row with that name
            ' blocks it.
            ObjOleDbCommand = New OleDb.OleDbCommand("Select GeofenceId From Geofences Where (GeofenceName=  ?  and GeofenceId <> " & objGeofence.GeofenceId & ")")
            ObjOleDbCommand.Parameters.AddWithValue("?", Trim(objGeofence.GeofenceName))
            Dim ObjDatatable As New DataTable
            MyTableFill(ObjOleDbCommand, ObjDatatable)
            If ObjDatatable.Rows.Count > 0 Then
                Return "Geofence Name  already exists."
            End If
            Return ""
        Catch ex As Exception
            Return ex.Message
        Finally
            UnloadDB()
        End Try

    End Function

    ''' <summary>
    ''' Fills the name, description and locations of one geofence through a data reader. When no row
    ''' matches, the object is left unchanged. If a column holds DBNull, its assignment throws;
    ''' fields assigned before that keep their new values and the error goes to objError.
    ''' </summary>
    Public Shared Sub GetGeofenceDetailsById(ByRef ObjGeofence As Master.Geofence, ByRef objError As Common.ErrorObj)
        Dim ObjOleDbConnection As OleDb.OleDbConnection = Nothing
        Dim ObjOleDbCommand As New OleDb.OleDbCommand
        Try
            setupDB1(ObjOleDbConnection)
            ObjOleDbConnection.Open()
            ObjOleDbCommand.CommandText = "select * from Geofences where GeofenceId= " & ObjGeofence.GeofenceId & "  "
            ObjOleDbCommand.Connection = ObjOleDbConnection
            Dim ObjOledbDataReader As OleDb.OleDbDataReader = ObjOleDbCommand.ExecuteReader
            If ObjOledbDataReader.Read Then
                ObjGeofence.GeofenceName = ObjOledbDataReader("GeofenceName")
                ObjGeofence.Description = ObjOledbDataReader("Description")
                ObjGeofence.Locations = ObjOledbDataReader("Locations")
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            ' Errors during cleanup are swallowed, so they cannot replace the message set above.
            ' This covers the case where setupDB1 failed and the connection is still Nothing.
            Try
                objOleDBCommand.Dispose()
                If ObjOleDbConnection.State <> ConnectionState.Closed Then
                    ObjOleDbConnection.Close()
                End If
                ObjOleDbConnection.Dispose()
            Catch ex As Exception

            End Try
        End Try
    End Sub
End Class
End Namespace
