' Lists the active pictures of one line, page by page, and handles the del, edit and default
' actions passed in the query string. An action request checks its own permission code where it
' has one, runs the LinePic call, and redirects back to the plain list URL. The response then
' ends, so nothing renders. Otherwise the line name is loaded and the record count is given to the
' pager. BindData is then the pager's handler and fetches the current page.
Imports BrisaVia.BLL
Imports BrisaVia.DbHelpers.StringExt

Partial Class Admin_LinePicList
    Inherits System.Web.UI.Page
    Dim Where As String = ""
    Public LID As Integer, LineName As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("58,59,60")

        LID = Val(Request.QueryString("LID"))
        ' Because of ToLower, "DEL" and "del" choose the same case; an unmatched value still
        ' redirects.
        Dim act As String = FilterStr(Request.QueryString("act")).ToLower
        If act <> "" Then
            Select Case act
                Case "del"
                    Admin.CheckPermissions("60")
                    LinePic.Del(FilterStr(Request.QueryString("P_ID")))
                Case "edit"
                    Admin.CheckPermissions("59")
                    LinePic.Edit()
                Case "default"
                    LinePic.SetDefault()
            End Select
            ' The redirect drops act, so refreshing the list does not repeat the action.
            Response.Write("<script>location='Admin_LinePicList.aspx?LID=" & LID & "';</script>") : Response.End()
        End If
        Dim dt As DataTable = LineData.GetData(LID, "L_Name")
        If dt.Rows.Count > 0 Then
            LineName = dt.Rows(0).Item("L_Name")
        Else
            dt.Clear()
            Response.Write("参数错误！") : Response.End()
        End If
        dt.Clear()
        ' This filter matches the one in BindData, so the pager's total agrees with the rows it
        ' pages through.
        BrisaViaPage.RecordCount = LinePic.Count("P_Mark=1 And P_L_Id=" & LID)
    End Sub

    Public Sub BindData(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Rows are ordered by P_OrderId ascending, with ties broken by newest P_ID first.
        Repeater.DataSource = Procedure.CommonPage("P_ID,P_Title,P_Pic,P_OrderId,P_Default", "[" & TablePrefix & "LinePic]", "P_Mark=1 And P_L_Id=" & LID, " Order By P_OrderId,P_ID Desc", BrisaViaPage.PageSize, BrisaViaPage.CurrentPageIndex, BrisaViaPage.RecordCount)
        Repeater.DataBind()
    End Sub

End Class
