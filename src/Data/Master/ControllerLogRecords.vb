' Carries one log entry read from a controller: device and controller ids, card and user
' identifiers, verification and event data, door number, in/out state, the event time and the
' download time, plus an employee code and a row number. All properties are plain read/write
' wrappers, so the object holds values exactly as the filling code supplies them.
Imports Microsoft.VisualBasic

Namespace Data.Master
Public Class ControllerLogRecords


    ''' <summary>
    ''' String fields have no initialiser and read back as Nothing until assigned.
    ''' </summary>
    Private m_DeviceName As String
    ''' <summary>
    ''' Card number and user id are text, so leading zeros survive and no numeric conversion happens
    ''' here.
    ''' </summary>
    Private m_CardNo As String
    Private m_UserId As String
    Private m_VerifyType As String
    ''' <summary>
    ''' Integers default to 0 when not set, so a record without a door, controller or log id reads
    ''' back as 0.
    ''' </summary>
    Private m_DoorNo As Integer
    ''' <summary>
    ''' m_EventType and m_Events are separate fields with separate properties; setting one leaves
    ''' the other unchanged.
    ''' </summary>
    Private m_EventType As String
    Private m_InOutState As String
    ''' <summary>
    ''' Both timestamps are kept as text, so ordering or comparing them as times needs parsing by
    ''' the caller. String order need not match time order.
    ''' </summary>
    Private m_LogDateTime As String
    Private m_DownloadDateTime As String
    Private m_ControllerLogId As Integer
    Private m_ControllerId As Integer
    Private m_RowNumber1 As Integer
    Private m_EmployeeCode As String
    Private m_Events As String

    Public Property Events() As String
        Get
            Return m_Events
        End Get
        Set(ByVal value As String)
            m_Events = value
        End Set
    End Property

    Public Property EmployeeCode() As String
        Get
            Return m_EmployeeCode
        End Get
        Set(ByVal value As String)
            m_EmployeeCode = value
        End Set
    End Property

    Public Property RowNumber1() As Integer
        Get
            Return m_RowNumber1
        End Get
        Set(ByVal value As Integer)
            m_RowNumber1 = value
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

    Public Property ControllerLogId() As Integer
        Get
            Return m_ControllerLogId
        End Get
        Set(ByVal value As Integer)
            m_ControllerLogId = value
        End Set
    End Property

    Public Property DownloadDateTime() As String
        Get
            Return m_DownloadDateTime
        End Get
        Set(ByVal value As String)
            m_DownloadDateTime = value
        End Set
    End Property

    Public Property DeviceName() As String
        Get
            Return m_DeviceName
        End Get
        Set(ByVal value As String)
            m_DeviceName = value
        End Set
    End Property

    Public Property DoorNo() As Integer
        Get
            Return m_DoorNo
        End Get
        Set(ByVal value As Integer)
            m_DoorNo = value
        End Set
    End Property

    Public Property CardNo() As String
        Get
            Return m_CardNo
        End Get
        Set(ByVal value As String)
            m_CardNo = value
        End Set
    End Property

    Public Property UserId() As String
        Get
            Return m_UserId
        End Get
        Set(ByVal value As String)
            m_UserId = value
        End Set
    End Property

    Public Property VerifyType() As String
        Get
            Return m_VerifyType
        End Get
        Set(ByVal value As String)
            m_VerifyType = value
        End Set
    End Property

    Public Property EventType() As String
        Get
            Return m_EventType
        End Get
        Set(ByVal value As String)
            m_EventType = value
        End Set
    End Property

    Public Property LogDateTime() As String
        Get
            Return m_LogDateTime
        End Get
        Set(ByVal value As String)
            m_LogDateTime = value
        End Set
    End Property

    Public Property InOutState() As String
        Get
            Return m_InOutState
        End Get
        Set(ByVal value As String)
            m_InOutState = value
        End Set
    End Property


End Class
End Namespace
