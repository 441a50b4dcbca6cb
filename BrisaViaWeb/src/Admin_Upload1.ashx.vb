' Receives one uploaded file for a logged-in admin and saves it through Upload.Up. It answers with
' a small single-quoted JSON-like text that holds either the error message or the file path.
Imports System.Web
Imports System.Web.Services
Imports BrisaVia.BLL


Public Class Admin_Upload1
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        context.Response.ContentType = "text/plain"
        If Admin.CheckLogin() = 0 Then
            context.Response.Write("请先登录！")
            Exit Sub
        End If

        Dim RanNum As String = StringExt.FilterStr(context.Request.QueryString.Item("r"), False)
        Dim msg As String
        Try
            msg = Upload.Up(context.Request.Files.Item(0), RanNum)
        Catch ex As Exception
            ' The exception message is passed back in 'err' so the caller can show it.
            context.Response.Write("{'err':'" & ex.Message & "','msg':''}")
            Exit Sub
        End Try
        context.Response.Write("{'err':'','msg':'" & StringExt.UpFolder & msg & "'}")
    End Sub
 
    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            ' False means ASP.NET creates a new handler instance for each request.
            Return False
        End Get
    End Property

End Class
