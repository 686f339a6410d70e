' Records one assignment that links a company, a department and a shift over a date range, with
' the shift type as text and a modification date. Each property simply reads or writes its private
' field.
Imports Microsoft.VisualBasic

Namespace Data.Master
    Public Class CompanyDepartmentShift

        ''' <summary>
        ''' Ids are Integers defaulting to 0, so an unassigned link reads back as 0 rather than
        ''' raising an error.
        ''' </summary>
        Private mCompanyDepartmentShiftId As Integer
        Private mDepartmentId As Integer
        Private mCompanyId As Integer
        Private mShiftId As Integer
        Private mShiftType As String = ""
        ''' <summary>
        ''' Unset Date fields hold Date.MinValue (1 January of year 1), which callers may need to
        ''' treat as missing.
        ''' </summary>
        Private mFromDate As Date
        Private mToDate As Date
        Private mModifiedDate As Date


        Public Property CompanyDepartmentShiftId() As Integer
            Get
                Return mCompanyDepartmentShiftId
            End Get
            Set(ByVal value As Integer)
                mCompanyDepartmentShiftId = value
            End Set
        End Property
        Public Property CompanyId() As Integer
            Get
                Return mCompanyId
            End Get
            Set(ByVal value As Integer)
                mCompanyId = value
            End Set
        End Property
        Public Property DepartmentId() As Integer
            Get
                Return mDepartmentId
            End Get
            Set(ByVal value As Integer)
                mDepartmentId = value
            End Set
        End Property
        Public Property ShiftType() As String
            Get
                Return mShiftType
            End Get
            Set(ByVal value As String)
                mShiftType = value
            End Set
        End Property
        Public Property ShiftId() As Integer
            Get
                Return mShiftId
            End Get
            Set(ByVal value As Integer)
                mShiftId = value
            End Set
        End Property
        ''' <summary>
        ''' The value is kept as given. Nothing here requires it to fall on or before ToDate, so
        ''' that ordering is the caller's rule to keep.
        ''' </summary>
        Public Property FromDate() As Date
            Get
                Return mFromDate
            End Get
            Set(ByVal value As Date)
                mFromDate = value
            End Set
        End Property
        Public Property ToDate() As Date
            Get
                Return mToDate
            End Get
            Set(ByVal value As Date)
                mToDate = value
            End Set
        End Property
        Public Property ModifiedDate() As Date
            Get
                Return mModifiedDate
            End Get
            Set(ByVal value As Date)
                mModifiedDate = value
            End Set
        End Property

    End Class
End Namespace
