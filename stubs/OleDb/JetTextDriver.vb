' Stand-in for the OLE DB provider (System.Data.OleDb), compiled into the library off Windows only.
' It is not the real provider: each statement runs on SQLite through Mono.Data.Sqlite; this file
' serves Jet's text driver instead (Extended Properties=text): Data Source is a folder and a
' table is a delimited file in it.
'
' As in Jet, the delimiter and header come from the file's section in schema.ini in that folder
' (Format=CSVDelimited | TabDelimited | Delimited(x), ColNameHeader=True|False); without it the
' delimiter is a comma (Jet does not take FMT from the connection string) and the header follows
' HDR (Yes unless HDR=No). Columns whose values are all whole numbers are Int32, all numbers
' Double, else String. Only "SELECT * FROM file" is served.
Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic.FileIO

Namespace Global.System.Data.OleDb

    Friend NotInheritable Class JetTextDriver
        Private Sub New()
        End Sub

        Friend Shared Function Query(ByVal connection As OleDbConnection, ByVal sql As String) As DataTable
            Dim m As Match = Regex.Match(sql.Trim(), "^SELECT\s+\*\s+FROM\s+(\[[^\]]+\]|`[^`]+`|\S+)\s*;?$", RegexOptions.IgnoreCase)
            If Not m.Success Then Throw New NotSupportedException("The text driver stand-in serves only SELECT * FROM file: " & sql)
            Dim name As String = m.Groups(1).Value.Trim("["c, "]"c, "`"c).Replace("#"c, "."c)
            Dim folder As String = connection.DataSource
            Dim file As String = Path.Combine(folder, name)
            If Not IO.File.Exists(file) Then
                Throw New InvalidOperationException("The Microsoft Jet database engine could not find the object '" & name & "'.  Make sure the object exists and that you spell its name and the path name correctly.")
            End If

            Dim delimiter As String = ","
            Dim header As Boolean = Not Regex.IsMatch(connection.ExtendedProperties, "HDR\s*=\s*No", RegexOptions.IgnoreCase)
            ReadSchemaIni(folder, Path.GetFileName(file), delimiter, header)

            Dim records As New List(Of String())
            Using parser As New TextFieldParser(file)
                parser.TextFieldType = FieldType.Delimited
                parser.SetDelimiters(delimiter)
                parser.HasFieldsEnclosedInQuotes = True
                parser.TrimWhiteSpace = False
                While Not parser.EndOfData
                    Dim fields As String() = parser.ReadFields()
                    If fields IsNot Nothing Then records.Add(fields)
                End While
            End Using

            Dim table As New DataTable(name)
            Dim width As Integer = 0
            For Each record As String() In records
                width = Math.Max(width, record.Length)
            Next
            Dim first As Integer = 0
            Dim names As New List(Of String)
            For i As Integer = 0 To width - 1
                Dim columnName As String = "F" & (i + 1)
                If header AndAlso records.Count > 0 AndAlso i < records(0).Length AndAlso records(0)(i).Trim() <> "" Then columnName = records(0)(i).Trim()
                While names.Contains(columnName, StringComparer.OrdinalIgnoreCase)
                    columnName = "F" & (i + 1) & "_" & names.Count
                End While
                names.Add(columnName)
            Next
            If header Then first = 1

            For i As Integer = 0 To width - 1
                table.Columns.Add(names(i), ColumnType(records, first, i))
            Next
            For r As Integer = first To records.Count - 1
                Dim values(width - 1) As Object
                For i As Integer = 0 To width - 1
                    Dim text As String = If(i < records(r).Length, records(r)(i), "")
                    If text.Trim() = "" Then
                        values(i) = DBNull.Value
                    ElseIf table.Columns(i).DataType Is GetType(String) Then
                        values(i) = text
                    Else
                        values(i) = Convert.ChangeType(text.Trim(), table.Columns(i).DataType, CultureInfo.InvariantCulture)
                    End If
                Next
                table.Rows.Add(values)
            Next
            table.AcceptChanges()
            Return table
        End Function

        ''' <summary>
        ''' Every data row is scanned to pick the type here, while Jet by default guesses a column's
        ''' type from only its first rows (MaxScanRows in schema.ini); a column of dates stays
        ''' String here, where Jet can type it as DateTime.
        ''' </summary>
        Private Shared Function ColumnType(ByVal records As List(Of String()), ByVal first As Integer, ByVal column As Integer) As Type
            Dim allWhole As Boolean = True, allNumbers As Boolean = True, any As Boolean = False
            For r As Integer = first To records.Count - 1
                If column >= records(r).Length OrElse records(r)(column).Trim() = "" Then Continue For
                any = True
                Dim text As String = records(r)(column).Trim()
                Dim whole As Integer, number As Double
                If Not Integer.TryParse(text, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, whole) Then allWhole = False
                If Not Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then allNumbers = False
            Next
            If Not any Then Return GetType(String)
            If allWhole Then Return GetType(Integer)
            If allNumbers Then Return GetType(Double)
            Return GetType(String)
        End Function

        ''' <summary>Format and ColNameHeader of the file's section in schema.ini, when there is one.</summary>
        Private Shared Sub ReadSchemaIni(ByVal folder As String, ByVal fileName As String, ByRef delimiter As String, ByRef header As Boolean)
            Dim ini As String = Path.Combine(folder, "schema.ini")
            If Not File.Exists(ini) Then Return
            Dim inSection As Boolean = False
            For Each rawLine As String In File.ReadAllLines(ini)
                Dim line As String = rawLine.Trim()
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    inSection = String.Equals(line.Substring(1, line.Length - 2).Trim(), fileName, StringComparison.OrdinalIgnoreCase)
                ElseIf inSection Then
                    Dim m As Match = Regex.Match(line, "^(\w+)\s*=\s*(.*)$")
                    If Not m.Success Then Continue For
                    Dim value As String = m.Groups(2).Value.Trim()
                    ' Only Format and ColNameHeader are read here; other schema.ini entries that
                    ' Jet honours, such as ColN column definitions, CharacterSet and MaxScanRows,
                    ' are ignored, and Format=FixedLength leaves the delimiter unchanged instead
                    ' of reading fixed-width fields.
                    Select Case m.Groups(1).Value.ToLowerInvariant()
                        Case "format"
                            If value.Equals("TabDelimited", StringComparison.OrdinalIgnoreCase) Then
                                delimiter = vbTab
                            ElseIf value.Equals("CSVDelimited", StringComparison.OrdinalIgnoreCase) Then
                                delimiter = ","
                            Else
                                Dim d As Match = Regex.Match(value, "^Delimited\((.)\)$", RegexOptions.IgnoreCase)
                                If d.Success Then delimiter = d.Groups(1).Value
                            End If
                        Case "colnameheader"
                            header = value.Equals("True", StringComparison.OrdinalIgnoreCase)
                    End Select
                End If
            Next
        End Sub
    End Class

End Namespace
