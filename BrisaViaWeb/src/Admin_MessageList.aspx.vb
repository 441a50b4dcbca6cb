' Admin list of member messages, paged by the BrisaViaPage control. Page_Load needs a login and
' one of permissions 63, 64 or 65. It runs act=del (permission 65) or act=edit (permission 64) and
' reloads the list; otherwise it sets the record count from the optional UserId filter. BindData
' then pages a join of messages with users, ordered by order number and then newest ID.
Imports BrisaVia.DbHelpers
Imports BrisaVia.BLL

Partial Class Admin_MessageList
    Inherits System.Web.UI.Page
    Dim Where As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("63,64,65")
        If FilterStr(Request.QueryString("act"), False) = "del" Then
            Admin.CheckPermissions("65")
            Message.Del(FilterStr(Request.QueryString("M_ID"), False))
            Response.Write("<script>location='Admin_MessageList.aspx';</script>")
            Response.End()
        ElseIf FilterStr(Request.QueryString("act"), False) = "edit" Then
            Admin.CheckPermissions("64")
            Message.UpDateNameOrder()
            Response.Write("<script>location='Admin_MessageList.aspx';</script>")
            Response.End()
        End If
        Dim UserId As Integer = Val(Request.QueryString("UserId"))
        ' Only IDs above 1 filter the list; 0 or 1 shows every message, in line with the form
        ' treating IDs below 2 as all members.
        If UserId > 1 Then
            Where = "M_UserId=" & UserId
        End If
        BrisaViaPage.RecordCount = Message.Count(Where)
    End Sub

    Public Sub BindData(ByVal sender As Object, ByVal e As EventArgs)
        Repeater.DataSource = Procedure.CommonPage("M_ID,M_Text,M_OrderId,U_Name,M_UserId,M_Title", "[" & TablePrefix & "Message] INNER JOIN [" & TablePrefix & "User] ON U_ID=M_UserId", Where, " Order By M_OrderId,M_ID Desc", BrisaViaPage.PageSize, BrisaViaPage.CurrentPageIndex, BrisaViaPage.RecordCount)
        Repeater.DataBind()
    End Sub
End Class
