' Formats dates and minute counts as text, and maps between month numbers and three-letter English
' month abbreviations. ConverDateToString builds a zero-padded year-month-day string by appending
' each part in turn, optionally followed by a T and the time. LoadMonths fills a combo box with
' the same twelve abbreviations that GetMonthIndex and GetMonthName translate. The methods share
' no state and each works only on its arguments.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web.Mail
Imports System.IO.StringWriter
Imports System.IO.File
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Math
Imports System.Web.Script.Serialization
Imports System.Security.Cryptography
Imports System.Windows.Forms

Namespace Utilities
Public Class DateFormat

    ''' <summary>
    ''' The string is built part by part. A month of 3 becomes "03", and hour 9, minute 7 and second
    ''' 3 give "T09:07:03". No time zone or fraction of a second is written.
    ''' </summary>
    Public Function ConverDateToString(ByVal varDate As Date, ByVal IncludeTime As Boolean) As String
        Dim varStrDate As String = ""

        ' Year 1 is the year of an unset Date, which is written as 1900. Month and day still come
        ' from the value, so the default Date gives "1900-01-01".
        If varDate.Year = 1 Then
            varStrDate = "1900"
        Else
            varStrDate = CStr(varDate.Year)
        End If
        ' Single-digit parts get a leading zero. The year is not padded, so a year below 1000 has
        ' fewer than four digits.
        If CStr(varDate.Month).Length = 1 Then
            varStrDate = varStrDate & "-" & "0" & CStr(varDate.Month)
        Else
            varStrDate = varStrDate & "-" & CStr(varDate.Month)
        End If
        If CStr(varDate.Day).Length = 1 Then
            varStrDate = varStrDate & "-" & "0" & CStr(varDate.Day)
        Else
            varStrDate = varStrDate & "-" & CStr(varDate.Day)
        End If
        If IncludeTime Then
            varStrDate = varStrDate & "T"
            If CStr(varDate.Hour).Length = 1 Then
                varStrDate = varStrDate & "0" & CStr(varDate.Hour)
            Else
                varStrDate = varStrDate & CStr(varDate.Hour)
            End If
            varStrDate = varStrDate & ":"
            If CStr(varDate.Minute).Length = 1 Then
                varStrDate = varStrDate & "0" & CStr(varDate.Minute)
            Else
                varStrDate = varStrDate & CStr(varDate.Minute)
            End If
            varStrDate = varStrDate & ":"
            If CStr(varDate.Second).Length = 1 Then
                varStrDate = varStrDate & "0" & CStr(varDate.Second)
            Else
                varStrDate = varStrDate & CStr(varDate.Second)
            End If
        End If


        Return varStrDate
    End Function

    ''' <summary>
    ''' Appends to whatever items the box already holds, so calling this twice lists each month
    ''' twice.
    ''' </summary>
    Public Sub LoadMonths(ByRef drpMonth As ComboBox)
        drpMonth.Items.Add("Jan")
        drpMonth.Items.Add("Feb")
        drpMonth.Items.Add("Mar")
        drpMonth.Items.Add("Apr")
        drpMonth.Items.Add("May")
        drpMonth.Items.Add("Jun")
        drpMonth.Items.Add("Jul")
        drpMonth.Items.Add("Aug")
        drpMonth.Items.Add("Sep")
        drpMonth.Items.Add("Oct")
        drpMonth.Items.Add("Nov")
        drpMonth.Items.Add("Dec")

        ' Format takes the abbreviation from the current culture, so this selects a listed item
        ' only when that text equals one of the entries above.
        drpMonth.SelectedItem = Format(Now, "MMM")

    End Sub

    ''' <summary>
    ''' Any text that matches none of the twelve abbreviations leaves MonthIndex at its default and
    ''' returns 0.
    ''' </summary>
    Public Function GetMonthIndex(ByVal Month As String) As Integer

        Dim MonthIndex As Integer
        If Month = "Jan" Then
            MonthIndex = 1
        ElseIf Month = "Feb" Then
            MonthIndex = 2
        ElseIf Month = "Mar" Then
            MonthIndex = 3
        ElseIf Month = "Apr" Then
            MonthIndex = 4
        ElseIf Month = "May" Then
            MonthIndex = 5
        ElseIf Month = "Jun" Then
            MonthIndex = 6
        ElseIf Month = "Jul" Then
            MonthIndex = 7
        ElseIf Month = "Aug" Then
            MonthIndex = 8
        ElseIf Month = "Sep" Then
            MonthIndex = 9
        ElseIf Month = "Oct" Then
            MonthIndex = 10
        ElseIf Month = "Nov" Then
            MonthIndex = 11
        ElseIf Month = "Dec" Then
            MonthIndex = 12
        End If

        Return MonthIndex
    End Function

    ''' <summary>
    ''' Any number outside 1 to 12, such as 0 or 13, returns an empty string.
    ''' </summary>
    Public Function GetMonthName(ByVal MonthIndex As Integer) As String
        Dim MonthName As String = ""
        If MonthIndex = 1 Then
            MonthName = "Jan"
        ElseIf MonthIndex = 2 Then
            MonthName = "Feb"
        ElseIf MonthIndex = 3 Then
            MonthName = "Mar"
        ElseIf MonthIndex = 4 Then
            MonthName = "Apr"
        ElseIf MonthIndex = 5 Then
            MonthName = "May"
        ElseIf MonthIndex = 6 Then
            MonthName = "Jun"
        ElseIf MonthIndex = 7 Then
            MonthName = "Jul"
        ElseIf MonthIndex = 8 Then
            MonthName = "Aug"
        ElseIf MonthIndex = 9 Then
            MonthName = "Sep"
        ElseIf MonthIndex = 10 Then
            MonthName = "Oct"
        ElseIf MonthIndex = 11 Then
            MonthName = "Nov"
        ElseIf MonthIndex = 12 Then
            MonthName = "Dec"
        End If

        Return MonthName
    End Function

    ''' <summary>
    ''' From 60 up, integer division gives the hours and the remainder is padded to two digits: 135
    ''' gives "2:15" and 60 gives "1:00", with the hour unpadded. Below 60 the hour part is "00": 7
    ''' gives "00:07".
    ''' </summary>
    Public Function ConvertMinuteToProperFormat(ByVal minute As Integer) As String
        Dim strMinute As String
        If minute >= 60 Then
            strMinute = CStr(minute \ 60) + ":" + Format(minute - ((minute \ 60) * 60), "00")
        ElseIf minute < 10 Then
            strMinute = "00:0" + minute.ToString
        Else
            strMinute = "00:" + minute.ToString
        End If

        Return strMinute
    End Function

End Class
End Namespace
