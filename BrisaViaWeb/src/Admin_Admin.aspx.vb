Imports BrisaVia.BLL

Public Class Admin_Admin
    Inherits System.Web.UI.Page
    Protected WithEvents navIgation As System.Web.UI.WebControls.Label
    Protected WithEvents BrisaViaForm As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents UserName As System.Web.UI.WebControls.TextBox
    Protected WithEvents UserPass As System.Web.UI.WebControls.TextBox
    Protected WithEvents oPass As System.Web.UI.WebControls.TextBox
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' ThisId comes from the ID query value: 0 means add a new administrator and values above 1
    ''' update that record, while 1 matches neither branch in Button1_Click, so that submit goes
    ''' straight to the list redirect.
    ''' </summary>
    Public ThisId As Integer
    ''' <summary>
    ''' Holds the stored A_Permissions of the record being edited; it stays empty on add and on
    ''' every postback, because Page_Load exits before filling it.
    ''' </summary>
    Public Permissions As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("0")
        ' Read before the postback exit so Button1_Click still sees the ID on submit; Val turns a
        ' missing or non-numeric value into 0, which selects add mode.
        ThisId = Val(Request.QueryString("ID"))
        If Page.IsPostBack Then Exit Sub
        If ThisId = 0 Then
            navIgation.Text = "添加管理员"
        Else
            Dim dt As DataTable = Admin.GetData(ThisId, "A_UserName,A_Permissions")
            ' Ending the response here keeps Rows(0) from being read on an empty result.
            If dt.Rows.Count = 0 Then
                Response.Write("<script>alert('参数错误!');history.go(-1);</script>")
                Response.End()
            End If
            UserName.Text = dt.Rows(0)("A_UserName")
            Permissions = dt.Rows(0)("A_Permissions")
            dt.Clear()
        End If
    End Sub

    Protected Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim TmpUserName As String = StringExt.FilterStr(UserName.Text, False), TmpUserPass As String = StringExt.FilterStr(UserPass.Text, False), TmpPermissions As String
        ' Wrapping the list in commas lets ",0," match only a whole entry: "0,5" becomes ",0,5,"
        ' and is rejected, while "10" becomes ",10," and passes.
        TmpPermissions = "," & StringExt.FilterStr(Request.Form("Permissions"), False) & ","
        If TmpPermissions.IndexOf(",0,") <> -1 OrElse TmpUserName = "" Then
            Response.Write("<script>alert('非法提交!');history.go(-1);</script>")
            Response.End()
        End If
        ' An empty password is passed on as an empty string instead of being hashed.
        If TmpUserPass <> "" Then TmpUserPass = StringExt.MD5(TmpUserPass, 32)
        If ThisId > 1 Then
            Admin.UpDate(ThisId, TmpUserName, TmpUserPass, TmpPermissions)
        ElseIf ThisId = 0 Then
            ' The string Add returns is reused in the password variable; any non-empty value is
            ' shown to the user as the alert text.
            TmpUserPass = Admin.Add(TmpUserName, TmpUserPass, TmpPermissions)
            If TmpUserPass <> "" Then
                Response.Write("<script>alert('" & TmpUserPass & "!');history.go(-1);</script>")
                Response.End()
            End If
        End If
        Response.Write("<script>location='Admin_AdminList.aspx';</script>")
        Response.End()
    End Sub
End Class
