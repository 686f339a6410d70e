Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Admin

Imports System.Management

Namespace Manage
Partial Public Class UserManagement
    Inherits DatabaseConnection

#Region "Admin UserManagement Functions"

    ''' <summary>
    ''' Creates, changes, soft-deletes and reads user accounts in the Users table, along with each
    ''' user's links in UserCompanies and UserPermissions, and runs the database upgrade steps in a
    ''' fixed order. Most methods open the shared connection with setupDB, send OLE DB commands
    ''' through the inherited helpers, and close it with UnloadDB(False) in a Finally block. They
    ''' report failures as text in the ByRef ErrorObj instead of throwing, so callers must check its
    ''' Message. The write methods first run ValidateUser and stop if it returns any text. Updates
    ''' remove only the links that the logged-in user's id lists cover, then re-add every link the
    ''' edited user holds. AutoUpdateProductVersion has no Try block, so an exception from any step
    ''' goes straight to its caller.
    ''' </summary>
    Public Shared Sub AddUser(ByRef objUser As Data.Admin.User, ByRef objError As Data.Common.ErrorObj)
        ' ValidateUser returns error text, and an empty string means the user is valid. Any other
        ' text is passed back through objError and nothing is written.
        objError.Message = UserManagement.ValidateUser(objUser)
        If objError.Message <> "" Then
            Exit Sub
        End If
        Try
            setupDB()
            ' Single quotes are doubled so a value cannot end the SQL literal early. For example,
            ' O'Neil becomes O''Neil. The role is trimmed after escaping.
            Dim strRoleName As String = objUser.RoleName.Replace("'", "''")

            ' The Boolean flags go through CInt, so True is stored as -1 and False as 0. TwoFactor
            ' is added in its own string form.
            Dim objCmd As New OleDbCommand("Insert into Users(LoginName,LoginPassword,Role,IsAdmin,AccessI,C1,IsWebAPI,TwoFactor) values('" & Replace(Trim(objUser.Login), "'", "''") & "','" & Replace(objUser.Password, "'", "''") & "','" & Trim(strRoleName) & "','" & CInt(objUser.IsAdmin) & "','" & CInt(objUser.AccessInvisible) & "','" & Replace(objUser.C1Email, "'", "''") & "','" & CInt(objUser.ISWebAPI) & "','" & objUser.TwoFactor & "')")
            MyExecuteNonQuery(objCmd)
            ' The new row's id is read back as the highest UserId in the table just after the
            ' insert.
            Dim objUserCmd As New OleDbCommand("Select max(UserId) as UserId From Users")
            Dim dt As New DataTable
            MyTableFill(objUserCmd, dt)
            ' If no row comes back, objUser.UserId keeps the value it came in with, and the link
            ' inserts below use that value.
            If dt.Rows.Count > 0 Then
                objUser.UserId = dt.Rows(0)("UserId")
            End If
            Dim i As Integer = 0

            ' One insert runs per company id, so an empty CompanyList adds no links. Each id is
            ' written as a quoted literal.
            While i < objUser.CompanyList.Count
                Dim ObjCmdCompnies As New OleDbCommand("Insert into UserCompanies(UserId,CompanyId) values('" & objUser.UserId & "','" & objUser.CompanyList(i) & "')")
                MyExecuteNonQuery(ObjCmdCompnies)
                i = i + 1
            End While

            i = 0

            ' Permission links are added the same way as company links, one insert per id in
            ' PermissionList.
            While i < objUser.PermissionList.Count
                Dim ObjCmd44 As New OleDbCommand("Insert into UserPermissions(UserId,PermissionId) values('" & objUser.UserId & "','" & objUser.PermissionList(i) & "')")
                MyExecuteNonQuery(ObjCmd44)
                i = i + 1
            End While

        Catch ex As Exception
            ' No transaction wraps these commands. If a link insert fails, the user row and any
            ' earlier links stay in place, and only the message comes back.
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Overwrites every column of the user row, including the password, then rebuilds the links.
    ''' objLoginUser decides which of the existing links are removed first.
    ''' </summary>
    Public Shared Sub UpdateUser(ByRef objUser As Data.Admin.User, ByVal objLoginUser As User, ByRef objError As Data.Common.ErrorObj)

        objError.Message = UserManagement.ValidateUser(objUser)
        If objError.Message <> "" Then
            Exit Sub
        End If

        Try

            setupDB()
            Dim strRoleName As String = objUser.RoleName.Replace("'", "''")

            ' UserId is added without quotes, so it must be numeric for the WHERE clause to parse.
            Dim ObjCm As New OleDbCommand("Update Users set LoginName='" & Replace(Trim(objUser.Login), "'", "''") & "',LoginPassword='" & Replace(objUser.Password, "'", "''") & "',Role='" & Trim(strRoleName) & "',IsAdmin='" & CInt(objUser.IsAdmin) & "',AccessI='" & CInt(objUser.AccessInvisible) & "',C1='" & Replace(objUser.C1Email, "'", "''") & "',IsWebAPI='" & objUser.ISWebAPI & "', TwoFactor='" & objUser.TwoFactor & "' where UserId=  " & objUser.UserId & "")
            MyExecuteNonQuery(ObjCm)

            ' PermissionIdList is placed as-is inside IN(...), so it must be a comma-separated id
            ' string. Example: the user holds 1, 2 and 9, and the list is "1,2,5". Then 1 and 2
            ' are deleted and 9 is kept. The loop below then inserts every id in
            ' objUser.PermissionList.
            Dim ObjCmd33 As New OleDbCommand("Delete From UserPermissions where UserId=  " & objUser.UserId & " and PermissionId In(" & objLoginUser.PermissionIdList & ")")
            MyExecuteNonQuery(ObjCmd33)

            ' Company links use the same scoping as permissions. Only companies listed in the
            ' login user's CompanyIdList are removed before the re-insert.
            Dim ObjCmd34 As New OleDbCommand("Delete From UserCompanies where UserId=  " & objUser.UserId & " and CompanyId In(" & objLoginUser.CompanyIdList & ")")
            MyExecuteNonQuery(ObjCmd34)

            Dim i As Integer = 0

            ' Every company in the edited user's list is inserted again after the scoped delete.
            While i < objUser.CompanyList.Count
                Dim ObjCmdCompnies As New OleDbCommand("Insert into UserCompanies(UserId,CompanyId) values('" & objUser.UserId & "','" & objUser.CompanyList(i) & "')")
                MyExecuteNonQuery(ObjCmdCompnies)
                i = i + 1
            End While

            i = 0
            While i < objUser.PermissionList.Count
                Dim ObjCmd44 As New OleDbCommand("Insert into UserPermissions(UserId,PermissionId) values('" & objUser.UserId & "','" & objUser.PermissionList(i) & "')")
                MyExecuteNonQuery(ObjCmd44)
                i = i + 1

            End While
        Catch ex As Exception
            ' A failure here can leave the row already updated while its links are only partly
            ' rebuilt.
            objError.Message = ex.Message

        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Works like UpdateUser, except that LoginPassword is not in the SET list, so the stored
    ''' password stays unchanged.
    ''' </summary>
    Public Shared Sub UpdateUserWithoutPassword(ByRef objUser As Data.Admin.User, ByVal objLoginUser As User, ByRef objError As Data.Common.ErrorObj)

        objError.Message = UserManagement.ValidateUser(objUser)
        If objError.Message <> "" Then
            Exit Sub
        End If

        Try

            setupDB()
            Dim strRoleName As String = objUser.RoleName.Replace("'", "''")

            Dim ObjCm As New OleDbCommand("Update Users set LoginName='" & Replace(Trim(objUser.Login), "'", "''") & "',Role='" & Trim(strRoleName) & "',IsAdmin='" & CInt(objUser.IsAdmin) & "',AccessI='" & CInt(objUser.AccessInvisible) & "',C1='" & Replace(objUser.C1Email, "'", "''") & "',IsWebAPI='" & objUser.ISWebAPI & "', TwoFactor='" & objUser.TwoFactor & "' where UserId=  " & objUser.UserId & "")
            MyExecuteNonQuery(ObjCm)

            ' Permission links are removed within the login user's scope, as in UpdateUser.
            Dim ObjCmd33 As New OleDbCommand("Delete From UserPermissions where UserId=  " & objUser.UserId & " and PermissionId In(" & objLoginUser.PermissionIdList & ")")
            MyExecuteNonQuery(ObjCmd33)

            Dim ObjCmd34 As New OleDbCommand("Delete From UserCompanies where UserId=  " & objUser.UserId & " and CompanyId In(" & objLoginUser.CompanyIdList & ")")
            MyExecuteNonQuery(ObjCmd34)

            Dim i As Integer = 0

            While i < objUser.CompanyList.Count
                Dim ObjCmdCompnies As New OleDbCommand("Insert into UserCompanies(UserId,CompanyId) values('" & objUser.UserId & "','" & objUser.CompanyList(i) & "')")
                MyExecuteNonQuery(ObjCmdCompnies)
                i = i + 1
            End While

            i = 0
            While i < objUser.PermissionList.Count
                Dim ObjCmd44 As New OleDbCommand("Insert into UserPermissions(UserId,PermissionId) values('" & objUser.UserId & "','" & objUser.PermissionList(i) & "')")
                MyExecuteNonQuery(ObjCmd44)
                i = i + 1

            End While
        Catch ex As Exception
            objError.Message = ex.Message

        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Link rows are deleted outright, but the user row is kept. It is marked RecordStatus=0, which
    ''' the list queries filter out, and its login gets a del_ prefix. For example, jsmith becomes
    ''' del_jsmith. The links go first, then the row is marked.
    ''' </summary>
    Public Shared Sub DeleteUser(ByRef UserId As Integer, ByRef objError As Data.Common.ErrorObj)
        Try
            setupDB()
            Dim ObjCommnad As New OleDbCommand("Delete From UserPermissions where UserId= " & CInt(UserId) & "")
            MyExecuteNonQuery(ObjCommnad)
            Dim ObjCmd As New OleDbCommand("Delete From UserCompanies where UserId=  " & CInt(UserId) & "")
            MyExecuteNonQuery(ObjCmd)
            Dim cmd As New OleDbCommand("Update Users set RecordStatus=0 , LoginName= 'del_'+ LoginName where UserId= " & CInt(UserId) & "")
            MyExecuteNonQuery(cmd)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Returns active users as the default view of the first filled table. When AccessI is False,
    ''' only rows with AccessI=0 are kept. When it is True, every active user is returned.
    ''' </summary>
    Public Shared Sub GetUsersList(ByRef ObjDataview As System.Data.DataView, ByVal AccessI As Boolean, ByRef objError As Data.Common.ErrorObj)
        Try
            setupDB()
            Dim ObjCmd As New OleDbCommand
            If AccessI = False Then
                ObjCmd.CommandText = "select * from Users where RecordStatus=1 and AccessI=0 order by LoginName "
            Else
                ObjCmd.CommandText = "select * from Users where RecordStatus=1 order by LoginName"
            End If
            Dim ds As New DataSet

            ' MyFill fills the DataSet on the shared connection.
            MyFill(ObjCmd, ds)
            Dim Dataview As DataView = ds.Tables(0).DefaultView
            ' On failure this line is skipped, so ObjDataview keeps the value the caller passed
            ' in.
            ObjDataview = Dataview
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Builds its own adapter on objOLEConnection instead of using MyFill. Both outer joins
    ''' multiply the rows. A user with 2 companies and 3 permissions appears 2×3 = 6 times. A user
    ''' with no links appears once, with null CompanyId and PermissionId.
    ''' </summary>
    Public Shared Sub GetUsersListForWeb(ByRef ObjDataview As System.Data.DataView, ByVal AccessI As Boolean, ByRef objError As Data.Common.ErrorObj)
        Try
            setupDB()
            Dim ObjCmd As New OleDbCommand
            Dim DA As New OleDbDataAdapter
            ObjCmd.Connection = objOLEConnection
            ObjCmd.CommandType = CommandType.Text
            If AccessI = False Then
                ObjCmd.CommandText = "SELECT Users.UserId, LoginName, LoginPassword, Role, IsAdmin, AccessI, RecordStatus, UserCompanies.CompanyId, UserPermissions.PermissionId FROM (Users left outer JOIN UserCompanies ON Users.UserId = UserCompanies.UserId) left outer JOIN UserPermissions ON Users.UserId = UserPermissions.UserId where RecordStatus=1 and AccessI=0 order by LoginName"
            Else
                ObjCmd.CommandText = "SELECT Users.UserId, LoginName, LoginPassword, Role, IsAdmin, AccessI, RecordStatus, UserCompanies.CompanyId, UserPermissions.PermissionId FROM (Users left outer JOIN UserCompanies ON Users.UserId = UserCompanies.UserId) left outer JOIN UserPermissions ON Users.UserId = UserPermissions.UserId where RecordStatus=1 order by LoginName"
            End If
            DA.SelectCommand = ObjCmd
            Dim ds As New DataSet
            DA.Fill(ds)
            Dim Dataview As DataView = ds.Tables(0).DefaultView
            ObjDataview = Dataview
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Joins only UserCompanies, so there is one row per company. A user with no companies gets a
    ''' single row with a null CompanyId. IsWebAPI and TwoFactor are added to the columns.
    ''' </summary>
    Public Shared Sub GetUsersListForWeb1(ByRef ObjDataview As System.Data.DataView, ByVal AccessI As Boolean, ByRef objError As Data.Common.ErrorObj)
        Try
            setupDB()
            Dim ObjCmd As New OleDbCommand
            Dim DA As New OleDbDataAdapter
            ObjCmd.Connection = objOLEConnection
            ObjCmd.CommandType = CommandType.Text
            If AccessI = False Then
                ObjCmd.CommandText = "SELECT Users.UserId, LoginName, LoginPassword, Role, IsAdmin, AccessI, RecordStatus, UserCompanies.CompanyId,Users.IsWebAPI,Users.TwoFactor FROM (Users left outer JOIN UserCompanies ON Users.UserId = UserCompanies.UserId) where RecordStatus=1 and AccessI=0 order by LoginName"
            Else
                ObjCmd.CommandText = "SELECT Users.UserId, LoginName, LoginPassword, Role, IsAdmin, AccessI, RecordStatus, UserCompanies.CompanyId,Users.IsWebAPI,Users.TwoFactor FROM (Users left outer JOIN UserCompanies ON Users.UserId = UserCompanies.UserId) where RecordStatus=1 order by LoginName"
            End If
            DA.SelectCommand = ObjCmd
            Dim ds As New DataSet
            DA.Fill(ds)
            Dim Dataview As DataView = ds.Tables(0).DefaultView
            ObjDataview = Dataview
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Returns one row per permission of a single active user, ordered by PermissionId. A user with
    ''' no permissions gets one row with a null PermissionId. An inactive or missing user gets no
    ''' rows.
    ''' </summary>
    Public Shared Sub GetUsersPermissionsForWeb(ByRef ObjDataview As System.Data.DataView, ByRef objError As Data.Common.ErrorObj, ByVal UserId As String)
        Try
            setupDB()
            Dim ObjCmd As New OleDbCommand
            Dim DA As New OleDbDataAdapter
            ObjCmd.Connection = objOLEConnection
            ObjCmd.CommandType = CommandType.Text
            ObjCmd.CommandText = "SELECT Users.UserId, LoginName, LoginPassword, Role, IsAdmin, AccessI, RecordStatus,UserPermissions.PermissionId,Users.C1,Users.IsWebAPI,Users.TwoFactor FROM Users left outer JOIN UserPermissions ON Users.UserId = UserPermissions.UserId where Users.UserId=? and RecordStatus=1 order by UserPermissions.PermissionId"
            ' OLE DB binds parameters by position, so "?" is only a placeholder name. CInt throws
            ' on a non-numeric UserId, and that failure lands in the Catch.
            ObjCmd.Parameters.AddWithValue("?", CInt(UserId))
            DA.SelectCommand = ObjCmd
            Dim ds As New DataSet
            DA.Fill(ds)
            Dim Dataview As DataView = ds.Tables(0).DefaultView
            ObjDataview = Dataview
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Fills ObjUser using its UserId. The row's fields are copied first, then PermissionList and
    ''' CompanyList are rebuilt as ArrayLists of Integer. If no row matches, the scalar fields keep
    ''' their old values, but both lists are still replaced, empty when there are no links. C1Email
    ''' and TwoFactor are not read here.
    ''' </summary>
    Public Shared Sub GetUserDetails(ByRef ObjUser As Data.Admin.User, ByRef objError As Data.Common.ErrorObj)
        Try
            setupDB()
            Dim ObjCmd As New OleDbCommand
            ObjCmd.CommandText = "select * from Users where UserId= " & CInt(ObjUser.UserId) & " "
            Dim dt As New DataTable
            MyTableFill(ObjCmd, dt)
            If dt.Rows.Count > 0 Then
                ObjUser.Login = dt.Rows(0)("LoginName")
                ObjUser.Password = dt.Rows(0)("LoginPassword")
                ObjUser.RoleName = dt.Rows(0)("Role")
                ObjUser.IsAdmin = dt.Rows(0)("IsAdmin")
                ObjUser.AccessInvisible = dt.Rows(0)("AccessI")
                ' The value goes through CBool and then CInt, so a stored true becomes -1 and
                ' false becomes 0. A DBNull makes CBool throw, which skips the list loading below.
                ObjUser.ISWebAPI = CInt(CBool(dt.Rows(0)("ISWebAPI")))
            End If
            Dim ObjCmd1 As New OleDbCommand
            ObjCmd1.CommandText = "select PermissionId from UserPermissions where UserId= " & CInt(ObjUser.UserId) & " "
            Dim dt1 As New DataTable
            MyTableFill(ObjCmd1, dt1)
            Dim i As Integer = 0
            Dim PermissionList As New ArrayList
            While i < dt1.Rows.Count
                PermissionList.Add(CInt(dt1.Rows(i)("PermissionId")))
                i = i + 1
            End While
            ObjUser.PermissionList = PermissionList
            Dim ObjCmd2 As New OleDbCommand
            ObjCmd2.CommandText = "select CompanyId from UserCompanies where UserId= " & CInt(ObjUser.UserId) & " "
            Dim dt3 As New DataTable
            MyTableFill(ObjCmd2, dt3)
            i = 0
            Dim CompanyList As New ArrayList
            While i < dt3.Rows.Count
                CompanyList.Add(CInt(dt3.Rows(i)("CompanyId")))
                i = i + 1
            End While
            ObjUser.CompanyList = CompanyList
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces objError with a new ErrorObj, which drops any earlier message. Every upgrade step
    ''' runs on each call, in the order written. The first exception stops the remaining steps and
    ''' reaches the caller, and UnloadDB is not called here.
    ''' </summary>
    Public Shared Sub AutoUpdateProductVersion(ByRef objError As Data.Common.ErrorObj)
        objError = New Data.Common.ErrorObj
        setupDB()
        UPdateVersion10to11()
        UPdateVersion11to12()
        UPdateVersion12to13()
        UPdateVersion13to20()
        UPdateVersion20to21()
        UPdateVersion21to22()
        UPdateVersion22to30()
        UPdateVersion30to31()
        UPdateVersion31to32()
        UPdateVersion32to33()
        UPdateVersion33to34()
        UPdateVersion34to35()
        UPdateVersion35to36()
        UPdateVersion36to37()
        UPdateVersion37to38()
        UPdateVersion38to39()
        UPdateVersion39to40()
        UPdateVersion40to41()
        UPdateVersion41to42()
        UPdateVersion42to43()
        UPdateVersion43to44()
        UPdateVersion44to45()
        UPdateVersion45to46()
        UPdateVersion46to47()
        UPdateVersion47to48()
        UPdateVersion48to49()
        UPdateVersion49to50()
        UPdateVersion50to51()
        UPdateVersion51to52()
        UPdateVersion52to53()
        UPdateVersion53to54()
        UPdateVersion54to55()
        UPdateVersion55to56()
        UPdateVersion56to57()
        UPdateVersion57to58()
        UPdateVersion58to59()
        UPdateVersion59to60()
        UPdateVersion60to61()
        UPdateVersion61to62()
        UPdateVersion62to63()
        UPdateVersion63to64()
        UPdateVersion64to65()
        UPdateVersion65to66()
        UPdateVersion66to67()
        UPdateVersion67to75()
        UPdateVersion75to80()
        UPdateVersion80to81()
        UPdateVersion81to82()
        UPdateVersion82to90()
        UPdateVersion90to91()
        UPdateVersion91to92()
        UPdateVersion92to95()
        UPdateVersion95to98()
        UPdateVersion98to100()
        UPdateVersion100to101()
        UPdateVersion101to102()
        UPdateVersion102to103()
        UPdateVersion103to104()
        UPdateVersion104to105()
        UPdateVersion105to106()
        UPdateVersion106to107()
        UPdateVersion107to108()
        UPdateVersion108to109()
        UPdateVersion109to110()
        UPdateVersion110to111()
        UPdateVersion111to112()
        UPdateVersion112to113()
        UPdateVersion113to114()
        UPdateVersion114to115()
        UPdateVersion115to116()
        UPdateVersion116to117()
        UPdateVersion117to118()
        UPdateVersion118to119()
        UPdateVersion119to120()
        ' From here the names use a different numbering scale. The call order, not the numbers in
        ' the names, decides the order the steps run in.
        UPdateVersion1020to1100()
        UPdateVersion1100to1101()
        UPdateVersion1101to1102()
        UPdateVersion1102to1103()
        UPdateVersion1103to1104()
        UPdateVersion1104to1105()
        UPdateVersion1105to1106()
        UPdateVersion1106to1107()
        UPdateVersion1107to1108()
        UPdateVersion1108to1109()
        UPdateVersion1109to1110()
        UPdateVersion1110to1200()
        UPdateVersion1200to1210()
        UPdateVersion1210to1220()
        UPdateVersion1220to1230()
        UPdateVersion1230to1240()
        UPdateVersion1240to1250()
        UPdateVersion1250to1260()
        UPdateVersion1260to1270()

    End Sub
    ''' <summary>
    ''' Looks up the user by login name and copies the MigrateToOtherCryptography value onto
    ''' ObjLoginUser. If no row matches, the property keeps its current value.
    ''' </summary>
    Public Shared Sub CheckForMigratedToOtherCryptography(ByRef ObjLoginUser As User, ByRef objError As Data.Common.ErrorObj)
        Try
            ' objError is replaced inside the Try, so an earlier message from the caller is
            ' dropped before any lookup.
            objError = New Data.Common.ErrorObj
            setupDB()
            Dim ObjCmd As New OleDbCommand
            ObjCmd.CommandText = "select * from Users where LoginName= '" & Replace(ObjLoginUser.Login, "'", "''") & "' "
            Dim dt As New DataTable
            MyTableFill(ObjCmd, dt)
            If dt.Rows.Count > 0 Then
                Try
                    ' If the column is missing or its value cannot be converted (for example,
                    ' DBNull), the inner Catch sets the flag to 0 instead of failing the whole
                    ' lookup.
                    ObjLoginUser.MigrateToOtherCryptography = dt.Rows(0)("MigrateToOtherCryptography")
                Catch ex As Exception
                    ObjLoginUser.MigrateToOtherCryptography = 0
                End Try

            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

#End Region

End Class
End Namespace
