' Shows one hotel order for editing and, on postback, saves a new status mark for it. The order
' row is loaded before the postback branch, so both paths read the stored O_Mark. Orders with a
' mark below 4 get their new mark from the O_Mark list, checked to lie between 0 and 3. Orders at
' 4 or above keep their stored mark and only show a status text, plus a review link when the mark
' is exactly 4.
Imports System.Web
Imports System.Web.UI

Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports BrisaVia.BLL
Partial Class Admin_HotelOrderEdit
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A visitor who is not logged in is sent to the login page in the top frame, and
        ' Response.End stops the rest of the load.
        If Admin.CheckLogin = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("11")
        
        ' Val gives 0 for a missing or non-numeric Id.
        Dim OrderId As Integer = Val(Request.QueryString("Id"))
        Dim Mark As Integer
        Dim IsMark As Boolean = True
        ' Stays Nothing unless the new mark is 1, so any other mark passes no cancel reason to the
        ' update.
        Dim CancelReason As String = Nothing

        Dim dt_data As DataTable = HotelOrder.GetData(OrderId, "")

        If dt_data.Rows.Count = 0 Then
            Response.Write("参数错误")
            Response.End()
        End If

        If IsPostBack Then
            ' Only orders with a stored mark below 4 take a mark from the form. For example, a
            ' posted value of 5 fails the 0 to 3 check, IsMark becomes False, and no update is
            ' made.
            If dt_data.Rows(0)("O_Mark") < 4 Then
                Mark = Val(O_Mark.SelectedValue)
                If Mark > 3 OrElse Mark < 0 Then
                    IsMark = False
                End If
                If Mark = 1 Then
                    CancelReason = StringExt.FilterStr(O_CancelReason.Text, False)
                End If
            Else
                ' Orders at 4 or above keep their stored mark, so the postback writes back the
                ' same value.
                Mark = dt_data.Rows(0)("O_Mark")
            End If

            If IsMark Then
                If HotelOrder.UpDate(OrderId, Mark, CancelReason) Then
                    Response.Write("<script language=""javascript"">location.href=""Admin_HotelOrder.aspx"";</script>")
                Else
                    Response.Write("<script language=""javascript"">alert('非法提交！');location.href=""Admin_HotelOrder.aspx"";</script>")
                End If
            Else
                Response.Write("<script language=""javascript"">alert('非法提交！');location.href=""Admin_HotelOrder.aspx"";</script>")
            End If
            ' Ends every postback here, so the fields below are filled only on first display.
            Response.End()
        End If

        O_HotelName.Text = dt_data.Rows(0)("H_Name")
        O_RoomName.Text = dt_data.Rows(0)("R_Name")
        ' Looks up the member name by the order's user id.
        O_UserName.Text = Member.GetData("U_Name", dt_data.Rows(0)("O_UserId"))("U_Name")
        O_StartDate.Text = dt_data.Rows(0)("O_StartDate")
        O_StopDate.Text = dt_data.Rows(0)("O_StopDate")
        O_Rooms.Text = dt_data.Rows(0)("O_Rooms")
        O_ComeNames.Text = dt_data.Rows(0)("O_ComeNames")
        O_Mobile.Text = dt_data.Rows(0)("O_Mobile")
        O_Email.Text = dt_data.Rows(0)("O_Email")
        O_Contact.Text = dt_data.Rows(0)("O_Contact")
        O_Arrivelatetime.Text = dt_data.Rows(0)("O_Arrivelatetime")
        O_Text.Text = dt_data.Rows(0)("O_Text")
        O_FeesCount.Text = dt_data.Rows(0)("O_FeesCount")
        O_BonusCount.Text = dt_data.Rows(0)("O_BonusCount")
        O_CancelReason.Text = dt_data.Rows(0)("O_CancelReason")

        ' Below 4, the editable list is preselected with the stored mark and the review link is
        ' hidden.
        If dt_data.Rows(0)("O_Mark") < 4 Then
            ReviewsLink.Visible = False
            O_Mark.SelectedValue = dt_data.Rows(0)("O_Mark")
        Else
            O_Mark.Visible = False
            If dt_data.Rows(0)("O_Mark") = 4 Then
                ReviewsLink.Visible = True
                MarkStr.Text = "已点评(待审核)"
                ' The review page receives the order id as its id parameter.
                ReviewsLink.NavigateUrl = "Admin_HotelReviews.aspx?id=" & OrderId
                ReviewsLink.Text = "查看点评"
            Else
                MarkStr.Text = "已结束"
            End If
        End If
        dt_data.Dispose()
    End Sub

End Class
