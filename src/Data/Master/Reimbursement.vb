' Carries one reimbursement record between the rest of the program and its data store as plain
' get/set properties, with no validation, defaults or derived values. The date and amount are held
' as text, so parsing, formatting and range checks fall to whichever code fills or reads the
' object.
Namespace Data.Master

    Public Class Reimbursement
        Private mReimbursementId As Integer
        Public Property ReimbursementId() As Integer
            Get
                Return mReimbursementId
            End Get
            Set(ByVal value As Integer)
                mReimbursementId = value
            End Set
        End Property

        Private mEmployeeId As Integer
        Public Property EmployeeId() As Integer
            Get
                Return mEmployeeId
            End Get
            Set(ByVal value As Integer)
                mEmployeeId = value
            End Set
        End Property
        ''' <summary>
        ''' Holds a name or label text kept alongside EmployeeId; nothing here checks that the two
        ''' refer to the same person.
        ''' </summary>
        Private mEmployee As String
        Public Property Employee() As String
            Get
                Return mEmployee
            End Get
            Set(ByVal value As String)
                mEmployee = value
            End Set
        End Property
        ''' <summary>
        ''' Starts as False on a new object, so a record counts as unapproved until a caller sets
        ''' it.
        ''' </summary>
        Private mIsApproved As Boolean
        Public Property IsApproved() As Boolean
            Get
                Return mIsApproved
            End Get
            Set(ByVal value As Boolean)
                mIsApproved = value
            End Set
        End Property
        Private mReimbursementDate As String
        Public Property ReimbursementDate() As String
            Get
                Return mReimbursementDate
            End Get
            Set(ByVal value As String)
                mReimbursementDate = value
            End Set
        End Property
        ''' <summary>
        ''' Kept as a string, so a value such as "abc" is accepted as-is, and an amount that was
        ''' never set reads back as Nothing rather than zero.
        ''' </summary>
        Private mReimbursementAmount As String
        Public Property ReimbursementAmount() As String
            Get
                Return mReimbursementAmount
            End Get
            Set(ByVal value As String)
                mReimbursementAmount = value
            End Set
        End Property
        Private mReimbursementReason As String
        Public Property ReimbursementReason() As String
            Get
                Return mReimbursementReason
            End Get
            Set(ByVal value As String)
                mReimbursementReason = value
            End Set
        End Property
        Private mRemarks As String
        Public Property Remarks() As String
            Get
                Return mRemarks
            End Get
            Set(ByVal value As String)
                mRemarks = value
            End Set
        End Property

    End Class

End Namespace
