' Carries an error's message, code and type as three text properties with no logic.
Namespace Data.Common
    Public Class ErrorObj
        ''' <summary>
        ''' Message starts as an empty string while Code and Type start as Nothing, so a fresh
        ''' object has an empty message but no code or type.
        ''' </summary>
        Private mMessage As String = ""
        Private mType As String
        Private mCode As String

        Public Property Message() As String
            Get
                Return mMessage
            End Get
            Set(ByVal Value As String)
                mMessage = Value
            End Set
        End Property
        Public Property Code() As String
            Get
                Return mCode
            End Get
            Set(ByVal Value As String)
                mCode = Value
            End Set
        End Property

        Public Property Type() As String
            Get
                Return mType
            End Get
            Set(ByVal Value As String)
                mType = Value
            End Set
        End Property
    End Class
End Namespace
