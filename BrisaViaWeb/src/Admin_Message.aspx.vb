' Admin form for adding or editing one member message. Page_Load needs a login and permission 63
' or 64. On first load it either fills the fields from the message named by the ID query value
' (edit, permission 64) or proposes the next order number (add, permission 63). The recipient
' label shows the member's name, or an all-members label when the user ID is below 2.
' Button1_Click checks the title and text, then adds or edits and returns to the list page.
Imports BrisaVia.DbHelpers
Imports System.Data
Imports BrisaVia.BLL

Partial Class Admin_Message
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' ThisId is read from the query string on every request, so the click handler sees it too;
    ''' UserID is set only on first load.
    ''' </summary>
    Dim UserID, ThisId As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("63,64")
        ThisId = Val(Request.QueryString("ID"))
        If Not IsPostBack Then
            If ThisId > 0 Then
                Admin.CheckPermissions("64")
                Dim MyData As DataTable = Message.GetData(ThisId, 0)
                If MyData.Rows.Count = 0 Then
                    MyData.Clear()
                    Response.Write("参数错误")
                    Response.End()
                End If
                UserID = MyData.Rows(0)("M_UserID")
                M_Title.Text = MyData.Rows(0)("M_Title")
                ' Turns the stored HTML back into editable text: "&nbsp;" becomes a space and "<br
                ' />" becomes a line break.
                M_Text.Text = MyData.Rows(0)("M_Text").ToString.Replace("&nbsp;", " ").Replace("<br />", vbNewLine)
                M_OrderID.Text = MyData.Rows(0)("M_OrderID")
                MyData.Clear()
            Else
                Admin.CheckPermissions("63")
                UserID = Val(Request.QueryString("UserID"))
                ' The proposed order is the current maximum plus one; if the result string is
                ' empty, Val gives 0 and the order becomes 1.
                M_OrderID.Text = Val(DbHelper.ExecuteScalarToStr(CommandType.Text, "Select Max(M_OrderId) From [" & TablePrefix & "Message]")) + 1
            End If
            If UserID < 2 Then
                M_UserName.Text = "全部会员"
            Else
                Dim MyData As DataRow = Member.GetData("U_Name", UserID)
                If MyData Is Nothing Then
                    MyData = Nothing
                    Response.Write("参数错误")
                    Response.End()
                Else
                    M_UserName.Text = MyData("U_Name")
                End If
                MyData = Nothing
            End If
        End If
    End Sub

    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Admin.CheckPermissions(If(ThisId > 0, "64", "63"))
        Dim Text As String = FilterStr(M_Text.Text, True)
        Dim Title As String = FilterStr(M_Title.Text, False)
        If Title = "" Then
            Response.Write("标题不能为空")
            Response.End()
        End If
        If Text = "" Then
            Response.Write("内容不能为空")
            Response.End()
        End If
        If ThisId = 0 Then
            ' A new message takes its recipient from the UserID query value again, because the
            ' field set in Page_Load is not kept across postbacks.
            Message.Add(Val(Request.QueryString("UserID")), Title, Text, Val(M_OrderID.Text))
        Else
            Message.Edit(ThisId, Title, Text, Val(M_OrderID.Text))
        End If
        Response.Write("<script>location='Admin_MessageList.aspx';</script>")
        Response.End()
    End Sub
End Class
