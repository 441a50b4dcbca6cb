Imports System.Text.RegularExpressions

Public Class SiteTests
    <Fact>
    Public Sub LoginPageShowsItsFormAndACaptchaImage()
        ' The captcha image is fetched with the same cookies as the page; a PNG over 100 bytes
        ' shows an image was actually drawn.
        Dim B As New Browser()
        Dim Html As String = B.Get("Admin_Login.aspx")
        Assert.Contains("name=""UserName""", Html)
        Assert.Contains("name=""Proof""", Html)
        Dim Image = B.GetResponse(Regex.Match(Html, "<img src=""([^""]+)""").Groups(1).Value)
        Assert.Equal("image/png", Image.Content.Headers.ContentType.MediaType)
        Assert.True(Image.Content.ReadAsByteArrayAsync().Result.Length > 100)
    End Sub

    <Fact>
    Public Sub WrongCaptchaIsRefusedWithTheCodesOwnAlert()
        ' Fetching CheckCode.ashx sets this session's code; the post then resends the page's
        ' hidden fields with a fixed code, and the reply carries the captcha-error alert.
        Dim B As New Browser()
        Dim Html As String = B.Get("Admin_Login.aspx")
        B.GetResponse("CheckCode.ashx")
        Dim Answer As String = B.Post("Admin_Login.aspx", Html, "UserName", "admin", "UserPass", "admin888", "Proof", "0000", "Button1", "登录")
        Assert.Contains("验证码错误", Answer)
    End Sub
End Class
