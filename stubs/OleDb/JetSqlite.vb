' Stand-in for the OLE DB provider (System.Data.OleDb), compiled into the library off Windows only.
' It is not the real provider: each statement runs on SQLite through Mono.Data.Sqlite, the
' connection string's "Data Source" being the database file.
'
' Only the Jet SQL forms that the library's statements use are rewritten for SQLite:
'   #date# literals, and quoted text that is a whole date ('2024-01-31', '1/31/2024 10:00:00 AM'),
'     become 'yyyy-MM-dd HH:mm:ss', the one form dates are stored in, so they compare as dates;
'   SELECT [DISTINCT] TOP n ...  ->  SELECT [DISTINCT] ... LIMIT n (also inside "( SELECT TOP ... )");
'   IsNull(x)  ->  ((x) IS NULL);  bare True / False  ->  -1 / 0;  'text' + x  ->  'text' || x;
'   CREATE TABLE / ALTER TABLE ... ADD: an AUTOINCREMENT or COUNTER column becomes
'     INTEGER PRIMARY KEY AUTOINCREMENT (another primary key of that table becomes UNIQUE);
'     text columns compare without case, as in Jet (COLLATE NOCASE); MEMO becomes LONGTEXT;
'     Yes/No types become JETYESNO, which Mono.Data.Sqlite hands back as stored;
'     "ADD [COLUMN] a X, b Y" becomes one ADD COLUMN per column, all or none;
'   ALTER TABLE ... ALTER COLUMN / DROP CONSTRAINT / ADD PRIMARY KEY: nothing to do in SQLite;
'   SELECT * INTO new FROM old ...: new gets old's declaration, then the rows.
' Parameters ("?") are bound in order: Boolean as -1/0, dates as 'yyyy-MM-dd HH:mm:ss'.
' Values come back typed by the declared column type as Jet types them (see JetType).
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Friend NotInheritable Class JetSqlite
        Private Sub New()
        End Sub

        Private Const DateFormat As String = "yyyy-MM-dd HH:mm:ss"
        Private Shared ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture
        Private Shared ReadOnly OptionsI As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline

        ' ---------------------------------------------------------------- running a command

        ''' <summary>
        ''' Runs the command's statement. With wantRows the rows of the (last) statement come back
        ''' as a DataTable typed as Jet types them; affected gets the rows changed.
        ''' </summary>
        Friend Shared Function Run(ByVal command As OleDbCommand, ByVal method As String, ByVal wantRows As Boolean, ByRef affected As Integer) As DataTable
            Dim connection As OleDbConnection = command.Connection
            If connection Is Nothing Then
                Throw New InvalidOperationException(method & ": Connection property has not been initialized.")
            End If
            If connection.State <> ConnectionState.Open Then
                Throw New InvalidOperationException(method & " requires an open and available Connection. The connection's current state is closed.")
            End If
            If command.CommandText.Trim() = "" Then
                Throw New InvalidOperationException(method & ": CommandText property has not been initialized")
            End If
            If connection.IsText Then
                affected = -1
                Return JetTextDriver.Query(connection, command.CommandText)
            End If

            Dim values As New List(Of Object)
            For i As Integer = 0 To command.Parameters.Count - 1
                values.Add(BindValue(command.Parameters.Items(i), i))
            Next

            SyncLock connection.SyncRoot
                Dim statements As List(Of String) = Translate(command.CommandText, connection.Sqlite)
                Dim result As New DataTable()
                affected = 0
                If statements.Count = 0 Then Return result
                Dim several As Boolean = statements.Count > 1
                If several Then Execute(connection, "SAVEPOINT jet_statement")
                Try
                    For i As Integer = 0 To statements.Count - 1
                        Using sqlite As SqliteCommand = connection.Sqlite.CreateCommand()
                            sqlite.CommandText = statements(i)
                            For Each value As Object In values
                                Dim parameter As SqliteParameter = sqlite.CreateParameter()
                                parameter.Value = value
                                sqlite.Parameters.Add(parameter)
                            Next
                            If wantRows AndAlso i = statements.Count - 1 Then
                                Using reader As SqliteDataReader = sqlite.ExecuteReader()
                                    result = ReadTable(reader)
                                    affected = reader.RecordsAffected
                                End Using
                            Else
                                affected = sqlite.ExecuteNonQuery()
                            End If
                        End Using
                    Next
                    If several Then Execute(connection, "RELEASE jet_statement")
                Catch
                    If several Then
                        Execute(connection, "ROLLBACK TO jet_statement")
                        Execute(connection, "RELEASE jet_statement")
                    End If
                    Throw
                End Try
                Return result
            End SyncLock
        End Function

        Private Shared Sub Execute(ByVal connection As OleDbConnection, ByVal sql As String)
            Using sqlite As SqliteCommand = connection.Sqlite.CreateCommand()
                sqlite.CommandText = sql
                sqlite.ExecuteNonQuery()
            End Using
        End Sub

        ' ---------------------------------------------------------------- parameters

        ''' <summary>The value SQLite stores for a parameter, in Jet's terms.</summary>
        Private Shared Function BindValue(ByVal parameter As OleDbParameter, ByVal index As Integer) As Object
            Dim value As Object = parameter.Value
            If value Is Nothing Then
                Throw New InvalidOperationException("Parameter " & If(String.IsNullOrEmpty(parameter.ParameterName), "?_" & (index + 1), parameter.ParameterName) & " has no default value.")
            End If
            If TypeOf value Is DBNull Then Return DBNull.Value
            If parameter.TypeSet Then
                Select Case parameter.OleDbType
                    Case OleDbType.Date, OleDbType.DBTimeStamp
                        If TypeOf value Is String Then value = DateTime.Parse(CStr(value), CultureInfo.CurrentCulture)
                        value = Convert.ToDateTime(value, CultureInfo.CurrentCulture)
                    Case OleDbType.Integer
                        If TypeOf value Is Boolean Then Return If(CBool(value), -1L, 0L)
                        Return CLng(Convert.ToInt32(value, CultureInfo.CurrentCulture))
                    Case OleDbType.VarChar, OleDbType.LongVarChar, OleDbType.LongVarWChar
                        Dim text As String = Convert.ToString(value, CultureInfo.CurrentCulture)
                        If parameter.Size > 0 AndAlso text.Length > parameter.Size Then text = text.Substring(0, parameter.Size)
                        value = text
                End Select
            End If
            If TypeOf value Is Boolean Then Return If(CBool(value), -1L, 0L)
            If TypeOf value Is DateTime Then Return DateText(CDate(value))
            If TypeOf value Is String Then
                Dim text As String = CStr(value)
                Dim d As DateTime
                ' A string parameter that reads as a whole date is bound in the stored date form
                ' even when its column is text, unlike Jet, which stores a text value as written.
                If TryTextDate(text, d) Then Return DateText(d)
                Return text
            End If
            If TypeOf value Is Byte() Then Return value
            ' Decimal is bound as Double, so a Currency or Decimal value keeps only about 15
            ' significant digits here, whereas Jet stores Currency exactly.
            If TypeOf value Is Decimal OrElse TypeOf value Is Single Then Return Convert.ToDouble(value, Invariant)
            If TypeOf value Is Char OrElse TypeOf value Is Guid Then Return value.ToString()
            If TypeOf value Is [Enum] Then Return Convert.ToInt64(value, Invariant)
            Return value
        End Function

        ''' <summary>A date as stored: 'yyyy-MM-dd HH:mm:ss'; a bare time is a time of 1899-12-30, as in Jet.</summary>
        Friend Shared Function DateText(ByVal value As DateTime) As String
            If value.Ticks < TimeSpan.TicksPerDay Then value = New DateTime(1899, 12, 30).Add(value.TimeOfDay)
            Return value.ToString(DateFormat, Invariant)
        End Function

        Private Shared ReadOnly IsoDate As New Regex("^\d{4}-\d{1,2}-\d{1,2}([ T]\d{1,2}:\d{2}(:\d{2}(\.\d{1,7})?)?)?$")
        Private Shared ReadOnly SlashDate As New Regex("^\d{1,2}/\d{1,2}/\d{4}( \d{1,2}:\d{2}(:\d{2})?( ?[AaPp][Mm])?)?$")
        Private Shared ReadOnly BareTime As New Regex("^\d{1,2}:\d{2}(:\d{2})?( ?[AaPp][Mm])?$")
        Private Shared ReadOnly IsoFormats As String() = {"yyyy-M-d", "yyyy-M-d H:mm", "yyyy-M-d H:mm:ss", "yyyy-M-d H:mm:ss.FFFFFFF", "yyyy-M-dTH:mm", "yyyy-M-dTH:mm:ss", "yyyy-M-dTH:mm:ss.FFFFFFF"}

        ''' <summary>
        ''' True when text is a whole date, as Jet would take it for a date column: ISO
        ''' (yyyy-MM-dd [HH:mm[:ss]]) or slashed (read in the current culture, else as m/d/yyyy).
        ''' </summary>
        Private Shared Function TryTextDate(ByVal text As String, ByRef value As DateTime) As Boolean
            text = text.Trim()
            If text.Length < 8 OrElse text.Length > 30 Then Return False
            If IsoDate.IsMatch(text) Then
                Return DateTime.TryParseExact(text, IsoFormats, Invariant, DateTimeStyles.None, value)
            End If
            If SlashDate.IsMatch(text) Then
                Return DateTime.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.None, value) OrElse
                       DateTime.TryParse(text, Invariant, DateTimeStyles.None, value)
            End If
            Return False
        End Function

        ''' <summary>A #...# literal: ISO, m/d/yyyy (Jet's reading), the current culture, or a bare time.</summary>
        Private Shared Function TryHashDate(ByVal text As String, ByRef value As DateTime) As Boolean
            text = text.Trim()
            If BareTime.IsMatch(text) Then
                Dim time As DateTime
                If DateTime.TryParse("2000-01-01 " & text, Invariant, DateTimeStyles.None, time) Then
                    value = New DateTime(1899, 12, 30).Add(time.TimeOfDay)
                    Return True
                End If
                Return False
            End If
            If IsoDate.IsMatch(text) Then Return DateTime.TryParseExact(text, IsoFormats, Invariant, DateTimeStyles.None, value)
            Return DateTime.TryParse(text, Invariant, DateTimeStyles.None, value) OrElse
                   DateTime.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.None, value)
        End Function

        ' ---------------------------------------------------------------- statements

        ''' <summary>The SQLite statements for one Jet statement (none, one, or several run as one).</summary>
        Friend Shared Function Translate(ByVal sql As String, ByVal connection As SqliteConnection) As List(Of String)
            Dim text As String = RewriteTokens(sql).Trim()
            While text.EndsWith(";")
                text = text.Substring(0, text.Length - 1).TrimEnd()
            End While
            If text.StartsWith("--") OrElse text.StartsWith("/*") Then
                ' Jet SQL has no comments.
                Throw New InvalidOperationException("Invalid SQL statement; expected 'DELETE', 'INSERT', 'PROCEDURE', 'SELECT', or 'UPDATE'.")
            End If
            Dim list As New List(Of String)
            Dim m As Match

            m = Regex.Match(text, "^CREATE\s+TABLE\s+(\[[^\]]+\]|[^\s(]+)\s*\((.*)\)$", OptionsI)
            If m.Success Then
                list.Add("CREATE TABLE " & m.Groups(1).Value & " (" & RewriteColumns(m.Groups(2).Value) & ")")
                Return list
            End If

            m = Regex.Match(text, "^ALTER\s+TABLE\s+(\[[^\]]+\]|\S+)\s+(.*)$", OptionsI)
            If m.Success Then
                Dim table As String = m.Groups(1).Value
                Dim action As String = m.Groups(2).Value.Trim()
                ' ALTER COLUMN, DROP CONSTRAINT, ADD PRIMARY KEY and ADD CONSTRAINT produce no
                ' statement, so the table keeps its column types and constraints as created,
                ' unlike Jet, which changes the table.
                If Regex.IsMatch(action, "^(ALTER\s+COLUMN|DROP\s+CONSTRAINT|ADD\s+(PRIMARY\s+KEY|CONSTRAINT))\b", OptionsI) Then Return list
                Dim add As Match = Regex.Match(action, "^ADD\s+(COLUMN\s+)?(.*)$", OptionsI)
                If add.Success Then
                    For Each column As String In SplitTopLevel(add.Groups(2).Value)
                        If column.Trim() <> "" Then list.Add("ALTER TABLE " & table & " ADD COLUMN " & RewriteColumn(column, False))
                    Next
                    Return list
                End If
                list.Add(text)
                Return list
            End If

            ' Only the SELECT * form is rewritten; SELECT a, b INTO ... reaches SQLite unchanged,
            ' and SQLite has no SELECT INTO, unlike Jet.
            m = Regex.Match(text, "^SELECT\s+\*\s+INTO\s+(\[[^\]]+\]|\S+)\s+FROM\s+(\[[^\]]+\]|\S+)(.*)$", OptionsI)
            If m.Success Then
                Dim source As String = m.Groups(2).Value.Trim("["c, "]"c)
                Dim declaration As String = Nothing
                Using command As SqliteCommand = connection.CreateCommand()
                    command.CommandText = "SELECT sql FROM sqlite_master WHERE type = 'table' AND name = ? COLLATE NOCASE"
                    Dim parameter As SqliteParameter = command.CreateParameter()
                    parameter.Value = source
                    command.Parameters.Add(parameter)
                    declaration = TryCast(command.ExecuteScalar(), String)
                End Using
                If declaration Is Nothing Then Throw New InvalidOperationException("The Microsoft Jet database engine cannot find the input table or query '" & source & "'.")
                Dim body As Integer = declaration.IndexOf("("c)
                ' The new table takes the source's whole declaration, keys and AUTOINCREMENT
                ' included, whereas Jet's SELECT INTO makes a table with no primary key.
                list.Add("CREATE TABLE " & m.Groups(1).Value & " " & declaration.Substring(body))
                list.Add("INSERT INTO " & m.Groups(1).Value & " SELECT * FROM " & m.Groups(2).Value & m.Groups(3).Value)
                Return list
            End If

            list.Add(RewriteTop(text))
            Return list
        End Function

        ''' <summary>
        ''' TOP n PERCENT is not read as a percentage here, unlike Jet.
        ''' </summary>
        Private Shared ReadOnly TopClause As New Regex("\bSELECT\s+(DISTINCT\s+)?TOP\s+(\d+)\s+", OptionsI)

        ''' <summary>
        ''' SELECT [DISTINCT] TOP n ... becomes SELECT [DISTINCT] ... LIMIT n, the LIMIT going at the
        ''' end of that SELECT: the end of the statement, or the ")" closing a "( SELECT TOP ...".
        ''' </summary>
        Private Shared Function RewriteTop(ByVal text As String) As String
            Dim m As Match = TopClause.Match(text)
            While m.Success
                Dim depth As Integer = 0
                Dim quoted As Boolean = False
                Dim finish As Integer = text.Length
                For i As Integer = m.Index + m.Length To text.Length - 1
                    Dim c As Char = text(i)
                    If c = "'"c Then
                        quoted = Not quoted
                    ElseIf Not quoted AndAlso c = "("c Then
                        depth += 1
                    ElseIf Not quoted AndAlso c = ")"c Then
                        depth -= 1
                        If depth < 0 Then
                            finish = i
                            Exit For
                        End If
                    End If
                Next
                Dim body As String = text.Substring(m.Index + m.Length, finish - m.Index - m.Length).TrimEnd()
                Dim head As String = "SELECT " & m.Groups(1).Value
                ' LIMIT n stops at exactly n rows, whereas Jet's TOP n with ORDER BY also returns
                ' the rows tied with the nth on the sort values.
                text = text.Substring(0, m.Index) & head & body & " LIMIT " & m.Groups(2).Value & " " & text.Substring(finish)
                m = TopClause.Match(text, m.Index + head.Length)
            End While
            Return text.TrimEnd()
        End Function

        ''' <summary>
        ''' Rewrites, outside quoted text, "quoted" and [bracketed] names: #date# literals,
        ''' IsNull(x), True, False and + next to quoted text; and quoted text that is a whole date
        ''' into the stored date form.
        ''' </summary>
        Private Shared Function RewriteTokens(ByVal sql As String) As String
            Dim output As New StringBuilder(sql.Length + 16)
            Dim depth As Integer = 0
            Dim isNullDepths As New Stack(Of Integer)
            Dim isNullOpen As Boolean = False
            Dim i As Integer = 0
            While i < sql.Length
                Dim c As Char = sql(i)
                If c = "'"c Then
                    Dim j As Integer = i + 1
                    Dim content As New StringBuilder()
                    While j < sql.Length
                        If sql(j) = "'"c Then
                            If j + 1 < sql.Length AndAlso sql(j + 1) = "'"c Then
                                content.Append("'"c)
                                j += 2
                                Continue While
                            End If
                            Exit While
                        End If
                        content.Append(sql(j))
                        j += 1
                    End While
                    Dim d As DateTime
                    ' Quoted text that reads as a whole date is rewritten here even when it goes
                    ' into a text column, so '1/31/2024' is stored as '2024-01-31 00:00:00'; Jet
                    ' keeps the text as written.
                    If j < sql.Length AndAlso TryTextDate(content.ToString(), d) Then
                        output.Append("'").Append(DateText(d)).Append("'")
                    Else
                        output.Append(sql, i, Math.Min(j + 1, sql.Length) - i)
                    End If
                    i = j + 1
                ElseIf c = "["c OrElse c = """"c Then
                    Dim j As Integer = sql.IndexOf(If(c = "["c, "]"c, """"c), i + 1)
                    If j < 0 Then j = sql.Length - 1
                    output.Append(sql, i, j - i + 1)
                    i = j + 1
                ElseIf c = "#"c Then
                    Dim j As Integer = sql.IndexOf("#"c, i + 1)
                    Dim d As DateTime
                    If j > i AndAlso j - i <= 40 AndAlso TryHashDate(sql.Substring(i + 1, j - i - 1), d) Then
                        output.Append("'").Append(DateText(d)).Append("'")
                        i = j + 1
                    Else
                        output.Append(c)
                        i += 1
                    End If
                ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                    Dim j As Integer = i
                    While j < sql.Length AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse sql(j) = "_"c)
                        j += 1
                    End While
                    Dim word As String = sql.Substring(i, j - i)
                    Dim qualified As Boolean = i > 0 AndAlso sql(i - 1) = "."c
                    Dim k As Integer = j
                    While k < sql.Length AndAlso Char.IsWhiteSpace(sql(k))
                        k += 1
                    End While
                    If qualified Then
                        output.Append(word)
                    ElseIf String.Equals(word, "True", StringComparison.OrdinalIgnoreCase) Then
                        output.Append("-1")
                    ElseIf String.Equals(word, "False", StringComparison.OrdinalIgnoreCase) Then
                        output.Append("0")
                    ElseIf String.Equals(word, "IsNull", StringComparison.OrdinalIgnoreCase) AndAlso k < sql.Length AndAlso sql(k) = "("c Then
                        ' SQLite gives 1 for (x IS NULL), where Jet's IsNull gives True, -1, so
                        ' comparing the result with True (rewritten to -1) gives a different
                        ' answer than Jet.
                        output.Append("(")
                        isNullOpen = True
                        j = k
                    Else
                        output.Append(word)
                    End If
                    i = j
                ElseIf c = "+"c AndAlso (output.ToString().TrimEnd().EndsWith("'") OrElse sql.Substring(i + 1).TrimStart().StartsWith("'")) Then
                    ' 'del_' + Name: Jet joins text with +.
                    output.Append("||")
                    i += 1
                ElseIf c = "("c Then
                    depth += 1
                    If isNullOpen Then
                        isNullDepths.Push(depth)
                        isNullOpen = False
                    End If
                    output.Append(c)
                    i += 1
                ElseIf c = ")"c Then
                    output.Append(c)
                    If isNullDepths.Count > 0 AndAlso isNullDepths.Peek() = depth Then
                        isNullDepths.Pop()
                        output.Append(" IS NULL)")
                    End If
                    depth -= 1
                    i += 1
                Else
                    output.Append(c)
                    i += 1
                End If
            End While
            Return output.ToString()
        End Function

        ''' <summary>Splits at the commas that are not inside parentheses or quotes.</summary>
        Private Shared Function SplitTopLevel(ByVal text As String) As List(Of String)
            Dim parts As New List(Of String)
            Dim depth As Integer = 0
            Dim quoted As Boolean = False
            Dim start As Integer = 0
            For i As Integer = 0 To text.Length - 1
                Dim c As Char = text(i)
                If c = "'"c Then
                    quoted = Not quoted
                ElseIf Not quoted Then
                    If c = "("c Then
                        depth += 1
                    ElseIf c = ")"c Then
                        depth -= 1
                    ElseIf c = ","c AndAlso depth = 0 Then
                        parts.Add(text.Substring(start, i - start))
                        start = i + 1
                    End If
                End If
            Next
            parts.Add(text.Substring(start))
            Return parts
        End Function

        Private Shared ReadOnly ConstraintStart As New Regex("^\s*(CONSTRAINT|PRIMARY\s+KEY|UNIQUE|FOREIGN\s+KEY|CHECK)\b", OptionsI)
        Private Shared ReadOnly AutoColumn As New Regex("^\s*(\[[^\]]+\]|\w+)\s+(AUTOINCREMENT|COUNTER)\b", OptionsI)

        ''' <summary>The column list of a CREATE TABLE.</summary>
        Private Shared Function RewriteColumns(ByVal body As String) As String
            Dim parts As List(Of String) = SplitTopLevel(body)
            Dim hasAuto As Boolean = False
            For Each part As String In parts
                If AutoColumn.IsMatch(part) Then hasAuto = True
            Next
            Dim output As New List(Of String)
            For Each part As String In parts
                If ConstraintStart.IsMatch(part) Then
                    ' When the table has a counter column, another PRIMARY KEY becomes UNIQUE so
                    ' the counter can be the key; in Jet that other key stays the primary key and
                    ' the counter is an ordinary column.
                    If hasAuto Then part = Regex.Replace(part, "PRIMARY\s+KEY", "UNIQUE", OptionsI)
                    output.Add(part.Trim())
                Else
                    output.Add(RewriteColumn(part, hasAuto))
                End If
            Next
            Return String.Join(", ", output)
        End Function

        ''' <summary>
        ''' One column: AUTOINCREMENT / COUNTER becomes the INTEGER PRIMARY KEY AUTOINCREMENT (when
        ''' otherKey, another column's PRIMARY KEY becomes UNIQUE); text columns get COLLATE NOCASE.
        ''' </summary>
        Private Shared Function RewriteColumn(ByVal definition As String, ByVal otherKey As Boolean) As String
            Dim m As Match = Regex.Match(definition, "^\s*(\[[^\]]+\]|\w+)\s+(\w+)(\s*\(\s*\d+\s*(,\s*\d+\s*)?\))?(.*)$", OptionsI)
            If Not m.Success Then Return definition.Trim()
            Dim name As String = m.Groups(1).Value
            Dim type As String = m.Groups(2).Value
            Dim size As String = m.Groups(3).Value
            Dim rest As String = m.Groups(5).Value
            Select Case type.ToUpperInvariant()
                Case "AUTOINCREMENT", "COUNTER"
                    rest = Regex.Replace(rest, "\b(NOT\s+NULL|PRIMARY\s+KEY)\b", "", OptionsI)
                    Return name & " INTEGER PRIMARY KEY AUTOINCREMENT" & rest.TrimEnd()
                Case "MEMO", "LONGTEXT", "NOTE", "NTEXT", "LONGCHAR"
                    ' COLLATE NOCASE folds only ASCII letters, so 'É' and 'é' still differ here,
                    ' while Jet compares them as equal.
                    type = "LONGTEXT COLLATE NOCASE"
                    size = ""
                Case "TEXT", "VARCHAR", "NVARCHAR", "CHAR", "NCHAR", "CHARACTER", "STRING", "ALPHANUMERIC"
                    type = type & size & " COLLATE NOCASE"
                    size = ""
                Case "BIT", "YESNO", "LOGICAL", "LOGICAL1", "BOOLEAN"
                    ' Mono.Data.Sqlite reads a column declared under these names as a number, so a
                    ' stored 'True' would come back 0. Under JETYESNO it gives the stored value, and
                    ' ToJet takes text and numbers as Jet does.
                    type = "JETYESNO"
            End Select
            If otherKey Then rest = Regex.Replace(rest, "PRIMARY\s+KEY", "UNIQUE", OptionsI)
            Return (name & " " & type & size & rest).TrimEnd()
        End Function

        ' ---------------------------------------------------------------- results

        ''' <summary>The .NET type Jet gives a declared column type; Nothing when not a Jet type.</summary>
        Friend Shared Function JetType(ByVal declared As String) As Type
            Dim m As Match = Regex.Match(If(declared, ""), "^\s*(\w+)")
            If Not m.Success Then Return Nothing
            Select Case m.Groups(1).Value.ToUpperInvariant()
                Case "COUNTER", "AUTOINCREMENT", "INT", "INTEGER", "LONG", "INTEGER4"
                    Return GetType(Integer)
                Case "SMALLINT", "SHORT", "INTEGER2"
                    Return GetType(Short)
                Case "BYTE", "TINYINT", "INTEGER1"
                    Return GetType(Byte)
                Case "NUMBER", "DOUBLE", "FLOAT", "FLOAT8"
                    Return GetType(Double)
                Case "REAL", "SINGLE", "FLOAT4", "IEEESINGLE"
                    Return GetType(Single)
                Case "CURRENCY", "MONEY", "DECIMAL", "NUMERIC", "DEC"
                    Return GetType(Decimal)
                Case "BIT", "YESNO", "LOGICAL", "LOGICAL1", "BOOLEAN", "JETYESNO"
                    Return GetType(Boolean)
                Case "DATETIME", "DATE", "TIME", "TIMESTAMP", "SMALLDATETIME"
                    Return GetType(DateTime)
                Case "TEXT", "MEMO", "LONGTEXT", "NOTE", "NTEXT", "LONGCHAR", "VARCHAR", "NVARCHAR", "CHAR", "NCHAR", "CHARACTER", "STRING", "ALPHANUMERIC"
                    Return GetType(String)
                Case "OLEOBJECT", "IMAGE", "BLOB", "LONGBINARY", "GENERAL", "BINARY", "VARBINARY"
                    Return GetType(Byte())
            End Select
            Return Nothing
        End Function

        Private Shared ReadOnly StoredDate As New Regex("^\d{4}-\d{2}-\d{2} \d{2}:\d{2}:\d{2}$")

        ''' <summary>
        ''' Reads all rows. A column takes the Jet type of its declared type; a computed column
        ''' (no declared type) the type of its values: whole numbers Int32 (Int64 when too big),
        ''' other numbers Double, stored dates DateTime, else String.
        ''' </summary>
        Private Shared Function ReadTable(ByVal reader As SqliteDataReader) As DataTable
            Dim count As Integer = reader.FieldCount
            Dim rows As New List(Of Object())
            While reader.Read()
                Dim values(count - 1) As Object
                For i As Integer = 0 To count - 1
                    Try
                        values(i) = reader.GetValue(i)
                    Catch ex As FormatException
                        ' A declared DATETIME holding text Mono.Data.Sqlite cannot read.
                        values(i) = reader.GetString(i)
                    End Try
                Next
                rows.Add(values)
            End While

            Dim table As New DataTable()
            Dim types(count - 1) As Type
            For i As Integer = 0 To count - 1
                Dim type As Type = JetType(reader.GetDataTypeName(i))
                If type Is Nothing Then type = InferType(rows, i)
                types(i) = type
                Dim name As String = reader.GetName(i)
                Dim unique As String = name
                Dim n As Integer = 0
                While table.Columns.Contains(unique)
                    n += 1
                    unique = name & n
                End While
                table.Columns.Add(unique, type)
            Next
            table.BeginLoadData()
            For Each values As Object() In rows
                For i As Integer = 0 To count - 1
                    values(i) = ToJet(values(i), types(i), table.Columns(i).ColumnName)
                Next
                table.Rows.Add(values)
            Next
            table.EndLoadData()
            table.AcceptChanges()
            Return table
        End Function

        Private Shared Function InferType(ByVal rows As List(Of Object()), ByVal column As Integer) As Type
            Dim kind As Type = Nothing
            Dim small As Boolean = True
            For Each values As Object() In rows
                Dim value As Object = values(column)
                If value Is Nothing OrElse TypeOf value Is DBNull Then Continue For
                Dim t As Type
                If TypeOf value Is Long OrElse TypeOf value Is Integer Then
                    t = GetType(Long)
                    Dim l As Long = Convert.ToInt64(value)
                    If l < Integer.MinValue OrElse l > Integer.MaxValue Then small = False
                ElseIf TypeOf value Is Double Then
                    t = GetType(Double)
                ElseIf TypeOf value Is String Then
                    t = If(StoredDate.IsMatch(CStr(value)), GetType(DateTime), GetType(String))
                Else
                    t = value.GetType()
                End If
                If kind Is Nothing Then
                    kind = t
                ElseIf kind IsNot t Then
                    If (kind Is GetType(Long) AndAlso t Is GetType(Double)) OrElse (kind Is GetType(Double) AndAlso t Is GetType(Long)) Then
                        kind = GetType(Double)
                    ElseIf (kind Is GetType(DateTime) OrElse kind Is GetType(String)) AndAlso (t Is GetType(DateTime) OrElse t Is GetType(String)) Then
                        kind = GetType(String)
                    Else
                        Return GetType(Object)
                    End If
                End If
            Next
            If kind Is Nothing Then Return GetType(Object)
            If kind Is GetType(Long) AndAlso small Then Return GetType(Integer)
            Return kind
        End Function

        ''' <summary>A value read from SQLite, as the column's .NET type.</summary>
        Private Shared Function ToJet(ByVal value As Object, ByVal type As Type, ByVal column As String) As Object
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return DBNull.Value
            If type Is GetType(Object) OrElse value.GetType() Is type Then Return value
            Try
                If type Is GetType(DateTime) Then
                    If TypeOf value Is String Then
                        Dim d As DateTime
                        Dim text As String = CStr(value).Trim()
                        If DateTime.TryParseExact(text, IsoFormats, Invariant, DateTimeStyles.None, d) Then Return d
                        Return DateTime.Parse(text, CultureInfo.CurrentCulture)
                    End If
                    If TypeOf value Is Long OrElse TypeOf value Is Double Then Return DateTime.FromOADate(Convert.ToDouble(value))
                ElseIf type Is GetType(Boolean) Then
                    If TypeOf value Is String Then
                        Dim text As String = CStr(value).Trim().ToLowerInvariant()
                        Dim number As Double
                        If Double.TryParse(text, NumberStyles.Float, Invariant, number) Then Return number <> 0
                        Return text = "true" OrElse text = "yes" OrElse text = "on"
                    End If
                    Return Convert.ToDouble(value, Invariant) <> 0
                ElseIf type Is GetType(String) Then
                    If TypeOf value Is Byte() Then Return Encoding.UTF8.GetString(DirectCast(value, Byte()))
                    If TypeOf value Is DateTime Then Return DateText(CDate(value))
                    Return Convert.ToString(value, Invariant)
                ElseIf type Is GetType(Byte()) Then
                    If TypeOf value Is String Then Return Encoding.UTF8.GetBytes(CStr(value))
                End If
                Return Convert.ChangeType(value, type, Invariant)
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                Throw New InvalidCastException("Column '" & column & "': the stored value '" & Convert.ToString(value, Invariant) & "' is not a " & type.Name & ".", ex)
            End Try
        End Function
    End Class

End Namespace
