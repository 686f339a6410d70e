Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data.Common
Imports System.Data.OleDb
Namespace Manage
    ''' <summary>
    ''' Stores company-and-department shift assignments, each covering a date range, in the
    ''' CompanyDepartmentShifts table. Add and Update first run ValidateCompanyDepartmentShift, and
    ''' that call trims or splits any overlapping rows for the same company and department before
    ''' the new range is written. Every method catches exceptions and passes the message back
    ''' through objError instead of throwing.
    ''' </summary>
    Public Class CompanyDepartmentShiftManagement
        Inherits DatabaseConnection
        ''' <summary>
        ''' The validation call opens and closes its own connection before setupDB runs here, so the
        ''' two connections never nest. On success objError.Message stays as the empty string
        ''' returned by validation.
        ''' </summary>
        Public Shared Sub AddCompanyDepartmentShift(ByRef objCompanyDepartmentShift As CompanyDepartmentShift, ByRef objError As ErrorObj)
            objError.Message = ValidateCompanyDepartmentShift(objCompanyDepartmentShift)
            If objError.Message <> "" Then
                Exit Sub
            End If
            Dim cmdInsert As OleDbCommand
            Dim cmdSelect As OleDbCommand
            Dim CompanyDepartmentShiftId As DataTable
            Try
                setupDB()
                cmdInsert = New OleDbCommand("Insert into CompanyDepartmentShifts(CompanyId,DepartmentId,FromDate,ToDate,ShiftId,ShiftType,LastModifiedDate) values('" & objCompanyDepartmentShift.CompanyId & "','" & objCompanyDepartmentShift.DepartmentId & "','" & objCompanyDepartmentShift.FromDate.ToString("yyyy-MM-dd") & "','" & objCompanyDepartmentShift.ToDate.ToString("yyyy-MM-dd") & "','" & objCompanyDepartmentShift.ShiftId & "','" & Replace(objCompanyDepartmentShift.ShiftType, "'", "''") & "','" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "')")
                MyExecuteNonQuery(cmdInsert)
                ' The new key is read back as the table's largest CompanyDepartmentShiftId right
                ' after the insert, on the same setup, and copied into the ByRef object so the
                ' caller can see it.
                cmdSelect = New OleDbCommand("Select max(CompanyDepartmentShiftId) as CompanyDepartmentShiftId From CompanyDepartmentShifts")
                CompanyDepartmentShiftId = New DataTable
                MyTableFill(cmdSelect, CompanyDepartmentShiftId)
                If CompanyDepartmentShiftId.Rows.Count > 0 Then
                    objCompanyDepartmentShift.CompanyDepartmentShiftId = CompanyDepartmentShiftId.Rows(0)("CompanyDepartmentShiftId")
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' The row is matched on CompanyDepartmentShiftId. Validation excludes that same id, so the
        ''' row's own old range is never trimmed against its new one.
        ''' </summary>
        Public Shared Sub UpdateCompanyDepartmentShift(ByRef objCompanyDepartmentShift As CompanyDepartmentShift, ByRef objError As ErrorObj)
            objError.Message = ValidateCompanyDepartmentShift(objCompanyDepartmentShift)
            If objError.Message <> "" Then
                Exit Sub
            End If
            Dim cmd As OleDbCommand
            Try
                setupDB()
                cmd = New OleDbCommand("Update CompanyDepartmentShifts set CompanyId='" & objCompanyDepartmentShift.CompanyId & "',DepartmentId='" & objCompanyDepartmentShift.DepartmentId & "',FromDate='" & objCompanyDepartmentShift.FromDate.ToString("yyyy-MM-dd") & "',ToDate='" & objCompanyDepartmentShift.ToDate.ToString("yyyy-MM-dd") & "',ShiftId='" & objCompanyDepartmentShift.ShiftId & "',ShiftType='" & Replace(objCompanyDepartmentShift.ShiftType, "'", "''") & "',LastModifiedDate='" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "' where CompanyDepartmentShiftId=  " & objCompanyDepartmentShift.CompanyDepartmentShiftId & "")
                MyExecuteNonQuery(cmd)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' Each id gets its own DELETE command. An empty list runs nothing, and objError is changed
        ''' only when an exception occurs.
        ''' </summary>
        Public Shared Sub DeleteCompanyDepartmentShift(ByRef arrCompanyDepartmentShiftId As ArrayList, ByRef objError As ErrorObj)
            Dim cmdDelete As OleDbCommand
            Try
                setupDB()
                Dim i As Integer
                For i = 0 To arrCompanyDepartmentShiftId.Count - 1
                    cmdDelete = New OleDbCommand("Delete  From CompanyDepartmentShifts where CompanyDepartmentShiftId= " & arrCompanyDepartmentShiftId(i) & "")
                    MyExecuteNonQuery(cmdDelete)
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' ObjCompanyIdList is pasted directly inside IN(...), so the caller must pass it already
        ''' in SQL list form, such as 1,2,3. The result comes from the shared
        ''' vw_CompanyDepartmentShifts query, wrapped as a subquery with the alias a.
        ''' </summary>
        Public Shared Sub GetCompanyDepartmentShiftList(ByRef ObjDataview As DataView, ByVal ObjCompanyIdList As String, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim cmdSelect As New OleDbCommand
                cmdSelect.CommandText = "select * from  ( " & DatabaseConnection.vw_CompanyDepartmentShifts & " )  a " & _
                " where CompanyId In(" & ObjCompanyIdList & ") order by FromDate,ToDate "
                Dim ds As New DataSet
                MyFill(cmdSelect, ds)
                ' The DataView wraps the first table of the filled DataSet, sorted ascending by
                ' FromDate and then ToDate.
                ObjDataview = ds.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' The row is looked up by CompanyDepartmentShiftId, which the caller sets beforehand. If
        ''' no row matches, the object is returned unchanged and no error is reported.
        ''' </summary>
        Public Shared Sub GetCompanyDepartmentShiftDetailsById(ByRef objCompanyDepartmentShift As CompanyDepartmentShift, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim cmdSelect As New OleDbCommand
                cmdSelect.CommandText = "select * from CompanyDepartmentShifts" & _
                                        " where CompanyDepartmentShiftId= " & objCompanyDepartmentShift.CompanyDepartmentShiftId & " "
                Dim dt As New DataTable
                MyTableFill(cmdSelect, dt)
                If dt.Rows.Count > 0 Then
                    ' Each column is first turned into a string and then converted to Integer or
                    ' Date. A conversion failure ends up in objError.Message through the Catch
                    ' block.
                    objCompanyDepartmentShift.DepartmentId = CInt(CStr(dt.Rows(0).Item("DepartmentId")))
                    objCompanyDepartmentShift.CompanyId = CInt(CStr(dt.Rows(0).Item("CompanyId")))
                    objCompanyDepartmentShift.FromDate = CDate(CStr(dt.Rows(0).Item("FromDate")))
                    objCompanyDepartmentShift.ToDate = CDate(CStr(dt.Rows(0).Item("ToDate")))
                    objCompanyDepartmentShift.ShiftId = CInt(CStr(dt.Rows(0).Item("ShiftId")))
                    objCompanyDepartmentShift.ShiftType = CStr(dt.Rows(0).Item("ShiftType"))
                    objCompanyDepartmentShift.ModifiedDate = CDate(CStr(dt.Rows(0).Item("LastModifiedDate")))
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' FilterExperession is raw SQL appended with AND after the company filter. Results are
        ''' returned newest first, the reverse of the order used by GetCompanyDepartmentShiftList.
        ''' </summary>
        Public Shared Sub GetDepartmentDetailsWithFilterExperession(ByRef objdataview As DataView, ByVal ObjCompanyIdList As String, ByVal FilterExperession As String, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim cmdSelect As New OleDbCommand
                cmdSelect.CommandText = "select * from  ( " & DatabaseConnection.vw_CompanyDepartmentShifts & " )  a " & _
                " where CompanyId In(" & ObjCompanyIdList & ") and " & FilterExperession & " order by FromDate Desc,ToDate Desc"
                Dim ds As New DataSet
                MyFill(cmdSelect, ds)
                objdataview = ds.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub
        ''' <summary>
        ''' A range where ToDate equals FromDate passes, because only a strictly earlier ToDate is
        ''' rejected. Any non-empty string returned here makes Add and Update stop without writing
        ''' the row.
        ''' </summary>
        Public Shared Function ValidateCompanyDepartmentShift(ByVal objCompanyDepartmentShift As CompanyDepartmentShift) As String
            If objCompanyDepartmentShift.ToDate < objCompanyDepartmentShift.FromDate Then
                Return "ToDate Should be greater than FromDate."
            End If
            Return CheckCompanyDepartmentShift(objCompanyDepartmentShift)
        End Function
        ''' <summary>
        ''' Does not only check: it rewrites existing rows for the same company and department so
        ''' that none of them overlaps the incoming range, then returns "" on success or the
        ''' exception message on failure. The four passes below each run a fresh query, so their
        ''' order decides which pass handles a given row.
        ''' </summary>
        Public Shared Function CheckCompanyDepartmentShift(ByVal objCompanyDepartmentShift As CompanyDepartmentShift) As String
            Try
                setupDB()
                Dim intI As Integer = 0

                ' Pass 1 deletes rows that lie entirely inside the new range. Example: if the new
                ' range is day 10 to day 20, an existing row covering days 12 to 18 is removed.
                ' The # marks delimit date literals in these filter queries.
                Dim cmdselect As New OleDbCommand("Select CompanyDepartmentShiftId From CompanyDepartmentShifts Where FromDate  >= #" & objCompanyDepartmentShift.FromDate.ToString("yyyy-MM-dd") & "# and ToDate  <=#" & objCompanyDepartmentShift.ToDate.ToString("yyyy-MM-dd") & "# and DepartmentId=" & objCompanyDepartmentShift.DepartmentId & " and CompanyId=" & objCompanyDepartmentShift.CompanyId & " and CompanyDepartmentShiftId<>" & objCompanyDepartmentShift.CompanyDepartmentShiftId & "")
                Dim dt As New DataTable
                Dim i As Integer
                MyTableFill(cmdselect, dt)
                For i = 0 To dt.Rows.Count - 1
                    Dim cmddot As New OleDbCommand("Delete From CompanyDepartmentShifts Where CompanyDepartmentShiftId=" & CInt(dt.Rows(i).Item("CompanyDepartmentShiftId")))
                    MyExecuteNonQuery(cmddot)
                Next

                ' Pass 2 handles rows that start on or before the new FromDate and end inside the
                ' new range, cutting their ToDate back to the day before the new FromDate.
                ' Example: a row covering days 5 to 15, or 5 to 20, becomes days 5 to 9.
                cmdselect = New OleDbCommand("Select CompanyDepartmentShiftId From CompanyDepartmentShifts Where ToDate  >= #" & objCompanyDepartmentShift.FromDate.ToString("yyyy-MM-dd") & "# and FromDate  <=#" & objCompanyDepartmentShift.FromDate.ToString("yyyy-MM-dd") & "# and ToDate  <= #" & objCompanyDepartmentShift.ToDate.ToString("yyyy-MM-dd") & "# and DepartmentId=" & objCompanyDepartmentShift.DepartmentId & " and CompanyId=" & objCompanyDepartmentShift.CompanyId & " and CompanyDepartmentShiftId<>" & objCompanyDepartmentShift.CompanyDepartmentShiftId & "")
                dt = New DataTable
                MyTableFill(cmdselect, dt)
                For i = 0 To dt.Rows.Count - 1
                    Dim cmddot As New OleDbCommand("Update CompanyDepartmentShifts set ToDate= '" & DateAdd(DateInterval.Day, -1, objCompanyDepartmentShift.FromDate).ToString("yyyy-MM-dd") & "' Where CompanyDepartmentShiftId=" & CInt(dt.Rows(i).Item("CompanyDepartmentShiftId")))
                    MyExecuteNonQuery(cmddot)
                Next

                ' Pass 3 handles rows that start inside the new range and move their FromDate to
                ' the day after the new ToDate. Example: a row covering days 15 to 25, or 10 to
                ' 25, becomes days 21 to 25. Rows that also ended inside the range were already
                ' deleted in pass 1.
                cmdselect = New OleDbCommand("Select CompanyDepartmentShiftId From CompanyDepartmentShifts Where FromDate  >= #" & objCompanyDepartmentShift.FromDate.ToString("yyyy-MM-dd") & "# and FromDate  <=#" & objCompanyDepartmentShift.ToDate.ToString("yyyy-MM-dd") & "#  and DepartmentId=" & objCompanyDepartmentShift.DepartmentId & " and CompanyId=" & objCompanyDepartmentShift.CompanyId & " and CompanyDepartmentShiftId<>" & objCompanyDepartmentShift.CompanyDepartmentShiftId & "")
                dt = New DataTable
                MyTableFill(cmdselect, dt)
                For i = 0 To dt.Rows.Count - 1
                    Dim cmddot As New OleDbCommand("Update CompanyDepartmentShifts set FromDate= '" & DateAdd(DateInterval.Day, 1, objCompanyDepartmentShift.ToDate).ToString("yyyy-MM-dd") & "' Where CompanyDepartmentShiftId=" & CInt(dt.Rows(i).Item("CompanyDepartmentShiftId")))
                    MyExecuteNonQuery(cmddot)
                Next

                ' Pass 4 handles rows that still span the whole new range and splits them in two.
                ' Rows that pass 3 already moved start after the new FromDate, so they no longer
                ' match here.
                cmdselect = New OleDbCommand("Select CompanyDepartmentShiftId,ToDate,ShiftId,ShiftType From CompanyDepartmentShifts Where FromDate  <= #" & objCompanyDepartmentShift.FromDate.ToString("yyyy-MM-dd") & "# and ToDate  >=#" & objCompanyDepartmentShift.ToDate.ToString("yyyy-MM-dd") & "#  and DepartmentId=" & objCompanyDepartmentShift.DepartmentId & " and CompanyId=" & objCompanyDepartmentShift.CompanyId & " and CompanyDepartmentShiftId<>" & objCompanyDepartmentShift.CompanyDepartmentShiftId & "")
                dt = New DataTable
                MyTableFill(cmdselect, dt)
                For i = 0 To dt.Rows.Count - 1
                    Dim ToDate As String
                    ' The original end date is captured before the update below shortens the row,
                    ' so the inserted tail keeps it.
                    ToDate = CDate(dt.Rows(i).Item("ToDate")).ToString("yyyy-MM-dd")
                    ' Example: an existing row covering days 5 to 25 gains a new row covering days
                    ' 21 to 25, with the same ShiftId and ShiftType. Unlike Add, this insert
                    ' stamps LastModifiedDate with the date only.
                    Dim cmdInsert As New OleDbCommand("Insert into CompanyDepartmentShifts(CompanyId,DepartmentId,FromDate,ToDate,ShiftId,ShiftType,LastModifiedDate) values('" & objCompanyDepartmentShift.CompanyId & "','" & objCompanyDepartmentShift.DepartmentId & "','" & DateAdd(DateInterval.Day, 1, objCompanyDepartmentShift.ToDate).ToString("yyyy-MM-dd") & "','" & ToDate & "','" & dt.Rows(i).Item("ShiftId") & "','" & Replace(dt.Rows(i).Item("ShiftType").ToString(), "'", "''") & "','" & Now.ToString("yyyy-MM-dd") & "')")
                    MyExecuteNonQuery(cmdInsert)
                    ' The original row is then cut to end the day before the new range, which
                    ' leaves days 5 to 9. Together with the inserted tail, that frees days 10 to
                    ' 20 for the incoming row.
                    Dim cmddot As New OleDbCommand("Update CompanyDepartmentShifts set ToDate= '" & DateAdd(DateInterval.Day, -1, objCompanyDepartmentShift.FromDate).ToString("yyyy-MM-dd") & "' Where CompanyDepartmentShiftId=" & CInt(dt.Rows(i).Item("CompanyDepartmentShiftId")))
                    MyExecuteNonQuery(cmddot)
                Next
            Catch ex As Exception
                Return ex.Message
            Finally
                UnloadDB(False)
            End Try
            Return ""
        End Function
    End Class
End Namespace
