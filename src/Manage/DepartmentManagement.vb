Imports System.Data.OleDb
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Data.Master

Namespace Manage
    Partial Public Class DepartmentManagement
        Inherits DatabaseConnection

        ''' <summary>
        ''' Adds a department (the employee import adds the ones its rows name) and hands the new id
        ''' back in objDepartment.DepartmentId. An empty name, or a name an active department already
        ''' has, comes back in objError.Message and nothing is written.
        ''' </summary>
        Public Shared Sub AddDepartment(ByRef objDepartment As Department, ByRef objError As ErrorObj)
            ' Trim makes a name of only spaces count as empty. The full name is checked first, so
            ' when both names are blank only the full-name message comes back.
            If Trim(objDepartment.DepartmentFullName) = "" Then
                objError.Message = "Please enter Department Name."
                Exit Sub
            ElseIf Trim(objDepartment.DepartmentShortName) = "" Then
                objError.Message = "Please enter Short Name."
                Exit Sub
            End If
            Try
                setupDB()
                ' OleDb binds ? placeholders by position, not by name, so the AddWithValue calls
                ' must stay in this order. Only rows with RecordStatus=1 block the add, so a name
                ' held only by rows with another status can be reused.
                Dim oCmd As New OleDbCommand("Select DepartmentId From Departments Where (DepartmentFName=? or DepartmentSName=?) and RecordStatus=1 ")
                oCmd.Parameters.AddWithValue("@DepartmentFName", Trim(objDepartment.DepartmentFullName))
                oCmd.Parameters.AddWithValue("@DepartmentSName", Trim(objDepartment.DepartmentShortName))
                Dim dtCheck As New DataTable
                MyTableFill(oCmd, dtCheck)
                If dtCheck.Rows.Count > 0 Then
                    objError.Message = "Department Full Name or Department Short Name already exists"
                    Exit Sub
                End If

                oCmd = New OleDbCommand("Insert into Departments(DepartmentFName,DepartmentSName,Description) values(?,?,?)")
                oCmd.Parameters.AddWithValue("@DepartmentFName", Trim(objDepartment.DepartmentFullName))
                oCmd.Parameters.AddWithValue("@DepartmentSName", Trim(objDepartment.DepartmentShortName))
                ' A Nothing description is stored as an empty string.
                oCmd.Parameters.AddWithValue("@Description", If(objDepartment.Description, ""))
                MyExecuteNonQuery(oCmd)

                ' The new id is read back as the largest DepartmentId in the table after the
                ' insert.
                oCmd = New OleDbCommand("Select max(DepartmentId) as DepartmentId From Departments")
                Dim dtId As New DataTable
                MyTableFill(oCmd, dtId)
                If dtId.Rows.Count > 0 Then
                    objDepartment.DepartmentId = CInt(dtId.Rows(0)("DepartmentId"))
                End If
            Catch ex As Exception
                ' Any exception, including one from setupDB, comes back only as this message, and
                ' DepartmentId keeps its old value if the failure comes before the read-back.
                objError.Message = ex.Message
            Finally
                ' This also runs after the duplicate check's Exit Sub, so that path closes the
                ' connection too.
                UnloadDB()
            End Try
        End Sub
    End Class
End Namespace
