' Represents one entry of a generic list: an integer Id, an integer ParentId, and two text values,
' Name and Valuename, all stored and returned as given.
Namespace Data.Common

    Public Class RecordList

        Private mId As Integer
        ''' <summary>
        ''' ParentId defaults to 0 when not assigned. Nothing here links it to another entry's Id or
        ''' checks for cycles.
        ''' </summary>
        Private mParentId As Integer
        Private mName As String
        Private mValuename As String

        Public Property Id() As Integer
            Get
                Return mId
            End Get
            Set(ByVal Value As Integer)
                mId = Value
            End Set
        End Property
        Public Property ParentId() As Integer
            Get
                Return mParentId
            End Get
            Set(ByVal Value As Integer)
                mParentId = Value
            End Set
        End Property
        Public Property Name() As String
            Get
                Return mName
            End Get
            Set(ByVal Value As String)
                mName = Value
            End Set
        End Property
        Public Property Valuename() As String
            Get
                Return mValuename
            End Get
            Set(ByVal Value As String)
                mValuename = Value
            End Set
        End Property
    End Class

End Namespace
