' Queues face, biophoto and user-picture commands for devices as Pending rows in the
' DeviceCommands table, and reads the SMS settings and verification-mode lookup tables. The two
' ExecuteDeviceCommands methods walk a DataView of device rows, skip rows with an empty
' SerialNumber, build one DeviceCommand per device and hand it to AddDeviceCommand.
' AddCommandToSlaveDevice writes a command row. When DBTypeCode is "123" it splits the payload in
' half across the DeviceCommand and DeviceCommandFace columns, and DeviceFaceBioId "121" tells it
' that the payload sits in DeviceFaceBio rather than in s. Both reader methods open their own
' connection through setupDB1 and close it in Finally.
Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master

Imports System.Management
Imports System.Web.HttpServerUtility
Imports eTimeTrackLiteLibrary.DatabaseConnection
Imports System.Security.Cryptography


Namespace Manage
    Partial Public Class ServiceManagement
        ''' <summary>
        ''' Builds a DATA UPDATE FACE command by default. When FID is "121" it switches to a
        ''' BIOPHOTO command, which is queued only for Android or FaceTMP device types. Any other
        ''' FID is queued only for devices of the remaining types, so each row gets at most one
        ''' command.
        ''' </summary>
        Public Shared Sub ExecuteDeviceCommands_AddUserFace(UserPin As String, FID As String, Face As String, objdataview As DataView, sSource As String, sPreviousPage As String)
            Dim objerror As New ErrorObj
            Dim objrowview As DataRowView
            For Each objrowview In objdataview
                ' A fresh ErrorObj for each row keeps one device's error message from carrying
                ' over to the next.
                objerror = New ErrorObj
                Dim sSerialNumber As String = objrowview("SerialNumber")
                If sSerialNumber <> "" Then
                    Dim objDeviceCommand As New DeviceCommand()
                    ' "0" means the whole payload is in s. AddCommandToSlaveDevice treats any
                    ' value other than "121" this way.
                    objDeviceCommand.DeviceFaceBioId = "0"
                    objDeviceCommand.s = "C:UniqueId:DATA UPDATE FACE PIN=" & UserPin & vbTab & "FID=" & FID & vbTab & "SIZE=1648" & vbTab & "Valid=1" & vbTab & "TMP=" & Face & vbLf
                    objDeviceCommand.Type = "Add User Face"
                    ' CreationDate is fixed at 1900-01-01, while ExecutionDate is the current time
                    ' to the minute, for example "2024-03-05 14:07".
                    Dim CreationDate As String = "1900-01-01"
                    Dim ExecutionDate As String = Now.ToString("yyyy-MM-dd HH:mm")

                    If FID = "121" Then
                        If DBTypeCode = "123" Then
                            ' For DBTypeCode "123" the string stops at "Content=" with no content
                            ' and no line feed. AddCommandToSlaveDevice appends the first half of
                            ' DeviceFaceBio to it and puts the line feed after the second half.
                            objDeviceCommand.s = "C:UniqueId:DATA UPDATE BIOPHOTO PIN=" & UserPin & vbTab & "FileName=" & UserPin & ".jpg" & vbTab & "Type=9" & vbTab & "SIZE=309520" & vbTab & "Size=309520" & vbTab & "Content="
                        Else
                            ' Both SIZE and Size come from Face.Length, which is a character count
                            ' of the string as passed in.
                            objDeviceCommand.s = "C:UniqueId:DATA UPDATE BIOPHOTO PIN=" & UserPin & vbTab & "FileName=" & UserPin & ".jpg" & vbTab & "Type=9" & vbTab & "SIZE=" & Face.Length.ToString & vbTab & "Size=" & Face.Length.ToString & vbTab & "Content=" & Face & vbLf
                        End If
                        ' Only these two device types receive the biophoto. DeviceFaceBioId
                        ' becomes "121" here whatever DBTypeCode is, but the other database types
                        ' store the command in a single column.
                        If objrowview("FaceDeviceType") = "Android" Or objrowview("FaceDeviceType") = "FaceTMP" Then
                            objDeviceCommand.Title = "Add User " & UserPin & " Face " & FID
                            objDeviceCommand.DeviceFaceBio = Face
                            objDeviceCommand.DeviceFaceBioId = "121"
                            AddDeviceCommand(sSerialNumber, objDeviceCommand, ExecutionDate, CreationDate, objerror, sSource, sPreviousPage, 0)
                        End If
                    ElseIf Not objrowview("FaceDeviceType") = "Android" AndAlso Not objrowview("FaceDeviceType") = "FaceTMP" Then
                        ' Face commands for other FIDs go only to devices that are neither Android
                        ' nor FaceTMP, which is the complement of the biophoto case.
                        objDeviceCommand.Title = "Add User " & UserPin & " Face " & FID
                        AddDeviceCommand(sSerialNumber, objDeviceCommand, ExecutionDate, CreationDate, objerror, sSource, sPreviousPage, 0)

                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Queues a USERPIC command for every row with a serial number, whatever its device type.
        ''' Under DBTypeCode "123" the picture content is kept out of s and carried in DeviceFaceBio
        ''' with id "121" so that it can be split on insert; otherwise the content and a closing
        ''' line feed are embedded directly.
        ''' </summary>
        Public Shared Sub ExecuteDeviceCommands_AddUserPic(UserPin As String, BioPhotoContent As String, objdataview As DataView, sSource As String, sPreviousPage As String)
            Dim objerror As New ErrorObj
            Dim objrowview As DataRowView
            For Each objrowview In objdataview
                objerror = New ErrorObj
                Dim sSerialNumber As String = objrowview("SerialNumber")
                If sSerialNumber <> "" Then
                    Dim objDeviceCommand As New DeviceCommand()
                    If DatabaseConnection.DBTypeCode = "123" Then
                        objDeviceCommand.s = "C:UniqueId:DATA UPDATE USERPIC PIN=" & UserPin & vbTab & "FileName=" & UserPin & ".jpg" & vbTab & "SIZE=" & BioPhotoContent.Length.ToString & vbTab & "Content="
                        objDeviceCommand.DeviceFaceBio = BioPhotoContent
                        objDeviceCommand.DeviceFaceBioId = "121"
                    Else
                        objDeviceCommand.s = "C:UniqueId:DATA UPDATE USERPIC PIN=" & UserPin & vbTab & "FileName=" & UserPin & ".jpg" & vbTab & "SIZE=" & BioPhotoContent.Length.ToString & vbTab & "Content=" & BioPhotoContent & vbLf
                    End If
                    objDeviceCommand.Type = "Add User Pic"
                    Dim CreationDate As String = "1900-01-01"
                    Dim ExecutionDate As String = Now.ToString("yyyy-MM-dd HH:mm")
                    ' The title is the type plus the PIN, for example "Add User Pic 1001".
                    objDeviceCommand.Title = objDeviceCommand.Type & " " & UserPin
                    AddDeviceCommand(sSerialNumber, objDeviceCommand, ExecutionDate, CreationDate, objerror, sSource, sPreviousPage, 0)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Writes one Pending command row for the given serial number. Failures do not propagate.
        ''' Their message is stored in objError.Message, from either the outer Catch or the inner
        ''' one around the split insert.
        ''' </summary>
        Public Shared Sub AddCommandToSlaveDevice(SerialNumber As String, objDeviceCommand As DeviceCommand, CreationDate As String, ExecutionDate As String, ByRef objError As ErrorObj)
            Dim mycon As OleDbConnection = Nothing
            Try
                ' The connection is chosen from the source and previous-page values carried on the
                ' command object, not from parameters of this method.
                setupDB1(mycon, objDeviceCommand.SSOurce, objDeviceCommand.SPrevPage)
                mycon.Open()
                Dim mycmd As New OleDbCommand
                mycmd.CommandType = CommandType.Text
                mycmd.Connection = mycon

                ' OleDb binds "?" placeholders by position, so the parameters must be added in the
                ' same order as the column list. Their names are not used for binding.
                mycmd.CommandText = "insert into DeviceCommands(Title, DeviceCommand, SerialNumber, Status, Type, CreationDate, ExecutionDate) values(?,?,?,'Pending',?,?,?)"
                ' The If(x, "") fallback turns a Nothing title, command or type into an empty
                ' string, so the insert still runs.
                mycmd.Parameters.Add("@Title", OleDbType.VarChar, 255).Value = If(objDeviceCommand.Title, "")
                mycmd.Parameters.Add("@DeviceCommand", OleDbType.LongVarChar).Value = If(objDeviceCommand.s, "")
                mycmd.Parameters.Add("@SerialNumber", OleDbType.VarChar, 255).Value = If(SerialNumber, "")
                mycmd.Parameters.Add("@Type", OleDbType.VarChar, 255).Value = If(objDeviceCommand.Type, "")
                ' Both dates arrive as strings such as "1900-01-01" and "yyyy-MM-dd HH:mm", and
                ' they are bound to DBTimeStamp parameters.
                mycmd.Parameters.Add("@CreationDate", OleDbType.DBTimeStamp).Value = CreationDate
                mycmd.Parameters.Add("@ExecutionDate", OleDbType.DBTimeStamp).Value = ExecutionDate
                ' Only mycmd's SQL passes through RefineQueryForWeb. The eight-column inserts
                ' below use their text unchanged.
                mycmd.CommandText = RefineQueryForWeb(mycmd.CommandText, mycon)
                If DBTypeCode = "123" Then
                    If objDeviceCommand.DeviceFaceBioId <> "121" Then
                        Dim sqlCmd As String
                        Dim sCmd1, sCmd2 As String
                        Dim strCount As Integer = objDeviceCommand.s.Length
                        ' Math.Round rounds halves to even. Length 7 gives 3.5, rounded to 4, so
                        ' the parts are 4 and 3 characters; length 5 gives 2.5, rounded to 2, so
                        ' the parts are 2 and 3. An empty s yields two empty parts, and a Nothing
                        ' s throws into the outer Catch.
                        Dim substrCount As Integer = Round(strCount / 2)
                        sCmd1 = objDeviceCommand.s.Substring(0, substrCount)
                        sCmd2 = objDeviceCommand.s.Substring(substrCount)
                        sqlCmd = "insert into DeviceCommands(Title, DeviceCommand,DeviceCommandFace, SerialNumber, Status, Type, CreationDate, ExecutionDate) values (?,?,?,?,?,?,?,?)"
                        ' A second connection with the same connection string performs the split
                        ' insert. Using disposes it, while mycon stays open until Finally.
                        Using myCon3 As New OleDbConnection(mycon.ConnectionString())
                            Dim sql_cmd_insert_photo As New OleDbCommand(sqlCmd, myCon3)
                            sql_cmd_insert_photo.Parameters.Add("@Title", OleDbType.VarChar, 255).Value = objDeviceCommand.Title
                            sql_cmd_insert_photo.Parameters.Add("@DeviceCommand", OleDbType.LongVarChar).Value = sCmd1
                            sql_cmd_insert_photo.Parameters.Add("@DeviceCommandFace", OleDbType.LongVarChar).Value = sCmd2
                            sql_cmd_insert_photo.Parameters.Add("@SerialNumber", OleDbType.VarChar, 255).Value = SerialNumber
                            sql_cmd_insert_photo.Parameters.Add("@Status", OleDbType.VarChar, 255).Value = "Pending"
                            sql_cmd_insert_photo.Parameters.Add("@Type", OleDbType.VarChar, 255).Value = objDeviceCommand.Type
                            sql_cmd_insert_photo.Parameters.Add("@CreationDate", OleDbType.DBTimeStamp).Value = CreationDate
                            sql_cmd_insert_photo.Parameters.Add("@ExecutionDate", OleDbType.DBTimeStamp).Value = ExecutionDate
                            Dim Cmd1Val As String = sql_cmd_insert_photo.Parameters("@DeviceCommand").Value
                            Dim Cmd2Val As String = sql_cmd_insert_photo.Parameters("@DeviceCommandFace").Value

                            ' An error here is recorded, and execution still continues to dispose
                            ' the command and close mycon.
                            Try
                                myCon3.Open()
                                sql_cmd_insert_photo.ExecuteNonQuery()
                            Catch exNull As Exception
                                objError.Message = exNull.Message
                            End Try
                        End Using
                    Else
                        Dim sqlCmd As String
                        Dim sCmd1, sCmd2 As String
                        ' Here the payload is DeviceFaceBio. Its first half is prefixed with the
                        ' header in s, and Chr(10) is appended to its second half. Joining
                        ' DeviceCommand and DeviceCommandFace therefore gives header, full content
                        ' and a line feed, for example a 10-character body split 5 and 5.
                        Dim strCount As Integer = objDeviceCommand.DeviceFaceBio.Length
                        Dim substrCount As Integer = Round(strCount / 2)
                        sCmd1 = objDeviceCommand.DeviceFaceBio.Substring(0, substrCount)
                        sCmd2 = objDeviceCommand.DeviceFaceBio.Substring(substrCount)
                        sCmd1 = objDeviceCommand.s & sCmd1
                        sCmd2 = sCmd2 & Chr(10)

                        sqlCmd = "insert into DeviceCommands(Title, DeviceCommand,DeviceCommandFace, SerialNumber, Status, Type, CreationDate, ExecutionDate) values (?,?,?,?,?,?,?,?)"
                        Using myCon3 As New OleDbConnection(mycon.ConnectionString())
                            Dim sql_cmd_insert_photo As New OleDbCommand(sqlCmd, myCon3)
                            sql_cmd_insert_photo.Parameters.Add("@Title", OleDbType.VarChar, 255).Value = objDeviceCommand.Title
                            sql_cmd_insert_photo.Parameters.Add("@DeviceCommand", OleDbType.LongVarChar).Value = sCmd1
                            sql_cmd_insert_photo.Parameters.Add("@DeviceCommandFace", OleDbType.LongVarChar).Value = sCmd2
                            sql_cmd_insert_photo.Parameters.Add("@SerialNumber", OleDbType.VarChar, 255).Value = SerialNumber
                            sql_cmd_insert_photo.Parameters.Add("@Status", OleDbType.VarChar, 255).Value = "Pending"
                            sql_cmd_insert_photo.Parameters.Add("@Type", OleDbType.VarChar, 255).Value = objDeviceCommand.Type
                            sql_cmd_insert_photo.Parameters.Add("@CreationDate", OleDbType.DBTimeStamp).Value = CreationDate
                            sql_cmd_insert_photo.Parameters.Add("@ExecutionDate", OleDbType.DBTimeStamp).Value = ExecutionDate
                            Dim Cmd1Val As String = sql_cmd_insert_photo.Parameters("@DeviceCommand").Value
                            Dim Cmd2Val As String = sql_cmd_insert_photo.Parameters("@DeviceCommandFace").Value

                            Try
                                myCon3.Open()
                                sql_cmd_insert_photo.ExecuteNonQuery()
                            Catch exNull As Exception
                                objError.Message = exNull.Message
                            End Try
                        End Using
                    End If

                Else
                    ' Database types other than "123" store the whole command in the DeviceCommand
                    ' column with a single insert.
                    mycmd.ExecuteNonQuery()
                End If


                mycmd.Dispose()
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                ' The connection is closed and disposed on both the success and the failure path.
                If mycon.State <> ConnectionState.Closed Then
                    mycon.Close()
                End If
                mycon.Dispose()
                mycon = Nothing
            End Try
        End Sub


        ''' <summary>
        ''' Loads the first row of SMSSettings into objSMSSettings, leaving it untouched when the
        ''' table is empty. On an exception objError is replaced with a new ErrorObj holding the
        ''' message, which the caller sees because objError is passed ByRef.
        ''' </summary>
        Public Shared Sub GetSMSDetails(ByRef objError As ErrorObj, ByRef objSMSSettings As SMSDetails, sSource As String, sPreviousPage As String)
            ' The message is cleared first, so an empty message after the call means the read
            ' succeeded or found no row.
            objError.Message = ""
            Dim mycon As OleDbConnection = Nothing

            Try
                setupDB1(mycon, sSource, sPreviousPage)
                mycon.Open()
                Dim mycmd As New OleDbCommand
                mycmd.CommandText = "select * from SMSSettings"
                mycmd.CommandType = CommandType.Text
                mycmd.Connection = mycon
                mycmd.CommandText = RefineQueryForWeb(mycmd.CommandText, mycon)
                Dim myreader As OleDbDataReader = mycmd.ExecuteReader()

                If myreader.Read() Then
                    objSMSSettings.SMSURL = myreader("SMSUrl")
                    objSMSSettings.SMSEnable = myreader("IsEnableSMS")
                    objSMSSettings.SMSTextFormat = myreader("SMSTextFormat")
                    objSMSSettings.NewLogDiffTimeinHr = myreader("NewPunchTimeDifference")
                    objSMSSettings.SMSForSinglePunch = myreader("IsSMSForSinglePunch")
                    ' SMSLoaded is set before the absent-SMS fields are read. If one of those
                    ' later columns fails to convert, SMSLoaded stays True with those settings
                    ' only partly filled.
                    objSMSSettings.SMSLoaded = True

                    objSMSSettings.SMSForAbsentees = myreader("IsAbsentSMS")
                    objSMSSettings.AbsentTextFormat = myreader("AbsentTextFormat")
                    objSMSSettings.AbsentBeginTime = myreader("AbsentBeginTime")
                    objSMSSettings.AbsentEndTime = myreader("AbsentEndTime")
                    objSMSSettings.LastRunDate = myreader("LastRunTime")
                End If
                myreader.Close()
                mycmd.Dispose()
            Catch ex As Exception
                objError = New ErrorObj
                objError.Message = ex.Message
            Finally
                If mycon.State <> ConnectionState.Closed Then
                    mycon.Close()
                End If
                mycon.Dispose()
                mycon = Nothing
            End Try
        End Sub
        ''' <summary>
        ''' Adds one code-to-name entry per VerificationMode row to the caller's dictionary. Any
        ''' exception, including the one Dictionary.Add raises on a duplicate code, is swallowed by
        ''' the empty Catch; the entries added before it remain and the later rows are skipped.
        ''' </summary>
        Public Shared Sub GetVerificationMode(ByRef objDict As Dictionary(Of String, String), sSource As String, sPreviousPage As String)

            Dim mycon As OleDbConnection = Nothing

            Try
                setupDB1(mycon, sSource, sPreviousPage)
                mycon.Open()
                Dim mycmd As New OleDbCommand
                mycmd.CommandText = "select * from VerificationMode"
                mycmd.CommandType = CommandType.Text
                mycmd.Connection = mycon
                mycmd.CommandText = RefineQueryForWeb(mycmd.CommandText, mycon)
                Dim myreader As OleDbDataReader = mycmd.ExecuteReader()

                Do While myreader.Read()
                    ' Both column values are converted implicitly to String to match the
                    ' dictionary's key and value types.
                    objDict.Add(myreader("VerifyMethodCode"), myreader("VerifyMethodName"))
                Loop
            Catch ex As Exception

            Finally
                If mycon.State <> ConnectionState.Closed Then
                    mycon.Close()
                End If
                mycon.Dispose()
                mycon = Nothing
            End Try
        End Sub

    End Class

End Namespace
