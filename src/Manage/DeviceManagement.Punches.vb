' PLACEHOLDER (build only): the owner replaces every member below with the real one, then drops this line.
Namespace Manage
    Partial Public Class DeviceManagement
        Inherits DatabaseConnection
        Public Shared Sub UploadLogsToPunchTimeDetailsTable(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UploadLogsToPunchTimeDetailsTable")
        End Sub
        Public Shared Sub AddDeviceLogsToParallelMySqlDatabase(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("AddDeviceLogsToParallelMySqlDatabase")
        End Sub
        Public Shared Sub AddDeviceLogsToParallelDatabase(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("AddDeviceLogsToParallelDatabase")
        End Sub
        Public Shared Sub UpdateAttPhotoToParallelMySqlDatabase(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UpdateAttPhotoToParallelMySqlDatabase")
        End Sub
        Public Shared Sub UpdateAttPhotoToParallelDatabase(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UpdateAttPhotoToParallelDatabase")
        End Sub
        Public Enum ParallelDatabasedowload
            No = 0
        End Enum
    End Class
End Namespace
