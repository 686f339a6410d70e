' Holds one vehicle's details: an integer id and text for number, brand, model, edition, owner
' name, owner phone and type. Each property reads or writes its own field with no validation or
' formatting, so a phone number or registration is kept exactly as given. The string fields start
' empty and VehicleId starts at 0, which is what a freshly constructed object reports.
Namespace Data.Master
Public Class Vehicle

#Region " Private Member Variables "
    Private mVehicleId As Integer
    Private mVehicleNumber As String = ""
    Private mVehicleBrand As String = ""
    Private mVehicleModel As String = ""
    Private mVisitorPhoneNo As String = ""
    Private mVehicleEdition As String = ""
    Private mVehicleOwnerName As String = ""
    Private mVehicleOwnerPhoneNumber As String = ""
    ''' <summary>
    ''' VehicleType is free text; the class does not restrict it to a fixed set of values.
    ''' </summary>
    Private mVehicleType As String = ""
#End Region

#Region " Constructors "
    Public Sub New()
    End Sub
#End Region

#Region " Public Properties "
    Public Property VehicleId() As Integer
        Get
            Return Me.mVehicleId
        End Get
        Set(ByVal Value As Integer)
            Me.mVehicleId = Value
        End Set
    End Property
    ''' <summary>
    ''' VehicleNumber is not normalised, so differences in case or spacing survive as stored.
    ''' </summary>
    Public Property VehicleNumber() As String
        Get
            Return Me.mVehicleNumber
        End Get
        Set(ByVal Value As String)
            Me.mVehicleNumber = Value
        End Set
    End Property
    Public Property VehicleBrand() As String
        Get
            Return Me.mVehicleBrand
        End Get
        Set(ByVal Value As String)
            Me.mVehicleBrand = Value
        End Set
    End Property
    Public Property VehicleModel() As String
        Get
            Return Me.mVehicleModel
        End Get
        Set(ByVal Value As String)
            Me.mVehicleModel = Value
        End Set
    End Property
    Public Property VehicleEdition() As String
        Get
            Return Me.mVehicleEdition
        End Get
        Set(ByVal Value As String)
            Me.mVehicleEdition = Value
        End Set
    End Property
    Public Property VehicleOwnerName() As String
        Get
            Return Me.mVehicleOwnerName
        End Get
        Set(ByVal Value As String)
            Me.mVehicleOwnerName = Value
        End Set
    End Property
    ''' <summary>
    ''' The owner phone number is plain text with no format check, so separators and prefixes are
    ''' kept as entered.
    ''' </summary>
    Public Property VehicleOwnerPhoneNumber() As String
        Get
            Return Me.mVehicleOwnerPhoneNumber
        End Get
        Set(ByVal Value As String)
            Me.mVehicleOwnerPhoneNumber = Value
        End Set
    End Property
    Public Property VehicleType() As String
        Get
            Return Me.mVehicleType
        End Get
        Set(ByVal Value As String)
            Me.mVehicleType = Value
        End Set
    End Property
#End Region

End Class
End Namespace
