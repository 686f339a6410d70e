Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.CommonTasks
Imports eTimeTrackLiteLibrary.Data
Namespace Manage
    Partial Public Class EmployeeManagement
        Inherits DatabaseConnection

#Region "Employee"

        ''' <summary>
        ''' Import Employee in DB
        ''' </summary>
        ''' <param name="objEmployee">Employee object contains all Employee related details for Employee</param>
        ''' <returns>Empty string, if Employee imported successfully else the error message</returns>
        ''' <remarks>This function inserts a new Employee or updates the existing one in DB</remarks>
        Public Shared Function ImportEmployee(ByRef objEmployee As Data.Master.Employee, ByVal LoginUserId As Integer, Optional ByVal validateCompanyDepartment As Boolean = False, Optional ByVal AddDefaultCompanyDepartment As Boolean = False) As String
            ' One Try wraps the whole import. Ids for company, department, category and shift
            ' roster are resolved by name first, then the employee is added or updated, and the
            ' RFID number is saved last. Every path ends in UnloadDB(False) through Finally.
            Try

                ' Opens the class-level connection used by MyTableFill and the later lookups.
                setupDB()

                Dim objDataTable As DataTable
                Dim objOleDbCommand As OleDbCommand
                Dim objErrorObj As New Data.Common.ErrorObj
                ' EmployeeId is reset so that, after the lookup, 0 means a new employee and any
                ' other value means an update of that record.
                objEmployee.EmployeeId = 0
                ' Only a record with RecordStatus=1 and the trimmed code counts as existing; a
                ' record with any other RecordStatus is ignored here.
                objOleDbCommand = New OleDbCommand("Select EmployeeId,DeviceExpiryRule,DeviceExpiryStartDate,DeviceExpiryEndDate From Employees Where  EmployeeCode= " & " '" & Replace(Trim(objEmployee.EmployeeCode), "'", "''") & "' and RecordStatus=1 ")
                objDataTable = New DataTable
                MyTableFill(objOleDbCommand, objDataTable)
                If objDataTable.Rows.Count > 0 Then
                    objEmployee.EmployeeId = objDataTable.Rows(0)("EmployeeId")
                    Dim isMultiCompany As Boolean = False
                    ' HttpRuntime.AppDomainAppId is Nothing outside an ASP.NET application.
                    ' Because VB's string <> treats Nothing and "" alike, isMultiCompany becomes
                    ' True only when a non-empty app id is present.
                    If System.Web.HttpRuntime.AppDomainAppId <> Nothing Then isMultiCompany = True

                    If Not isMultiCompany Then
                        ' When isMultiCompany is False, the device expiry settings passed in are
                        ' replaced by the stored ones, so the import does not change them in that
                        ' case.
                        objEmployee.DeviceExpiryRule = objDataTable.Rows(0)("DeviceExpiryRule")
                        Try
                            ' A null or unconvertible stored date makes CDate throw, and the empty
                            ' Catch then leaves the imported value in place. Dates are kept as
                            ' yyyy-MM-dd text.
                            objEmployee.DeviceExpirySartDate = (CDate(objDataTable.Rows(0)("DeviceExpiryStartDate"))).ToString("yyyy-MM-dd")
                        Catch ex As Exception
                        End Try
                        Try
                            objEmployee.DeviceExpiryEndDate = (CDate(objDataTable.Rows(0)("DeviceExpiryEndDate"))).ToString("yyyy-MM-dd")
                        Catch ex As Exception
                        End Try
                    End If

                Else
                    Dim IsColName As Integer = 0
                End If
                ' The company lookup matches the given name against both the full-name and
                ' short-name columns, and takes the first row if several match.
                objEmployee.CompanyId = 0
                objOleDbCommand = New OleDbCommand("Select CompanyId From Companies Where ( CompanyFName='" & Replace(objEmployee.CompanySName, "'", "''") & "' or CompanySName='" & Replace(objEmployee.CompanySName, "'", "''") & "') and  RecordStatus=1")
                ' Before this lookup and each later one, the shared connection is reopened through
                ' setupDB if its state is Closed.
                If objOLEConnection.State = ConnectionState.Closed Then
                    setupDB()
                End If
                objDataTable = New DataTable
                MyTableFill(objOleDbCommand, objDataTable)
                If objDataTable.Rows.Count > 0 Then
                    objEmployee.CompanyId = objDataTable.Rows(0)("CompanyId")
                End If
                ' A missing company has three outcomes. With validateCompanyDepartment False, it
                ' is created from the name. With it True and AddDefaultCompanyDepartment False,
                ' the import stops with an error. With both True, the employee gets CompanyId 1
                ' named "Default".
                If objEmployee.CompanyId = 0 Then
                    If Not validateCompanyDepartment Then
                        Dim objCompany As New Data.Master.Company
                        objCompany.CompanyFName = objEmployee.CompanySName
                        objCompany.CompanySName = objEmployee.CompanySName
                        objCompany.IsVisible = True
                        objCompany.Address = ""
                        objCompany.CompanyeMail = "noemail@noemail.com"
                        ' Message is cleared before the call so any text left afterward can only
                        ' come from AddCompany. On success, the new CompanyId is read back from
                        ' objCompany.
                        objErrorObj.Message = ""
                        CompanyManagement.AddCompany(objCompany, LoginUserId, objErrorObj)
                        If objErrorObj.Message <> "" Then
                            Return objErrorObj.Message
                        Else
                            objEmployee.CompanyId = objCompany.CompanyId
                        End If
                    Else
                        If Not AddDefaultCompanyDepartment Then
                            objErrorObj.Message = "Company name not exists in DB"
                            Return objErrorObj.Message
                        Else
                            objEmployee.CompanyId = 1
                            ' Setting the name to "Default" also matters in the update path below,
                            ' where that name makes the stored CompanyId replace 1.
                            objEmployee.CompanySName = "Default"
                        End If
                    End If

                End If
                ' The department uses the same match-on-either-name lookup and the same three
                ' outcomes as the company, with DepartmentId 1 as the fallback.
                objEmployee.DepartmentId = 0
                objOleDbCommand = New OleDbCommand("Select DepartmentId From Departments Where (DepartmentFName= " & " '" & Replace(objEmployee.DepartmentSName, "'", "''") & "' or DepartmentSName= " & " '" & Replace(objEmployee.DepartmentSName, "'", "''") & "') and RecordStatus=1 ")
                If objOLEConnection.State = ConnectionState.Closed Then
                    setupDB()
                End If
                objDataTable = New DataTable
                MyTableFill(objOleDbCommand, objDataTable)
                If objDataTable.Rows.Count > 0 Then
                    objEmployee.DepartmentId = objDataTable.Rows(0)("DepartmentId")
                End If
                If objEmployee.DepartmentId = 0 Then
                    If Not validateCompanyDepartment Then
                        Dim objDepartment As New Data.Master.Department
                        objDepartment.DepartmentFullName = objEmployee.DepartmentSName
                        objDepartment.DepartmentShortName = objEmployee.DepartmentSName
                        objDepartment.Description = ""
                        objErrorObj.Message = ""
                        ' AddDepartment takes no LoginUserId, unlike AddCompany. Success is again
                        ' judged by an empty Message, and the new id is read from objDepartment.
                        DepartmentManagement.AddDepartment(objDepartment, objErrorObj)
                        If objErrorObj.Message <> "" Then
                            Return objErrorObj.Message
                        Else
                            objEmployee.DepartmentId = objDepartment.DepartmentId
                        End If
                    Else
                        If Not AddDefaultCompanyDepartment Then
                            objErrorObj.Message = "Department name not exists in DB"
                            Return objErrorObj.Message
                        Else
                            objEmployee.DepartmentId = 1
                            objEmployee.DepartmentSName = "Default"
                        End If
                    End If

                End If


                ' The category lookup also matches the given name against both the full-name and
                ' short-name columns.
                objEmployee.CategoryId = 0
                objOleDbCommand = New OleDbCommand("Select CategoryId From Categories  Where (CategoryFName= " & " '" & Replace(objEmployee.CategorySName, "'", "''") & "' or CategorySName= " & " '" & Replace(objEmployee.CategorySName, "'", "''") & "')  and RecordStatus=1 ")
                If objOLEConnection.State = ConnectionState.Closed Then
                    setupDB()
                End If
                objDataTable = New DataTable
                MyTableFill(objOleDbCommand, objDataTable)
                If objDataTable.Rows.Count > 0 Then
                    objEmployee.CategoryId = objDataTable.Rows(0)("CategoryId")
                End If
                ' A missing category is always created, whatever validateCompanyDepartment says,
                ' using fixed rule values such as GraceTime 15, HalfDayMins 240, AbsentDayMins
                ' 120, and WeeklyOff1 0 with WeeklyOff2 6.
                If objEmployee.CategoryId = 0 Then

                    Dim objCategory As New Data.Master.Category

                    objCategory.CategoryFName = objEmployee.CategorySName
                    objCategory.CategorySName = objEmployee.CategorySName
                    objCategory.OvertimeFormula = "OT Not Applicable"
                    objCategory.MinOT = "30"
                    objCategory.GraceTime = "15"
                    objCategory.ConsiderFirstLastPunch = "-1"
                    objCategory.ConsiderEarlyPunch = "-1"
                    objCategory.ConsiderLatePunch = "-1"
                    objCategory.SundayWeeklyOff = "-1"
                    objCategory.SaturdayWeeklyOff = "0"
                    objCategory.WhichSaturday = ""
                    objCategory.CalculateHalfDay = "-1"
                    objCategory.HalfDayMins = "240"
                    objCategory.CalculateAbsentDay = "-1"
                    objCategory.AbsentDayMins = "120"
                    objCategory.DeductBreakHours = "0"
                    objCategory.TransferHPintoCompOff = "-1"
                    objCategory.TransferWOPintoCompOff = "-1"
                    objCategory.ForMissedPunch = "0"
                    objCategory.WeeklyOff1 = "0"
                    objCategory.WeeklyOff2 = "6"
                    objCategory.PAbsentDayMins = 0
                    objCategory.PCalculateHalfDay = 0
                    objCategory.PCalculateAbsentDay = 0
                    objCategory.PCalculateHalfDay = 0
                    objCategory.EarlyGoingGraceTime = 15
                    objCategory.MarkHalfDayLateMins = 0
                    objCategory.MarkHalfDayEarlyGoingMins = 0
                    objCategory.MarkAsAbsentForLate = 0
                    objCategory.ContiousLateDay = 0
                    objErrorObj.Message = ""
                    ' On success, the new CategoryId is copied to the employee; any message stops
                    ' the import before the employee is written.
                    CategoryManagement.AddCategory(objCategory, objErrorObj)
                    If objErrorObj.Message <> "" Then
                        Return objErrorObj.Message
                    Else
                        objEmployee.CategoryId = objCategory.CategoryId
                    End If

                End If



                objEmployee.ShiftRosterId = 0
                Dim commandText = ""
                ' For DBTypeCode 319 the roster name is compared as stored. For other types both
                ' sides are upper-cased, so "abc" matches a roster stored as "ABC".
                If DBTypeCode = 319 Then
                    commandText = "Select ShiftRotationMasterId From ShiftRotationMasters  Where (ShiftRotationMasterName= " & " '" & Replace(objEmployee.ShiftRosterMasterName, "'", "''") & "')  and RecordStatus=1 "
                Else
                    commandText = "Select ShiftRotationMasterId From ShiftRotationMasters  Where ( UPPER(ShiftRotationMasterName)= " & " '" & UCase(Replace(objEmployee.ShiftRosterMasterName, "'", "''")) & "')  and RecordStatus=1 "
                End If
                objOleDbCommand = New OleDbCommand(commandText)
                If objOLEConnection.State = ConnectionState.Closed Then
                    setupDB()
                End If
                objDataTable = New DataTable
                MyTableFill(objOleDbCommand, objDataTable)
                If objDataTable.Rows.Count > 0 Then
                    ' No match leaves ShiftRosterId at 0.
                    objEmployee.ShiftRosterId = objDataTable.Rows(0)("ShiftRotationMasterId")
                End If
                Try
                    ' The name "none", in any letter case, forces ShiftRosterId to 0. A Nothing
                    ' name throws on ToLower, and the empty Catch leaves the looked-up id.
                    If objEmployee.ShiftRosterMasterName.ToLower.ToString() = "none" Then objEmployee.ShiftRosterId = 0
                Catch ex As Exception

                End Try

                ' For a new employee, AddEmployee writes the record; an empty Message lets the
                ' code continue to the RFID step.
                If objEmployee.EmployeeId = 0 Then

                    objErrorObj.Message = ""

                    AddEmployee(objEmployee, objErrorObj)

                    If objErrorObj.Message = "" Then

                    Else
                        Return objErrorObj.Message
                    End If
                ElseIf objEmployee.EmployeeId <> 0 Then
                    ' For an existing employee, the stored record is loaded into a separate object
                    ' so fields left at import defaults can be filled from it before the update.
                    Dim objEmployee1 As New Data.Master.Employee
                    objEmployee1.EmployeeId = objEmployee.EmployeeId
                    GetEmployeeDetailsById(objEmployee1, objErrorObj)
                    ' The checks below treat certain values as "not supplied": 1/1/1900 for DOJ
                    ' and DOC, 1/1/3000 for DOR, "Male", "Permanent", an empty string or the name
                    ' "Default". A row giving Gender "Male" therefore keeps whatever gender is
                    ' stored.
                    If objEmployee.DOJ = #1/1/1900# Then   'in case excel does not have these fields, keep the values already stored
                        objEmployee.DOJ = objEmployee1.DOJ
                    End If
                    If objEmployee.DOC = #1/1/1900# Then
                        objEmployee.DOC = objEmployee1.DOC
                    End If

                    If objEmployee.DOR = #1/1/3000# Then
                        objEmployee.DOR = objEmployee1.DOR
                    End If
                    If objEmployee.Gender = "Male" Then
                        objEmployee.Gender = objEmployee1.Gender
                    End If
                    If objEmployee.Designation = "" Then
                        objEmployee.Designation = objEmployee1.Designation
                    End If
                    If objEmployee.Location = "" Then
                        objEmployee.Location = objEmployee1.Location
                    End If
                    If objEmployee.SubDepartment = "" Then
                        objEmployee.SubDepartment = objEmployee1.SubDepartment
                    End If
                    If objEmployee.Division = "" Then
                        objEmployee.Division = objEmployee1.Division
                    End If
                    If objEmployee.Team = "" Then
                        objEmployee.Team = objEmployee1.Team
                    End If
                    If objEmployee.Grade = "" Then
                        objEmployee.Grade = objEmployee1.Grade
                    End If
                    If objEmployee.EmployementType = "Permanent" Then
                        objEmployee.EmployementType = objEmployee1.EmployementType
                    End If
                    If objEmployee.EmployeeName = "" Then
                        objEmployee.EmployeeName = objEmployee1.EmployeeName
                    End If
                    ' A "Default" name, whether written in the import or set by the fallback
                    ' above, keeps the stored id instead of the looked-up one.
                    If objEmployee.CategorySName = "Default" Then
                        objEmployee.CategoryId = objEmployee1.CategoryId
                    End If
                    If objEmployee.DepartmentSName = "Default" Then
                        objEmployee.DepartmentId = objEmployee1.DepartmentId
                    End If
                    If objEmployee.CompanySName = "Default" Then
                        objEmployee.CompanyId = objEmployee1.CompanyId
                    End If
                    ' A ShiftRosterId of 0, from no match or "none", takes the stored roster.
                    If objEmployee.ShiftRosterId = 0 Then
                        objEmployee.ShiftRosterId = objEmployee1.ShiftRosterId
                    End If

                    Try
                        ' The "none" check is repeated after the fallback so that an explicit
                        ' "none" still clears a stored roster.
                        If objEmployee.ShiftRosterMasterName.ToLower.ToString() = "none" Then objEmployee.ShiftRosterId = 0
                    Catch ex As Exception

                    End Try

                    If objEmployee.AadhaarNumber = "" Then
                        objEmployee.AadhaarNumber = objEmployee1.AadhaarNumber
                    End If
                    ' ShiftGroupId is taken from the stored record only when the import gives 0
                    ' and the stored value is positive.
                    If objEmployee.ShiftGroupId = 0 And objEmployee1.ShiftGroupId > 0 Then
                        objEmployee.ShiftGroupId = objEmployee1.ShiftGroupId
                    End If
                    objErrorObj.Message = ""
                    ' UpdateEmployeeById writes the merged object, and its Message decides whether
                    ' the import stops.
                    UpdateEmployeeById(objEmployee, objErrorObj)


                    If objErrorObj.Message <> "" Then
                        Return (objErrorObj.Message)
                    End If
                End If

                ' The RFID number is saved only when one is given, using EmployeeId as it stands
                ' after the add or update; the Message check after it covers this call.
                If objEmployee.EmployeeRFIDNumber <> "" Then
                    DeviceManagement.UpdateEmployeeRFIDById(objEmployee.EmployeeId, objEmployee.EmployeeRFIDNumber, objErrorObj)
                End If
                If objErrorObj.Message <> "" Then
                    Return objErrorObj.Message
                End If


            Catch AppException As Exception
                ' Any exception, including one from setupDB, is returned as its message instead of
                ' being raised.
                Return AppException.Message
            Finally
                UnloadDB(False)
            End Try
            ' An empty string tells the caller the row was imported.
            Return ""
        End Function
        ''' <summary>
        ''' Updates selected personal fields of an existing employee. Unlike ImportEmployee it never
        ''' inserts, and an unknown code returns "" with nothing written.
        ''' </summary>
        Public Shared Function ImportEmployeeOther(ByRef objEmployee As Data.Master.Employee, ByVal LoginUserId As Integer) As String
            Try
                setupDB()
                Dim objDataTable As DataTable
                Dim objOleDbCommand As OleDbCommand

                Dim objErrorObj As New Data.Common.ErrorObj
                objEmployee.EmployeeId = 0
                ' The employee code is not trimmed here, so it must match the stored code exactly,
                ' spaces included.
                objOleDbCommand = New OleDbCommand("Select EmployeeId From Employees Where  EmployeeCode= " & " '" & Replace(objEmployee.EmployeeCode, "'", "''") & "' and RecordStatus=1 ")
                objDataTable = New DataTable
                MyTableFill(objOleDbCommand, objDataTable)
                If objDataTable.Rows.Count > 0 Then
                    objEmployee.EmployeeId = objDataTable.Rows(0)("EmployeeId")
                End If

                ' Each non-empty field gets its own UPDATE, reusing the lookup command object with
                ' new CommandText. An empty field keeps the stored value, so this import cannot
                ' clear a field.
                If objEmployee.EmployeeId <> 0 Then
                    objErrorObj.Message = ""

                    'Update Father Name
                    If objEmployee.FatherName <> "" Then
                        objOleDbCommand.CommandText = "Update Employees set FatherName='" & Replace(objEmployee.FatherName, "'", "''") & "' where EmployeeId=" & CStr(objEmployee.EmployeeId) & ""
                        MyExecuteNonQuery(objOleDbCommand)

                    End If
                    'Update Mother Name
                    If objEmployee.MotherName <> "" Then
                        objOleDbCommand.CommandText = "Update Employees set MotherName='" & Replace(objEmployee.MotherName, "'", "''") & "' where EmployeeId=" & CStr(objEmployee.EmployeeId) & ""
                        MyExecuteNonQuery(objOleDbCommand)

                    End If
                    'Update Email
                    If objEmployee.Email <> "" Then
                        objOleDbCommand.CommandText = "Update Employees set Email='" & Replace(objEmployee.Email, "'", "''") & "' where EmployeeId=" & CStr(objEmployee.EmployeeId) & ""
                        MyExecuteNonQuery(objOleDbCommand)

                    End If
                    'Update Contact No
                    If objEmployee.ContactNo <> "" Then
                        objOleDbCommand.CommandText = "Update Employees set ContactNo='" & Replace(objEmployee.ContactNo, "'", "''") & "' where EmployeeId=" & CStr(objEmployee.EmployeeId) & ""
                        MyExecuteNonQuery(objOleDbCommand)

                    End If
                    'Update DOB
                    If objEmployee.DOB.ToString("yyyy-MM-dd") <> "1900-01-01" Then
                        ' DOB counts as supplied unless it formats to 1900-01-01, the same
                        ' placeholder ImportEmployee uses for its dates. It is written as
                        ' yyyy-MM-dd text.
                        objOleDbCommand.CommandText = "Update Employees set DOB='" & objEmployee.DOB.ToString("yyyy-MM-dd") & "' where EmployeeId=" & CStr(objEmployee.EmployeeId) & ""
                        MyExecuteNonQuery(objOleDbCommand)

                    End If
                    'Update Place Of Birth
                    If objEmployee.PlaceOfBirth <> "" Then
                        objOleDbCommand.CommandText = "Update Employees set PlaceOfBirth='" & Replace(objEmployee.PlaceOfBirth, "'", "''") & "' where EmployeeId=" & CStr(objEmployee.EmployeeId) & ""
                        MyExecuteNonQuery(objOleDbCommand)

                    End If
                    'Update Nomenee1
                    If objEmployee.Nomenee1 <> "" Then
                        objOleDbCommand.CommandText = "Update Employees set Nomenee1='" & Replace(objEmployee.Nomenee1, "'", "''") & "' where EmployeeId=" & CStr(objEmployee.EmployeeId) & ""
                        MyExecuteNonQuery(objOleDbCommand)

                    End If
                    'Update Nomenee2
                    If objEmployee.Nomenee2 <> "" Then
                        objOleDbCommand.CommandText = "Update Employees set Nomenee2='" & Replace(objEmployee.Nomenee2, "'", "''") & "' where EmployeeId=" & CStr(objEmployee.EmployeeId) & ""
                        MyExecuteNonQuery(objOleDbCommand)

                    End If
                    'Update Residential Address
                    If objEmployee.ResidentialAddress <> "" Then
                        objOleDbCommand.CommandText = "Update Employees set ResidentialAddress='" & Replace(objEmployee.ResidentialAddress, "'", "''") & "' where EmployeeId=" & CStr(objEmployee.EmployeeId) & ""
                        MyExecuteNonQuery(objOleDbCommand)

                    End If
                    ' Update Permanent Address
                    If objEmployee.PermanentAddress <> "" Then
                        objOleDbCommand.CommandText = "Update Employees set PermanentAddress='" & Replace(objEmployee.PermanentAddress, "'", "''") & "' where EmployeeId=" & CStr(objEmployee.EmployeeId) & ""
                        MyExecuteNonQuery(objOleDbCommand)

                    End If
                    ' Update Remarks
                    If objEmployee.Remarks <> "" Then
                        objOleDbCommand.CommandText = "Update Employees set Remarks='" & Replace(objEmployee.Remarks, "'", "''") & "' where EmployeeId=" & CStr(objEmployee.EmployeeId) & ""
                        MyExecuteNonQuery(objOleDbCommand)

                    End If

                    ' Update BloodGroup
                    If objEmployee.BloodGroup <> "" Then
                        objOleDbCommand.CommandText = "Update Employees set BloodGroup='" & Replace(objEmployee.BloodGroup, "'", "''") & "' where EmployeeId=" & CStr(objEmployee.EmployeeId) & ""
                        MyExecuteNonQuery(objOleDbCommand)

                    End If
                    ' Update LoginName
                    If objEmployee.LoginName <> "" Then
                        objOleDbCommand.CommandText = "Update Employees set LoginName='" & Replace(objEmployee.LoginName, "'", "''") & "' where EmployeeId=" & CStr(objEmployee.EmployeeId) & ""
                        MyExecuteNonQuery(objOleDbCommand)

                    End If
                    ' Update LoginPassword
                    If objEmployee.LoginPassword <> "" Then
                        objOleDbCommand.CommandText = "Update Employees set LoginPassword='" & Replace(objEmployee.LoginPassword, "'", "''") & "' where EmployeeId=" & CStr(objEmployee.EmployeeId) & ""
                        MyExecuteNonQuery(objOleDbCommand)

                    End If
                End If

            Catch AppException As Exception
                ' Any exception ends the remaining updates, and its message is returned.
                Return AppException.Message
            Finally
                UnloadDB(False)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Resolves only the EmployeeId of the salary structure from its Employee code, and writes
        ''' nothing to the database. A code with no match leaves EmployeeId at 0 while still
        ''' returning "".
        ''' </summary>
        Public Shared Function ImportEmployeeSalarySturuture(ByRef objSalaryStructure As Data.Master.SalaryStructure) As String
            Try
                setupDB()
                Dim objDataTable As DataTable
                Dim objOleDbCommand As OleDbCommand

                Dim objErrorObj As New Data.Common.ErrorObj
                objSalaryStructure.EmployeeId = 0
                ' This lookup has no RecordStatus filter, so a record of any status can match, and
                ' the first row is used.
                objOleDbCommand = New OleDbCommand("Select EmployeeId From Employees Where  EmployeeCode= " & " '" & Replace(objSalaryStructure.Employee, "'", "''") & "' ")
                objDataTable = New DataTable
                MyTableFill(objOleDbCommand, objDataTable)
                If objDataTable.Rows.Count > 0 Then
                    objSalaryStructure.EmployeeId = objDataTable.Rows(0)("EmployeeId")
                End If

                objErrorObj.Message = ""

            Catch AppException As Exception
                Return AppException.Message
            Finally
                UnloadDB(False)
            End Try
            Return ""
        End Function
        ''' <summary>
        ''' Appends the ids of employees with RecordStatus=1 in the given companies to arrEmployees.
        ''' </summary>
        Public Shared Sub GetEmployeeIdList(ByRef arrEmployees As ArrayList, ByVal ObjCompanyIdList As String, ByVal FilterExperession As String, Optional ByVal AscDesc As String = " asc")
            setupDB()
            Try
            Dim objDataTable As DataTable
            Dim i As Integer
            Dim objOleDbCommand As New OleDbCommand
            ' ObjCompanyIdList is placed verbatim inside IN ( ), so it must already be a
            ' comma-separated list of ids such as "1,2,5".
            objOleDbCommand.CommandText = "select EmployeeId from Employees  where RecordStatus=1 and CompanyId In (" & ObjCompanyIdList & ")"
            ' FilterExperession is appended after "and" as raw SQL, for example "DepartmentId=3".
            If FilterExperession <> "" Then
                objOleDbCommand.CommandText = objOleDbCommand.CommandText & " and " & FilterExperession
            End If

            objDataTable = New DataTable
            MyTableFill(objOleDbCommand, objDataTable)
            For i = 0 To objDataTable.Rows.Count - 1
                ' The list is created only when there is at least one row. A Nothing list
                ' therefore stays Nothing on an empty result, and an existing list keeps its
                ' earlier items.
                If arrEmployees Is Nothing Then arrEmployees = New ArrayList
                arrEmployees.Add(objDataTable.Rows(i)("EmployeeId"))
            Next
            Finally
                ' setupDB runs before the Try, so UnloadDB is not reached if it fails. There is no
                ' Catch, so query errors reach the caller after UnloadDB(False) runs.
                UnloadDB(False)
            End Try
        End Sub
#End Region

    End Class

End Namespace
