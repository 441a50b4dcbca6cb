' Admin page for the flat "LineImpression" list: after the login check, an "act" of add, edit or
' del goes to OtherCategory with that key, then the browser returns to this page. With no act, the
' cached table under the same key is bound to the repeater.
Imports BrisaVia.BLL

Partial Public Class Admin_LineImpression
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("")
        Dim Act As String = LCase(StringExt.FilterStr(Request.QueryString("act"), False))
        If Act <> "" Then
            Select Case Act
                Case "add"
                    Category.OtherCategory.Add("LineImpression")
                    Response.Write("<script>location='Admin_LineImpression.aspx';</script>")
                Case "edit"
                    Category.OtherCategory.Edit("LineImpression")
                    Response.Write("<script>alert('恭喜您！修改成功!');location='Admin_LineImpression.aspx';</script>")
                Case "del"
                    Category.OtherCategory.Del("LineImpression")
                    Response.Write("<script>alert('删除成功!');location='Admin_LineImpression.aspx';</script>")
            End Select
            ' Every handled action ends the response, so the listing is not rendered with it.
            Response.End()
        End If
        Repeater.DataSource = WebCache.Category.Read("LineImpression")
        Repeater.DataBind()
    End Sub

End Class
