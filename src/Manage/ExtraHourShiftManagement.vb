Imports eTimeTrackLiteLibrary.Data
Imports System.Data.OleDb

Namespace Manage
''' <summary>
''' Provides shared add, update, delete, lookup and listing routines for extra-hour shift records
''' over OleDb, using the connection helpers inherited from DatabaseConnection. Each public routine
''' opens the connection with setupDB and closes it with UnloadDB(False) in a Finally block. None of
''' them throw; any failure is written to objError.Message, so callers treat an empty message as
''' success. Add and update first run two validators: a name check and a database check for a
''' duplicate record for the same employee on the same date. ValidateExtraHourShift opens and closes
''' its own connection, which is why it runs before the caller's setupDB. The listing routines read
''' from the vw_MultiShiftDetails query text and keep only rows whose company and on-behalf company
''' both appear in the caller's id list.
''' </summary>
Public Class ExtraHourShiftManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Stops at the first validation message. Otherwise it inserts the row and writes the new id
    ''' back into the ByRef object, so the caller can use it straight away.
    ''' </summary>
    Public Shared Sub AddExtraHourshiftManagement(ByRef objExtraHourshift As eTimeTrackLiteLibrary.Data.Master.ExtraHourshift, ByVal objMasterSettings As eTimeTrackLiteLibrary.Data.Admin.MasterSettings, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        objError.Message = ValidateExtraHourShift(objExtraHourshift)
        If objError.Message <> "" Then
            Exit Sub
        End If
        objError.Message = ""
        objError.Message = ValidateExtraHourShift1(objExtraHourshift)
        If (objError.Message <> "") Then
            Exit Sub
        End If


        Try
            setupDB()

            Dim dt As DataTable
            Dim strExe As String
            Dim cmd As OleDb.OleDbCommand
            ' OleDb binds by position, so the single ? placeholder takes the one parameter added
            ' below, whatever its name. CInt and ToDateTime throw on non-numeric ids or
            ' unparseable dates, and the Catch turns that into objError.Message.
            strExe = "Insert into ExtraHourshift(EmployeeId,MultiShiftdate,OnBehalfEmployeeId,Remarks) values('" & CInt(objExtraHourshift.EmployeeId) & "','" & Convert.ToDateTime(objExtraHourshift.MultiShiftdate).ToString("yyyy-MM-dd") & "','" & CInt(objExtraHourshift.OnBehalfEmployeeId) & "',?)"
            cmd = New OleDb.OleDbCommand(strExe)
            cmd.Parameters.AddWithValue("@Remarks", If(objExtraHourshift.Remarks, ""))
            MyExecuteNonQuery(cmd)

            ' The new id is read back as the highest ExtraHourshiftId in the table after the
            ' insert, not returned by the insert itself.
            cmd = New OleDb.OleDbCommand("Select max(ExtraHourshiftId) as ExtraHourshiftId From ExtraHourshift")
            dt = New DataTable
            MyTableFill(cmd, dt)

            If dt.Rows.Count > 0 Then
                objExtraHourshift.ExtraHourshiftId = dt.Rows(0).Item("ExtraHourshiftId")
            End If

        Catch obj As Exception
            objError.Message = obj.Message
        Finally
            ' Runs on success and after an exception alike, so the connection opened by setupDB is
            ' always released here.
            UnloadDB(False)
        End Try

    End Sub
    ''' <summary>
    ''' Runs the name check before the duplicate check, the reverse of the add routine. The
    ''' duplicate query excludes this record's own id, so saving a record without changing its date
    ''' does not collide with itself.
    ''' </summary>
    Public Shared Sub UpdateExtraHourShift(ByRef objExtraHourShift As eTimeTrackLiteLibrary.Data.Master.ExtraHourshift, ByVal objMasterSettings As eTimeTrackLiteLibrary.Data.Admin.MasterSettings, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)

        objError.Message = ValidateExtraHourShift1(objExtraHourShift)
        If (objError.Message <> "") Then
            Exit Sub
        End If
        objError.Message = ValidateExtraHourShift(objExtraHourShift)
        If objError.Message <> "" Then
            Exit Sub
        End If

        Try
            setupDB()

            Dim cmd As OleDb.OleDbCommand
            ' A compensated record needs a compensation date strictly after the shift date, no
            ' more than ExtraHourShiftExpires days away. For example, a shift on day 1 and
            ' compensation on day 10 give a gap of 9. With an expiry of 7 this is rejected as not
            ' valid; with 10 it is saved. Equal dates fail the >= test.
            If objExtraHourShift.IsCompensated <> 0 Then
                If CDate(objExtraHourShift.MultiShiftdate) >= CDate(objExtraHourShift.CompensatedDate) Then
                    objError.Message = " On date Should not be greater than CompensatedDate"

                Else
                    If Math.Abs(DateDiff(DateInterval.Day, CDate(objExtraHourShift.MultiShiftdate), CDate(objExtraHourShift.CompensatedDate))) <= CInt(objMasterSettings.ExtraHourShiftExpires) Then
                        Dim strExe As String = "Update  ExtraHourshift set MultiShiftdate='" & Convert.ToDateTime(objExtraHourShift.MultiShiftdate).ToString("yyyy-MM-dd") & "',EmployeeId='" & CInt(objExtraHourShift.EmployeeId) & "',OnBehalfEmployeeId='" & CInt(objExtraHourShift.OnBehalfEmployeeId) & "',Remarks=?,IsCompensated=" & objExtraHourShift.IsCompensated & " , CompensatedDate='" & (Convert.ToDateTime(objExtraHourShift.CompensatedDate)).ToString("yyyy-MM-dd") & "' where ExtraHourshiftId=" & objExtraHourShift.ExtraHourshiftId & " "
                        cmd = New OleDb.OleDbCommand(strExe)
                        cmd.Parameters.AddWithValue("@Remarks", If(objExtraHourShift.Remarks, ""))
                        MyExecuteNonQuery(cmd)
                    Else
                        objError.Message = " Compensated Date is not valid"
                        Exit Sub
                    End If
                End If
            Else
                ' An uncompensated update sets IsCompensated but leaves the stored CompensatedDate
                ' column untouched.
                Dim strExe As String = "Update  ExtraHourshift set MultiShiftdate='" & Convert.ToDateTime(objExtraHourShift.MultiShiftdate).ToString("yyyy-MM-dd") & "',EmployeeId='" & CInt(objExtraHourShift.EmployeeId) & "',OnBehalfEmployeeId='" & CInt(objExtraHourShift.OnBehalfEmployeeId) & "',Remarks=?,IsCompensated=" & objExtraHourShift.IsCompensated & " where ExtraHourshiftId=" & objExtraHourShift.ExtraHourshiftId & " "
                cmd = New OleDb.OleDbCommand(strExe)
                cmd.Parameters.AddWithValue("@Remarks", If(objExtraHourShift.Remarks, ""))
                MyExecuteNonQuery(cmd)
            End If


        Catch obj As Exception
            objError.Message = obj.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub
    ''' <summary>
    ''' Deletes the row with the given id. The id is passed ByRef but never changed.
    ''' </summary>
    Public Shared Sub DeleteExtraHourShift(ByRef ExtraHourshiftId As Integer, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Try
            setupDB()

            Dim cmd As New OleDb.OleDbCommand("Delete From ExtraHourshift where ExtraHourShiftId= " & ExtraHourshiftId & "")
            MyExecuteNonQuery(cmd)
        Catch obj As Exception
            objError.Message = obj.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub
    ''' <summary>
    ''' Fills the object's fields from the matching row. If no row matches, the object is left as it
    ''' was and no error is set. EmployeeName and OnBehalfEmployeeName are not filled here.
    ''' </summary>
    Public Shared Sub GetExtraHouShiftDetailsById(ByRef objExtraHourshift As eTimeTrackLiteLibrary.Data.Master.ExtraHourshift, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Try
            setupDB()
            Dim dt As DataTable
            Dim cmd As New OleDb.OleDbCommand()

            cmd.CommandText = "select * from ExtraHourshift where ExtraHourshiftId= " + CStr(objExtraHourshift.ExtraHourshiftId) + ""
            dt = New DataTable
            MyTableFill(cmd, dt)
            If dt.Rows.Count > 0 Then
                objExtraHourshift.EmployeeId = dt.Rows(0).Item("EmployeeId")
                objExtraHourshift.MultiShiftdate = dt.Rows(0).Item("MultiShiftdate")
                objExtraHourshift.OnBehalfEmployeeId = dt.Rows(0).Item("OnBehalfEmployeeId")
                objExtraHourshift.Remarks = dt.Rows(0).Item("Remarks")
                objExtraHourshift.IsCompensated = dt.Rows(0).Item("IsCompensated")
                ' CompensatedDate is converted only for compensated rows, so uncompensated rows
                ' never pass that column to CDate.
                If objExtraHourshift.IsCompensated <> 0 Then
                    objExtraHourshift.CompensatedDate = CDate(dt.Rows(0).Item("CompensatedDate"))
                End If
            End If
        Catch obj As Exception
            objError.Message = obj.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub
    Public Shared Sub GetExtraHourShiftDetails(ByRef objdataView As DataView, ByVal ObjCompanyIdList As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Try
            setupDB()
            Dim cmd As New OleDb.OleDbCommand()
            ' ObjCompanyIdList is placed inside both IN lists as it stands, so it must already be
            ' a comma-separated id list. An empty list yields invalid SQL, and the resulting error
            ' lands in objError.
            cmd.CommandText = "select * from  ( " & DatabaseConnection.vw_MultiShiftDetails & " )  a  where OnBehalfCompanyId In(" & ObjCompanyIdList & ") and CompanyId In(" & ObjCompanyIdList & ")"
            Dim ds As New DataSet()
            MyFill(cmd, ds)
            ' Returns the default view of the first table filled, with no sort or row filter
            ' applied.
            objdataView = ds.Tables(0).DefaultView


        Catch obj As Exception
            objError.Message = obj.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    Public Shared Sub GetExtraHourShiftDetailsWithFilterExperession(ByRef objdataview As DataView, ByVal ObjCompanyIdList As String, ByVal AccessI As Boolean, ByVal FilterExperession As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)

        Try
            setupDB()
            Dim cmd As New OleDb.OleDbCommand()
            ' When AccessI is False, CInt(False) is 0, so only rows where both the company and the
            ' on-behalf company have a visibility flag other than 0 are kept. When it is True,
            ' visibility is not checked.
            If Not AccessI Then
                cmd.CommandText = "select * from  ( " & DatabaseConnection.vw_MultiShiftDetails & " )  a  where OnBehalfCompanyId In(" & ObjCompanyIdList & ") and CompanyId In(" & ObjCompanyIdList & ") and CompanyIsVisible<>" & CInt(AccessI) & " And OnBehalfCompanyIsVisible<>" & CInt(AccessI) & " and " + FilterExperession + ""
            Else
                ' FilterExperession is appended as a raw SQL predicate after "and", so it must be
                ' a complete condition. An empty string leaves a dangling "and" and the query
                ' fails.
                cmd.CommandText = "select * from  ( " & DatabaseConnection.vw_MultiShiftDetails & " )  a  where OnBehalfCompanyId In(" & ObjCompanyIdList & ") and CompanyId In(" & ObjCompanyIdList & ") and " + FilterExperession + ""
            End If

            Dim ds As New DataSet()
            MyFill(cmd, ds)
            objdataview = ds.Tables(0).DefaultView
        Catch obj As Exception
            objError.Message = obj.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the first missing-name message, or an empty string when both names are present. Only
    ''' the ids, not these names, are written to the database.
    ''' </summary>
    Public Shared Function ValidateExtraHourShift1(ByVal objExtraHourShift As eTimeTrackLiteLibrary.Data.Master.ExtraHourshift) As String
        If objExtraHourShift.EmployeeName = "" Then
            Return "Please enter employee name."
        End If
        If objExtraHourShift.OnBehalfEmployeeName = "" Then
            Return "Please enter on behalf employee name."
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Reports a clash when another record, one with a different ExtraHourShiftId, has the same
    ''' employee and shift date. The date uses #...# literal delimiters, unlike the quoted dates in
    ''' the insert and update. A database error is returned as the message too, so it also blocks
    ''' the save.
    ''' </summary>
    Public Shared Function ValidateExtraHourShift(ByVal objExtraHourShift As eTimeTrackLiteLibrary.Data.Master.ExtraHourshift) As String
        Try
            setupDB()
            Dim dt As DataTable
            Dim cmd As OleDb.OleDbCommand
            cmd = New OleDb.OleDbCommand("Select ExtraHourShiftId From ExtraHourShift Where MultiShiftdate  =#" & CDate(objExtraHourShift.MultiShiftdate).ToString("yyyy-MM-dd") & "# and EmployeeId=" & CInt(objExtraHourShift.EmployeeId) & " and ExtraHourShiftId<>" & objExtraHourShift.ExtraHourshiftId & "")
            dt = New DataTable
            MyTableFill(cmd, dt)
            If dt.Rows.Count > 0 Then
                Return "Multi shift already exists on that date for Employee"
            End If
        Catch obj As Exception
            Return obj.Message
        Finally
            UnloadDB(False)
        End Try
        ' Reached only when the lookup succeeds and finds no clashing row.
        Return ""
    End Function

End Class
End Namespace
