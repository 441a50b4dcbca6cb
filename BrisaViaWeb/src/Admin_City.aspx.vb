Imports BrisaVia.BLL
Imports System.Data

Public Class Admin_City
    Inherits System.Web.UI.Page

    Protected WithEvents Repeater As System.Web.UI.WebControls.Repeater

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        ' The permission code passed here is an empty string.
        Admin.CheckPermissions("")
        ' LCase lets "Edit" or "DEL" match the lower-case cases below.
        Dim Act As String = LCase(StringExt.FilterStr(Request.QueryString("act"), False))
        If Act <> "" Then
            Select Case Act
                Case "add" : Category.City.Add() : Response.Write("<script>location='Admin_City.aspx';</script>")
                Case "edit" : Category.City.Edit() : Response.Write("<script>alert('恭喜您！修改成功!');location='Admin_City.aspx';</script>")
                Case "del" : Category.City.Del() : Response.Write("<script>alert('删除成功!');location='Admin_City.aspx';</script>")
            End Select
            ' Any non-empty act ends the response here, including an unknown value, which writes
            ' no script at all.
            Response.End()
        End If
        ' An empty filter and sort keep the cached table's order, CurrentRows skips rows marked
        ' deleted, and ToTable binds the Repeater to a new table.
        Repeater.DataSource = New DataView(WebCache.Category.Read("City"), "", "", DataViewRowState.CurrentRows).ToTable
        Repeater.DataBind()
    End Sub

End Class
