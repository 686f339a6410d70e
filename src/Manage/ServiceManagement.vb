' Database routines for employees and devices, each opening its own OleDb connection through
' setupDB1 from sSource and sPreviousPage. Each one passes its SQL through RefineQueryForWeb for
' that connection before running it. Failures are written to the Message of the error object the
' caller passes in rather than thrown, and a Finally block closes and disposes the connection.
' Employee photos are stored and then pushed to devices, and a device code is resolved to an
' employee id, inserting a default employee if none matches. Device error rows and device stamps
' are written by serial number, and log text is XOR-transformed with a fixed key.
Imports System.IO

Namespace Manage

    Partial Public Class ServiceManagement
        Inherits DatabaseConnection



        ''' <summary>
        ''' Stores a base64 photo for one employee and then pushes the employee and photo to the
        ''' devices in objDataview. An empty BioUserPicContent does nothing beyond opening and
        ''' closing the connection. A failure to store or push the photo is reported in objErrorObj.
        ''' </summary>
        Public Shared Sub SaveEmployeeBioPic(ByVal sSource As String, ByVal EmployeeId As Integer, ByVal BioUserPicContent As String, ByRef objErrorObj As eTimeTrackLiteLibrary.Data.Common.ErrorObj, ByVal sPreviousPage As String, ByVal objDataview As DataView _
                                             , ByVal EmployeeCode As String)
            Dim sqlConn As OleDb.OleDbConnection = Nothing
            Dim sSQLString As String
            Try
                ' setupDB1 fills sqlConn through its ByRef argument, and the Finally block below
                ' relies on that same variable to close and dispose the connection.
                setupDB1(sqlConn, sSource, sPreviousPage)
                sqlConn.Open()
                ' With an empty string no SQL runs and no device command is sent, and objErrorObj
                ' is left untouched unless opening the connection failed.
                If BioUserPicContent <> "" Then

                    ' When DBTypeCode is "123" the photo goes into BIOPhotoPic as decoded bytes;
                    ' otherwise the base64 text itself goes into BIOPhoto1.
                    If DBTypeCode = "123" Then
                        Try
                            Dim bytBioUserPicStream As Byte() = Nothing
                            ' A string that is not valid base64 throws here; the catch below reports
                            ' it, and neither the row nor the devices change.
                            bytBioUserPicStream = Convert.FromBase64String(BioUserPicContent)


                            Dim cmdInsert As New System.Data.OleDb.OleDbCommand
                            cmdInsert.CommandText = "Update Employees set BIOPhotoPic=? where EmployeeId=?"
                            cmdInsert.CommandType = System.Data.CommandType.Text
                            cmdInsert.Connection = sqlConn
                            ' The command text that actually runs is whatever RefineQueryForWeb
                            ' returns for this connection, so the placeholders must survive that
                            ' call in the same order.
                            cmdInsert.CommandText = RefineQueryForWeb(cmdInsert.CommandText, sqlConn)

                            ' OleDb binds "?" placeholders by position, not by name, so these two
                            ' AddWithValue calls must stay in the order BIOPhotoPic then
                            ' EmployeeId.
                            cmdInsert.Parameters.AddWithValue("@BIOPhotoPic", bytBioUserPicStream)
                            cmdInsert.Parameters.AddWithValue("@EmployeeId", EmployeeId)

                            Try

                                ' The device push below runs only after this update succeeds, so a
                                ' failed update leaves every device unchanged.
                                cmdInsert.ExecuteNonQuery()
                                Try
                                    ' An empty view skips the push. Otherwise the user record is
                                    ' sent before its photo, and the photo is sent as the original
                                    ' base64 string, not the decoded bytes.
                                    If objDataview.Count > 0 Then
                                        ExecuteDeviceCommands_AddUser(EmployeeCode, objDataview, sSource, sPreviousPage)
                                        ExecuteDeviceCommands_AddUserPic(EmployeeCode, BioUserPicContent, objDataview, sSource, sPreviousPage)
                                    End If
                                Catch ex As Exception
                                    Dim sErrorText As String = ex.ToString
                                    Console.WriteLine("ErrorEx:= " & ex.ToString)
                                    ' Only ex.Message reaches the caller; the full text goes to
                                    ' the console, and sErrorText is not read.
                                    objErrorObj.Message = ex.Message
                                End Try
                            Catch ex As Exception
                                Dim sErrorText As String = ex.ToString
                                Console.WriteLine("ErrorEx:= " & ex.ToString)
                                objErrorObj.Message = ex.Message
                            End Try
                        Catch ex As Exception
                            Dim sErrorText As String = ex.ToString
                            Console.WriteLine("ErrorEx:= " & ex.ToString)
                            objErrorObj.Message = ex.Message
                        End Try

                    Else

                        Try
                            ' BIOPhoto1 is first blanked for this employee in a separate
                            ' statement, then set to the new content by the parameterised update
                            ' that follows.
                            Dim delCmd As New OleDb.OleDbCommand("update Employees set BIOPhoto1='" & "" & "' where EmployeeId='" & EmployeeId & "'")
                            delCmd.CommandType = CommandType.Text
                            delCmd.Connection = sqlConn
                            delCmd.CommandText = RefineQueryForWeb(delCmd.CommandText, sqlConn)
                            delCmd.ExecuteNonQuery()

                            Dim objCmd As New OleDb.OleDbCommand("update Employees set BIOPhoto1=? where EmployeeId=?")
                            objCmd.CommandType = CommandType.Text
                            objCmd.Connection = sqlConn
                            objCmd.CommandText = RefineQueryForWeb(objCmd.CommandText, sqlConn)
                            objCmd.Parameters.AddWithValue("@BIOPhoto1", BioUserPicContent)
                            ' EmployeeId is bound as a string here, matching the quoted comparison
                            ' in the blanking statement above.
                            objCmd.Parameters.AddWithValue("@EmployeeId", CStr(EmployeeId))
                            Try
                                objCmd.ExecuteNonQuery()

                                Try
                                    If objDataview.Count > 0 Then
                                        ExecuteDeviceCommands_AddUser(EmployeeCode, objDataview, sSource, sPreviousPage)
                                        ExecuteDeviceCommands_AddUserPic(EmployeeCode, BioUserPicContent, objDataview, sSource, sPreviousPage)
                                    End If
                                Catch ex As Exception
                                    ' A device push failure is reported, but the photo already
                                    ' stored in BIOPhoto1 stays stored.
                                    objErrorObj.Message = ex.Message
                                End Try
                            Catch ex As Exception
                                objErrorObj.Message = ex.Message
                            End Try

                            objCmd.Dispose()
                        Catch ex As Exception
                            Dim sErrorText As String
                            sErrorText = ex.ToString
                            objErrorObj.Message = ex.Message
                        End Try
                    End If
                End If

            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                ' The connection may still be closed if Open threw, so Close is called only when
                ' its state is not Closed; Dispose runs either way.
                If sqlConn.State <> ConnectionState.Closed Then
                    sqlConn.Close()
                End If
                sqlConn.Dispose()
                sqlConn = Nothing
            End Try
        End Sub
        ''' <summary>
        ''' Resolves a device-side employee code to an EmployeeId, returning the name, company and
        ''' privilege (column C7) of the first active match. When MasterId is 1 it records DeviceId
        ''' as that employee's master device. When nothing matches, it inserts a default employee
        ''' for the code, unless an active employee already uses it as EmployeeCode or device code,
        ''' and returns that id. objError is always replaced with a new object, and EmployeeId
        ''' starts at 0, so 0 on return means no id was found or created.
        ''' </summary>
        Public Shared Sub getEmployeeIdbyDeviceCodeForWeb(ByVal sSource As String, ByVal DeviceCode As String, ByVal LoginUserId As Integer, ByRef EmployeeId As Integer, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj, ByRef intPrivilege As Integer, ByVal sPreviousPage As String, ByVal DeviceId As String, ByVal MasterId As String, Optional ByRef EmployeeName As String = "", Optional ByRef CompanyId As Integer = 0)
            EmployeeId = 0
            objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj

            objError.Message = ""
            Dim sSQLString As String
            Dim sqlReader As OleDb.OleDbDataReader
            Dim SqlConn As OleDb.OleDbConnection = Nothing
            Dim sqlCmd As OleDb.OleDbCommand

            Try

                setupDB1(SqlConn, sSource, sPreviousPage)
                SqlConn.Open()
                ' Only active rows (RecordStatus=1) are considered, and only the first row read is
                ' used if several share the device code.
                sqlCmd = New OleDb.OleDbCommand("Select EmployeeId,CompanyId, EmployeeName, C7 From Employees Where EmployeeCodeInDevice=?  and RecordStatus=1 ")
                sqlCmd.CommandType = CommandType.Text
                sqlCmd.Connection = SqlConn
                sqlCmd.CommandText = RefineQueryForWeb(sqlCmd.CommandText, SqlConn)
                ' The code is trimmed, so " 105 " and "105" find the same employee.
                sqlCmd.Parameters.AddWithValue("@EmployeeCodeInDevice", Trim(DeviceCode))

                sqlReader = sqlCmd.ExecuteReader()
                Dim bEmployeeAlreadyExists As Boolean = False

                If sqlReader.Read Then
                    EmployeeId = sqlReader("EmployeeId")
                    EmployeeName = sqlReader("EmployeeName")
                    CompanyId = sqlReader("CompanyId")
                    Try
                        ' If C7 cannot be converted to an integer, for example a null column, the
                        ' privilege becomes -1 instead of failing the lookup.
                        intPrivilege = sqlReader("C7")
                    Catch ex As Exception
                        intPrivilege = -1
                    End Try
                    bEmployeeAlreadyExists = True
                End If
                sqlReader.Close()
                Try
                    ' Any failure in this block, including a MasterId that is not numeric, is
                    ' swallowed, so the lookup result is still returned.
                    If CDbl(MasterId) = 1 And bEmployeeAlreadyExists Then
                        Dim objCmd As New OleDb.OleDbCommand("Update Employees set MasterDeviceId=? where EmployeeId=" & EmployeeId)
                        objCmd.CommandType = CommandType.Text
                        objCmd.Connection = SqlConn
                        objCmd.CommandText = RefineQueryForWeb(objCmd.CommandText, SqlConn)
                        ' A null DeviceId is written as an empty string.
                        objCmd.Parameters.AddWithValue("@MasterDeviceId", If(DeviceId, ""))
                        objCmd.ExecuteNonQuery()
                    End If
                Catch ex As Exception
                End Try
                sqlCmd.Dispose()

                ' Reached only when no active employee has this device code. The new employee gets
                ' the trimmed code as its EmployeeCode, name and device code, so " 105 " becomes
                ' "105" in all three.
                If EmployeeId = 0 Then
                    Dim EmpObj As New eTimeTrackLiteLibrary.Data.Master.Employee
                    EmpObj.EmployeeCode = Trim(DeviceCode)
                    EmpObj.EmployeeName = Trim(DeviceCode)
                    EmpObj.DeviceCode = Trim(DeviceCode)

                    eTimeTrackLiteLibrary.Utilities.CommonFunctions.BreakStringIntoStringandNumber(EmpObj.EmployeeCode, EmpObj.StringCode, EmpObj.NumericCode)
                    ' The new employee is tied to company, department and category 1 with the
                    ' default short names.
                    EmpObj.CompanySName = "Default"
                    EmpObj.CompanyId = 1
                    EmpObj.DepartmentSName = "Default"
                    EmpObj.DepartmentId = 1
                    EmpObj.CategorySName = "Default"
                    EmpObj.CategoryId = 1
                    EmpObj.EmployementType = "Permanent"
                    EmpObj.Gender = "Male"
                    EmpObj.Status = "Working"
                    EmpObj.Designation = ""
                    EmpObj.HolidayGroup = -1
                    EmpObj.Grade = ""
                    EmpObj.ShiftGroupId = 0
                    EmpObj.Team = ""
                    ' When no match was found, intPrivilege still holds the caller's value, and
                    ' that value becomes the new employee's C7 privilege.
                    EmpObj.Privilege = CStr(intPrivilege)
                    ' Unlike the master update above, this conversion is not guarded. A
                    ' non-numeric MasterId, or a non-numeric DeviceId when MasterId is 1, lands in
                    ' the outer catch, and EmployeeId stays 0.
                    If CDbl(MasterId) = 1 Then
                        EmpObj.MasterId = CInt(DeviceId)
                    Else
                        EmpObj.MasterId = 0
                    End If
                    EmpObj.DeviceExpiryRule = 0
                    EmpObj.DeviceExpirySartDate = "2000-01-01"
                    EmpObj.DeviceExpiryEndDate = "2025-01-01"

                    ' Matches on either column, so an active employee whose EmployeeCode equals
                    ' the device code also blocks the insert. In that case EmployeeId is that
                    ' employee's id.
                    Dim strSQLreader As String = "Select EmployeeId From Employees Where ( EmployeeCode=  ? or EmployeeCodeInDevice=? ) and EmployeeId <> " & EmpObj.EmployeeId & " and RecordStatus=1 "
                    ' The two parameters follow placeholder order: EmployeeCode first, then
                    ' EmployeeCodeInDevice, both trimmed.
                    Dim cmdCheckDuplicate As New OleDb.OleDbCommand(strSQLreader, SqlConn)
                    cmdCheckDuplicate.Parameters.AddWithValue("@EmployeeCode", Trim(EmpObj.EmployeeCode))
                    cmdCheckDuplicate.Parameters.AddWithValue("@EmployeeCodeInDevice", Trim(EmpObj.DeviceCode))

                    Dim reader As OleDb.OleDbDataReader = cmdCheckDuplicate.ExecuteReader
                    ' No active row uses the code, so a new employee is inserted; otherwise the
                    ' existing row's id is reused without inserting.
                    If Not reader.Read Then

                        Try
                            ' There are 24 placeholders, and they are bound in the same order as
                            ' the AddWithValue calls below. RecordStatus, DeviceExpiryRule and the
                            ' two expiry dates are fixed in the SQL text, not taken from EmpObj.
                            Dim strSQLstring As String = "Insert into Employees(EmployeeName,EmployeeCode,Gender,CompanyId,DepartmentId,Designation,CategoryId,EmployementType,Status,DOJ,DOR,DOC,EmployeeCodeInDevice,StringCode,NumericCode,Location,Grade,Team,HolidayGroup,ShiftGroupId,ShiftRosterId,RecordStatus,C7,MasterDeviceId,DeviceExpiryRule,DeviceExpiryStartDate,DeviceExpiryEndDate, VerificationType) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,1,?,?,0,'2000-01-01','2025-01-01',?)"
                            Dim objCmd As New OleDb.OleDbCommand
                            objCmd.Connection = SqlConn
                            objCmd.CommandText = RefineQueryForWeb(strSQLstring, SqlConn)
                            objCmd.Parameters.AddWithValue("@EmployeeName", Trim(EmpObj.EmployeeName))
                            objCmd.Parameters.AddWithValue("@EmployeeCode", Trim(EmpObj.EmployeeCode))
                            objCmd.Parameters.AddWithValue("@Gender", Trim(EmpObj.Gender))
                            objCmd.Parameters.AddWithValue("@CompanyId", CStr(EmpObj.CompanyId))
                            objCmd.Parameters.AddWithValue("@DepartmentId", CStr(EmpObj.DepartmentId))
                            objCmd.Parameters.AddWithValue("@Designation", If(EmpObj.Designation, ""))
                            objCmd.Parameters.AddWithValue("@CategoryId", CStr(EmpObj.CategoryId))
                            objCmd.Parameters.AddWithValue("@EmployementType", If(EmpObj.EmployementType, ""))
                            objCmd.Parameters.AddWithValue("@Status", If(EmpObj.Status, ""))
                            ' The three dates are bound as "yyyy-MM-dd" strings, not as date
                            ' values.
                            objCmd.Parameters.AddWithValue("@DOJ", EmpObj.DOJ.ToString("yyyy-MM-dd"))
                            objCmd.Parameters.AddWithValue("@DOR", EmpObj.DOR.ToString("yyyy-MM-dd"))
                            objCmd.Parameters.AddWithValue("@DOC", EmpObj.DOC.ToString("yyyy-MM-dd"))
                            objCmd.Parameters.AddWithValue("@EmployeeCodeInDevice", Trim(EmpObj.DeviceCode))
                            objCmd.Parameters.AddWithValue("@StringCode", If(EmpObj.StringCode, ""))
                            objCmd.Parameters.AddWithValue("@NumericCode", If(EmpObj.NumericCode, ""))
                            objCmd.Parameters.AddWithValue("@Location", If(EmpObj.Location, ""))
                            objCmd.Parameters.AddWithValue("@Grade", If(EmpObj.Grade, ""))
                            objCmd.Parameters.AddWithValue("@Team", If(EmpObj.Team, ""))
                            objCmd.Parameters.AddWithValue("@HolidayGroup", EmpObj.HolidayGroup)
                            objCmd.Parameters.AddWithValue("@ShiftGroupId", EmpObj.ShiftGroupId)
                            objCmd.Parameters.AddWithValue("@ShiftRosterId", EmpObj.ShiftRosterId)
                            objCmd.Parameters.AddWithValue("@C7", If(EmpObj.Privilege, ""))
                            objCmd.Parameters.AddWithValue("@MasterDeviceId", CStr(EmpObj.MasterId))
                            objCmd.Parameters.AddWithValue("@VerificationType", If(EmpObj.VerificationType, ""))
                            objCmd.ExecuteNonQuery()
                            objCmd.Dispose()

                            ' The new id is read back by the device code just stored.
                            sSQLString = "Select max(EmployeeId)  From Employees where EmployeeCodeInDevice=? and RecordStatus=1"
                            ' Because the duplicate check found no active row with this device
                            ' code, the largest matching id is normally the row just inserted.
                            Dim cmd As New OleDb.OleDbCommand
                            cmd.Connection = SqlConn
                            cmd.CommandText = RefineQueryForWeb(sSQLString, SqlConn)
                            cmd.Parameters.AddWithValue("@EmployeeCodeInDevice", Trim(EmpObj.DeviceCode))
                            Dim dR As OleDb.OleDbDataReader

                            dR = cmd.ExecuteReader

                            ' If the read returns no row, EmpObj.EmployeeId keeps its earlier
                            ' value, and that value becomes EmployeeId.
                            If dR.Read Then
                                EmpObj.EmployeeId = dR(0)
                            End If
                        Catch ex As Exception
                            'added on 23/5/9 to handle employeecodeindevice unique constrait error
                            Dim strSQLreader1 As String = "Select EmployeeId From Employees Where ( EmployeeCode=  ? or EmployeeCodeInDevice=? ) and EmployeeId <> " & EmpObj.EmployeeId & " and RecordStatus=1 "
                            ' If the duplicate check still finds nothing, the insert's error is
                            ' reported and EmpObj.EmployeeId is returned as it was.
                            Dim cmdCheckDuplicate1 As New OleDb.OleDbCommand(strSQLreader1, SqlConn)
                            cmdCheckDuplicate1.Parameters.AddWithValue("@EmployeeCode", Trim(EmpObj.EmployeeCode))
                            cmdCheckDuplicate1.Parameters.AddWithValue("@EmployeeCodeInDevice", Trim(EmpObj.DeviceCode))

                            Dim reader1 As OleDb.OleDbDataReader = cmdCheckDuplicate1.ExecuteReader
                            ' A row that matches now, though the first check found none, is taken
                            ' as the employee for this code, and the insert error is not reported.
                            If reader1.Read Then
                                EmpObj.EmployeeId = reader1(0)
                            Else
                                objError.Message = ex.Message
                            End If
                        End Try
                    Else
                        ' Example: device code "105" with an active employee whose EmployeeCode is
                        ' "105" returns that employee's id, and no row is inserted.
                        EmpObj.EmployeeId = reader(0)
                    End If
                    ' This is the only place the out-parameter receives an id on the insert path.
                    EmployeeId = EmpObj.EmployeeId
                End If

                sqlReader.Close()

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                If SqlConn.State <> ConnectionState.Closed Then
                    SqlConn.Close()
                End If
                SqlConn.Dispose()
                SqlConn = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Appends one row to DeviceErrorMessages. Null strings are stored as empty, and
        ''' CreatedDate is stored exactly as the caller formats it.
        ''' </summary>
        Public Shared Sub AddDeviceErrorMessage(ByVal SerialNumber As String, ByVal ErrorMessage As String, ByVal LogStream As String, ByVal CreatedDate As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj, ByVal sSource As String, ByVal sPreviousPage As String)
            Dim SqlConn As OleDb.OleDbConnection = Nothing

            Try

                setupDB1(SqlConn, sSource, sPreviousPage)
                SqlConn.Open()
                Dim sqlCmd = New OleDb.OleDbCommand
                sqlCmd.CommandType = CommandType.Text
                sqlCmd.Connection = SqlConn
                sqlCmd.CommandText = "insert into DeviceErrorMessages(SerialNumber,ErrorMessage,LogStream,CreatedDate) values(?,?,?,?)"
                sqlCmd.CommandText = RefineQueryForWeb(sqlCmd.CommandText, SqlConn)
                ' Parameter order must match the column list: SerialNumber, ErrorMessage,
                ' LogStream, CreatedDate.
                sqlCmd.Parameters.AddWithValue("@SerialNumber", If(SerialNumber, ""))
                sqlCmd.Parameters.AddWithValue("@ErrorMessage", If(ErrorMessage, ""))
                sqlCmd.Parameters.AddWithValue("@LogStream", If(LogStream, ""))
                sqlCmd.Parameters.AddWithValue("@CreatedDate", If(CreatedDate, ""))

                sqlCmd.ExecuteNonQuery()
                sqlCmd.Dispose()
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                If SqlConn.State <> ConnectionState.Closed Then
                    SqlConn.Close()
                End If
                SqlConn.Dispose()
                SqlConn = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Sets OpStamp on every Devices row with this serial number. An unknown serial updates no
        ''' rows and reports no error. OpStamp is ByRef but is only read here.
        ''' </summary>
        Public Shared Sub UpdateDeviceOpStampBySerialNumber(ByVal SerialNumber As String, ByRef OpStamp As String, ByRef objErrorObj As eTimeTrackLiteLibrary.Data.Common.ErrorObj, ByVal sSource As String, ByVal sPreviousPage As String)
            Dim sqlConn As OleDb.OleDbConnection = Nothing
            Try

                setupDB1(sqlConn, sSource, sPreviousPage)
                sqlConn.Open()

                Dim sqlCmd = New OleDb.OleDbCommand
                sqlCmd.CommandType = CommandType.Text
                sqlCmd.Connection = sqlConn
                sqlCmd.CommandText = "Update Devices set OpStamp=? where SerialNumber= ?"
                sqlCmd.CommandText = RefineQueryForWeb(sqlCmd.CommandText, sqlConn)
                ' OpStamp is bound before SerialNumber because the SET placeholder comes before
                ' the WHERE placeholder.
                sqlCmd.Parameters.AddWithValue("@OpStamp", If(OpStamp, ""))
                sqlCmd.Parameters.AddWithValue("@SerialNumber", If(SerialNumber, ""))

                sqlCmd.ExecuteNonQuery()
                sqlCmd.Dispose()
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                If sqlConn.State <> ConnectionState.Closed Then
                    sqlConn.Close()
                End If
                sqlConn.Dispose()
                sqlConn = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Same pattern as the OpStamp update, writing AttPhotoStamp instead. A null stamp or
        ''' serial is sent as an empty string.
        ''' </summary>
        Public Shared Sub UpdateDevicePhotoStampBySerialNumber(ByVal SerialNumber As String, ByRef AttPhotoStamp As String, ByRef objErrorObj As eTimeTrackLiteLibrary.Data.Common.ErrorObj, ByVal sSource As String, ByVal sPreviousPage As String)
            Dim sqlConn As OleDb.OleDbConnection = Nothing
            Try

                setupDB1(sqlConn, sSource, sPreviousPage)
                sqlConn.Open()

                Dim sqlCmd = New OleDb.OleDbCommand
                sqlCmd.CommandType = CommandType.Text
                sqlCmd.Connection = sqlConn
                sqlCmd.CommandText = "Update Devices set AttPhotoStamp=? where SerialNumber= ?"
                sqlCmd.CommandText = RefineQueryForWeb(sqlCmd.CommandText, sqlConn)
                sqlCmd.Parameters.AddWithValue("@AttPhotoStamp", If(AttPhotoStamp, ""))
                sqlCmd.Parameters.AddWithValue("@SerialNumber", If(SerialNumber, ""))

                sqlCmd.ExecuteNonQuery()
                sqlCmd.Dispose()
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                If sqlConn.State <> ConnectionState.Closed Then
                    sqlConn.Close()
                End If
                sqlConn.Dispose()
                sqlConn = Nothing
            End Try
        End Sub

        Private Shared Sub WriteErrorText1(ByVal str As String)
            Dim sOutFilespec As String
            sOutFilespec = AppDomain.CurrentDomain.BaseDirectory + "\" + "ErrorFiles" + "\" + "ErrorTestLog" + ".txt"
            Dim oStreamWriter As StreamWriter
            Try
            Catch ex As Exception
                'Suppress
            End Try
        End Sub

        ''' <summary>
        ''' XORs each character's UTF-16 code with the key character at position iCount Mod key
        ''' length. Because (c Xor k) Xor k = c, running the output through again restores the
        ''' input. An empty string returns empty, and Nothing throws at szPlainText.Length.
        ''' </summary>
        Public Shared Function DecryptLogs_XORCipher(ByVal szPlainText As String) As String

            'Declare variables
            Dim szInputStringBuild As New System.Text.StringBuilder(szPlainText)
            Dim szOutStringBuild As New System.Text.StringBuilder(szPlainText.Length)
            Dim Cipher As Char
            Dim sKey As String


            ' With a one-character key, iCount Mod 1 is always 0, so every character is XORed with
            ' the same key character.
            sKey = "J"

            'Step 2: Create Output String using XOR between each character from String and Key
            For iCount As Integer = 0 To szPlainText.Length - 1
                Cipher = szInputStringBuild.Chars(iCount)
                ' AscW and ChrW work on 16-bit character codes, so the result stays within one
                ' Char per input character and the output length equals the input length.
                Cipher = ChrW(AscW(Cipher) Xor AscW(sKey.Chars(iCount Mod sKey.Length)))
                szOutStringBuild.Append(Cipher)
            Next

            'Step 3: Return
            Return szOutStringBuild.ToString()
        End Function


    End Class

End Namespace
