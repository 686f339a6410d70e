' Turns rows of employee and salary tables into comma-separated text lines, writes such lines to a
' file, and reads a delimited text file back into comma-joined rows. Each Format function takes a
' DataTable and a row index and walks the columns in the table's own order. It emits only the
' columns whose names it recognises, so the query that filled the table decides which fields
' appear and in what order. The caller then passes the line to ExportToExcel, which writes it as
' one line of the file. FormatEmployeeRecord also calls GetVeriFicationTypeName to turn a numeric
' verification code into text. None of these methods keeps state between calls.
Imports System.IO
Namespace Utilities
Public Class ExportImport
  
    ''' <summary>
    ''' Writes DisplayFormat as exactly one line per call. An empty Command appends to the file, or
    ''' creates it if missing. Any other Command empties the existing file first, so a caller can
    ''' start an export with a non-empty Command (for example a header line) and add the rows with
    ''' empty ones.
    ''' </summary>
    Public Shared Sub ExportToExcel(DisplayFormat As String, FilePath As String, Optional Command As String = "")
        Dim fExcelPath As String
        Dim fst As FileStream
        Dim i As Integer = 0
        fExcelPath = FilePath
        ' Only whether Command is empty matters here. Its text is never read, and both later
        ' branches write the same line.
        If Command = "" Then

            fst = New FileStream(fExcelPath, FileMode.Append, FileAccess.Write)
        Else
            Try
                ' FileMode.Truncate throws when the file does not exist yet. The Catch then
                ' reopens with Append, which creates the file, so a first export to a new path
                ' still succeeds and starts empty.
                fst = New FileStream(fExcelPath, FileMode.Truncate, FileAccess.Write)
            Catch sys As Exception
                fst = New FileStream(fExcelPath, FileMode.Append, FileAccess.Write)
            End Try
        End If

        Dim swExcel As StreamWriter

        swExcel = New StreamWriter(fst)
        ' Append mode already positions at the end, and a truncated file has length zero. The seek
        ' keeps the write position at the end in both cases.
        swExcel.BaseStream.Seek(0, SeekOrigin.End)
        If Command = "" Then
            ' WriteLine adds the platform newline, so repeated calls produce one record per line.
            swExcel.WriteLine(DisplayFormat)
        Else
            swExcel.WriteLine(DisplayFormat)
        End If
        ' The StreamWriter buffers text. Closing it flushes the line to disk and closes the
        ' underlying FileStream. The later fst.Close on the already closed stream has no further
        ' effect.
        swExcel.Close()
        fst.Close()
    End Sub

    ''' <summary>
    ''' Builds one employee line from row rowIndex. Column names are compared lower-cased, so
    ''' "employeecode" and "EmployeeCode" both match. Each matched field gets a trailing comma
    ''' except VerificationType, and unmatched columns are skipped without a placeholder. For
    ''' example, columns EmployeeCode, Notes, EmployeeName holding E1, x, Ann give "E1,Ann,". An
    ''' out-of-range rowIndex throws. DateFormat affects only DOJ, DOC and DOR.
    ''' </summary>
    Public Shared Function FormatEmployeeRecord(ByRef myDataTable As DataTable, rowIndex As Integer, DateFormat As String) As String
        Dim myField As String = ""
        Dim myFinalFormat As String = ""
        Dim ColIndex As Integer = 0
        ' The loop order is the table's column order, not the order of the branches below.
        ' Reordering the branches changes nothing in the output.
        While (ColIndex < myDataTable.Columns.Count)
            If (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "EmployeeCode".ToLower()) Then
                ' ToString on a DBNull value yields an empty string, so null text columns produce
                ' an empty field between commas.
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "EmployeeName".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "EmployeeCodeInDevice".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "CompanySName".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "DepartmentSName".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "SubDepartment".ToLower) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "Division".ToLower) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "Location".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "Designation".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "Grade".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "Team".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "CategorySName".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "EmployementType".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "Gender".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "DOJ".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                ' DBNull turns into an empty string, and CDate of that throws
                ' InvalidCastException. A null DOJ or DOC therefore aborts the whole record
                ' instead of writing an empty field. Parsing and formatting both follow the
                ' current culture, and a "/" in DateFormat prints that culture's date separator.
                myField = CDate(myField).ToString(DateFormat)
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "DOC".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myField = CDate(myField).ToString(DateFormat)
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "EmployeeRFIDNumber".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "ShiftRoaster".ToLower) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "EmployeesStatus".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()

                ' Removes CR+LF pairs so a multi-line status stays on one line of the export. A
                ' lone CR or LF is left in place.
                myField = Replace(myField, vbCrLf, "")
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "DOR".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                ' Only DOR tolerates an empty value, which is written as an empty field. Any
                ' non-empty text must still parse as a date, or CDate throws.
                If myField <> "" Then myField = CDate(myField).ToString(DateFormat)
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "DeviceExpiryRule".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                ' CInt parses the text, and assigning the Integer back to a String turns it into
                ' its plain digits. For example, "07" becomes "7", and "2.5" rounds to even,
                ' giving "2". Empty or non-numeric text throws InvalidCastException.
                myField = CInt(myField)
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "DeviceExpiryStartDate".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                ' The expiry dates always use the fixed yyyy-MM-dd pattern and ignore DateFormat.
                ' In a custom format the "-" is a literal, so 5 March 2024 prints as 2024-03-05 in
                ' any culture. Empty text throws here as well.
                myField = CDate(myField).ToString("yyyy-MM-dd")
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "DeviceExpiryEndDate".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myField = CDate(myField).ToString("yyyy-MM-dd")
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "VerificationType".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                ' The stored code is written as its description, for example "4" as "Card".
                ' Unknown codes get the default text from GetVeriFicationTypeName.
                myField = GetVeriFicationTypeName(myField)
                ' Only this branch adds no comma, so a table that ends with VerificationType
                ' yields a line without a trailing separator.
                myFinalFormat = myFinalFormat & myField
            End If
            ColIndex = ColIndex + 1
        End While
        Return myFinalFormat
    End Function
    ''' <summary>
    ''' Maps a verification code, given as text, to a readable description. Matching is exact string
    ''' comparison, so " 1" or "01" does not match "1".
    ''' </summary>
    Public Shared Function GetVeriFicationTypeName(VerificationName As String) As String
        Select Case VerificationName
            Case "0"
                Return "Finger or Face or Card or Password"
            Case "1"
                Return "Finger"
            Case "2"
                Return "User ID"
            Case "3"
                Return "Password"
            Case "4"
                Return "Card"
            Case "5"
                Return "Finger or Password"
            Case "6"
                Return "Finger or Card"
            Case "7"
                Return "Card or Password"
            Case "8"
                Return "User ID and Finger"
            Case "9"
                Return "Finger and Password"
            Case "10"
                Return "Card and Finger"
            Case "11"
                Return "Card and Password"
            Case "12"
                Return "Finger and Card and Password"
            Case "13"
                Return "User ID and Finger and Password"
            Case "14"
                Return "User ID and Finger or Card and Finger"
            Case "15"
                Return "Face"
            Case "16"
                Return "Face and Finger"
            Case "17"
                Return "Face and Password"
            Case "18"
                Return "Face and Card"
            Case "19"
                Return "Face and Finger and Card"
            Case "20"
                Return "Face and Finger and Password"
            Case "25"
                Return "Palm"
            Case "26"
                Return "Palm and Card"
            Case "27"
                Return "Palm and Face"
            Case "28"
                Return "Palm and Finger"
            Case "29"
                Return "Palm and Finger and Face"
            Case "200"
                Return "Other"
            Case "-1"
                Return "Apply Group Mode"
            ' Codes not listed, such as 21 to 24, any other number, or an empty string, all fall
            ' back to the same text as code "0". A reverse lookup from description to code is
            ' therefore ambiguous for that text.
            Case Else
                Return "Finger or Face or Card or Password"
        End Select
    End Function
    ''' <summary>
    ''' Same conversion as FormatEmployeeRecord, but it recognises fewer columns: no SubDepartment,
    ''' Division or VerificationType. Here DeviceExpiryEndDate is the field written without a
    ''' trailing comma. The same rules for DBNull, date parsing, and skipped columns apply.
    ''' </summary>
    Public Shared Function FormatEmployeeRecordDeskTop(ByRef myDataTable As DataTable, rowIndex As Integer, DateFormat As String) As String
        Dim myField As String = ""
        Dim myFinalFormat As String = ""
        Dim ColIndex As Integer = 0
        While (ColIndex < myDataTable.Columns.Count)
            If (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "EmployeeCode".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "EmployeeName".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "EmployeeCodeInDevice".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "CompanySName".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "DepartmentSName".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "Location".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "Designation".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "Grade".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "Team".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "CategorySName".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "EmployementType".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "Gender".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "DOJ".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myField = CDate(myField).ToString(DateFormat)
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "DOC".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myField = CDate(myField).ToString(DateFormat)
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "EmployeeRFIDNumber".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "ShiftRoaster".ToLower) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "EmployeesStatus".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myField = Replace(myField, vbCrLf, "")
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "DOR".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                If myField <> "" Then myField = CDate(myField).ToString(DateFormat)
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "DeviceExpiryRule".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myField = CInt(myField)
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "DeviceExpiryStartDate".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myField = CDate(myField).ToString("yyyy-MM-dd")
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "DeviceExpiryEndDate".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myField = CDate(myField).ToString("yyyy-MM-dd")
                ' No comma follows this field, so a table ending with DeviceExpiryEndDate gives a
                ' line without a trailing separator. Any recognised column after it is joined to
                ' the date without a separator.
                myFinalFormat = myFinalFormat + myField
            End If
            ColIndex = ColIndex + 1
        End While
        Return myFinalFormat
    End Function
    ''' <summary>
    ''' Builds the personal-details line for one employee: parents, contact, birth, nominees,
    ''' addresses, blood group, remarks and login. Columns are matched lower-cased in table order,
    ''' and unmatched ones are skipped. DateFormat is never used; DOB has a fixed pattern. Every
    ''' recognised field except LoginName ends with a comma.
    ''' </summary>
    Public Shared Function FormatEmployeeRecordOther(ByRef myDataTable As DataTable, rowIndex As Integer, DateFormat As String) As String
        Dim myField As String = ""
        Dim myFinalFormat As String = ""
        Dim ColIndex As Integer = 0
        While (ColIndex < myDataTable.Columns.Count)
            If (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "EmployeeCode".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "FatherName".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "MotherName".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "ContactNo".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "Email".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "DOB".ToLower()) Then
                ' CDate is applied to the raw cell object, not its text, so a DateTime value
                ' converts without culture parsing. A DBNull cell throws InvalidCastException. The
                ' output is always yyyy-MM-dd.
                myField = CDate(myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex)).ToString("yyyy-MM-dd")
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "PlaceOfBirth".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "Nomenee1".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "Nomenee2".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "ResidentialAddress".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                ' Addresses often span lines. Removing CR+LF keeps each record on one line of the
                ' export, but a lone LF would still break it. An address holding a comma is
                ' quoted, so it stays one field.
                myField = Replace(myField, vbCrLf, "")
                ' Embedded quotes are doubled before the value is wrapped in quotes. For example,
                ' a,"b" becomes "a,""b""". A value containing quotes but no comma is written
                ' unchanged.
                If myField.Contains(",") Then myField = """" & Replace(myField, """", """""") & """"
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "PermanentAddress".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myField = Replace(myField, vbCrLf, "")
                If myField.Contains(",") Then myField = """" & Replace(myField, """", """""") & """"
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "BloodGroup".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "Remarks".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                ' Remarks only have CR+LF removed. A comma in a remark is written as is and adds a
                ' field boundary to the line.
                myField = Replace(myField, vbCrLf, "")
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "LoginName".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()

                ' LoginName is appended without a comma, so it ends the line when it is the
                ' table's last recognised column.
                myFinalFormat += myField

            End If
            ColIndex = ColIndex + 1
        End While
        Return myFinalFormat
    End Function
    ''' <summary>
    ''' Reads a delimited text file through the OLE DB text driver. It fills the caller's values()
    ''' array in place, one data row per element with its fields joined by commas. Because arrays
    ''' are references, writes to values() are visible to the caller even though it is passed ByVal.
    ''' Nothing is returned, and rows beyond values.Length are dropped.
    ''' </summary>
    Public Shared Sub GetEmployeeDetailsForImport(ByVal FilePath As String, ByVal values() As String)
        Dim NewFileName As String = ""
        Dim filerow As String()
        Dim strConnString As String = ""

        ' On a 64-bit process this typically holds "AMD64", where "64" is found at index 3 and the
        ' ACE provider is chosen. "x86" gives -1 and selects Jet. An unset variable returns
        ' Nothing, and IndexOf then throws.
        Dim strarchiteture As String = Environment.GetEnvironmentVariable("PROCESSOR_ARCHITECTURE")



        'create the connection string 
        If strarchiteture.IndexOf("64") > 0 Then
            ' The text driver treats the folder as the database and each file in it as a table.
            ' Data Source is therefore the directory, not the file. HDR=YES makes the first line
            ' supply the column names.
            strConnString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Path.GetDirectoryName(FilePath) & ";Extended Properties=""text;HDR=YES;FMT=Delimited(;)"""
        Else
            strConnString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Path.GetDirectoryName(FilePath) & ";Extended Properties=""text;HDR=YES;FMT=Delimited(;)"""
        End If

        filerow = System.IO.File.ReadAllLines(FilePath)
        Dim strNewVals As String()


        For Each cline As String In filerow
            strNewVals = cline.Split(",")
        Next

        ' The text driver reads the file as a table of its folder; the header line names the
        ' columns. Each data row is handed back in values(), one row an element, its fields joined
        ' by commas, as far as values() reaches.
        Dim objTable As New DataTable
        Using objConnection As New OleDb.OleDbConnection(strConnString)
            ' The bare file name, bracketed because it contains a dot, serves as the table name
            ' inside that folder.
            Dim objAdapter As New OleDb.OleDbDataAdapter(New OleDb.OleDbCommand("select * from [" & Path.GetFileName(FilePath) & "]", objConnection))
            ' Fill opens the closed connection itself and closes it again. The Using block then
            ' disposes the connection even if Fill throws.
            objAdapter.Fill(objTable)
        End Using
        ' The loop runs up to the smaller of row count and array length. With 5 rows and values of
        ' length 3, only rows 0 to 2 are stored. With 2 rows and length 3, values(2) keeps
        ' whatever the caller put there.
        For i As Integer = 0 To Math.Min(objTable.Rows.Count, values.Length) - 1
            ' Each cell's ToString is used, so DBNull becomes an empty field. Values are joined
            ' with plain commas without quoting, so a field that itself holds a comma cannot be
            ' told apart afterwards.
            values(i) = String.Join(",", objTable.Rows(i).ItemArray.Select(Function(objField) objField.ToString()))
        Next
    End Sub
    ''' <summary>
    ''' Builds one salary-structure line from row rowIndex using the same column walk as the
    ''' employee formatters. Every recognised field, including the last, is followed by a comma, so
    ''' the line always ends with a separator when any column matched.
    ''' </summary>
    Public Shared Function FormatEmployeeSalaryStructureRecord(ByRef myDataTable As DataTable, rowIndex As Integer, DateFormat As String) As String
        Dim myField As String = ""
        Dim myFinalFormat As String = ""
        Dim ColIndex As Integer = 0
        While (ColIndex < myDataTable.Columns.Count)
            If (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "EmployeeCode".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "EffectiveDate".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                ' Only EffectiveDate uses DateFormat. It must parse as a date under the current
                ' culture, and an empty or null value throws InvalidCastException.
                myField = CDate(myField).ToString(DateFormat)
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "Basic".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                ' Amount columns are written through ToString unchanged. The number format,
                ' including any decimal separator, follows the current culture.
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "HRA".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "DA".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "Conveyance".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "TDS".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "PF".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "PFEmployerContribution".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "ESIC".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "ESICEmployerContribution".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "PT".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "OTPerHour".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                myFinalFormat = myFinalFormat + myField + ","
            ElseIf (myDataTable.Columns(ColIndex).ColumnName.ToString().ToLower() = "LOP".ToLower()) Then
                myField = myDataTable.Rows(rowIndex).ItemArray.GetValue(ColIndex).ToString()
                ' Columns with other names, for example an ID or totals column, are silently left
                ' out, so the field count depends on the table's columns.
                myFinalFormat = myFinalFormat + myField + ","
            End If
            ColIndex = ColIndex + 1
        End While
        Return myFinalFormat
    End Function

End Class
End Namespace
