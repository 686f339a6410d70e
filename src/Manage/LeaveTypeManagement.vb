' Keeps the LeaveTypes table in step with LeaveType objects: it adds, updates, soft-deletes,
' validates and reads leave types. Each shared method calls SetupDB, runs one or more OleDb
' commands and then calls UnloadDB. AddLeaveType and UpdateLeaveType first call ValidateLeaveType,
' and any non-empty message from it stops the write before the database is touched. Deletion sets
' RecordStatus=0 instead of removing the row, so five of the six readers filter on RecordStatus=1.
' Caught exceptions are reported through objError.Message, which callers compare with "" to detect
' failure.
Imports System.Data
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Utilities.CommonFunctions

Namespace Manage
    Public Class LeaveTypeManagement
        Inherits DatabaseConnection

        ''' <summary>
        ''' Inserts a new leave type and then writes the generated id back into objLeaveType, which
        ''' the caller gets through ByRef.
        ''' </summary>
        Public Shared Sub AddLeaveType(ByRef objLeaveType As LeaveType, ByRef objError As ErrorObj)
            objError.Message = ValidateLeaveType(objLeaveType)
            ' Returns with the validation message already in objError, so SetupDB has not been
            ' called and nothing needs unloading.
            If Not objError.Message = "" Then Exit Sub
            Try
                SetupDB()
                ' OleDb binds ? markers by position and ignores parameter names, so the
                ' AddWithValue calls below must follow the marker order exactly. CarryForwardLimit
                ' is not a marker but is inlined as a quoted literal through CInt, which leaves
                ' nine markers for nine parameters. CInt rounds a fractional value with ties going
                ' to even, so 2.5 becomes 2.
                Dim sqlQuery As String = "Insert into LeaveTypes(LeaveTypeFName,LeaveTypeSName,Gender,ConsiderWeeklyOff,ConsiderHoliday,MarkedAs,CarryForwardLimit,YearlyLimit,Description,IsAllowNegativeBalance) values(?,?,?,?,?,?,'" & CInt(objLeaveType.CarryforwardLimit) & "',?,?,?)"
                Dim objOLDCommand As New OleDbCommand(sqlQuery)
                objOLDCommand.Parameters.AddWithValue("@LeaveTypeFName", Trim(objLeaveType.LeaveTypeFName))
                objOLDCommand.Parameters.AddWithValue("@LeaveTypeSName", Trim(objLeaveType.LeaveTypeSName))
                ' If(x, "") turns Nothing into an empty string, so the parameter always has a
                ' value to bind.
                objOLDCommand.Parameters.AddWithValue("@Gender", If(objLeaveType.Gender, ""))
                objOLDCommand.Parameters.AddWithValue("@ConsiderWeeklyOff", objLeaveType.ConsiderWeeklyOff)
                objOLDCommand.Parameters.AddWithValue("@ConsiderHoliday", objLeaveType.ConsiderHoliday)
                objOLDCommand.Parameters.AddWithValue("@MarkedAs", If(objLeaveType.MarkedAs, ""))
                objOLDCommand.Parameters.AddWithValue("@YearlyLimit", If(objLeaveType.YearlyLimit, ""))
                objOLDCommand.Parameters.AddWithValue("@Description", If(objLeaveType.Description, ""))
                objOLDCommand.Parameters.AddWithValue("@IsAllowNegativeBalance", objLeaveType.IsAllowNegativeBalance)
                MyExecuteNonQuery(objOLDCommand)
                ' After the insert, the LeaveTypeId of the row with these names is read back as
                ' the id of the new row and written into the caller's object.
                Dim objOleDbCommand As New OleDbCommand("Select max(LeaveTypeId) as LeaveTypeId From LeaveTypes Where LeaveTypeFName=? and LeaveTypeSName=?")
                ' The names are trimmed the same way as in the insert, so the lookup compares
                ' against the text that was actually stored.
                objOleDbCommand.Parameters.AddWithValue("@LeaveTypeFName", Trim(objLeaveType.LeaveTypeFName))
                objOleDbCommand.Parameters.AddWithValue("@LeaveTypeSName", Trim(objLeaveType.LeaveTypeSName))
                Dim DTlt As New DataTable
                MyTableFill(objOleDbCommand, DTlt)
                If DTlt.Rows.Count > 0 Then
                    ' When no row comes back, LeaveTypeId keeps whatever value the caller passed
                    ' in.
                    objLeaveType.LeaveTypeId = DTlt.Rows(0)("LeaveTypeId")
                End If

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Rewrites every editable column of the row whose id is objLeaveType.LeaveTypeId, after
        ''' the same validation that AddLeaveType uses.
        ''' </summary>
        Public Shared Sub UpdateLeaveType(ByRef objLeaveType As LeaveType, ByRef objError As ErrorObj)
            objError.Message = ValidateLeaveType(objLeaveType)
            If Not objError.Message = "" Then Exit Sub
            Try
                SetupDB()
                ' Here the marker order differs from the insert, with YearlyLimit third and Gender
                ' fourth, and the parameters below follow this order. The id is inlined. If no row
                ' has that id, nothing changes and no error is reported.
                Dim sqlQuery As String = "Update  LeaveTypes set LeaveTypeFName=?, LeaveTypeSName=?,YearlyLimit=?,Gender=?,CarryForwardLimit='" & CInt(objLeaveType.CarryforwardLimit) & "', ConsiderWeeklyOff=?, ConsiderHoliday=?, MarkedAs=?,Description=?,IsAllowNegativeBalance=? where LeaveTypeId=" & CInt(objLeaveType.LeaveTypeId) & ""
                Dim objOLDCommand As New OleDbCommand(sqlQuery)
                objOLDCommand.Parameters.AddWithValue("@LeaveTypeFName", Trim(objLeaveType.LeaveTypeFName))
                objOLDCommand.Parameters.AddWithValue("@LeaveTypeSName", Trim(objLeaveType.LeaveTypeSName))
                objOLDCommand.Parameters.AddWithValue("@YearlyLimit", If(objLeaveType.YearlyLimit, ""))
                objOLDCommand.Parameters.AddWithValue("@Gender", If(objLeaveType.Gender, ""))
                objOLDCommand.Parameters.AddWithValue("@ConsiderWeeklyOff", objLeaveType.ConsiderWeeklyOff)
                objOLDCommand.Parameters.AddWithValue("@ConsiderHoliday", objLeaveType.ConsiderHoliday)
                objOLDCommand.Parameters.AddWithValue("@MarkedAs", If(objLeaveType.MarkedAs, ""))
                objOLDCommand.Parameters.AddWithValue("@Description", If(objLeaveType.Description, ""))
                objOLDCommand.Parameters.AddWithValue("@IsAllowNegativeBalance", objLeaveType.IsAllowNegativeBalance)
                MyExecuteNonQuery(objOLDCommand)

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Deletes a leave type only when no LeaveEntries rows refer to it.
        ''' </summary>
        Public Shared Sub DeleteLeaveType(ByRef LeaveTypeId As Integer, ByRef objError As ErrorObj)
            Try
                SetupDB()
                Dim objOleDbCommand As New System.Data.OleDb.OleDbCommand("select 1 as LeaveEntryStatus From LeaveEntries where LeaveTypeId= " & LeaveTypeId & "")
                Dim DTCheck As New DataTable
                MyTableFill(objOleDbCommand, DTCheck)
                ' A single referencing entry is enough to refuse. Exit Sub inside the Try still
                ' runs the Finally block, so UnloadDB is called.
                If DTCheck.Rows.Count > 0 Then
                    objError.Message = "You Can't delete.LeaveEntries exists for  selected LeaveType."
                    Exit Sub
                End If
                ' This is a soft delete. The row stays in the table, and both names get a del_
                ' prefix, so "CL" becomes "del_CL". Because of the prefix, the name-based id
                ' lookup in AddLeaveType, which ignores RecordStatus, cannot match a deleted row
                ' when "CL" is added again.
                Dim sqlQuery As New System.Data.OleDb.OleDbCommand("Update LeaveTypes set RecordStatus=0 , LeaveTypeFName= 'del_'+ LeaveTypeFName, LeaveTypeSName= 'del_'+ LeaveTypeSName where LeaveTypeId= " & LeaveTypeId & "")
                MyExecuteNonQuery(sqlQuery)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Builds id and short-name pairs for active leave types, ordered by id.
        ''' </summary>
        Public Shared Sub GetLeaveTypeNamesList(ByRef objLeaveTypeList As ArrayList, ByRef objError As ErrorObj)
            Try
                SetupDB()
                Dim objOleDbCommand As New System.Data.OleDb.OleDbCommand()
                objOleDbCommand.CommandText = "select * from LeaveTypes where Recordstatus=1 order by LeaveTypeId"
                Dim DT As New DataTable
                MyTableFill(objOleDbCommand, DT)
                Dim i As Integer
                For i = 0 To DT.Rows.Count - 1
                    Dim objRecordList As New RecordList
                    objRecordList.Id = DT.Rows(i)("LeaveTypeId")
                    objRecordList.Name = DT.Rows(i)("LeaveTypeSName")
                    ' Entries are appended, so anything already in the caller's list is kept.
                    objLeaveTypeList.Add(objRecordList)
                    objRecordList = Nothing
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Unlike GetLeaveTypeNamesList, this reads every row with no RecordStatus filter and no
        ''' ordering. Soft-deleted types therefore appear with their del_ short names.
        ''' </summary>
        Public Shared Sub GetAllLeaveTypeList(ByRef objLeaveTypeList As ArrayList, ByRef objError As ErrorObj)
            Try
                SetupDB()
                Dim objOleDbCommand As New System.Data.OleDb.OleDbCommand()
                objOleDbCommand.CommandText = "select * from LeaveTypes"
                Dim DT As New DataTable
                MyTableFill(objOleDbCommand, DT)
                Dim i As Integer
                For i = 0 To DT.Rows.Count - 1
                    Dim objRecordList As New RecordList
                    objRecordList.Id = DT.Rows(i)("LeaveTypeId")
                    objRecordList.Name = DT.Rows(i)("LeaveTypeSName")
                    objLeaveTypeList.Add(objRecordList)
                    objRecordList = Nothing
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Fills objLeaveType from the active row whose id it already holds.
        ''' </summary>
        Public Shared Sub GetLeaveTypeDetailsById(ByRef objLeaveType As LeaveType, ByRef objError As ErrorObj)
            Try
                SetupDB()
                Dim objOleDbCommand As New System.Data.OleDb.OleDbCommand()
                objOleDbCommand.CommandText = "select * from LeaveTypes where Recordstatus=1 and LeaveTypeId= " & objLeaveType.LeaveTypeId & ""
                Dim DT As New DataTable
                MyTableFill(objOleDbCommand, DT)
                ' When no active row matches, the object is left unchanged and objError.Message
                ' stays as it was.
                If DT.Rows.Count > 0 Then
                    objLeaveType.LeaveTypeFName = DT.Rows(0)("LeaveTypeFName")
                    objLeaveType.LeaveTypeSName = DT.Rows(0)("LeaveTypeSName")
                    objLeaveType.Gender = DT.Rows(0)("Gender")
                    objLeaveType.YearlyLimit = DT.Rows(0)("YearlyLimit")
                    ' Only Description goes through ToString, which turns a DBNull into "". A
                    ' DBNull in the other columns fails the assignment, and the Catch reports that
                    ' failure through objError.Message.
                    objLeaveType.Description = DT.Rows(0)("Description").ToString()
                    objLeaveType.CarryforwardLimit = DT.Rows(0)("CarryForwardLimit")
                    objLeaveType.ConsiderHoliday = DT.Rows(0)("ConsiderHoliday")
                    objLeaveType.ConsiderWeeklyOff = DT.Rows(0)("ConsiderWeeklyOff")
                    objLeaveType.MarkedAs = DT.Rows(0)("MarkedAs")
                    objLeaveType.IsAllowNegativeBalance = DT.Rows(0)("IsAllowNegativeBalance")


                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Looks up the id of the active leave type with the given short name. A result of 0 means
        ''' no match was found.
        ''' </summary>
        Public Shared Sub getLeaveTypeIdbyLeaveTypeSName(ByVal objLeaveType As LeaveType, ByRef objError As ErrorObj)
            objLeaveType.LeaveTypeId = 0
            ' Replaces the caller's ErrorObj with a fresh one (the parameter is ByRef), so any
            ' earlier message is discarded.
            objError = New ErrorObj
            objError.Message = ""
            Try
                SetupDB()
                Dim objOleDbCommand As New OleDbCommand("Select LeaveTypeId From LeaveTypes Where LeaveTypeSName=?  and RecordStatus=1 ")
                objOleDbCommand.Parameters.AddWithValue("@LeaveTypeSName", Trim(objLeaveType.LeaveTypeSName))
                Dim DT As New DataTable
                MyTableFill(objOleDbCommand, DT)
                If DT.Rows.Count > 0 Then
                    objLeaveType.LeaveTypeId = DT.Rows(0)("LeaveTypeId")
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
            ' UnloadDB runs after the Try rather than in a Finally block. It is still reached
            ' because the Catch handles every exception.
            UnloadDB()
        End Sub
        ''' <summary>
        ''' Returns the active leave types as the default view of the filled table, sorted by short
        ''' name.
        ''' </summary>
        Public Shared Sub GetLeaveTypeDetails(ByRef objdataView As DataView, ByRef objError As ErrorObj)
            Try
                SetupDB()
                Dim objOleDbCommand As New System.Data.OleDb.OleDbCommand
                objOleDbCommand.CommandText = "select * from LeaveTypes where Recordstatus=1 order by LeaveTypeSName "
                Dim DS As New DataSet
                MyFill(objOleDbCommand, DS)
                objdataView = DS.Tables(0).DefaultView

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(True)
            End Try
        End Sub
        ''' <summary>
        ''' Returns the first failing check's message, or "" when all checks pass. The checks run in
        ''' order, so only one problem is reported per call.
        ''' </summary>
        Public Shared Function ValidateLeaveType(ByVal ObjLeaveType As LeaveType) As String
            If Trim(ObjLeaveType.LeaveTypeFName) = "" Then
                Return "Please enter Leave Type Full Name."
            End If
            If Trim(ObjLeaveType.LeaveTypeSName) = "" Then
                Return "Please enter Leave Type Short Name."
            End If
            ' Length is measured on the untrimmed text, while the emptiness checks above use Trim.
            ' A full name of exactly 250 characters passes.
            If Len(ObjLeaveType.LeaveTypeFName) > 250 Then
                Return "Please enter Leave Type Full Name with less than 250 characters."
            End If
            If Len(ObjLeaveType.LeaveTypeSName) > 50 Then
                Return "Please enter Leave Type Short Name with less than 50 characters."
            End If
            ' In VB, Nothing = "" is True, so a Gender of Nothing is also rejected here.
            If ObjLeaveType.Gender = "" Then
                Return "Please Select Gender Type."
            End If
            If CheckSpecialCharacters(ObjLeaveType.LeaveTypeFName) Then
                Return "Special characters are not allowed. [  ] ' ! @ % # + = - : ( ) / ,"
            End If
            If CheckSpecialCharacters(ObjLeaveType.LeaveTypeSName) Then
                Return "Special characters are not allowed. [  ] ' ! @ % # + = - : ( ) / ,"
            End If
            If Not ValidateNumeric(ObjLeaveType.YearlyLimit) Then
                Return "Yearly Limits Should be Numeric only."
            End If
            If Not ValidateNumeric(ObjLeaveType.CarryforwardLimit) Then
                Return "Carry forward Limit  Should be Numeric only."
            End If
            Try
                SetupDB()
                Dim DT As New DataTable
                ' A row counts as a duplicate when it is active and matches either name. Excluding
                ' LeaveTypeId lets an update keep its own unchanged names.
                Dim objOleDbCommand As New OleDbCommand("Select LeaveTypeId From LeaveTypes Where (LeaveTypeFName=  ? or LeaveTypeSName=  ?) and LeaveTypeId <> " & ObjLeaveType.LeaveTypeId & "  and RecordStatus=1 ")
                objOleDbCommand.Parameters.AddWithValue("@LeaveTypeFName", Trim(ObjLeaveType.LeaveTypeFName))
                objOleDbCommand.Parameters.AddWithValue("@LeaveTypeSName", Trim(ObjLeaveType.LeaveTypeSName))
                MyTableFill(objOleDbCommand, DT)
                If DT.Rows.Count > 0 Then
                    Return "LeaveType Full Name or LeaveType Short Name already exists"
                End If
            Catch ex As Exception
                ' The database error text becomes the validation message, which stops the add or
                ' update. The Finally block runs UnloadDB before the value is returned.
                Return ex.Message
            Finally
                UnloadDB()
            End Try
            Return ""
        End Function

    End Class
End Namespace
