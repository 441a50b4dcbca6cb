' Handles the admin page for news categories. An act query value of add, edit or del performs that
' action, writes a redirecting script and ends the response. Otherwise the page lists the children
' of the category given by TID, with a breadcrumb built from its path. The listing comes from the
' cached NewsCategory table, and GetData supplies the path of the chosen category.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports BrisaVia.BLL
Partial Public Class Admin_NewsCategory
    Inherits System.Web.UI.Page
    Public TID, TPID As Integer
    Public TPath As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin = 0 Then Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>") : Response.End()
        Admin.CheckPermissions("")
        ' The action name is filtered and lower-cased, so "Add" matches the add case.
        Dim ThisAct As String = LCase(StringExt.FilterStr(Request.QueryString("act"), False))
        If ThisAct <> "" Then
            Select Case ThisAct
                Case "add"
                    TID = Val(Request.QueryString("TID"))
                    ' TID names the category to add under, and Add receives it with the path
                    ' GetData leaves in TPath.
                    Category.NewsCategory.GetData(TID, TPID, TPath, "")
                    Category.NewsCategory.Add(TID, TPath)
                    ' The referrer is escaped for a JavaScript string before the page returns to
                    ' it.
                    Response.Write("<script>location='" & HttpUtility.JavaScriptStringEncode(Request.ServerVariables("HTTP_REFERER")) & "';</script>")
                Case "edit"
                    Category.NewsCategory.Edit()
                    Response.Write("<script>alert('恭喜您！修改成功!');location='" & HttpUtility.JavaScriptStringEncode(HttpContext.Current.Request.ServerVariables("HTTP_REFERER")) & "';</script>")
                Case "del"
                    ' The value Del returns becomes the TID of the listing reloaded after the
                    ' alert.
                    Response.Write("<script>alert('删除成功!');location='?TID=" & Category.NewsCategory.Del & "';</script>")
            End Select
            Response.End()
        End If
        Dim Nav As String = ""
        Dim NewsTable As DataTable = WebCache.Category.Read("NewsCategory")
        ' A missing query value gives TID 0, which lists top-level categories.
        TID = Val(Request.QueryString("TID"))
        Category.NewsCategory.GetData(TID, TPID, TPath, "")
        If TID > 0 Then
            ' Builds breadcrumbs from the comma-separated path, skipping the empty first and
            ' last elements. For a path like ",3,7,", it shows the name of 3 linked to the top
            ' level, then the name of 7 linked to TID 3. An id missing from the cached table throws.
            Dim MyTPath() As String = Split(TPath, ",")
            For mi As Integer = 1 To UBound(MyTPath) - 1
                Nav += " &gt; <a href=""?TID=" & MyTPath(mi - 1) & """>"
                Nav &= NewsTable.Select("t_id=" & MyTPath(mi))(0).Item("t_name")
                Nav += "</a> "
            Next
            MyTPath = Nothing
        End If
        navIgation.Text = Nav
        ' Binds only rows whose t_pid equals TID, copied into a new table.
        Repeater.DataSource = New DataView(NewsTable, "t_pid=" & TID, "", DataViewRowState.CurrentRows).ToTable
        Repeater.DataBind()
        NewsTable = Nothing
    End Sub
End Class
