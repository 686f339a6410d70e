' Holds a shift-rotation entry whose public properties are typed as String while the backing
' fields are Date and Integer, so every get and set goes through VB's implicit conversion.
Namespace Data.Master
Public Class ShiftRotationMasterShift
    Private mBeginDate As Date
    Private mEndDate As Date
    Private mShiftId As Integer
    Private mArrShiftid As ArrayList

    Public Property ArrShiftid() As ArrayList
        Get
            Return mArrShiftid
        End Get
        Set(ByVal value As ArrayList)
            mArrShiftid = value
        End Set
    End Property
    Public Property BeginDate() As String
        Get
            Return mBeginDate
        End Get
        Set(ByVal value As String)
            ' A string that cannot be read as a date makes this assignment throw an
            ' InvalidCastException; the getter returns the date formatted for the current culture.
            mBeginDate = value
        End Set
    End Property
    Public Property EndDate() As String
        Get
            Return mEndDate
        End Get
        Set(ByVal value As String)
            mEndDate = value
        End Set
    End Property

    Public Property ShiftId() As String
        Get
            Return mShiftId
        End Get
        Set(ByVal value As String)
            mShiftId = value
        End Set
    End Property
End Class
End Namespace
