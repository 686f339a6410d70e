' PLACEHOLDER (build only): the owner replaces every member below with the real one, then drops this line.
Namespace Manage
    Partial Public Class UserManagement
        Inherits DatabaseConnection
        Public Shared Function ValidateUser(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing) As Object
            Throw New NotImplementedException("ValidateUser")
        End Function
        Public Shared Sub AddPermission(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("AddPermission")
        End Sub
        Public Shared Sub AddCanteenDetails(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("AddCanteenDetails")
        End Sub
        Public Shared Sub MigrateExistingLICFilestoOtherCryptography(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("MigrateExistingLICFilestoOtherCryptography")
        End Sub
        Public Shared Sub UPdateVersion106to107(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion106to107")
        End Sub
        Public Shared Sub UPdateVersion107to108(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion107to108")
        End Sub
        Public Shared Sub UPdateVersion108to109(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion108to109")
        End Sub
        Public Shared Sub UPdateVersion109to110(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion109to110")
        End Sub
        Public Shared Sub UPdateVersion1102to1103(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion1102to1103")
        End Sub
        Public Shared Sub UPdateVersion1103to1104(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion1103to1104")
        End Sub
        Public Shared Sub UPdateVersion1104to1105(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion1104to1105")
        End Sub
        Public Shared Sub UPdateVersion1105to1106(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion1105to1106")
        End Sub
        Public Shared Sub UPdateVersion1106to1107(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion1106to1107")
        End Sub
        Public Shared Sub UPdateVersion1107to1108(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion1107to1108")
        End Sub
        Public Shared Sub UPdateVersion1108to1109(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion1108to1109")
        End Sub
        Public Shared Sub UPdateVersion1109to1110(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion1109to1110")
        End Sub
        Public Shared Sub UPdateVersion110to111(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion110to111")
        End Sub
        Public Shared Sub UPdateVersion1110to1200(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion1110to1200")
        End Sub
        Public Shared Sub UPdateVersion111to112(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion111to112")
        End Sub
        Public Shared Sub UPdateVersion112to113(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion112to113")
        End Sub
        Public Shared Sub UPdateVersion113to114(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion113to114")
        End Sub
        Public Shared Sub UPdateVersion114to115(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion114to115")
        End Sub
        Public Shared Sub UPdateVersion115to116(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion115to116")
        End Sub
        Public Shared Sub UPdateVersion116to117(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion116to117")
        End Sub
        Public Shared Sub UPdateVersion117to118(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion117to118")
        End Sub
        Public Shared Sub UPdateVersion118to119(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion118to119")
        End Sub
        Public Shared Sub UPdateVersion1200to1210(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion1200to1210")
        End Sub
        Public Shared Sub UPdateVersion1210to1220(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion1210to1220")
        End Sub
        Public Shared Sub UPdateVersion1260to1270(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion1260to1270")
        End Sub
        Public Shared Sub UPdateVersion65to66(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion65to66")
        End Sub
        Public Shared Sub UPdateVersion66to67(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion66to67")
        End Sub
        Public Shared Sub UPdateVersion67to75(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("UPdateVersion67to75")
        End Sub
    End Class
End Namespace
