' Admin page for hotel impressions, which it keeps through Category.OtherCategory under the
' "HotelImpression" key. Unlike the brand and category pages, it has no postback check. It handles
' add, edit and delete all as act query actions, and each one redirects back to the bare page.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BrisaVia.BLL

Partial Class Admin_HotelImpression
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("")

        ' An act that matches none of the cases still reaches Response.End with nothing written,
        ' which leaves a blank page.
        Dim act As String = LCase(StringExt.FilterStr(Request.QueryString("act"), False))
        If act <> "" Then
            Select Case act
                Case "add"
                    Category.OtherCategory.Add("HotelImpression")
                    Response.Write("<script>location='Admin_HotelImpression.aspx';</script>")
                Case "edit"
                    Category.OtherCategory.Edit("HotelImpression")
                    Response.Write("<script>alert('恭喜您！修改成功!');location='Admin_HotelImpression.aspx';</script>")
                Case "del"
                    Category.OtherCategory.Del("HotelImpression")
                    Response.Write("<script>alert('删除成功!');location='Admin_HotelImpression.aspx';</script>")
            End Select
            Response.End()
        End If

        Repeater.DataSource = WebCache.Category.Read("HotelImpression")
        Repeater.DataBind()

    End Sub

End Class
