' Groups the settings for one first-card entry: its own id and name, a time-zone id, the door it
' applies to with that door's controller, and the employees involved. Door and controller are each
' stored both as ids and as display names, with no link kept between them. A caller that changes
' DoorId must therefore update DoorName, DoorNumber and the controller fields itself.
Namespace Data.Master
    Public Class FirstCard
        ''' <summary>
        ''' A single EmployeeId is held alongside EmplyeeIdList, and neither is derived from or
        ''' checked against the other.
        ''' </summary>
        Private m_EmployeeId As Integer
        Private m_EmplyeeIdList As ArrayList
        Private m_FirstCardId As Integer
        Private m_FirstCardName As String
        Private m_TimeZoneId As Integer
        Private m_DoorId As Integer
        Private m_DoorName As String
        Private m_ControllerId As Integer
        ''' <summary>
        ''' DoorNumber is text, unlike the Integer DoorId, so values keep any leading zeros or
        ''' letters given.
        ''' </summary>
        Private m_DoorNumber As String
        Private m_ControllerName As String

        Public Property ControllerName() As String
            Get
                Return m_ControllerName
            End Get
            Set(ByVal value As String)
                m_ControllerName = value
            End Set
        End Property

        Public Property DoorNumber() As String
            Get
                Return m_DoorNumber
            End Get
            Set(ByVal value As String)
                m_DoorNumber = value
            End Set
        End Property
        Public Property ControllerId() As Integer
            Get
                Return m_ControllerId
            End Get
            Set(ByVal value As Integer)
                m_ControllerId = value
            End Set
        End Property
        Public Property DoorName() As String
            Get
                Return m_DoorName
            End Get
            Set(ByVal value As String)
                m_DoorName = value
            End Set
        End Property
        Public Property DoorId() As Integer
            Get
                Return m_DoorId
            End Get
            Set(ByVal value As Integer)
                m_DoorId = value
            End Set
        End Property

        Public Property EmployeeId() As Integer
            Get
                Return m_EmployeeId
            End Get
            Set(ByVal value As Integer)
                m_EmployeeId = value
            End Set
        End Property
        ''' <summary>
        ''' The list is Nothing until assigned. The setter stores the caller's ArrayList reference,
        ''' so edits made through that reference show up here.
        ''' </summary>
        Public Property EmplyeeIdList() As ArrayList
            Get
                Return m_EmplyeeIdList
            End Get
            Set(ByVal value As ArrayList)
                m_EmplyeeIdList = value
            End Set
        End Property

        Public Property FirstCardId() As Integer
            Get
                Return m_FirstCardId
            End Get
            Set(ByVal value As Integer)
                m_FirstCardId = value
            End Set
        End Property

        Public Property FirstCardName() As String
            Get
                Return m_FirstCardName
            End Get
            Set(ByVal value As String)
                m_FirstCardName = value
            End Set
        End Property

        ''' <summary>
        ''' TimeZoneId is an Integer that defaults to 0 when unset, and no range is checked.
        ''' </summary>
        Public Property TimeZoneId() As Integer
            Get
                Return m_TimeZoneId
            End Get
            Set(ByVal value As Integer)
                m_TimeZoneId = value
            End Set
        End Property

    End Class

End Namespace
