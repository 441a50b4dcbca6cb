Imports BrisaVia.BLL

Public Class Admin_AdminList
    Inherits System.Web.UI.Page

    Protected WithEvents Key As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents Repeater As System.Web.UI.WebControls.Repeater
    Protected WithEvents BrisaViaPage As Wuqi.Webdiyer.AspNetPager
    ''' <summary>
    ''' Starting at A_Id&gt;1 keeps the account with id 1 out of both the count and the list.
    ''' </summary>
    Public Where As String = "A_Id>1"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("")
        ' After a delete the page goes on to draw the list, with no redirect.
        If StringExt.FilterStr(Request.QueryString("act"), False) = "del" Then Admin.Del()
        Dim TmpKey As String = StringExt.FilterStr(Request.QueryString("Key"), False)
        Key.Value = TmpKey
        ' The key may match anywhere in the user name. The same Where feeds both Admin.Count and
        ' BindData, so the count and the pages agree.
        If TmpKey <> "" Then Where = Where & " And A_UserName Like '%" & TmpKey.Replace("'", "''") & "%'"
        BrisaViaPage.RecordCount = Admin.Count(Where)
    End Sub

    Public Sub BindData(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Accounts are listed by A_ID, newest first.
        Repeater.DataSource = Procedure.CommonPage("A_ID,A_UserName", "[" & StringExt.TablePrefix & "Admin]", Where, " Order By A_ID Desc", BrisaViaPage.PageSize, BrisaViaPage.CurrentPageIndex, BrisaViaPage.RecordCount)
        Repeater.DataBind()
    End Sub

End Class
