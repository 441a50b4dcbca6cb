' Admin page for the SceneryFitCrowd entries. After the login and permission checks, an act query
' value of add, edit or del passes the work to Category.OtherCategory under the "SceneryFitCrowd"
' key and returns a script that reloads this page. With no act, the Repeater is bound to the
' entries read through WebCache.
Imports BrisaVia.BLL, BrisaVia.DbHelpers.StringExt, System.IO, System.Web.UI, System.Web.UI.WebControls

Partial Public Class Admin_SceneryFitCrowd
    Inherits Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("")
        Dim sAct As String = LCase(FilterStr(Request.QueryString("act"), False))
        ' Act is lowercased, so "Edit" and "edit" both match. An act that matches no Case still
        ' ends the response with nothing written, so the Repeater is bound only when act is empty.
        If sAct <> "" Then
            Select Case sAct
                Case "add"
                    Category.OtherCategory.Add("SceneryFitCrowd")
                    Response.Write("<script>location='Admin_SceneryFitCrowd.aspx';</script>")
                Case "edit"
                    Category.OtherCategory.Edit("SceneryFitCrowd")
                    Response.Write("<script>alert('恭喜您！修改成功!');location='Admin_SceneryFitCrowd.aspx';</script>")
                Case "del"
                    Category.OtherCategory.Del("SceneryFitCrowd")
                    Response.Write("<script>alert('删除成功!');location='Admin_SceneryFitCrowd.aspx';</script>")
            End Select
            Response.End()
        End If
        Repeater.DataSource = WebCache.Category.Read("SceneryFitCrowd")
        Repeater.DataBind()
    End Sub

End Class
