' Lists line questions (Q_Type=2) page by page, and saves answers or deletes entries. An act of
' "save" updates the question and answer for the query-string ID from the posted form. An act of
' "del" removes by Q_ID. Each action checks its own permission code. There is no redirect after an
' action, so the list renders in the same request.
Imports BrisaVia.BLL
Imports BrisaVia.DbHelpers.StringExt

Partial Class Admin_LineQuestions
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("61,62")
        Dim act As String = FilterStr(Request.QueryString("act")).ToLower
        If act = "save" Then
            Admin.CheckPermissions("61")
            Questions.UpDate(Val(Request.QueryString("ID")), FilterStr(Request.Form("Q_Questions")), FilterStr(Request.Form("Q_Answers"), True))
        ElseIf act = "del" Then
            Admin.CheckPermissions("62")
            Questions.Del(FilterStr(Request.QueryString("Q_ID")))
        End If
        ' Count filters only on Q_Type=2 in the questions table, while BindData's query also joins
        ' the line and user tables.
        BrisaViaPage.RecordCount = Questions.Count("Q_Type=2")
    End Sub

    Public Sub BindData(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The inner joins return only questions that have a matching line row and a matching user
        ' row.
        Repeater.DataSource = Procedure.CommonPage("Q_ID,Q_Questions,Q_Answers,L_Name,Q_QDate,L_ID,U_ID,U_Name", "[" & TablePrefix & "Questions] INNER JOIN [" & TablePrefix & "Line] On Q_AdId=L_ID INNER JOIN [" & TablePrefix & "User] On Q_UserId=U_ID", "Q_Type=2", " Order By Q_ID Desc", BrisaViaPage.PageSize, BrisaViaPage.CurrentPageIndex, BrisaViaPage.RecordCount)
        Repeater.DataBind()
    End Sub

End Class
