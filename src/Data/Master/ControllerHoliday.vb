' Holds one holiday entry for a controller: id, name, type id and type text, the date as text, and
' an annual-cycle flag. Each value passes straight through its property.
Imports Microsoft.VisualBasic

Namespace Data.Master
Public Class ControllerHoliday
#Region "Variables"

    Private m_HolidayId As Integer
    Private m_HolidayName As String
    Private m_HolidayTypeId As Integer
    ''' <summary>
    ''' The type id and type text are independent fields; setting one does not update the other.
    ''' </summary>
    Private m_HolidayType As String
    ''' <summary>
    ''' The date is kept as text with no parsing or format check.
    ''' </summary>
    Private m_HolidayDate As String
    ''' <summary>
    ''' Defaults to False when never set.
    ''' </summary>
    Private m_IsAnnualCycle As Boolean


#End Region

#Region "Golbal Properties"

    Public Property HolidayId() As Integer
        Get
            Return m_HolidayId
        End Get
        Set(ByVal value As Integer)
            m_HolidayId = value
        End Set
    End Property

    Public Property HolidayTypeId() As Integer
        Get
            Return m_HolidayTypeId
        End Get
        Set(ByVal value As Integer)
            m_HolidayTypeId = value
        End Set
    End Property

    Public Property HolidayName() As String
        Get
            Return m_HolidayName
        End Get
        Set(ByVal value As String)
            m_HolidayName = value
        End Set
    End Property

    Public Property HolidayType() As String
        Get
            Return m_HolidayType
        End Get
        Set(ByVal value As String)
            m_HolidayType = value
        End Set
    End Property

    Public Property HolidayDate() As String
        Get
            Return m_HolidayDate
        End Get
        Set(ByVal value As String)
            m_HolidayDate = value
        End Set
    End Property

    Public Property IsAnnualCycle() As Boolean
        Get
            Return m_IsAnnualCycle
        End Get
        Set(ByVal value As Boolean)
            m_IsAnnualCycle = value
        End Set
    End Property
#End Region

End Class
End Namespace
