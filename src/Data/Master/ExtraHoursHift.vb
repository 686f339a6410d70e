' Records extra work done by one employee, optionally on behalf of another, with a compensated
' date and free-text remarks. The class is pure storage: dates are kept as unparsed strings, and
' no property depends on another.
Namespace Data.Master
    Public Class ExtraHourshift
        Private mExtraHourshiftId As Integer
        Private mEmployeeId As Integer
        Private mEmployeeName As String
        Private mEmployeeExtraWorkdate As String
        Private mCompensatedDate As String
        Private mOnBehalfEmployeeId As Integer
        Private mOnBehalfEmployeeName As String
        ''' <summary>
        ''' IsCompensated is an Integer rather than a Boolean, so any integer value is accepted, and
        ''' 0 is what an unset record reads.
        ''' </summary>
        Private mIsCompensated As Integer
        Private mMultiShiftdate As String
        Private mRemarks As String

        Public Property ExtraHourshiftId() As Integer
            Get
                Return Me.mExtraHourshiftId
            End Get
            Set(ByVal value As Integer)
                Me.mExtraHourshiftId = value
            End Set
        End Property

        ''' <summary>
        ''' EmployeeId and OnBehalfEmployeeId store Integers behind String properties. Setting "15"
        ''' stores 15 and reads back "15", while "" or non-numeric text raises InvalidCastException,
        ''' and an unset id reads back "0".
        ''' </summary>
        Public Property EmployeeId() As String
            Get
                Return Me.mEmployeeId
            End Get
            Set(ByVal value As String)
                Me.mEmployeeId = value
            End Set
        End Property

        Public Property EmployeeName() As String
            Get
                Return Me.mEmployeeName
            End Get
            Set(ByVal value As String)
                Me.mEmployeeName = value
            End Set
        End Property

        ''' <summary>
        ''' CompensatedDate and MultiShiftdate are plain strings, so their format is whatever the
        ''' caller supplies, and no date check or comparison happens here.
        ''' </summary>
        Public Property CompensatedDate() As String
            Get
                Return Me.mCompensatedDate
            End Get
            Set(ByVal value As String)
                Me.mCompensatedDate = value
            End Set
        End Property
        Public Property MultiShiftdate() As String
            Get
                Return Me.mMultiShiftdate
            End Get
            Set(ByVal value As String)
                Me.mMultiShiftdate = value
            End Set
        End Property

        Public Property OnBehalfEmployeeName() As String
            Get
                Return Me.mOnBehalfEmployeeName
            End Get
            Set(ByVal value As String)
                Me.mOnBehalfEmployeeName = value
            End Set
        End Property

        Public Property OnBehalfEmployeeId() As String
            Get
                Return Me.mOnBehalfEmployeeId
            End Get
            Set(ByVal value As String)
                Me.mOnBehalfEmployeeId = value
            End Set
        End Property

        Public Property IsCompensated() As Integer
            Get
                Return Me.mIsCompensated
            End Get
            Set(ByVal value As Integer)
                Me.mIsCompensated = value
            End Set
        End Property

        ''' <summary>
        ''' Remarks and the name fields are uninitialised and return Nothing until set.
        ''' </summary>
        Public Property Remarks() As String
            Get
                Return Me.mRemarks
            End Get
            Set(ByVal value As String)
                Me.mRemarks = value
            End Set
        End Property
    End Class
End Namespace
