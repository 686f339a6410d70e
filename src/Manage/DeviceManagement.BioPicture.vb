' Looks up an employee by the code stored on the attendance device and returns the employee code
' and the biometric photo bytes through ByRef parameters. Failures are reported through the error
' object's message instead of being thrown.
Imports eTimeTrackLiteLibrary.Data.Common
Imports System.Data.OleDb
Imports System.Web
Imports System.Data.SqlClient
Imports System.Management
Namespace Manage
Partial Public Class DeviceManagement
    Inherits DatabaseConnection
    Public Shared Sub GetEmployeeBioPicByEmployeeDeviceCode(EmployeeDeviceCode As String, ByRef EmployeeCode As String, ByRef objError As ErrorObj, ByRef pic As Byte())
        Dim objConnection As OleDbConnection = Nothing
        Try
            setupDB1(objConnection)
            objConnection.Open()

            Dim sqlSelect As New OleDbCommand()

            sqlSelect.CommandType = CommandType.Text
            sqlSelect.Connection = objConnection
            sqlSelect.CommandText = "select EmployeeCode,BIOPhotoPic from Employees where EmployeeCodeInDevice= ?"
            ' A Nothing device code is sent as an empty string. OleDb matches the ? placeholder by
            ' position, so the parameter name plays no part.
            sqlSelect.Parameters.AddWithValue("@EmployeeCodeInDevice", If(EmployeeDeviceCode, ""))
            sqlSelect.CommandText = RefineQueryForWeb(sqlSelect.CommandText, objConnection)
            Dim mySelectQuery As OleDbCommand = sqlSelect
            Dim myAdapter As New OleDbDataAdapter()
            myAdapter.SelectCommand = mySelectQuery
            Dim myDataSet As New DataSet()
            myAdapter.Fill(myDataSet)
            ' Only the first matching row is read. With no match, EmployeeCode and pic keep the
            ' values the caller passed in.
            If myDataSet.Tables(0).Rows.Count > 0 Then
                EmployeeCode = CStr(myDataSet.Tables(0).Rows(0)("EmployeeCode"))
                ' A DBNull photo makes the cast fail. That failure is swallowed, so pic stays
                ' unchanged while EmployeeCode is still set.
                Try
                    pic = CType(myDataSet.Tables(0).Rows(0)("BIOPhotoPic"), Byte())
                Catch ex As Exception

                End Try

            End If
            mySelectQuery.Dispose()
            myDataSet.Dispose()

            myDataSet = Nothing
        Catch ex As Exception
            ' The caller must pass an ErrorObj instance, because only its Message is assigned
            ' here.
            objError.Message = ex.Message

        Finally
            Try
                ' If setupDB1 failed, objConnection may still be Nothing. The inner Catch absorbs
                ' the resulting exception.
                If objConnection.State <> ConnectionState.Closed Then objConnection.Close()
                objConnection.Dispose()
            Catch ex As Exception

            End Try
        End Try
    End Sub
End Class
End Namespace
