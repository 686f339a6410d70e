' Carries one canteen item's details as get/set properties over private fields. Its strings are
' initialised to "", so unset text reads back as empty rather than Nothing. No value is validated
' or converted on the way in or out.
Imports Microsoft.VisualBasic

Namespace Data.Master
    Public Class CanteenItem
        Private mCanteenItemId As Integer
        Private mCanteenItemName As String = ""
        Private mCanteenItemSName As String = ""
        Private mCanteenItemCode As String = ""
        ''' <summary>
        ''' Has no property of its own, so it keeps its initial "" for the object's lifetime unless
        ''' code inside the class sets it.
        ''' </summary>
        Private mAllowedDays As String = ""
        ''' <summary>
        ''' Both contribution values are held as text. Converting them to numbers, and handling
        ''' blank input, falls to the caller.
        ''' </summary>
        Private mEmployeeContribution As String = ""
        Private mEmployerContribution As String = ""

        ''' <summary>
        ''' The id is an Integer that reads as 0 until assigned.
        ''' </summary>
        Public Property CanteenItemId() As Integer
            Get
                Return mCanteenItemId
            End Get
            Set(ByVal value As Integer)
                mCanteenItemId = value
            End Set
        End Property
        Public Property CanteenItemName() As String
            Get
                Return mCanteenItemName
            End Get
            Set(ByVal value As String)
                mCanteenItemName = value
            End Set
        End Property
        Public Property CanteenItemCode() As String
            Get
                Return mCanteenItemCode
            End Get
            Set(ByVal value As String)
                mCanteenItemCode = value
            End Set
        End Property
        Public Property CanteenItemSName() As String
            Get
                Return mCanteenItemSName
            End Get
            Set(ByVal value As String)
                mCanteenItemSName = value
            End Set
        End Property
        Public Property EmployeeContribution() As String
            Get
                Return mEmployeeContribution
            End Get
            Set(ByVal value As String)
                mEmployeeContribution = value
            End Set
        End Property
        Public Property EmployerContribution() As String
            Get
                Return mEmployerContribution
            End Get
            Set(ByVal value As String)
                mEmployerContribution = value
            End Set
        End Property
    End Class

End Namespace
