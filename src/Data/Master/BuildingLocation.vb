' Holds one building or location record in memory as a set of independent read/write properties.
' Each property is backed by a private field: the getter returns the field unchanged and the
' setter overwrites it. No property validates or converts its value, so the code that fills and
' reads the object decides what values mean and what range they may take.
Imports Microsoft.VisualBasic

Namespace Data.Master

    Public Class BuildingLocation
        Private mBuildingLocationId As Integer
        ''' <summary>
        ''' String fields start as "" rather than Nothing, so a new object returns empty text, not a
        ''' null reference, until a value is assigned.
        ''' </summary>
        Private mBuildingLocationName As String = ""
        ''' <summary>
        ''' Integer fields default to 0 when never set. The parent id and parent name are stored
        ''' separately, so setting one never updates the other.
        ''' </summary>
        Private mParentBuildingLocationId As Integer
        Private mParentBuildingLocationName As String = ""
        Private mDescription As String = ""
        Private mBuildingLocationType As String = ""
        ''' <summary>
        ''' Plain Integer with no range check; any value assigned is kept as is.
        ''' </summary>
        Private mRecordStatus As Integer

        Public Property BuildingLocationId() As Integer
            Get
                Return mBuildingLocationId
            End Get
            Set(ByVal value As Integer)
                mBuildingLocationId = value
            End Set
        End Property

        Public Property ParentBuildingLocationId() As Integer
            Get
                Return mParentBuildingLocationId
            End Get
            Set(ByVal value As Integer)
                mParentBuildingLocationId = value
            End Set
        End Property
        Public Property ParentBuildingLocationName() As String
            Get
                Return mParentBuildingLocationName
            End Get
            Set(ByVal value As String)
                mParentBuildingLocationName = value
            End Set
        End Property
        Public Property BuildingLocationName() As String
            Get
                Return mBuildingLocationName
            End Get
            Set(ByVal value As String)
                mBuildingLocationName = value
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
        Public Property BuildingLocationType() As String
            Get
                Return mBuildingLocationType
            End Get
            Set(ByVal value As String)
                mBuildingLocationType = value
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
    End Class

End Namespace
