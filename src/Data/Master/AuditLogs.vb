' Represents one audit-log entry: an integer id plus log type, user name, IP address, timestamp,
' URL detail, operation type and description, all as text. Each property stores and returns its
' value unchanged, with no parsing or validation. The text fields have no initializer, so each is
' Nothing until assigned.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace Data.Master
    Public Class AuditLogs

#Region "Private Members"
        ''' <summary>
        ''' AuditLogId defaults to 0 until assigned.
        ''' </summary>
        Private mAuditLogId As Integer
        Private mAuditLogType As String
        Private mUserName As String
        ''' <summary>
        ''' IPAddress is plain text with no format check, so it can hold any string.
        ''' </summary>
        Private mIPAddress As String
        ''' <summary>
        ''' LogDateTime is a string, not a Date, so sorting or comparing entries by time needs the
        ''' text parsed first. Its format is whatever the writer supplied.
        ''' </summary>
        Private mLogDateTime As String
        Private mURLDetail As String
        Private mOperationType As String
        Private mDescription As String
#End Region

#Region "Public Properties"

#Region "Get Set"
        Public Property AuditLogId() As Integer
            Get
                Return mAuditLogId
            End Get
            Set(ByVal value As Integer)
                mAuditLogId = value
            End Set
        End Property
        Public Property AuditLogType() As String
            Get
                Return mAuditLogType
            End Get
            Set(ByVal value As String)
                mAuditLogType = value
            End Set
        End Property
        Public Property UserName() As String
            Get
                Return mUserName
            End Get
            Set(ByVal value As String)
                mUserName = value
            End Set
        End Property
        Public Property IPAddress() As String
            Get
                Return mIPAddress
            End Get
            Set(ByVal value As String)
                mIPAddress = value
            End Set
        End Property
        Public Property LogDateTime() As String
            Get
                Return mLogDateTime
            End Get
            Set(ByVal value As String)
                mLogDateTime = value
            End Set
        End Property
        Public Property URLDetail() As String
            Get
                Return mURLDetail
            End Get
            Set(ByVal value As String)
                mURLDetail = value
            End Set
        End Property
        Public Property OperationType() As String
            Get
                Return mOperationType
            End Get
            Set(ByVal value As String)
                mOperationType = value
            End Set
        End Property
        Public Property Description() As String
            Get
                Return mDescription
            End Get
            Set(ByVal value As String)
                mDescription = value
            End Set
        End Property

#End Region

#End Region

    End Class
End Namespace
