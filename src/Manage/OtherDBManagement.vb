Imports System.Data.Odbc
Imports eTimeTrackLiteLibrary.Utilities
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
''' <summary>
''' Every member is Shared. Methods that take a ConnectionString open, use and close their own
''' OleDbConnection to that database and hand results back through ByRef DataViews. The others call
''' setupDB/UnloadDB and the My* helpers inherited from DatabaseConnection. Exceptions are caught
''' and their text is put in the ErrorObj, so callers must check Message rather than expect a throw.
''' </summary>
Public Class OtherDBManagement
    Inherits DatabaseConnection


#Region "Declarations"

#End Region


    'Company Management

#Region "Company Management"

    ''' <summary>
    ''' Reads only the Companies rows whose RecordStatus is 1. On any failure the ByRef view is left
    ''' as the caller passed it, and only objError.Message is set.
    ''' </summary>
    Public Shared Sub ImportCompaniesFromOtherDB(ByVal ConnectionString As String, ByRef objCompanydataView As DataView, ByRef objError As Data.Common.ErrorObj)
        ' A parameterless connection is created first so the Finally block always has an object to
        ' close and dispose, even if the constructor on the next line throws on a malformed
        ' connection string; this first instance is replaced and never opened.
        Dim objMyConnection = New OleDbConnection()
        Dim objMyCommand As New OleDbCommand
        Try
            objMyConnection = New OleDbConnection(ConnectionString)
            objMyConnection.Open()
            Dim objDataSet As New DataSet
            objMyCommand.CommandText = "Select * from Companies where RecordStatus=1"
            MyFillOtherDB(objMyCommand, objDataSet, objMyConnection)
            ' MyFillOtherDB is given a fresh DataSet, so Tables(0) is the table this query filled,
            ' and its DefaultView is returned unsorted and unfiltered.
            objCompanydataView = objDataSet.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            objMyCommand.Dispose()
            ' Close is called only when the connection actually reached an open state; Dispose
            ' runs on every path.
            If objMyConnection.State <> ConnectionState.Closed Then
                objMyConnection.Close()
            End If
            objMyConnection.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' CompanyId goes into the SQL text unquoted, so it is expected to be the numeric id as text,
    ''' e.g. "5" gives "where CompanyId=5".
    ''' </summary>
    Public Shared Sub GetCompanyDetails(ByVal ConnectionString As String, ByRef objCompaniesdataView As DataView, ByVal CompanyId As String, ByRef objError As Data.Common.ErrorObj)
        Dim objMyConnection = New OleDbConnection()
        Dim objMyCommand As New OleDbCommand
        Try
            objMyConnection = New OleDbConnection(ConnectionString)
            objMyConnection.Open()
            Dim objDataSet As New DataSet
            objMyCommand.CommandText = "Select * from Companies where CompanyId=" + CompanyId + ""
            MyFillOtherDB(objMyCommand, objDataSet, objMyConnection)
            objCompaniesdataView = objDataSet.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            objMyCommand.Dispose()
            If objMyConnection.State <> ConnectionState.Closed Then
                objMyConnection.Close()
            End If
            objMyConnection.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Runs against the database prepared by setupDB rather than a passed connection string. It
    ''' counts Companies rows with this exact full name, and MyExecuteScalar fills isTrue from that
    ''' count.
    ''' </summary>
    Public Shared Sub CheckCompanyExists(ByVal CompanyFName As String, ByRef isTrue As Boolean)

        setupDB()
        Dim qString As String = ""
        Dim command = New OleDbCommand
        ' OleDb binds "?" placeholders by position, so the name given to AddWithValue is ignored
        ' and parameters must be added in the order they appear in the SQL.
        command.CommandText = "select count(1) from Companies where CompanyFName=?"
        ' A Nothing name is sent as "" so the parameter always carries a value.
        command.Parameters.AddWithValue("?", If(CompanyFName, ""))
        MyExecuteScalar(command, isTrue)
        UnloadDB(False)
    End Sub
#End Region

    'Department Management

#Region "Department Management"

    ''' <summary>
    ''' Same open/fill/close pattern as the company import, restricted to Departments with
    ''' RecordStatus 1.
    ''' </summary>
    Public Shared Sub ImportDepartmentsFromOtherDB(ByVal ConnectionString As String, ByRef objDepartmentdataView As DataView, ByRef objError As Data.Common.ErrorObj)
        Dim objMyConnection = New OleDbConnection()
        Dim objMyCommand As New OleDbCommand
        Try
            objMyConnection = New OleDbConnection(ConnectionString)
            objMyConnection.Open()
            Dim objDataSet As New DataSet
            objMyCommand.CommandText = "Select * from Departments where RecordStatus=1"
            MyFillOtherDB(objMyCommand, objDataSet, objMyConnection)
            objDepartmentdataView = objDataSet.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            objMyCommand.Dispose()
            If objMyConnection.State <> ConnectionState.Closed Then
                objMyConnection.Close()
            End If
            objMyConnection.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' DepartmentId is concatenated unquoted, so it must be the numeric id as text.
    ''' </summary>
    Public Shared Sub GetDepartmentDetails(ByVal ConnectionString As String, ByRef objDepartmentsdataView As DataView, ByVal DepartmentId As String, ByRef objError As Data.Common.ErrorObj)
        Dim objMyConnection = New OleDbConnection()
        Dim objMyCommand As New OleDbCommand
        Try
            objMyConnection = New OleDbConnection(ConnectionString)
            objMyConnection.Open()
            Dim objDataSet As New DataSet
            objMyCommand.CommandText = "Select * from Departments where DepartmentId=" + DepartmentId + ""
            MyFillOtherDB(objMyCommand, objDataSet, objMyConnection)
            objDepartmentsdataView = objDataSet.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            objMyCommand.Dispose()
            If objMyConnection.State <> ConnectionState.Closed Then
                objMyConnection.Close()
            End If
            objMyConnection.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Counts Departments rows with this exact full name through the shared database; a Nothing
    ''' name is compared as "".
    ''' </summary>
    Public Shared Sub CheckDepartmentExists(ByVal DepartmentFName As String, ByRef isTrue As Boolean)

        setupDB()
        Dim qString As String = ""
        Dim command = New OleDbCommand
        command.CommandText = "select count(1) from Departments where DepartmentFName=?"
        command.Parameters.AddWithValue("?", If(DepartmentFName, ""))
        MyExecuteScalar(command, isTrue)
        UnloadDB(False)
    End Sub

#End Region

    'Device Management

#Region "Device Management"

    ''' <summary>
    ''' Unlike companies and departments, no RecordStatus filter is applied, so every Devices row is
    ''' returned.
    ''' </summary>
    Public Shared Sub ImportDevicesFromOtherDB(ByVal ConnectionString As String, ByRef objDevicesdataView As DataView, ByRef objError As Data.Common.ErrorObj)
        Dim objMyConnection = New OleDbConnection()
        Dim objMyCommand As New OleDbCommand
        Try
            objMyConnection = New OleDbConnection(ConnectionString)
            objMyConnection.Open()
            Dim objDataSet As New DataSet
            objMyCommand.CommandText = "Select * from Devices"
            MyFillOtherDB(objMyCommand, objDataSet, objMyConnection)
            objDevicesdataView = objDataSet.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            objMyCommand.Dispose()
            If objMyConnection.State <> ConnectionState.Closed Then
                objMyConnection.Close()
            End If
            objMyConnection.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' Counts Devices rows matching DeviceFName through the shared database, with Nothing mapped to
    ''' "" as in the other existence checks.
    ''' </summary>
    Public Shared Sub CheckDeviceExists(ByVal DeviceFName As String, ByRef isTrue As Boolean)

        setupDB()
        Dim qString As String = ""
        Dim command = New OleDbCommand
        command.CommandText = "select count(1) from Devices where DeviceFName=?"
        command.Parameters.AddWithValue("?", If(DeviceFName, ""))
        MyExecuteScalar(command, isTrue)
        UnloadDB(False)
    End Sub

#End Region

    'Employee Management

#Region "Employee Management"

    ''' <summary>
    ''' Both tables are read over the same open connection, each into its own DataSet, so each
    ''' view's Tables(0) is unambiguous. If the first fill fails, neither view is assigned.
    ''' </summary>
    Public Shared Sub ImportEmployeesFromOtherDB(ByVal ConnectionString As String, ByRef objEmployeedataView As DataView, ByRef objEmployeeBiodataView As DataView, ByRef objError As Data.Common.ErrorObj)
        Dim objMyConnection = New OleDbConnection()
        Dim objMyCommand As New OleDbCommand
        Try
            objMyConnection = New OleDbConnection(ConnectionString)
            objMyConnection.Open()
            Dim objDataSet As New DataSet
            objMyCommand.CommandText = "Select * from Employees"
            MyFillOtherDB(objMyCommand, objDataSet, objMyConnection)
            objEmployeedataView = objDataSet.Tables(0).DefaultView

            Dim objBiodataSet As New DataSet
            ' A new command is used for the second query; the Finally disposes only the command
            ' the variable holds when it runs.
            objMyCommand = New OleDbCommand
            objMyCommand.CommandText = "Select * from EmployeesBio"
            MyFillOtherDB(objMyCommand, objBiodataSet, objMyConnection)
            objEmployeeBiodataView = objBiodataSet.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            objMyCommand.Dispose()
            If objMyConnection.State <> ConnectionState.Closed Then
                objMyConnection.Close()
            End If
            objMyConnection.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Writes device credentials and biometrics for one employee into the shared database. Password
    ''' and Card are skipped when "" or "0". Fingerprint and face data are stored by deleting the
    ''' matching EmployeesBio row and then inserting a replacement. arrFP must not be Nothing: its
    ''' Count is read unconditionally, and a throw there is recorded in objErrorObj after the
    ''' earlier updates have already run.
    ''' </summary>
    Public Shared Sub SaveEmployeeBioOtherDB(ByVal EmployeeId As Integer, ByVal Password As String, ByVal Card As String, ByVal Group As Integer, ByVal arrFP As ArrayList, ByVal Face As String, ByVal arrFPVersion As ArrayList, ByVal BioVer As String, ByRef objErrorObj As Data.Common.ErrorObj, Optional ByVal FromSensorId As Integer = -1)
        Try
            setupDB()

            If Password <> "" And Password <> "0" Then
                Dim objMyCommand2 = New OleDbCommand("Update Employees set EmployeeDevicePassword=? where EmployeeId=" & EmployeeId)
                objMyCommand2.Parameters.AddWithValue("?", Password)
                MyExecuteNonQuery(objMyCommand2)
            End If

            If Card <> "" And Card <> "0" Then
                Dim objMyCommand3 = New OleDbCommand("Update Employees set EmployeeRFIDNumber=? where EmployeeId=" & EmployeeId)
                objMyCommand3.Parameters.AddWithValue("?", Card)
                MyExecuteNonQuery(objMyCommand3)
            End If

            ' For an Integer, "<> Nothing" means "<> 0", so a group of 0 is never written. The
            ' value is stored as quoted text.
            If Group <> Nothing Then
                Dim objMyCommand4 = New OleDbCommand("Update Employees set EmployeeDeviceGroup='" & Group & "' where EmployeeId=" & EmployeeId)
                MyExecuteNonQuery(objMyCommand4)
            End If

            ' With FromSensorId = -1 each template i is stored with BioId i: three templates give
            ' BioIds 0, 1 and 2. With any other value, only arrFP(0) is stored, using BioId
            ' FromSensorId (e.g. 6), because the loop exits after the first pass. arrFPVersion
            ' needs an entry for every index used.
            If arrFP.Count > 0 Then
                Dim i As Integer
                Dim index As Integer = FromSensorId
                While i < arrFP.Count
                    If FromSensorId = -1 Then
                        index = i
                    End If
                    ' Deleting by employee, type, version and BioId first lets the following
                    ' insert act as a replace of that single slot.
                    Dim objMyCommand7 = New OleDbCommand("Delete from EmployeesBio where EmployeeId=" & EmployeeId & " and BioType='Fingerprint' and BioVersion=? and BioId=" & index)
                    objMyCommand7.Parameters.AddWithValue("?", Convert.ToString(arrFPVersion(i)))
                    MyExecuteNonQuery(objMyCommand7)

                    Dim objMyCommand8 = New OleDbCommand("Insert into EmployeesBio(EmployeeId,BioType,BioVersion,BioId,Bio) values(" & EmployeeId & ",'Fingerprint',?," & index & ",?)")
                    objMyCommand8.Parameters.AddWithValue("?", Convert.ToString(arrFPVersion(i)))
                    objMyCommand8.Parameters.AddWithValue("?", Convert.ToString(arrFP(i)))
                    ' An insert exception is discarded so the remaining templates and the face
                    ' step still run.
                    Try
                        MyExecuteNonQuery(objMyCommand8)
                    Catch ex As Exception
                    End Try
                    i += 1
                    If FromSensorId <> -1 Then
                        Exit While
                    End If
                End While
            End If

            ' The face is always stored with BioId 0, and a Nothing BioVer is written as "".
            If Face <> "" Then
                Dim objMyCommand5 = New OleDbCommand("Delete  from EmployeesBio where EmployeeId=" & EmployeeId & " and BioType='Face' and BioVersion=?")
                objMyCommand5.Parameters.AddWithValue("?", If(BioVer, ""))
                MyExecuteNonQuery(objMyCommand5)

                Dim objMyCommand6 = New OleDbCommand("Insert into EmployeesBio(EmployeeId,BioType,BioVersion,BioId,Bio) values(" & EmployeeId & ",'Face',?,0,?)")
                objMyCommand6.Parameters.AddWithValue("?", If(BioVer, ""))
                objMyCommand6.Parameters.AddWithValue("?", Face)
                Try
                    ' When DBTypeCode equals "123", the insert goes through MyExecuteOracleQuery
                    ' with the same values, and objMyCommand6 is built but never executed.
                    If DBTypeCode = "123" Then
                        MyExecuteOracleQuery(EmployeeId, "Face", BioVer, "0", Face)
                    Else
                        MyExecuteNonQuery(objMyCommand6)
                    End If
                Catch ex As Exception
                End Try
            End If

        Catch ex As Exception
            objErrorObj.Message = ex.Message()
        Finally
            ' Called from Finally, so UnloadDB(True) runs whether or not any step failed.
            UnloadDB(True)
        End Try
    End Sub
#End Region

    'Device Log Management

#Region "Device Log Management"


    ''' <summary>
    ''' Lists the log tables available in the other database; it runs no query, so objMyCommand is
    ''' only disposed.
    ''' </summary>
    Public Shared Sub GetDeviceLogsSchemaFromOtherDB(ByVal ConnectionString As String, ByRef objDataViewSchema As DataView, ByRef objError As Data.Common.ErrorObj)
        Dim objMyConnection = New OleDbConnection()
        Dim objMyCommand As New OleDbCommand
        Dim tbl As DataTable
        Dim restrictionValues As String()
        Try
            objMyConnection = New OleDbConnection(ConnectionString)
            objMyConnection.Open()
            ' For OleDb the restrictions are catalog, schema, table name and table type; only the
            ' type is fixed, to "TABLE", which excludes views and system tables.
            restrictionValues = New String() {Nothing, Nothing, Nothing, "TABLE"}
            tbl = objMyConnection.GetSchema("tables", restrictionValues)
            ' In a DataView filter "_" is a literal character and "%" is the wildcard, so names
            ' containing "DeviceLogs_", such as "DeviceLogs_3", are kept.
            objDataViewSchema = New DataView(tbl, "TABLE_NAME like  '%DeviceLogs_%'", "", DataViewRowState.CurrentRows)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            objMyCommand.Dispose()
            If objMyConnection.State <> ConnectionState.Closed Then
                objMyConnection.Close()
            End If
            objMyConnection.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Adds a device to the shared database and returns its new id through LastAddedDeviceId.
    ''' </summary>
    Public Shared Sub AddDeviceOtherDB(ByRef LastAddedDeviceId As Integer, ByVal objDevice As Device, ByRef objError As Data.Common.ErrorObj)
        Dim objDatatable(0) As DataTable
        Dim objMyCommand0 As OleDbCommand
        Try
            objError.Message = ValidateDevice(objDevice)
            ' Exact duplicate messages from ValidateDevice are turned into renames: "Test11" is
            ' appended to a duplicate full or short name, and "11" to a duplicate serial. Because
            ' ValidateDevice returns at its first failure, only that one case is seen, and
            ' validation is not run again after the rename.
            If objError.Message = "Device Full Name is Already Exists" Then
                objDevice.DeviceFName = objDevice.DeviceFName & "Test11"
                objError.Message = ""
            End If
            If objError.Message = "Device Short Name is Already Exists" Then
                objDevice.DeviceSName = objDevice.DeviceSName & "Test11"
                objError.Message = ""
            End If
            If objError.Message = "Device Serial Number is Already Exists" Then
                objDevice.SerialNumber = objDevice.SerialNumber & "11"
                objError.Message = ""
            End If

            ' Any other message stops the add. The Finally still runs, so UnloadDB(True) is called
            ' even though setupDB was not.
            If objError.Message <> "" Then
                Exit Sub
            End If
            setupDB()
            ' Sixteen "?" placeholders are bound from the array below, in order. DownLoadType is
            ' inlined as an integer between DeviceType and TimeZone, and the stamp, ping and
            ' FaceDeviceType columns get fixed literals.
            Dim objMyCommand3 As New OleDbCommand("Insert into Devices(DeviceFName,DeviceSName,SerialNumber,DeviceDirection,ConnectionType,IpAddress,BaudRate,ComPort,CommKey,TransactionStamp,OpStamp,LastPing,DeviceType,DownLoadType,TimeZone,DeviceLocation,TimeOut,C5,C6,C7,FaceDeviceType) values(?,?,?,?,?,?,?,?,?,'0','0','1900-01-01',?," & CInt(objDevice.DownLoadType) & ",?,?,?,?,?,?,'Normal')")
            For Each value As String In New String() {objDevice.DeviceFName, objDevice.DeviceSName, objDevice.SerialNumber, objDevice.DeviceDirection, objDevice.ConnectionType, objDevice.IpAddress, objDevice.BaudRate, objDevice.ComPort, objDevice.CommKey, objDevice.DeviceType, objDevice.TimeZone, objDevice.DeviceLocation, objDevice.TimeOut, objDevice.C5, objDevice.C6, objDevice.C7}
                ' Each Nothing value is bound as "".
                objMyCommand3.Parameters.AddWithValue("?", If(value, ""))
            Next
            MyExecuteNonQuery(objMyCommand3)

            ' The new id is taken as the largest DeviceId after the insert. If no row comes back,
            ' LastAddedDeviceId keeps the caller's value.
            objMyCommand0 = New OleDbCommand("Select max(DeviceId) as DeviceId From Devices")
            objDatatable(0) = New DataTable()
            MyTableFill(objMyCommand0, objDatatable(0))

            If objDatatable(0).Rows.Count > 0 Then
                LastAddedDeviceId = CInt(objDatatable(0).Rows(0).Item("DeviceId"))
            End If
        Catch ex As Exception
            objError.Message = ex.Message()
        Finally
            UnloadDB(True)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the first failing rule's message in a fixed order, or "" when all pass. Trim and Len
    ''' treat Nothing as "", so a missing name fails as empty. Full names may be up to 250
    ''' characters; short names and locations up to 50. The IP address is required only when
    ''' ConnectionType is exactly "Tcp/IP".
    ''' </summary>
    Public Shared Function ValidateDevice(ByVal objDevice As eTimeTrackLiteLibrary.Data.Master.Device) As String
        If Trim(objDevice.DeviceFName) = "" Then
            Return "Please Enter Device Full Name."
        ElseIf Len(objDevice.DeviceFName) > 250 Then
            Return "Please Enter Device Full Name with less than 250 characters."
        End If
        If Trim(objDevice.DeviceSName) = "" Then
            Return "Please Enter Short Name."
        ElseIf Len(objDevice.DeviceSName) > 50 Then
            Return "Please Enter Short Name with less than 50 characters."
        End If
        If Trim(objDevice.SerialNumber) = "" Then
            Return "Please Enter Device Serial Number."
        End If

        If Trim(objDevice.IpAddress) = "" And objDevice.ConnectionType = "Tcp/IP" Then
            Return "Please Enter Device Ip Address."
        End If
        If Not CommonFunctions.ValidateInteger(objDevice.CommKey) Then
            Return "Please Enter Comm Key as a numeric value."
        End If

        If Len(objDevice.DeviceLocation) > 50 Then
            Return "Please Enter Device Location with less than 50 characters."
        End If

        ' The DeviceManagement uniqueness checks are each called twice, once to test and once to
        ' return their message. AddDeviceOtherDB matches these messages word for word, so their
        ' text must stay in step.
        If DeviceManagement.ValidateDeviceFullName(objDevice.DeviceId, objDevice.DeviceFName) <> "" Then
            Return DeviceManagement.ValidateDeviceFullName(objDevice.DeviceId, objDevice.DeviceFName)
        End If
        If DeviceManagement.ValidateDeviceShortName(objDevice.DeviceId, objDevice.DeviceSName) <> "" Then
            Return DeviceManagement.ValidateDeviceShortName(objDevice.DeviceId, objDevice.DeviceSName)
        End If
        If DeviceManagement.ValidateDeviceSerialNumber(objDevice.DeviceId, objDevice.SerialNumber) <> "" Then
            Return DeviceManagement.ValidateDeviceSerialNumber(objDevice.DeviceId, objDevice.SerialNumber)
        End If

        Return ""
    End Function
    ''' <summary>
    ''' TableName is placed directly into the FROM clause, so it is expected to be one of the names
    ''' returned by GetDeviceLogsSchemaFromOtherDB. Only logs whose DeviceId matches a Devices row
    ''' are returned, ordered by user and then by log time.
    ''' </summary>
    Public Shared Sub GetDeviceLogsOtherDB(ByVal ConnectionString As String, ByRef objDataViewLogs As DataView, ByRef TableName As String, ByRef objError As Data.Common.ErrorObj)
        Dim objMyConnection = New OleDbConnection()
        Dim objMyCommand As New OleDbCommand
        Try
            objMyConnection = New OleDbConnection(ConnectionString)
            objMyConnection.Open()
            Dim objDataSet As New DataSet

            objMyCommand.CommandText = "Select D.UserId,D.LogDate,D.DeviceId,DeviceFName,DeviceSName,DeviceDirection,SerialNumber,ConnectionType,IpAddress,Timezone,DeviceLocation,TimeOut from " + TableName + " as D,Devices where D.DeviceId=Devices.DeviceId order by D.UserId,D.LogDate"
            MyFillOtherDB(objMyCommand, objDataSet, objMyConnection)
            objDataViewLogs = objDataSet.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            objMyCommand.Dispose()
            If objMyConnection.State <> ConnectionState.Closed Then
                objMyConnection.Close()
            End If
            objMyConnection.Dispose()
        End Try
    End Sub

#End Region


End Class
End Namespace
