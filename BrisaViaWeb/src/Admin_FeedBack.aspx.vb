Imports BrisaVia.BLL

Public Class Admin_FeedBack
    Inherits System.Web.UI.Page

    Private KeyStr, Where, TypeStr As String
    Protected WithEvents Type As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Key As System.Web.UI.WebControls.TextBox
    Protected WithEvents Repeater As System.Web.UI.WebControls.Repeater
    Protected WithEvents BrisaViaPage As Wuqi.Webdiyer.AspNetPager

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("55")
        ' A delete ends with a redirect to the bare page, so the filters in the query string are
        ' dropped.
        If StringExt.FilterStr(Request.QueryString("act"), False) = "del" Then FeedBack.Del() : Response.Write("<script>location='Admin_FeedBack.aspx';</script>") : Response.End()
        TypeStr = StringExt.FilterStr(Request.QueryString("Type"), False)
        ' The query string values are put back into the controls, so the filters stay shown while
        ' paging.
        Type.SelectedValue = TypeStr
        KeyStr = StringExt.FilterStr(Request.QueryString("Key"), False)
        Key.Text = KeyStr
        Dim WhereSql As New System.Text.StringBuilder
        ' Each condition is written with a leading " And ", and the first five characters are cut
        ' below. Type "a" with Key "b" gives F_Type='a' And F_Text Like '%b%', and no filters
        ' leave Where empty.
        If TypeStr <> "" Then WhereSql.Append(" And F_Type='").Append(TypeStr.Replace("'", "''")).Append("'")
        If KeyStr <> "" Then WhereSql.Append(" And F_Text Like '%").Append(KeyStr.Replace("'", "''")).Append("%'")
        If WhereSql.ToString <> "" Then WhereSql.Remove(0, 5)
        Where = WhereSql.ToString
        WhereSql = Nothing
        ' BindData reads the same Where field, so the count and the pages use one filter.
        BrisaViaPage.RecordCount = FeedBack.Count(Where)
    End Sub

    Public Sub BindData(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Feedback is listed by F_ID, newest first.
        Repeater.DataSource = Procedure.CommonPage("F_ID,F_Type,F_Text,F_Contact,F_IP,F_Date", "[" & StringExt.TablePrefix & "FeedBack]", Where, " Order By F_ID Desc", BrisaViaPage.PageSize, BrisaViaPage.CurrentPageIndex, BrisaViaPage.RecordCount)
        Repeater.DataBind()
    End Sub

End Class
