' Admin page that lists hotel brands from the category cache and applies edit, delete and add
' through Category.HotelBrand. A first GET with an act query value performs that action, redirects
' to the bare page and ends the response, so only a request without act reaches the list binding.
' Adds run on the Button1 postback, which skips binding and reloads the page instead.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BrisaVia.BLL

Partial Class Admin_HotelBrand
    Inherits System.Web.UI.Page
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("")
        If Page.IsPostBack = False Then
            Dim act As String = LCase(StringExt.FilterStr(Request.QueryString("act"), False))
            If act <> "" Then
                Select Case act
                    Case "edit"
                        Category.HotelBrand.Edit()
                        Response.Write("<script>alert('恭喜您！修改成功!');</script>")
                    Case "del"
                        Category.HotelBrand.Del()
                        Response.Write("<script>alert('删除成功!');</script>")
                End Select
                ' Runs for any non-empty act, even one matching no case, and drops the query
                ' string so a refresh does not repeat the action.
                Response.Write("<script>location='Admin_HotelBrand.aspx';</script>")
                Response.End()
            End If
            Repeater.DataSource = WebCache.Category.Read("HotelBrand")
            Repeater.DataBind()
            T_RanNum.Value = StringExt.GetRanNum()
        End If
    End Sub

    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Category.HotelBrand.Add()
        Response.Write("<script>location='Admin_HotelBrand.aspx';</script>")
        Response.End()
    End Sub
End Class
