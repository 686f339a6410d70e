' Returns an empty copy of the attendancelogs table so callers get its columns without data: a
' one-row query chosen by DBTypeCode is filled, its rows are cleared, and the connection is
' closed.
Imports System.Data.OleDb
Imports System.Runtime.CompilerServices
Imports System
Imports System.Net.Mail
Imports System.Web.Mail
Imports System.Web
Imports System.Web.UI
Imports System.IO.File
Imports System.Net.FtpWebRequest
Imports System.Data.SqlClient
Imports System.Management

Namespace Manage

    Partial Public Class CalculateAttendenceManagement
        Inherits DatabaseConnection

        Private Shared ContinousLateCount As Int32 = 0
        Public Shared DiffLoadEmployeedataset As Int32 = 0


        Public Shared ThreadStatus As String
        Public Shared dsGlobalAttendanceLogs As DataSet = Nothing
        Public Shared objLock As New Object()

        ''' <summary>
        ''' The caller's variable is replaced by a new DataSet whose first table has the columns but
        ''' no rows.
        ''' </summary>
        Public Shared Sub GetAttendanceLogEmptyTable(ByRef dsDataSet As DataSet)
            Dim oledbTransaction As OleDb.OleDbConnection = Nothing
            setupDB(oledbTransaction)
            dsDataSet = New DataSet
            Dim oCmd1 As New OleDbCommand
            Select Case DBTypeCode
                ' Each case limits the result to one row, because only the schema is kept.
                Case "123"
                    oCmd1.CommandText = "SELECT  * FROM attendancelogs where rownum < 2 "
                Case "789"
                    oCmd1.CommandText = "SELECT TOP 1 * FROM attendancelogs "
                Case "319"
                    oCmd1.CommandText = "SELECT TOP 1 * FROM attendancelogs "
            End Select
            MyFill(oCmd1, dsDataSet, oledbTransaction)
            ' Clearing the rows leaves the column definitions of the filled table in place.
            dsDataSet.Tables(0).Rows.Clear()
            ' Errors from closing or disposing are caught and ignored, so they never reach the
            ' caller.
            Try
                oledbTransaction.Close()
                oledbTransaction.Dispose()
                oledbTransaction = Nothing

            Catch ex As Exception

            End Try

        End Sub

    End Class
End Namespace
