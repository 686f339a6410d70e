' Groups shifts under one full and one short name, with the member shifts held in an untyped
' ArrayList whose element type nothing here fixes.
Namespace Data.Master
Public Class ShiftGroup
    Private mShiftGroupId As Integer
    Public Property ShiftGroupId() As Integer
        Get
            Return mShiftGroupId
        End Get
        Set(ByVal value As Integer)
            mShiftGroupId = value
        End Set
    End Property

    Private mShiftFName As String = ""
    Public Property ShiftGroupFName() As String
        Get
            Return mShiftFName
        End Get
        Set(ByVal value As String)
            mShiftFName = value
        End Set
    End Property

    Private mShiftSName As String = ""
    Public Property ShiftGroupSName() As String
        Get
            Return mShiftSName
        End Get
        Set(ByVal value As String)
            mShiftSName = value
        End Set
    End Property

    ''' <summary>
    ''' The list is not created here, so ShiftList reads Nothing until assigned. The setter stores
    ''' the caller's list reference, so later changes to that list show through this property.
    ''' </summary>
    Private mShiftList As ArrayList
    Public Property ShiftList() As ArrayList
        Get
            Return mShiftList
        End Get
        Set(ByVal value As ArrayList)
            mShiftList = value
        End Set
    End Property

End Class
End Namespace
