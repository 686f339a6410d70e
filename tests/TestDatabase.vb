Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Does the installer's part for each test: points the library's DB settings at a new database
''' file in a temp folder and creates it from the shipped schema through the library's OLE DB path.
''' </summary>
Public Module TestDatabase
    Public Function NewDatabase() As String
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), "ettl-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strFolder)
        Dim strFile As String = Path.Combine(strFolder, "eTimeTrackLite1.mdb")
        Dim objError As New ErrorObj
        SettingsManagement.SaveDBSettings("MS Access", strFile, "False", "", objError)
        Assert.Equal("", objError.Message)
        Dim strSchema As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Database", "eTimeTrackLite.sql"))
        For Each strStatement As String In SplitStatements(strSchema)
            Execute(strStatement)
        Next
        DatabaseConnection.UnloadDB(True)
        Return strFile
    End Function

    ''' <summary>Runs one statement on the current database through DatabaseConnection.</summary>
    Public Sub Execute(ByVal strStatement As String)
        DatabaseConnection.MyExecuteNonQuery(NewCommand(strStatement))
    End Sub

    ''' <summary>Reads rows of the current database through DatabaseConnection.</summary>
    Public Function Query(ByVal strQuery As String) As DataTable
        Dim dt As New DataTable
        DatabaseConnection.MyTableFill(NewCommand(strQuery), dt)
        Return dt
    End Function

    ''' <summary>
    ''' The OLE DB command type the library was built with (the stand-in off Windows), so the
    ''' command is the one its members take.
    ''' </summary>
    Public Function NewCommand(ByVal strStatement As String) As Object
        Dim objType As Type = GetType(DatabaseConnection).Assembly.GetType("System.Data.OleDb.OleDbCommand")
        If objType Is Nothing Then objType = Type.GetType("System.Data.OleDb.OleDbCommand, System.Data")
        Return Activator.CreateInstance(objType, strStatement)
    End Function

    Public Function SplitStatements(ByVal strScript As String) As List(Of String)
        Dim lstStatements As New List(Of String)
        Dim sbStatement As New Text.StringBuilder
        For Each strLine As String In strScript.Split({vbLf}, StringSplitOptions.None)
            strLine = strLine.TrimEnd(ChrW(13), " "c)
            If strLine.TrimStart().StartsWith("--") OrElse strLine.Trim() = "" Then Continue For
            If strLine.EndsWith(";") Then
                sbStatement.AppendLine(strLine.Substring(0, strLine.Length - 1))
                lstStatements.Add(sbStatement.ToString())
                sbStatement.Clear()
            Else
                sbStatement.AppendLine(strLine)
            End If
        Next
        Return lstStatements
    End Function
End Module
