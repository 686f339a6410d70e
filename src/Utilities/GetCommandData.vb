' Holds three text values for a device command: an identifier, a type and the command text. Each
' property reads and writes its own private field with no checks or conversion, so empty or
' Nothing values pass through unchanged.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.Services
Imports System
Imports System.Web.Script.Serialization


Namespace Utilities
Public Class GetCommandData
    Dim _DeviceCommandId As String
    Public Property DeviceCommandId() As String
        Get
            Return _DeviceCommandId
        End Get
        Set(ByVal value As String)
            _DeviceCommandId = value
        End Set
    End Property
    Dim _DeviceCommandType As String
    Public Property DeviceCommandType() As String
        Get
            Return _DeviceCommandType
        End Get
        Set(ByVal value As String)
            _DeviceCommandType = value
        End Set
    End Property
    Dim _DeviceCommandText As String
    Public Property DeviceCommandText() As String
        Get
            Return _DeviceCommandText
        End Get
        Set(ByVal value As String)
            _DeviceCommandText = value
        End Set
    End Property

End Class
End Namespace
