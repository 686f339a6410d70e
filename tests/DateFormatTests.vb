Imports eTimeTrackLiteLibrary.Utilities

' Date and text utilities.
Public Class DateFormatTests
    <Fact>
    Public Sub FormatsDatesMonthsAndMinutes()
        Dim objFormat As New DateFormat
        ' True appends the time after a T. The default Date value with False formats as the base
        ' date shown.
        Assert.Equal("2026-03-07T09:05:04", objFormat.ConverDateToString(New Date(2026, 3, 7, 9, 5, 4), True))
        Assert.Equal("1900-01-01", objFormat.ConverDateToString(Nothing, False))
        Assert.Equal(11, objFormat.GetMonthIndex("Nov"))
        ' Only three-letter month names are recognised, and a full name gives 0.
        Assert.Equal(0, objFormat.GetMonthIndex("November"))
        Assert.Equal("Feb", objFormat.GetMonthName(2))
        Assert.Equal("", objFormat.GetMonthName(13))
        ' Hours are unpadded from one hour up and written as 00 below an hour.
        Assert.Equal("2:05", objFormat.ConvertMinuteToProperFormat(125))
        Assert.Equal("00:07", objFormat.ConvertMinuteToProperFormat(7))
        Dim objCombo As New System.Windows.Forms.ComboBox
        objFormat.LoadMonths(objCombo)
        Assert.Equal(12, objCombo.Items.Count)
        Assert.Equal("Dec", objCombo.Items(11))
        ' LoadMonths selects the current month by zero-based index.
        Assert.Equal(Now.Month - 1, objCombo.SelectedIndex)
    End Sub
End Class
