' Company records are created, edited, soft-deleted and read here through shared methods that all
' follow one pattern: open the connection with setupDB, run OleDb commands through
' MyExecuteNonQuery, MyTableFill or MyFill, write any exception text into the ErrorObj message,
' and call UnloadDB at the end. Callers treat an empty message as success. AddCompany and
' UpdateCompany run ValidateCompany first, which opens and unloads the connection on its own, so
' it is called before their own setupDB. Id lists travel as comma-separated strings:
' GetAllCompanies builds one, and the list readers turn one into positional parameters with
' AddIdListParameters.
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Utilities


Namespace Manage
    Public Class CompanyManagement : Inherits DatabaseConnection

        ''' <summary>
        ''' Validates the company, inserts the row, reads its new id back into objCompany.CompanyId,
        ''' grants the company to every active user through UserCompanies, then stores the logo if
        ''' one was supplied. Any exception stops the sequence and is returned as the message, and
        ''' statements already executed are not undone here.
        ''' </summary>
        Public Shared Sub AddCompany(ByRef objCompany As eTimeTrackLiteLibrary.Data.Master.Company, ByVal LoginUserId As Integer, ByRef objError As ErrorObj)
            ' Validation failures return before any connection is opened, leaving CompanyId
            ' unchanged.
            objError.Message = ValidateCompany(objCompany)
            If objError.Message <> "" Then Exit Sub
            Try
                setupDB()
                ' Names and address are trimmed before storing, just as ValidateCompany and the id
                ' lookup below trim them, so all three compare identical text.
                Dim oCmd As New OleDb.OleDbCommand("Insert into Companies(CompanyFName,CompanySName,CompanyAddress,CompanyIsVisible,CompanyeMail,CompanyWebsite) values(?,?,?,?,?,?)")
                oCmd.Parameters.AddWithValue("@CompanyFName", Trim(objCompany.CompanyFName))
                oCmd.Parameters.AddWithValue("@CompanySName", Trim(objCompany.CompanySName))
                oCmd.Parameters.AddWithValue("@CompanyAddress", Trim(objCompany.Address))
                oCmd.Parameters.AddWithValue("@CompanyIsVisible", CInt(objCompany.IsVisible))
                oCmd.Parameters.AddWithValue("@CompanyeMail", objCompany.CompanyeMail)
                oCmd.Parameters.AddWithValue("@CompanyWebsite", objCompany.CompanyWebsite)
                MyExecuteNonQuery(oCmd)

                ' The largest CompanyId with the inserted names is taken as the id of the row just
                ' inserted. The user grants and the logo update below both use this id.
                Dim ostrDtlsComp As New OleDb.OleDbCommand("Select max(CompanyId) as CompanyId From Companies Where CompanyFName=? and CompanySName=?")
                ostrDtlsComp.Parameters.AddWithValue("@CompanyFName", Trim(objCompany.CompanyFName))
                ostrDtlsComp.Parameters.AddWithValue("@CompanySName", Trim(objCompany.CompanySName))
                Dim dtDtlsComp As New DataTable
                MyTableFill(ostrDtlsComp, dtDtlsComp)

                ' If no row comes back, CompanyId keeps whatever value the caller passed in, and
                ' the grants below use that value.
                If dtDtlsComp.Rows.Count > 0 Then
                    objCompany.CompanyId = dtDtlsComp.Rows(0)("CompanyId")
                End If

                Dim str As String
                ' ''Adding Company into every active user's list
                Dim oCmdGetUserId As New OleDb.OleDbCommand("Select UserId From Users Where  RecordStatus=1")
                Dim dtUser As New DataTable
                MyTableFill(oCmdGetUserId, dtUser)
                Dim list As New ArrayList
                For iCnt = 0 To dtUser.Rows.Count - 1
                    list.Add(CInt(dtUser.Rows(iCnt)("UserId")))
                Next
                Dim incnt As Integer = 0
                Dim UserIdD As Integer = 0
                ' One UserCompanies row is inserted per active user; for active users 2, 5 and 9
                ' and new id 12, the pairs (2,12), (5,12) and (9,12) are written.
                While incnt < list.Count
                    UserIdD = list(incnt)
                    str = ("Insert into UserCompanies(UserId,CompanyId)values(" & UserIdD & "," & objCompany.CompanyId & ")")
                    Dim oCmdAdmin1 As New OleDb.OleDbCommand(str)
                    MyExecuteNonQuery(oCmdAdmin1)
                    incnt = incnt + 1

                End While
                ' The logo is written in a separate update only after the id is known; a Nothing
                ' pic or a non-positive id skips it.
                If Not objCompany.pic Is Nothing AndAlso objCompany.CompanyId > 0 Then
                    Dim ocmduserphoto As New OleDb.OleDbCommand
                    ocmduserphoto.CommandText = "update Companies set Logo=? where CompanyId=?"
                    ocmduserphoto.Parameters.AddWithValue("@Logo", objCompany.pic)
                    ocmduserphoto.Parameters.AddWithValue("@CompanyId", objCompany.CompanyId)
                    MyExecuteNonQuery(ocmduserphoto)
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Validates, then rewrites the editable fields of the row whose CompanyId the object
        ''' carries, and finally applies the logo: a supplied pic replaces it and a Nothing pic
        ''' clears it.
        ''' </summary>
        Public Shared Sub UpdateCompany(ByRef objCompany As eTimeTrackLiteLibrary.Data.Master.Company, ByRef objError As ErrorObj)
            objError.Message = ValidateCompany(objCompany)
            If objError.Message <> "" Then Exit Sub
            Try
                setupDB()
                ' ValidateCompany excludes this CompanyId from its duplicate check, so saving a
                ' company under its own unchanged names passes.
                Dim oCmd As New OleDb.OleDbCommand("Update  Companies set CompanyFName=?, CompanySName=?,CompanyAddress=? ,CompanyIsVisible=?,CompanyeMail=? ,CompanyWebsite=? where CompanyId=  " & objCompany.CompanyId & "")
                oCmd.Parameters.AddWithValue("@CompanyFName", Trim(objCompany.CompanyFName))
                oCmd.Parameters.AddWithValue("@CompanySName", Trim(objCompany.CompanySName))
                oCmd.Parameters.AddWithValue("@CompanyAddress", Trim(objCompany.Address))
                oCmd.Parameters.AddWithValue("@CompanyIsVisible", CInt(objCompany.IsVisible))
                oCmd.Parameters.AddWithValue("@CompanyeMail", objCompany.CompanyeMail)
                oCmd.Parameters.AddWithValue("@CompanyWebsite", objCompany.CompanyWebsite)
                MyExecuteNonQuery(oCmd)
                If Not objCompany.pic Is Nothing Then
                    If objCompany.CompanyId > 0 Then
                        Dim ocmduserphoto As New OleDb.OleDbCommand
                        ocmduserphoto.CommandText = "update Companies set Logo=? where CompanyId=?"
                        ocmduserphoto.Parameters.AddWithValue("@Logo", objCompany.pic)
                        ocmduserphoto.Parameters.AddWithValue("@CompanyId", objCompany.CompanyId)
                        MyExecuteNonQuery(ocmduserphoto)
                    End If
                ElseIf objCompany.CompanyId > 0 Then
                    ' A Nothing pic clears the logo by writing NULL. When DBTypeCode is
                    ' "319" the logo is left unchanged and a message is set, even though the field
                    ' update above has already run. Callers therefore see a non-empty message
                    ' after a successful update.
                    If (DBTypeCode <> "319") Then
                        Dim ocmduserphoto As New OleDb.OleDbCommand
                        ocmduserphoto.CommandText = "update Companies set Logo=? where CompanyId=?"
                        ocmduserphoto.Parameters.Add("@Logo", OleDb.OleDbType.LongVarBinary).Value = DBNull.Value
                        ocmduserphoto.Parameters.AddWithValue("@CompanyId", objCompany.CompanyId)
                        MyExecuteNonQuery(ocmduserphoto)
                    Else
                        objError.Message = "Company updated Successfully.But can't clear logo."
                    End If
                End If

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Applies only the logo part of UpdateCompany, with no validation and no field update: pic
        ''' set means replace, pic Nothing means clear, and a CompanyId of 0 or less does nothing.
        ''' Under DBTypeCode "319" it sets the same message that UpdateCompany sets.
        ''' </summary>
        Public Shared Sub UpdateCompanyLogo(ByRef objCompany As eTimeTrackLiteLibrary.Data.Master.Company, ByRef objError As ErrorObj)
            Try
                setupDB()
                If Not objCompany.pic Is Nothing Then
                    If objCompany.CompanyId > 0 Then
                        Dim ocmduserphoto As New OleDb.OleDbCommand
                        ocmduserphoto.CommandText = "update Companies set Logo=? where CompanyId=?"
                        ocmduserphoto.Parameters.AddWithValue("@Logo", objCompany.pic)
                        ocmduserphoto.Parameters.AddWithValue("@CompanyId", objCompany.CompanyId)
                        MyExecuteNonQuery(ocmduserphoto)
                    End If
                ElseIf objCompany.CompanyId > 0 Then
                    If (DBTypeCode <> "319") Then
                        Dim ocmduserphoto As New OleDb.OleDbCommand
                        ocmduserphoto.CommandText = "update Companies set Logo=? where CompanyId=?"
                        ocmduserphoto.Parameters.Add("@Logo", OleDb.OleDbType.LongVarBinary).Value = DBNull.Value
                        ocmduserphoto.Parameters.AddWithValue("@CompanyId", objCompany.CompanyId)
                        MyExecuteNonQuery(ocmduserphoto)
                    Else
                        objError.Message = "Company updated Successfully.But can't clear logo."
                    End If
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Refuses deletion while any active employee references the company; otherwise it removes
        ''' the company's user grants and holidays and soft-deletes the row.
        ''' </summary>
        Public Shared Sub DeleteCompany(ByRef CompanyId As Integer, ByRef objError As ErrorObj)
            Try
                setupDB()
                ' ''Checking usage in other places
                Dim ostrDtls As New OleDb.OleDbCommand("select 2 as EmployeeStatus   From Employees where CompanyId= " & CompanyId & " and RecordStatus=1")
                Dim dtGroup As New DataTable
                MyTableFill(ostrDtls, dtGroup)
                If dtGroup.Rows.Count > 0 Then
                    objError.Message = "Can't delete Company as Employee exists in selected Company."
                    ' Exit Sub inside the Try still runs the Finally, so the connection is
                    ' unloaded on this early return too.
                    Exit Sub
                End If

                ' Grants and holidays are removed before the company row is marked, so a failure
                ' in either delete leaves the company still active.
                Dim oCmdcompanyadmin2 As New OleDb.OleDbCommand("Delete From UserCompanies where CompanyId= " & CompanyId & "")
                MyExecuteNonQuery(oCmdcompanyadmin2)
                Dim oCmdDelHolidayTimings As New OleDb.OleDbCommand("Delete From Holidays where CompanyId= " & CompanyId & "")
                MyExecuteNonQuery(oCmdDelHolidayTimings)
                ' The row is kept with RecordStatus 0 and both names prefixed with del_, so a
                ' short name Plant1 becomes del_Plant1. Because ValidateCompany only compares
                ' against RecordStatus=1 rows, the old names become free for a new company.
                Dim oCmd As New OleDb.OleDbCommand("Update Companies set RecordStatus=0, CompanyFName= 'del_'+ CompanyFName, CompanySName = 'del_'+ CompanySName  where CompanyId= " & CompanyId & "")
                MyExecuteNonQuery(oCmd)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Appends one RecordList per active company in the comma-separated id list to
        ''' objCompanyList, sorted by short name; the list is not cleared first.
        ''' </summary>
        Public Shared Sub GetCompanyNamesList(ByRef objCompanyList As ArrayList, ByVal AccessI As Boolean, ByVal ObjCompanyIdList As String, _
                                          ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim oCmd As New OleDb.OleDbCommand
                Dim idPlaceholders As String = AddIdListParameters(oCmd, ObjCompanyIdList)
                ' With AccessI False, CompanyIsVisible<>0 filters out invisible companies, since
                ' CInt(False) is 0; with AccessI True every listed active company is returned.
                If AccessI = False Then
                    oCmd.CommandText = "select * from Companies where  RecordStatus=1 and CompanyId In(" & idPlaceholders & ") and  CompanyIsVisible<>" & CInt(AccessI) & " order by CompanySName"
                Else
                    oCmd.CommandText = "select * from Companies where RecordStatus=1 and CompanyId In(" & idPlaceholders & ") order by CompanySName"
                End If
                Dim dt As New DataTable
                MyTableFill(oCmd, dt)
                For i As Integer = 0 To dt.Rows.Count - 1
                    Dim objrow As New Data.Common.RecordList
                    objrow.Id = dt.Rows(i)("CompanyId")

                    ' Invisible companies, which appear only when AccessI is True, get the suffix
                    ' " (Invisible)" so they stand out in the name list.
                    If CType(dt.Rows(i)("CompanyIsVisible"), Boolean) = True Then
                        objrow.Name = dt.Rows(i)("CompanySName")

                    Else
                        objrow.Name = dt.Rows(i)("CompanySName") & " (Invisible)"

                    End If
                    objCompanyList.Add(objrow)
                    objrow = Nothing
                Next
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Fills objcompany from the active row with its CompanyId; when no such row exists, the
        ''' object is left as it was and no message is set.
        ''' </summary>
        Public Shared Sub GetCompanyDetailsById(ByRef objcompany As eTimeTrackLiteLibrary.Data.Master.Company, _
         ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim ostrDtls As New OleDb.OleDbCommand
                ostrDtls.CommandText = "select * from Companies where CompanyId= " & objcompany.CompanyId & " and RecordStatus=1 "
                Dim dtEmployee As New DataTable
                MyTableFill(ostrDtls, dtEmployee)
                If dtEmployee.Rows.Count > 0 Then
                    ' A column that cannot be converted raises into the outer Catch, after the
                    ' fields before it have already been assigned.
                    objcompany.CompanyFName = dtEmployee.Rows(0)("CompanyFName")
                    objcompany.CompanySName = dtEmployee.Rows(0)("CompanySName")
                    objcompany.Address = dtEmployee.Rows(0)("CompanyAddress")
                    objcompany.IsVisible = CStr(dtEmployee.Rows(0)("CompanyIsVisible"))
                    objcompany.CompanyeMail = dtEmployee.Rows(0)("CompanyeMail")
                    objcompany.CompanyWebsite = dtEmployee.Rows(0)("CompanyWebsite")

                    ' A null or non-binary Logo fails the Byte() cast and becomes Nothing here, so
                    ' a missing logo does not fail the whole load.
                    Try
                        objcompany.pic = CType(dtEmployee.Rows(0)("Logo"), Byte())
                    Catch ex As Exception
                        objcompany.pic = Nothing
                    End Try
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Looks up the active company with the given short name and writes its id into
        ''' objCompany.CompanyId, where 0 means not found. objError is replaced by a fresh ErrorObj,
        ''' so a message from an earlier call never survives.
        ''' </summary>
        Public Shared Sub getCompanyIdbyCompanySName(ByVal objCompany As eTimeTrackLiteLibrary.Data.Master.Company, ByRef objError As ErrorObj)
            objCompany.CompanyId = 0
            objError = New ErrorObj
            objError.Message = ""
            Try
                setupDB()
                Dim ostrDtls As New OleDb.OleDbCommand("Select CompanyId From Companies Where CompanySName=?  and RecordStatus=1 ")
                ostrDtls.Parameters.AddWithValue("@CompanySName", Trim(objCompany.CompanySName))
                Dim dtDtls As New DataTable
                MyTableFill(ostrDtls, dtDtls)
                If dtDtls.Rows.Count > 0 Then
                    objCompany.CompanyId = dtDtls.Rows(0)("CompanyId")
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
            ' UnloadDB can sit after the Try because the Catch takes every exception, so control
            ' always reaches this line.
            UnloadDB()
        End Sub


        ''' <summary>
        ''' Uses the same filtering as GetCompanyNamesList, but returns every column as the default
        ''' view of the filled table, ordered by full name instead of short name.
        ''' </summary>
        Public Shared Sub GetCompanyDetails(ByRef objdataView As DataView, ByVal AccessI As Boolean, ByVal ObjCompanyIdList As String, _
                 ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim oCmd As New OleDb.OleDbCommand
                Dim idPlaceholders As String = AddIdListParameters(oCmd, ObjCompanyIdList)
                If AccessI = False Then
                    oCmd.CommandText = "select * from Companies where RecordStatus=1 and CompanyId In (" & idPlaceholders & ") and CompanyIsVisible<>" & CInt(AccessI) & " order by CompanyFName "
                Else
                    oCmd.CommandText = "select * from Companies where RecordStatus=1 and CompanyId In (" & idPlaceholders & ") order by CompanyFName"
                End If
                Dim ods As New DataSet
                MyFill(oCmd, ods)
                objdataView = ods.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Turns a comma-separated id string into one positional ? per id, adding an Integer
        ''' parameter for each, and returns the placeholder text for an IN clause. Blank entries are
        ''' skipped, and a non-numeric entry throws from Integer.Parse, which the calling method's
        ''' Catch reports. For example, "3, ,7" adds two parameters and returns "?,?".
        ''' </summary>
        Private Shared Function AddIdListParameters(ByVal oCmd As OleDb.OleDbCommand, ByVal idList As String) As String
            Dim placeholders As String = ""
            For Each part As String In Split(idList, ",")
                If Trim(part) = "" Then Continue For
                ' Parameter names take the current count as a suffix so they stay distinct; OleDb
                ' binds by position, so the order of addition is what matches the ? marks.
                oCmd.Parameters.AddWithValue("@CompanyId" & oCmd.Parameters.Count, Integer.Parse(Trim(part)))
                If placeholders <> "" Then placeholders &= ","
                placeholders &= "?"
            Next
            ' An empty or all-blank list yields IN(NULL), which matches no row, instead of the
            ' invalid text IN().
            If placeholders = "" Then Return "NULL"
            Return placeholders
        End Function
        ''' <summary>
        ''' Returns a Boolean when the company row exists, an empty string when it does not, and the
        ''' exception message on failure, so callers must check what comes back. Unlike the other
        ''' reads it does not filter on RecordStatus, and objError is left untouched.
        ''' </summary>
        Public Shared Function CheckCompanyIsVisibleOrNot(ByVal companyId As Integer, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim oCmd As New OleDb.OleDbCommand("Select CompanyIsVisible From Companies Where CompanyId = " & companyId & "")
                Dim dt As New DataTable
                MyTableFill(oCmd, dt)
                If dt.Rows.Count > 0 Then
                    Return CType(dt.Rows(0)("CompanyIsVisible"), Boolean)
                Else
                    Return ""
                End If
            Catch ex As Exception
                Return ex.Message
            Finally
                UnloadDB()
            End Try
        End Function


        ''' <summary>
        ''' Returns the first failing rule as a user message, or an empty string when all pass.
        ''' Field checks run in order and return without touching the database; only after they all
        ''' pass is the connection opened for the duplicate check.
        ''' </summary>
        Public Shared Function ValidateCompany(ByVal objCompany As eTimeTrackLiteLibrary.Data.Master.Company) As String
            If Trim(objCompany.CompanyFName) = "" Then Return "Please enter Company Name."
            ' Length limits are tested on the untrimmed text, while the empty checks and the
            ' duplicate query use trimmed text.
            If Len(objCompany.CompanyFName) > 250 Then Return "Please enter Company Name with less than 250 characters."
            If Trim(objCompany.CompanySName) = "" Then Return "Please enter Short Name."
            If Len(objCompany.CompanySName) > 50 Then Return "Please enter Short Name with less than 50 characters."
            If CommonFunctions.CheckSpecialCharacters(objCompany.CompanyFName) Then Return "Special characters are not allowed. [  ] ' ! @ % # + = - : ( ) / ,"
            If CommonFunctions.CheckSpecialCharacters(objCompany.CompanySName) Then Return "Special characters are not allowed. [  ] ' ! @ % # + = - : ( ) / ,"
            If Trim(objCompany.CompanyeMail) = "" Then Return "Please enter eMail."
            If Not CommonFunctions.IsValidEMailAddress(objCompany.CompanyeMail) Then Return "Please enter Valid eMail."
            Try
                setupDB()
                ' A name clashes if either the full or the short name matches any other active
                ' company; excluding the object's own CompanyId lets an update keep its names.
                Dim ostrDtls As New OleDb.OleDbCommand("Select CompanyId From Companies Where ( CompanyFName=  ? or CompanySName=  ?) and CompanyId <> " & objCompany.CompanyId & " and RecordStatus=1")
                ostrDtls.Parameters.AddWithValue("@CompanyFName", Trim(objCompany.CompanyFName))
                ostrDtls.Parameters.AddWithValue("@CompanySName", Trim(objCompany.CompanySName))
                Dim dtDtls As New DataTable
                MyTableFill(ostrDtls, dtDtls)
                If dtDtls.Rows.Count > 0 Then Return "Company Name or Short Name already exists."
            Catch ex As Exception
                ' A database error is returned as the validation message, so AddCompany and
                ' UpdateCompany stop before writing.
                Return ex.Message
            Finally
                UnloadDB()
            End Try
            Return ""
        End Function
        ''' <summary>
        ''' Appends the ids of all active companies to objUserCompany.CompanyIdList, in the
        ''' comma-separated form that AddIdListParameters reads.
        ''' </summary>
        Public Shared Sub GetAllCompanies(ByRef objUserCompany As eTimeTrackLiteLibrary.Data.Admin.User, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim oCmd As New OleDb.OleDbCommand
                oCmd.CommandText = "select * from Companies where  RecordStatus=1 "
                Dim dt As New DataTable
                MyTableFill(oCmd, dt)
                For i As Integer = 0 To dt.Rows.Count - 1
                    objUserCompany.CompanyIdList = objUserCompany.CompanyIdList & dt.Rows(i)("CompanyId") & ","
                Next
                ' Each id was followed by a comma, so the last comma is removed: ids 1 and 4 give
                ' "1,4," and then "1,4". An empty or Nothing list is skipped, since VB compares a
                ' String with Nothing as an empty string.
                If objUserCompany.CompanyIdList <> Nothing Then
                    objUserCompany.CompanyIdList = objUserCompany.CompanyIdList.Remove(objUserCompany.CompanyIdList.LastIndexOf(","))
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub

    End Class
End Namespace
