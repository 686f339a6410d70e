' Carries one log record as four strings, each exposed through a property that stores exactly what
' it is given. No property here checks or restricts its value, so callers decide every format.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.Services
Imports System
Imports System.Web.Script.Serialization

Namespace Utilities
Public Class LogData

    Dim _UserCode As String
    Public Property UserCode() As String
        Get
            Return _UserCode
        End Get
        Set(ByVal value As String)
            _UserCode = value
        End Set
    End Property

    ''' <summary>
    ''' Held as text. Nothing here parses it, so its format is whatever the caller assigns.
    ''' </summary>
    Dim _PunchDate As String
    Public Property PunchDate() As String
        Get
            Return _PunchDate
        End Get
        Set(ByVal value As String)
            _PunchDate = value
        End Set
    End Property

    Dim _VerificationMode As String
    Public Property VerificationMode() As String
        Get
            Return _VerificationMode
        End Get
        Set(ByVal value As String)
            _VerificationMode = value
        End Set
    End Property

    Dim _Direction As String
    Public Property Direction() As String
        Get
            Return _Direction
        End Get
        Set(ByVal value As String)
            _Direction = value
        End Set
    End Property

End Class
End Namespace
