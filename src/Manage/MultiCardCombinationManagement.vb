' Stores and maintains multi-card combinations: rules that name a controller door and up to five
' groups, with a person count of 2 to 5 for that door. ValidateMultiCardCombination is the shared
' gate: add and update call it first and stop before touching the database if it returns any text.
' Every database method calls setupDB before its query and UnloadDB in Finally. Failures come back
' as a message string, either as the validation result or in objError.Message. Records are never
' physically removed: delete clears RecordStatus, and every read filters on RecordStatus = 1.
#Region "Imports"
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data.Common
Imports System.Data.OleDb
#End Region


Namespace Manage
''' <summary>
''' Plain holder with four public fields (an id string, a byte array, a type and a name); it has no
''' behaviour of its own.
''' </summary>
Public Class QueryParameter
    Public mId As String
    Public mBytes As Byte()
    Public ParameterType As String
    Public ParameterName As String
End Class

''' <summary>
''' Flat record of attendance, shift, leave and special-entry values, each kept in a private backing
''' field. All values are strings, including dates and times, except LeaveEntryId, EmployeeId and
''' SpecialEntryId, which are Integer and so default to 0 when never set.
''' </summary>
Public Class EmployeeObj
    Private memployeeCode As String
    Public Property EmployeeCode() As String
        Get
            Return memployeeCode
        End Get
        Set(ByVal value As String)
            memployeeCode = value
        End Set
    End Property

    Private memployeeName As String
    Public Property EmployeeName() As String
        Get
            Return memployeeName
        End Get
        Set(ByVal value As String)
            memployeeName = value
        End Set
    End Property

    Private mcompanyName As String
    Public Property CompanyName() As String
        Get
            Return mcompanyName
        End Get
        Set(ByVal value As String)
            mcompanyName = value
        End Set
    End Property

    Private mdepartmentName As String
    Public Property DepartmentName() As String

        Get
            Return mdepartmentName
        End Get
        Set(ByVal value As String)
            mdepartmentName = value
        End Set
    End Property

    Private mdesignationName As String
    Public Property DesignationName() As String
        Get
            Return mdesignationName
        End Get
        Set(ByVal value As String)
            mdesignationName = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as text, so any date parsing or formatting is up to the code that fills or reads this
    ''' property.
    ''' </summary>
    Private mattendanceDate As String
    Public Property AttendanceDate() As String
        Get
            Return mattendanceDate
        End Get
        Set(ByVal value As String)
            mattendanceDate = value
        End Set
    End Property

    Private mstatus As String
    Public Property Status() As String
        Get
            Return mstatus
        End Get
        Set(ByVal value As String)
            mstatus = value
        End Set
    End Property

    Private minTime As String
    Public Property InTime() As String
        Get
            Return minTime
        End Get
        Set(ByVal value As String)
            minTime = value
        End Set
    End Property

    Private moutTime As String
    Public Property OutTime() As String
        Get
            Return moutTime
        End Get
        Set(ByVal value As String)
            moutTime = value
        End Set
    End Property

    Private mduration As String
    Public Property Duration() As String
        Get
            Return mduration
        End Get
        Set(ByVal value As String)
            mduration = value
        End Set
    End Property

    Private mshift As String
    Public Property Shift() As String
        Get
            Return mshift
        End Get
        Set(ByVal value As String)
            mshift = value
        End Set
    End Property

    Private mLogDateTime As String
    Public Property LogDateTime() As String
        Get
            Return mLogDateTime
        End Get
        Set(ByVal value As String)
            mLogDateTime = value
        End Set
    End Property

    Private mDirection As String
    Public Property Direction() As String
        Get
            Return mDirection
        End Get
        Set(ByVal value As String)
            mDirection = value
        End Set
    End Property

    Private mShiftCode As String
    Public Property ShiftCode() As String
        Get
            Return mShiftCode
        End Get
        Set(ByVal value As String)
            mShiftCode = value
        End Set
    End Property

    Private mShiftType As String
    Public Property ShiftType() As String
        Get
            Return mShiftType
        End Get
        Set(ByVal value As String)
            mShiftType = value
        End Set
    End Property


    Private mFromDate As String
    Public Property FromDate() As String
        Get
            Return mFromDate
        End Get
        Set(ByVal value As String)
            mFromDate = value
        End Set
    End Property

    Private mToDate As String
    Public Property ToDate() As String
        Get
            Return mToDate
        End Get
        Set(ByVal value As String)
            mToDate = value
        End Set
    End Property

    Private mLeaveTypeId As String
    Public Property LeaveTypeId() As String
        Get
            Return mLeaveTypeId
        End Get
        Set(ByVal value As String)
            mLeaveTypeId = value
        End Set
    End Property

    Private mLeaveTypeCode As String
    Public Property LeaveTypeCode() As String
        Get
            Return mLeaveTypeCode
        End Get
        Set(ByVal value As String)
            mLeaveTypeCode = value
        End Set
    End Property

    Private mLeaveStatus As String
    Public Property LeaveStatus() As String
        Get
            Return mLeaveStatus
        End Get
        Set(ByVal value As String)
            mLeaveStatus = value
        End Set
    End Property

    Private mIsApproved As String
    Public Property IsApproved() As String
        Get
            Return mIsApproved
        End Get
        Set(ByVal value As String)
            mIsApproved = value
        End Set
    End Property

    Private mRemarks As String
    Public Property Remarks() As String
        Get
            Return mRemarks
        End Get
        Set(ByVal value As String)
            mRemarks = value
        End Set
    End Property

    Private mActualLeaves As String
    Public Property ActualLeaves() As String
        Get
            Return mActualLeaves
        End Get
        Set(ByVal value As String)
            mActualLeaves = value
        End Set
    End Property

    Private mLeaveYear As String
    Public Property LeaveYear() As String
        Get
            Return mLeaveYear
        End Get
        Set(ByVal value As String)
            mLeaveYear = value
        End Set
    End Property

    Private mLeaveTaken As String
    Public Property LeaveTaken() As String
        Get
            Return mLeaveTaken
        End Get
        Set(ByVal value As String)
            mLeaveTaken = value
        End Set
    End Property
    Private mLeaveBalance As String
    Public Property LeaveBalance() As String
        Get
            Return mLeaveBalance
        End Get
        Set(ByVal value As String)
            mLeaveBalance = value
        End Set
    End Property

    ''' <summary>
    ''' Integer ids start at 0 on a new instance, so 0 can't be told apart from an id that was never
    ''' assigned.
    ''' </summary>
    Private mLeaveEntryId As Integer
    Public Property LeaveEntryId() As Integer
        Get
            Return mLeaveEntryId
        End Get
        Set(ByVal value As Integer)
            mLeaveEntryId = value
        End Set
    End Property

    Private mEmployeeId As Integer
    Public Property EmployeeId() As Integer
        Get
            Return mEmployeeId
        End Get
        Set(ByVal value As Integer)
            mEmployeeId = value
        End Set
    End Property

    Private mSpecialEntryId As Integer
    Public Property SpecialEntryId() As Integer
        Get
            Return mSpecialEntryId
        End Get
        Set(ByVal value As Integer)
            mSpecialEntryId = value
        End Set
    End Property

    Private mBeginTime As String
    Public Property BeginTime() As String
        Get
            Return mBeginTime
        End Get
        Set(ByVal value As String)
            mBeginTime = value
        End Set
    End Property

    Private mEndTime As String
    Public Property EndTime() As String
        Get
            Return mEndTime
        End Get
        Set(ByVal value As String)
            mEndTime = value
        End Set
    End Property

    Private mBeginTime2 As String
    Public Property BeginTime2() As String
        Get
            Return mBeginTime2
        End Get
        Set(ByVal value As String)
            mBeginTime2 = value
        End Set
    End Property

    Private mEndTime2 As String
    Public Property EndTime2() As String
        Get
            Return mEndTime2
        End Get
        Set(ByVal value As String)
            mEndTime2 = value
        End Set
    End Property


    Private mApprovedBy As String
    Public Property ApprovedBy() As String
        Get
            Return mApprovedBy
        End Get
        Set(ByVal value As String)
            mApprovedBy = value
        End Set
    End Property

    Private mSpecialType As String
    Public Property SpecialType() As String
        Get
            Return mSpecialType
        End Get
        Set(ByVal value As String)
            mSpecialType = value
        End Set
    End Property

    Private mCreatedDate As String
    Public Property CreatedDate() As String
        Get
            Return mCreatedDate
        End Get
        Set(ByVal value As String)
            mCreatedDate = value
        End Set
    End Property
End Class
	
 

    ''' <summary>
    ''' Every method is Shared and works on MultiCardCombination and ErrorObj instances passed in by
    ''' the caller, so the class keeps no per-instance state.
    ''' </summary>
    Public Class MultiCardCombinationManagement
        Inherits DatabaseConnection

#Region "Public Methods"

        ''' <summary>
        ''' Returns an empty string when the combination is valid, otherwise the first failing
        ''' rule's message. The checks run in order and stop at the first failure, so a blank name
        ''' is reported even if the person count is also out of range.
        ''' </summary>
        Public Shared Function ValidateMultiCardCombination(ByVal objMultiCardCombination As MultiCardCombination) As String
            Dim myTable As DataTable
            Dim cmd As OleDbCommand
            ' A name of only spaces trims to empty and is rejected here, before the length check.
            If (Trim(objMultiCardCombination.MultiCardCombinationName) = "") Then
                Return "Please enter Multi Card Group Name."
            ElseIf (Len(objMultiCardCombination.MultiCardCombinationName) > 50) Then
                Return "Please enter  Multi Card Combination Name with less than 50 characters."
            ElseIf (objMultiCardCombination.TotalGroupCount = 0) Then
                Return "No group exists."
            ElseIf (objMultiCardCombination.PersonCount < 2) Then
                Return "Atleast 2 Persons can open the door at the same time."
            ElseIf (objMultiCardCombination.PersonCount > 5) Then
                Return "Atmost 5 Persons can open the door at the same time."
            End If
            ' The database is only reached once every field rule has passed, so an invalid object
            ' never opens a connection.
            Try
                setupDB()
                ' Looks for another active row with the same name. Excluding the object's own id
                ' lets an update keep its current name. Only RecordStatus = 1 rows count, so
                ' deleted rows never block a name.
                cmd = New OleDbCommand("Select MultiCardCombinationId From MultiCardCombinations where MultiCardCombinationName=? and MultiCardCombinationId <>" & objMultiCardCombination.MultiCardCombinationId & " and  RecordStatus = 1")
                cmd.Parameters.AddWithValue("@MultiCardCombinationName", Trim(objMultiCardCombination.MultiCardCombinationName))
                myTable = New DataTable
                MyTableFill(cmd, myTable)
                If (myTable.Rows.Count > 0) Then
                    Return "Multi Card Combination already exists."
                End If
            Catch ex As Exception
                Return ex.Message
            Finally
                ' Runs on every path after the Try starts, including the early Return for a
                ' duplicate name.
                UnloadDB()
            End Try
            Return ""
        End Function


        ''' <summary>
        ''' Validates, inserts a new active row, then writes the new id back into the ByRef object,
        ''' so the caller can go straight on to reading or updating it. Errors are reported only
        ''' through objError.Message.
        ''' </summary>
        Public Shared Sub AddMultiCardCombination(ByRef objMultiCardCombination As MultiCardCombination, ByRef objError As ErrorObj)
            Dim cmd As OleDbCommand
            Dim myTable As DataTable
            Dim strQuery As String
            objError.Message = ValidateMultiCardCombination(objMultiCardCombination)
            ' Any validation message ends the call here; the message is already in objError for
            ' the caller.
            If (objError.Message <> "") Then Return
            Try
                setupDB()
                ' OleDb binds ? placeholders by position, not by the @ names, so the AddWithValue
                ' calls below must stay in the same order as this column list. RecordStatus is
                ' fixed at 1, so a new row is active at once.
                strQuery = "Insert into MultiCardCombinations(MultiCardCombinationName,ControllerId,DoorId,Group1,Group2,Group3,Group4,Group5,RecordStatus)" & _
                " values(?,?,?,?,?,?,?,?,1)"
                cmd = New OleDbCommand(strQuery)
                cmd.Parameters.AddWithValue("@MultiCardCombinationName", Trim(objMultiCardCombination.MultiCardCombinationName))
                cmd.Parameters.AddWithValue("@ControllerId", objMultiCardCombination.ControllerId)
                cmd.Parameters.AddWithValue("@DoorId", objMultiCardCombination.DoorId)
                cmd.Parameters.AddWithValue("@Group1", objMultiCardCombination.Group1)
                cmd.Parameters.AddWithValue("@Group2", objMultiCardCombination.Group2)
                cmd.Parameters.AddWithValue("@Group3", objMultiCardCombination.Group3)
                cmd.Parameters.AddWithValue("@Group4", objMultiCardCombination.Group4)
                cmd.Parameters.AddWithValue("@Group5", objMultiCardCombination.Group5)
                MyExecuteNonQuery(cmd)
                ' The new id is taken as the largest MultiCardCombinationId in the table, deleted
                ' rows included. For example, with ids 3, 7 and 9 already present and the new row
                ' stored as 10, the object receives 10.
                cmd = New OleDbCommand("Select max(MultiCardCombinationId) as MultiCardCombinationId From MultiCardCombinations")
                myTable = New DataTable
                MyTableFill(cmd, myTable)
                ' If no row comes back, the object keeps whatever id it had before the insert.
                If myTable.Rows.Count > 0 Then
                    objMultiCardCombination.MultiCardCombinationId = myTable.Rows(0).Item("MultiCardCombinationId")
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Same validation as add, then overwrites name, controller, door and all five groups of
        ''' the row whose id matches the object; RecordStatus is left as it is.
        ''' </summary>
        Public Shared Sub UpdateMultiCardCombination(ByRef objMultiCardCombination As MultiCardCombination, ByRef objError As ErrorObj)
            Dim cmd As OleDbCommand
            Dim strquery As String
            objError.Message = ValidateMultiCardCombination(objMultiCardCombination)
            ' The duplicate check excludes this object's own id, so saving an unchanged name
            ' passes.
            If (objError.Message <> "") Then Return
            Try
                setupDB()
                ' Placeholders are positional, so the id parameter must stay last to match the
                ' WHERE clause.
                strquery = "Update MultiCardCombinations set MultiCardCombinationName=?,ControllerId=?,DoorId=?,Group1=?,Group2=?,Group3=?,Group4=?,Group5=? where MultiCardCombinationId=?"
                cmd = New OleDbCommand(strquery)
                cmd.Parameters.AddWithValue("@MultiCardCombinationName", Trim(objMultiCardCombination.MultiCardCombinationName))
                cmd.Parameters.AddWithValue("@ControllerId", objMultiCardCombination.ControllerId)
                cmd.Parameters.AddWithValue("@DoorId", Trim(objMultiCardCombination.DoorId))
                cmd.Parameters.AddWithValue("@Group1", objMultiCardCombination.Group1)
                cmd.Parameters.AddWithValue("@Group2", objMultiCardCombination.Group2)
                cmd.Parameters.AddWithValue("@Group3", objMultiCardCombination.Group3)
                cmd.Parameters.AddWithValue("@Group4", objMultiCardCombination.Group4)
                cmd.Parameters.AddWithValue("@Group5", objMultiCardCombination.Group5)
                ' If no row has this id, the update affects nothing and objError.Message stays
                ' empty.
                cmd.Parameters.AddWithValue("@MultiCardCombinationId", objMultiCardCombination.MultiCardCombinationId)
                MyExecuteNonQuery(cmd)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Soft delete: the row stays in the table and is only set inactive. objError.Message is
        ''' assigned only when an exception occurs; otherwise it keeps the value the caller passed
        ''' in.
        ''' </summary>
        Public Shared Sub DeleteMultiCardCombination(ByVal MultiCardCombinationId As Integer, ByRef objError As ErrorObj)
            Dim cmd As OleDbCommand
            Try
                setupDB()
                ' Besides clearing RecordStatus, the name gets a "del_" prefix (for example
                ' "Lobby" becomes "del_Lobby"), so the stored name no longer matches the original.
                ' No validation runs first, and an id with no matching row simply changes nothing.
                cmd = New OleDbCommand("Update MultiCardCombinations set RecordStatus=0, MultiCardCombinationName= 'del_'+ MultiCardCombinationName   where MultiCardCombinationId= " & MultiCardCombinationId & "")
                MyExecuteNonQuery(cmd)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Uses the id already set on the object as the key and copies the stored fields onto that
        ''' same object. PersonCount and TotalGroupCount are not read here.
        ''' </summary>
        Public Shared Sub GetMultiCardCombinationDetailsById(ByRef objMultiCardCombination As MultiCardCombination, ByRef objError As ErrorObj)
            Dim cmd As OleDbCommand
            Dim myTable As DataTable
            Try
                setupDB()
                cmd = New OleDbCommand
                ' Filtering on RecordStatus = 1 means a deleted id returns no rows.
                cmd.CommandText = "select * from MultiCardCombinations where MultiCardCombinationId= " & objMultiCardCombination.MultiCardCombinationId & " and RecordStatus=1 "
                myTable = New DataTable
                MyTableFill(cmd, myTable)
                ' With no active row, the object keeps its previous field values and no error is
                ' set, so callers can't tell "not found" from success by objError alone.
                If myTable.Rows.Count > 0 Then
                    objMultiCardCombination.MultiCardCombinationName = myTable.Rows(0).Item("MultiCardCombinationName")
                    objMultiCardCombination.ControllerId = myTable.Rows(0).Item("ControllerId")
                    objMultiCardCombination.DoorId = myTable.Rows(0).Item("DoorId")
                    ' The five group columns are copied one to one, so any column value that
                    ' doesn't convert to the property's type raises an exception, which ends up in
                    ' objError.Message.
                    objMultiCardCombination.Group1 = myTable.Rows(0).Item("Group1")
                    objMultiCardCombination.Group2 = myTable.Rows(0).Item("Group2")
                    objMultiCardCombination.Group3 = myTable.Rows(0).Item("Group3")
                    objMultiCardCombination.Group4 = myTable.Rows(0).Item("Group4")
                    objMultiCardCombination.Group5 = myTable.Rows(0).Item("Group5")

                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Fills objdataView with the active combinations for one door on one controller. The
        ''' result can be used directly for binding or filtering.
        ''' </summary>
        Public Shared Sub GetMultiCardCombinations(ByRef objdataView As DataView, ByVal DoorId As Integer, ByVal ControllerId As Integer, ByRef objError As ErrorObj)
            Dim cmd As OleDbCommand
            Dim myDataSet As DataSet
            Try
                setupDB()
                cmd = New OleDbCommand
                ' The inner join adds ControllerName and drops rows whose controller is missing or
                ' inactive, even if the combination itself is active. Door and controller ids both
                ' have to match.
                cmd.CommandText = "SELECT MultiCardCombinations.MultiCardCombinationId, MultiCardCombinations.MultiCardCombinationName, MultiCardCombinations.ControllerId, MultiCardCombinations.Group1, MultiCardCombinations.Group2, MultiCardCombinations.Group3, MultiCardCombinations.Group4, MultiCardCombinations.Group5, MultiCardCombinations.RecordStatus, Controllers.ControllerName, MultiCardCombinations.DoorId FROM MultiCardCombinations INNER JOIN Controllers ON MultiCardCombinations.ControllerId = Controllers.ControllerId WHERE (((MultiCardCombinations.RecordStatus)=1) AND ((Controllers.RecordStatus)=1)  and MultiCardCombinations.DoorId=" & DoorId & " and  Controllers.ControllerId =" & ControllerId & ")"
                myDataSet = New DataSet
                MyFill(cmd, myDataSet)
                ' The view wraps the first table of the filled DataSet. On an exception this line
                ' is never reached, so objdataView keeps whatever the caller passed in.
                objdataView = myDataSet.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
#End Region


    End Class
End Namespace
