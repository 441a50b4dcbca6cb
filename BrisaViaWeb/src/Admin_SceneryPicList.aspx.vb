Imports System.Data
Imports BrisaVia.BLL

Partial Class Admin_SceneryPicList
    Inherits System.Web.UI.Page
    Dim Where As String = ""
    ''' <summary>
    ''' Public so the page markup can read the scenery id and name.
    ''' </summary>
    Public SId As Integer
    Public SceneryName As String = ""
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        ' Entering the page needs any one of permissions 50, 51 or 52. Each action below then
        ' checks its own permission, except "default", which relies only on this page-level check.
        Admin.CheckPermissions("50,51,52")

        ' A missing or non-numeric SId becomes 0.
        SId = CInt(Val(Request.QueryString("SId")))
        Dim Act As String = StringExt.FilterStr(Request.QueryString("act"), False).ToLower
        If Act <> "" Then
            Select Case Act
                Case "del"
                    Admin.CheckPermissions("52")
                    SceneryPic.Del(StringExt.FilterStr(Request.QueryString("P_ID"), False))
                Case "edit"
                    Admin.CheckPermissions("51")
                    SceneryPic.Edit()
                Case "default"
                    SceneryPic.SetDefault()
            End Select
            ' After any recognised action, the browser reloads the list without the act parameter.
            ' Refreshing the page therefore does not repeat the delete, edit or default change.
            Response.Write("<script>location='Admin_SceneryPicList.aspx?SId=" & SId & "';</script>")
            Response.End()
        End If

        Dim LoadTable As DataTable = SceneryData.GetData(SId, "S_Name")
        If LoadTable.Rows.Count > 0 Then
            SceneryName = LoadTable.Rows(0)("S_Name")
        Else
            LoadTable.Clear()
            Response.Write("参数错误！")
            Response.End()
        End If
        LoadTable.Clear()
        ' Counts with the same filter that BindData pages over, so the pager's total matches the
        ' rows shown. RecordCount is set here and then passed to CommonPage by BindData.
        BrisaViaPage.RecordCount = SceneryPic.Count("P_Mark=1 And P_S_Id=" & SId)
    End Sub

    Sub BindData(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Rows are sorted by P_OrderId ascending, then by P_ID descending among equal order ids.
        Repeater.DataSource = Procedure.CommonPage("P_ID,P_Title,P_Pic,P_OrderId,P_Default", "[" & StringExt.TablePrefix & "SceneryPic]", "P_Mark=1 And P_S_Id=" & SId, " Order By P_OrderId,P_ID Desc", BrisaViaPage.PageSize, BrisaViaPage.CurrentPageIndex, BrisaViaPage.RecordCount)
        Repeater.DataBind()
    End Sub

End Class
