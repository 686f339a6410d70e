' Holds the data for one access group: its id, name and time-zone id, lists of allowed doors,
' allowed controllers, employee ids and employee cards, plus a single employee id and controller
' id. Every member is a pass-through property over a private field with no checks. The four
' ArrayList fields have no initializer, so they are Nothing until assigned, and callers must set a
' list before adding to it.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace Data.Master
    Public Class AccessGroup

#Region "Private Members"
        Private m_AccessGroupId As Integer

        Private m_AccessGroupName As String = ""
        ''' <summary>
        ''' TimeZoneId defaults to 0 when not assigned.
        ''' </summary>
        Private m_TimeZoneId As Integer
        Private m_AllowedDoorList As ArrayList
        Private m_AllowedControllerList As ArrayList
        ''' <summary>
        ''' EmployeeId and ControllerId each hold one id alongside the lists, and nothing here
        ''' relates that single value to the list contents.
        ''' </summary>
        Private m_EmployeeId As Integer
        Private m_EmplyeeIdList As ArrayList
        Private m_ControllerId As Integer
        Private m_EmployeeCardList As ArrayList
        ''' <summary>
        ''' DoorCount is text that starts as an empty string. It is not computed from
        ''' AllowedDoorList, so it can disagree with that list's Count.
        ''' </summary>
        Private m_DoorCount As String = ""
#End Region

#Region "Public Properties"

#Region "Get Set"
        Public Property DoorCount() As String
            Get
                Return m_DoorCount
            End Get
            Set(ByVal Value As String)
                m_DoorCount = Value
            End Set
        End Property

        ''' <summary>
        ''' The setter keeps the caller's list reference, so changes the caller makes afterwards
        ''' show through the getter.
        ''' </summary>
        Public Property EmployeeCardList() As ArrayList
            Get
                Return m_EmployeeCardList
            End Get
            Set(ByVal Value As ArrayList)
                m_EmployeeCardList = Value
            End Set
        End Property

        Public Property ControllerId() As Integer
            Get
                Return m_ControllerId
            End Get
            Set(ByVal Value As Integer)
                m_ControllerId = Value
            End Set
        End Property

        Public Property AllowedControllerList() As ArrayList
            Get
                Return m_AllowedControllerList
            End Get
            Set(ByVal Value As ArrayList)
                m_AllowedControllerList = Value
            End Set
        End Property

        Public Property EmployeeId() As Integer
            Get
                Return m_EmployeeId
            End Get
            Set(ByVal Value As Integer)
                m_EmployeeId = Value
            End Set
        End Property

        Public Property EmplyeeIdList() As ArrayList
            Get
                Return m_EmplyeeIdList
            End Get
            Set(ByVal Value As ArrayList)
                m_EmplyeeIdList = Value
            End Set
        End Property

        Public Property AllowedDoorList() As ArrayList
            Get
                Return m_AllowedDoorList
            End Get
            Set(ByVal Value As ArrayList)
                m_AllowedDoorList = Value
            End Set
        End Property

        Public Property AccessGroupId() As Integer
            Get
                Return m_AccessGroupId
            End Get
            Set(ByVal Value As Integer)
                m_AccessGroupId = Value
            End Set
        End Property

        Public Property AccessGroupName() As String
            Get
                Return m_AccessGroupName
            End Get
            Set(ByVal Value As String)
                m_AccessGroupName = Value
            End Set
        End Property

        Public Property TimeZoneId() As Integer
            Get
                Return m_TimeZoneId
            End Get
            Set(ByVal Value As Integer)
                m_TimeZoneId = Value
            End Set
        End Property
#End Region
#End Region

    End Class
End Namespace
