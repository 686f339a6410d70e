' Shared data-access routines for multi groups and their employee members, run as OLE DB commands
' through the inherited setupDB, MyFill, MyTableFill, MyExecuteNonQuery and UnloadDB helpers. Each
' routine opens the connection with setupDB, runs its commands and closes it with UnloadDB(False)
' in a Finally block. Errors are caught and reported through objError.Message or a returned
' string, and an empty message means success. Rows are never physically deleted: RecordStatus is
' set to 0, and the reads here filter on RecordStatus = 1 except the MAX id lookup after an
' insert. Add and update run ValidateMultiGroup first, and delete runs IsMultiGroupExist first;
' each of these opens and closes its own connection before the main one is opened.
Imports eTimeTrackLiteLibrary.Data.Master
Imports System.Data.OleDb
Namespace Manage

    ''' <summary>
    ''' All members are Shared and the class keeps no fields of its own, so callers use it without
    ''' creating an instance.
    ''' </summary>
    Public Class MultiGroupManagement
        Inherits DatabaseConnection

        ''' <summary>
        ''' Returns the active groups sorted by name as the default view of the first result table;
        ''' on failure objdataView is left as the caller passed it and only the error message is
        ''' set.
        ''' </summary>
        Public Shared Sub GetMultiGroups(ByRef objdataView As DataView, ByRef objError As Data.Common.ErrorObj)
            Try
                setupDB()

                Dim objDataSet As DataSet
                Dim objOleDbCommand As New OleDbCommand

                objOleDbCommand.CommandText = "select * from MultiGroups  where  RecordStatus=1 order by MultiGroupName"

                objDataSet = New DataSet
                MyFill(objOleDbCommand, objDataSet)
                objdataView = objDataSet.Tables(0).DefaultView

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Validation runs before any connection is opened, so an invalid or duplicate name returns
        ''' at once with the message in objError. On success the new id is written back into
        ''' objMultiGroup through ByRef, ready for calls such as AddMultiGroupMembers.
        ''' </summary>
        Public Shared Sub AddMultiGroup(ByRef objMultiGroup As eTimeTrackLiteLibrary.Data.Master.MultiGroup, ByRef objError As Data.Common.ErrorObj)
            objError.Message = ValidateMultiGroup(objMultiGroup)
            If objError.Message <> "" Then Exit Sub
            Try
                Dim objDataTable As DataTable
                Dim objOleDbCommand As OleDbCommand
                setupDB()

                ' OLE DB binds the ? placeholders by position, not by name, so the AddWithValue
                ' calls must stay in the same order as the columns.
                objOleDbCommand = New OleDbCommand("Insert into MultiGroups(MultiGroupName,Description,RecordStatus) values(?,?,1)")
                objOleDbCommand.Parameters.AddWithValue("@MultiGroupName", Trim(objMultiGroup.MultiGroupName))
                ' A Nothing description is stored as an empty string, not as a database null.
                objOleDbCommand.Parameters.AddWithValue("@Description", If(objMultiGroup.Description, ""))

                MyExecuteNonQuery(objOleDbCommand)

                ' The new id is taken as the largest MultiGroupId in the table after the insert,
                ' without a RecordStatus filter.
                objOleDbCommand = New OleDbCommand("Select max(MultiGroupId) as MultiGroupId From MultiGroups")
                objDataTable = New DataTable
                MyTableFill(objOleDbCommand, objDataTable)
                If objDataTable.Rows.Count > 0 Then
                    objMultiGroup.MultiGroupId = CInt(objDataTable.Rows(0).Item("MultiGroupId"))
                End If

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Only name and description change; the target row is chosen by the id already on
        ''' objMultiGroup. The duplicate check in ValidateMultiGroup excludes this id, so saving a
        ''' group under its current name passes.
        ''' </summary>
        Public Shared Sub UpdateMultiGroup(ByRef objMultiGroup As eTimeTrackLiteLibrary.Data.Master.MultiGroup, ByRef objError As Data.Common.ErrorObj)
            objError.Message = ValidateMultiGroup(objMultiGroup)
            If objError.Message <> "" Then Exit Sub
            Try
                Dim objOleDbCommand As OleDbCommand
                setupDB()
                objOleDbCommand = New OleDbCommand("Update MultiGroups set MultiGroupName=?,Description=? where MultiGroupId=  " & objMultiGroup.MultiGroupId & "")
                objOleDbCommand.Parameters.AddWithValue("@MultiGroupName", Trim(objMultiGroup.MultiGroupName))
                objOleDbCommand.Parameters.AddWithValue("@Description", If(objMultiGroup.Description, ""))
                MyExecuteNonQuery(objOleDbCommand)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns an empty string when no active multi card combination uses this group in any of
        ''' its five slots, for example id 7 placed in Group3 of an active combination yields the
        ''' "exists" message. A database error also returns a non-empty string, so callers treat it
        ''' as a reason to stop.
        ''' </summary>
        Public Shared Function IsMultiGroupExist(ByVal MultiGroupId As Integer) As String
            Try
                Dim objDataTable As DataTable
                Dim objOleDbCommand As OleDbCommand
                setupDB()
                objOleDbCommand = New OleDbCommand("Select MultiCardCombinationId From MultiCardCombinations where (Group1=" & MultiGroupId & " or  Group2=" & MultiGroupId & " or Group3=" & MultiGroupId & " or Group4=" & MultiGroupId & " or Group5=" & MultiGroupId & ") and  MultiCardCombinations.RecordStatus = 1")
                objDataTable = New DataTable
                MyTableFill(objOleDbCommand, objDataTable)

                If objDataTable.Rows.Count > 0 Then
                    Return "MultiGroup  exists in Multi Card Combinations."
                End If
            Catch ex As Exception
                Return ex.Message
            Finally
                UnloadDB(False)
            End Try
            ' Reached only when the query succeeded and found no rows.
            Return ""
        End Function

        ''' <summary>
        ''' A group still used by an active combination is not deleted and objError carries the
        ''' reason. Otherwise the group row is deactivated and renamed with a "del_" prefix (for
        ''' example "Night" becomes "del_Night"), then every membership row of the group is
        ''' deactivated.
        ''' </summary>
        Public Shared Sub DeleteMultiGroup(ByRef MultiGroupId As Integer, ByRef objError As Data.Common.ErrorObj)
            Try

                ' This check runs before setupDB because IsMultiGroupExist opens and closes its
                ' own connection.
                objError.Message = IsMultiGroupExist(MultiGroupId)
                If objError.Message <> "" Then Exit Sub

                setupDB()
                Dim objOleDbCommand As OleDbCommand
                objOleDbCommand = New OleDbCommand("Update MultiGroups set RecordStatus=0, MultiGroupName= 'del_'+ MultiGroupName   where MultiGroupId= " & MultiGroupId & "")

                MyExecuteNonQuery(objOleDbCommand)

                objOleDbCommand = New OleDbCommand("Update MultiGroupMembers set RecordStatus=0   where MultiGroupId= " & MultiGroupId & "")

                MyExecuteNonQuery(objOleDbCommand)

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub


        ''' <summary>
        ''' Fills name and description only when an active row with this id exists; for an unknown
        ''' or deleted id the object stays unchanged and no error is set.
        ''' </summary>
        Public Shared Sub GetMultiGroupDetailsById(ByRef objMultiGroup As eTimeTrackLiteLibrary.Data.Master.MultiGroup, ByRef objError As Data.Common.ErrorObj)
            Try
                setupDB()

                Dim objOleDbCommand As New OleDbCommand
                objOleDbCommand.CommandText = "select * from MultiGroups where MultiGroupId= " & objMultiGroup.MultiGroupId & " and RecordStatus=1 "

                Dim objDataTable As DataTable
                objDataTable = New DataTable
                MyTableFill(objOleDbCommand, objDataTable)
                If objDataTable.Rows.Count > 0 Then
                    objMultiGroup.MultiGroupName = CStr(objDataTable.Rows(0).Item("MultiGroupName"))
                    objMultiGroup.Description = CStr(objDataTable.Rows(0).Item("Description"))
                End If

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Returns the first failing rule's message, or an empty string when all pass. The name
        ''' must be non-blank after trimming, and its length is measured untrimmed: 50 characters
        ''' pass, 51 fail. The description may be up to 250 characters, and Nothing counts as length
        ''' 0.
        ''' </summary>
        Public Shared Function ValidateMultiGroup(ByVal objMultiGroup As Data.Master.MultiGroup) As String
            If Trim(objMultiGroup.MultiGroupName) = "" Then
                Return "Please enter MultiGroup Name."
            End If
            If Len(objMultiGroup.MultiGroupName) > 50 Then
                Return "Please enter MultiGroup Name with less than 50 characters."
            End If

            If Len(objMultiGroup.Description) > 250 Then
                Return "Please enter MultiGroup Description with less than 250 characters."
            End If
            Try
                Dim objDataTable As DataTable
                Dim objOleDbCommand As OleDbCommand
                setupDB()
                ' Looks for another active group with the same trimmed name; excluding the
                ' object's own id lets an update keep its name, while a new group is compared
                ' against all active groups.
                objOleDbCommand = New OleDbCommand("Select MultiGroupId From MultiGroups where MultiGroupName=? " & " and MultiGroupId <>" & objMultiGroup.MultiGroupId & " and  RecordStatus = 1")
                objOleDbCommand.Parameters.AddWithValue("@MultiGroupName", Trim(objMultiGroup.MultiGroupName))
                objDataTable = New DataTable
                MyTableFill(objOleDbCommand, objDataTable)

                If objDataTable.Rows.Count > 0 Then
                    Return "Multi Group already exists."
                End If
            Catch ex As Exception
                Return ex.Message
            Finally
                UnloadDB(False)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Processes each entry of EmplyeeIdList, which must hold Employee objects. An employee is
        ''' inserted only if it is not an active member of another group and not already active in
        ''' this one, so each employee belongs to at most one active group. Message keeps only the
        ''' last skip reason and is not cleared when nothing is skipped. An exception ends the loop,
        ''' and inserts already made stay in place.
        ''' </summary>
        Public Shared Sub AddMultiGroupMembers(ByRef objMultiGroup As eTimeTrackLiteLibrary.Data.Master.MultiGroup, ByRef Message As String, ByRef objError As Data.Common.ErrorObj)
            Try
                setupDB()

                For i As Integer = 0 To objMultiGroup.EmplyeeIdList.Count - 1
                    Dim objOleDbCommand As OleDbCommand
                    Dim objDataTable As DataTable

                    ' Finds active memberships of this employee in any other group.
                    objOleDbCommand = New OleDbCommand("Select EmployeeId From MultiGroupMembers where MultiGroupId<>" & objMultiGroup.MultiGroupId & " and  EmployeeId=" & CType(objMultiGroup.EmplyeeIdList(i), Data.Master.Employee).EmployeeId & " and  RecordStatus = 1")
                    objDataTable = New DataTable
                    MyTableFill(objOleDbCommand, objDataTable)
                    If objDataTable.Rows.Count <= 0 Then

                        Dim objOleDbCommand1 As OleDbCommand
                        Dim objDataTable1 As DataTable

                        ' Finds an active membership of this employee in this same group, so a
                        ' repeated add does not create a duplicate row.
                        objOleDbCommand1 = New OleDbCommand("Select EmployeeId From MultiGroupMembers where MultiGroupId=" & objMultiGroup.MultiGroupId & " and  EmployeeId=" & CType(objMultiGroup.EmplyeeIdList(i), Data.Master.Employee).EmployeeId & " and  RecordStatus = 1")
                        objDataTable1 = New DataTable
                        MyTableFill(objOleDbCommand1, objDataTable1)
                        If objDataTable1.Rows.Count <= 0 Then


                            Dim objOleDbCommand11 As OleDbCommand
                            objOleDbCommand11 = New OleDbCommand("Insert into MultiGroupMembers(MultiGroupId,EmployeeId,RecordStatus) values('" & objMultiGroup.MultiGroupId & "','" & CType(objMultiGroup.EmplyeeIdList(i), Data.Master.Employee).EmployeeId & "',1)")

                            MyExecuteNonQuery(objOleDbCommand11)

                        Else
                            Message = "Employee exists to this Multi Group "
                        End If


                    Else
                        Message = "Multi Group Already assigned to some employee."
                    End If
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Inner joins drop members whose employee, department, category or company row is missing,
        ''' so the view can hold fewer rows than the active memberships of the group.
        ''' </summary>
        Public Shared Sub GetMultiGroupMembers(ByVal MultiGroupId As Integer, ByRef objdataView As DataView, ByRef objError As Data.Common.ErrorObj)
            Try
                setupDB()

                Dim objDataSet As DataSet
                Dim objOleDbCommand As New OleDbCommand
                objOleDbCommand.CommandText = "SELECT MultiGroupMembers.MultiGroupMemberId, MultiGroupMembers.MultigroupId, MultiGroupMembers.EmployeeId, MultiGroups.MultiGroupName, Employees.EmployeeName, Employees.EmployeeCode, Employees.StringCode, Employees.NumericCode, Employees.EmployeeRFIDNumber, Employees.EmployeeCodeInDevice, Employees.DOJ,Employees.DOR,Employees.DepartmentId, Employees.CompanyId, Employees.CategoryId, Departments.DepartmentSName, Categories.CategorySName, Companies.CompanySName FROM ((Departments INNER JOIN ((MultiGroups INNER JOIN MultiGroupMembers ON MultiGroups.MultiGroupId = MultiGroupMembers.MultigroupId) INNER JOIN Employees ON MultiGroupMembers.EmployeeId = Employees.EmployeeId) ON Departments.DepartmentId = Employees.DepartmentId) INNER JOIN Categories ON Employees.CategoryId = Categories.CategoryId) INNER JOIN Companies ON Employees.CompanyId = Companies.CompanyId where MultiGroupMembers.RecordStatus = 1 And MultiGroups.RecordStatus = 1 And MultiGroupMembers.MultiGroupId = " & MultiGroupId & ""

                objDataSet = New DataSet
                MyFill(objOleDbCommand, objDataSet)
                objdataView = objDataSet.Tables(0).DefaultView

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Deactivates the membership of one employee in one group; when no row matches, nothing
        ''' changes and no error is reported.
        ''' </summary>
        Public Shared Sub DeleteMultiGroupMembers(ByRef MultiGroupId As Integer, ByVal EmployeeId As Integer, ByRef objError As Data.Common.ErrorObj)
            Try

                setupDB()
                Dim objOleDbCommand As OleDbCommand
                objOleDbCommand = New OleDbCommand("Update MultiGroupMembers set RecordStatus=0   where EmployeeId =" & EmployeeId & " and MultigroupId= " & MultiGroupId & "")

                MyExecuteNonQuery(objOleDbCommand)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

    End Class
End Namespace
