Imports eTimeTrackLiteLibrary.Data.Master

' Companies.
Public Class CompanyTests
    ''' <summary>
    ''' Builds an unsaved company whose short name is the given word and whose full name adds a
    ''' suffix. The e-mail and website are lowercase forms of the word.
    ''' </summary>
    Private Shared Function NewCompany(ByVal strName As String) As Company
        Dim objCompany As New Company
        objCompany.CompanyFName = strName & " Limited"
        objCompany.CompanySName = strName
        objCompany.Address = "1 Main Street"
        objCompany.IsVisible = True
        objCompany.CompanyeMail = "info@" & strName.ToLower & ".example"
        objCompany.CompanyWebsite = "www." & strName.ToLower & ".example"
        Return objCompany
    End Function

    <Fact>
    Public Sub AddsListsUpdatesAndDeletesCompanies()
        NewDatabase()
        Dim objError As New ErrorObj
        Dim objFirst As Company = NewCompany("Acme")
        Dim objSecond As Company = NewCompany("Globex")
        ' AddCompany writes each new CompanyId back onto the passed object, which the distinct-id
        ' check relies on. One ErrorObj is shared by both calls.
        CompanyManagement.AddCompany(objFirst, 1, objError)
        CompanyManagement.AddCompany(objSecond, 1, objError)
        Assert.Equal("", objError.Message)
        Assert.NotEqual(objFirst.CompanyId, objSecond.CompanyId)

        Dim objUser As New Data.Admin.User
        CompanyManagement.GetAllCompanies(objUser, objError)
        ' GetAllCompanies fills CompanyIdList with the ids joined by commas in insertion order.
        Assert.Equal(objFirst.CompanyId & "," & objSecond.CompanyId, objUser.CompanyIdList)
        Dim dvCompanies As DataView = Nothing
        ' The id list filters the details view, whose first row is the first company added.
        CompanyManagement.GetCompanyDetails(dvCompanies, True, objUser.CompanyIdList, objError)
        Assert.Equal(2, dvCompanies.Count)
        Assert.Equal("Acme Limited", dvCompanies(0)("CompanyFName"))

        objSecond.CompanyFName = "Globex Corporation"
        CompanyManagement.UpdateCompany(objSecond, objError)
        ' With no logo given, an MS Access database keeps the stored one and says so.
        Assert.Equal("Company updated Successfully.But can't clear logo.", objError.Message)
        ' A fresh ErrorObj is needed because the previous one still holds the update notice.
        objError = New ErrorObj
        Dim objRead As New Company With {.CompanyId = objSecond.CompanyId}
        CompanyManagement.GetCompanyDetailsById(objRead, objError)
        Assert.Equal("Globex Corporation", objRead.CompanyFName)
        Assert.Equal("info@globex.example", objRead.CompanyeMail)

        ' Deletion is soft: the company leaves the id list, but its row stays with a prefix added
        ' to its short name.
        CompanyManagement.DeleteCompany(objFirst.CompanyId, objError)
        Assert.Equal("", objError.Message)
        objUser = New Data.Admin.User
        CompanyManagement.GetAllCompanies(objUser, objError)
        Assert.Equal(CStr(objSecond.CompanyId), objUser.CompanyIdList)
        Assert.Equal("del_Acme", Query("select CompanySName from Companies where CompanyId=" & objFirst.CompanyId).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub RefusesEmptyDuplicateAndSpecialNames()
        NewDatabase()
        Dim objError As New ErrorObj
        Dim objNoName As Company = NewCompany("Initech")
        ' A name of only whitespace counts as missing.
        objNoName.CompanyFName = " "
        Assert.Equal("Please enter Company Name.", CompanyManagement.ValidateCompany(objNoName))
        CompanyManagement.AddCompany(NewCompany("Acme"), 1, objError)
        ' Adding the same names again is refused through objError.
        CompanyManagement.AddCompany(NewCompany("Acme"), 1, objError)
        Assert.Equal("Company Name or Short Name already exists.", objError.Message)
        ' A slash in the name fails validation with a special-characters message.
        Assert.StartsWith("Special characters", CompanyManagement.ValidateCompany(NewCompany("Ac/me")))
    End Sub
End Class
