' Stand-in for the OLE DB provider (System.Data.OleDb), compiled into the library off Windows only.
' It is not the real provider: each statement runs on SQLite through Mono.Data.Sqlite, the
' connection string's "Data Source" being the database file (see JetSqlite.vb).

Namespace Global.System.Data.OleDb

    Public Class OleDbCommand
        Private mCommandText As String = ""
        Private ReadOnly mParameters As New OleDbParameterCollection()

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String)
            CommandText = cmdText
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        Public Property CommandText() As String
            Get
                Return mCommandText
            End Get
            Set(ByVal value As String)
                mCommandText = If(value, "")
            End Set
        End Property

        ''' <summary>Kept for the callers; every command runs as text.</summary>
        Public Property CommandType() As CommandType = CommandType.Text

        ''' <summary>Kept for the callers; locks are waited for by the connection's busy timeout.</summary>
        Public Property CommandTimeout() As Integer = 30

        Public Property Connection() As OleDbConnection

        Public ReadOnly Property Parameters() As OleDbParameterCollection
            Get
                Return mParameters
            End Get
        End Property

        ''' <summary>Rows changed by an INSERT, UPDATE or DELETE.</summary>
        Public Function ExecuteNonQuery() As Integer
            Dim affected As Integer
            JetSqlite.Run(Me, "ExecuteNonQuery", False, affected)
            Return affected
        End Function

        ''' <summary>First column of the first row, or Nothing when there is no row.</summary>
        Public Function ExecuteScalar() As Object
            Dim affected As Integer
            Dim table As DataTable = JetSqlite.Run(Me, "ExecuteScalar", True, affected)
            If table.Rows.Count = 0 OrElse table.Columns.Count = 0 Then Return Nothing
            Return table.Rows(0)(0)
        End Function

        ''' <summary>All rows are read at once; the reader then walks them.</summary>
        Public Function ExecuteReader() As OleDbDataReader
            Dim affected As Integer
            Dim table As DataTable = JetSqlite.Run(Me, "ExecuteReader", True, affected)
            Return New OleDbDataReader(table)
        End Function

        Public Sub Dispose()
        End Sub
    End Class

    ''' <summary>The "?" parameters of a command, bound in the order they were added.</summary>
    Public Class OleDbParameterCollection
        Private ReadOnly mItems As New List(Of OleDbParameter)

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As OleDbParameter
            Dim parameter As New OleDbParameter(parameterName, value)
            mItems.Add(parameter)
            Return parameter
        End Function

        Public Function Add(ByVal parameterName As String, ByVal oleDbType As OleDbType) As OleDbParameter
            Dim parameter As New OleDbParameter(parameterName, Nothing)
            parameter.OleDbType = oleDbType
            mItems.Add(parameter)
            Return parameter
        End Function

        Public Function Add(ByVal parameterName As String, ByVal oleDbType As OleDbType, ByVal size As Integer) As OleDbParameter
            Dim parameter As OleDbParameter = Add(parameterName, oleDbType)
            parameter.Size = size
            Return parameter
        End Function

        Public Sub Clear()
            mItems.Clear()
        End Sub

        Default Public ReadOnly Property Item(ByVal parameterName As String) As OleDbParameter
            Get
                For Each parameter As OleDbParameter In mItems
                    If String.Equals(parameter.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase) Then Return parameter
                Next
                Throw New IndexOutOfRangeException("An OleDbParameter with ParameterName '" & parameterName & "' is not contained by this OleDbParameterCollection.")
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return mItems.Count
            End Get
        End Property

        Friend ReadOnly Property Items() As List(Of OleDbParameter)
            Get
                Return mItems
            End Get
        End Property
    End Class

    Public Class OleDbParameter
        Private mOleDbType As OleDbType
        Private mTypeSet As Boolean

        Friend Sub New(ByVal parameterName As String, ByVal value As Object)
            Me.ParameterName = parameterName
            Me.Value = value
        End Sub

        Public Property Value() As Object
        Friend Property ParameterName() As String
        ''' <summary>Longer text values are cut to this length, as the provider does.</summary>
        Friend Property Size() As Integer

        Friend Property OleDbType() As OleDbType
            Get
                Return mOleDbType
            End Get
            Set(ByVal value As OleDbType)
                mOleDbType = value
                mTypeSet = True
            End Set
        End Property

        ''' <summary>True when the caller gave the type (Add with a type); else it follows Value.</summary>
        Friend ReadOnly Property TypeSet() As Boolean
            Get
                Return mTypeSet
            End Get
        End Property
    End Class

    ''' <summary>The OLE DB types the callers name (values as in the real enum).</summary>
    Public Enum OleDbType
        [Integer] = 3
        [Date] = 7
        DBTimeStamp = 135
        VarChar = 200
        LongVarChar = 201
        LongVarWChar = 203
        LongVarBinary = 205
    End Enum

End Namespace
