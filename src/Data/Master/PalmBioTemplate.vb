' Stores a template string with its index, validity value, version and type as plain fields, each
' property returning exactly what was last assigned, with no checks or conversion.
Namespace Data.Master
Public Class PalmBioTemplate
    ''' <summary>
    ''' The string fields stay Nothing until assigned, so code reading them before a set must handle
    ''' null.
    ''' </summary>
    Private mPalmTemplate As String
    Private mPalmIndex As Integer
    ''' <summary>
    ''' Valid keeps any Integer as given, with no range check; unset, it and PalmIndex read 0.
    ''' </summary>
    Private mValid As Integer
    Private mVersion As String
    Private mBiotype As String

    Property PalmTemplate() As String
        Get
            Return mPalmTemplate
        End Get
        Set(ByVal value As String)
            mPalmTemplate = value
        End Set
    End Property

    Property Biotype() As String
        Get
            Return mBiotype
        End Get
        Set(ByVal value As String)
            mBiotype = value
        End Set
    End Property

    Property PalmIndex() As Integer
        Get
            Return mPalmIndex
        End Get
        Set(ByVal value As Integer)
            mPalmIndex = value
        End Set
    End Property

    Property Valid() As Integer
        Get
            Return mValid
        End Get
        Set(ByVal value As Integer)
            mValid = value
        End Set
    End Property

    Property Version() As String
        Get
            Return mVersion
        End Get
        Set(ByVal value As String)
            mVersion = value
        End Set
    End Property

End Class
End Namespace
