' Holds one work code record as three strings: the code, its name and a description, each starting
' empty and stored exactly as set.
Namespace Data.Master

Public Class WorkCode

#Region " Private Member Variables "
    Private mWorkCode As String = ""
    Private mWorkCodeName As String = ""
    Private mDescription As String = ""
#End Region

#Region " Constructors "
    Public Sub New()
    End Sub
#End Region


#Region " Public Properties "
    ''' <summary>
    ''' The code is text, so values with leading zeros or letters keep their exact form.
    ''' </summary>
    Public Property WorkCode() As String
        Get
            Return Me.mWorkCode
        End Get
        Set(ByVal Value As String)
            Me.mWorkCode = Value
        End Set
    End Property
    Public Property WorkCodeName() As String
        Get
            Return Me.mWorkCodeName
        End Get
        Set(ByVal Value As String)
            Me.mWorkCodeName = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return Me.mDescription
        End Get
        Set(ByVal Value As String)
            Me.mDescription = Value
        End Set
    End Property
#End Region
End Class
End Namespace
