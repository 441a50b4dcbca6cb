' Lists withdrawal requests joined with their users, filtered by status and optionally by user. On
' first load Page_Load handles a delete action, builds the Where clause from the query string and
' sets the pager's record count. BindData then pages through the joined tables with that clause,
' ordered by status and then newest first.
Imports System.Text
Imports BrisaVia.BLL

Partial Class Admin_WithdrawList
    Inherits System.Web.UI.Page
    Dim T As Integer
    Dim UserId As Integer
    Dim KeyStr As String
    Dim Where As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If

        Call Admin.CheckPermissions("63,64")

        If Not IsPostBack Then
            If FilterStr(Request.QueryString("act"), False) = "del" Then
                Call Admin.CheckPermissions("64")
                Call WithdrawData.Del(FilterStr(Request.QueryString("ID"), False))
                Response.Write("<script>location='Admin_WithdrawList.aspx';</script>")
                Response.End()
            End If

            ' t maps to status: 1 to 0, 2 to 1 and 3 to 2, and any other value adds no status
            ' filter.
            T = Val(Request.QueryString("t"))
            Mark.SelectedValue = T

            UserId = Val(Request.QueryString("UserId"))

            Dim sql As StringBuilder = New StringBuilder

            If T = 1 Then
                sql.Append(" And W_Mark=0")
            ElseIf T = 2 Then
                sql.Append(" And W_Mark=1")
            ElseIf T = 3 Then
                sql.Append(" And W_Mark=2")
            End If

            If UserId > 0 Then
                sql.Append(" And W_UserId=" & UserId)
            End If

            ' Each clause starts with " And ", so the first five characters are dropped. For
            ' example, t=3 and UserId=7 give "W_Mark=2 And W_UserId=7", and no filters give an
            ' empty Where.
            If sql.ToString <> "" Then
                sql.Remove(0, 5)
            End If

            Where = sql.ToString
            sql = Nothing

            BrisaViaPage.RecordCount = WithdrawData.Count(Where)
        End If
    End Sub

    Sub BindData(ByVal sender As Object, ByVal e As EventArgs)
        Repeater.DataSource = Procedure.CommonPage("W_ID,W_Money,W_Date,W_Mark,W_KardName,W_KardID,U_ID,U_Name", "[" & TablePrefix & "Withdraw] INNER JOIN [" & TablePrefix & "User] ON U_ID=W_UserId", Where, " Order By W_Mark,W_ID Desc", BrisaViaPage.PageSize, BrisaViaPage.CurrentPageIndex, BrisaViaPage.RecordCount)
        Repeater.DataBind()
    End Sub
End Class
