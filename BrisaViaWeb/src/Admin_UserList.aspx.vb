' Lists member accounts for the admin back end, with a keyword search and two query-string
' actions. Page_Load checks login and permissions, runs a delete or save action if asked, then
' builds the Where clause and sets the pager's record count. BindData reuses that Where to fetch
' one page of rows into the repeater.
Imports System.Text
Imports BrisaVia.BLL

Partial Class Admin_UserList
    Inherits System.Web.UI.Page
    Dim KeyStr As String
    Dim Where As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If

        Call Admin.CheckPermissions("1,2,3,63")

        ' Each action checks its own narrower permission, then ends the response after a script
        ' redirect back to the list.
        If FilterStr(Request.QueryString("act"), False) = "del" Then
            Call Admin.CheckPermissions("3")
            Call Member.Del(FilterStr(Request.QueryString("U_ID"), False).Replace(" ", ""), False)
            Response.Write("<script>location='Admin_UserList.aspx';</script>")
            Response.End()
        ElseIf FilterStr(Request.QueryString("act"), False) = "save" Then
            Call Admin.CheckPermissions("1")
            Call Member.UpDateMark()
            Response.Write("<script>location='Admin_UserList.aspx';</script>")
            Response.End()
        End If

        Dim sql As StringBuilder = New StringBuilder

        KeyStr = FilterStr(Request.QueryString("Key"), False)

        ' The base condition ends in a space, so each later clause can begin directly with "And".
        sql.Append(" U_ID>1 ")

        If KeyStr <> "" Then
            Key.Text = KeyStr
            ' Single quotes are doubled before the key is placed in the SQL text, e.g. O'Neil
            ' becomes O''Neil.
            Dim SafeKey As String = KeyStr.Replace("'", "''")
            ' An email-like key matches by substring, and a mobile-like key must match exactly.
            ' Anything else is searched in name, email and mobile.
            If ReTest(KeyStr, "email") Then
                sql.Append("And U_Email Like '%").Append(SafeKey).Append("%'")
            ElseIf ReTest(KeyStr, "mobile") Then
                sql.Append("And U_Mobile='").Append(SafeKey).Append("'")
            Else
                sql.Append("And (U_Name Like '%").Append(SafeKey).Append("%' Or U_Email Like '%").Append(SafeKey).Append("%' Or U_Mobile Like '%").Append(SafeKey).Append("%')")
            End If
        End If

        Where = sql.ToString
        sql = Nothing

        BrisaViaPage.RecordCount = Member.Count(Where)
    End Sub

    Sub BindData(ByVal sender As Object, ByVal e As EventArgs)
        Repeater.DataSource = Procedure.CommonPage("U_ID,U_Name,U_Mark,U_Email,U_Mobile,U_Bonus", "[" & TablePrefix & "User]", Where, " Order By U_ID Desc", BrisaViaPage.PageSize, BrisaViaPage.CurrentPageIndex, BrisaViaPage.RecordCount)
        Repeater.DataBind()
    End Sub
End Class
