' PLACEHOLDER (build only): the owner replaces every member below with the real one, then drops this line.
Namespace Manage
    Partial Public Class CalculateAttendenceManagement
        Inherits DatabaseConnection
        Public Shared Sub IntialializeAttendanceLogs(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("IntialializeAttendanceLogs")
        End Sub
        Public Shared Sub DeleteDuplicateAttendanceLogs(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("DeleteDuplicateAttendanceLogs")
        End Sub
        Public Shared Sub DeleteDuplicateDeviceLogs(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("DeleteDuplicateDeviceLogs")
        End Sub
        Public Shared Sub GetDayBeginAndEndTime(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("GetDayBeginAndEndTime")
        End Sub
        Public Shared Sub CalcultatePeriodStatus(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("CalcultatePeriodStatus")
        End Sub
        Public Shared Sub AdjustDurationAccordingToShiftDetails(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("AdjustDurationAccordingToShiftDetails")
        End Sub
        Public Shared Sub CalculateOT(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("CalculateOT")
        End Sub
        Public Shared Sub CalculateStatus(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing)
            Throw New NotImplementedException("CalculateStatus")
        End Sub
        Public Shared Function DatewiseFilterExpressionwithAttdate(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing) As Object
            Throw New NotImplementedException("DatewiseFilterExpressionwithAttdate")
        End Function
        Public Shared Function DatewiseFilterExpressionwithLogdate(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing) As Object
            Throw New NotImplementedException("DatewiseFilterExpressionwithLogdate")
        End Function
        Public Shared Function DatewiseFilterExpressionwithFromDateAndTodate(Optional ByRef a1 As Object = Nothing, Optional ByRef a2 As Object = Nothing, Optional ByRef a3 As Object = Nothing, Optional ByRef a4 As Object = Nothing, Optional ByRef a5 As Object = Nothing, Optional ByRef a6 As Object = Nothing, Optional ByRef a7 As Object = Nothing) As Object
            Throw New NotImplementedException("DatewiseFilterExpressionwithFromDateAndTodate")
        End Function
    End Class
End Namespace
