' Admin page for the SceneryLevel entries, the same list that Admin_Scenery offers as levels.
' After the login and permission checks, an act value of add, edit or del passes the work to
' Category.OtherCategory under the "SceneryLevel" key and then reloads this page. With no act, the
' Repeater shows the entries read through WebCache.
Imports BrisaVia.BLL, BrisaVia.DbHelpers.StringExt, System.IO, System.Web.UI, System.Web.UI.WebControls

Partial Public Class Admin_SceneryLevel
    Inherits Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("")
        Dim sAct As String = LCase(FilterStr(Request.QueryString("act"), False))
        ' Act is lowercased before matching. Any non-empty act, known or not, ends the response
        ' here, so the Repeater is bound only when act is empty.
        If sAct <> "" Then
            Select Case sAct
                Case "add"
                    Category.OtherCategory.Add("SceneryLevel")
                    Response.Write("<script>location='Admin_SceneryLevel.aspx';</script>")
                Case "edit"
                    Category.OtherCategory.Edit("SceneryLevel")
                    Response.Write("<script>alert('恭喜您！修改成功!');location='Admin_SceneryLevel.aspx';</script>")
                Case "del"
                    Category.OtherCategory.Del("SceneryLevel")
                    Response.Write("<script>alert('删除成功!');location='Admin_SceneryLevel.aspx';</script>")
            End Select
            Response.End()
        End If
        Repeater.DataSource = WebCache.Category.Read("SceneryLevel")
        Repeater.DataBind()
    End Sub

End Class
