' Groups the text fields kept for one user, from identity and card details to a validity period
' and a group. Every property is a plain read-write wrapper over its own private String field.
' There is no validation, no default and no link between fields, so values can be set in any
' order. Any field that was never set reads back as Nothing.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.Services
Imports System
Imports System.Web.Script.Serialization

Namespace Utilities
Public Class UsersData

    Dim _UserCode As String
    Public Property UserCode() As String
        Get
            Return _UserCode
        End Get
        Set(ByVal value As String)
            _UserCode = value
        End Set
    End Property

    Dim _UserName As String
    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal value As String)
            _UserName = value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the string as given and does not check or decode any Base64 content.
    ''' </summary>
    Dim _UserPhotoBase64string As String
    Public Property UserPhotoBase64string() As String
        Get
            Return _UserPhotoBase64string
        End Get
        Set(ByVal value As String)
            _UserPhotoBase64string = value
        End Set
    End Property


    Dim _CardNumber As String
    Public Property CardNumber() As String
        Get
            Return _CardNumber
        End Get
        Set(ByVal value As String)
            _CardNumber = value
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

    Dim _Type As String
    Public Property Type() As String
        Get
            Return _Type
        End Get
        Set(ByVal value As String)
            _Type = value
        End Set
    End Property

    ''' <summary>
    ''' StartDate and EndDate are plain strings, so nothing here enforces a date format or that the
    ''' start comes before the end.
    ''' </summary>
    Dim _StartDate As String
    Public Property StartDate() As String
        Get
            Return _StartDate
        End Get
        Set(ByVal value As String)
            _StartDate = value
        End Set
    End Property

    Dim _EndDate As String
    Public Property EndDate() As String
        Get
            Return _EndDate
        End Get
        Set(ByVal value As String)
            _EndDate = value
        End Set
    End Property

    ''' <summary>
    ''' The public member is spelled PaersonGroup, and callers must use that exact name. Renaming it
    ''' changes the name they depend on.
    ''' </summary>
    Dim _PaersonGroup As String
    Public Property PaersonGroup() As String
        Get
            Return _PaersonGroup
        End Get
        Set(ByVal value As String)
            _PaersonGroup = value
        End Set
    End Property

End Class
End Namespace
