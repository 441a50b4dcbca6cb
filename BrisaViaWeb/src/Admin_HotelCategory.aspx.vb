' Admin page for hotel categories that works like the brand page. A first GET with act=edit or
' act=del calls Category.HotelCategory, then alerts and redirects within one script. A plain GET
' binds the cached HotelCategory list. Adds come from the Button1 postback, which redirects so
' that a fresh GET rebinds the list.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BrisaVia.BLL

Partial Class Admin_HotelCategory
    Inherits System.Web.UI.Page
    Public TPath As String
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
                        Category.HotelCategory.Edit()
                        Response.Write("<script>alert('恭喜您！修改成功!');location='Admin_HotelCategory.aspx';</script>")

                    Case "del"
                        Category.HotelCategory.Del()
                        Response.Write("<script>alert('删除成功!');location='Admin_HotelCategory.aspx';</script>")
                End Select

                ' Each case writes its own redirect, so an act value that matches no case ends
                ' here with an empty response.
                Response.End()
            End If
            Repeater.DataSource = WebCache.Category.Read("HotelCategory")
            Repeater.DataBind()
        End If
    End Sub

    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Category.HotelCategory.Add()
        Response.Write("<script>location='Admin_HotelCategory.aspx';</script>")
        Response.End()
    End Sub
End Class
