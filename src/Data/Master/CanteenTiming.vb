' Stores one canteen timing slot (name, code, begin and end time, default item) as get/set
' properties that pass values straight through to private fields.
Imports Microsoft.VisualBasic

Namespace Data.Master
    Public Class CanteenTiming
        Private mCanteenTimingId As Integer
        ''' <summary>
        ''' Unlike most sibling classes, these String fields have no initialiser, so each reads back
        ''' as Nothing until assigned. Callers that concatenate, trim or compare must allow for
        ''' that.
        ''' </summary>
        Private mCanteenTimingName As String
        Private mCanteenTimingCode As String
        ''' <summary>
        ''' Times are kept as text with no parsing, so the class never checks their format or that
        ''' BeginTime comes before EndTime.
        ''' </summary>
        Private mBeginTime As String
        Private mEndTime As String
        Private mDefaultItem As String

        Public Property CanteenTimingId() As Integer
            Get
                Return mCanteenTimingId
            End Get
            Set(ByVal value As Integer)
                mCanteenTimingId = value
            End Set
        End Property
        Public Property CanteenTimingName() As String
            Get
                Return mCanteenTimingName
            End Get
            Set(ByVal value As String)
                mCanteenTimingName = value
            End Set
        End Property
        Public Property CanteenTimingCode() As String
            Get
                Return mCanteenTimingCode
            End Get
            Set(ByVal value As String)
                mCanteenTimingCode = value
            End Set
        End Property

        Public Property BeginTime() As String
            Get
                Return mBeginTime
            End Get
            Set(ByVal value As String)
                mBeginTime = value
            End Set
        End Property
        Public Property EndTime() As String
            Get
                Return mEndTime
            End Get
            Set(ByVal value As String)
                mEndTime = value
            End Set
        End Property
        Public Property DefaultItem() As String
            Get
                Return mDefaultItem
            End Get
            Set(ByVal value As String)
                mDefaultItem = value
            End Set
        End Property
    End Class

End Namespace
