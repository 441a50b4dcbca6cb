''' <summary>
''' Admin page that lists scenery ticket orders, newest first, filtered by scenery, ticket and user
''' ids from the query string or by a search on order number or member name. Page_Load runs on every
''' request: it applies an optional delete, builds the SQL condition in Where and sets the pager's
''' record count. BindData then pages through the joined order, scenery, ticket and user tables with
''' that condition.
''' </summary>
Public Class Admin_SceneryOrder
    Inherits System.Web.UI.Page

    Protected WithEvents BrisaViaForm As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents T As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Key As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Repeater As Global.System.Web.UI.WebControls.Repeater
    Protected WithEvents BrisaViaPage As Global.Wuqi.Webdiyer.AspNetPager

    Private SId, TId, UId As Integer, Where As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If BLL.Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        BLL.Admin.CheckPermissions("48,49") '权限检查

        SId = Val(Request.QueryString("SId"))
        TId = Val(Request.QueryString("TId"))
        UId = Val(Request.QueryString("UId"))
        ' The delete does not end the response, so the refreshed list is shown after it.
        If DbHelpers.StringExt.FilterStr(Request.QueryString("act"), False).ToLower = "del" Then
            BLL.Admin.CheckPermissions("49") '权限检查
            BLL.SceneryOrder.Del(DbHelpers.StringExt.FilterStr(Request.QueryString("ID"), False))
        End If
        Dim searchKey As String
        Dim searchType As Integer
        searchKey = DbHelpers.StringExt.FilterStr(Request.QueryString("key"), False)
        searchType = Val(Request.QueryString("t"))
        If searchKey.Length > 0 Then
            If searchType = 1 Then
                Where = " And O_Number='" & searchKey.Replace("'", "''") & "'"
            ElseIf searchType = 2 Then
                UId = BLL.Member.GetNameByID(searchKey)
                ' A name that resolves to 0 becomes -1 so the UId<>0 test below still adds a user
                ' filter, instead of dropping it and listing all orders.
                If UId = 0 Then UId = -1
            End If
        End If
        T.SelectedValue = searchType
        Me.Key.Text = searchKey

        '初始化查询
        If SId > 0 Then Where = Where & " And O_SceneryId=" & SId
        If TId > 0 Then Where = Where & " And O_TicketsId=" & TId
        If UId <> 0 Then Where = Where & " And O_UserId=" & UId
        ' Mid is 1-based, so starting at position 5 drops the leading " And": " And O_SceneryId=5"
        ' becomes " O_SceneryId=5".
        If Where <> "" Then Where = Mid(Where, 5)
        BrisaViaPage.RecordCount = BLL.SceneryOrder.Count(Where)
    End Sub

    Sub BindData(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Repeater.DataSource = BLL.Procedure.CommonPage("U_ID,U_Name,O_ID,O_Number,O_SceneryId,S_Name,O_TicketsId,T_Name,O_PlayDate,O_Quantity,O_FeesCount,O_BonusCount,O_Mark", "[" & DbHelpers.StringExt.TablePrefix & "SceneryOrder] INNER JOIN [" & DbHelpers.StringExt.TablePrefix & "Scenery] ON O_SceneryId=S_Id  INNER JOIN [" & DbHelpers.StringExt.TablePrefix & "Tickets] On O_TicketsID=T_Id INNER JOIN [" & DbHelpers.StringExt.TablePrefix & "User] On O_UserId=U_ID", Where, " Order By O_ID Desc", BrisaViaPage.PageSize, BrisaViaPage.CurrentPageIndex, BrisaViaPage.RecordCount)
        Repeater.DataBind()
    End Sub
End Class
