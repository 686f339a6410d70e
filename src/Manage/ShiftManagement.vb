' Manages the Shifts table. It checks a shift's names and clock times, pins those times to real
' dates so that overnight shifts and breaks can be compared and measured, and then inserts,
' updates, soft-deletes or reads shift rows through the connection helpers inherited from
' DatabaseConnection. AddShift and UpdateShift run the same steps in order: ValidateShift checks
' the input and name uniqueness, CheckShift fills the begin and end DateTime properties on the
' Shift object, and the durations are then computed from those properties before the SQL runs.
' Every method that touches the database opens it with setupDB and releases it with UnloadDB in a
' Finally block. Database exceptions are caught into the ErrorObj message rather than thrown. The
' readers filter on RecordStatus=1, which DeleteShift sets to 0.
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Utilities
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Language
Imports eTimeTrackLiteLibrary.Data.Payroll
Namespace Manage
''' <summary>
''' All members are Shared, so callers use the class without creating an instance; inheriting
''' DatabaseConnection gives access to setupDB, MyTableFill, MyFill, MyExecuteNonQuery and UnloadDB.
''' </summary>
Public Class ShiftManagement
    Inherits DatabaseConnection

#Region "Add Shift"
    ''' <summary>
    ''' This function is used to add the Shift Detail
    ''' </summary>
    ''' <param name="objShift"></param>
    ''' <param name="objError"></param>
    ''' <remarks></remarks>
    Public Shared Sub AddShift(ByRef objShift As Shift, ByRef objError As ErrorObj)

        ' Validation runs before this method opens any connection. ValidateShift opens and closes
        ' its own connection for the duplicate-name query, so the setupDB call further down opens
        ' a fresh one.
        objError.Message = ValidateShift(objShift)
        If objError.Message <> "" Then
            Exit Sub
        End If

        ' CheckShift must run before the duration steps, because it writes the ShiftBeginDateTime,
        ' ShiftEndDateTime and break DateTime properties those steps read. It also rejects breaks
        ' that fall outside the shift.
        objError.Message = CheckShift(objShift)
        If objError.Message <> "" Then
            Exit Sub
        End If

        ' Minutes between the pinned begin and end. For 22:00 to 06:00, CheckShift places the end
        ' on the next day, so DateDiff gives 480 rather than a negative span.
        objShift.ShiftDuration = Math.Abs(DateDiff(DateInterval.Minute, CDate(objShift.ShiftBeginDateTime), CDate(objShift.ShiftEndDateTime)))

        ' Break durations are only recomputed when the break is enabled. Otherwise the
        ' Break1Duration the object already holds is written unchanged.
        If objShift.Break1 = True Then
            objShift.Break1Duration = Math.Abs(DateDiff(DateInterval.Minute, CDate(objShift.Break1BeginDateTime), CDate(objShift.Break1EndDateTime)))

        End If

        If objShift.Break2 = True Then
            objShift.Break2Duration = Math.Abs(DateDiff(DateInterval.Minute, CDate(objShift.Break2BeginDateTime), CDate(objShift.Break2EndDateTime)))
        End If

        Try
            setupDB()
            Dim dtCount As DataTable
            ' The ? markers are positional, so the AddWithValue calls below must follow the column
            ' list exactly, including its Break1Begin, Break2Begin, Break1End, Break2End order.
            ' Booleans are inlined with "+ 0", which in VB turns True into -1 and False into 0.
            ' FlexibleShift and PreviousDay are inlined as quoted text.
            Dim sqlComCheck As New OleDbCommand("Insert into Shifts(ShiftFName,ShiftSName,BeginTime,EndTime,Break1,Break2,Break1BeginTime,Break2BeginTime,Break1EndTime,Break2EndTime,ShiftType,ShiftDuration,Break1duration,Break2Duration,PunchBeginDuration,PunchEndDuration,IsGraceTimeApplicable,GraceTime,IsPartialDayApplicable,PartialDay,PartialDayBeginTime,PartialDayEndTime,IsFlexibleShift,PreviousDay) values(?,?,?,?," & objShift.Break1 + 0 & "," & objShift.Break2 + 0 & ",?,?,?,?,?," & objShift.ShiftDuration & "," & objShift.Break1Duration & "," & objShift.Break2Duration & "," & objShift.PunchBeginDuration & "," & objShift.punchEndDuration & "," & objShift.IsGraceTimeApplicable + 0 & ",?," & objShift.IsPartialDayApplicable + 0 & ",?,?,?,'" & objShift.FlexibleShift & "','" & objShift.PreviousDay & "' )")
            sqlComCheck.Parameters.AddWithValue("?", Trim(objShift.ShiftFullName))
            sqlComCheck.Parameters.AddWithValue("?", Trim(objShift.ShiftShortName))
            ' If(x, "") passes an empty string whenever the property is Nothing.
            sqlComCheck.Parameters.AddWithValue("?", If(objShift.ShiftBeginTime, ""))
            sqlComCheck.Parameters.AddWithValue("?", If(objShift.ShiftEndTime, ""))
            sqlComCheck.Parameters.AddWithValue("?", If(objShift.Break1BeginTime, ""))
            sqlComCheck.Parameters.AddWithValue("?", If(objShift.Break2BeginTime, ""))
            sqlComCheck.Parameters.AddWithValue("?", If(objShift.Break1EndTime, ""))
            sqlComCheck.Parameters.AddWithValue("?", If(objShift.Break2EndTime, ""))
            sqlComCheck.Parameters.AddWithValue("?", If(objShift.ShiftType, ""))
            sqlComCheck.Parameters.AddWithValue("?", If(objShift.GraceTime, ""))
            sqlComCheck.Parameters.AddWithValue("?", If(objShift.PartialDay, ""))
            sqlComCheck.Parameters.AddWithValue("?", If(objShift.PartialDayBeginTime, ""))
            sqlComCheck.Parameters.AddWithValue("?", If(objShift.PartialDayEndTime, ""))
            MyExecuteNonQuery(sqlComCheck)

            ' The new row's id is taken as the highest ShiftId in the table right after the
            ' insert, and is written back to objShift for the caller.
            Dim sqlCom As New OleDbCommand("Select max(ShiftId) as ShiftId From Shifts")
            dtCount = New DataTable

            MyTableFill(sqlCom, dtCount)
            ' If the query returns no row, objShift.ShiftId keeps the value it had on entry.
            If dtCount.Rows.Count > 0 Then
                objShift.ShiftId = dtCount.Rows(0)("ShiftId")
            End If


        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub

#End Region

#Region "Update Shift"

    ''' <summary>
    ''' Runs the same validation, date pinning and duration steps as AddShift. ValidateShift's
    ''' duplicate-name query excludes objShift.ShiftId, so a shift can keep its own names without
    ''' tripping that check.
    ''' </summary>
    Public Shared Sub UpdateShift(ByRef objShift As Shift, ByRef objError As ErrorObj)

        objError.Message = ValidateShift(objShift)

        If objError.Message <> "" Then
            Exit Sub
        End If


        objError.Message = CheckShift(objShift)

        If objError.Message <> "" Then
            Exit Sub
        End If

        objShift.ShiftDuration = Math.Abs(DateDiff(DateInterval.Minute, CDate(objShift.ShiftBeginDateTime), CDate(objShift.ShiftEndDateTime)))
        If objShift.Break1 = True Then
            objShift.Break1Duration = Math.Abs(DateDiff(DateInterval.Minute, CDate(objShift.Break1BeginDateTime), CDate(objShift.Break1EndDateTime)))
        End If

        If objShift.Break2 = True Then
            objShift.Break2Duration = Math.Abs(DateDiff(DateInterval.Minute, CDate(objShift.Break2BeginDateTime), CDate(objShift.Break2EndDateTime)))
        End If

        Try
            setupDB()
            ' ShiftType is not in the SET list, so a shift's stored type never changes here. That
            ' leaves twelve positional parameters, one fewer than the insert, and their
            ' AddWithValue order must still match the ? markers. The row is matched only by
            ' objShift.ShiftId.
            Dim sqlCom As New OleDbCommand("Update Shifts set ShiftFName=?,ShiftSName=?,BeginTime=?,EndTime=?,Break1=" & objShift.Break1 + 0 & ",Break2=" & objShift.Break2 + 0 & ",Break1BeginTime=?,Break2BeginTime=?,Break1EndTime=?,Break2EndTime=? , ShiftDuration=" & objShift.ShiftDuration & ", Break1Duration=" & objShift.Break1Duration & ", Break2Duration=" & objShift.Break2Duration & " , PunchBeginDuration=" & objShift.PunchBeginDuration & " , punchEndDuration=" & objShift.punchEndDuration & ",IsGraceTimeApplicable= " & objShift.IsGraceTimeApplicable + 0 & ",GraceTime=?,IsPartialDayApplicable= " & objShift.IsPartialDayApplicable + 0 & ",PartialDay=?,PartialDayBeginTime=?,PartialDayEndTime=?,IsFlexibleShift='" & objShift.FlexibleShift & "',PreviousDay='" & objShift.PreviousDay & "' where ShiftId=  " & objShift.ShiftId & "")
            sqlCom.Parameters.AddWithValue("?", Trim(objShift.ShiftFullName))
            sqlCom.Parameters.AddWithValue("?", Trim(objShift.ShiftShortName))
            sqlCom.Parameters.AddWithValue("?", If(objShift.ShiftBeginTime, ""))
            sqlCom.Parameters.AddWithValue("?", If(objShift.ShiftEndTime, ""))
            sqlCom.Parameters.AddWithValue("?", If(objShift.Break1BeginTime, ""))
            sqlCom.Parameters.AddWithValue("?", If(objShift.Break2BeginTime, ""))
            sqlCom.Parameters.AddWithValue("?", If(objShift.Break1EndTime, ""))
            sqlCom.Parameters.AddWithValue("?", If(objShift.Break2EndTime, ""))
            sqlCom.Parameters.AddWithValue("?", If(objShift.GraceTime, ""))
            sqlCom.Parameters.AddWithValue("?", If(objShift.PartialDay, ""))
            sqlCom.Parameters.AddWithValue("?", If(objShift.PartialDayBeginTime, ""))
            sqlCom.Parameters.AddWithValue("?", If(objShift.PartialDayEndTime, ""))
            MyExecuteNonQuery(sqlCom)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub

#End Region

#Region "Delete Shift"
    ''' <summary>
    ''' Refuses the delete while the shift is referenced by department shifts, employee shifts,
    ''' shift calendars or shift groups, checked in that order. The first reference found sets the
    ''' message and stops. With no references the row is soft-deleted rather than removed.
    ''' </summary>
    Public Shared Sub DeleteShift(ByRef ShiftId As Integer, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim dt As DataTable
            dt = New DataTable
            Dim sqlCom As New OleDbCommand("select 1 as DepartmentShiftStatus From CompanyDepartmentShifts where ShiftId= " & ShiftId & "")

            MyTableFill(sqlCom, dt)

            If dt.Rows.Count > 0 Then
                objError.Message = "You Can't delete as Department Shift exists for selected Shift."
                ' Exit Sub inside the Try still runs the Finally block, so UnloadDB is called on
                ' each early return.
                Exit Sub
            End If

            Dim sqlCom1 As New OleDbCommand("select 2 as EmployeeShiftStatus From EmployeeShift where ShiftId= " & ShiftId & "")
            dt = New DataTable
            MyTableFill(sqlCom1, dt)
            If dt.Rows.Count > 0 Then
                objError.Message = "You Can't delete as EmployeeShift exists for  selected Shift."
                Exit Sub
            End If


            Dim sqlCom2 As New OleDbCommand("select 4 as ShiftCalendarStatus From ShiftCalendarShifts where ShiftId= " & ShiftId & "")
            dt = New DataTable
            MyTableFill(sqlCom2, dt)
            If dt.Rows.Count > 0 Then
                objError.Message = "You Can't delete as Shift Calendar Shift exists for  selected Shift."
                Exit Sub
            End If

            ' The command object is reused with new text. A fresh DataTable is needed so rows from
            ' the previous check are not counted again.
            sqlCom2.CommandText = "select 5 as ShiftGroupStatus From ShiftGroupShifts where ShiftId= " & ShiftId & ""
            dt = New DataTable
            MyTableFill(sqlCom2, dt)
            If dt.Rows.Count > 0 Then
                objError.Message = "You Can't delete as Shift Group Shift exists for  selected Shift."
                Exit Sub
            End If

            ' The row stays in the table. RecordStatus=0 hides it from every reader in this class,
            ' since each one filters on RecordStatus=1. The 'del_' prefix changes the stored
            ' names, so a shift named Night becomes del_Night.
            Dim sqlCom3 As New OleDbCommand("Update Shifts set RecordStatus=0 , ShiftFName= 'del_'+ ShiftFName, ShiftSName = 'del_'+ ShiftSName Where ShiftId= " & ShiftId & "")
            MyExecuteNonQuery(sqlCom3)

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
#End Region

#Region "Get Shift Details"

    ''' <summary>
    ''' this Function is used to get the shift details to the dataview
    ''' </summary>
    ''' <param name="ObjDataview"></param>
    ''' <param name="objError"></param>
    ''' <remarks></remarks>
    Public Shared Sub GetShiftDetails(ByRef ObjDataview As DataView, ByRef objError As ErrorObj)
        ' Returns the DefaultView of the first filled table: active rows of type 'Shift', without
        ' ShiftIds 1 to 4, sorted by short name. On an exception ObjDataview keeps whatever it
        ' held on entry.
        Try
            setupDB()
            Dim sqlCom As New OleDbCommand()
            sqlCom.CommandText = "select * from Shifts where RecordStatus=1 and ShiftType= 'Shift' and ShiftId not in(1,2,3,4) order by ShiftSName"
            Dim objDs As DataSet
            objDs = New DataSet
            MyFill(sqlCom, objDs)
            ObjDataview = objDs.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' this Function is used to get the shift details by specefic ShiftId
    ''' </summary>
    ''' <param name="objShift"></param>
    ''' <remarks></remarks>
    Public Shared Sub GetShiftDetailsById(ByRef objShift As Shift, ByRef objError As ErrorObj)
        ' Only an active row is loaded. When none matches, objShift is left as it was and no error
        ' message is set.
        Try
            setupDB()
            Dim sqlCom As New OleDbCommand()
            sqlCom.CommandType = CommandType.Text
            sqlCom.CommandText = "select * from Shifts where RecordStatus = 1 and ShiftId= " & objShift.ShiftId & " "


            Dim objDt As New DataTable
            MyTableFill(sqlCom, objDt)
            If objDt.Rows.Count > 0 Then
                objShift.ShiftFullName = objDt.Rows(0)("ShiftFName")
                objShift.ShiftShortName = objDt.Rows(0)("ShiftSName")
                objShift.Break1 = objDt.Rows(0)("Break1")
                objShift.Break2 = objDt.Rows(0)("Break2")
                objShift.ShiftBeginTime = objDt.Rows(0)("BeginTime")
                objShift.ShiftEndTime = objDt.Rows(0)("EndTime")
                ' The break times are read through ToString, so a DBNull in those columns becomes
                ' an empty string.
                objShift.Break1BeginTime = objDt.Rows(0)("Break1BeginTime").ToString
                objShift.Break1EndTime = objDt.Rows(0)("Break1EndTime").ToString
                objShift.Break2BeginTime = objDt.Rows(0)("Break2BeginTime").ToString
                objShift.Break2EndTime = objDt.Rows(0)("Break2EndTime").ToString

                objShift.PunchBeginDuration = CInt(objDt.Rows(0)("PunchBeginDuration"))
                objShift.punchEndDuration = CInt(objDt.Rows(0)("punchEndDuration"))
                objShift.IsPartialDayApplicable = objDt.Rows(0)("IsPartialDayApplicable")
                objShift.IsGraceTimeApplicable = objDt.Rows(0)("IsGraceTimeApplicable")
                objShift.PartialDayBeginTime = objDt.Rows(0)("PartialDayBeginTime")
                objShift.PartialDayEndTime = objDt.Rows(0)("PartialDayEndTime")
                objShift.PartialDay = objDt.Rows(0)("PartialDay")
                objShift.GraceTime = objDt.Rows(0)("GraceTime")

                ' IsFlexibleShift is read in its own Try, so a null or non-numeric value falls
                ' back to 0 instead of failing the whole load.
                Try
                    objShift.FlexibleShift = CInt(objDt.Rows(0)("IsFlexibleShift"))
                Catch ex As Exception
                    objShift.FlexibleShift = 0
                End Try

            End If


        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

#End Region

#Region "Get Shift Id"
    ''' <summary>
    ''' Sets ShiftId from the first matching active row and leaves it unchanged when nothing
    ''' matches. The short name is matched exactly as passed, without the trimming AddShift applies
    ''' when storing it.
    ''' </summary>
    Public Shared Sub GetShiftIdByShiftSName(ByVal ShiftSName As String, ByRef ShiftId As Integer, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim sqlCom As New OleDbCommand()
            sqlCom.CommandType = CommandType.Text
            sqlCom.CommandText = "select * from Shifts where RecordStatus = 1 and ShiftSName= ? "
            sqlCom.Parameters.AddWithValue("?", If(ShiftSName, ""))


            Dim objDt As New DataTable
            MyTableFill(sqlCom, objDt)
            If objDt.Rows.Count > 0 Then
                ShiftId = objDt.Rows(0)("ShiftId")
            End If


        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub
#End Region

#Region "Common Functions"
    ''' <summary>
    ''' this Fnction is used to get the shiftnames into collection
    ''' </summary>
    ''' <param name="objShiftList"></param>
    ''' <remarks></remarks>
    Public Shared Sub GetShiftNamesListByShiftType(ByVal ShiftType As String, ByRef objShiftList As ArrayList, ByRef objError As ErrorObj)
        ' Appends to the caller's list without clearing it, so the list must already exist and a
        ' second call adds the same entries again. ShiftId 1 is kept here, while 2 to 4 are left
        ' out.
        Try
            setupDB()
            Dim sqlCom As New OleDbCommand()
            sqlCom.CommandType = CommandType.Text
            sqlCom.CommandText = "select * from Shifts Where RecordStatus=1 and ShiftType=? and ShiftId not in(2,3,4) order by ShiftSName"
            sqlCom.Parameters.AddWithValue("?", If(ShiftType, ""))

            Dim dt As New DataTable
            Dim recc As RecordList
            MyTableFill(sqlCom, dt)
            Dim icnt As Integer
            For icnt = 0 To dt.Rows.Count - 1
                recc = New RecordList
                recc.Id = CInt(dt.Rows(icnt)("ShiftId"))
                recc.Name = dt.Rows(icnt)("ShiftSName")
                objShiftList.Add(recc)
                ' This only drops the local reference; the list keeps the object. A new RecordList
                ' is created on each pass, so no two entries share an instance.
                recc = Nothing
            Next
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub
    ''' <summary>
    ''' Uses the same filter and order as GetShiftNamesListByShiftType, but fills the caller's
    ''' DataSet instead of building RecordList entries.
    ''' </summary>
    Public Shared Sub GetShiftNamesListByShiftTypeToDataview(ByVal ShiftType As String, ByRef dsSet As DataSet, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim sqlCom As New OleDbCommand()
            sqlCom.CommandText = "select * from Shifts Where RecordStatus=1 and ShiftType=? and ShiftId not in(2,3,4) order by ShiftSName"
            sqlCom.Parameters.AddWithValue("?", If(ShiftType, ""))
            MyFill(sqlCom, dsSet)

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub


    ''' <summary>
    ''' this Fnction is used to get the shiftnames into collection
    ''' </summary>
    ''' <param name="objShiftList"></param>
    ''' <remarks></remarks>
    Public Shared Sub GetShiftNamesList(ByRef objShiftList As ArrayList, ByRef objError As ErrorObj)

        Try
            setupDB()
            Dim sqlCom As New OleDbCommand()
            sqlCom.CommandType = CommandType.Text
            ' There is no ShiftType filter and no ORDER BY, so entries arrive in whatever order
            ' the database returns. As in the other lists, entries are appended to the existing
            ' list.
            sqlCom.CommandText = "select * from Shifts where shiftId not in (2,3,4) and RecordStatus=1 "

            Dim dt As New DataTable
            Dim recc As RecordList
            MyTableFill(sqlCom, dt)
            Dim icnt As Integer
            For icnt = 0 To dt.Rows.Count - 1
                recc = New RecordList
                recc.Id = CInt(dt.Rows(icnt)("ShiftId"))
                recc.Name = dt.Rows(icnt)("ShiftSName")
                objShiftList.Add(recc)
                recc = Nothing
            Next
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub

    ''' <summary>
    ''' Differs from GetShiftNamesListByShiftType only in also leaving out ShiftId 1.
    ''' </summary>
    Public Shared Sub GetShiftNamesListByShiftTypewithoutWeeklyOff(ByVal ShiftType As String, ByRef objShiftList As ArrayList, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim sqlCom As New OleDbCommand()
            sqlCom.CommandType = CommandType.Text
            sqlCom.CommandText = "select * from Shifts Where RecordStatus=1 and ShiftType=? and ShiftId not in(1,2,3,4) order by ShiftSName"
            sqlCom.Parameters.AddWithValue("?", If(ShiftType, ""))

            Dim dt As New DataTable
            Dim recc As RecordList
            MyTableFill(sqlCom, dt)
            Dim icnt As Integer
            For icnt = 0 To dt.Rows.Count - 1
                recc = New RecordList
                recc.Id = CInt(dt.Rows(icnt)("ShiftId"))
                recc.Name = dt.Rows(icnt)("ShiftSName")
                objShiftList.Add(recc)
                recc = Nothing
            Next
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub
#End Region

#Region "Validations"
    ''' <summary>
    ''' Returns the message of the first rule that fails, or "" when all pass; AddShift and
    ''' UpdateShift treat any non-empty result as failure. Names and special characters are checked
    ''' first, then the begin and end times and the punch durations. Break, grace and partial-day
    ''' fields are checked only when enabled, and the database query for duplicate names comes last.
    ''' </summary>
    Public Shared Function ValidateShift(ByVal objShift As Shift) As String

        If Trim(objShift.ShiftFullName) = "" Then
            ' Assigning to the function name sets the return value, and Exit Function returns it
            ' at once.
            ValidateShift = "Please enter Shift Name "
            Exit Function
        End If

        If Trim(objShift.ShiftShortName) = "" Then
            ValidateShift = "Please enter Short Name "
            Exit Function
        End If

        If CheckSpecialCharacters(objShift.ShiftShortName) = True Then
            ValidateShift = "Special characters are not allowed. [  ] ' ! @ % # + = - : ( ) / ,"
            Exit Function

        End If

        If CheckSpecialCharacters(objShift.ShiftFullName) = True Then
            ValidateShift = "Special characters are not allowed. [  ] ' ! @ % # + = - : ( ) / ,"
            Exit Function
        End If

        ' Removing " :" and comparing to a single space means a value of " : " reduces to " " and
        ' counts as not entered.
        If (objShift.ShiftBeginTime.ToString.Replace(" :", "") = " ") Then
            ValidateShift = "Please enter Begin Time. "
            Exit Function
        End If

        If (objShift.ShiftEndTime.ToString.Replace(" :", "") = " ") Then
            ValidateShift = "Please enter End Time. "
            Exit Function
        End If
        If ValidateNumeric(objShift.PunchBeginDuration) = False Then
            ValidateShift = "Please enter Punch Begin Duration  as a Numeric value."
            Exit Function
        End If

        If ValidateNumeric(objShift.punchEndDuration) = False Then
            ValidateShift = "Please enter punch End Duration  as a Numeric value."
            Exit Function
        End If
        Dim datePunchBegin As Date

        ' A successful parse here lets CheckShift and the duration steps in AddShift and
        ' UpdateShift call CDate on these values without error handling of their own.
        Try
            datePunchBegin = CDate(objShift.ShiftBeginTime)
        Catch ex As Exception
            ValidateShift = "Please enter valid Begin Time."
            Exit Function
        End Try
        Dim datePunchBegin1 As Date
        Try
            datePunchBegin1 = CDate(objShift.ShiftEndTime)
        Catch ex As Exception
            ValidateShift = "Please enter valid End Time. "
            Exit Function
        End Try

        ' Compares the parsed clock times to the minute, as CheckShift does, so times written
        ' differently but meaning the same clock time are caught here.
        If datePunchBegin.ToString("HH:mm") = datePunchBegin1.ToString("HH:mm") Then
            ValidateShift = "Shift End Time should be greater than shift begin time."
            Exit Function
        End If
        ' Break times are only checked for presence and parseability here. Their order and their
        ' position inside the shift are checked by CheckShift after the times are pinned to dates.
        If objShift.Break1 = True Then

            If (objShift.Break1BeginTime.ToString.Replace(" :", "") = " ") Then

                ValidateShift = "Please enter Break1 Begin Time. "
                Exit Function

            End If
            If (objShift.Break1EndTime.ToString.Replace(" :", "") = " ") Then
                ValidateShift = "Please enter Break1 End Time."
                Exit Function
            End If


            Dim datePunchBegin10 As Date
            Try
                datePunchBegin10 = CDate(objShift.Break1BeginTime)
            Catch ex As Exception
                ValidateShift = "Please enter valid Break1 Begin Time."
                Exit Function
            End Try

            Try
                ' The same variable is reused for both break times, because only whether each
                ' parse succeeds matters.
                datePunchBegin10 = CDate(objShift.Break1EndTime)
            Catch ex As Exception
                ValidateShift = "Please enter valid Break1 End Time. "
                Exit Function
            End Try


        End If


        If objShift.Break2 = True Then

            If (objShift.Break2BeginTime.ToString.Replace(" :", "") = " ") Then
                ValidateShift = "Please enter Break2 Begin Time."
                Exit Function


            End If
            If (objShift.Break2EndTime.ToString.Replace(" :", "") = " ") Then
                ValidateShift = "Please enter Break2 End Time. "
                Exit Function
            End If

            Dim datePunchBegin20 As Date
            Try
                datePunchBegin20 = CDate(objShift.Break2BeginTime)
            Catch ex As Exception
                ValidateShift = "Please enter valid Break2 Begin Time. "
                Exit Function
            End Try
            Try
                datePunchBegin20 = CDate(objShift.Break2EndTime)
            Catch ex As Exception
                ValidateShift = "Please enter valid Break2 End Time. "
                Exit Function
            End Try


        End If


        ' The grace time is required and must be numeric only when grace is enabled. Otherwise it
        ' is stored as given.
        If objShift.IsGraceTimeApplicable = True Then
            If Trim(objShift.GraceTime) = "" Then
                ValidateShift = "Please enter GraceTime. "
                Exit Function

            End If

            If ValidateNumeric(objShift.GraceTime) = False Then
                ValidateShift = "GraceTime Should be Numreic value only . "
                Exit Function
            End If
        End If

        If objShift.IsPartialDayApplicable = True Then
            ' Unlike the begin and end checks, this trims and compares to "": " : " becomes " "
            ' after the Replace and then "" after Trim, so it counts as empty.
            If Trim(objShift.PartialDayBeginTime.ToString.Replace(" :", "")) = "" Then
                ValidateShift = "Please enter Partial Day Begin Time. "
                Exit Function
            End If
            If Trim(objShift.PartialDayEndTime.ToString.Replace(" :", "")) = "" Then
                ValidateShift = "Please enter Partial Day End Time. "
                Exit Function
            End If

            ' Partial-day times are only parsed. Nothing here checks that they fall inside the
            ' shift.
            Dim datePar1 As Date
            Try
                datePar1 = CDate(objShift.PartialDayBeginTime)
            Catch ex As Exception
                ValidateShift = "Please enter valid Partial Day Begin Time."
                Exit Function
            End Try

            Dim datePar12 As Date
            Try
                datePar12 = CDate(objShift.PartialDayEndTime)
            Catch ex As Exception
                ValidateShift = "Please enter valid Partial Day End Time."
                Exit Function
            End Try

        End If

        ' Looks for another active 'Shift' row whose full name equals the trimmed full name or
        ' whose short name equals the trimmed short name. Excluding the object's own ShiftId lets
        ' an update keep its current names.
        Try
            setupDB()

            Dim dt1 As DataTable
            Dim sqlCom1 As New OleDbCommand("Select ShiftId From Shifts Where  RecordStatus = 1 and ShiftType='Shift' and (ShiftFName=  ? or ShiftSName=  ?) and ShiftId <> " & objShift.ShiftId & "")
            sqlCom1.Parameters.AddWithValue("?", Trim(objShift.ShiftFullName))
            sqlCom1.Parameters.AddWithValue("?", Trim(objShift.ShiftShortName))

            dt1 = New DataTable
            MyTableFill(sqlCom1, dt1)
            If dt1.Rows.Count > 0 Then
                ValidateShift = "Shift Full Name or Shift Short Name already exists."
                Exit Function
            End If

        Catch ex As Exception
            ' A database failure comes back as the message, so the caller stops just as it would
            ' for invalid input.
            ValidateShift = ex.Message
            Exit Function
        Finally
            UnloadDB(False)
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Pins each clock time to today or tomorrow so that comparisons and DateDiff work across
    ''' midnight. The resulting DateTimes are written onto objShift for the caller to use. Times are
    ''' compared as zero-padded 24-hour "HH:mm" strings, whose text order matches time order, e.g.
    ''' "09:30" &lt; "18:00". Returns "" or the first failing message.
    ''' </summary>
    Private Shared Function CheckShift(ByRef objShift As Shift) As String
        Dim shiftBT, shiftET As String
        shiftBT = CDate(objShift.ShiftBeginTime).ToString("HH:mm")
        shiftET = CDate(objShift.ShiftEndTime).ToString("HH:mm")

        ' Validation rejects equal clock times, so begin and end never fall to the Else branch
        ' as the same time.
        If shiftBT < shiftET Then
            ' Day shift: both ends fall today. Round-tripping through "yyyy-MM-dd HH:mm" drops any
            ' seconds.
            objShift.ShiftBeginDateTime = CDate(CDate(DateAndTime.Today & " " & objShift.ShiftBeginTime).ToString("yyyy-MM-dd HH:mm"))
            objShift.ShiftEndDateTime = CDate(CDate(DateAndTime.Today & " " & objShift.ShiftEndTime).ToString("yyyy-MM-dd HH:mm"))
        Else
            ' Overnight shift: for 22:00 to 06:00, "22:00" is not less than "06:00", so the end
            ' goes to tomorrow, eight hours after the begin.
            objShift.ShiftBeginDateTime = CDate(CDate(DateAndTime.Today & " " & objShift.ShiftBeginTime).ToString("yyyy-MM-dd HH:mm"))
            objShift.ShiftEndDateTime = CDate(CDate(DateAdd(DateInterval.Day, 1, DateAndTime.Today) & " " & objShift.ShiftEndTime).ToString("yyyy-MM-dd HH:mm"))
        End If

        Dim break1BT, break1ET As String
        Dim break2BT, break2ET As String
        If objShift.Break1 = True Then
            break1BT = CDate(objShift.Break1BeginTime).ToString("HH:mm")
            break1ET = CDate(objShift.Break1EndTime).ToString("HH:mm")

            ' In a day shift the breaks are pinned to today as well, so a break that crosses
            ' midnight ends before it begins and fails the order check below.
            If shiftBT < shiftET Then
                objShift.Break1BeginDateTime = CDate(CDate(DateAndTime.Today & " " & objShift.Break1BeginTime).ToString("yyyy-MM-dd HH:mm"))
                objShift.Break1EndDateTime = CDate(CDate(DateAndTime.Today & " " & objShift.Break1EndTime).ToString("yyyy-MM-dd HH:mm"))
            ElseIf break1BT > shiftBT Then
                If break1BT < break1ET Then
                    objShift.Break1BeginDateTime = CDate(CDate(DateAndTime.Today & " " & objShift.Break1BeginTime).ToString("yyyy-MM-dd HH:mm"))
                    objShift.Break1EndDateTime = CDate(CDate(DateAndTime.Today & " " & objShift.Break1EndTime).ToString("yyyy-MM-dd HH:mm"))
                Else
                    objShift.Break1BeginDateTime = CDate(CDate(DateAndTime.Today & " " & objShift.Break1BeginTime).ToString("yyyy-MM-dd HH:mm"))
                    objShift.Break1EndDateTime = CDate(CDate(DateAdd(DateInterval.Day, 1, DateAndTime.Today) & " " & objShift.Break1EndTime).ToString("yyyy-MM-dd HH:mm"))
                End If
            Else
                ' A break starting at or before the shift's begin clock time is taken as after
                ' midnight. A 02:00 to 02:30 break is pinned to tomorrow and so lies between 22:00
                ' today and 06:00 tomorrow.
                objShift.Break1BeginDateTime = CDate(CDate(DateAdd(DateInterval.Day, 1, DateAndTime.Today) & " " & objShift.Break1BeginTime).ToString("yyyy-MM-dd HH:mm"))
                objShift.Break1EndDateTime = CDate(CDate(DateAdd(DateInterval.Day, 1, DateAndTime.Today) & " " & objShift.Break1EndTime).ToString("yyyy-MM-dd HH:mm"))
            End If
            If objShift.Break1BeginDateTime >= objShift.Break1EndDateTime Then
                CheckShift = "Break1 Begin Time should be less Than Break1 EndTime."
                Exit Function
            End If

            ' The comparisons are strict, so a break cannot start exactly at the shift's begin or
            ' end.
            If objShift.Break1BeginDateTime <= objShift.ShiftBeginDateTime Or objShift.Break1BeginDateTime >= objShift.ShiftEndDateTime Then
                CheckShift = "Break1 Begin Time should be in between Shift time."
                Exit Function
            End If
            If objShift.Break1EndDateTime <= objShift.ShiftBeginDateTime Or objShift.Break1EndDateTime >= objShift.ShiftEndDateTime Then
                CheckShift = "Break1 End Time should be in between Shift time."
                Exit Function
            End If
        End If

        If objShift.Break2 = True Then
            ' Break2 is pinned to today or tomorrow by the same rules as Break1.
            break2BT = CDate(objShift.Break2BeginTime).ToString("HH:mm")
            break2ET = CDate(objShift.Break2EndTime).ToString("HH:mm")
            If shiftBT < shiftET Then
                objShift.Break2BeginDateTime = CDate(CDate(DateAndTime.Today & " " & objShift.Break2BeginTime).ToString("yyyy-MM-dd HH:mm"))
                objShift.Break2EndDateTime = CDate(CDate(DateAndTime.Today & " " & objShift.Break2EndTime).ToString("yyyy-MM-dd HH:mm"))
            ElseIf break2BT > shiftBT Then
                If break2BT < break2ET Then
                    objShift.Break2BeginDateTime = CDate(CDate(DateAndTime.Today & " " & objShift.Break2BeginTime).ToString("yyyy-MM-dd HH:mm"))
                    objShift.Break2EndDateTime = CDate(CDate(DateAndTime.Today & " " & objShift.Break2EndTime).ToString("yyyy-MM-dd HH:mm"))
                Else
                    objShift.Break2BeginDateTime = CDate(CDate(DateAndTime.Today & " " & objShift.Break2BeginTime).ToString("yyyy-MM-dd HH:mm"))
                    objShift.Break2EndDateTime = CDate(CDate(DateAdd(DateInterval.Day, 1, DateAndTime.Today) & " " & objShift.Break2EndTime).ToString("yyyy-MM-dd HH:mm"))
                End If
            Else
                objShift.Break2BeginDateTime = CDate(CDate(DateAdd(DateInterval.Day, 1, DateAndTime.Today) & " " & objShift.Break2BeginTime).ToString("yyyy-MM-dd HH:mm"))
                objShift.Break2EndDateTime = CDate(CDate(DateAdd(DateInterval.Day, 1, DateAndTime.Today) & " " & objShift.Break2EndTime).ToString("yyyy-MM-dd HH:mm"))
            End If
            ' Break2 must start after Break1 ends. When Break1 is off, it must start after the
            ' shift begins.
            If objShift.Break2BeginDateTime <= If(objShift.Break1 = True, objShift.Break1EndDateTime, objShift.ShiftBeginDateTime) Or objShift.Break2BeginDateTime >= objShift.ShiftEndDateTime Then
                CheckShift = "Break2 Begin Time  should be in between Break1 End Time and Shift End Time."
                Exit Function
            End If
            If objShift.Break2EndDateTime <= If(objShift.Break1 = True, objShift.Break1EndDateTime, objShift.ShiftBeginDateTime) Or objShift.Break2EndDateTime >= objShift.ShiftEndDateTime Then
                CheckShift = "Break2 End Time should be in between Break1 End Time and Shift End Time."
                Exit Function
            End If
            ' For Break2 the order check comes after the placement checks, the reverse of Break1,
            ' so a reversed Break2 may report a placement message first.
            If objShift.Break2BeginDateTime >= objShift.Break2EndDateTime Then
                CheckShift = "Break2 Begin Time  should be less Than Break2 EndTime."
                Exit Function
            End If

        End If

        Return ""
    End Function
#End Region

End Class
End Namespace
