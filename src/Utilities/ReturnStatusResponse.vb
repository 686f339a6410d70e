' Wraps a single status string. The property returns exactly what was stored, or Nothing if it was
' never set.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.Services
Imports System
Imports System.Web.Script.Serialization


Namespace Utilities
Public Class ReturnStatusResponse


    Dim _Status As String
    Public Property Status() As String
        Get
            Return _Status
        End Get
        Set(ByVal value As String)
            _Status = value
        End Set
    End Property

End Class
End Namespace
