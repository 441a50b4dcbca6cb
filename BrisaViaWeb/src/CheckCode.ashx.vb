Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Web
Imports System.Web.SessionState

''' <summary>
''' The captcha image: four random characters, kept in Session for StringExt.CheckCode.
''' </summary>
Public Class CheckCodeImage
    Implements IHttpHandler, IRequiresSessionState

    ''' <summary>
    ''' Digits 0 and 1 and letters i, l and o are left out, so no drawn glyph looks like another;
    ''' four picks from these 31 characters give 31^4 = 923,521 possible codes.
    ''' </summary>
    Private Const Chars As String = "23456789abcdefghjkmnpqrstuvwxyz"
    Private Shared ReadOnly Rnd As New Random()

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim Code As String = ""
        ' Random is not thread-safe, and this shared instance serves every request, so the picks
        ' are made under its lock.
        SyncLock Rnd
            For i As Integer = 1 To 4
                Code &= Chars(Rnd.Next(Chars.Length))
            Next
        End SyncLock
        ' The code is stored before drawing, so each image request replaces the code the form is
        ' checked against, and only the latest image shown matches.
        StringExt.SetSession(StringExt.CheckCodeKey, Code)
        Using Bmp As New Bitmap(72, 26), G As Graphics = Graphics.FromImage(Bmp), Font As New Font(FontFamily.GenericSansSerif, 15, FontStyle.Bold, GraphicsUnit.Pixel)
            G.Clear(Color.White)
            For i As Integer = 0 To 5
                G.DrawLine(Pens.LightGray, Rnd.Next(Bmp.Width), Rnd.Next(Bmp.Height), Rnd.Next(Bmp.Width), Rnd.Next(Bmp.Height))
            Next
            For i As Integer = 0 To Code.Length - 1
                ' Each character gets a 16-pixel slot starting at x = 4 (4, 20, 36, 52), which
                ' keeps the last 15-pixel glyph inside the 72-pixel width.
                G.DrawString(Code(i).ToString(), Font, Brushes.DarkBlue, 4 + i * 16, 3)
            Next
            context.Response.ContentType = "image/png"
            ' No-store keeps the browser from reusing an old image whose code no longer matches
            ' the session.
            context.Response.Cache.SetNoStore()
            Using Ms As New IO.MemoryStream
                Bmp.Save(Ms, ImageFormat.Png)
                Ms.WriteTo(context.Response.OutputStream)
            End Using
        End Using
    End Sub

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property
End Class
