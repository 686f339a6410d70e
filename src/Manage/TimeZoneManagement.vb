' Reads, creates, edits and soft-deletes time zone records in the TimeZones table over OleDb, and
' builds id/name lists of them. Each public routine calls setupDB, runs its query through the
' inherited fill or execute helpers, and calls UnloadDB(False) in a Finally block. Failures are
' reported by writing the exception message into objError.Message instead of rethrowing. Add and
' update run ValidateTimeZone first, and delete runs ValidateTimeZoneInAccessGroup first. Deletion
' sets RecordStatus to 0, and every read here filters on RecordStatus=1.
Imports System.Data.OleDb
Imports System.Data.SqlClient

Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data.Common


Namespace Manage
    ''' <summary>
    ''' Every member is Shared and uses the helpers inherited from DatabaseConnection, so the class
    ''' keeps no per-instance state.
    ''' </summary>
    Public Class TimeZoneManagement
        Inherits DatabaseConnection

        Public Shared Sub GetTimeZones(ByRef objdataView As DataView, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim ds As DataSet
                Dim cmd As New OleDbCommand
                cmd.CommandText = "select * from TimeZones  " & _
                                " where  RecordStatus=1 order by TimeZoneName"

                ds = New DataSet
                MyFill(cmd, ds)
                ' The view wraps the first table the fill produced. If any step throws,
                ' objdataView keeps whatever the caller passed in.
                objdataView = ds.Tables(0).DefaultView

            Catch ex As Exception
                objError.Message = ex.Message
                Exit Try
            Finally
                UnloadDB(False)

            End Try
        End Sub

        'Add informations Here
        Public Shared Sub AddTimeZone(ByRef objTimeZone As TimeZone, ByRef objError As ErrorObj)
            ' Validation opens and closes its own connection before this one is opened. A
            ' validation failure exits before the Try, so nothing here is opened or unloaded.
            objError.Message = ValidateTimeZone(objTimeZone)
            If objError.Message <> "" Then Exit Sub
            Try
                setupDB()

                ' OleDb binds "?" placeholders by position and ignores parameter names, so the
                ' AddWithValue calls below must stay in the same order as this column list.
                ' RecordStatus is written as the literal 1, so new rows are active.
                Dim cmdInsert As OleDbCommand = New OleDbCommand("Insert into TimeZones(TimeZoneName,Description,SundayTiming,MondayTiming," & _
                                    "TuesdayTiming,WednesdayTiming,ThursdayTiming,FridayTiming,SaturdayTiming," & _
                                    "HolidayType1Timing,HolidayType2Timing,HolidayType3Timing,RecordStatus) " & _
                                     "values(?,?,?,?,?,?,?,?,?,?,?,?,1)")
                cmdInsert.Parameters.AddWithValue("@TimeZoneName", Trim(objTimeZone.TimeZoneName))
                ' Concatenating with "" turns a Nothing property into an empty string rather than
                ' a null parameter.
                cmdInsert.Parameters.AddWithValue("@Description", "" & objTimeZone.Description)
                cmdInsert.Parameters.AddWithValue("@SundayTiming", "" & objTimeZone.SundayTiming)
                cmdInsert.Parameters.AddWithValue("@MondayTiming", "" & objTimeZone.MondayTiming)
                cmdInsert.Parameters.AddWithValue("@TuesdayTiming", "" & objTimeZone.TuesdayTiming)
                cmdInsert.Parameters.AddWithValue("@WednesdayTiming", "" & objTimeZone.WeddayTiming)
                cmdInsert.Parameters.AddWithValue("@ThursdayTiming", "" & objTimeZone.ThursdayTiming)
                cmdInsert.Parameters.AddWithValue("@FridayTiming", "" & objTimeZone.FridayTiming)
                cmdInsert.Parameters.AddWithValue("@SaturdayTiming", "" & objTimeZone.SatdayTiming)
                cmdInsert.Parameters.AddWithValue("@HolidayType1Timing", "" & objTimeZone.HoliDayType1Timing)
                cmdInsert.Parameters.AddWithValue("@HolidayType2Timing", "" & objTimeZone.HoliDayType2Timing)
                cmdInsert.Parameters.AddWithValue("@HolidayType3Timing", "" & objTimeZone.HoliDayType3Timing)
                MyExecuteNonQuery(cmdInsert)


                ' The new row's id is taken as the highest TimeZoneId in the table after the
                ' insert and written back into the ByRef object for the caller.
                Dim cmdtimezone As OleDbCommand = New OleDbCommand("Select max(TimeZoneId) as TimeZoneId From TimeZones")
                Dim dttimeZone As DataTable
                dttimeZone = New DataTable
                MyTableFill(cmdtimezone, dttimeZone)


                If dttimeZone.Rows.Count > 0 Then
                    objTimeZone.TimeZoneId = dttimeZone.Rows(0)("TimeZoneId")
                End If
            Catch ex As Exception
                objError.Message = ex.Message
                Exit Try
            Finally
                UnloadDB(False)

            End Try
        End Sub

        ''''''''' To update data in TimeZones table'''''
        Public Shared Sub UpdateTimeZone(ByRef objTimeZone As TimeZone, ByRef objError As ErrorObj)
            objError.Message = ValidateTimeZone(objTimeZone)
            If objError.Message <> "" Then Exit Sub
            Try
                setupDB()
                ' The id is joined into the SQL text, and the WHERE clause does not check
                ' RecordStatus, so a soft-deleted row with this id is updated too.
                Dim cmdUpdate As OleDbCommand = New OleDbCommand("Update TimeZones set TimeZoneName=?," & _
                                            "Description=?,SundayTiming=?,MondayTiming=?," & _
                                                        "TuesdayTiming=?," & _
                                                        "WednesdayTiming=?," & _
                                                        "ThursdayTiming=?," & _
                                                        "FridayTiming=?," & _
                                                        "SaturdayTiming=?," & _
                                                        "HoliDayType1Timing=?," & _
                                                        "HoliDayType2Timing=?," & _
                                                        "HoliDayType3Timing=? where " & _
                                                        "TimeZoneId=  " & objTimeZone.TimeZoneId & "")
                ' Parameters bind by position, so this order must match the SET list above, with
                ' the id condition bound last outside the parameters.
                cmdUpdate.Parameters.AddWithValue("@TimeZoneName", Trim(objTimeZone.TimeZoneName))
                cmdUpdate.Parameters.AddWithValue("@Description", "" & objTimeZone.Description)
                ' Trim also strips outer spaces from Sunday, Wednesday, Saturday and holiday type
                ' 3 values. Both Trim and the "" & form yield an empty string for Nothing.
                cmdUpdate.Parameters.AddWithValue("@SundayTiming", Trim(objTimeZone.SundayTiming))
                cmdUpdate.Parameters.AddWithValue("@MondayTiming", "" & objTimeZone.MondayTiming)
                cmdUpdate.Parameters.AddWithValue("@TuesdayTiming", "" & objTimeZone.TuesdayTiming)
                cmdUpdate.Parameters.AddWithValue("@WednesdayTiming", Trim(objTimeZone.WeddayTiming))
                cmdUpdate.Parameters.AddWithValue("@ThursdayTiming", "" & objTimeZone.ThursdayTiming)
                cmdUpdate.Parameters.AddWithValue("@FridayTiming", "" & objTimeZone.FridayTiming)
                cmdUpdate.Parameters.AddWithValue("@SaturdayTiming", Trim(objTimeZone.SatdayTiming))
                cmdUpdate.Parameters.AddWithValue("@HoliDayType1Timing", "" & objTimeZone.HoliDayType1Timing)
                cmdUpdate.Parameters.AddWithValue("@HoliDayType2Timing", "" & objTimeZone.HoliDayType2Timing)
                cmdUpdate.Parameters.AddWithValue("@HoliDayType3Timing", Trim(objTimeZone.HoliDayType3Timing))
                MyExecuteNonQuery(cmdUpdate)

            Catch ex As Exception
                objError.Message = ex.Message
                Exit Try
            Finally
                UnloadDB(False)

            End Try
        End Sub

        ''''''''' To get data for particular TimeZoneId '''''
        Public Shared Sub GetTimeZoneDetailsById(ByRef objTimeZone As TimeZone, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim cmd As New OleDbCommand
                cmd.CommandText = "select * from TimeZones where TimeZoneId= " & objTimeZone.TimeZoneId & _
                                  " and RecordStatus=1 "

                Dim dt As New DataTable
                MyTableFill(cmd, dt)

                ' When no active row has this id, the object is left unchanged and no error
                ' message is set.
                If dt.Rows.Count > 0 Then
                    ' Columns are copied one by one, so an exception part-way through leaves the
                    ' earlier properties already overwritten.
                    objTimeZone.TimeZoneName = dt.Rows(0)("TimeZoneName")
                    objTimeZone.Description = dt.Rows(0)("Description")
                    objTimeZone.SundayTiming = dt.Rows(0)("SundayTiming")
                    objTimeZone.MondayTiming = dt.Rows(0)("MondayTiming")
                    objTimeZone.TuesdayTiming = dt.Rows(0)("TuesdayTiming")
                    objTimeZone.WeddayTiming = dt.Rows(0)("WednesdayTiming")
                    objTimeZone.ThursdayTiming = dt.Rows(0)("ThursdayTiming")
                    objTimeZone.FridayTiming = dt.Rows(0)("FridayTiming")
                    objTimeZone.SatdayTiming = dt.Rows(0)("SaturdayTiming")
                    objTimeZone.HoliDayType1Timing = dt.Rows(0)("HoliDayType1Timing")
                    objTimeZone.HoliDayType2Timing = dt.Rows(0)("HoliDayType2Timing")
                    objTimeZone.HoliDayType3Timing = dt.Rows(0)("HoliDayType3Timing")

                End If
            Catch ex As Exception
                objError.Message = ex.Message
                Exit Try
            Finally
                UnloadDB(False)
            End Try
        End Sub

        'Making RecordStatus false inorder to delete information
        Public Shared Sub DeleteTimeZone(ByRef TimeZoneId As Integer, ByRef objError As ErrorObj)
            Try
                'Checking Access Groups with this TimeZone
                objError.Message = ValidateTimeZoneInAccessGroup(TimeZoneId)
                ' Exit Sub inside Try still runs the Finally block, so UnloadDB is called here
                ' even though setupDB was not.
                If objError.Message <> "" Then Exit Sub

                setupDB()
                Dim cmdDelete As OleDbCommand
                ' Example: "Day Shift" becomes "del_Day Shift" with RecordStatus 0, so it drops
                ' out of every active-only query in this class.
                cmdDelete = New OleDbCommand("Update TimeZones set RecordStatus=0, TimeZoneName= 'del_'+ TimeZoneName   where TimeZoneId= " & TimeZoneId & "")
                MyExecuteNonQuery(cmdDelete)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        'Validations Here
        Public Shared Function ValidateTimeZone(ByVal objTimeZone As TimeZone) As String

            ' Only the first failing rule's message is returned. An empty string means the record
            ' passed every check.
            If Trim(objTimeZone.TimeZoneName) = "" Then
                Return "Please enter TimeZone Name."
            ElseIf Len(objTimeZone.TimeZoneName) > 50 Then
                Return "Please enter TimeZone Name with less than 50 characters."
            ElseIf Len(objTimeZone.Description) > 250 Then
                Return "Please enter Description  with less than 250 characters."
            Else
                Try
                    setupDB()
                    Dim cmd As OleDbCommand
                    ' Excluding the object's own TimeZoneId lets an update keep its current name.
                    ' Only active rows are compared, so a name whose row is deleted and no longer
                    ' prefixed could be reused.
                    cmd = New OleDbCommand("Select TimeZoneId From TimeZones where TimeZoneName=? and TimeZoneId <>" & objTimeZone.TimeZoneId & " and  RecordStatus = 1")
                    cmd.Parameters.AddWithValue("@TimeZoneName", Trim(objTimeZone.TimeZoneName))

                    Dim dt As DataTable
                    dt = New DataTable
                    MyTableFill(cmd, dt)
                    If dt.Rows.Count > 0 Then
                        Return "TimeZone already  exists."

                    End If
                Catch ex As Exception
                    ' A database error comes back as the message text, so callers treat it like
                    ' any other validation failure. Both Return statements inside Try still run
                    ' the Finally block.
                    Return ex.Message
                Finally
                    UnloadDB(False)
                End Try

            End If
            Return ""
        End Function

        ''' <summary>
        ''' Returns a message when any active AccessGroups row references the id, which blocks
        ''' DeleteTimeZone. Returns an empty string when none does.
        ''' </summary>
        Public Shared Function ValidateTimeZoneInAccessGroup(ByVal TimeZoneId As Integer) As String
            Try
                setupDB()
                Dim cmd As OleDbCommand
                cmd = New OleDbCommand("Select AccessGroupId from  AccessGroups where RecordStatus=1 and TimeZoneId= " & TimeZoneId & "")
                Dim dt As DataTable
                dt = New DataTable
                MyTableFill(cmd, dt)

                If dt.Rows.Count > 0 Then
                    Return "Access Group exists for this TimeZone."
                End If

            Catch ex As Exception
                Return ex.Message
            Finally
                UnloadDB(False)
            End Try

            Return ""
        End Function

        ''' <summary>
        ''' Adds a "None" entry with Id 0, then the active schedules by name. Items are appended to
        ''' the caller's list, which is not cleared first. Errors are returned in objError.Message.
        ''' </summary>
        Public Shared Sub GetTimeZoneList(ByRef objarrTimeZone As ArrayList, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim cmd As New OleDbCommand
                cmd.CommandText = "Select TimeZoneId,TimeZoneName from TimeZones where RecordStatus=1 order by TimeZoneName"
                Dim dt As DataTable
                dt = New DataTable
                MyTableFill(cmd, dt)
                Dim i As integer
                '' setting for None
                Dim objRecord As New RecordList
                ' The "None" entry is added only after the query succeeds, so a failed query
                ' leaves the caller's list untouched.
                objRecord.Id = 0
                objRecord.Name = "None"
                objarrTimeZone.Add(objRecord)
                objRecord = Nothing

                For i = 0 To dt.Rows.Count - 1
                    objRecord = New RecordList
                    ' The id goes through CStr and then CInt, so it must hold text that parses as
                    ' an Integer.
                    objRecord.Id = CInt(CStr(dt.Rows(i)("TimeZoneId")))
                    objRecord.Name = dt.Rows(i)("TimeZoneName")
                    objarrTimeZone.Add(objRecord)
                    objRecord = Nothing
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Same active, name-ordered query as GetTimeZoneList, without the leading "None" entry.
        ''' Items are appended to the caller's list without clearing it.
        ''' </summary>
        Public Shared Sub GetTimeZoneListWithoutNoneValue(ByRef objarrTimeZone As ArrayList, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim cmd As New OleDbCommand
                cmd.CommandText = "Select TimeZoneId,TimeZoneName from TimeZones where RecordStatus=1 order by TimeZoneName"
                Dim dt As DataTable
                dt = New DataTable
                MyTableFill(cmd, dt)
                Dim i As integer


                ' Setting objRecord to Nothing only drops the local reference. The list still
                ' holds each record.
                For i = 0 To dt.Rows.Count - 1
                    Dim objRecord As New RecordList
                    objRecord.Id = CInt(CStr(dt.Rows(i)("TimeZoneId")))
                    objRecord.Name = dt.Rows(i)("TimeZoneName")
                    objarrTimeZone.Add(objRecord)
                    objRecord = Nothing
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub


    End Class
End Namespace
