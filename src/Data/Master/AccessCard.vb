' Describes one access card by integer id, card number, name and description, each a pass-through
' property with no validation.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace Data.Master
    Public Class AccessCard

#Region "Private Members"
        Private m_AccessCardId As Integer
        ''' <summary>
        ''' The card number is text, so leading zeros or letters are kept as entered. The three text
        ''' fields start as empty strings, so a new card returns "" rather than Nothing unless a
        ''' caller assigns Nothing.
        ''' </summary>
        Private m_AccessCardNumber As String = ""
        Private m_AccessCardName As String = ""
        Private m_Description As String = ""
#End Region

#Region "Public Properties"

#Region "Get Set"
        Public Property AccessCardId() As Integer
            Get
                Return m_AccessCardId
            End Get
            Set(ByVal Value As Integer)
                m_AccessCardId = Value
            End Set
        End Property
        Public Property AccessCardNumber() As String
            Get
                Return m_AccessCardNumber
            End Get
            Set(ByVal value As String)
                m_AccessCardNumber = value
            End Set
        End Property
        Public Property AccessCardName() As String
            Get
                Return m_AccessCardName
            End Get
            Set(ByVal Value As String)
                m_AccessCardName = Value
            End Set
        End Property
        Public Property Description() As String
            Get
                Return m_Description
            End Get
            Set(ByVal Value As String)
                m_Description = Value
            End Set
        End Property
#End Region

#End Region


    End Class
End Namespace
