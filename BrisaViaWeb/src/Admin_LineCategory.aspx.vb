' Admin page for a tree of line categories: it first sends visitors who are not logged in to the
' login page, then either carries out an add, edit or delete named by the "act" query value and
' ends the response, or lists the children of the category in "TID" under a breadcrumb. Both
' branches rely on GetData to supply the category's parent and comma path, and they read names
' from the cached "LineCategory" table.
Imports System.Web.HttpContext
Imports BrisaVia.BLL

Partial Public Class Admin_LineCategory
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' TID comes from the query string; TPID and TPath are passed to GetData and then read from it.
    ''' </summary>
    Public TID, TPID As Integer, TPath As String
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions(0)
        ' Lowercasing makes the action match case-insensitive.
        Dim Act As String = LCase(StringExt.FilterStr(Request.QueryString("act"), False))
        If Act <> "" Then
            Select Case Act
                Case "add"
                    TID = Val(Request.QueryString("TID"))
                    Category.LineCategory.GetData(TID, TPID, TPath)
                    Category.LineCategory.Add(TID, TPath)
                    Response.Write("<script>location='" & System.Web.HttpUtility.JavaScriptStringEncode(Request.ServerVariables("HTTP_REFERER")) & "';</script>")
                Case "edit"
                    Category.LineCategory.Edit()
                    Response.Write("<script>alert('恭喜您！修改成功!');location='" & System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpContext.Current.Request.ServerVariables("HTTP_REFERER")) & "';</script>")
                Case "del"
                    ' Del's return value becomes the TID of the list shown after deletion.
                    Response.Write("<script>alert('删除成功!');location='?TID=" & Category.LineCategory.Del(StringExt.FilterStr(Request.QueryString("T_ID"), False)) & "';</script>")
            End Select
            ' Ending here keeps an action request from also rendering the listing.
            Response.End()
        End If
        Dim ArrPath() As String
        Dim NavStr As String = ""
        Dim Dt As Data.DataTable = WebCache.Category.Read("LineCategory")
        ' Val yields 0 for a missing or non-numeric TID, which means the top level and skips the
        ' breadcrumb.
        TID = Val(Request.QueryString("TID"))
        Category.LineCategory.GetData(TID, TPID, TPath)
        If TID > 0 Then
            ' Example: TPath ",5,12," splits into "", "5", "12", "", so the loop gives "?TID="
            ' with the name of 5, then "?TID=5" with the name of 12.
            ArrPath = Split(TPath, ",")
            Dim I As Integer
            ' The split path starts and ends with an empty entry; each ancestor's name links to
            ' the list it sits in (its parent's, "?TID=" for the top level).
            For I = 1 To UBound(ArrPath) - 1
                NavStr = NavStr & " &gt; <a href=""?TID=" & ArrPath(I - 1) & """>"
                ' A path id with no row in the cached table makes the (0) index throw.
                NavStr = NavStr & Dt.Select("t_id=" & ArrPath(I))(0)("t_name")
                NavStr = NavStr & "</a> "
            Next
            ArrPath = Nothing
        End If
        navIgation.Text = NavStr
        ' Children are selected by t_pid, so TID 0 lists rows whose t_pid is 0.
        Repeater.DataSource = New Data.DataView(Dt, "t_pid=" & TID, "", Data.DataViewRowState.CurrentRows).ToTable
        Repeater.DataBind()
        Dt = Nothing
    End Sub

End Class
