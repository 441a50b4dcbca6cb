Imports BrisaVia.BLL

Partial Class Admin_SceneryQuestions
    Inherits System.Web.UI.Page
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        ' Entering the page needs permission 53 or 54. Saving needs 53 and deleting needs 54.
        Admin.CheckPermissions("53,54")

        Select Case StringExt.FilterStr(Request.QueryString("act"), False).ToLower
            Case "save"
                Admin.CheckPermissions("53")
                ' The question and the answer pass through FilterStr with different second
                ' arguments (False for the question, True for the answer). The record id comes
                ' from the query string and falls back to 0 when it is not numeric.
                Questions.UpDate(CInt(Val(Request.QueryString("ID"))), StringExt.FilterStr(Request.Form("Q_Questions"), False), StringExt.FilterStr(Request.Form("Q_Answers"), True))
            Case "del"
                Admin.CheckPermissions("54")
                Questions.Del(StringExt.FilterStr(Request.QueryString("Q_ID"), False))
        End Select

        ' The count runs after any save or delete, so the pager total reflects that change. It
        ' uses the same Q_Type=1 filter as BindData.
        BrisaViaPage.RecordCount = Questions.Count("Q_Type=1")
    End Sub

    Sub BindData(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The inner joins attach the scenery name and the user name to each question. Newest
        ' questions come first.
        Repeater.DataSource = Procedure.CommonPage("Q_ID,Q_Questions,Q_Answers,S_Name,Q_QDate,S_ID,U_ID,U_Name", "[" & StringExt.TablePrefix & "Questions] INNER JOIN [" & StringExt.TablePrefix & "Scenery] On Q_AdId=S_ID INNER JOIN [" & StringExt.TablePrefix & "User] On Q_UserId=U_ID", "Q_Type=1", " Order By Q_ID Desc", BrisaViaPage.PageSize, BrisaViaPage.CurrentPageIndex, BrisaViaPage.RecordCount)
        Repeater.DataBind()
    End Sub
End Class
