' Stand-in for the OLE DB provider (System.Data.OleDb), compiled into the library off Windows only.
' It is not the real provider: each statement runs on SQLite through Mono.Data.Sqlite, the
' connection string's "Data Source" being the database file (see JetSqlite.vb).

Namespace Global.System.Data.OleDb

    ''' <summary>Walks the rows that ExecuteReader read, typed as Jet types them.</summary>
    Public Class OleDbDataReader
        Private ReadOnly mTable As DataTable
        Private mPosition As Integer = -1
        Private mClosed As Boolean

        Friend Sub New(ByVal table As DataTable)
            mTable = table
        End Sub

        Public Function Read() As Boolean
            If mClosed Then Throw New InvalidOperationException("Invalid attempt to call Read when reader is closed.")
            If mPosition < mTable.Rows.Count Then mPosition += 1
            Return mPosition < mTable.Rows.Count
        End Function

        Private ReadOnly Property Row() As DataRow
            Get
                If mClosed Then Throw New InvalidOperationException("Invalid attempt to read when reader is closed.")
                If mPosition < 0 OrElse mPosition >= mTable.Rows.Count Then
                    Throw New InvalidOperationException("No data exists for the row/column.")
                End If
                Return mTable.Rows(mPosition)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Dim index As Integer = mTable.Columns.IndexOf(name)
                If index < 0 Then Throw New IndexOutOfRangeException(name)
                Return Row(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return Row(ordinal)
            End Get
        End Property

        Public Sub Close()
            mClosed = True
        End Sub
    End Class

End Namespace
