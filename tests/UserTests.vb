Imports eTimeTrackLiteLibrary.Data.Admin
Imports eTimeTrackLiteLibrary.Utilities

' Users, permissions, login.
Public Class UserTests
    Private Shared Function NewCompanyId() As Integer
        ' Each test builds a fresh database and test parallelization is disabled for the assembly,
        ' so max(CompanyId) is the row just inserted.
        Execute("insert into Companies(CompanyFName,CompanySName,CompanyeMail) values('Acme Limited','Acme','info@acme.example')")
        Return CInt(Query("select max(CompanyId) from Companies").Rows(0)(0))
    End Function

    ''' <summary>
    ''' The password is encrypted with EncryptPassword, as Login does, so the two forms match.
    ''' NewUser("clerk","secret",id,5,9) gives company list {id} and permission list {5,9}.
    ''' </summary>
    Private Shared Function NewUser(ByVal strLogin As String, ByVal strPassword As String, ByVal CompanyId As Integer, ByVal ParamArray Permissions() As Integer) As User
        Dim objUser As New User
        objUser.Login = strLogin
        objUser.Password = EncryptPassword.getEncryptedPassword(strPassword)
        objUser.RoleName = "Clerk"
        objUser.C1Email = strLogin & "@acme.example"
        objUser.CompanyList = New ArrayList From {CompanyId}
        objUser.PermissionList = New ArrayList(Permissions)
        Return objUser
    End Function

    Private Shared Function Login(ByVal strLogin As String, ByVal strPassword As String) As User
        Dim objLogin As New User With {.Login = strLogin, .Password = EncryptPassword.getEncryptedPassword(strPassword)}
        Dim objError As New ErrorObj
        ' GetLoginDetails fills the passed User. A wrong password reports no error and shows only
        ' as UserId 0 with no permission list.
        UserManagement.GetLoginDetails(objLogin, objError)
        Assert.Equal("", objError.Message)
        Return objLogin
    End Function

    <Fact>
    Public Sub AddsLogsInListsUpdatesAndDeletesUsers()
        NewDatabase()
        Dim CompanyId As Integer = NewCompanyId()
        Dim objError As New ErrorObj
        Dim objUser As User = NewUser("clerk", "secret", CompanyId, 5, 9)
        UserManagement.AddUser(objUser, objError)
        Assert.Equal("", objError.Message)
        ' AddUser writes the new row's id back into the passed User.
        Assert.True(objUser.UserId > 0)

        Dim objLogin As User = Login("clerk", "secret")
        Assert.Equal(objUser.UserId, objLogin.UserId)
        Assert.Equal("Clerk", objLogin.RoleName)
        ' After login the company and permission ids come back as comma-joined strings, with the
        ' permission names in the same order.
        Assert.Equal(CStr(CompanyId), objLogin.CompanyIdList)
        Assert.Equal("5,9", objLogin.PermissionIdList)
        Assert.Equal({"ManageEmployee", "ManageUser"}, objLogin.PermissionNameList.Cast(Of String)().ToArray())
        Dim objWrong As User = Login("clerk", "guess")
        Assert.Equal(0, objWrong.UserId)
        Assert.Null(objWrong.PermissionIdList)

        Dim dvUsers As DataView = Nothing
        UserManagement.GetUsersList(dvUsers, False, objError)
        Assert.Equal(1, dvUsers.Count)
        Assert.Equal("clerk", dvUsers(0)("LoginName"))
        ' The web lists: a row per company and permission, and a row per company.
        UserManagement.GetUsersListForWeb(dvUsers, False, objError)
        ' GetUsersListForWeb returns one row per company and permission, so the clerk's two
        ' permissions give the rows 5 and 9.
        Assert.Equal(New Integer() {5, 9}, dvUsers.Cast(Of DataRowView)().Select(Function(r) CInt(r("PermissionId"))).ToArray())
        UserManagement.GetUsersListForWeb1(dvUsers, False, objError)
        Assert.Equal(CompanyId, CInt(dvUsers(0)("CompanyId")))
        Assert.Equal(1, dvUsers.Count)
        ' A hidden user shows in the web lists only to a caller who may see hidden users.
        Dim objHidden As User = NewUser("auditor", "hidden", CompanyId, 5)
        objHidden.AccessInvisible = True
        UserManagement.AddUser(objHidden, objError)
        UserManagement.GetUsersListForWeb(dvUsers, False, objError)
        ' The count stays 2, so the hidden user's permission row is not listed when False is
        ' passed.
        Assert.Equal(2, dvUsers.Count)
        UserManagement.GetUsersListForWeb1(dvUsers, False, objError)
        ' GetUsersListForWeb1 returns one row per user and company: passing False leaves only the
        ' clerk, and passing True adds the hidden user.
        Assert.Equal(1, dvUsers.Count)
        UserManagement.GetUsersListForWeb1(dvUsers, True, objError)
        Assert.Equal(2, dvUsers.Count)
        ' The hidden user is removed so the later counts see only the clerk.
        UserManagement.DeleteUser(objHidden.UserId, objError)
        Dim dvPermissions As DataView = Nothing
        UserManagement.GetUsersPermissionsForWeb(dvPermissions, objError, CStr(objUser.UserId))
        Assert.Equal(New Integer() {5, 9}, dvPermissions.Cast(Of DataRowView)().Select(Function(r) CInt(r("PermissionId"))).ToArray())
        ' The C1 column carries the email set as C1Email.
        Assert.Equal("clerk@acme.example", dvPermissions(0)("C1"))

        ' The manager may change only the permissions and companies it holds itself.
        Dim objManager As New User With {.PermissionIdList = "5,9,12", .CompanyIdList = CStr(CompanyId)}
        Dim objChanged As User = NewUser("cashier", "other", CompanyId, 9, 12)
        ' Setting UserId makes the update target the clerk's row, while the login, password and
        ' permissions all change.
        objChanged.UserId = objUser.UserId
        UserManagement.UpdateUser(objChanged, objManager, objError)
        Assert.Equal("", objError.Message)
        Dim objRead As New User With {.UserId = objUser.UserId}
        UserManagement.GetUserDetails(objRead, objError)
        Assert.Equal("cashier", objRead.Login)
        ' PermissionList holds boxed integers, hence the comparison with an Object array.
        Assert.Equal(New Object() {9, 12}, objRead.PermissionList.ToArray())
        ' After the update, only the new login name and password log in.
        Assert.Equal(0, Login("clerk", "secret").UserId)
        Assert.Equal(objUser.UserId, Login("cashier", "other").UserId)

        UserManagement.DeleteUser(objUser.UserId, objError)
        Assert.Equal("", objError.Message)
        UserManagement.GetUsersList(dvUsers, False, objError)
        Assert.Equal(0, dvUsers.Count)
        Assert.Equal(0, Login("cashier", "other").UserId)
        ' Deleting the user also removes its UserPermissions rows.
        Assert.Equal(0, Query("select count(*) from UserPermissions").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub RefusesAnEmptyOrDuplicateLoginName()
        NewDatabase()
        Dim CompanyId As Integer = NewCompanyId()
        Dim objError As New ErrorObj
        ' A login name of a single space is refused as empty.
        UserManagement.AddUser(NewUser(" ", "secret", CompanyId), objError)
        Assert.Equal("Please enter Login Name.", objError.Message)
        objError = New ErrorObj
        Dim objFirst As User = NewUser("clerk", "secret", CompanyId)
        UserManagement.AddUser(objFirst, objError)
        Assert.Equal("", objError.Message)
        ' objError is not reset here, so the message comes from this duplicate alone.
        UserManagement.AddUser(NewUser("clerk", "other", CompanyId), objError)
        Assert.Equal("Login Name already exists.", objError.Message)
        Assert.Equal(1, Query("select count(*) from Users").Rows(0)(0))
        ' An update may keep its own login name.
        objError = New ErrorObj
        Dim objManager As New User With {.PermissionIdList = "0", .CompanyIdList = CStr(CompanyId)}
        ' Updating a user with its own unchanged login name must not count as a duplicate.
        UserManagement.UpdateUserWithoutPassword(objFirst, objManager, objError)
        Assert.Equal("", objError.Message)
    End Sub

    <Fact>
    Public Sub LoginMovesAPasswordToTheOtherCryptography()
        NewDatabase()
        Dim objError As New ErrorObj
        UserManagement.AddUser(NewUser("clerk", "secret", NewCompanyId()), objError)
        ' The flag is forced to 0 so the user looks not yet migrated.
        Execute("update Users set MigrateToOtherCryptography=0")
        Dim objCheck As New User With {.Login = "clerk"}
        UserManagement.CheckForMigratedToOtherCryptography(objCheck, objError)
        Assert.Equal(0, objCheck.MigrateToOtherCryptography)

        ' The caller logs in with the old form and hands the new form of the same password.
        Dim objLogin As New User With {.Login = "clerk", .Password = EncryptPassword.getEncryptedPassword("secret"), .NewPassword = "new-form"}
        ' Logging in with the old form while NewPassword is set stores NewPassword as the password
        ' and sets the migration flag to 1.
        UserManagement.GetLoginDetails(objLogin, objError)
        Assert.True(objLogin.UserId > 0)
        UserManagement.CheckForMigratedToOtherCryptography(objCheck, objError)
        Assert.Equal(1, objCheck.MigrateToOtherCryptography)
        Assert.Equal("new-form", Query("select LoginPassword from Users").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub EncryptedPasswordReadsBackAndDiffersByPassword()
        Dim strEncrypted As String = EncryptPassword.getEncryptedPassword("secret")
        ' getEncryptedPassword returns Base64 of the UTF-8 bytes of Encryption64.Encrypt(password,
        ' key). The test undoes each layer in reverse order to get the password back.
        Assert.Equal("secret", Encryption64.Decrypt(Text.Encoding.UTF8.GetString(Convert.FromBase64String(strEncrypted)), "ENCRYPTION_KEY"))
        ' The result is the same for the same input, which the stored-password comparison at login
        ' relies on.
        Assert.Equal(strEncrypted, EncryptPassword.getEncryptedPassword("secret"))
        Assert.NotEqual(strEncrypted, EncryptPassword.getEncryptedPassword("secreT"))
    End Sub
End Class
