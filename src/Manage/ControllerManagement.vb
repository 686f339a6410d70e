' Manages controller records (hardware units that own numbered doors) and their downloaded logs in
' OLE DB tables: listing, validating, adding, updating, soft-deleting and recording log entries.
' The query methods open the connection with setupDB, run commands through MyTableFill, MyFill or
' MyExecuteNonQuery, close it with UnloadDB in a Finally block, and report failure by putting the
' exception message into the ErrorObj passed by reference. AddController and UpdateController call
' ValidateController first, DeleteController calls ValidateDoorsInAccessGroup, and AddLogRecord
' calls ValidateControllerLogRecords; a non-empty returned string stops the write. Rows are not
' removed: RecordStatus=1 marks live rows, and deletion sets it to 0. AddLogRecord also copies
' each log into the Devices and device-log tables, creating employee and device rows when they are
' missing.
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Utilities
Imports System.Data.OleDb

Namespace Manage
 ''' <summary>
 ''' Every member is Shared, so callers use the class without creating an instance, and the
 ''' connection helpers it calls from the base class are Shared members as well.
 ''' </summary>
 Public Class ControllerManagement
        Inherits DatabaseConnection


#Region "GetBuildingLocationList"

        ''' <summary>
        ''' Appends active building locations, sorted by name, to the caller's list as Id/Name
        ''' pairs. The list is not cleared first and must already exist. If an error occurs partway,
        ''' the rows added so far stay in the list and the message is set.
        ''' </summary>
        Public Shared Sub GetBuildingLocationList(ByRef objarrBuildingLocation As ArrayList, ByRef objError As ErrorObj)
            Dim objDataTable As DataTable
            Dim RecordCount As Integer
            Dim objBuildingLocationObj As Data.Common.RecordList

            Try

                setupDB()

                Dim commHead As New OleDb.OleDbCommand
                commHead.CommandText = "Select BuildingLocationId,BuildingLocationName from BuildingLocations where RecordStatus=1 order by BuildingLocationName"

                objDataTable = New DataTable

                MyTableFill(commHead, objDataTable)

                For RecordCount = 0 To objDataTable.Rows.Count - 1
                    objBuildingLocationObj = New Data.Common.RecordList
                    ' The value goes through CStr before CInt, so a numeric column or numeric text
                    ' both convert. A DBNull value makes CStr throw, which ends the loop with the
                    ' error message.
                    objBuildingLocationObj.Id = CInt(CStr(objDataTable.Rows(RecordCount).Item("BuildingLocationId")))
                    objBuildingLocationObj.Name = CStr(objDataTable.Rows(RecordCount)("BuildingLocationName"))
                    objarrBuildingLocation.Add(objBuildingLocationObj)
                    objBuildingLocationObj = Nothing
                Next

            Catch Ex As Exception
                objError.Message = Ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
#End Region

#Region "GetControllerList"

        ''' <summary>
        ''' Builds a fresh list and assigns it to the caller's reference only after every row is
        ''' mapped. If the query or the mapping fails, the caller keeps its previous list and gets
        ''' the message in objError.
        ''' </summary>
        Public Shared Sub GetControllerList(ByRef arrControllerList As ArrayList, ByRef objError As ErrorObj)
            Dim objDataTable As DataTable
            Dim RecordCount As Integer
            Dim arrRecordList As ArrayList
            Dim objController As Controller


            Try

                setupDB()

                Dim commHead As New OleDb.OleDbCommand
                commHead.CommandText = "select * from Controllers  where  RecordStatus=1 order by ControllerName"

                objDataTable = New DataTable

                MyTableFill(commHead, objDataTable)

                arrRecordList = New ArrayList
                objController = New Controller
                For RecordCount = 0 To objDataTable.Rows.Count - 1
                    objController = New Controller
                    objController.ControllerId = objDataTable.Rows(RecordCount).Item("ControllerId")
                    objController.ControllerName = objDataTable.Rows(RecordCount).Item("ControllerName")
                    objController.DoorCount = objDataTable.Rows(RecordCount).Item("DoorCount")
                    objController.IPAddress = objDataTable.Rows(RecordCount)("IPAddress")
                    ' The Controller property IPPortNo is filled from the PortNumber column; the
                    ' insert and update statements write it back to that same column.
                    objController.IPPortNo = objDataTable.Rows(RecordCount)("PortNumber")
                    arrRecordList.Add(objController)
                    objController = Nothing
                Next
                ' Replaces the caller's list reference rather than adding to it, unlike
                ' GetBuildingLocationList.
                arrControllerList = arrRecordList
            Catch Ex As Exception
                objError.Message = Ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub

#End Region

#Region "GetControllerLastLogDownloadDate"

        ''' <summary>
        ''' Leaves LastLogDownloadDate as the caller passed it when no active controller has this
        ''' id. A controller that has never had a log added holds the value '1900-01-01 00:00'
        ''' written by AddController. After AddLogRecord runs, it holds that log's time in
        ''' yyyy-MM-dd HH:mm form.
        ''' </summary>
        Public Shared Sub GetControllerLastLogDownloadDate(ByVal ControllerId As Integer, ByRef LastLogDownloadDate As String, ByRef objError As ErrorObj)
            Dim objDataTable As DataTable
            Try

                setupDB()
                Dim commHead As New OleDb.OleDbCommand
                commHead.CommandText = "select LastLogDownloadDate  from Controllers  where  RecordStatus=1 and Controllerid=" & ControllerId
                objDataTable = New DataTable
                MyTableFill(commHead, objDataTable)
                If (objDataTable.Rows.Count > 0) Then
                    LastLogDownloadDate = CStr(objDataTable.Rows(0)("LastLogDownloadDate"))
                End If
            Catch Ex As Exception
                objError.Message = Ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
#End Region

#Region "GetControllerListForLogs"

        ''' <summary>
        ''' Get Controller List
        ''' </summary>
        ''' <param name="arrControllerList"></param>
        ''' <param name="objError"></param>
        ''' <remarks></remarks>
        Public Shared Sub GetControllerListForLogs(ByRef arrControllerList As ArrayList, ByRef objError As ErrorObj)
            Dim objDataTable As DataTable
            Dim RecordCount As Integer
            Dim arrRecordList As ArrayList
            Dim objController As Controller


            ' Runs the same query and the same row-to-Controller mapping as GetControllerList, and
            ' also replaces the caller's list only on success.
            Try

                setupDB()

                Dim commHead As New OleDb.OleDbCommand
                commHead.CommandText = "select * from Controllers  where  RecordStatus=1 order by ControllerName"

                objDataTable = New DataTable

                MyTableFill(commHead, objDataTable)

                arrRecordList = New ArrayList
                objController = New Controller
                For RecordCount = 0 To objDataTable.Rows.Count - 1
                    objController = New Controller
                    objController.ControllerId = objDataTable.Rows(RecordCount).Item("ControllerId")
                    objController.ControllerName = objDataTable.Rows(RecordCount).Item("ControllerName")
                    objController.DoorCount = objDataTable.Rows(RecordCount).Item("DoorCount")
                    objController.IPAddress = objDataTable.Rows(RecordCount)("IPAddress")
                    objController.IPPortNo = objDataTable.Rows(RecordCount)("PortNumber")
                    arrRecordList.Add(objController)
                    objController = Nothing
                Next
                arrControllerList = arrRecordList
            Catch Ex As Exception
                objError.Message = Ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
#End Region

#Region "GetControllerDoorList"
        ''' <summary>
        ''' Get Controller Doors List
        ''' </summary>
        ''' <param name="objdataView"></param>
        ''' <param name="objError"></param>
        ''' <remarks></remarks>
        Public Shared Sub GetControllerDoorList(ByRef objdataView As DataView, ByRef objError As ErrorObj)
            ' Returns the default view of the single result table, so the caller can re-sort or
            ' filter active doors without another query.
            Dim objDataset As DataSet
            Dim objCommand As OleDb.OleDbCommand



            Try
                setupDB()

                objCommand = New OleDb.OleDbCommand
                objCommand.CommandText = "select * from ControllerDoors  where  RecordStatus=1 order by DoorName"
                objDataset = New DataSet
                MyFill(objCommand, objDataset)
                objdataView = objDataset.Tables(0).DefaultView

            Catch Ex As Exception
                objError.Message = Ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
#End Region

#Region "AddController"

        ''' <summary>
        ''' Validate the Controller Details
        ''' </summary>
        ''' <param name="objController"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function ValidateController(ByVal objController As Controller) As String
            ' Checks run in the order written, and the first failing check returns its message. An
            ' empty string means the controller passed every check, including the database check
            ' for duplicates.
            Dim objCommand As OleDbCommand
            Dim objDataTable As DataTable

            If Trim(objController.ControllerName) = "" Then
                Return "Please enter Controller Name."
            End If

            ' Len counts characters, so a name of exactly 50 characters passes and a name of 51 is
            ' rejected.
            If Len(objController.ControllerName) > 50 Then
                Return "Please enter Controller Name with less than 50 characters."
            End If


            ' A BuildingLocationId of 0 means no location was chosen.
            If objController.BuildingLocationId = 0 Then
                Return "Please Select Building Location."
            End If
            ' The IP address goes through IsValidIPAddress before the connection type is looked
            ' at, so controllers with IsTCTIP False must pass this check too.
            If Not CommonFunctions.IsValidIPAddress(objController.IPAddress) Then
                Return "Please enter valid  IPAddress."
            End If
            ' With IsTCTIP True, the IP address and a port that passes ValidateInteger are
            ' required. Otherwise, only a non-empty serial port and baud rate are required, and
            ' neither is checked for format.
            If objController.IsTCTIP = True Then
                If objController.IPAddress = "" Then
                    Return "Please enter IPAddress."
                End If

                If objController.IPPortNo = "" Then
                    Return "Please enter IP PortNo ."
                End If
                If Not CommonFunctions.ValidateInteger(objController.IPPortNo) Then
                    Return "Please enter Valid IP PortNo.It should be numeric value."
                End If
            Else
                If objController.SerialPortNo = "" Then
                    Return "Please enter Serial Port Number."
                End If
                If objController.BaudRate = "" Then
                    Return "Please enter BaudRate ."
                End If

            End If


            'check whether controller exists
            Try
                setupDB()
                ' Looks for another active controller with the same name or the same IP address.
                ' The controller's own id is excluded, so saving an unchanged controller does not
                ' clash with itself. The two "?" placeholders are filled in order: name first,
                ' then IP address.
                objCommand = New OleDbCommand("Select ControllerId From Controllers where (ControllerName=? or (IpAddress =?)) and ControllerId <>" & objController.ControllerId & " and  RecordStatus = 1")
                AddTextParameter(objCommand, objController.ControllerName)
                AddTextParameter(objCommand, objController.IPAddress)
                objDataTable = New DataTable
                MyTableFill(objCommand, objDataTable)
                If (objDataTable.Rows.Count > 0) Then
                    Return "Controller  already exists."
                End If
            Catch Ex As Exception
                ' A database error is returned as the validation message, so AddController and
                ' UpdateController stop without writing anything.
                Return Ex.Message
            Finally
                UnloadDB()
            End Try
            Return ""
        End Function
        ''' <summary>
        ''' Add Controller
        ''' </summary>
        ''' <param name="objController"></param>
        ''' <param name="objError"></param>
        ''' <remarks></remarks>
        Public Shared Sub AddController(ByRef objController As Controller, ByRef objError As ErrorObj)
            ' Runs validation, then inserts the controller row, then reads back its new id, then
            ' creates one ControllerDoors row for each door in DoorCount. The new id is written
            ' into objController.ControllerId.
            Dim objCommand As OleDbCommand


            objError.Message = ValidateController(objController)
            If objError.Message <> "" Then
                Exit Sub
            End If
            Try
                setupDB()
                Dim objDataTable As DataTable
                Dim objCommand1 As OleDbCommand
                Dim objCommand2 As OleDbCommand
                Dim i As Integer
                Dim NoDoors As Integer
                ' The nine "?" placeholders are bound positionally by the nine Add calls below, in
                ' the order the columns appear. Booleans are written with CInt, which turns True
                ' into -1 and False into 0. New rows start with RecordStatus 1 and a
                ' LastLogDownloadDate of 1900-01-01 00:00.
                objCommand = New OleDb.OleDbCommand("Insert into Controllers(ControllerName,Type,DoorCount,BuildingLocationId,IsTCTIP,IPAddress,PortNumber,BaudRate,SerialPortNumber,AntiPassback,AutoSynchronizeDeviceTime,SwitchTwoDoorway,Interlock,RecordStatus,LastLogDownloadDate) values(?,?,?,'" & (objController.BuildingLocationId) & "','" & CInt(objController.IsTCTIP) & "',?,?,?,?,?,'" & CInt(objController.AutoSynchronizeDeviceTime) & "','" & CInt(objController.SwitchTwoDoorTwoWay) & "',?,'1','1900-01-01 00:00')")
                AddTextParameter(objCommand, Trim(objController.ControllerName))
                AddTextParameter(objCommand, objController.Type)
                AddTextParameter(objCommand, objController.DoorCount)
                AddTextParameter(objCommand, objController.IPAddress)
                AddTextParameter(objCommand, objController.IPPortNo)
                AddTextParameter(objCommand, objController.BaudRate)
                AddTextParameter(objCommand, objController.SerialPortNo)
                AddValueParameter(objCommand, objController.AntiPassBack)
                AddValueParameter(objCommand, objController.InterLock)
                MyExecuteNonQuery(objCommand)
                ' Takes the highest ControllerId in the table as the id of the row just inserted.
                ' The door rows below are linked to the controller through that id.
                objCommand1 = New OleDb.OleDbCommand("Select max(ControllerId) as ControllerId From Controllers")
                objDataTable = New DataTable
                MyTableFill(objCommand1, objDataTable)
                If (objDataTable.Rows.Count > 0) Then
                    objController.ControllerId = CInt(objDataTable.Rows(0)("ControllerId"))
                End If

                ' Doors are numbered 1 to DoorCount and named ControllerName-n. For example,
                ' "Main" with DoorCount "4" gives Main-1 to Main-4 with DoorNumber 1 to 4, and "0"
                ' gives no doors. A DoorCount that CInt cannot convert throws here, after the
                ' controller row has already been inserted.
                NoDoors = CInt(objController.DoorCount)
                For i = 1 To NoDoors
                    ' Each door starts with the fixed defaults in this statement. IsAttendance is
                    ' set to -1, which AddLogRecord reads with CBool as True.
                    objCommand2 = New OleDb.OleDbCommand("Insert into ControllerDoors(ControllerId,DoorName,DoorNumber,ValidTimeZoneId,NormalOpenTimeZoneId,LockDriveDuration,PunchInterval,SensorType,DoorStatusDelay,CloseAndReverseLock,VerifyMode,DuressPassword,EmergencyPassword,CurrentPanel,AllPanel,RecordStatus,IsAttendance) values('" & CStr(objController.ControllerId) & "',?,'" & CStr(i) & "','1','0','5','2','None','15',0,'Card','0','0',0,0,'1',-1)")
                    AddTextParameter(objCommand2, objController.ControllerName & "-" & CStr(i))
                    MyExecuteNonQuery(objCommand2)
                Next
            Catch Ex As Exception
                objError.Message = Ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
#End Region

#Region "UpdateController"

        ''' <summary>
        ''' Update the Controller Details
        ''' </summary>
        ''' <param name="objController"></param>
        ''' <param name="objError"></param>
        ''' <remarks></remarks>
        Public Shared Sub UpdateController(ByRef objController As Controller, ByRef objError As ErrorObj)
            ' Runs validation, then updates the controller row, then renames and renumbers its
            ' existing active doors. Only existing door rows are touched, so changing DoorCount
            ' here neither adds nor removes door rows.
            Dim objCommand As OleDbCommand


            objError.Message = ValidateController(objController)
            If objError.Message <> "" Then
                Exit Sub
            End If

            Try
                setupDB()
                Dim IdList As ArrayList
                Dim objDataTable As DataTable
                Dim i, j, k As Integer
                Dim objCommand_1, objCommand_2 As OleDbCommand
                ' The nine placeholders follow the same order as in AddController. DoorCount is
                ' trimmed here, and IsTCTIP is written as an unquoted CInt value (-1 or 0).
                objCommand = New OleDb.OleDbCommand("Update Controllers set ControllerName=?,Type=?,DoorCount=?,BuildingLocationId='" & CStr(objController.BuildingLocationId) & "',IsTCTIP= " & CInt(objController.IsTCTIP) & ",IPAddress=?,PortNumber=?,BaudRate=?,SerialPortNumber=? ,AntiPassback=?,AutoSynchronizeDeviceTime='" & CInt(objController.AutoSynchronizeDeviceTime) & "', SwitchTwoDoorway='" & CInt(objController.SwitchTwoDoorTwoWay) & "', Interlock=? where ControllerId=  " & objController.ControllerId & "")
                AddTextParameter(objCommand, Trim(objController.ControllerName))
                AddTextParameter(objCommand, objController.Type)
                AddTextParameter(objCommand, Trim(objController.DoorCount))
                AddTextParameter(objCommand, objController.IPAddress)
                AddTextParameter(objCommand, objController.IPPortNo)
                AddTextParameter(objCommand, objController.BaudRate)
                AddTextParameter(objCommand, objController.SerialPortNo)
                AddValueParameter(objCommand, objController.AntiPassBack)
                AddValueParameter(objCommand, objController.InterLock)
                MyExecuteNonQuery(objCommand)

                IdList = New ArrayList
                objCommand_1 = New OleDb.OleDbCommand
                ' Sorting by ControllerDoorId gives the oldest door number 1, so renumbering stays
                ' stable across updates.
                objCommand_1.CommandText = "Select ControllerDoorId from ControllerDoors where RecordStatus=1 and ControllerId= " & objController.ControllerId & " order by ControllerDoorId"

                objDataTable = New DataTable

                MyTableFill(objCommand_1, objDataTable)
                For i = 0 To objDataTable.Rows.Count - 1
                    IdList.Add(objDataTable.Rows(i).Item("ControllerDoorId"))
                Next
                j = 0
                k = 1

                ' j walks the id list and k is the door number, always j+1. For example, door ids
                ' 12, 13 and 15 on a controller renamed "Lobby" become Lobby-1/#1, Lobby-2/#2 and
                ' Lobby-3/#3.
                While (j < IdList.Count)
                    objCommand_2 = New OleDb.OleDbCommand("Update ControllerDoors set   DoorName=?,DoorNumber='" & CStr(k) & "' where ControllerDoorId =" & IdList(j) & " and ControllerId= " & objController.ControllerId & "")
                    AddTextParameter(objCommand_2, objController.ControllerName & "-" & CStr(k))

                    MyExecuteNonQuery(objCommand_2)

                    k = k + 1
                    j = j + 1
                End While
            Catch Ex As Exception
                objError.Message = Ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
#End Region

#Region "GetControllerDetailsById"

        ''' <summary>
        ''' Get the Controller Details By Id
        ''' </summary>
        ''' <param name="objController"></param>
        ''' <param name="objError"></param>
        ''' <remarks></remarks>
        Public Shared Sub GetControllerDetailsById(ByRef objController As Controller, ByRef objError As ErrorObj)
            ' The caller sets ControllerId, and the other fields are filled from the matching
            ' active row. If no active row matches, the object is left as it was and no error is
            ' set.
            Dim objDataTable As DataTable
            Dim objCommand As OleDb.OleDbCommand
            Try

                setupDB()


                objCommand = New OleDb.OleDbCommand
                objCommand.CommandText = "select * from Controllers where ControllerId= " & objController.ControllerId & " and RecordStatus=1 "
                objDataTable = New DataTable
                MyTableFill(objCommand, objDataTable)

                If (objDataTable.Rows.Count > 0) Then

                    objController.ControllerName = objDataTable.Rows(0)("ControllerName")
                    objController.Type = objDataTable.Rows(0)("Type")
                    objController.DoorCount = objDataTable.Rows(0)("DoorCount")
                    objController.BuildingLocationId = objDataTable.Rows(0)("BuildingLocationId")
                    objController.AntiPassBack = objDataTable.Rows(0)("AntiPassBack")
                    ' IsTCTIP and InterLock are converted with CInt, while SwitchTwoDoorTwoWay and
                    ' AutoSynchronizeDeviceTime are converted with CBool. A DBNull in any of these
                    ' columns throws, and the fields assigned before it stay filled.
                    objController.IsTCTIP = CInt(objDataTable.Rows(0)("IsTCTIP"))
                    objController.IPAddress = objDataTable.Rows(0)("IPAddress")
                    objController.IPPortNo = objDataTable.Rows(0)("PortNumber")
                    objController.SerialPortNo = objDataTable.Rows(0)("SerialPortNumber")
                    objController.BaudRate = objDataTable.Rows(0)("BaudRate")
                    objController.SwitchTwoDoorTwoWay = CBool(objDataTable.Rows(0)("SwitchTwoDoorway"))
                    objController.AutoSynchronizeDeviceTime = CBool(objDataTable.Rows(0)("AutoSynchronizeDeviceTime"))
                    objController.InterLock = CInt(objDataTable.Rows(0)("InterLock"))
                    ' PreviousControllerName gets the stored name as it was loaded. ControllerName
                    ' can then be edited without losing the original value.
                    objController.PreviousControllerName = CStr(objDataTable.Rows(0)("ControllerName"))
                End If

            Catch Ex As Exception
                objError.Message = Ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
#End Region

#Region "DeleteController"
        ''' <summary>
        ''' Validate Doors in Access Groups
        ''' </summary>
        ''' <param name="objController"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function ValidateDoorsInAccessGroup(ByVal objController As Controller) As String
            ' Checks each id in DoorIdList against active AccessGroupDoors rows and stops at the
            ' first door still in use. An empty list returns "". The caller must fill DoorIdList;
            ' if it is Nothing, the resulting exception message is returned instead.
            Dim objCommand As OleDbCommand
            Dim objDataTable As DataTable

            Try
                setupDB()
                For i As Integer = 0 To objController.DoorIdList.Count - 1
                    objCommand = New OleDbCommand("Select doorId From AccessGroupDoors where DoorId=" & objController.DoorIdList(i) & " and  RecordStatus = 1")
                    objDataTable = New DataTable
                    MyTableFill(objCommand, objDataTable)
                    If (objDataTable.Rows.Count > 0) Then
                        Return "Controller and Doors already exists in Access Groups."
                    End If
                Next
            Catch Ex As Exception
                Return Ex.Message
            Finally
                UnloadDB()
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Delete Controller
        ''' </summary>
        ''' <param name="objController"></param>
        ''' <param name="objError"></param>
        ''' <remarks></remarks>
        Public Shared Sub DeleteController(ByRef objController As Controller, ByRef objError As ErrorObj)
            ' Runs validation before setupDB, because ValidateDoorsInAccessGroup opens and unloads
            ' the connection itself. The four soft-delete updates then run as separate commands,
            ' so a failure partway leaves the earlier updates applied.
            Dim objCommand, objDoorCmd, objLinkageCmd, objMultiCmd As OleDb.OleDbCommand
            Try
                objError.Message = ValidateDoorsInAccessGroup(objController)
                If objError.Message <> "" Then
                    Exit Sub
                End If

                setupDB()
                ' Soft delete: RecordStatus goes to 0 and the name gets a prefix, so "Gate"
                ' becomes "del_Gate". Linkage settings and multi-card combinations below are
                ' renamed the same way.
                objCommand = New OleDb.OleDbCommand("Update Controllers set RecordStatus=0, ControllerName= 'del_'+ ControllerName   where ControllerId= " & objController.ControllerId & "")
                MyExecuteNonQuery(objCommand)

                objDoorCmd = New OleDb.OleDbCommand("Update ControllerDoors set RecordStatus=0   where ControllerId= " & objController.ControllerId & "")
                MyExecuteNonQuery(objDoorCmd)

                objLinkageCmd = New OleDb.OleDbCommand("Update LinkageSettings set RecordStatus=0  ,LinkageSettingName= 'del_'+ LinkageSettingName where ControllerId= " & objController.ControllerId & "")
                MyExecuteNonQuery(objLinkageCmd)

                objMultiCmd = New OleDb.OleDbCommand("Update MultiCardCombinations set RecordStatus=0  ,MultiCardCombinationName= 'del_'+ MultiCardCombinationName where ControllerId= " & objController.ControllerId & "")
                MyExecuteNonQuery(objMultiCmd)


            Catch Ex As Exception
                objError.Message = Ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
#End Region

#Region "GetControllerDoorsByControllerId"
        ''' <summary>
        ''' Get Controller and Doors List
        ''' </summary>
        ''' <param name="objdataView"></param>
        ''' <param name="objError"></param>
        ''' <remarks></remarks>
        Public Shared Sub GetControllerDoorsByControllerId(ByRef objdataView As DataView, ByRef objError As ErrorObj)
            ' No controller id is applied here, despite the method's name. It returns every active
            ' door of every active controller, one row per door, ordered by controller name and
            ' then door name. Because of the inner join, controllers with no door rows do not
            ' appear.
            Dim objDataset As DataSet
            Dim objCommand As OleDb.OleDbCommand
            Try
                setupDB()
                objCommand = New OleDb.OleDbCommand

                objCommand.CommandText = "SELECT Controllers.ControllerId, Controllers.ControllerName, Controllers.IpAddress,Controllers.PortNumber,ControllerDoors.ControllerDoorId, ControllerDoors.DoorName " & _
                                            " FROM Controllers INNER JOIN ControllerDoors ON Controllers.ControllerId = ControllerDoors.ControllerId" & _
                                            " where Controllers.RecordStatus=1 and ControllerDoors.RecordStatus=1" & _
                                            " order by Controllers.ControllerName,ControllerDoors.DoorName"

                objDataset = New DataSet
                MyFill(objCommand, objDataset)
                objdataView = objDataset.Tables(0).DefaultView
            Catch Ex As Exception
                objError.Message = Ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
#End Region

#Region "ControllerLog "

#Region "ValidateControllerLogRecords"
        ''' <summary>
        ''' Validate Controller Log Records
        ''' </summary>
        ''' <param name="objControllerLogRecords"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function ValidateControllerLogRecords(ByVal objControllerLogRecords As ControllerLogRecords) As String
            ' A log counts as a duplicate when the same controller, the same LogDateTime to the
            ' second, and the same UserId already exist as an active row. LogDateTime must be
            ' convertible by CDate; if it is not, the exception message is returned and the log is
            ' not added.
            Dim objCommand As OleDbCommand
            Dim objDataTable As DataTable


            'check whether Controller exists
            Try
                setupDB()
                objCommand = New OleDbCommand("Select ControllerLogId From ControllerLogs where ControllerId=" & objControllerLogRecords.ControllerId & "  and LogDate=#" & CDate(objControllerLogRecords.LogDateTime).ToString("yyyy-MM-dd HH:mm:ss") & "# and UserId=" & objControllerLogRecords.UserId & " and  RecordStatus = 1")
                objDataTable = New DataTable
                MyTableFill(objCommand, objDataTable)
                If (objDataTable.Rows.Count > 0) Then
                    Return "Controller Log already exists."
                End If
            Catch Ex As Exception
                Return Ex.Message
            Finally
                UnloadDB()
            End Try
            Return ""
        End Function
#End Region

#Region "AddLogRecord"

        ''' <summary>
        ''' Runs duplicate validation, then inserts the log, then reads its id, then updates the
        ''' controller's LastLogDownloadDate. For a non-zero UserId, it then makes sure an employee
        ''' and a device exist and adds a matching device log.
        ''' </summary>
        Public Shared Sub AddLogRecord(ByRef objControllerLogRecords As ControllerLogRecords, ByRef objError As ErrorObj)
            Dim objCommand As OleDb.OleDbCommand

            objError.Message = ValidateControllerLogRecords(objControllerLogRecords)
            If objError.Message <> "" Then
                Exit Sub
            End If
            Try
                setupDB()
                Dim objDataTable As DataTable
                Dim objCommand1 As OleDb.OleDbCommand
                ' DownloadDate and LogDate are embedded as text formatted to the second. The four
                ' placeholders are bound in order: VerifyType, InOutState, UserId, EventType.
                objCommand = New OleDb.OleDbCommand("Insert into ControllerLogs(ControllerId,DownloadDate,LogDate,VerifyType,InOutState,UserId,EventType,RecordStatus) values('" & Trim(CStr(objControllerLogRecords.ControllerId)) & "','" & CDate(objControllerLogRecords.DownloadDateTime).ToString("yyyy-MM-dd HH:mm:ss") & "','" & CDate(objControllerLogRecords.LogDateTime).ToString("yyyy-MM-dd HH:mm:ss") & "',?,?,?,?,1)")
                AddTextParameter(objCommand, objControllerLogRecords.VerifyType)
                AddTextParameter(objCommand, objControllerLogRecords.InOutState)
                AddTextParameter(objCommand, objControllerLogRecords.UserId)
                AddTextParameter(objCommand, objControllerLogRecords.EventType)
                MyExecuteNonQuery(objCommand)

                ' The highest ControllerLogId is taken as the id of the row just inserted and
                ' written back into the record object.
                objCommand1 = New OleDb.OleDbCommand("Select max(ControllerLogId) as ControllerLogId From ControllerLogs")
                objDataTable = New DataTable
                MyTableFill(objCommand1, objDataTable)
                If (objDataTable.Rows.Count > 0) Then
                    objControllerLogRecords.ControllerLogId = CInt(objDataTable.Rows(0)("ControllerLogId"))
                End If

                Dim objCommand2 As OleDbCommand
                Dim objDeviceCommand As OleDbCommand
                Dim objDeviceDataTable As DataTable
                ' Sets the controller's last download date to this record's LogDateTime, cut to
                ' minutes, whichever record was added last. Seconds are dropped, so the stored
                ' value can differ from the LogDate written to ControllerLogs.
                objCommand2 = New OleDbCommand("Update Controllers set LastLogDownloadDate='" & CDate(objControllerLogRecords.LogDateTime).ToString("yyyy-MM-dd HH:mm") & "' where RecordStatus=1 and ControllerId=  " & objControllerLogRecords.ControllerId & "")
                MyExecuteNonQuery(objCommand2)

                ' A UserId of 0 skips employee creation and device-log copying; the controller log
                ' itself has already been saved.
                If objControllerLogRecords.UserId <> 0.0 Then
                    ' Makes sure an Employees row exists whose EmployeeCodeInDevice equals this
                    ' UserId before the device log refers to it.
                    AddEmployeeIfNotExist(objControllerLogRecords.UserId)
                    ' Finds the door with this DoorNo on this controller. There is no RecordStatus
                    ' filter, so soft-deleted doors and controllers also match.
                    objDeviceCommand = New OleDbCommand("SELECT Controllers.ControllerId,Controllers.SerialPortNumber,ControllerDoors.IsAttendance, ControllerDoors.DoorName, ControllerDoors.DoorNumber, Controllers.ControllerName," & _
                                                           " Controllers.IsTCTIP, Controllers.IPAddress, Controllers.BaudRate" & _
                                                           " FROM ControllerDoors INNER JOIN Controllers ON ControllerDoors.ControllerId = Controllers.ControllerId" & _
                                                           " where DoorNumber = " & objControllerLogRecords.DoorNo & " and Controllers.ControllerId=" & objControllerLogRecords.ControllerId)
                    objDataTable = New DataTable
                    MyTableFill(objDeviceCommand, objDataTable)
                    ' If no door matches, no device or device log is created and the method ends
                    ' normally.
                    If objDataTable.Rows.Count > 0 Then
                        Dim objDevice As Device = New Device
                        objDevice.DeviceFName = objDataTable.Rows(0)("DoorName")
                        objDevice.DeviceSName = objDataTable.Rows(0)("DoorName")
                        ' The device is identified by the door name, used as both its first and
                        ' second name. When CheckDeviceExists returns 0, a Devices row is built
                        ' from the controller's connection settings. Otherwise, the existing
                        ' DeviceId is used.
                        If CheckDeviceExists(objDevice) = 0 Then

                            objDevice.SerialNumber = CStr(0)
                            ' A controller with IsTCTIP set maps to "Tcp/IP", and any other maps
                            ' to "USB". Doors created by AddController have IsAttendance -1, so
                            ' they become "Attendance" devices.
                            If CBool(objDataTable.Rows(0)("IsTCTIP")) Then
                                objDevice.ConnectionType = "Tcp/IP"
                            Else
                                objDevice.ConnectionType = "USB"
                            End If
                            If CBool(objDataTable.Rows(0)("IsAttendance")) Then
                                objDevice.DeviceType = "Attendance"
                            Else
                                objDevice.DeviceType = "Access"
                            End If

                            objDevice.BaudRate = CStr(objDataTable.Rows(0)("BaudRate"))
                            objDevice.IpAddress = CStr(objDataTable.Rows(0)("IpAddress"))
                            objDevice.ComPort = CStr(objDataTable.Rows(0)("SerialPortNumber"))
                            objDevice.DownLoadType = CStr(0)
                            objDevice.DeviceDirection = "inout"
                            objDevice.CommKey = CStr(0)
                            objDevice.TimeZone = "330"
                            objDevice.DeviceLocation = ""
                            ' The five placeholders are bound in order: first name, second name,
                            ' IP address, baud rate, COM port. The remaining values are embedded
                            ' from the fields set just above.
                            objDeviceCommand = New OleDbCommand("Insert into Devices(DeviceFName,DeviceSName,SerialNumber,DeviceDirection,ConnectionType,IpAddress,BaudRate,ComPort,CommKey,TransactionStamp,OpStamp,LastPing,DeviceType,DownLoadType,TimeZone,DeviceLocation,FaceDeviceType,DeviceActivationCode) values(?,?,'" & objDevice.SerialNumber & "','" & objDevice.DeviceDirection & "','" & objDevice.ConnectionType & "',?,?,?,'" & objDevice.CommKey & "','0','0','1900-01-01','" & objDevice.DeviceType & "'," & CInt(objDevice.DownLoadType) & ",'" & objDevice.TimeZone & "','" & objDevice.DeviceLocation & "','Normal','0')")
                            AddTextParameter(objDeviceCommand, objDevice.DeviceFName)
                            AddTextParameter(objDeviceCommand, objDevice.DeviceSName)
                            AddTextParameter(objDeviceCommand, objDevice.IpAddress)
                            AddTextParameter(objDeviceCommand, objDevice.BaudRate)
                            AddTextParameter(objDeviceCommand, objDevice.ComPort)
                            MyExecuteNonQuery(objDeviceCommand)

                            '========= Get Device ID =============
                            objDeviceCommand = New OleDbCommand("Select max(DeviceId) as DeviceId From Devices")
                            ' The highest DeviceId is taken as the new device's id, so the device
                            ' log below refers to the row just inserted.
                            objDeviceDataTable = New DataTable
                            MyTableFill(objDeviceCommand, objDeviceDataTable)
                            If (objDeviceDataTable.Rows.Count > 0) Then
                                objDevice.DeviceId = CInt(objDeviceDataTable.Rows(0)("DeviceId"))
                            End If

                        End If


                        ''== Add Device Logs
                        Dim objDeviceLogs As DeviceLogs = New DeviceLogs
                        ' DeviceId is either the existing device found by name or the one just
                        ' inserted.
                        objDeviceLogs.DeviceId = objDevice.DeviceId
                        objDeviceLogs.DeviceEmpCode = objControllerLogRecords.UserId
                        objDeviceLogs.LogDateInString = objControllerLogRecords.LogDateTime
                        objDeviceLogs.DeviceDirection = objControllerLogRecords.InOutState
                        objDeviceLogs.WorkCode = CStr(0)
                        ' The device log's DownloadDate is the current time, not the controller
                        ' record's DownloadDateTime.
                        objDeviceLogs.DownloadDate = Now.ToString("yyyy-MM-dd HH:mm")
                        ' objError is replaced with a new object, which AddDeviceLogs then fills.
                        ' Because objError is passed by reference, the caller ends up holding the
                        ' object that AddDeviceLogs reported into.
                        objError = New ErrorObj
                        DeviceManagement.AddDeviceLogs(objDeviceLogs, objError)
                    End If
                End If
            Catch Ex As Exception
                objError.Message = Ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
#End Region

#Region "GetControllerLogs"
        ''' <summary>
        ''' Get Controller Logs
        ''' </summary>
        ''' <param name="objdataView"></param>
        ''' <param name="objError"></param>
        ''' <remarks></remarks>
        Public Shared Sub GetControllerLogs(ByRef objdataView As DataView, ByVal NoofRecords As String, ByVal FilterExpression As String, ByRef objError As ErrorObj)
            ' NoofRecords goes through TopClause, and an invalid value raises an exception that is
            ' reported through objError. FilterExpression is placed directly after "where", so it
            ' must be a complete condition; an empty string leaves the statement invalid.
            Dim objDataset As DataSet
            Dim objCommand As OleDb.OleDbCommand


            Try
                setupDB()

                objCommand = New OleDb.OleDbCommand
                ' Only logs matching the filter whose own record and controller are both active
                ' are listed, newest first within each controller.
                objCommand.CommandText = "SELECT" & TopClause(NoofRecords) & " * FROM ( " & vw_ControllerLogs & " )  a " & " where " & FilterExpression & " and ControllerLogsRecordStatus=1 and ControllersRecordStatus=1 order by ControllerName,LogDate  desc "

                objDataset = New DataSet
                MyFill(objCommand, objDataset)
                objdataView = objDataset.Tables(0).DefaultView


            Catch Ex As Exception
                objError.Message = Ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub




#End Region

#End Region

#Region "Add Device "

#Region "InsertEmployeeTimesInDevices"
        ''' <summary>
        ''' Check whether the Device exists and return its Id
        ''' </summary>
        ''' <param name="objDevice"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>

        Public Shared Function CheckDeviceExists(ByVal objDevice As Device) As Integer
            ' Returns the DeviceId of the first device with both names matching, excluding the
            ' device's own id. It returns the incoming DeviceId when nothing matches or the query
            ' fails. On a match, the found id is also written into objDevice.DeviceId.
            Dim objDataTable As DataTable
            Dim objCommand As OleDbCommand


            Try
                setupDB()
                objCommand = New OleDb.OleDbCommand("Select DeviceId From Devices  Where DeviceFName=  ? and DeviceSName=  ?  and DeviceId <> " & objDevice.DeviceId & "")
                AddTextParameter(objCommand, objDevice.DeviceFName)
                AddTextParameter(objCommand, objDevice.DeviceSName)
                objDataTable = New DataTable
                MyTableFill(objCommand, objDataTable)
                If (objDataTable.Rows.Count > 0) Then
                    objDevice.DeviceId = objDataTable.Rows(0)("DeviceId")
                End If
            Catch Ex As Exception
                Return objDevice.DeviceId
            Finally
                UnloadDB()

            End Try


            Return objDevice.DeviceId

        End Function

        ''' <summary>
        ''' Makes sure an employee exists for a device user code. It calls no setupDB or UnloadDB
        ''' itself; its caller here, AddLogRecord, invokes it between its own setupDB and UnloadDB.
        ''' It has no Try, so exceptions reach that caller's Catch.
        ''' </summary>
        Public Shared Sub AddEmployeeIfNotExist(ByVal DeviceCode As String)
            Dim objEmployee As Employee
            Dim objError As ErrorObj
            Dim objDataTable As DataTable
            Dim objCommand As OleDbCommand
            objCommand = New OleDbCommand("Select EmployeeId  From Employees where  EmployeeCodeInDevice = ?")
            AddTextParameter(objCommand, DeviceCode)
            objDataTable = New DataTable
            MyTableFill(objCommand, objDataTable)
            ' A new employee gets the trimmed code as its code, name and device code, company,
            ' department and category 1, ShiftGroupId 0, HolidayGroup -1, and empty text fields.
            If objDataTable.Rows.Count <= 0 Then
                objEmployee = New Employee
                objError = New ErrorObj
                objEmployee.EmployeeCode = Trim(DeviceCode)
                objEmployee.EmployeeName = Trim(DeviceCode)
                objEmployee.DeviceCode = Trim(DeviceCode)

                objEmployee.CompanyId = 1
                objEmployee.DepartmentId = 1
                objEmployee.CategoryId = 1
                objEmployee.EmployementType = "Permanent"
                objEmployee.Gender = "Male"
                objEmployee.Status = "Working"
                objEmployee.Designation = ""
                objEmployee.HolidayGroup = -1
                objEmployee.Grade = ""
                objEmployee.Team = ""
                objEmployee.ShiftGroupId = 0
                objEmployee.Location = ""
                EmployeeManagement.AddEmployee(objEmployee, objError)
            End If
        End Sub
#End Region

#End Region

        ''' <summary>
        ''' OLE DB binds "?" placeholders by position, not by name, so parameters must be added in
        ''' the same order as the placeholders in the SQL. A Nothing string is stored as "".
        ''' </summary>
        Private Shared Sub AddTextParameter(ByVal objCommand As OleDbCommand, ByVal Value As String)
            objCommand.Parameters.AddWithValue("?", If(Value, ""))
        End Sub

        ''' <summary>
        ''' Passes the value with its own type, for example an integer or boolean field. Nothing is
        ''' replaced by an empty string.
        ''' </summary>
        Private Shared Sub AddValueParameter(ByVal objCommand As OleDbCommand, ByVal Value As Object)
            objCommand.Parameters.AddWithValue("?", If(Value, CObj("")))
        End Sub

        ''' <summary>
        ''' Accepts only blank input, which returns "" and applies no limit, or exactly "TOP n" with
        ''' n a non-negative integer. "TOP" is matched without regard to case, and parts may be
        ''' separated by spaces or tabs. For example, "  top\t25 " returns " TOP 25" and "TOP 0"
        ''' returns " TOP 0". Inputs such as "25", "TOP -1" or "TOP 5 6" throw ArgumentException.
        ''' </summary>
        Private Shared Function TopClause(ByVal NoofRecords As String) As String
            Dim parts() As String = Trim(If(NoofRecords, "")).Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            Dim count As Integer
            If parts.Length = 0 Then
                Return ""
            End If
            If parts.Length = 2 AndAlso String.Equals(parts(0), "TOP", StringComparison.OrdinalIgnoreCase) AndAlso Integer.TryParse(parts(1), count) AndAlso count >= 0 Then
                Return " TOP " & CStr(count)
            End If
            Throw New ArgumentException("Invalid number of records.", "NoofRecords")
        End Function
    End Class
End Namespace
