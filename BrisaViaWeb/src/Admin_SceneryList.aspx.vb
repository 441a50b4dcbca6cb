' Admin page that lists scenery records, filtered by city, category, a name keyword and the TJ
' check box, and handles two query-string actions: deleting a record and saving posted sort
' values. On the first request, Page_Load checks the login and runs any action, which ends the
' response. Otherwise it fills both drop-downs from cached category tables, turns the query string
' into a SQL condition in Where and gives the pager the matching record count. BindData then uses
' Where and S_Order from the same request to load one page of rows into the repeater.
Imports System.Web.UI.WebControls

Public Class Admin_SceneryList
    Inherits System.Web.UI.Page

    Protected WithEvents BrisaViaForm As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents SCity As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents SCategory As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Key As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TJ As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Order As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents navIgation As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Repeater As Global.System.Web.UI.WebControls.Repeater
    Protected WithEvents BrisaViaPage As Global.Wuqi.Webdiyer.AspNetPager

    ''' <summary>
    ''' Filter state shared by Page_Load and BindData, filled only on a non-postback request.
    ''' S_Order is a String, so Val results are stored as text such as "1" and compared back to 1.
    ''' </summary>
    Private CID, TID, S_Tj As Integer, KeyStr, Where, S_Order As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If BLL.Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        BLL.Admin.CheckPermissions("22,23,50,51,52,24,25,26") '权限检查

        If IsPostBack = False Then
            Dim dt As DataTable, sb As System.Text.StringBuilder

            If DbHelpers.StringExt.FilterStr(Request.QueryString("act"), False) = "del" Then
                BLL.Admin.CheckPermissions("23") '权限检查
                BLL.SceneryData.Del(DbHelpers.StringExt.FilterStr(Request.QueryString("S_ID"), False))
                Response.Write("<script language=""javascript"">location.href=""Admin_SceneryList.aspx"";</script>")
                Response.End()
            ElseIf DbHelpers.StringExt.FilterStr(Request.QueryString("act"), False) = "edit" Then '排序保存
                BLL.Admin.CheckPermissions("22") '权限检查

                Dim ArrID() As String, i As Integer, Id As Integer, OrderId As Integer
                ' S_ID is a comma list; spaces are removed first, so "3, 8" gives {"3","8"}, and
                ' each id reads its new value from the fields S_OrderID_3 and S_OrderID_8.
                ArrID = Split(DbHelpers.StringExt.FilterStr(Request.Form("S_ID"), False).Replace(" ", ""), ",")
                For i = 0 To UBound(ArrID)
                    Id = Val(ArrID(i))
                    OrderId = Val(Request.Form("S_OrderID_" & Id))
                    ' Val gives 0 for an entry that does not start with digits, so such entries
                    ' are skipped.
                    If Id > 0 Then DbHelpers.DbHelper.ExecuteNonQuery("UpDate [" & DbHelpers.StringExt.TablePrefix & "Scenery] Set S_OrderID=" & OrderId & " Where S_ID=" & Id)
                Next
                ArrID = Nothing
                Response.Write("<script language=""javascript"">location.href=""Admin_SceneryList.aspx"";</script>")
                Response.End()
            End If
            TID = Val(Request.QueryString("TID"))
            dt = BLL.WebCache.Category.Read("SceneryCategory")
            For i As Integer = 0 To dt.Rows.Count - 1
                SCategory.Items.Add(New ListItem(dt.Rows(i)("t_name"), dt.Rows(i)("t_id")))
            Next
            SCategory.SelectedValue = TID
            S_Order = Val(Request.QueryString("Order"))
            If S_Order = 1 Then Order.Checked = True
            CID = Val(Request.QueryString("CID"))
            dt = BLL.WebCache.Category.Read("City")
            For i As Integer = 0 To dt.Rows.Count - 1
                SCity.Items.Add(New ListItem(dt.Rows(i)("t_name"), dt.Rows(i)("t_id")))
            Next
            SCity.SelectedValue = CID
            sb = New System.Text.StringBuilder()
            If CID > 0 Then sb.Append(" And S_CityId=").Append(CID)
            ' The category value is matched as a comma-delimited list; with TID=7 the pattern
            ' needs ",7,", so ",17," does not match.
            If TID > 0 Then sb.Append(" And S_Category Like '%,").Append(TID).Append(",%'")
            KeyStr = DbHelpers.StringExt.FilterStr(Request.QueryString("Key"), False)
            Key.Text = KeyStr
            If KeyStr <> "" Then sb.Append(" And S_Name Like '%").Append(KeyStr.Replace("'", "''")).Append("%'")
            S_Tj = Val(Request.QueryString("TJ"))
            If S_Tj = 1 Then
                TJ.Checked = True
                sb.Append(" And S_Tj=").Append(S_Tj)
            End If
            ' Every clause starts with " And ", so removing five characters turns " And S_CityId=3
            ' And S_Tj=1" into "S_CityId=3 And S_Tj=1"; with no filters Where stays empty.
            If sb.ToString <> "" Then sb.Remove(0, 5)
            Where = sb.ToString : sb = Nothing
            BrisaViaPage.RecordCount = BLL.SceneryData.Count(Where)
        End If
    End Sub

    ''' <summary>
    ''' S_Order=1 sorts by id only; any other value sorts by S_OrderID first and by id second. The
    ''' pager's RecordCount from Page_Load is passed back to CommonPage.
    ''' </summary>
    Public Sub BindData(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Orders As String = ""
        If S_Order = 1 Then
            Orders = " Order By S_ID Desc"
        Else
            Orders = " Order By S_OrderID Desc,S_ID Desc"
        End If
        Repeater.DataSource = BLL.Procedure.CommonPage("S_ID,S_Name,S_Tj,S_OrderID", "[" & DbHelpers.StringExt.TablePrefix & "Scenery]", Where, Orders, BrisaViaPage.PageSize, BrisaViaPage.CurrentPageIndex, BrisaViaPage.RecordCount)
        Repeater.DataBind()
    End Sub

End Class
