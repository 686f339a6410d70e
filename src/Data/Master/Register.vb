Namespace Data.Master

''' <summary>
''' One employee's row in a monthly register, where d1 to d31 hold day 1 to day 31. The text fields
''' have no initialiser, so each day reads Nothing until set. Days past the end of the month, such
''' as d29 to d31 in a 28-day month, stay Nothing unless a caller fills them. Unlike the attendance
''' export classes, this class is not marked Serializable.
''' </summary>
Public Class Register

    ''' <summary>
    ''' EmployeeId is an Integer and so starts at 0, while every String field below starts as
    ''' Nothing. A caller cannot tell an unset Id from an Id of 0.
    ''' </summary>
    Private mEmployeeId As Integer
    Private mEmployeeName As String
    Private mEmployeeCode As String

    ''' <summary>
    ''' Field mdN backs property dN and is written by SetValue with Index N-1. For example, md10 is
    ''' reached through d10 or through SetValue("9", value).
    ''' </summary>
    Private md1 As String
    Private md2 As String
    Private md3 As String
    Private md4 As String
    Private md5 As String
    Private md6 As String
    Private md7 As String
    Private md8 As String
    Private md9 As String
    Private md10 As String
    Private md11 As String
    Private md12 As String
    Private md13 As String
    Private md14 As String
    Private md15 As String
    Private md16 As String
    Private md17 As String
    Private md18 As String
    Private md19 As String
    Private md20 As String
    Private md21 As String
    Private md22 As String
    Private md23 As String
    Private md24 As String
    Private md25 As String
    Private md26 As String
    Private md27 As String
    Private md28 As String
    Private md29 As String
    Private md30 As String
    Private md31 As String


    ''' <summary>
    ''' EmployeeId is stored as given, and zero or negative values are accepted.
    ''' </summary>
    Public Property EmployeeId() As Integer
        Get
            Return mEmployeeId
        End Get
        Set(ByVal value As Integer)
            mEmployeeId = value
        End Set
    End Property

    Public Property EmployeeCode() As String
        Get
            Return mEmployeeName
        End Get
        Set(ByVal value As String)
            mEmployeeName = value
        End Set
    End Property

    Public Property EmployeeName() As String
        Get
            Return mEmployeeCode
        End Get
        Set(ByVal value As String)
            mEmployeeCode = value
        End Set
    End Property

    ''' <summary>
    ''' Each d property reads and writes its own field directly. SetValue is the indexed way to
    ''' write these fields, and the class offers no indexed read to match it.
    ''' </summary>
    Public Property d1() As String
        Get
            Return md1
        End Get
        Set(ByVal value As String)
            ' Writing through d1 and writing through SetValue with Index 0 change the same field,
            ' so whichever runs last decides the value.
            md1 = value
        End Set
    End Property

    Public Property d2() As String
        Get
            Return md2
        End Get
        Set(ByVal value As String)
            md2 = value
        End Set
    End Property

    Public Property d3() As String
        Get
            Return md3
        End Get
        Set(ByVal value As String)
            md3 = value
        End Set
    End Property

    Public Property d4() As String
        Get
            Return md4
        End Get
        Set(ByVal value As String)
            md4 = value
        End Set
    End Property

    Public Property d5() As String
        Get
            Return md5
        End Get
        Set(ByVal value As String)
            md5 = value
        End Set
    End Property

    Public Property d6() As String
        Get
            Return md6
        End Get
        Set(ByVal value As String)
            md6 = value
        End Set
    End Property

    Public Property d7() As String
        Get
            Return md7
        End Get
        Set(ByVal value As String)
            md7 = value
        End Set
    End Property

    Public Property d8() As String
        Get
            Return md8
        End Get
        Set(ByVal value As String)
            md8 = value
        End Set
    End Property

    Public Property d9() As String
        Get
            Return md9
        End Get
        Set(ByVal value As String)
            md9 = value
        End Set
    End Property

    Public Property d10() As String
        Get
            Return md10
        End Get
        Set(ByVal value As String)
            md10 = value
        End Set
    End Property

    Public Property d11() As String
        Get
            Return md11
        End Get
        Set(ByVal value As String)
            md11 = value
        End Set
    End Property

    Public Property d12() As String
        Get
            Return md12
        End Get
        Set(ByVal value As String)
            md12 = value
        End Set
    End Property

    Public Property d13() As String
        Get
            Return md13
        End Get
        Set(ByVal value As String)
            md13 = value
        End Set
    End Property

    Public Property d14() As String
        Get
            Return md14
        End Get
        Set(ByVal value As String)
            md14 = value
        End Set
    End Property

    Public Property d15() As String
        Get
            Return md15
        End Get
        Set(ByVal value As String)
            md15 = value
        End Set
    End Property

    Public Property d16() As String
        Get
            Return md16
        End Get
        Set(ByVal value As String)
            md16 = value
        End Set
    End Property

    Public Property d17() As String
        Get
            Return md17
        End Get
        Set(ByVal value As String)
            md17 = value
        End Set
    End Property

    Public Property d18() As String
        Get
            Return md18
        End Get
        Set(ByVal value As String)
            md18 = value
        End Set
    End Property

    Public Property d19() As String
        Get
            Return md19
        End Get
        Set(ByVal value As String)
            md19 = value
        End Set
    End Property

    Public Property d20() As String
        Get
            Return md20
        End Get
        Set(ByVal value As String)
            md20 = value
        End Set
    End Property

    Public Property d21() As String
        Get
            Return md21
        End Get
        Set(ByVal value As String)
            md21 = value
        End Set
    End Property

    Public Property d22() As String
        Get
            Return md22
        End Get
        Set(ByVal value As String)
            md22 = value
        End Set
    End Property

    Public Property d23() As String
        Get
            Return md23
        End Get
        Set(ByVal value As String)
            md23 = value
        End Set
    End Property

    Public Property d24() As String
        Get
            Return md24
        End Get
        Set(ByVal value As String)
            md24 = value
        End Set
    End Property

    Public Property d25() As String
        Get
            Return md25
        End Get
        Set(ByVal value As String)
            md25 = value
        End Set
    End Property

    Public Property d26() As String
        Get
            Return md26
        End Get
        Set(ByVal value As String)
            md26 = value
        End Set
    End Property

    Public Property d27() As String
        Get
            Return md27
        End Get
        Set(ByVal value As String)
            md27 = value
        End Set
    End Property

    Public Property d28() As String
        Get
            Return md28
        End Get
        Set(ByVal value As String)
            md28 = value
        End Set
    End Property

    ''' <summary>
    ''' The class holds no month or year, so it cannot tell which of d29, d30 and d31 are real days.
    ''' In a leap-year February, d29 is a real day while d30 and d31 are not, and deciding that is
    ''' left to the caller.
    ''' </summary>
    Public Property d29() As String
        Get
            Return md29
        End Get
        Set(ByVal value As String)
            md29 = value
        End Set
    End Property

    Public Property d30() As String
        Get
            Return md30
        End Get
        Set(ByVal value As String)
            md30 = value
        End Set
    End Property

    ''' <summary>
    ''' d31 is the last day slot. It is reached through SetValue with Index 30, the highest index
    ''' that writes anything.
    ''' </summary>
    Public Property d31() As String
        Get
            Return md31
        End Get
        Set(ByVal value As String)
            md31 = value
        End Set
    End Property

    ''' <summary>
    ''' Index is zero-based, so 0 writes d1 and 30 writes d31; for example, the 15th of the month is
    ''' written with Index 14. Index is declared as String but every case is a number, so each
    ''' comparison converts the text to a number at run time. As a result, "4" and "04" both write
    ''' d5.
    ''' </summary>
    Sub SetValue(ByVal Index As String, ByVal value As String)
        ' Any value that matches no case, such as 31 or -1, falls through without error and leaves
        ' every day unchanged.
        Select Case Index
            ' The conversion happens when Index is first compared here. Text that is not a number,
            ' such as "x", throws InvalidCastException at this point, and no day is written. A
            ' fraction such as "4.5" converts but equals no case, so it also writes nothing.
            Case 0
                ' The value is stored exactly as given, Nothing included, just as the d1 setter
                ' does.
                md1 = value
            Case 1
                md2 = value
            Case 2
                md3 = value
            Case 3
                md4 = value
            Case 4
                md5 = value
            Case 5
                md6 = value
            Case 6
                md7 = value
            Case 7
                md8 = value
            Case 8
                md9 = value
            Case 9
                md10 = value
            Case 10
                md11 = value
            Case 11
                md12 = value
            Case 12
                md13 = value
            Case 13
                md14 = value
            Case 14
                md15 = value
            Case 15
                md16 = value
            Case 16
                md17 = value
            Case 17
                md18 = value
            Case 18
                md19 = value
            Case 19
                md20 = value
            Case 20
                md21 = value
            Case 21
                md22 = value
            Case 22
                md23 = value
            Case 23
                md24 = value
            Case 24
                md25 = value
            Case 25
                md26 = value
            Case 26
                md27 = value
            Case 27
                md28 = value
            Case 28
                md29 = value
            Case 29
                md30 = value
            ' Cases are tried in order, so reaching this one takes 31 comparisons, each converting
            ' Index again. Filling all 31 days through SetValue therefore performs 1 + 2 + ... +
            ' 31 = 496 conversions.
            Case 30
                ' Writing the same day twice keeps only the later value. SetValue returns nothing,
                ' so a caller cannot learn whether Index matched a case.
                md31 = value
        End Select
    End Sub

End Class
End Namespace
