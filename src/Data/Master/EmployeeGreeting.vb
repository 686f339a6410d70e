' Links a device greeting id to a list of employees under its own employee-greeting id; the class
' only stores these values.
Namespace Data.Master
    Public Class EmployeeGreeting

        Private mEmployeeGreetingId As Integer
        Private mEmployeeList As ArrayList
        Private mDeviceGreetingId As Integer


        Public Property EmployeeGreetingId() As Integer
            Get
                Return Me.mEmployeeGreetingId
            End Get
            Set(ByVal value As Integer)
                Me.mEmployeeGreetingId = value
            End Set
        End Property

        Public Property DeviceGreetingId() As Integer
            Get
                Return Me.mDeviceGreetingId
            End Get
            Set(ByVal value As Integer)
                Me.mDeviceGreetingId = value
            End Set
        End Property

        ''' <summary>
        ''' The list starts as Nothing. The setter keeps the caller's ArrayList reference, so later
        ''' changes made through either reference are seen by both.
        ''' </summary>
        Public Property EmployeeList() As ArrayList
            Get
                Return Me.mEmployeeList
            End Get
            Set(ByVal value As ArrayList)
                Me.mEmployeeList = value
            End Set
        End Property

    End Class

End Namespace
