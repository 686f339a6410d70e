Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Utilities
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Transactions


Namespace Manage

    ''' <summary>
    ''' Manages shift calendars, which are rows of the Shifts table, together with their per-date
    ''' shift assignments in ShiftCalendarShifts. Listing and duplicate checks only look at active
    ''' rows whose ShiftType is 'ShiftCalendar'. Each shared method opens the connection with
    ''' setupDB, runs OleDb commands through the inherited MyExecuteNonQuery, MyTableFill or MyFill
    ''' helpers, and closes it with UnloadDB in a Finally block. Failures are reported through
    ''' objError.Message instead of being thrown, and an empty message means success. Add and Update
    ''' first call ValidateShiftCalendar, which opens and closes its own connection before the write
    ''' starts.
    ''' </summary>
    Public Class ShiftCalendarManagement
        Inherits DatabaseConnection
        Public Shared Sub AddShiftCalendar(ByRef objShiftCalendar As ShiftCalendar, ByRef objError As ErrorObj)
            ' Validation runs before setupDB here, so the connection it opened has already been
            ' unloaded when this method opens it again.
            objError.Message = ValidateShiftCalendar(objShiftCalendar)
            If objError.Message <> "" Then
                Exit Sub
            End If

            Try
                Call setupDB()
                Dim obCommand As OleDb.OleDbCommand
                ' OleDb binds ? placeholders by position, not by name, so the AddWithValue calls
                ' must stay in the same order as the column list; the "@" names are only labels.
                obCommand = New OleDb.OleDbCommand("Insert into Shifts(ShiftFName,ShiftSName,ShiftType) values(?,?,?)")
                obCommand.Parameters.AddWithValue("@ShiftFName", Trim(objShiftCalendar.ShiftCalendarFullName))
                obCommand.Parameters.AddWithValue("@ShiftSName", Trim(objShiftCalendar.ShiftCalendarShortName))
                obCommand.Parameters.AddWithValue("@ShiftType", Trim(objShiftCalendar.ShiftType))

                Call MyExecuteNonQuery(obCommand)
                ' The new id is read back as the highest ShiftId in Shifts after the insert and
                ' written into the caller's object, which is passed ByRef. If no row comes back,
                ' the id keeps its old value.
                Dim cmd As New OleDbCommand("Select max(ShiftId) as ShiftId From Shifts")
                Dim dtable As New DataTable
                Call MyTableFill(cmd, dtable)
                If dtable.Rows.Count > 0 Then
                    objShiftCalendar.ShiftCalendarId = dtable.Rows(0)("ShiftId")
                End If
            Catch ex As Exception
                ' The insert may already have been committed when a failure happens during the id
                ' lookup.
                objError.Message = ex.Message
            Finally
                Call UnloadDB()
            End Try
        End Sub
        Public Shared Sub UpdateShiftCalendar(ByRef objShiftCalendar As ShiftCalendar, ByRef objError As ErrorObj)

            objError.Message = ValidateShiftCalendar(objShiftCalendar)
            If objError.Message <> "" Then
                Exit Sub
            End If
            Try
                Call setupDB()
                Dim obCommand As OleDb.OleDbCommand
                ' The id is joined into the SQL text while the three names are bound, so only the
                ' three ? placeholders count toward parameter order.
                obCommand = New OleDb.OleDbCommand("Update Shifts set ShiftFName=?,ShiftSName=?,ShiftType=? where ShiftId=" & objShiftCalendar.ShiftCalendarId.ToString())
                obCommand.Parameters.AddWithValue("@ShiftFName", Trim(objShiftCalendar.ShiftCalendarFullName))
                obCommand.Parameters.AddWithValue("@ShiftSName", Trim(objShiftCalendar.ShiftCalendarShortName))
                obCommand.Parameters.AddWithValue("@ShiftType", Trim(objShiftCalendar.ShiftType))

                Call MyExecuteNonQuery(obCommand)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Call UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Refuses when any CompanyDepartmentShifts or EmployeeShift row still uses this id.
        ''' Otherwise it marks the Shifts row inactive instead of removing it, then removes all of
        ''' the calendar's dated entries. The Exit Sub calls inside Try still run the Finally, so
        ''' the connection is unloaded on every path.
        ''' </summary>
        Public Shared Sub DeleteShiftCalendarbyId(ByRef ShiftCalendarId As Integer, ByRef objError As ErrorObj)
            Try
                Call setupDB()

                Dim cmd As New OleDbCommand("select 1 as DepartmentShiftStatus From CompanyDepartmentShifts where ShiftId= " & ShiftCalendarId & "")
                Dim dtable As New DataTable
                Call MyTableFill(cmd, dtable)
                If dtable.Rows.Count > 0 Then
                    objError.Message = "You Can't delete.Department Shift exists for selected ShiftCalendar."
                    Exit Sub
                End If

                Dim cmd1 As New OleDbCommand("select 2 as EmployeeShiftStatus From EmployeeShift where ShiftId= " & ShiftCalendarId & "")
                Dim dtable1 As New DataTable
                Call MyTableFill(cmd1, dtable1)
                If dtable1.Rows.Count > 0 Then
                    objError.Message = "You Can't delete as EmployeeShift exists for  selected Shift."
                    Exit Sub
                End If

                Dim obCommand As OleDb.OleDbCommand
                ' RecordStatus=0 hides the calendar from GetShiftCalendarDetails,
                ' GetShiftCalendarDetailsById and the duplicate check in ValidateShiftCalendar,
                ' which all filter on RecordStatus=1.
                obCommand = New OleDb.OleDbCommand("Update Shifts set RecordStatus=0 where ShiftId= " & ShiftCalendarId & "")
                Call MyExecuteNonQuery(obCommand)

                Dim obCommand1 As OleDb.OleDbCommand
                ' The shift row is already flagged before this delete runs, so if this statement
                ' fails the error is reported but the flag stays set.
                obCommand1 = New OleDb.OleDbCommand("Delete From ShiftCalendarShifts where ShiftCalendarId= " & ShiftCalendarId & "")
                Call MyExecuteNonQuery(obCommand1)

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Call UnloadDB()
            End Try
        End Sub
        Public Shared Sub DeleteShiftCalendarShiftsbyId(ByVal objShiftCalendar As ShiftCalendar, ByRef objError As ErrorObj)
            Try
                Call setupDB()

                Dim Date1 As DateTime
                Dim i As Integer
                Dim stringholidaydate As String

                stringholidaydate = objShiftCalendar.Shiftdatelist
                i = 0

                ' Shiftdatelist is split on commas and every piece except the last is used, so the
                ' list is read as comma-terminated. For example, "A,B," splits into three pieces
                ' and acts on A and B only, while a list with no comma does nothing. Each piece is
                ' converted implicitly from String to DateTime, so a piece that cannot be parsed
                ' throws and ends the loop, leaving earlier deletions in place.
                While i < stringholidaydate.Split(",").Length - 1
                    Date1 = stringholidaydate.Split(",")(i)

                    Dim obCommand As OleDb.OleDbCommand
                    ' The date is rewritten as yyyy-MM-dd inside # delimiters, so the match does
                    ' not depend on how the input string was formatted.
                    obCommand = New OleDb.OleDbCommand("Delete  From ShiftCalendarShifts where ShiftCalendarId= " & objShiftCalendar.ShiftCalendarId.ToString() & " and Shiftdate= #" & Date1.ToString("yyyy-MM-dd") & "# ")

                    Call MyExecuteNonQuery(obCommand)

                    i = i + 1
                End While

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Call UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Returns the default view of the first table that MyFill puts into a fresh DataSet,
        ''' holding active calendars sorted by short name.
        ''' </summary>
        Public Shared Sub GetShiftCalendarDetails(ByRef ObjDataview As DataView, ByRef objError As ErrorObj)
            Try
                Call setupDB()
                Dim obCommand As New OleDb.OleDbCommand

                obCommand.CommandText = "select * from Shifts where RecordStatus=1 and  ShiftType= 'ShiftCalendar' order by ShiftSName "
                Dim DSset As New DataSet
                Call MyFill(obCommand, DSset)
                ObjDataview = DSset.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Call UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Loads only the full and short names into the passed object. If no active row has that
        ''' id, the object is left unchanged and no error is set, so an empty message does not prove
        ''' the calendar was found.
        ''' </summary>
        Public Shared Sub GetShiftCalendarDetailsById(ByRef objShiftCalendar As ShiftCalendar, ByRef objError As ErrorObj)
            Try
                Call setupDB()
                Dim obCommand As New OleDb.OleDbCommand

                obCommand.CommandText = "select * from Shifts where RecordStatus = 1 and ShiftId= " & objShiftCalendar.ShiftCalendarId & " "
                Dim dtable As New DataTable
                Call MyTableFill(obCommand, dtable)
                If dtable.Rows.Count > 0 Then
                    objShiftCalendar.ShiftCalendarFullName = dtable.Rows(0)("ShiftFName")
                    objShiftCalendar.ShiftCalendarShortName = dtable.Rows(0)("ShiftSName")
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Call UnloadDB()
            End Try
        End Sub
        Public Shared Sub AddShiftCalendarShifts(ByVal objShiftCalendar As ShiftCalendar, ByRef objError As ErrorObj)
            Try
                Call setupDB()

                Dim Date1 As DateTime
                Dim i As Integer
                Dim stringholidaydate As String

                i = 0
                stringholidaydate = objShiftCalendar.Shiftdatelist

                ' Parses the date list the same comma-terminated way as
                ' DeleteShiftCalendarShiftsbyId. For each date, any existing entry for this
                ' calendar and date is deleted before a new one is inserted. Repeating a call with
                ' the same dates therefore replaces the shift instead of adding rows: assigning
                ' shift 5 and then shift 7 to date A leaves a single row for A with shift 7.
                While i < stringholidaydate.Split(",").Length - 1

                    Date1 = stringholidaydate.Split(",")(i)

                    Dim cmd As New OleDbCommand("select 1 as CheckStatus from ShiftCalendarShifts where ShiftCalendarId=" & objShiftCalendar.ShiftCalendarId.ToString() & " and  ShiftDate=#" & Date1.ToString("yyyy-MM-dd") & "#")
                    Dim dtable As New DataTable
                    Call MyTableFill(cmd, dtable)

                    Dim obCommand1 As OleDb.OleDbCommand
                    obCommand1 = New OleDb.OleDbCommand("Delete  From ShiftCalendarShifts where ShiftCalendarId= " & objShiftCalendar.ShiftCalendarId.ToString() & " and Shiftdate= #" & Date1.ToString("yyyy-MM-dd") & "# ")
                    Call MyExecuteNonQuery(obCommand1)

                    Dim obCommand As OleDb.OleDbCommand
                    ' Ids and date are written as quoted text literals, with the date in
                    ' yyyy-MM-dd form so it matches the lookups above.
                    obCommand = New OleDb.OleDbCommand("Insert into ShiftCalendarShifts(ShiftCalendarId,ShiftId,ShiftDate) values('" & objShiftCalendar.ShiftCalendarId.ToString() & "','" & objShiftCalendar.ShiftId.ToString() & "','" & Date1.ToString("yyyy-MM-dd") & "')")
                    Call MyExecuteNonQuery(obCommand)

                    i = i + 1

                End While

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Call UnloadDB()
            End Try
        End Sub
        Public Shared Sub GetShiftCalendarshifts(ByVal ShiftcalendarId As Integer, ByRef dsSet As DataSet, ByRef objError As ErrorObj)
            Try
                Call setupDB()
                Dim obCommand As New OleDbCommand
                Dim dataadapter As New OleDb.OleDbDataAdapter

                obCommand.CommandType = CommandType.Text
                ' vw_ShiftCalendarShifts holds SQL text that is wrapped as a derived table aliased
                ' a, so the id filter applies to the view's output columns.
                obCommand.CommandText = "select * from  ( " & vw_ShiftCalendarShifts & " )  a  where  ShiftCalendarId= " & ShiftcalendarId.ToString()
                dataadapter.SelectCommand = obCommand

                ' If the caller passes no DataSet, nothing is filled and no error is set. The
                ' connection opened above is still released by the Finally.
                If dsSet Is Nothing Then Exit Sub
                Call MyFill(obCommand, dsSet)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Call UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' FilterExpression is appended verbatim after WHERE, so it must be a complete condition
        ''' over the view's columns. Only the first row's ShiftId is copied back into the ByRef
        ''' argument, and with no rows ShiftId keeps its incoming value.
        ''' </summary>
        Public Shared Sub GetShiftCalendarshiftsWithFilterExpression(ByRef ShiftId As Integer, ByVal FilterExpression As String, ByRef objError As ErrorObj)

            Try
                Call setupDB()
                Dim obCommand As OleDbCommand = New OleDb.OleDbCommand
                obCommand.CommandText = "select * from  ( " & vw_ShiftCalendarShifts & " )  a  where  " & FilterExpression
                Dim dtable As New DataTable
                Call MyTableFill(obCommand, dtable)

                If dtable.Rows.Count > 0 Then
                    ShiftId = dtable.Rows(0)("ShiftId")
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Call UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Returns the message of the first failing rule, or an empty string when all rules pass.
        ''' The full name is trimmed for the blank check but the short name is not. Both length
        ''' checks use the untrimmed text, so 50 characters pass and 51 fail.
        ''' </summary>
        Public Shared Function ValidateShiftCalendar(ByVal objShiftCalendar As ShiftCalendar) As String
            If Trim(objShiftCalendar.ShiftCalendarFullName) = "" Then
                Return "Please enter Shift Calendar  Name."
            End If
            If Len(objShiftCalendar.ShiftCalendarFullName) > 50 Then
                Return "Please enter Shift Calendar Name with less than 50 characters."
            End If
            If objShiftCalendar.ShiftCalendarShortName = "" Then
                Return "Please enter Short Name."
            End If
            If Len(objShiftCalendar.ShiftCalendarShortName) > 50 Then
                Return "Please enter Short Name with less than 50 characters."
            End If
            If CommonFunctions.CheckSpecialCharacters(objShiftCalendar.ShiftCalendarFullName) Then
                Return "Special characters are not allowed. [  ] ' ! @ % # + = - : ( ) / ,"
            End If
            If CommonFunctions.CheckSpecialCharacters(objShiftCalendar.ShiftCalendarShortName) Then
                Return "Special characters are not allowed. [  ] ' ! @ % # + = - : ( ) / ,"
            End If
            Try
                Call setupDB()
                ' Compares the trimmed names against active calendars and skips the calendar's own
                ' id, so UpdateShiftCalendar can keep unchanged names. A match on either name
                ' counts as a duplicate.
                Dim obCommand As OleDbCommand = New OleDbCommand("Select ShiftId From Shifts Where  RecordStatus=1  and ShiftType='ShiftCalendar' and (ShiftFName=  ? or ShiftSName=  ?) and ShiftId <> " & objShiftCalendar.ShiftCalendarId & "")
                obCommand.Parameters.AddWithValue("@ShiftFName", Trim(objShiftCalendar.ShiftCalendarFullName))
                obCommand.Parameters.AddWithValue("@ShiftSName", Trim(objShiftCalendar.ShiftCalendarShortName))
                Dim dtable As New DataTable
                Call MyTableFill(obCommand, dtable)

                If dtable.Rows.Count > 0 Then
                    Return "Shift Calendar Name or Short Name already exists"
                End If
            Catch ex As Exception
                ' A database error comes back as the validation message, so Add and Update stop
                ' without writing. Returning from inside Try still runs the Finally, which unloads
                ' the connection.
                Return ex.Message

            Finally
                Call UnloadDB()
            End Try
            Return ""
        End Function

    End Class
End Namespace
