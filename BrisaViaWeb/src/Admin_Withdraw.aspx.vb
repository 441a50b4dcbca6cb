' Shows one withdrawal request to an admin and, on post back, saves its new status and reject
' reason. The record is loaded by Id before either path, so an unknown Id ends the response for
' both. A post back always ends the response after its redirect or alert, and only a first load
' fills the form fields.
Imports BrisaVia.BLL

Partial Class Admin_Withdraw
    Inherits System.Web.UI.Page
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim Id As Integer
        Dim Ok As Boolean
        Dim Mark As Integer
        Dim dt As DataTable
        Dim RejectReason As String
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If

        Call Admin.CheckPermissions("63")

        Id = Val(Request.QueryString("Id"))
        Ok = True
        RejectReason = ""
        dt = WithdrawData.GetData(Id, "")
        If dt.Rows.Count = 0 Then
            Response.Write("参数错误")
            Response.End()
        End If

        ' A record already at status 2 is locked, so any post for it is refused. A chosen status
        ' outside 0 to 2 is refused as well.
        If IsPostBack Then
            If dt.Rows(0).Item("W_Mark") <> 2 Then
                Mark = Val(W_Mark.SelectedValue)
                If Mark > 2 OrElse Mark < 0 Then
                    Ok = False
                End If

                ' The reject reason is read only for status 1, and other statuses save an empty
                ' reason.
                If Mark = 1 Then
                    RejectReason = FilterStr(W_RejectReason.Text, False)
                End If
            Else
                Ok = False
            End If

            If Ok AndAlso WithdrawData.UpDate(Id, Val(W_Mark.SelectedValue), RejectReason) Then
                Response.Write("<script language=""javascript"">location.href=""Admin_WithdrawList.aspx"";</script>")
            Else
                Response.Write("<script language=""javascript"">alert('非法提交！');history.go(-1);</script>")
            End If
            Response.End()
        End If

        W_Money.Text = dt.Rows(0).Item("W_Money")
        W_BankName.Text = dt.Rows(0).Item("W_BankName")
        W_KardName.Text = dt.Rows(0).Item("W_KardName")
        W_KardID.Text = dt.Rows(0).Item("W_KardID")
        W_CardId.Text = dt.Rows(0).Item("W_CardId")
        W_Mobile.Text = dt.Rows(0).Item("W_Mobile")
        W_Bak.Text = dt.Rows(0).Item("W_Bak")
        W_RejectReason.Text = dt.Rows(0).Item("W_RejectReason")

        ' Status 2 hides the selector and shows a fixed label instead, while other statuses
        ' preselect their current value.
        If dt.Rows(0).Item("W_Mark") = 2 Then
            W_Mark.Visible = False
            MarkStr.Text = "已提现"
        Else
            W_Mark.SelectedValue = dt.Rows(0).Item("W_Mark")
        End If
        dt.Dispose()
    End Sub
End Class
