' Lists news reviews joined with their author and news title, optionally filtered by user or news
' id, and deletes reviews when act is del. Page_Load builds Where as a chain of " And ..." clauses
' and sets the record count that BindData's paged query relies on.
Imports BrisaVia.BLL
Imports BrisaVia.DbHelpers

Public Class Admin_NewsReviewsList
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>") : Response.End()
        End If
        Admin.CheckPermissions("7")
        If FilterStr(Request.QueryString("act"), False).ToLower = "del" Then
            NewsReviews.Del()
            ' Redirecting to the bare URL drops act=del, so a browser refresh does not repeat the
            ' delete.
            Response.Write("<script language=""javascript"">location.href=""Admin_NewsReviewsList.aspx"";</script>") : Response.End()
        End If
        Dim U_Id As Integer = CInt(Val(Request.QueryString("Uid")))
        Dim N_Id As Integer = CInt(Val(Request.QueryString("Nid")))
        ' A Uid of 1 or less adds no user filter.
        If U_Id > 1 Then Where = " And R_UserId=" & U_Id
        If N_Id > 0 Then Where &= " And R_NewsId=" & N_Id
        ' Mid from position 6 strips the leading " And " for Count, while BindData appends Where
        ' whole after its join condition.
        BrisaViaPage.RecordCount = NewsReviews.Count(CStr(IIf(Where <> "", Mid(Where, 6), "")))
    End Sub

    Private Where As String = ""
    Public Sub BindData(ByVal sender As Object, ByVal e As EventArgs)
        Repeater.DataSource = Procedure.CommonPage("R_ID,R_AddDate,R_Text,R_UserId,R_NewsId,U_Name,N_Title", "[" & TablePrefix & "NewsReviews],[" & TablePrefix & "User],[" & TablePrefix & "News]", "R_UserId=U_Id And R_NewsId=N_Id" & Where, " Order By R_ID Desc", BrisaViaPage.PageSize, BrisaViaPage.CurrentPageIndex, BrisaViaPage.RecordCount)
        Repeater.DataBind()
    End Sub
End Class
