Imports Microsoft.VisualBasic

Namespace Data.Master
    ''' <summary>
    ''' One command for a controller. Content, content list and panel type are plain text with no
    ''' format check, and they start as Nothing.
    ''' </summary>
    Public Class ControllerCommand

#Region "Variable"

        ''' <summary>
        ''' ControllerCommandId defaults to 0 until assigned, and nothing here checks it for
        ''' uniqueness, so two instances can carry the same id.
        ''' </summary>
        Private mControllerCommandId As Integer
        Private mControllerCommandContent As String
        ''' <summary>
        ''' The content list is held apart from the content; the class never derives one from the
        ''' other or keeps them in step, so callers must set both.
        ''' </summary>
        Private mControllerCommandContentList As String
        Private mPanelType As String
        ''' <summary>
        ''' ControllerId defaults to 0 and is stored exactly as given, with no check that it matches
        ''' any existing record.
        ''' </summary>
        Private mControllerId As Integer
        ''' <summary>
        ''' ExecutionStatus starts at 0 and accepts any integer; no state transitions are enforced
        ''' here.
        ''' </summary>
        Private mExecutionStatus As Integer

#End Region

#Region "Global Properties"

        Public Property ExecutionStatus() As Integer
            Get
                Return mExecutionStatus
            End Get
            Set(ByVal value As Integer)
                mExecutionStatus = value
            End Set
        End Property

        Public Property ControllerCommandId() As Integer
            Get
                Return mControllerCommandId
            End Get
            Set(ByVal value As Integer)
                mControllerCommandId = value
            End Set
        End Property

        Public Property ControllerCommandContent() As String
            Get
                Return mControllerCommandContent
            End Get
            Set(ByVal value As String)
                ' Nothing and "" are both accepted and stored unchanged, so code that reads the
                ' content back must handle either.
                mControllerCommandContent = value
            End Set
        End Property

        Public Property ControllerCommandContentList() As String
            Get
                Return mControllerCommandContentList
            End Get
            Set(ByVal value As String)
                mControllerCommandContentList = value
            End Set
        End Property

        Public Property PanelType() As String
            Get
                Return mPanelType
            End Get
            Set(ByVal value As String)
                ' The value keeps its case and whitespace exactly as set, since no trimming or
                ' normalising happens here.
                mPanelType = value
            End Set
        End Property

        Public Property ControllerId() As Integer
            Get
                Return mControllerId
            End Get
            Set(ByVal value As Integer)
                mControllerId = value
            End Set
        End Property

#End Region

    End Class
End Namespace
