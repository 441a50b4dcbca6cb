' Lists About entries under one parent, one page at a time. Page_Load first handles delete or edit
' actions from the query string and redirects. Otherwise it builds the parent filter and sets the
' pager's record count, which BindData then uses to fetch the current page.
Imports System.Data.SqlClient
Imports Wuqi.Webdiyer
Imports BrisaVia.BLL
Public Class Admin_AboutList
    Inherits System.Web.UI.Page
    Public ThisID As Integer
    Dim Where As String
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Context.Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Context.Response.End()
        End If
        Admin.CheckPermissions("31,32")
        If Not Page.IsPostBack Then
            ' Lowercased, so "DEL" and "del" are treated alike.
            Dim act As String = LCase(StringExt.FilterStr(Request.QueryString("act"), False))
            If act = "del" Then
                Admin.CheckPermissions("32")
                ' No arguments are passed here.
                AboutData.Del()
                Context.Response.Write("<script>location='Admin_AboutList.aspx';</script>")
                Context.Response.End()
            ElseIf act = "edit" Then
                Admin.CheckPermissions("31")
                AboutData.Edit()
                Context.Response.Write("<script>location='Admin_AboutList.aspx';</script>")
                Context.Response.End()
            End If
        End If
        ' Val makes ThisID numeric, so the filter holds only digits; id 0 lists the rows whose
        ' A_PId is 0. It is set on every request, as BindData needs it.
        ThisID = Val(Request.QueryString("id"))
        Where = "A_PId=" & ThisID
        ' The total is set on every request so the pager can compute its page count before
        ' BindData runs.
        BrisaViaPage.RecordCount = AboutData.Count(Where)
    End Sub

    ''' <summary>
    ''' Fetches only the current page's rows, ordered by A_OrderId and then by A_ID descending,
    ''' using the Where built in Page_Load.
    ''' </summary>
    Public Sub BindData(ByVal sender As Object, ByVal e As EventArgs)
        Repeater.DataSource = Procedure.CommonPage("A_ID,A_Title,A_OrderId", "[" & StringExt.TablePrefix & "About]", Where, " Order By A_OrderId,A_ID Desc", BrisaViaPage.PageSize, BrisaViaPage.CurrentPageIndex, BrisaViaPage.RecordCount)
        Repeater.DataBind()
    End Sub
End Class
