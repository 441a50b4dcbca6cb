' Admin page for the SceneryImpression entries. After the login and permission checks, an act
' query value of add, edit or del passes the work to Category.OtherCategory under the
' "SceneryImpression" key and returns a script that reloads this page. With no act, the Repeater
' is bound to the entries read through WebCache.
Imports BrisaVia.BLL, BrisaVia.DbHelpers.StringExt, System.IO, System.Web.UI, System.Web.UI.WebControls

Partial Public Class Admin_SceneryImpression
    Inherits Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("")
        Dim sAct As String = LCase(FilterStr(Request.QueryString("act"), False))
        ' Act is lowercased, so "ADD" and "add" both match. An act that matches no Case still ends
        ' the response with nothing written, so the Repeater is bound only when act is empty.
        If sAct <> "" Then
            Select Case sAct
                Case "add"
                    Category.OtherCategory.Add("SceneryImpression")
                    Response.Write("<script>location='Admin_SceneryImpression.aspx';</script>")
                Case "edit"
                    Category.OtherCategory.Edit("SceneryImpression")
                    Response.Write("<script>alert('恭喜您！修改成功!');location='Admin_SceneryImpression.aspx';</script>")
                Case "del"
                    Category.OtherCategory.Del("SceneryImpression")
                    Response.Write("<script>alert('删除成功!');location='Admin_SceneryImpression.aspx';</script>")
            End Select
            Response.End()
        End If
        Repeater.DataSource = WebCache.Category.Read("SceneryImpression")
        Repeater.DataBind()
    End Sub

End Class
