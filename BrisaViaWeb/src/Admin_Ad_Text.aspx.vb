Imports BrisaVia.BLL
Imports System.Data

Public Class Admin_Ad_Text
    Inherits System.Web.UI.Page

    Protected WithEvents Repeater As System.Web.UI.WebControls.Repeater
    Protected WithEvents BrisaViaPage As Wuqi.Webdiyer.AspNetPager

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        ' The page opens for any of the three ad rights; each action below checks its own right
        ' again before it runs.
        Admin.CheckPermissions("42,43,44")
        ' Every action ends the response after a script redirect back to this page, so the list is
        ' only drawn when act is absent or unknown.
        Select Case StringExt.FilterStr(Request.QueryString("act"), False)
            Case "del"
                Admin.CheckPermissions("44")
                ' A False result means the delete was refused, and the alert says deleting must
                ' start from the last item.
                If Ad.Del(0) = False Then Response.Write("<script>alert('只能从最后开始删除！');</script>")
                Response.Write("<script>location='Admin_Ad_Text.aspx';</script>")
                Response.End()


            Case "add"
                Admin.CheckPermissions("43")
                ' A result of 0 means the add was refused, and it is reported as an illegal
                ' submission.
                If Ad.Add(0) = 0 Then
                    Response.Write("<script>alert('非法提交！');location='Admin_Ad_Text.aspx';</script>")
                Else
                    Response.Write("<script>location='Admin_Ad_Text.aspx';</script>")
                End If
                Response.End()

            Case "edit"
                Admin.CheckPermissions("42")
                Ad.Edit(0)
                Response.Write("<script>location='Admin_Ad_Text.aspx';</script>")
                Response.End()
        End Select
        BrisaViaPage.RecordCount = WebCache.Category.Read("AdText").Rows.Count
    End Sub

    Public Sub BindData(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dt As DataTable
        Dim row As DataRow
        ' Clone copies only the columns, so the page's rows are imported into a new, empty table.
        dt = WebCache.Category.Read("AdText").Clone
        ' Pages by A_OrderId rather than by row position, so it relies on order ids running from 1
        ' without gaps. With PageSize 10 and page 2 the filter is A_OrderId>10 And A_OrderId<21,
        ' which gives rows 11 to 20.
        For Each row In WebCache.Category.Read("AdText").Select("A_OrderId>" & BrisaViaPage.PageSize * (BrisaViaPage.CurrentPageIndex - 1) & " And A_OrderId<" & BrisaViaPage.PageSize * BrisaViaPage.CurrentPageIndex + 1)
            dt.ImportRow(row)
        Next
        Repeater.DataSource = dt
        Repeater.DataBind()
    End Sub
End Class
