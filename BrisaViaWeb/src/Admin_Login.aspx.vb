' Admin sign-in page: a query value act=out signs the admin out and reloads this page in the top
' frame, while a postback checks the captcha before handing the credentials to Admin.AdminLogin
' and goes to Default.aspx on success.
Imports BrisaVia.DbHelpers
Imports BrisaVia.BLL
Partial Class Admin_Login
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            If LCase(FilterStr(Request.QueryString("act"), False)) = "out" Then
                Admin.LoginOut()
                Response.Write("<script>top.location.href=""Admin_Login.aspx"";</script>")
            End If
            UserName.Focus()
        End If
    End Sub

    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The typed code is lower-cased before checking, and a failed check stops here before any
        ' credentials are tried.
        If Not CheckCode(LCase(FilterStr(Proof.Text, False))) Then
            ClientScript.RegisterStartupScript(Me.GetType(), "", "<script>alert('验证码错误，请刷新后重填！');</script>")
            Exit Sub
        End If
        If Admin.AdminLogin(UserName.Text, UserPass.Text, 0) Then
            Response.Redirect("Default.aspx")
        End If
    End Sub

End Class
