' Stand-in for the OLE DB provider (System.Data.OleDb), compiled into the library off Windows only.
' It is not the real provider: each statement runs on SQLite through Mono.Data.Sqlite, the
' connection string's "Data Source" being the database file (see JetSqlite.vb).

Namespace Global.System.Data.OleDb

    Public Class OleDbDataAdapter
        Public Sub New()
        End Sub

        Public Sub New(ByVal selectCommand As OleDbCommand)
            Me.SelectCommand = selectCommand
        End Sub

        Public Property SelectCommand() As OleDbCommand

        ''' <summary>Fills (or adds rows to) the DataSet's table "Table".</summary>
        Public Function Fill(ByVal dataSet As DataSet) As Integer
            If dataSet.Tables.Contains("Table") Then Return Fill(dataSet.Tables("Table"))
            Dim table As New DataTable("Table")
            Dim count As Integer = Fill(table)
            dataSet.Tables.Add(table)
            Return count
        End Function

        ''' <summary>
        ''' Adds the rows of the select to the table, adding the columns it lacks; a closed
        ''' connection is opened for the fill and closed again.
        ''' </summary>
        Public Function Fill(ByVal dataTable As DataTable) As Integer
            If SelectCommand Is Nothing Then Throw New InvalidOperationException("The SelectCommand property has not been initialized before calling 'Fill'.")
            Dim connection As OleDbConnection = SelectCommand.Connection
            Dim opened As Boolean = False
            If connection IsNot Nothing AndAlso connection.State = ConnectionState.Closed Then
                connection.Open()
                opened = True
            End If
            Try
                Dim affected As Integer
                Dim result As DataTable = JetSqlite.Run(SelectCommand, "Fill", True, affected)
                Dim map(result.Columns.Count - 1) As Integer
                For i As Integer = 0 To result.Columns.Count - 1
                    Dim source As DataColumn = result.Columns(i)
                    Dim index As Integer = dataTable.Columns.IndexOf(source.ColumnName)
                    If index < 0 Then
                        dataTable.Columns.Add(source.ColumnName, source.DataType)
                        index = dataTable.Columns.Count - 1
                    End If
                    map(i) = index
                Next
                dataTable.BeginLoadData()
                For Each row As DataRow In result.Rows
                    Dim values(dataTable.Columns.Count - 1) As Object
                    For i As Integer = 0 To map.Length - 1
                        values(map(i)) = row(i)
                    Next
                    dataTable.LoadDataRow(values, True)
                Next
                dataTable.EndLoadData()
                Return result.Rows.Count
            Finally
                If opened Then connection.Close()
            End Try
        End Function

        Public Sub Dispose()
        End Sub
    End Class

End Namespace
