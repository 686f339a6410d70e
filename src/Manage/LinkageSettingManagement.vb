' Manages LinkageSettings rows, each tied to a controller by ControllerId. The shared methods
' validate, add, update, soft-delete and read them. Every method brackets its commands with
' SetupDB and UnloadDB, and it reports caught exceptions by setting objError.Message.
' AddLinkageSetting and UpdateLinkageSetting first call ValidateLinkageSetting, and they stop on
' any non-empty result. Deleted rows keep RecordStatus=0, and the readers shown here and the
' duplicate check look only at rows with RecordStatus=1.
Imports eTimeTrackLiteLibrary.Utilities.CommonFunctions
Imports eTimeTrackLiteLibrary.Data.Master
Imports eTimeTrackLiteLibrary.Data.Common
Imports System.Data.OleDb

Namespace Manage
    Public Class LinkageSettingManagement
        Inherits DatabaseConnection
        ''' <summary>
        ''' Lists one controller's active linkage settings, joined with Controllers to add
        ''' ControllerName. A row is left out if its controller is inactive.
        ''' </summary>
        Public Shared Sub GetLinkageSettings(ByRef objdataView As DataView, ByVal ControllerId As Integer, ByRef objError As ErrorObj)
            Try
                SetupDB()
                Dim objOleDbCommand As New System.Data.OleDb.OleDbCommand
                objOleDbCommand.CommandText = "SELECT LinkageSettings.LinkageSettingId, LinkageSettings.LinkageSettingName, LinkageSettings.ControllerId, LinkageSettings.EventType, LinkageSettings.InAddr, LinkageSettings.OutType, LinkageSettings.OutAddr, LinkageSettings.OutTime, LinkageSettings.Reserved, LinkageSettings.RecordStatus, Controllers.ControllerName FROM LinkageSettings INNER JOIN Controllers ON LinkageSettings.ControllerId = Controllers.ControllerId where Controllers.RecordStatus=1 and LinkageSettings.RecordStatus=1 and LinkageSettings.ControllerId=" & ControllerId & ""
                Dim DS As New DataSet
                MyFill(objOleDbCommand, DS)
                objdataView = DS.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message

            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Inserts a validated linkage setting and writes the new id back into the caller's object.
        ''' </summary>
        Public Shared Sub AddLinkageSetting(ByRef ObjLinkageSetting As LinkageSetting, ByRef objError As ErrorObj)
            objError.Message = ValidateLinkageSetting(ObjLinkageSetting)
            If Not objError.Message = "" Then Exit Sub
            Try
                SetupDB()
                ' ControllerId is inlined without quotes, and RecordStatus is fixed at 1. That
                ' leaves seven ? markers, bound by position to the seven parameters below in this
                ' order.
                Dim sqlQueryLS As String = "Insert into LinkageSettings(LinkageSettingName,ControllerId,EventType,InAddr,OutType,OutAddr,OutTime,Reserved,RecordStatus) values(?," & ObjLinkageSetting.ControllerId & ",?,?,?,?,?,?,1)"
                Dim objOLDCommand As New OleDbCommand(sqlQueryLS)
                objOLDCommand.Parameters.AddWithValue("@LinkageSettingName", Trim(ObjLinkageSetting.LinkageSettingName))
                objOLDCommand.Parameters.AddWithValue("@EventType", If(ObjLinkageSetting.EventType, ""))
                objOLDCommand.Parameters.AddWithValue("@InAddr", If(ObjLinkageSetting.InAddr, ""))
                objOLDCommand.Parameters.AddWithValue("@OutType", If(ObjLinkageSetting.OutType, ""))
                objOLDCommand.Parameters.AddWithValue("@OutAddr", If(ObjLinkageSetting.OutAddr, ""))
                objOLDCommand.Parameters.AddWithValue("@OutTime", If(ObjLinkageSetting.OutTime, ""))
                objOLDCommand.Parameters.AddWithValue("@Reserved", If(ObjLinkageSetting.Reserved, ""))
                MyExecuteNonQuery(objOLDCommand)
                ' Unlike the leave-type insert, this takes the largest LinkageSettingId in the
                ' whole table, with no name filter, as the new row's id.
                Dim objOleDbCommand As New OleDbCommand("Select max(LinkageSettingId) as LinkageSettingId From LinkageSettings")
                Dim DTLs As New DataTable
                MyTableFill(objOleDbCommand, DTLs)
                If DTLs.Rows.Count > 0 Then
                    ObjLinkageSetting.LinkageSettingId = DTLs.Rows(0)("LinkageSettingId")
                End If

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Updates the row with the given id, together with its ControllerId, after validation.
        ''' </summary>
        Public Shared Sub UpdateLinkageSetting(ByRef ObjLinkageSetting As LinkageSetting, ByRef objError As ErrorObj)
            objError.Message = ValidateLinkageSetting(ObjLinkageSetting)
            If Not objError.Message = "" Then Exit Sub
            Try
                SetupDB()
                ' The RecordStatus=1 condition means a soft-deleted row is never changed. An
                ' update aimed at such a row reports no error and affects nothing.
                Dim sqlQuery As String = "Update LinkageSettings set LinkageSettingName=?,ControllerId='" & ObjLinkageSetting.ControllerId & "',EventType=?,InAddr=?,OutType=?,OutAddr=?,OutTime=?,Reserved= ?  where RecordStatus=1 and LinkageSettingId=" & ObjLinkageSetting.LinkageSettingId & ""
                Dim objOLDCommand As New OleDbCommand(sqlQuery)
                objOLDCommand.Parameters.AddWithValue("@LinkageSettingName", Trim(ObjLinkageSetting.LinkageSettingName))
                objOLDCommand.Parameters.AddWithValue("@EventType", If(ObjLinkageSetting.EventType, ""))
                objOLDCommand.Parameters.AddWithValue("@InAddr", If(ObjLinkageSetting.InAddr, ""))
                objOLDCommand.Parameters.AddWithValue("@OutType", If(ObjLinkageSetting.OutType, ""))
                objOLDCommand.Parameters.AddWithValue("@OutAddr", If(ObjLinkageSetting.OutAddr, ""))
                objOLDCommand.Parameters.AddWithValue("@OutTime", If(ObjLinkageSetting.OutTime, ""))
                objOLDCommand.Parameters.AddWithValue("@Reserved", If(ObjLinkageSetting.Reserved, ""))
                MyExecuteNonQuery(objOLDCommand)

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Soft-deletes without checking whether anything else refers to the setting.
        ''' </summary>
        Public Shared Sub DeleteLinkageSetting(ByRef LinkageSettingId As Integer, ByRef objError As ErrorObj)
            Try
                SetupDB()
                ' Only the name gets the prefix, so "Door1" becomes "del_Door1".
                Dim objOLDCommand As New OleDbCommand("Update LinkageSettings set RecordStatus=0, LinkageSettingName= 'del_'+ LinkageSettingName   where LinkageSettingId= " & LinkageSettingId & "")
                MyExecuteNonQuery(objOLDCommand)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Requires a name of at most 50 untrimmed characters and a non-zero ControllerId, and then
        ''' checks for duplicates.
        ''' </summary>
        Public Shared Function ValidateLinkageSetting(ByVal objLinkageSetting As LinkageSetting) As String
            If Trim(objLinkageSetting.LinkageSettingName) = "" Then
                Return "Please enter Linkage Setting Name."
            End If
            If Len(objLinkageSetting.LinkageSettingName) > 50 Then
                Return "Please enter  Linkage Setting Name with less than 50 characters."
            End If
            If objLinkageSetting.ControllerId = 0 Then
                Return "Please select  Controller ."
            End If
            Try
                SetupDB()
                Dim DTls As New DataTable
                ' On the same controller, among active rows other than this one, a duplicate is
                ' either the same name or the same combination of EventType, InAddr, OutType and
                ' OutAddr. OutTime and Reserved are not compared. For example, two differently
                ' named settings on controller 3 with identical values in those four fields are
                ' rejected.
                Dim objOleDbCommandLs As New OleDbCommand("Select LinkageSettingId From LinkageSettings where (LinkageSettingName=? or  (EventType=? and InAddr=? and OutType=? and OutAddr=?) ) and  ControllerId=" & objLinkageSetting.ControllerId & "  and  LinkageSettingId<>" & objLinkageSetting.LinkageSettingId & " and  RecordStatus = 1")
                objOleDbCommandLs.Parameters.AddWithValue("@LinkageSettingName", If(objLinkageSetting.LinkageSettingName, ""))
                objOleDbCommandLs.Parameters.AddWithValue("@EventType", If(objLinkageSetting.EventType, ""))
                objOleDbCommandLs.Parameters.AddWithValue("@InAddr", If(objLinkageSetting.InAddr, ""))
                objOleDbCommandLs.Parameters.AddWithValue("@OutType", If(objLinkageSetting.OutType, ""))
                objOleDbCommandLs.Parameters.AddWithValue("@OutAddr", If(objLinkageSetting.OutAddr, ""))
                MyTableFill(objOleDbCommandLs, DTls)
                If DTls.Rows.Count > 0 Then
                    Return "Linkage Setting already exists."
                End If

            Catch ex As Exception
                Return ex.Message
            Finally
                UnloadDB()
            End Try
            Return ""
        End Function
        ''' <summary>
        ''' Fills the caller's object from the active row with its LinkageSettingId. When no row
        ''' matches, the object is left unchanged.
        ''' </summary>
        Public Shared Sub GetLinkageSettingDetailsById(ByRef objLinkageSetting As LinkageSetting, ByRef objError As ErrorObj)
            Try
                SetupDB()
                Dim DT As New DataTable
                Dim objOleDbCommand As New System.Data.OleDb.OleDbCommand
                objOleDbCommand.CommandText = "select * from LinkageSettings where LinkageSettingId= " & objLinkageSetting.LinkageSettingId & " and RecordStatus=1 "
                MyTableFill(objOleDbCommand, DT)
                If DT.Rows.Count > 0 Then
                    ' ControllerId is not read back, so it keeps the value the caller set.
                    objLinkageSetting.LinkageSettingName = (DT.Rows(0)("LinkageSettingName"))
                    objLinkageSetting.EventType = (DT.Rows(0)("EventType"))
                    objLinkageSetting.InAddr = (DT.Rows(0)("InAddr"))
                    objLinkageSetting.OutType = (DT.Rows(0)("OutType"))
                    objLinkageSetting.OutAddr = (DT.Rows(0)("OutAddr"))
                    objLinkageSetting.OutTime = (DT.Rows(0)("OutTime"))
                    objLinkageSetting.Reserved = (DT.Rows(0)("Reserved"))
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB()
            End Try
        End Sub
    End Class
End Namespace
