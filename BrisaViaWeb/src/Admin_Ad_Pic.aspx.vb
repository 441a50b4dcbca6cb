' Admin list of picture ads (type 1) kept in the cached AdPic table. Page_Load handles add, edit
' and delete actions from the query string, each behind its own permission code, and then
' redirects here. Without an action it sets the pager total from the cache, and BindData fills the
' repeater with the current page's rows.
Imports System.Data.SqlClient
Imports Wuqi.Webdiyer
Imports BrisaVia.BLL
Public Class Admin_Ad_Pic
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' The field initializer runs for each page instance, so every request gets a new value.
    ''' </summary>
    Public RanNum As String = StringExt.GetRanNum()
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Context.Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Context.Response.End()
        End If
        Admin.CheckPermissions("39,40,41")
        Dim act As String = StringExt.FilterStr(Request.QueryString("act"), False)
        If act = "del" Then
            Admin.CheckPermissions("41")
            ' A False result only adds an alert; the redirect is written either way.
            If Ad.Del(1) = False Then
                Context.Response.Write("<script>alert('只能从最后开始删除！');</script>")
            End If
            Context.Response.Write("<script>location='Admin_Ad_Pic.aspx';</script>")
            Context.Response.End()
        ElseIf act = "add" Then
            Admin.CheckPermissions("39")
            ' Add returning 0 counts as an invalid submission.
            If Ad.Add(1) = 0 Then
                Context.Response.Write("<script>alert('非法提交！');location='Admin_Ad_Pic.aspx';</script>")
            Else
                Context.Response.Write("<script>location='Admin_Ad_Pic.aspx';</script>")
            End If
            Context.Response.End()
        ElseIf act = "edit" Then
            Admin.CheckPermissions("40")
            Ad.Edit(1)
            Context.Response.Write("<script>location='Admin_Ad_Pic.aspx';</script>")
            Context.Response.End()
        End If
        ' The total comes from the cached table, not from a database count.
        BrisaViaPage.RecordCount = WebCache.Category.Read("AdPic").Rows.Count
    End Sub
    Public Sub BindData(ByVal sender As Object, ByVal e As EventArgs)
        Dim table As DataTable = WebCache.Category.Read("AdPic").Clone()
        Dim row As DataRow
        ' Rows are chosen by A_OrderId, so with PageSize 10, page 3 shows order IDs 21 to 30; gaps
        ' in the numbering leave a page short.
        For Each row In WebCache.Category.Read("AdPic").Select("A_OrderId>" & BrisaViaPage.PageSize * (BrisaViaPage.CurrentPageIndex - 1) & " And A_OrderId<" & BrisaViaPage.PageSize * BrisaViaPage.CurrentPageIndex + 1)
            table.ImportRow(row)
        Next
        Repeater.DataSource = table
        Repeater.DataBind()
    End Sub
End Class
