Imports BrisaVia.BLL

Public Class Admin_AdminPass
    Inherits System.Web.UI.Page
    Protected WithEvents BrisaViaForm As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents UserName As System.Web.UI.WebControls.TextBox
    Protected WithEvents UserPass As System.Web.UI.WebControls.TextBox
    Protected WithEvents oPass As System.Web.UI.WebControls.TextBox
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Taken from the session value AdminID rather than from the request; Val gives 0 if it is
    ''' missing.
    ''' </summary>
    Private AdminId As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        AdminId = Val(StringExt.GetSession("AdminID"))
        ' Filled only on the first load, so a name typed before submitting is not overwritten on
        ' postback.
        If Not IsPostBack Then UserName.Text = StringExt.FilterStr(StringExt.GetCookies("AdminName"), False)
    End Sub

    Protected Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim TmpUserName As String = StringExt.FilterStr(UserName.Text, False), TmpUserPass As String = StringExt.FilterStr(UserPass.Text, False)
        If TmpUserName = "" Then
            Response.Write("<script>alert('非法提交!');history.go(-1);</script>")
            Response.End()
        End If
        ' As on the admin edit page, only a non-empty password is turned into a 32-character MD5
        ' string; an empty one goes to UpDate as "".
        If TmpUserPass <> "" Then TmpUserPass = StringExt.MD5(TmpUserPass, 32)
        ' The permissions argument is passed as an empty string.
        Admin.UpDate(AdminId, TmpUserName, TmpUserPass, "")
        Response.Write("<script>alert('修改成功');location='Admin_AdminPass.aspx';</script>")
        Response.End()
    End Sub

End Class
