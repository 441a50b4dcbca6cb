' Lists text links (L_Type=0) with a keyword filter and paging, and supports bulk delete and bulk
' edit. Page_Load checks permissions, runs the requested action, builds the Where clause and sets
' the pager's RecordCount. BindData reads that Where clause and the pager state, so it depends on
' Load having run first.
Imports BrisaVia.BLL
Partial Class Admin_TextLinkList
    Inherits System.Web.UI.Page
    Private KeyStr, Where As String
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        '检查权限-----------------------
        Admin.CheckPermissions("36,37,38")
        '执行操作-----------------------
        Dim act As String = Request.QueryString("act").FilterStr
        If act = "del" Then '删除
            Admin.CheckPermissions("38")
            LinkData.Del()
        ElseIf act = "edit" Then '修改
            Admin.CheckPermissions("37")
            Dim sL_ID, LID() As String, i As Integer, L_ID, L_OrderID As Integer, L_Name, L_Url As String
            ' IDs arrive as a comma list: "3, 5" becomes "3,5", and each ID then reads its own
            ' fields such as L_Name_3.
            sL_ID = Request.Form("L_ID").FilterStr.Replace(" ", "")
            LID = Split(sL_ID, ",")
            For i = 0 To UBound(LID)
                L_ID = Val(LID(i))
                L_Name = Request.Form("L_Name_" & L_ID).FilterStr.Replace("&nbsp;", "")
                L_Url = Request.Form("L_Url_" & L_ID).FilterStr.Replace("&nbsp;", "")
                L_OrderID = Val(Request.Form("L_OrderID_" & L_ID))
                ' Rows with a non-positive ID or a blank name or URL are skipped without any
                ' message.
                If L_ID > 0 AndAlso L_Name <> "" AndAlso L_Url <> "" Then
                    LinkData.UpDate(L_ID, L_Name, 0, L_Url, "", L_OrderID)
                End If
            Next
            LID = Nothing
        End If
        KeyStr = Request.QueryString("Key").FilterStr

        Key.Text = KeyStr
        Where = "L_Type=0"
        ' Single quotes are doubled so the keyword stays inside the SQL literal: O'Neil becomes
        ' O''Neil.
        If KeyStr <> "" Then
            Where &= " And L_Name Like '%" & KeyStr.Replace("'", "''") & "%'"
        End If

        ' The count is set here so the pager knows its page range before BindData runs.
        BrisaViaPage.RecordCount = LinkData.Count(Where)

    End Sub

    Public Sub BindData(ByVal sender As Object, ByVal e As EventArgs)
        ' Rows are ordered by L_OrderID ascending, then by L_ID descending.
        Repeater.DataSource = Procedure.CommonPage("L_ID,L_Name,L_OrderID,L_Url", "[" & TablePrefix & "Link]", Where, " Order By L_OrderId,L_ID Desc", BrisaViaPage.PageSize, BrisaViaPage.CurrentPageIndex, BrisaViaPage.RecordCount)
        Repeater.DataBind()
    End Sub
End Class
