Namespace Data.Master
''' <summary>
''' Department record. Name and description fields start as "", so an unset value reads as empty
''' rather than Nothing. RecordStatus starts at 0.
''' </summary>
Public Class Department
    ''' <summary>
    ''' DepartmentId defaults to 0 and is not checked for sign or uniqueness.
    ''' </summary>
    Private mDepartmentId As Integer
    Private mDepartmentFullName As String = ""
    Private mDepartmentShortName As String = ""
    Private mDescription As String = ""

    Private mRecordStatus As Integer

    Public Property DepartmentId() As Integer
        Get
            Return mDepartmentId
        End Get
        Set(ByVal value As Integer)
            mDepartmentId = value
        End Set
    End Property
    Public Property DepartmentFullName() As String
        Get
            Return mDepartmentFullName
        End Get
        Set(ByVal value As String)
            ' The setter stores the value as given, so assigning Nothing replaces the "" default
            ' and later reads return Nothing, not empty.
            mDepartmentFullName = value
        End Set
    End Property

    Public Property DepartmentShortName() As String
        Get
            Return mDepartmentShortName
        End Get
        Set(ByVal value As String)
            ' No length, trim or non-empty rule applies, so the short name may even be longer than
            ' the full name.
            mDepartmentShortName = value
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

    Public Property RecordStatus() As Integer
        Get
            Return mRecordStatus
        End Get
        Set(ByVal value As Integer)
            ' Any integer is accepted, and the class gives no meaning to particular values.
            mRecordStatus = value
        End Set
    End Property
End Class
End Namespace
