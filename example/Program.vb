Imports eTimeTrackLiteLibrary.Data.Master

''' <summary>
''' Does what a caller of the library does: saves the DB settings, creates the database from the
''' shipped schema when the file is missing (the installer's part), then calls a few jobs and
''' prints what came back. Usage: example [database file]
''' </summary>
Module Program
    Sub Main(ByVal args() As String)
        Dim strFile As String = If(args.Length > 0, args(0), Path.Combine(Path.GetTempPath(), "eTimeTrackLite-example.mdb"))
        Dim objError As New ErrorObj
        Dim blnNew As Boolean = Not File.Exists(strFile)
        SettingsManagement.SaveDBSettings("MS Access", strFile, "False", "", objError)
        If blnNew Then CreateDatabase()

        Dim objCompany As New Company With {.CompanyFName = "Example Works " & Now.ToString("HHmmss"), .CompanySName = "EW" & Now.ToString("HHmmss"),
            .Address = "1 Main Street", .IsVisible = True, .CompanyeMail = "office@example.com", .CompanyWebsite = "www.example.com"}
        CompanyManagement.AddCompany(objCompany, 1, objError)
        Console.WriteLine("AddCompany: id " & objCompany.CompanyId & If(objError.Message = "", "", " (" & objError.Message & ")"))

        Dim objUser As New eTimeTrackLiteLibrary.Data.Admin.User
        CompanyManagement.GetAllCompanies(objUser, objError)
        Dim dvCompanies As DataView = Nothing
        CompanyManagement.GetCompanyDetails(dvCompanies, True, objUser.CompanyIdList, objError)
        For Each drvCompany As DataRowView In dvCompanies
            Console.WriteLine("Company " & drvCompany("CompanyId") & ": " & drvCompany("CompanyFName") & " (" & drvCompany("CompanySName") & ")")
        Next
    End Sub

    ''' <summary>Runs the schema script statement by statement through the library's connection.</summary>
    Private Sub CreateDatabase()
        Dim objCommandType As Type = GetType(DatabaseConnection).Assembly.GetType("System.Data.OleDb.OleDbCommand")
        If objCommandType Is Nothing Then objCommandType = Type.GetType("System.Data.OleDb.OleDbCommand, System.Data")
        Dim sbStatement As New Text.StringBuilder
        For Each strLine As String In File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Database", "eTimeTrackLite.sql"))
            If strLine.Trim() = "" OrElse strLine.TrimStart().StartsWith("--") Then Continue For
            sbStatement.AppendLine(strLine.TrimEnd().TrimEnd(";"c))
            If strLine.TrimEnd().EndsWith(";") Then
                DatabaseConnection.MyExecuteNonQuery(Activator.CreateInstance(objCommandType, sbStatement.ToString()))
                sbStatement.Clear()
            End If
        Next
        DatabaseConnection.UnloadDB(True)
    End Sub
End Module
