' Queues commands for devices by writing Pending rows into the DeviceCommands table, and reads
' Devices rows by name or by MasterId. The query methods and AddDeviceCommand each open their own
' OleDb connection through setupDB1, pass their SQL through RefineQueryForWeb, and close and
' dispose the connection in Finally. Each ExecuteDeviceCommands_ method builds one tab-separated
' command line for a user, then calls AddDeviceCommand once per row with a non-empty SerialNumber
' in the DataView it is given. AddDeviceCommand decides whether a row is inserted at all and, when
' DBTypeCode is "123", how the command text is stored across the DeviceCommand and
' DeviceCommandFace columns.
Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
Partial Public Class ServiceManagement

    ''' <summary>
    ''' Returns the DeviceId of the Devices row whose DeviceSName is 'Mobile', as a string.
    ''' </summary>
    Public Shared Sub GetMobileDeviceId(ByRef DeviceId As String, ByVal sSource As String, ByVal sPreviousPage As String)
        ' Assigning the integer 0 to the String parameter stores "0". The caller sees this value
        ' when no row matches, and also when an exception is caught and discarded by the empty
        ' Catch below.
        DeviceId = 0
        Dim DBCon As OleDbConnection = Nothing
        Try
            setupDB1(DBCon, sSource, sPreviousPage)
            DBCon.Open()

            '* Declarations ***************************************************************************************************
            Dim DBCmd As OleDbCommand
            Dim DBAdapter As OleDbDataAdapter
            Dim SQL As String
            Dim SQLDS As New DataSet

            SQL = "select * from Devices where DeviceSName='Mobile' "

            DBCmd = New OleDbCommand
            DBCmd.Connection = DBCon
            DBCmd.CommandText = RefineQueryForWeb(SQL, DBCon)
            DBCmd.CommandType = CommandType.Text
            DBAdapter = New OleDbDataAdapter
            DBAdapter.SelectCommand = DBCmd
            DBAdapter.Fill(SQLDS)

            '* Fetch Devices Record ***************************************************************************************************
            If SQLDS.Tables(0).Rows.Count > 0 Then
                ' If several rows are named 'Mobile', the first one returned is used. The query
                ' has no ORDER BY, so the database decides which row comes first.
                DeviceId = SQLDS.Tables(0).Rows(0).Item("DeviceId").ToString
            Else
                DeviceId = 0
            End If
            DBCmd.Dispose()
            DBAdapter.Dispose()
        Catch ex As Exception
        Finally
            ' The connection is closed only if it is still open, and it is disposed either way, so
            ' a failed query does not leave the connection open.
            If DBCon.State <> ConnectionState.Closed Then
                DBCon.Close()
            End If
            DBCon.Dispose()
            DBCon = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Fills objdataview with every Devices row whose MasterId equals DeviceId. If nothing matches,
    ''' the view is empty rather than Nothing. objError must not be Nothing, because the Catch
    ''' writes to its Message.
    ''' </summary>
    Public Shared Sub GetSlaveDeviceListByMaster(ByRef objdataview As DataView, ByVal DeviceId As String, ByRef objError As Data.Common.ErrorObj, ByVal sSource As String, ByVal sPreviousPage As String)
        Dim DBCon As OleDbConnection = Nothing
        Try
            setupDB1(DBCon, sSource, sPreviousPage)
            DBCon.Open()

            '* Declarations ***************************************************************************************************
            Dim DBCmd As OleDbCommand
            Dim DBAdapter As OleDbDataAdapter
            Dim SQL As String
            Dim SQLDS As New DataSet

            SQL = "select * from  Devices where MasterId =?"
            DBCmd = New OleDbCommand
            DBCmd.Connection = DBCon
            DBCmd.CommandText = RefineQueryForWeb(SQL, DBCon)
            ' The string DeviceId is converted to an integer when the query runs. A non-numeric
            ' value fails, the error goes to objError, and objdataview is left as passed in.
            DBCmd.Parameters.Add("@MasterId", OleDbType.Integer).Value = DeviceId
            DBCmd.CommandType = CommandType.Text
            DBAdapter = New OleDbDataAdapter
            DBAdapter.SelectCommand = DBCmd
            DBAdapter.Fill(SQLDS)
            ' This is the DefaultView of the one table the select filled, with no filter or sort
            ' applied.
            objdataview = SQLDS.Tables(0).DefaultView

            '* Fetch Devices Record ***************************************************************************************************
            DBCmd.Dispose()
            DBAdapter.Dispose()
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            If DBCon.State <> ConnectionState.Closed Then
                DBCon.Close()
            End If
            DBCon.Dispose()
            DBCon = Nothing
        End Try
    End Sub
    Public Shared Sub AddDeviceCommand(ByVal SerialNumber As String, ByVal objDeviceCommand As DeviceCommand, ByVal CreationDate As String, ByVal ExecutionDate As String, ByRef objError As Data.Common.ErrorObj, ByVal sSource As String, ByVal sPreviousPage As String, Optional ByRef CommandId As Integer = 0)
        ' The CreationDate argument is overwritten here with the current local time, including
        ' seconds. Each inserted row therefore records when it was queued, not the value the
        ' caller passed in.
        CreationDate = Now.ToString("yyyy-MM-dd HH:mm:ss")
        Dim DBCon As OleDbConnection = Nothing
        Dim ConStr As String = ""
        Try

            setupDB1(DBCon, sSource, sPreviousPage)
            ' The connection string is kept so that the split inserts below can open separate
            ' connections with the same settings.
            ConStr = DBCon.ConnectionString
            DBCon.Open()

            Dim CheckTrue As Boolean = True
            ' Titles that contain finger, face, pic or palm, in any letter case, skip the
            ' duplicate check, so every call queues a new row for them. Any other title is
            ' inserted only if no Pending row with the same Title and SerialNumber exists. For
            ' example, a second "Add User 12" for the same device is dropped while the first one
            ' is still Pending.
            If objDeviceCommand.Title.ToLower.Contains("finger") Or objDeviceCommand.Title.ToLower.Contains("face") Or objDeviceCommand.Title.ToLower.Contains("pic") Or objDeviceCommand.Title.ToLower.Contains("palm") Then
            Else
                Dim DBCmd As New OleDbCommand
                DBCmd.CommandType = CommandType.Text
                DBCmd.Connection = DBCon
                Dim SQL As String
                Dim DBAdapter As OleDbDataAdapter

                Dim SQLDS As New DataSet
                ' OleDb binds ? placeholders by position and ignores the parameter names. The Add
                ' calls here and in each insert must therefore follow the order of the
                ' placeholders.
                SQL = "select DeviceCommandId from DeviceCommands where Title=? and Status='Pending' and SerialNumber=?"
                DBCmd.CommandText = RefineQueryForWeb(SQL, DBCon)
                DBCmd.Parameters.Add("@Title", OleDbType.VarChar, 255).Value = objDeviceCommand.Title
                DBCmd.Parameters.Add("@SerialNumber", OleDbType.VarChar, 255).Value = SerialNumber
                DBCmd.CommandType = CommandType.Text
                DBAdapter = New OleDbDataAdapter
                DBAdapter.SelectCommand = DBCmd
                DBAdapter.Fill(SQLDS)
                DBCmd.Dispose()
                DBAdapter.Dispose()

                ' When a duplicate is found, nothing is inserted and objError is not touched. The
                ' caller cannot tell a skipped duplicate from a successful insert.
                If SQLDS.Tables(0).Rows.Count > 0 Then
                    CheckTrue = False
                End If
            End If


            Dim DeviceCommandId As Integer = 0
            If CheckTrue = True Then
                Dim DBCmd As New OleDbCommand
                DBCmd.CommandType = CommandType.Text
                DBCmd.Connection = DBCon
                ' In this plain insert, Status is written as the literal 'Pending' rather than
                ' passed as a parameter.
                DBCmd.CommandText = "insert into DeviceCommands(Title, DeviceCommand, SerialNumber, Status, Type, CreationDate, ExecutionDate) values(?,?,?,'Pending',?,?,?)"
                DBCmd.CommandText = RefineQueryForWeb(DBCmd.CommandText, DBCon)
                DBCmd.Parameters.Add("@Title", OleDbType.VarChar, 255).Value = objDeviceCommand.Title
                DBCmd.Parameters.Add("@DeviceCommand", OleDbType.LongVarChar).Value = objDeviceCommand.DeviceCommand
                DBCmd.Parameters.Add("@SerialNumber", OleDbType.VarChar, 255).Value = SerialNumber
                DBCmd.Parameters.Add("@Type", OleDbType.VarChar, 255).Value = objDeviceCommand.Type
                DBCmd.Parameters.Add("@CreationDate", OleDbType.DBTimeStamp).Value = CreationDate
                DBCmd.Parameters.Add("@ExecutionDate", OleDbType.DBTimeStamp).Value = ExecutionDate

                ' For any other DBTypeCode, the prepared DBCmd runs as it is. For "123", titles
                ' containing "Face" or "Add User Pic" are written through separate inserts, and
                ' every other title still runs DBCmd.
                If DBTypeCode = "123" Then
                    ''when face command then split string into command and face data (insert done with parameters).
                    If objDeviceCommand.Title.Contains("Face") Then

                        If objDeviceCommand.DeviceFaceBioId <> "121" Then

                            Dim len1 As Integer = objDeviceCommand.DeviceCommand.Length
                            ' Integer division takes the lower half, so an even length
                            ' splits exactly: a 10-character string gives characters 0-4 to
                            ' DeviceCommand and 5-9 to DeviceCommandFace.
                            Dim length As Integer = len1 \ 2
                            ' With an odd length, the extra character goes to the face half. For
                            ' example, 11 characters give length 5, so characters 0-4 go to
                            ' DeviceCommand and 5-10 go to DeviceCommandFace.
                            Dim DeviceCommand1 = objDeviceCommand.DeviceCommand.Substring(0, length)
                            Dim DeviceCommandface = objDeviceCommand.DeviceCommand.Substring(length)

                            Dim strInsert As String
                            strInsert = "insert into DeviceCommands(Title, DeviceCommand,DeviceCommandFace, SerialNumber, Status, Type, CreationDate, ExecutionDate) values (?,?,?,?,?,?,?,?)"

                            ' The split insert runs on its own connection built from ConStr. Any
                            ' error from it is reported in objError.
                            Using cnn As New OleDbConnection(ConStr)
                                ' These split inserts are not passed through RefineQueryForWeb,
                                ' and they bind Status as a parameter instead of a literal.
                                With New OleDbCommand(strInsert, cnn)
                                    With .Parameters
                                        .Add("@Title", OleDbType.VarChar, 255).Value = objDeviceCommand.Title
                                        .Add("@DeviceCommand", OleDbType.LongVarChar).Value = DeviceCommand1
                                        .Add("@DeviceCommandFace", OleDbType.LongVarChar).Value = DeviceCommandface
                                        .Add("@SerialNumber", OleDbType.VarChar, 255).Value = SerialNumber
                                        .Add("@Status", OleDbType.VarChar, 255).Value = "Pending"
                                        .Add("@Type", OleDbType.VarChar, 255).Value = objDeviceCommand.Type
                                        .Add("@CreationDate", OleDbType.DBTimeStamp).Value = CreationDate
                                        .Add("@ExecutionDate", OleDbType.DBTimeStamp).Value = ExecutionDate

                                    End With
                                    Dim myData1 As String = .Parameters("@DeviceCommand").Value
                                    Dim myData As String = .Parameters("@DeviceCommandFace").Value
                                    Try
                                        cnn.Open()
                                        .ExecuteNonQuery()

                                    Catch ex As Exception
                                        ' The error is caught here, so the outer Catch is not
                                        ' reached and the method goes on to dispose DBCmd
                                        ' normally.
                                        objError.Message = ex.Message

                                    End Try
                                End With
                            End Using
                        Else
                            ' In this branch the halves come from DeviceFaceBio. DeviceCommand is
                            ' put in front of the first half, and a line feed is added after the
                            ' second. For example, DeviceCommand "C:1:X " with DeviceFaceBio
                            ' "ABCDE" splits at 5 \ 2 = 2, giving "C:1:X AB" and "CDE" followed by
                            ' vbLf.
                            Dim len2 As Integer = objDeviceCommand.DeviceFaceBio.Length
                            Dim length1 As Integer = len2 \ 2
                            Dim DeviceCommand2 = objDeviceCommand.DeviceFaceBio.Substring(0, length1)
                            Dim DeviceCommandface1 = objDeviceCommand.DeviceFaceBio.Substring(length1)
                            DeviceCommand2 = objDeviceCommand.DeviceCommand & DeviceCommand2
                            DeviceCommandface1 = DeviceCommandface1 & vbLf


                            Dim strInsert1 As String
                            strInsert1 = "insert into DeviceCommands(Title, DeviceCommand,DeviceCommandFace, SerialNumber, Status, Type, CreationDate, ExecutionDate) values (?,?,?,?,?,?,?,?)"

                            Using cnn1 As New OleDbConnection(ConStr)
                                With New OleDbCommand(strInsert1, cnn1)
                                    With .Parameters
                                        .Add("@Title", OleDbType.VarChar, 255).Value = objDeviceCommand.Title
                                        .Add("@DeviceCommand", OleDbType.LongVarChar).Value = DeviceCommand2
                                        .Add("@DeviceCommandFace", OleDbType.LongVarChar).Value = DeviceCommandface1
                                        .Add("@SerialNumber", OleDbType.VarChar, 255).Value = SerialNumber
                                        .Add("@Status", OleDbType.VarChar, 255).Value = "Pending"
                                        .Add("@Type", OleDbType.VarChar, 255).Value = objDeviceCommand.Type
                                        .Add("@CreationDate", OleDbType.DBTimeStamp).Value = CreationDate
                                        .Add("@ExecutionDate", OleDbType.DBTimeStamp).Value = ExecutionDate

                                    End With
                                    Dim myData1 As String = .Parameters("@DeviceCommand").Value
                                    Dim myData As String = .Parameters("@DeviceCommandFace").Value
                                    Try
                                        cnn1.Open()
                                        .ExecuteNonQuery()

                                    Catch ex As Exception
                                        objError.Message = ex.Message

                                    End Try
                                End With
                            End Using
                        End If
                    Else


                        If objDeviceCommand.Title.Contains("Add User Pic") Then
                            ' This row stores DeviceCommand unchanged and an empty
                            ' DeviceCommandFace; the face bio data is not split here.
                            Dim DeviceCommand2 = objDeviceCommand.DeviceCommand
                            Dim DeviceCommandface1 = ""

                            Dim strInsert1 As String
                            strInsert1 = "insert into DeviceCommands(Title, DeviceCommand,DeviceCommandFace, SerialNumber, Status, Type, CreationDate, ExecutionDate) values (?,?,?,?,?,?,?,?)"

                            Using cnn1 As New OleDbConnection(ConStr)
                                With New OleDbCommand(strInsert1, cnn1)
                                    With .Parameters
                                        .Add("@Title", OleDbType.VarChar, 255).Value = objDeviceCommand.Title
                                        .Add("@DeviceCommand", OleDbType.LongVarChar).Value = DeviceCommand2
                                        .Add("@DeviceCommandFace", OleDbType.LongVarChar).Value = DeviceCommandface1
                                        .Add("@SerialNumber", OleDbType.VarChar, 255).Value = SerialNumber
                                        .Add("@Status", OleDbType.VarChar, 255).Value = "Pending"
                                        .Add("@Type", OleDbType.VarChar, 255).Value = objDeviceCommand.Type
                                        .Add("@CreationDate", OleDbType.DBTimeStamp).Value = CreationDate
                                        .Add("@ExecutionDate", OleDbType.DBTimeStamp).Value = ExecutionDate

                                    End With
                                    Dim myData1 As String = .Parameters("@DeviceCommand").Value
                                    Dim myData As String = .Parameters("@DeviceCommandFace").Value
                                    Try
                                        cnn1.Open()
                                        .ExecuteNonQuery()

                                    Catch ex As Exception
                                        objError.Message = ex.Message

                                    End Try
                                End With
                            End Using
                        Else

                            ' Under DBTypeCode "123", titles with neither "Face" nor "Add User
                            ' Pic" use the ordinary insert prepared above.
                            DBCmd.ExecuteNonQuery()
                        End If
                    End If
                Else
                    DBCmd.ExecuteNonQuery()
                End If
                ' DBCmd is disposed on every path through this block, including the split-insert
                ' paths where it was prepared but never executed.
                DBCmd.Dispose()

            End If

        Catch ex As Exception
            ' Errors from the duplicate check or from the ordinary insert are reported here;
            ' errors from the split inserts were already handled in their own Catch blocks.
            objError.Message = ex.Message
        Finally
            If DBCon.State <> ConnectionState.Closed Then
                DBCon.Close()
            End If
            DBCon.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the employee by UserPin, builds one DATA USER command from the employee's fields,
    ''' and queues it for each device row with a non-empty SerialNumber. Returns False only when the
    ''' expiry dates cannot be converted.
    ''' </summary>
    Public Shared Function ExecuteDeviceCommands_AddUser(ByVal UserPin As String, ByVal objdataview As DataView, ByVal sSource As String, ByVal sPreviousPage As String) As Boolean
        Dim CreationDate As String
        Dim ExecutionDate As String

        Dim objemployee As New Data.Master.Employee
        Dim objerror As New Data.Common.ErrorObj
        objemployee.EmployeeCode = UserPin
        ' The ErrorObj from the lookup is not checked, so the employee fields are used as they
        ' come back.
        Call EmployeeManagement.GetEmployeeDetailsByCode(objemployee, objerror)

        Dim objDeviceCommand As New DeviceCommand

        ' Fields are separated by tabs, and the line gets its closing vbLf only after the expiry
        ' fields have been added below.
        objDeviceCommand.DeviceCommand = "C:UniqueId:DATA USER PIN=" & UserPin & vbTab & "Name=" & objemployee.EmployeeName & vbTab & "Pri=" & objemployee.Privilege & vbTab & "Passwd=" & objemployee.EmployeeDevicePassword & vbTab & "Card=" & objemployee.EmployeeRFIDNumber & vbTab & "Grp=" & objemployee.EmployeeDeviceGroup & vbTab & "Verify=" & objemployee.VerificationType
        Try
            ' When DeviceExpiryRule is "0", only "Expires=0" is added. Any other value also adds
            ' StartDatetime and EndDatetime, formatted as yyyy-MM-dd.
            If objemployee.DeviceExpiryRule <> "0" Then

                ' The whole string is built before it is assigned, so if either expiry date fails
                ' CDate the catch returns False and the user is not queued.
                objDeviceCommand.DeviceCommand = objDeviceCommand.DeviceCommand & vbTab & "Expires=" & objemployee.DeviceExpiryRule & vbTab & "StartDatetime=" & CDate(objemployee.DeviceExpirySartDate).ToString("yyyy-MM-dd") & vbTab & "EndDatetime=" & CDate(objemployee.DeviceExpiryEndDate).ToString("yyyy-MM-dd")
            Else
                objDeviceCommand.DeviceCommand = objDeviceCommand.DeviceCommand & vbTab & "Expires=" & objemployee.DeviceExpiryRule
            End If
        Catch ex As Exception
            Return False
        End Try

        objDeviceCommand.DeviceCommand = objDeviceCommand.DeviceCommand & vbLf
        objDeviceCommand.Type = "Add User"
        ' ExecutionDate is fixed at "1900-01-01". The minute-precision CreationDate set here is
        ' replaced inside AddDeviceCommand.
        ExecutionDate = "1900-01-01"
        CreationDate = Now.ToString("yyyy-MM-dd HH:mm")
        ' A title such as "Add User 12" contains none of the words that skip the duplicate check.
        ' A device that still has the same title Pending therefore gets no second row.
        objDeviceCommand.Title = objDeviceCommand.Type & " " & UserPin

        Dim objerror_device As New Data.Common.ErrorObj
        Dim SerialNumber As String
        ' The same objDeviceCommand is passed for every device; AddDeviceCommand reads its fields
        ' but does not change them.
        For Each row As DataRowView In objdataview
            ' Each device gets a fresh ErrorObj, and it is not read after the call.
            objerror_device = New Data.Common.ErrorObj
            SerialNumber = row("SerialNumber")
            If SerialNumber <> "" Then
                Call AddDeviceCommand(SerialNumber, objDeviceCommand, CreationDate, ExecutionDate, objerror_device, sSource, sPreviousPage)
            End If
        Next
        ' Returns True here, whatever happens for each device.
        Return True
    End Function
    ''' <summary>
    ''' Queues a DATA FP command carrying one fingerprint template for each device row with a
    ''' non-empty SerialNumber.
    ''' </summary>
    Public Shared Sub ExecuteDeviceCommands_AddUserFingerPrint(ByVal UserPin As String, ByVal FID As String, ByVal FingerPrint As String, ByVal objdataview As DataView, ByVal sSource As String, ByVal sPreviousPage As String)
        Dim objerror As New Data.Common.ErrorObj
        Dim CreationDate As String
        Dim ExecutionDate As String
        Dim objDeviceCommand As New DeviceCommand

        ' Size is the number of characters in the template string. For example, a 1,024-character
        ' template gives "Size=1024".
        Dim TemplateSize As Integer = FingerPrint.Length
        objDeviceCommand.DeviceCommand = "C:UniqueId:DATA FP PIN=" & UserPin & vbTab & "FID=" & FID & vbTab & "Valid=1" & vbTab & "Size=" & TemplateSize.ToString & vbTab & "TMP=" & FingerPrint & vbLf
        objDeviceCommand.Type = "Add User Fingerprint"
        ExecutionDate = "1900-01-01"
        CreationDate = Now.ToString("yyyy-MM-dd HH:mm")
        ' The title contains "Fingerprint", so AddDeviceCommand skips the duplicate check and
        ' every call queues a new row. Under DBTypeCode "123", the title has neither "Face" nor
        ' "Add User Pic", so it takes the ordinary insert.
        objDeviceCommand.Title = "Add User " & UserPin & " Fingerprint " & FID

        Dim SerialNumber As String
        For Each row As DataRowView In objdataview
            objerror = New Data.Common.ErrorObj
            SerialNumber = row("SerialNumber")
            If SerialNumber <> "" Then
                Call AddDeviceCommand(SerialNumber, objDeviceCommand, CreationDate, ExecutionDate, objerror, sSource, sPreviousPage)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Queues a DATA UPDATE BIODATA command for each device row with a non-empty SerialNumber.
    ''' Which devices receive it, and with which text, depends on Biodatatype.
    ''' </summary>
    Public Shared Sub ExecuteDeviceCommands_AddUserBioData(ByVal UserPin As String, ByVal BioDataID As String, ByVal BioData As String, ByVal Version As String, ByVal objdataview As DataView, ByVal sSource As String, ByVal sPreviousPage As String, ByVal Biodatatype As String, ByVal Biotype As String)
        Dim objerror As New Data.Common.ErrorObj
        Dim CreationDate As String
        Dim ExecutionDate As String
        Dim objDeviceCommand As New DeviceCommand

        ' Every ".0" is removed from Version, so "12.0" becomes "12". This text puts BioDataID in
        ' Index and uses No=0.
        objDeviceCommand.DeviceCommand = "C:UniqueId:DATA UPDATE BIODATA Pin=" & UserPin & vbTab & "No=0" & vbTab & "Index=" & BioDataID & vbTab & "Valid=1" & vbTab & "Duress=0" & vbTab & "Type=" & Biodatatype & vbTab & "MajorVer=" & Version.Replace(".0", "") & vbTab & "MinorVer=0" & vbTab & "Format=0" & vbTab & "Tmp=" & BioData & vbLf
        objDeviceCommand.Type = "Add User " & Biotype
        ExecutionDate = "1900-01-01"
        CreationDate = Now.ToString("yyyy-MM-dd HH:mm")
        ' The title includes Biotype. If Biotype contains face, finger, pic or palm, the duplicate
        ' check in AddDeviceCommand is skipped for it.
        objDeviceCommand.Title = "Add User " & UserPin & " " & Biotype & " " & BioDataID

        Dim SerialNumber As String
        For Each row As DataRowView In objdataview
            objerror = New Data.Common.ErrorObj
            SerialNumber = row("SerialNumber")

            If SerialNumber <> "" Then

                ' Biodatatype is a string compared with a number, so it is converted numerically
                ' and "1" takes this branch.
                If Biodatatype = 1 Then ' face bio
                    ' For type 1, only rows whose FaceDeviceType is "Android" get a command, and
                    ' all other devices get nothing. The text is rebuilt with BioDataID in No and
                    ' Index=0, the reverse of the text built above. Biodatatype does not change
                    ' inside the loop, so later rows take this same branch.
                    If row("FaceDeviceType") = "Android" Then
                        objDeviceCommand.DeviceCommand = "C:UniqueId:DATA UPDATE BIODATA Pin=" & UserPin & vbTab & "No=" & BioDataID & vbTab & "Index=0" & vbTab & "Valid=1" & vbTab & "Duress=0" & vbTab & "Type=" & Biodatatype & vbTab & "MajorVer=" & Version.Replace(".0", "") & vbTab & "MinorVer=0" & vbTab & "Format=0" & vbTab & "Tmp=" & BioData & vbLf
                        Call AddDeviceCommand(SerialNumber, objDeviceCommand, CreationDate, ExecutionDate, objerror, sSource, sPreviousPage)
                    End If
                ElseIf Biodatatype = 9 Then ''this type is used for live face
                    ' Type 9 is never queued for any device.
                    Continue For
                Else
                    ' Every other type sends the text built before the loop to each device.
                    Call AddDeviceCommand(SerialNumber, objDeviceCommand, CreationDate, ExecutionDate, objerror, sSource, sPreviousPage)
                End If
            End If
        Next
    End Sub

End Class
End Namespace
