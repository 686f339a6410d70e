' Stand-in for the OLE DB provider (System.Data.OleDb), compiled into the library off Windows only.
' It is not the real provider: each statement runs on SQLite through Mono.Data.Sqlite, the
' connection string's "Data Source" being the database file (see JetSqlite.vb).
Imports System.IO
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Private mConnectionString As String = ""
        Private mState As ConnectionState = ConnectionState.Closed
        Friend Sqlite As SqliteConnection
        Friend ReadOnly SyncRoot As New Object

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            mConnectionString = If(connectionString, "")
        End Sub

        Public Property ConnectionString() As String
            Get
                Return mConnectionString
            End Get
            Set(ByVal value As String)
                If mState <> ConnectionState.Closed Then
                    Throw New InvalidOperationException("Not allowed to change the 'ConnectionString' property. The connection's current state is open.")
                End If
                mConnectionString = If(value, "")
            End Set
        End Property

        Public ReadOnly Property State() As ConnectionState
            Get
                Return mState
            End Get
        End Property

        Public ReadOnly Property Provider() As String
            Get
                Return Part("Provider")
            End Get
        End Property

        ''' <summary>The database file (or, for the text driver, the folder).</summary>
        Friend ReadOnly Property DataSource() As String
            Get
                Return Part("Data Source").Replace("\"c, "/"c)
            End Get
        End Property

        ''' <summary>Extended Properties such as "text;HDR=YES;FMT=Delimited(;)".</summary>
        Friend ReadOnly Property ExtendedProperties() As String
            Get
                Return Part("Extended Properties")
            End Get
        End Property

        ''' <summary>True for Jet's text driver: Data Source is a folder, a table is a file in it.</summary>
        Friend ReadOnly Property IsText() As Boolean
            Get
                Dim ext As String = ExtendedProperties.Trim().ToLowerInvariant()
                Return ext = "text" OrElse ext.StartsWith("text;")
            End Get
        End Property

        ''' <summary>One "key=value" part of the connection string; the value may be quoted.</summary>
        Friend Function Part(ByVal key As String) As String
            Dim builder As New Common.DbConnectionStringBuilder()
            Try
                builder.ConnectionString = mConnectionString
            Catch ex As ArgumentException
                Return ""
            End Try
            Dim value As Object = Nothing
            If builder.TryGetValue(key, value) AndAlso value IsNot Nothing Then Return value.ToString().Trim()
            Return ""
        End Function

        Public Sub Open()
            If mState <> ConnectionState.Closed Then
                Throw New InvalidOperationException("The connection was not closed. The connection's current state is open.")
            End If
            Dim prov As String = Provider
            If prov = "" Then
                Throw New ArgumentException("An OLE DB Provider was not specified in the ConnectionString.  An example would be, 'Provider=SQLOLEDB;'.")
            End If
            If Not (prov.StartsWith("Microsoft.Jet.OLEDB.", StringComparison.OrdinalIgnoreCase) OrElse prov.StartsWith("Microsoft.ACE.OLEDB.", StringComparison.OrdinalIgnoreCase)) Then
                Throw New InvalidOperationException("The '" & prov & "' provider is not registered on the local machine.")
            End If
            Dim source As String = DataSource
            If source = "" Then Throw New InvalidOperationException("Data Source is missing from the connection string.")
            If IsText Then
                If Not Directory.Exists(source) Then Throw New InvalidOperationException("'" & source & "' is not a valid path.")
            Else
                ' SQLite makes the file when it is missing (the folder must exist). WAL lets readers
                ' and one writer on the same file work side by side, as Jet's page locks do; every
                ' connection must ask for it, else Mono.Data.Sqlite switches the file back.
                Dim connection As New SqliteConnection("Data Source=" & source & ";Version=3;Journal Mode=Wal")
                connection.Open()
                Using pragma As SqliteCommand = connection.CreateCommand()
                    ' Wait up to 30 s for a lock held by another connection.
                    pragma.CommandText = "PRAGMA busy_timeout=30000"
                    pragma.ExecuteNonQuery()
                End Using
                Sqlite = connection
            End If
            mState = ConnectionState.Open
        End Sub

        Public Sub Close()
            If Sqlite IsNot Nothing Then
                Sqlite.Close()
                Sqlite.Dispose()
                Sqlite = Nothing
            End If
            mState = ConnectionState.Closed
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        ''' <summary>
        ''' The "tables" collection: TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME and TABLE_TYPE
        ''' ("TABLE", "VIEW" or "SYSTEM TABLE"). restrictionValues(2) is a table name and
        ''' restrictionValues(3) a table type; Nothing means any.
        ''' </summary>
        Public Function GetSchema(ByVal collectionName As String, ByVal restrictionValues As String()) As DataTable
            If mState <> ConnectionState.Open Then Throw New InvalidOperationException("Invalid operation. The connection is closed.")
            If Not String.Equals(collectionName, "tables", StringComparison.OrdinalIgnoreCase) Then
                Throw New ArgumentException("The requested collection (" & collectionName & ") is not defined.")
            End If
            Dim table As New DataTable("Tables")
            table.Columns.Add("TABLE_CATALOG", GetType(String))
            table.Columns.Add("TABLE_SCHEMA", GetType(String))
            table.Columns.Add("TABLE_NAME", GetType(String))
            table.Columns.Add("TABLE_TYPE", GetType(String))
            Dim names As New List(Of String()) ' name, type
            If IsText Then
                For Each file As String In Directory.GetFiles(DataSource)
                    Dim ext As String = Path.GetExtension(file).ToLowerInvariant()
                    If ext = ".txt" OrElse ext = ".csv" OrElse ext = ".tab" OrElse ext = ".asc" Then
                        names.Add(New String() {Path.GetFileName(file).Replace("."c, "#"c), "TABLE"})
                    End If
                Next
            Else
                SyncLock SyncRoot
                    Using command As SqliteCommand = Sqlite.CreateCommand()
                        command.CommandText = "SELECT name, type FROM sqlite_master WHERE type IN ('table','view') ORDER BY name"
                        Using reader As SqliteDataReader = command.ExecuteReader()
                            While reader.Read()
                                Dim name As String = reader.GetString(0)
                                Dim type As String = If(reader.GetString(1) = "view", "VIEW", "TABLE")
                                If name.StartsWith("sqlite_", StringComparison.OrdinalIgnoreCase) Then type = "SYSTEM TABLE"
                                names.Add(New String() {name, type})
                            End While
                        End Using
                    End Using
                End SyncLock
            End If
            Dim wantName As String = Nothing, wantType As String = Nothing
            If restrictionValues IsNot Nothing Then
                If restrictionValues.Length > 2 Then wantName = restrictionValues(2)
                If restrictionValues.Length > 3 Then wantType = restrictionValues(3)
            End If
            For Each entry As String() In names
                If wantName IsNot Nothing AndAlso Not String.Equals(entry(0), wantName, StringComparison.OrdinalIgnoreCase) Then Continue For
                If wantType IsNot Nothing AndAlso Not String.Equals(entry(1), wantType, StringComparison.OrdinalIgnoreCase) Then Continue For
                table.Rows.Add(DBNull.Value, DBNull.Value, entry(0), entry(1))
            Next
            table.AcceptChanges()
            Return table
        End Function
    End Class

End Namespace
