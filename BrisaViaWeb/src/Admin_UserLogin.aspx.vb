' Logs a signed-in admin in as a chosen member by passing that member's stored name and password
' to Member.Login.
Imports BrisaVia.BLL

Partial Public Class Admin_UserLogin
    Inherits System.Web.UI.Page
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If

        Call Admin.CheckPermissions("1,2,3,63")

        Dim dr As DataRow = Member.GetData("U_Name,U_Pass", Val(Request.QueryString("ID")))
        ' An unknown ID ends the response here, before any login is tried.
        If dr Is Nothing Then
            Response.Write("参数错误")
            Response.End()
        End If

        Dim Tip As String = Member.Login(dr("U_Name").ToString, dr("U_Pass").ToString, True)
        ' An empty tip means the login succeeded.
        If Tip = "" Then
            Response.Redirect(WebPath & "UserCenter/")
        Else
            Response.Write(Tip)
        End If
    End Sub
End Class
