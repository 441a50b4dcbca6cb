Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.SessionState

''' <summary>
''' Test helpers: a browser-like client for the started site (scripts/start.sh) and an
''' HttpContext with a session for calling the BLL in process.
''' </summary>
Public Class Browser
    Public Shared ReadOnly BaseUrl As String = "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("BV_PORT"), "8080") & "/"
    Public ReadOnly Cookies As New CookieContainer()
    Private ReadOnly Client As HttpClient

    Public Sub New()
        Client = New HttpClient(New HttpClientHandler With {.CookieContainer = Cookies, .AllowAutoRedirect = True})
        Client.Timeout = TimeSpan.FromMinutes(5)
    End Sub

    Public Function [Get](ByVal Path As String) As String
        Return Client.GetStringAsync(BaseUrl & Path).Result
    End Function

    Public Function GetResponse(ByVal Path As String) As HttpResponseMessage
        Return Client.GetAsync(BaseUrl & Path).Result
    End Function

    ''' <summary>Posts the fields given, on top of the hidden fields of the page Html.</summary>
    Public Function Post(ByVal Path As String, ByVal Html As String, ByVal ParamArray Fields() As String) As String
        Dim Values As New Dictionary(Of String, String)
        For Each M As Match In Regex.Matches(Html, "<input [^>]*type=""hidden""[^>]*>")
            Dim Name As Match = Regex.Match(M.Value, " name=""([^""]+)""")
            If Name.Success Then Values(Name.Groups(1).Value) = HttpUtility.HtmlDecode(Regex.Match(M.Value, " value=""([^""]*)""").Groups(1).Value)
        Next
        For i As Integer = 0 To Fields.Length - 2 Step 2
            Values(Fields(i)) = Fields(i + 1)
        Next
        Return Client.PostAsync(BaseUrl & Path, New FormUrlEncodedContent(Values)).Result.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>Signs an administrator in as Admin.CheckLogin does after a lost session.</summary>
    Public Sub SignInAdmin(Optional ByVal Name As String = "admin", Optional ByVal Password As String = "admin888")
        Cookies.Add(New Cookie("AdminName", Name, "/", "127.0.0.1"))
        Cookies.Add(New Cookie("AdminPass", StringExt.MD5(Password, 32), "/", "127.0.0.1"))
    End Sub
End Class

Public Module InProcess
    ''' <summary>Makes HttpContext.Current a request to Url with an empty session.</summary>
    Public Sub NewRequest(Optional ByVal Query As String = "")
        ' The site's culture (Chr of GBK codes). Settings are read before the first HttpContext,
        ' after which Mono reads configuration from a web application's files.
        Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("zh-CN")
        DbHelper.ExecuteScalar(CommandType.Text, "Select " & StringExt.TablePrefix.Length)
        AppDomain.CurrentDomain.SetData(".appPath", AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c) & "/")
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        Dim Context As New HttpContext(New HttpRequest("", "http://127.0.0.1/", Query), New HttpResponse(New IO.StringWriter()))
        SessionStateUtility.AddHttpSessionStateToContext(Context, New HttpSessionStateContainer("test", New SessionStateItemCollection(), New HttpStaticObjectsCollection(), 20, True, HttpCookieMode.UseCookies, SessionStateMode.InProc, False))
        HttpContext.Current = Context
    End Sub
End Module
