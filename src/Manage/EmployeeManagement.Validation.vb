' PLACEHOLDER (build only): the owner replaces every member below with the real one, then drops this line.
Namespace Manage
    Partial Public Class EmployeeManagement
        Inherits DatabaseConnection
        Public Shared Function ValidateEmployee(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing) As Object
            Throw New NotImplementedException("ValidateEmployee")
        End Function
        Public Shared Function ValidateEmployeeRegistrationDetails(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing) As Object
            Throw New NotImplementedException("ValidateEmployeeRegistrationDetails")
        End Function
        Public Shared Sub GetEmployeeDetailsById(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("GetEmployeeDetailsById")
        End Sub
        Public Shared Sub GetEmployeeDetailsByCode(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("GetEmployeeDetailsByCode")
        End Sub
    End Class
End Namespace
