Namespace Data.Master
    ''' <summary>
    ''' Gathers one employee with the category, shift, leave, special entry, holiday and extra-hour
    ''' records for a single AttDate. Every member object is created at construction. Reads return
    ''' an empty object rather than Nothing unless Nothing is assigned.
    ''' </summary>
    Public Class EmployeeAttDeatails

        ''' <summary>
        ''' Each details object builds its own Employee, so two instances share one only if a caller
        ''' assigns the same Employee to both. The new Employee's own fallbacks still apply, so
        ''' objEmployee.DOJ on a fresh instance reads 1900-01-01.
        ''' </summary>
        Private mobjEmployee As Employee = New Employee
        ''' <summary>
        ''' Starts at 0001-01-01, with no fallback here, unlike the date getters on Employee.
        ''' </summary>
        Private mAttDate As Date
        Private mobjEmployeeCategory As Category = New Category
        Private mobjEmployeeShift As Shift = New Shift
        Private mobjEmployeeLeaveEntry As LeaveEntry = New LeaveEntry
        Private mobjEmployeeSpecialEntry As SpecialEntry = New SpecialEntry
        Private mobjEmployeeHoliday As Holiday = New Holiday
        Private mobjEmployeeExtraHourshift As ExtraHourshift = New ExtraHourshift

        ''' <summary>
        ''' This returns the held reference, so changes made through it change this object's
        ''' employee. Assigning Nothing is accepted without a check.
        ''' </summary>
        Public Property objEmployee() As Employee
            Get
                Return mobjEmployee
            End Get
            Set(ByVal Value As Employee)
                mobjEmployee = Value
            End Set
        End Property
        ''' <summary>
        ''' The setter replaces the object created at construction. Any caller still holding the old
        ''' object no longer affects this one.
        ''' </summary>
        Public Property objEmployeeExtraHourshift() As ExtraHourshift
            Get
                Return Me.mobjEmployeeExtraHourshift
            End Get
            Set(ByVal Value As ExtraHourshift)
                mobjEmployeeExtraHourshift = Value
            End Set
        End Property
        ''' <summary>
        ''' Unset, this returns 0001-01-01, so callers that need a real day must assign it first.
        ''' Nothing here checks it against the member records.
        ''' </summary>
        Public Property AttDate() As Date
            Get
                Return mAttDate
            End Get
            Set(ByVal Value As Date)
                mAttDate = Value
            End Set
        End Property

        Public Property objEmployeeHoliday() As Holiday
            Get
                Return mobjEmployeeHoliday
            End Get
            Set(ByVal Value As Holiday)
                mobjEmployeeHoliday = Value
            End Set
        End Property


        Public Property objEmployeeCategory() As Category
            Get
                Return mobjEmployeeCategory
            End Get
            Set(ByVal Value As Category)
                mobjEmployeeCategory = Value
            End Set
        End Property
#Region "Employee Shift"

        ''' <summary>
        ''' Like the other object properties here, the setter stores whatever reference it gets,
        ''' including Nothing. It does not check that the object matches AttDate or objEmployee.
        ''' </summary>
        Public Property objEmployeeShift() As Shift
            Get
                Return mobjEmployeeShift
            End Get
            Set(ByVal Value As Shift)
                mobjEmployeeShift = Value
            End Set
        End Property
#End Region


#Region "Employee Leave Entry"
        Public Property objEmployeeLeaveEntry() As LeaveEntry
            Get
                Return mobjEmployeeLeaveEntry
            End Get
            Set(ByVal Value As LeaveEntry)
                mobjEmployeeLeaveEntry = Value
            End Set
        End Property
#End Region
#Region "Employee Special Entry"
        Public Property objEmployeeSpecialEntry() As SpecialEntry
            Get
                Return mobjEmployeeSpecialEntry
            End Get
            Set(ByVal Value As SpecialEntry)
                mobjEmployeeSpecialEntry = Value
            End Set
        End Property
#End Region


    End Class
End Namespace
