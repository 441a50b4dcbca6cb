' Loads one line order chosen by the query-string Id, shows its details, and on postback saves a
' new status mark. The login check and permission "56" run before any data is read. On postback,
' an order whose stored mark is below 4 takes a mark of 0 to 3 from the dropdown, with a cancel
' reason kept only for mark 1. An order with a higher mark resubmits its stored mark.
' LineOrder.UpDate then runs, and the response ends with a redirect to the order list. On first
' load, labels are filled and either the mark dropdown or a fixed status text is shown.
Imports BrisaVia.BLL
Imports BrisaVia.DbHelpers.StringExt

Partial Class Admin_LineOrderEdit
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("56")

        ' Val gives 0 for a missing or non-numeric Id, so such a request goes on to the empty-row
        ' check.
        Dim LineOrderId As Integer = Val(Request.QueryString("Id"))
        Dim Mark As Integer, Ok As Boolean = True, CancelReason As String
        CancelReason = Nothing
        Dim Data As DataTable = LineOrder.GetData(LineOrderId, "")
        If Data.Rows.Count = 0 Then
            Response.Write("参数错误")
            Response.End()
        End If
        If IsPostBack Then
            ' The form's mark is read only while the stored mark is below 4; at 4 or above the
            ' dropdown is hidden and the stored mark is saved unchanged.
            If Data.Rows(0).Item("O_Mark") < 4 Then
                Mark = Val(O_Mark.SelectedValue)
                ' A posted value outside 0 to 3, such as 5, clears Ok, so UpDate is skipped and
                ' the alert script is written instead.
                If Mark > 3 OrElse Mark < 0 Then
                    Ok = False
                End If
                If Mark = 1 Then
                    CancelReason = FilterStr(O_CancelReason.Text)
                End If
            Else
                Mark = Data.Rows(0).Item("O_Mark")
            End If
            ' AndAlso stops UpDate from being called when Ok is False.
            If Ok AndAlso LineOrder.UpDate(LineOrderId, Mark, CancelReason) Then
                Response.Write("<script language=""javascript"">location.href=""Admin_LineOrder.aspx"";</script>")
            Else
                Response.Write("<script language=""javascript"">alert('非法提交！');location.href=""Admin_LineOrder.aspx"";</script>")
            End If
            Response.End()
        End If
        O_LineName.Text = Data.Rows(0).Item("L_Name")
        O_UserName.Text = Member.GetData("U_Name", Data.Rows(0).Item("O_UserId"))("U_Name")
        O_StartDate.Text = Data.Rows(0).Item("O_StartDate")
        ' Party size is the adult count plus the children count, e.g. 2 + 1 shows 3.
        O_Quantity.Text = Data.Rows(0).Item("o_adult") + Data.Rows(0).Item("o_children")
        O_Contact.Text = Data.Rows(0).Item("O_Contact")
        O_Mobile.Text = Data.Rows(0).Item("O_Mobile")
        O_Email.Text = Data.Rows(0).Item("O_Email")
        O_Visitor.Text = Data.Rows(0).Item("O_Visitor").ToString()
        O_Text.Text = Data.Rows(0).Item("O_Text")
        O_FeesCount.Text = Data.Rows(0).Item("O_FeesCount")
        O_BonusCount.Text = Data.Rows(0).Item("O_BonusCount")
        O_CancelReason.Text = Data.Rows(0).Item("O_CancelReason")
        ' Below 4 the dropdown shows the stored mark; 4 shows a review-pending text with a link to
        ' that order's reviews; higher marks show the ended text.
        If Data.Rows(0).Item("O_Mark") < 4 Then
            ReviewsLink.Visible = False
            O_Mark.SelectedValue = Data.Rows(0).Item("O_Mark")
        Else
            O_Mark.Visible = False
            If Data.Rows(0).Item("O_Mark") = 4 Then
                ReviewsLink.Visible = True
                MarkStr.Text = "已点评(待审核)"
                ReviewsLink.NavigateUrl = "Admin_LineReviews.aspx?id=" & LineOrderId
                ReviewsLink.Text = "查看点评"
            Else
                MarkStr.Text = "已结束"
            End If
        End If
        Data.Dispose()
    End Sub

End Class
