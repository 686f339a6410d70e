' Stores, validates, reads and uses the SMTP settings that outgoing mail depends on.
' UpdateMailDetails runs ValidateMailSettings first and writes to the MailDetails table only when
' it returns an empty string. GetMailDetails reads the first row back into a MailDetails object,
' and Sendmail calls it on every send before building the SMTP client. Each database method wraps
' its work in setupDB and UnloadDB from the inherited connection class. Errors come back as text,
' either through the ByRef ErrorObj or as Sendmail's return value.
Imports eTimeTrackLiteLibrary.Data.Master
Imports System.Data
Imports System.Data.OleDb
Imports System.Net
Imports System.Net.Mail
Imports System.Web

Namespace Manage
Public Class MailManagement
    Inherits DatabaseConnection
    ''' <summary>
    ''' If validation fails, the table is not touched and the message stays in objError; on success
    ''' objError.Message stays empty unless the write throws.
    ''' </summary>
    Public Shared Sub UpdateMailDetails(ByRef ObjMailDetails As eTimeTrackLiteLibrary.Data.Master.MailDetails, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        objError.Message = ValidateMailSettings(ObjMailDetails)
        Dim cmdMail As OleDbCommand
        If objError.Message = "" Then


            Try
                setupDB()
                ' The statement has no WHERE clause, so it overwrites every row of MailDetails;
                ' GetMailDetails reads only the first row.
                cmdMail = New OleDbCommand("Update MailDetails set email=?," & _
                                           "SMTPHost=?," & _
                                           "Port=?," & _
                                           "EnableSSL=?," & _
                                           "SMTPUserName=?," & _
                                           "SMTPPassword=?")
                ' OleDb binds ? placeholders by position, not by name, so these calls must stay in
                ' the same order as the columns in the SQL.
                cmdMail.Parameters.AddWithValue("@email", Trim(ObjMailDetails.email))
                cmdMail.Parameters.AddWithValue("@SMTPHost", Trim(ObjMailDetails.SMTPHost))
                cmdMail.Parameters.AddWithValue("@Port", Trim(CStr(ObjMailDetails.Port)))
                ' EnableSSL is stored as an integer: CInt(True) gives -1 and CInt(False) gives 0.
                cmdMail.Parameters.AddWithValue("@EnableSSL", CInt(ObjMailDetails.EnableSSL))
                cmdMail.Parameters.AddWithValue("@SMTPUserName", Trim(ObjMailDetails.SMTPUserName))
                ' Sendmail decrypts this column before use, so the value saved here must already
                ' be in the form Encryption64.Decrypt expects.
                cmdMail.Parameters.AddWithValue("@SMTPPassword", Trim(ObjMailDetails.SMTPPassword))

                MyExecuteNonQuery(cmdMail)

            Catch ex As Exception
                ' A new ErrorObj replaces the caller's instance through ByRef and carries the
                ' exception text.
                objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj()
                objError.Message = ex.Message
            Finally
                ' UnloadDB runs here whether the update succeeded or threw.
                UnloadDB()
            End Try
        End If
    End Sub
    Public Shared Sub GetMailDetails(ByRef ObjMailDetails As eTimeTrackLiteLibrary.Data.Master.MailDetails, ByRef objError As eTimeTrackLiteLibrary.Data.Common.ErrorObj)
        Dim cmdMailDetails As OleDbCommand
        Dim dsMailDetails As DataTable

        Try
            setupDB()

            cmdMailDetails = New OleDbCommand()
            cmdMailDetails.CommandText = "select * from MailDetails"
            dsMailDetails = New DataTable
            MyTableFill(cmdMailDetails, dsMailDetails)
            ' If there are no rows, ObjMailDetails keeps its existing values and no error is set.
            If dsMailDetails.Rows.Count > 0 Then
                ' A DBNull in a string column makes this implicit conversion throw, and the
                ' exception text is reported through objError.
                ObjMailDetails.email = dsMailDetails.Rows(0)("email")
                ObjMailDetails.SMTPHost = dsMailDetails.Rows(0)("SMTPHost")
                ObjMailDetails.Port = dsMailDetails.Rows(0)("Port")
                ObjMailDetails.EnableSSL = dsMailDetails.Rows(0)("EnableSSL")
                ObjMailDetails.SMTPUserName = dsMailDetails.Rows(0)("SMTPUserName")
                ObjMailDetails.SMTPPassword = dsMailDetails.Rows(0)("SMTPPassword")

            End If


        Catch ex As Exception
            objError = New eTimeTrackLiteLibrary.Data.Common.ErrorObj()
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' Returns the first failing check's message, or an empty string when every check passes. For
    ''' example, an email of only spaces trims to empty and yields "Please Enter email." before the
    ''' format check runs. Host and user name may be up to 50 characters, and an empty password is
    ''' accepted.
    ''' </summary>
    Public Shared Function ValidateMailSettings(ByRef ObjMailDetails As eTimeTrackLiteLibrary.Data.Master.MailDetails)

        If Trim(ObjMailDetails.email) = "" Then Return "Please Enter email."
        If eTimeTrackLiteLibrary.Utilities.CommonFunctions.IsValidEMailAddress(Trim(ObjMailDetails.email)) = False Then Return "Please Enter Valid email."
        If Trim(ObjMailDetails.SMTPHost) = "" Then Return "Please Enter SMTPHost."
        If Len(ObjMailDetails.SMTPHost) > 50 Then Return "Please Enter SMTPHost with less than 50 characters."
        If Trim(ObjMailDetails.Port) = "" Then Return "Please Enter Port No."
        If eTimeTrackLiteLibrary.Utilities.CommonFunctions.ValidateInteger(ObjMailDetails.Port) = False Then Return "Please Enter Valid Port."
        If Trim(ObjMailDetails.SMTPUserName) = "" Then Return "Please Enter User Name."
        If Len(ObjMailDetails.SMTPUserName) > 50 Then Return "Please Enter UserName with less than 50 characters."
        If Len(ObjMailDetails.SMTPPassword) > 50 Then Return "Please Enter Password with less than 50 characters."

        Return ""


    End Function
    Public Shared Function Sendmail(ByVal toMail As String, ByVal subject As String, ByVal Content As String, Optional ByVal IsHTML As Boolean = True, Optional ByVal IsHighPriority As Boolean = False) As String

        Dim message As String = ""
        Dim basicAuthenticationInfo As NetworkCredential
        Dim SmtpServer As SmtpClient = Nothing
        Dim mail As MailMessage = Nothing

        Dim ObjMailDetails As New eTimeTrackLiteLibrary.Data.Master.MailDetails
        Dim objError As New eTimeTrackLiteLibrary.Data.Common.ErrorObj
        GetMailDetails(ObjMailDetails, objError)
        ' A database error stops the method before any SMTP work and becomes the return value.
        If objError.Message <> "" Then Return objError.Message
        Try

            SmtpServer = New SmtpClient(ObjMailDetails.SMTPHost, ObjMailDetails.Port)
            If ObjMailDetails.EnableSSL = True Then
                SmtpServer.EnableSsl = True
            Else
                SmtpServer.EnableSsl = False
            End If

            ' The stored password is decrypted with a fixed key before the credential is built.
            basicAuthenticationInfo = New NetworkCredential(ObjMailDetails.SMTPUserName, eTimeTrackLiteLibrary.Utilities.Encryption64.Decrypt(ObjMailDetails.SMTPPassword, "YOUR_ENCRYPTION_KEY"))
            SmtpServer.Credentials = basicAuthenticationInfo
            mail = New MailMessage(ObjMailDetails.email, toMail)
            With mail
                .Subject = subject
                .Body = Content
                .IsBodyHtml = IsHTML
                If IsHighPriority Then
                    .Priority = MailPriority.High
                Else
                    .Priority = MailPriority.Normal
                End If
            End With
            ' Send blocks until the server accepts or rejects the message; on success both objects
            ' are disposed and message stays empty.
            SmtpServer.Send(mail)
            mail.Dispose()
            SmtpServer.Dispose()
        Catch ex As Exception
            ' Either object may still be Nothing if the failure came before it was created, so
            ' each is checked before disposing.
            If mail IsNot Nothing Then mail.Dispose()
            If SmtpServer IsNot Nothing Then SmtpServer.Dispose()
            message = ex.Message
            Return message
        End Try

        ' An empty string tells the caller the send succeeded.
        Return message

    End Function

End Class
End Namespace
