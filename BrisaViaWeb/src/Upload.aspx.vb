Imports System.Web.UI
Imports BrisaVia.BLL
Partial Public Class UploadPage
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' In a single-line If, both statements after Then are conditional, so the request ends
        ' only when neither the member nor the admin check returns a nonzero value.
        If Member.CheckLogin = 0 AndAlso Admin.CheckLogin = 0 Then Response.Write("请先登录！"): Response.End()
        If IsPostBack = True Then
            ' Val turns a missing or non-numeric ID into 0, so the script below always receives a
            ' number.
            Dim ID As String = Val(Request.QueryString("ID"))
            Dim Resize As String = FilterStr(Request.QueryString("r"), False)
            Dim Path As String = FilterStr(Request.QueryString("t"), False)
            Dim strResult As String = ""
            Try
                ' Only the first posted file is passed on, and a request with no file throws here.
                strResult = Global.BrisaVia.BLL.Upload.Up(Request.Files(0), Resize, Path)
            Catch ex As Exception
                ' On failure, the exception message goes in UpReturn's first argument and the
                ' second is left empty.
                Response.Write("<script>parent.UpReturn('" + ex.Message + "','',")
                Response.Write(ID)
                ' Reloads the frame with the same query parameters so another upload can follow.
                Response.Write(");location='?r=" & Resize & "&t=" & Path & "&ID=" & ID & "';</script>")
                Exit Sub
            End Try
            ' On success, the upload result goes in UpReturn's second argument.
            Response.Write("<script>parent.UpReturn('','" + strResult + "',")
            Response.Write(ID)
            Response.Write(");location='?r=" & Resize & "&t=" & Path & "&ID=" & ID & "';</script>")
        End If
    End Sub

End Class
