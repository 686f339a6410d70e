Namespace Manage
    Partial Public Class MasterSettingsManagement
        Inherits DatabaseConnection
        ''' <summary>
        ''' The decrypted licence text of the last GetMasterSettingsDetails call ("" when none).
        ''' </summary>
        Public Shared LicenseKey As String = ""
        ''' <summary>
        ''' The activation code GetLicenseKey last read; ValidateLicense accepts only this code.
        ''' </summary>
        Public Shared strActivationCodeFromFile As String = ""

        ''' <summary>
        ''' Reads the cloud server's login from the web application's settings. Missing settings
        ''' leave the values empty, so the cloud connection that uses them fails.
        ''' </summary>
        Public Shared Sub GetcloudSettings(ByRef cServerName As String, ByRef cUsername As String, ByRef cPassword As String)
            Try
                cServerName = "" & System.Web.Configuration.WebConfigurationManager.AppSettings("CloudServerName")
                cUsername = "" & System.Web.Configuration.WebConfigurationManager.AppSettings("CloudUserName")
                cPassword = "" & System.Web.Configuration.WebConfigurationManager.AppSettings("CloudPassword")
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Runs the cloud-licence query on the cloud server's database. A connection or query that
        ''' fails leaves dsCl without a table, which the callers read as no cloud licence.
        ''' </summary>
        Public Shared Sub GetClientCloudValidationDetails(ByVal strQuery As String, ByRef dsCl As DataSet, ByVal strConn As String)
            Dim objConnection As OleDb.OleDbConnection = Nothing
            Try
                objConnection = New OleDb.OleDbConnection(strConn)
                Dim objCommand As New OleDb.OleDbCommand(strQuery)
                MyFillOtherDB(objCommand, dsCl, objConnection)
            Catch ex As Exception
            Finally
                Try
                    If objConnection IsNot Nothing Then objConnection.Dispose()
                Catch ex As Exception
                End Try
            End Try
        End Sub

        ''' <summary>
        ''' Writes the last accessed date on the cloud server's database. Errors reach the caller.
        ''' </summary>
        Public Shared Sub UpdateCloudApplicationAccessedDate(ByVal strQuery As String, ByVal strConn As String)
            Dim objConnection As New OleDb.OleDbConnection(strConn)
            Try
                objConnection.Open()
                Dim objCommand As New OleDb.OleDbCommand(strQuery, objConnection)
                objCommand.ExecuteNonQuery()
            Finally
                objConnection.Dispose()
            End Try
        End Sub
    End Class
End Namespace
