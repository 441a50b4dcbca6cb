''' <summary>
''' Admin page that shows one scenery order by its Id and lets an administrator change its status.
''' Page_Load loads the order first and stops with an error text if no row exists. A postback saves
''' the chosen status and redirects to the order list, while a normal request fills the labels. A
''' status below 4 can be edited through the O_Mark list, 4 shows a link to the order's review, and
''' higher values are shown as ended.
''' </summary>
Public Class Admin_SceneryOrderEdit
    Inherits System.Web.UI.Page

    Protected WithEvents BrisaViaForm As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents O_SceneryName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents O_TicketsName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents O_Quantity As Global.System.Web.UI.WebControls.Label
    Protected WithEvents O_UserName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents O_PlayDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents O_Contact As Global.System.Web.UI.WebControls.Label
    Protected WithEvents O_Mobile As Global.System.Web.UI.WebControls.Label
    Protected WithEvents O_Email As Global.System.Web.UI.WebControls.Label
    Protected WithEvents O_FeesCount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents O_BonusCount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents O_Mark As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents MarkStr As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ReviewsLink As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents O_CancelReason As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Button1 As Global.System.Web.UI.WebControls.Button

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If BLL.Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        BLL.Admin.CheckPermissions("48") '权限检查

        Dim Id As Integer = Val(Request.QueryString("Id")), Ok As Boolean = True
        Dim CancelReason As String = Nothing, Mark As Integer
        Dim dt As DataTable = BLL.SceneryOrder.GetData(Id, "")
        ' The single-line If covers both statements, so Response.End runs only when no row was
        ' found.
        If dt.Rows.Count = 0 Then Response.Write("参数错误") : Response.End()

        If IsPostBack = True Then
            ' Only a stored status below 4 is taken from the list, and only values 0 to 3 are
            ' accepted; a posted 7 sets Ok to False. A higher stored status is saved again
            ' unchanged, and only status 1 sends a cancel reason.
            If dt.Rows(0)("O_Mark") < 4 Then
                Mark = Val(O_Mark.SelectedValue)
                If Mark > 3 Or Mark < 0 Then Ok = False
                If Mark = 1 Then CancelReason = DbHelpers.StringExt.FilterStr(O_CancelReason.Text, False)
            Else
                Mark = dt.Rows(0)("O_Mark")
            End If
            ' AndAlso skips the update when the value was rejected, and both failures show the
            ' alert before returning to the list.
            If Ok = True AndAlso BLL.SceneryOrder.UpDate(Id, Mark, CancelReason) = True Then
                Response.Write("<script language=""javascript"">location.href=""Admin_SceneryOrder.aspx"";</script>")
            Else
                Response.Write("<script language=""javascript"">alert('非法提交！');location.href=""Admin_SceneryOrder.aspx"";</script>")
            End If
            Response.End()
        End If

        O_SceneryName.Text = dt.Rows(0)("S_Name")
        O_TicketsName.Text = dt.Rows(0)("T_Name")
        O_UserName.Text = BLL.Member.GetData("U_Name", dt.Rows(0)("O_UserId"))("U_Name")
        O_PlayDate.Text = dt.Rows(0)("O_PlayDate").ToString
        O_Quantity.Text = dt.Rows(0)("O_Quantity").ToString
        O_Mobile.Text = dt.Rows(0)("O_Mobile").ToString
        O_Contact.Text = dt.Rows(0)("O_Contact").ToString
        O_FeesCount.Text = dt.Rows(0)("O_FeesCount").ToString
        O_BonusCount.Text = dt.Rows(0)("O_BonusCount").ToString
        O_CancelReason.Text = dt.Rows(0)("O_CancelReason").ToString
        O_Email.Text = dt.Rows(0)("O_Email").ToString
        ' Status 4 replaces the radio list with "已点评(待审核)" and a link to the review page; any
        ' status above 4 shows "已结束".
        If dt.Rows(0)("O_Mark") < 4 Then
            ReviewsLink.Visible = False
            O_Mark.SelectedValue = dt.Rows(0)("O_Mark")
        Else
            O_Mark.Visible = False
            If dt.Rows(0)("O_Mark") = 4 Then
                ReviewsLink.Visible = True
                MarkStr.Text = "已点评(待审核)"
                ReviewsLink.NavigateUrl = "Admin_SceneryReviews.aspx?id=" & Id
                ReviewsLink.Text = "查看点评"
            Else
                MarkStr.Text = "已结束"
            End If
        End If
        dt.Dispose()
    End Sub

End Class
