' Manages hotel questions of type 0. The act query value either saves an answer or deletes
' questions. The same request then counts the questions and, through BindData, lists them page by
' page with their hotel and member names.
Imports System.Web
Imports System.Web.UI

Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports BrisaVia.BLL
Partial Class Admin_HotelQuestions
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("16,17")

        Dim Act As String = StringExt.FilterStr(Request.QueryString("act"), False).ToLower
        ' No redirect follows either action, so the same request goes on to recount and list the
        ' questions.
        If Act = "save" Then
            Admin.CheckPermissions("16")
            ' The ID comes from the query string, while the question and answer texts come from
            ' the posted form. The answer is filtered with True and the question with False.
            Questions.UpDate(Val(Request.QueryString("ID")), StringExt.FilterStr(Request.Form("Q_Questions"), False), StringExt.FilterStr(Request.Form("Q_Answers"), True))
        ElseIf Act = "del" Then
            Admin.CheckPermissions("17")
            Questions.Del(StringExt.FilterStr(Request.QueryString("Q_ID"), False))
        End If

        BrisaViaPage.RecordCount = Questions.Count("Q_Type=0")
    End Sub

    Public Sub BindData(ByVal sender As Object, ByVal e As EventArgs)
        ' The inner joins on Q_AdId=H_ID and Q_UserId=U_ID keep only questions that have both a
        ' hotel row and a user row, and the newest Q_ID comes first.
        Repeater.DataSource = Procedure.CommonPage("Q_ID,Q_Questions,Q_Answers,H_Name,Q_QDate,H_ID,U_ID,U_Name", "[" & StringExt.TablePrefix & "Questions] INNER JOIN [" & StringExt.TablePrefix & "Hotel] On Q_AdId=H_ID INNER JOIN [" & StringExt.TablePrefix & "User] On Q_UserId=U_ID", "Q_Type=0", " Order By Q_ID Desc", BrisaViaPage.PageSize, BrisaViaPage.CurrentPageIndex, BrisaViaPage.RecordCount)
        Repeater.DataBind()
    End Sub
End Class
