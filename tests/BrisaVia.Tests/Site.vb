Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.SessionState

' One site and one database for all tests: generation and settings changes must not race.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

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

    ' WebUtility, not HttpUtility: System.Web's first use turns Mono to a web application's
    ' configuration, which DbHelper and StringExt must have read before (InProcess.NewRequest).
    ''' <summary>Posts the fields given, on top of the hidden fields of the page Html.</summary>
    Public Function Post(ByVal Path As String, ByVal Html As String, ByVal ParamArray Fields() As String) As String
        Dim Values As New Dictionary(Of String, String)
        For Each M As Match In Regex.Matches(Html, "<input [^>]*type=""hidden""[^>]*>")
            Dim Name As Match = Regex.Match(M.Value, " name=""([^""]+)""")
            If Name.Success Then Values(Name.Groups(1).Value) = WebUtility.HtmlDecode(Regex.Match(M.Value, " value=""([^""]*)""").Groups(1).Value)
        Next
        For i As Integer = 0 To Fields.Length - 2 Step 2
            Values(Fields(i)) = Fields(i + 1)
        Next
        Return Client.PostAsync(BaseUrl & Path, New FormUrlEncodedContent(Values)).Result.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>Signs a member in as Member.CheckLogin does after a lost session.</summary>
    Public Sub SignInMember(ByVal Name As String, ByVal Password As String)
        Cookies.Add(New Cookie("UserName", Name, "/", "127.0.0.1"))
        Cookies.Add(New Cookie("UserPass", StringExt.MD5(Password, 32), "/", "127.0.0.1"))
    End Sub

    Private Shared Generated As Boolean

    ''' <summary>Generates the front end from the default template once per test run.</summary>
    Public Shared Sub EnsureGenerated()
        SyncLock GetType(Browser)
            If Generated Then Return
            Dim Admin As New Browser()
            Admin.SignInAdmin()
            Admin.Get("Admin_Template.aspx?act=generate")
            Generated = True
        End SyncLock
    End Sub

    ''' <summary>Signs an administrator in as Admin.CheckLogin does after a lost session.</summary>
    Public Sub SignInAdmin(Optional ByVal Name As String = "admin", Optional ByVal Password As String = "admin888")
        Cookies.Add(New Cookie("AdminName", Name, "/", "127.0.0.1"))
        Cookies.Add(New Cookie("AdminPass", StringExt.MD5(Password, 32), "/", "127.0.0.1"))
    End Sub
End Class

Public Module InProcess
    ''' <summary>
    ''' Makes HttpContext.Current a request with the query string and posted form fields given
    ''' (name, value, name, value …) and an empty session.
    ''' </summary>
    Public Sub NewRequest()
        NewRequest("")
    End Sub

    Public Sub NewRequest(ByVal Query As String, ParamArray Fields() As String)
        ' The site's culture (Chr of GBK codes). Settings are read before the first HttpContext,
        ' after which Mono reads configuration from a web application's files.
        Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("zh-CN")
        DbHelper.ExecuteScalar(CommandType.Text, "Select " & StringExt.TablePrefix.Length)
        AppDomain.CurrentDomain.SetData(".appPath", AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c) & "/")
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        Dim Body As New Text.StringBuilder
        For i As Integer = 0 To Fields.Length - 2 Step 2
            Body.Append(If(i = 0, "", "&")).Append(WebUtility.UrlEncode(Fields(i))).Append("=").Append(WebUtility.UrlEncode(Fields(i + 1)))
        Next
        Dim Context As New HttpContext(New PostRequest(Query, Text.Encoding.UTF8.GetBytes(Body.ToString())))
        SessionStateUtility.AddHttpSessionStateToContext(Context, New HttpSessionStateContainer("test", New SessionStateItemCollection(), New HttpStaticObjectsCollection(), 20, True, HttpCookieMode.UseCookies, SessionStateMode.InProc, False))
        HttpContext.Current = Context
    End Sub

    ''' <summary>A POST of form fields to the site root, from 127.0.0.1.</summary>
    Private Class PostRequest
        Inherits System.Web.Hosting.SimpleWorkerRequest
        Private ReadOnly Body() As Byte

        Public Sub New(ByVal Query As String, ByVal Body() As Byte)
            MyBase.New("/", AppDomain.CurrentDomain.BaseDirectory, "Default.aspx", Query, New IO.StringWriter())
            Me.Body = Body
        End Sub

        Public Overrides Function GetHttpVerbName() As String
            Return "POST"
        End Function

        Public Overrides Function GetKnownRequestHeader(ByVal index As Integer) As String
            If index = HeaderContentType Then Return "application/x-www-form-urlencoded; charset=utf-8"
            If index = HeaderContentLength Then Return Body.Length.ToString()
            Return MyBase.GetKnownRequestHeader(index)
        End Function

        Public Overrides Function GetPreloadedEntityBody() As Byte()
            Return Body
        End Function

        Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
            Return True
        End Function

        Public Overrides Function GetRemoteAddress() As String
            Return "127.0.0.1"
        End Function

        ''' <summary>Paths map into the tests' folder (cookies, settings and MapPath in process).</summary>
        Public Overrides Function MapPath(ByVal VirtualPath As String) As String
            Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, VirtualPath.TrimStart("/"c))
        End Function
    End Class
End Module

''' <summary>Reading the database and pages in tests.</summary>
Public Module TestData
    ''' <summary>A fresh 8-character tag, to keep each test's names its own.</summary>
    Public Function Tag() As String
        Return Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>The first column of the first row as text, "" when there is none.</summary>
    Public Function Field(ByVal Sql As String) As String
        Return DbHelper.ExecuteScalarToStr(CommandType.Text, Sql)
    End Function

    ''' <summary>The value of the input field Name (name before value) in a page.</summary>
    Public Function Hidden(ByVal Html As String, ByVal Name As String) As String
        Return Regex.Match(Html, "name=""" & Name & """ value=""([^""]*)""").Groups(1).Value
    End Function
End Module
