' PLACEHOLDER (build only): the owner replaces every member below with the real one, then drops this line.
Namespace Manage
    Partial Public Class MasterSettingsManagement
        Inherits DatabaseConnection
        Public Shared LicenseKey As String = ""
        Public Shared strActivationCodeFromFile As String = ""
        Public Shared Sub GetcloudSettings(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("GetcloudSettings")
        End Sub
        Public Shared Sub GetClientCloudValidationDetails(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("GetClientCloudValidationDetails")
        End Sub
        Public Shared Sub UpdateCloudApplicationAccessedDate(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UpdateCloudApplicationAccessedDate")
        End Sub
    End Class
End Namespace
