' Describes a shift assignment for employees over a date range, plus a display name and an audit
' field, as plain stored properties. It can carry a single EmployeeId or an EmployeeList of
' several employees. Both exist side by side, and neither is derived from the other.
Namespace Data.Master
    Public Class EmployeeShift
        Private mEmployeeShiftId As Integer
        Private mShiftId As Integer
        Private mEmployeeId As Integer
        Private mEmployeeList As ArrayList
        ''' <summary>
        ''' These string fields are not initialised, so they read back as Nothing until assigned,
        ''' not as an empty string.
        ''' </summary>
        Private mLeaveStatus As String
        ''' <summary>
        ''' Both dates default to Date.MinValue (1 January 0001) when unset, and nothing here
        ''' enforces FromDate falling on or before ToDate.
        ''' </summary>
        Private mFromDate As Date
        Private mToDate As Date
        Private mEmployeeName As String
        Private mShiftType As String
        Private mLastModifiedBy As String


        Public Property EmployeeShiftId() As Integer
            Get
                Return Me.mEmployeeShiftId
            End Get
            Set(ByVal value As Integer)
                Me.mEmployeeShiftId = value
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
        Public Property ShiftId() As Integer
            Get
                Return Me.mShiftId
            End Get
            Set(ByVal value As Integer)
                Me.mShiftId = value
            End Set
        End Property
        Public Property EmployeeId() As Integer
            Get
                Return Me.mEmployeeId
            End Get
            Set(ByVal value As Integer)
                Me.mEmployeeId = value
            End Set
        End Property

        ''' <summary>
        ''' The setter keeps the caller's ArrayList reference rather than copying it, and the list
        ''' is Nothing until one is assigned.
        ''' </summary>
        Public Property EmployeeList() As ArrayList
            Get
                Return Me.mEmployeeList
            End Get
            Set(ByVal value As ArrayList)
                Me.mEmployeeList = value
            End Set
        End Property

        Public Property FromDate() As Date
            Get
                Return Me.mFromDate
            End Get
            Set(ByVal value As Date)
                Me.mFromDate = value
            End Set
        End Property

        Public Property ToDate() As Date
            Get
                Return Me.mToDate
            End Get
            Set(ByVal value As Date)
                Me.mToDate = value
            End Set
        End Property

        Public Property ShiftType() As String
            Get
                Return Me.mShiftType
            End Get
            Set(ByVal value As String)
                Me.mShiftType = value
            End Set
        End Property


        ''' <summary>
        ''' LastModifiedBy is stored as given; it is not filled in automatically when other
        ''' properties change.
        ''' </summary>
        Public Property LastModifiedBy() As String
            Get
                Return Me.mLastModifiedBy
            End Get
            Set(ByVal value As String)
                Me.mLastModifiedBy = value
            End Set
        End Property

    End Class
End Namespace
