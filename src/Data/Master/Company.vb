' Holds one company record: its names, contact text, a visibility flag and an optional picture as
' raw bytes. Each value sits behind a get/set property over a private field and is stored and
' returned exactly as given.
Imports Microsoft.VisualBasic

Namespace Data.Master

    Public Class Company
        Private mCompanyId As Integer
        Private mCompanyFName As String = ""
        Private mCompanySName As String = ""
        Private mAddress As String = ""
        Private mCompanyeMail As String = ""
        Private mCompanyWebsite As String = ""
        ''' <summary>
        ''' Boolean defaults to False, so a new company is not visible until IsVisible is set.
        ''' </summary>
        Private mIsVisible As Boolean
        Private mRecordStatus As Integer
        ''' <summary>
        ''' Starts as Nothing, so a record without a picture returns Nothing from pic, not an empty
        ''' array.
        ''' </summary>
        Private mpic() As Byte = Nothing


        Public Property CompanyId() As Integer
            Get
                Return mCompanyId
            End Get
            Set(ByVal value As Integer)
                mCompanyId = value
            End Set
        End Property
        Public Property CompanyFName() As String
            Get
                Return mCompanyFName
            End Get
            Set(ByVal value As String)
                mCompanyFName = value
            End Set
        End Property
        Public Property CompanySName() As String
            Get
                Return mCompanySName
            End Get
            Set(ByVal value As String)
                mCompanySName = value
            End Set
        End Property

        Public Property CompanyeMail() As String
            Get
                Return mCompanyeMail
            End Get
            Set(ByVal value As String)
                mCompanyeMail = value
            End Set
        End Property
        Public Property CompanyWebsite() As String
            Get
                Return mCompanyWebsite
            End Get
            Set(ByVal value As String)
                mCompanyWebsite = value
            End Set
        End Property
        Public Property Address() As String
            Get
                Return mAddress
            End Get
            Set(ByVal value As String)
                mAddress = value
            End Set
        End Property
        Public Property IsVisible() As Boolean
            Get
                Return mIsVisible
            End Get
            Set(ByVal value As Boolean)
                mIsVisible = value
            End Set
        End Property
        Public Property RecordStatus() As Integer
            Get
                Return mRecordStatus
            End Get
            Set(ByVal value As Integer)
                mRecordStatus = value
            End Set
        End Property
        ''' <summary>
        ''' Returns and stores the array reference itself, not a copy. Changing the bytes of the
        ''' returned array therefore changes the picture held by this object, and the same is true
        ''' for an array passed to the setter.
        ''' </summary>
        Public Property pic() As Byte()
            Get
                Return mpic
            End Get
            Set(ByVal value As Byte())
                mpic = value
            End Set
        End Property
    End Class

End Namespace
