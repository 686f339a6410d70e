Imports eTimeTrackLiteLibrary.DatabaseConnection
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Imports System.Data.OleDb
Namespace Manage
''' <summary>
''' Shared routines that read and write access groups, their allowed doors and their member
''' employees. Each routine calls setupDB before its commands and UnloadDB in a Finally block, and
''' reports failure through the ErrorObj Message instead of throwing. Deletion is soft: rows stay in
''' the tables with RecordStatus set to 0, and the queries here select live rows by RecordStatus=1.
''' </summary>
Public Class AccessGroupManagement
    Inherits DatabaseConnection
#Region "Access Group"
    'Purpose: To get the Access Group Information
    'Outputs: Access Group information object
    'Date Created : 22-04-2009
    Public Shared Sub GetAccessGroups(ByRef objdataView As DataView, ByRef objError As ErrorObj)
        ' The inner join keeps only groups whose TimeZoneId matches a TimeZones row. Only the
        ' group's RecordStatus is filtered, not the time zone's.
        Try
            setupDB()
            Dim objDbCommand As New OleDbCommand
            objDbCommand.CommandText = "SELECT TimeZones.TimeZoneName, AccessGroups.TimeZoneId, AccessGroups.AccessGroupId, AccessGroups.AccessGroupName FROM TimeZones INNER JOIN AccessGroups ON TimeZones.TimeZoneId = AccessGroups.TimeZoneId where AccessGroups.RecordStatus=1"
            Dim objDataSet As New DataSet
            MyFill(objDbCommand, objDataSet)
            ' Only the first table of the filled data set is exposed. If an exception occurs,
            ' objdataView keeps whatever the caller passed in and the message goes into objError.
            objdataView = objDataSet.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            ' Being in Finally, UnloadDB runs whether the query succeeds or throws.
            UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' Returns live members of one live group, with each employee's department, category and
    ''' company names. All joins are inner, so an employee lacking a matching row in any of those
    ''' tables drops out of the result.
    ''' </summary>
    Public Shared Sub GetAccessGroupMembers(ByVal AccessGroupId As Integer, ByRef objdataView As DataView, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objDbCommand As New OleDbCommand
            objDbCommand.CommandText = "SELECT  AccessGroupMembers.AccessGroupId, AccessGroupMembers.EmployeeId, AccessGroupMembers.RecordStatus, Employees.EmployeeName, Employees.EmployeeCode, Employees.NumericCode, Employees.StringCode, Employees.EmployeeRFIDNumber,  Employees.EmployeeCodeInDevice,Employees.DOJ,Employees.DOR, Employees.DepartmentId, Departments.DepartmentSName, Categories.CategorySName, Categories.CategoryId, Companies.CompanyId, Companies.CompanySName FROM ((((AccessGroupMembers INNER JOIN AccessGroups ON AccessGroupMembers.AccessGroupId = AccessGroups.AccessGroupId) INNER JOIN Employees ON AccessGroupMembers.EmployeeId = Employees.EmployeeId) INNER JOIN Departments ON Employees.DepartmentId = Departments.DepartmentId) INNER JOIN Categories ON Employees.CategoryId = Categories.CategoryId) INNER JOIN Companies ON Employees.CompanyId = Companies.CompanyId  where AccessGroupMembers.RecordStatus=1 and AccessGroups.RecordStatus=1 and AccessGroupMembers.AccessGroupId=" & AccessGroupId & ""
            Dim objDataSet As New DataSet
            MyFill(objDbCommand, objDataSet)
            objdataView = objDataSet.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    'Purpose: To Add the Access Group
    'Inputs: Access Group Object
    'Outputs: Saves the Info in Database
    'Date Created:22-04-2009
    Public Shared Sub AddAccessGroup(ByRef objAccessGroup As AccessGroup, ByRef objError As ErrorObj)
        ' Validation runs before setupDB, so a rejected group never reaches the inserts. The
        ' Message is overwritten either way, so on success it becomes the empty string that the
        ' next line tests for.
        objError.Message = ValidateAccessGroup(objAccessGroup)
        If objError.Message <> "" Then Exit Sub
        Try
            setupDB()
            Dim objcommand As OleDbCommand
            ' The name is bound to the ? placeholder. OLE DB parameters are positional, so the
            ' @AccessGroupName label is not matched by name. TimeZoneId is written into the text,
            ' and RecordStatus 1 marks the row as live.
            objcommand = New OleDbCommand("Insert into AccessGroups(AccessGroupName,TimeZoneId,RecordStatus) values(?,'" & objAccessGroup.TimeZoneId & "',1)")
            objcommand.Parameters.AddWithValue("@AccessGroupName", Trim(objAccessGroup.AccessGroupName))
            MyExecuteNonQuery(objcommand)
            Dim objdatatable As DataTable
            Dim objSelectCommand As OleDbCommand
            ' The new id is found by name: the largest AccessGroupId among live rows with this
            ' trimmed name. Validation rejects a second live group with the same name, so normally
            ' one row matches, and max picks the newest if more do.
            objSelectCommand = New OleDbCommand("Select max(AccessGroupId) as AccessGroupId From AccessGroups where AccessGroupName=? and RecordStatus=1")
            objSelectCommand.Parameters.AddWithValue("@AccessGroupName", Trim(objAccessGroup.AccessGroupName))
            objdatatable = New DataTable
            MyTableFill(objSelectCommand, objdatatable)
            ' objAccessGroup is passed ByRef, so the caller sees the newly assigned id, and the
            ' door rows below are keyed on it.
            If objdatatable.Rows.Count > 0 Then
                objAccessGroup.AccessGroupId = objdatatable.Rows(0).Item("AccessGroupId")
            End If
            ' Adds one AccessGroupDoors row per entry in AllowedDoorList, each cast to Door, so a
            ' repeated door becomes a repeated row. An exception stops the loop, leaving the doors
            ' after the failing one unsaved, and its message goes to objError.
            For cnt = 0 To objAccessGroup.AllowedDoorList.Count - 1
                Dim objCommand1 As OleDbCommand
                objCommand1 = New OleDbCommand("Insert into AccessGroupDoors(AccessGroupId,ControllerId,DoorId,RecordStatus) values('" & objAccessGroup.AccessGroupId & "','" & CType(objAccessGroup.AllowedDoorList.Item(cnt), Door).ControllerId & "','" & CType(objAccessGroup.AllowedDoorList.Item(cnt), Door).DoorId & "',1)")
                MyExecuteNonQuery(objCommand1)
            Next
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    'Purpose: To Update the Access Group
    'Inputs: Access Group Object
    'Outputs: Saves the Info in Database
    'Date Created:22-04-2009
    Public Shared Sub UpdateAccessGroup(ByRef objAccessGroup As AccessGroup, ByRef objError As ErrorObj)
        ' The group's own AccessGroupId is excluded in the duplicate-name check, so saving a group
        ' under its current name passes.
        objError.Message = ValidateAccessGroup(objAccessGroup)
        If objError.Message <> "" Then Exit Sub
        Try
            setupDB()
            Dim objCommand As OleDbCommand
            ' The row is matched by AccessGroupId alone. The name again goes through the
            ' positional parameter and TimeZoneId through the text.
            objCommand = New OleDbCommand("Update AccessGroups set AccessGroupName=?,TimeZoneId='" & objAccessGroup.TimeZoneId & "' where AccessGroupId=  " & objAccessGroup.AccessGroupId & "")
            objCommand.Parameters.AddWithValue("@AccessGroupName", Trim(objAccessGroup.AccessGroupName))
            MyExecuteNonQuery(objCommand)
            Dim objCommand3 As OleDbCommand
            ' Door assignments are replaced, not merged. Every existing door row of the group is
            ' soft-deleted first, and then the current AllowedDoorList is inserted as new live
            ' rows. Without this step, doors removed from the list would stay live next to the new
            ' ones.
            objCommand3 = New OleDbCommand("Update AccessGroupDoors set RecordStatus=0  where AccessGroupId= " & objAccessGroup.AccessGroupId & "")
            MyExecuteNonQuery(objCommand3)
            ' The old rows remain with RecordStatus 0, so each update adds a fresh set of door
            ' rows to the table.
            For cnt = 0 To objAccessGroup.AllowedDoorList.Count - 1
                Dim objCommand1 As OleDbCommand
                objCommand1 = New OleDbCommand("Insert into AccessGroupDoors(AccessGroupId,ControllerId,DoorId,RecordStatus) values('" & objAccessGroup.AccessGroupId & "','" & CType(objAccessGroup.AllowedDoorList.Item(cnt), Door).ControllerId & "','" & CType(objAccessGroup.AllowedDoorList.Item(cnt), Door).DoorId & "',1)")
                MyExecuteNonQuery(objCommand1)
            Next
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' Fills the passed object from its AccessGroupId: name and time zone come from the live group
    ''' row, then AllowedDoorList is rebuilt from the live door rows. If the group is missing or
    ''' deleted, name and time zone keep their incoming values, but the door list is still read and
    ''' replaced.
    ''' </summary>
    Public Shared Sub GetAccessGroupDetailsById(ByRef objAccessGroup As AccessGroup, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objdatatable As DataTable
            Dim intCount As Integer

            Dim objCommand As New OleDbCommand
            objCommand.CommandText = "select * from AccessGroups where AccessGroupId= " & objAccessGroup.AccessGroupId & " and RecordStatus=1 "
            objdatatable = New DataTable
            MyTableFill(objCommand, objdatatable)
            If objdatatable.Rows.Count > 0 Then
                objAccessGroup.AccessGroupName = objdatatable.Rows(0).Item("AccessGroupName")
                objAccessGroup.TimeZoneId = objdatatable.Rows(0).Item("TimeZoneId")
            End If


            Dim objCommand3 As New OleDbCommand
            objCommand3.CommandText = "select DoorId,ControllerId from AccessGroupDoors where AccessGroupId= " & objAccessGroup.AccessGroupId & " and RecordStatus=1 "
            objdatatable = New DataTable
            MyTableFill(objCommand3, objdatatable)
            Dim objselecteddoor As New ArrayList
            Dim arrList As New ArrayList
            Dim objdoor As New Door
            ' Each row becomes a new Door holding DoorId and ControllerId. With zero rows the loop
            ' does not run and the list stays empty, not Nothing.
            For intCount = 0 To objdatatable.Rows.Count - 1
                objdoor = New Door
                objdoor.DoorId = objdatatable.Rows(intCount).Item("DoorId")
                objdoor.ControllerId = objdatatable.Rows(intCount).Item("ControllerId")
                objselecteddoor.Add(objdoor)
                objdoor = Nothing
            Next
            ' The new list replaces the caller's list entirely, discarding any doors already set
            ' on the object.
            objAccessGroup.AllowedDoorList = objselecteddoor
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    Public Shared Sub DeleteAccessGroup(ByRef AccessGroupId As Integer, ByRef objError As ErrorObj)
        Try
            ' The delete proceeds only when objError arrives with an empty Message, so a caller
            ' can pass in an earlier message, such as one from IsEmployeeExist, to stop it.
            If objError.Message <> "" Then Exit Sub
            setupDB()

            Dim objCommand1 As OleDbCommand
            ' The group is marked deleted and its name is prefixed. For example, Lobby becomes
            ' del_Lobby.
            objCommand1 = New OleDbCommand("Update AccessGroups set RecordStatus=0, AccessGroupName= 'del_'+ AccessGroupName   where AccessGroupId= " & AccessGroupId & "")
            MyExecuteNonQuery(objCommand1)

            Dim objCommand3 As OleDbCommand
            ' The group's door rows are soft-deleted too, so queries that read live
            ' AccessGroupDoors rows no longer return them.
            objCommand3 = New OleDbCommand("Update AccessGroupDoors set RecordStatus=0   where AccessGroupId= " & AccessGroupId & "")
            MyExecuteNonQuery(objCommand3)

            Dim objCommand4 As OleDbCommand
            ' Member rows are soft-deleted last. Each statement runs separately, so an exception
            ' here leaves the earlier updates applied.
            objCommand4 = New OleDbCommand("Update AccessGroupMembers set RecordStatus=0   where AccessGroupId= " & AccessGroupId & "")
            MyExecuteNonQuery(objCommand4)

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' Returns a user message when the group still has live members, the exception text on failure,
    ''' and an empty string otherwise, so callers treat empty as "no members". A Return inside Try
    ''' still runs Finally, so UnloadDB runs on every path.
    ''' </summary>
    Public Shared Function IsEmployeeExist(ByVal objAccessGroup As AccessGroup) As String
        Try
            setupDB()
            Dim objSelectCommand3 As OleDbCommand
            Dim objdatatable As DataTable
            objSelectCommand3 = New OleDbCommand("SELECT  AccessGroupMembers.EmployeeId FROM AccessGroupMembers INNER JOIN AccessGroups ON AccessGroupMembers.AccessGroupId = AccessGroups.AccessGroupId WHERE AccessGroupMembers.RecordStatus=1 AND AccessGroups.RecordStatus=1 and AccessGroups.AccessGroupId=" & objAccessGroup.AccessGroupId)
            objdatatable = New DataTable
            MyTableFill(objSelectCommand3, objdatatable)
            If objdatatable.Rows.Count > 0 Then
                Return "Employee exists for this Access Group.After delete employee you can update Access Group."
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            UnloadDB()
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Checks run in order and the first failure is returned. For example, a blank name with no
    ''' doors reports only the name. Length is measured on the untrimmed name: 50 characters pass
    ''' and 51 fail.
    ''' </summary>
    Public Shared Function ValidateAccessGroup(ByVal objAccessGroup As AccessGroup) As String
        If Trim(objAccessGroup.AccessGroupName) = "" Then
            Return "Please enter Access Group Name."
        End If
        If Len(objAccessGroup.AccessGroupName) > 50 Then
            Return "Please enter Access Group Name with less than 50 characters."
        End If
        If objAccessGroup.AllowedDoorList.Count = 0 Then
            Return "Please Select any door."
        End If
        If objAccessGroup.TimeZoneId = 0 Then
            Return "Please Select TimeZone."
        End If

        ' Only this last check touches the database. It looks for another live group with the same
        ' name while excluding this group's own id, so renamed or new groups cannot clash with a
        ' live one. Deleted groups never match.
        Try
            setupDB()
            Dim objSelectCommand3 As OleDbCommand
            Dim objdatatable As DataTable
            objSelectCommand3 = New OleDbCommand("Select AccessGroupId From AccessGroups where AccessGroupName=? and AccessGroupId<>" & objAccessGroup.AccessGroupId & " and  RecordStatus = 1")
            objSelectCommand3.Parameters.AddWithValue("@AccessGroupName", objAccessGroup.AccessGroupName)
            objdatatable = New DataTable
            MyTableFill(objSelectCommand3, objdatatable)
            If objdatatable.Rows.Count > 0 Then
                Return "Access Group already exists."
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            UnloadDB()
        End Try
        Return ""
    End Function
#End Region
#Region "Access Group Members"

    'Purpose: To Get the Employee Information
    'Outputs: Employee information object
    'Date Created : 22-06-2008
    Public Shared Sub GetAccessEmployees(ByRef objdataview As DataView, ByVal ObjCompanyIdList As String, ByVal FilterExperession As String, ByRef objError As ErrorObj, ByVal AscDesc As String)
        ' ObjCompanyIdList is placed inside IN(...), so it must be a comma-separated id list; an
        ' empty list makes the SQL fail and the error lands in objError. FilterExperession follows
        ' "and", so it must be a whole condition. AscDesc is appended right after StringCode and
        ' after NumericCode, so it must start with a space: " DESC" yields "order by StringCode
        ' DESC ,NumericCode  DESC".
        Try
            setupDB()
            Dim objDbCommand As New OleDbCommand
            objDbCommand.CommandText = "SELECT Employees.EmployeeId,Employees.EmployeeRFIDNumber,  Employees.EmployeeCodeInDevice, Employees.EmployeeName, Employees.EmployeeCode, Employees.StringCode, Employees.NumericCode,Employees.DOJ,Employees.DOR, Employees.Designation, Employees.CompanyId, Employees.DepartmentId, Employees.CategoryId, Departments.DepartmentSName, Categories.CategorySName, Companies.CompanySName, Employees.RecordStatus FROM ((Employees INNER JOIN Departments ON Employees.DepartmentId = Departments.DepartmentId) INNER JOIN Companies ON Employees.CompanyId = Companies.CompanyId) INNER JOIN Categories ON Employees.CategoryId = Categories.CategoryId  where Employees.RecordStatus=1 and Employees.CompanyId In(" & ObjCompanyIdList & ")  and " & FilterExperession & " order by StringCode" & AscDesc & " ,NumericCode " & AscDesc

            Dim objDataSet As New DataSet
            MyFill(objDbCommand, objDataSet)
            objdataview = objDataSet.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    'Purpose: To Add the Access Group Members
    'Inputs: Access Group Object
    'Outputs: Saves the Info in Database
    'Date Created:23-04-2009
    Public Shared Sub AddAccessGroupMembers(ByRef objAccessGroup As AccessGroup, ByRef objError As ErrorObj)

        Try
            setupDB()

            ' An employee is inserted only if no live membership row exists for this group.
            ' Calling twice with the same list therefore adds nothing the second time. A
            ' soft-deleted membership is not revived; a new row is inserted instead.
            For cnt = 0 To objAccessGroup.EmplyeeIdList.Count - 1
                Dim objSelectCommand3 As OleDbCommand
                Dim objdatatable As DataTable
                objSelectCommand3 = New OleDbCommand("Select EmployeeId From AccessGroupMembers where AccessGroupId=" & objAccessGroup.AccessGroupId & " and  EmployeeId=" & CType(objAccessGroup.EmplyeeIdList.Item(cnt), Employee).EmployeeId & " and  RecordStatus = 1")
                objdatatable = New DataTable
                MyTableFill(objSelectCommand3, objdatatable)
                ' The lookup runs per employee before its insert, so repeats within EmplyeeIdList
                ' are also skipped once the first copy is saved.
                If objdatatable.Rows.Count <= 0 Then
                    Dim objCommand1 As OleDbCommand
                    objCommand1 = New OleDbCommand("Insert into AccessGroupMembers(AccessGroupId,EmployeeId,RecordStatus) values('" & objAccessGroup.AccessGroupId & "','" & CType(objAccessGroup.EmplyeeIdList.Item(cnt), Employee).EmployeeId & "',1)")
                    MyExecuteNonQuery(objCommand1)
                End If
            Next
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' Appends one AccessGroup per distinct live controller that has a live door row in the group,
    ''' with only ControllerId set. The caller's list is added to without being cleared, so it must
    ''' already exist, and repeated calls accumulate entries.
    ''' </summary>
    Public Shared Sub GetAccessGroupControllerlistInArraylist(ByRef ControllerList As ArrayList, ByVal AccessGroupId As Integer, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objCommand As New OleDbCommand
            objCommand.CommandText = "SELECT distinct(AccessGroupDoors.ControllerId) FROM (AccessGroups INNER JOIN AccessGroupDoors ON AccessGroups.AccessGroupId = AccessGroupDoors.AccessGroupId) INNER JOIN Controllers ON AccessGroupDoors.ControllerId = Controllers.ControllerId where Controllers.RecordStatus=1 and AccessGroups.RecordStatus=1 and AccessGroupDoors.RecordStatus=1 and  AccessGroupDoors.AccessGroupId= " & AccessGroupId & ""

            Dim objdatatable As New DataTable
            MyTableFill(objCommand, objdatatable)

            Dim arrList As New ArrayList
            Dim objlabel As New AccessGroup
            For cnt = 0 To objdatatable.Rows.Count - 1
                objlabel = New AccessGroup
                objlabel.ControllerId = objdatatable.Rows(cnt).Item("ControllerId")
                ControllerList.Add(objlabel)
                objlabel = Nothing
            Next
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' Returns one row per live door assignment of the group, with the door number and the
    ''' controller's DoorCount. AccessGroupDoors.DoorId is joined to
    ''' ControllerDoors.ControllerDoorId, so the DoorId stored in the group holds that key.
    ''' </summary>
    Public Shared Sub GetAccessGroupControllerlistInDataview(ByRef objdataView As DataView, ByRef ControllerList As ArrayList, ByVal AccessGroupId As Integer, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim objDbCommand As New OleDbCommand
            objDbCommand.CommandText = "SELECT ControllerDoors.DoorNumber, AccessGroups.AccessGroupId, AccessGroupDoors.ControllerId, AccessGroupDoors.DoorId ,Controllers.DoorCount FROM (ControllerDoors INNER JOIN (AccessGroupDoors INNER JOIN AccessGroups ON AccessGroupDoors.AccessGroupId = AccessGroups.AccessGroupId) ON ControllerDoors.ControllerDoorId = AccessGroupDoors.DoorId) INNER JOIN Controllers ON ControllerDoors.ControllerId = Controllers.ControllerId where AccessGroups.Recordstatus=1 and AccessGroupDoors.recordstatus=1 and ControllerDoors.recordstatus=1 and Controllers.Recordstatus=1 and  AccessGroupDoors.AccessGroupId= " & AccessGroupId & ""

            Dim objDataSet As New DataSet
            MyFill(objDbCommand, objDataSet)
            objdataView = objDataSet.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    'Purpose: To Delete the Access Group Member
    'Inputs: Access Group Id, Employee Id
    'Outputs: Marks the member as deleted
    'Date Created : 23-04-2009
    Public Shared Sub DeleteAccessGroupMembers(ByRef AccessGroupId As Integer, ByVal EmployeeId As Integer, ByRef objError As ErrorObj)
        Try
            ' Uses the same gate as DeleteAccessGroup: any message already in objError skips the
            ' update. Only this employee's membership in this group is marked deleted, and adding
            ' the employee again later inserts a fresh row.
            If objError.Message <> "" Then Exit Sub
            setupDB()

            Dim objCommand3 As OleDbCommand
            objCommand3 = New OleDbCommand("Update AccessGroupMembers set RecordStatus=0   where EmployeeId =" & EmployeeId & " and AccessGroupId= " & AccessGroupId & "")
            MyExecuteNonQuery(objCommand3)

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
#End Region
End Class
End Namespace
