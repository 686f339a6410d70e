' Carries one user account's login name, passwords, admin and visibility flags, role, company and
' permission data, status and option flags. Every property stores and returns its value as given,
' except three Integer properties backed by String fields that convert on each read and write. The
' permission lists start as empty ArrayLists, but the company list starts as Nothing. Callers can
' add to PermissionList straight away but must assign CompanyList first.
Namespace Data.Admin
    Public Class User


#Region " Private Members "
        Private mUserId As Integer
        Private mLogin As String
        Private mIsAdmin As Boolean
        Private mAccessInvisible As Boolean
        Private mPassword As String
        ''' <summary>
        ''' APassword is a public field with no property and is kept separately from the Password
        ''' and NewPassword values.
        ''' </summary>
        Public APassword As String

        Private mRoleName As String
        Private mCompanyList As ArrayList
        ''' <summary>
        ''' CompanyIdList and PermissionIdList are single strings held apart from the ArrayLists,
        ''' and nothing here keeps the two forms in sync.
        ''' </summary>
        Private mCompanyIdList As String
        Private mPermissionIdList As String
        Private mPermissionList As ArrayList = New ArrayList
        Private mPermissionNameList As ArrayList = New ArrayList
        ''' <summary>
        ''' RecordStatus defaults to 0 when not assigned.
        ''' </summary>
        Private mRecordStatus As Integer
        Private mEmail As String
        ''' <summary>
        ''' ISWebAPI, TwoFactor and MigrateToOtherCryptography hold integers as strings.
        ''' </summary>
        Private mISWebAPI As String
        Private mTwoFactor As String

        Private mMigrateToOtherCryptography As String
        Private mNewPassword As String
#End Region
        Public Property UserId() As Integer
            Get
                Return mUserId
            End Get
            Set(ByVal Value As Integer)
                mUserId = Value
            End Set
        End Property

        Public Property IsAdmin() As Boolean
            Get
                Return mIsAdmin
            End Get
            Set(ByVal Value As Boolean)
                mIsAdmin = Value
            End Set
        End Property

        Public Property AccessInvisible() As Boolean
            Get
                Return mAccessInvisible
            End Get
            Set(ByVal value As Boolean)
                mAccessInvisible = value
            End Set
        End Property

        Public Property ISWebAPI() As Integer
            Get
                ' CInt of a never-set field (Nothing) gives 0, and a value set through the setter
                ' round-trips: 1 is stored as "1" and read back as 1.
                Return CInt(mISWebAPI)
            End Get
            Set(ByVal Value As Integer)
                ' Assigning an Integer to a String field relies on implicit conversion, which
                ' compiles only with Option Strict off.
                mISWebAPI = Value
            End Set
        End Property

        Public Property TwoFactor() As Integer
            Get
                ' Same string-backed conversion as ISWebAPI, so an unset value reads as 0.
                Return CInt(mTwoFactor)
            End Get
            Set(ByVal Value As Integer)
                mTwoFactor = Value
            End Set
        End Property

        Public Property Login() As String
            Get
                Return mLogin
            End Get
            Set(ByVal Value As String)
                mLogin = Value
            End Set
        End Property

        Public Property Password() As String
            Get
                Return mPassword
            End Get
            Set(ByVal Value As String)
                mPassword = Value
            End Set
        End Property

        Public Property NewPassword() As String
            Get
                Return mNewPassword
            End Get
            Set(ByVal Value As String)
                mNewPassword = Value
            End Set
        End Property

        Public Property RoleName() As String
            Get
                Return mRoleName
            End Get
            Set(ByVal Value As String)
                mRoleName = Value
            End Set
        End Property

        ''' <summary>
        ''' The setter stores the caller's list reference, so later changes to that list are seen
        ''' through this property.
        ''' </summary>
        Public Property CompanyList() As ArrayList
            Get
                Return mCompanyList
            End Get
            Set(ByVal Value As ArrayList)
                mCompanyList = Value
            End Set
        End Property

        Public Property CompanyIdList() As String
            Get
                Return mCompanyIdList
            End Get
            Set(ByVal Value As String)
                mCompanyIdList = Value
            End Set
        End Property

        Public Property PermissionIdList() As String
            Get
                Return mPermissionIdList
            End Get
            Set(ByVal Value As String)
                mPermissionIdList = Value
            End Set
        End Property

        Public Property PermissionList() As ArrayList
            Get
                Return mPermissionList
            End Get
            Set(ByVal Value As ArrayList)
                mPermissionList = Value
            End Set
        End Property

        Public Property PermissionNameList() As ArrayList
            Get
                Return mPermissionNameList
            End Get
            Set(ByVal Value As ArrayList)
                mPermissionNameList = Value
            End Set
        End Property

        Public Property RecordStatus() As Integer
            Get
                Return mRecordStatus
            End Get
            Set(ByVal Value As Integer)
                mRecordStatus = Value
            End Set
        End Property

        ''' <summary>
        ''' C1Email reads and writes the mEmail field, and there is no separately named Email
        ''' property.
        ''' </summary>
        Public Property C1Email() As String
            Get
                Return mEmail
            End Get
            Set(ByVal Value As String)
                mEmail = Value
            End Set
        End Property

        Public Property MigrateToOtherCryptography() As Integer
            Get
                ' Same string-backed conversion as ISWebAPI, so an unset value reads as 0.
                Return CInt(mMigrateToOtherCryptography)
            End Get
            Set(ByVal value As Integer)
                mMigrateToOtherCryptography = value
            End Set
        End Property
    End Class
End Namespace
