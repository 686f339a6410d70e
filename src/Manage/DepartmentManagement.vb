Imports System.Data.OleDb

Namespace Manage
    Partial Public Class DepartmentManagement
        Inherits DatabaseConnection

        ''' <summary>
        ''' Adds a department and sets objDepartment.DepartmentId to its new id. Refuses an empty
        ''' name and a name already held by another department; the message comes back in
        ''' objError.Message.
        ''' </summary>
        Public Shared Sub AddDepartment(ByRef objDepartment As Data.Master.Department, ByRef objError As Data.Common.ErrorObj)
            Try
                If Trim(objDepartment.DepartmentFullName) = "" Then
                    objError.Message = "Please enter Department Name."
                    Exit Sub
                ElseIf Trim(objDepartment.DepartmentShortName) = "" Then
                    objError.Message = "Please enter Short Name."
                    Exit Sub
                End If
                setupDB()
                Dim cmd As New OleDbCommand("Select DepartmentId From Departments Where (DepartmentFName= ? or DepartmentSName= ?) and RecordStatus=1")
                cmd.Parameters.AddWithValue("@DepartmentFName", Trim(objDepartment.DepartmentFullName))
                cmd.Parameters.AddWithValue("@DepartmentSName", Trim(objDepartment.DepartmentShortName))
                Dim dt As New DataTable
                MyTableFill(cmd, dt)
                If dt.Rows.Count > 0 Then
                    objError.Message = "Department Name or Short Name already exists."
                    Exit Sub
                End If
                cmd = New OleDbCommand("Insert into Departments(DepartmentFName,DepartmentSName,Description) values(?,?,?)")
                cmd.Parameters.AddWithValue("@DepartmentFName", Trim(objDepartment.DepartmentFullName))
                cmd.Parameters.AddWithValue("@DepartmentSName", Trim(objDepartment.DepartmentShortName))
                cmd.Parameters.AddWithValue("@Description", objDepartment.Description)
                MyExecuteNonQuery(cmd)
                cmd = New OleDbCommand("Select max(DepartmentId) as DepartmentId From Departments")
                dt = New DataTable
                MyTableFill(cmd, dt)
                If dt.Rows.Count > 0 Then objDepartment.DepartmentId = dt.Rows(0)("DepartmentId")
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
    End Class
End Namespace
