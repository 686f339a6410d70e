' Reads and saves database connection settings and the scheduler's login settings. The database
' methods delegate to CommonFunctions and DatabaseConnection, and they report problems by setting
' objError.Message instead of throwing. The SQL Server and Oracle savers check their required
' fields first. After a successful save each saver calls UnloadDBOnDBChange(True). The scheduler
' methods write and read a four-line text file in the application base directory, with the
' password passed through Encrypt and Decrypt.
Imports System.IO
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Utilities.Encryption64
Namespace Manage
    Public Class SettingsManagement
        Inherits DatabaseConnection

        Public Shared Sub GetDBSettings(ByRef Provider As String, ByRef Server As String, ByRef DataSource As String, ByRef Authentication As String, ByRef IsPasswordProtected As Boolean, ByRef User As String, ByRef password As String, ByRef Port As String, ByRef Service As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
            Try
                ' The two trailing empty strings are passed as fixed arguments; the remaining
                ' values come back through the ByRef parameters.
                eTimeTrackLiteLibrary.Utilities.CommonFunctions.GetDBSettings(Provider, Server, DataSource, Authentication, IsPasswordProtected, User, password, Port, Service, "", "")
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub


        Public Shared Sub SaveDBSettings(ByVal Provider As String, ByVal DataSource As String, ByVal IsPasswordProtected As String, ByVal password As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
            Try
                ' Saving goes ahead only if the caller passes an ErrorObj whose message is empty,
                ' so an earlier error blocks the save.
                If objError.Message <> "" Then
                    Exit Sub
                End If

                eTimeTrackLiteLibrary.Data.Common.DatabaseConnection.SaveDBSettings(Provider, DataSource, IsPasswordProtected, password)

                ' This call is reached only when the save did not throw.
                UnloadDBOnDBChange(True)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub


        Public Shared Sub SaveSqlDBSettings(ByVal Provider As String, ByVal Server As String, ByVal Database As String, ByVal Authentication As String, ByVal User As String, ByVal password As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
            Try
                ' Because the checks are chained with ElseIf, only the first empty field among
                ' server, database and authentication is reported; User and password are not
                ' checked.
                If Server = "" Then
                    objError.Message = "Please enter server name"

                ElseIf Database = "" Then
                    objError.Message = "Please enter database name"


                ElseIf Authentication = "" Then
                    objError.Message = "Please enter Authentication type"


                End If
                ' This check also stops the save when the caller passed in a message that was
                ' already set.
                If objError.Message <> "" Then
                    Exit Sub
                End If

                eTimeTrackLiteLibrary.Data.Common.DatabaseConnection.SaveSqlDBSettings(Provider, Server, Database, Authentication, User, password)
                UnloadDBOnDBChange(True)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub


        Public Shared Sub SaveOracleDBSettings(ByVal Provider As String, ByVal Server As String, ByVal UserName As String, ByVal Password As String, ByVal Port As String, ByVal Service As String, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
            Try
                ' The Oracle fields are checked in order: server, user name, password, port, then
                ' service; the first empty one sets the message.
                If Server = "" Then
                    objError.Message = "Please enter server name"

                ElseIf UserName = "" Then
                    objError.Message = "Please enter Database UserName"


                ElseIf Password = "" Then
                    objError.Message = "Please enter  Database Password"

                ElseIf Port = "" Then
                    objError.Message = "Please enter  Port Number"

                ElseIf Service = ""
                    objError.Message = "Please enter Database Service"

                End If
                If objError.Message <> "" Then
                    Exit Sub
                End If

                eTimeTrackLiteLibrary.Data.Common.DatabaseConnection.SaveOracleDBSettings(Provider, Server, UserName, Password, Port, Service)
                UnloadDBOnDBChange(True)
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        Public Shared Sub SaveSchedularLoginSettings(ByVal IsAutoLogin As String, ByVal IsRememberPassword As String, ByVal UserName As String, ByVal Password As String)
            Dim serverDBFiletName As String = AppDomain.CurrentDomain.BaseDirectory & "\SchedularLoginSettings.txt"
            ' Create makes the file or empties an existing one. The seek that follows lands at
            ' position zero.
            Dim fs As FileStream = New FileStream(serverDBFiletName, FileMode.Create, FileAccess.Write)
            ' The lines are written in a fixed order: auto-login flag, remember flag, user name,
            ' encrypted password. getSchedularLoginSettings reads them back in the same order, so
            ' both methods must change together.
            Dim sw As StreamWriter = New StreamWriter(fs)
            sw.BaseStream.Seek(0, SeekOrigin.End)
            sw.WriteLine(IsAutoLogin)
            sw.WriteLine(IsRememberPassword)
            sw.WriteLine(UserName)
            Dim objEncyption As New Encryption64
            ' Encrypt is called unqualified through the Encryption64 import; the instance created
            ' above is not used for it.
            Password = Encrypt(Password, "YOUR_ENCRYPTION_KEY")
            objEncyption = Nothing
            sw.WriteLine(Password)
            ' Closing the writer flushes the buffered lines to the file.
            sw.Close()
            fs.Close()
        End Sub

        Public Shared Sub getSchedularLoginSettings(ByRef IsAutoLogin As Boolean, ByRef IsRememberPassword As Boolean, ByRef UserName As String, ByRef Password As String)
            ' There is no Catch here, so a missing settings file makes OpenText throw to the
            ' caller.
            Dim streamReader As StreamReader = File.OpenText(AppDomain.CurrentDomain.BaseDirectory & "\SchedularLoginSettings.txt")
            streamReader.BaseStream.Seek(0, SeekOrigin.Begin)
            ' The line text is converted implicitly to Boolean, so it must read as True, False or
            ' a number, or the conversion throws.
            IsAutoLogin = streamReader.ReadLine()
            IsRememberPassword = streamReader.ReadLine()
            ' The user name and password are loaded only when at least one flag is set; otherwise
            ' both are returned as empty strings.
            If (IsAutoLogin = True Or IsRememberPassword = True) Then
                UserName = streamReader.ReadLine()
                Dim objEncyption As New Encryption64
                Password = Decrypt(streamReader.ReadLine(), "YOUR_ENCRYPTION_KEY")
                objEncyption = Nothing
            Else
                UserName = ""
                Password = ""
                ' Only the user name line is read and discarded here; the password line is left
                ' unread before the reader closes.
                streamReader.ReadLine()
            End If
            streamReader.Close()
        End Sub


    End Class

End Namespace
