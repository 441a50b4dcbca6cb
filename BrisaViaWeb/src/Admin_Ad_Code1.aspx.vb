' Admin list of code ads (type 2) kept in the cached AdCode table. Page_Load runs any add, edit or
' delete action named in the query string, each behind its own permission code, and redirects back
' to this page. Otherwise it sets the pager total from the cache, and BindData copies the current
' page's rows out of it.
Imports System.Data.SqlClient
Imports Wuqi.Webdiyer
Imports BrisaVia.BLL
Public Class Admin_Ad_Code
    Inherits System.Web.UI.Page
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Context.Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Context.Response.End()
        End If
        Admin.CheckPermissions("45,46,47")
        ' Not lowercased, so only exact lowercase actions match.
        Dim act As String = StringExt.FilterStr(Request.QueryString("act"), False)
        If act = "del" Then
            Admin.CheckPermissions("47")
            ' On False an alert is written, but the redirect below still follows.
            If Ad.Del(2) = False Then
                Context.Response.Write("<script>alert('只能从最后开始删除！');</script>")
            End If
            Context.Response.Write("<script>location='Admin_Ad_Code1.aspx';</script>")
            Context.Response.End()
        ElseIf act = "add" Then
            Admin.CheckPermissions("45")
            ' A result of 0 is treated as a rejected submission.
            If Ad.Add(2) = 0 Then
                Context.Response.Write("<script>alert('非法提交！');location='Admin_Ad_Code1.aspx';</script>")
            Else
                Context.Response.Write("<script>location='Admin_Ad_Code1.aspx';</script>")
            End If
            Context.Response.End()
        ElseIf act = "edit" Then
            Admin.CheckPermissions("46")
            Ad.Edit(2)
            Context.Response.Write("<script>location='Admin_Ad_Code1.aspx';</script>")
            Context.Response.End()
        End If
        BrisaViaPage.RecordCount = WebCache.Category.Read("AdCode").Rows.Count
    End Sub
    Public Sub BindData(ByVal sender As Object, ByVal e As EventArgs)
        ' Clone copies only the schema, so matching rows are imported one by one.
        Dim table As DataTable = WebCache.Category.Read("AdCode").Clone()
        Dim row As DataRow
        ' Picks rows by A_OrderId range rather than row position: PageSize 10 and page 2 gives
        ' A_OrderId>10 And A_OrderId<21, i.e. 11 to 20.
        For Each row In WebCache.Category.Read("AdCode").Select("A_OrderId>" & BrisaViaPage.PageSize * (BrisaViaPage.CurrentPageIndex - 1) & " And A_OrderId<" & BrisaViaPage.PageSize * BrisaViaPage.CurrentPageIndex + 1)
            table.ImportRow(row)
        Next
        Repeater.DataSource = table
        Repeater.DataBind()
    End Sub
End Class
