Imports System.IO
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Hosting

''' <summary>Back office: news, labels, templates; the template engine that generates the front end.</summary>
Public Class AreaHTests
    ''' <summary>A throwaway site root for generating in process.</summary>
    Private Shared ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "bv-areah") & "/"

    ''' <summary>
    ''' Runs Work in a new AppDomain that takes Root for its hosted site, so MapPath works there while
    ''' this domain's configuration and HttpContext stay untouched.
    ''' Work reads Args and sets Result.
    ''' </summary>
    Private Shared Function OnTempSite(ByVal Work As CrossAppDomainDelegate, ByVal ParamArray Args() As String) As String
        ' Root is created before the domain starts so that file writes and MapPath calls under it
        ' have a folder to land in; CreateDirectory does nothing if the folder is already there.
        Directory.CreateDirectory(Root)
        ' The new domain reuses this domain's setup information, so it resolves the same
        ' assemblies as the caller.
        Dim Domain As AppDomain = AppDomain.CreateDomain("AreaH", Nothing, AppDomain.CurrentDomain.SetupInformation)
        ' DoCallBack runs Work on this same thread, and NewSiteRequest switches the thread to
        ' zh-CN, so the caller's culture is saved here and put back in Finally.
        Dim Culture = Threading.Thread.CurrentThread.CurrentCulture
        Try
            ' Work is a CrossAppDomainDelegate and takes no parameters, so its input goes through
            ' domain data. The two dotted keys make the new domain treat Root as its physical path
            ' and "/" as its virtual path.
            Domain.SetData(".appPath", Root) : Domain.SetData(".appVPath", "/") : Domain.SetData("Args", Args)
            Domain.DoCallBack(Work)
            ' Work stores its answer as domain data under "Result", and it is read back before the
            ' domain is unloaded.
            Return CStr(Domain.GetData("Result"))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Culture
            ' Unloading after the culture is restored drops every setting and static that Work
            ' changed, so each call starts from a fresh domain.
            AppDomain.Unload(Domain)
        End Try
    End Function

    ''' <summary>In the site domain: a request under the site's zh-CN culture; returns what it writes.</summary>
    Private Shared Function NewSiteRequest() As StringWriter
        ' Settings are read before System.Web's first use, which turns Mono to a web application's
        ' configuration (there is none at Root).
        If StringExt.TablePrefix Is Nothing Then Throw New InvalidOperationException("no settings")
        ' The writer collects everything the request sends through Response, and GenerateWork
        ' reads it back after a Flush.
        Dim Output As New StringWriter()
        ' Setting HttpContext.Current lets engine code that uses Request, Response or Server run
        ' without a web server. The page name and the empty query are only what the request
        ' reports.
        HttpContext.Current = New HttpContext(New SimpleWorkerRequest("x.aspx", "", Output))
        Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("zh-CN")
        Return Output
    End Function

    ''' <summary>
    ''' Writes Text under Root and creates any missing parent folders first, so callers can give
    ''' nested paths such as "Sys/Resource/Label/x.html".
    ''' </summary>
    Private Shared Sub WriteText(ByVal RelativePath As String, ByVal Text As String)
        Directory.CreateDirectory(Path.GetDirectoryName(Root & RelativePath))
        ' Line endings are normalised in two steps so existing CRLFs are not doubled; "a" CRLF "b"
        ' LF "c" becomes "a" LF "b" LF "c" and then "a" CRLF "b" CRLF "c".
        File.WriteAllText(Root & RelativePath, Text.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf))
    End Sub

    ''' <summary>Site domain work: Args are a page name, its template text and label name/text pairs; Result is the response, NUL, the .aspx.</summary>
    Private Shared Sub GenerateWork()
        Dim Args() As String = CType(AppDomain.CurrentDomain.GetData("Args"), String())
        Dim Output As StringWriter = NewSiteRequest()
        ' Label pairs start at index 2. The bound Length - 2 keeps i + 1 in range: 6 args give i =
        ' 2 and 4, and 2 args skip the loop.
        For i As Integer = 2 To Args.Length - 2 Step 2
            WriteText("Sys/Resource/Label/" & Args(i) & ".html", Args(i + 1))
        Next
        ' The template goes into the "h" subfolder, and the same "h/" prefix is passed to
        ' HtmlToAspx, so error messages name the page as "h/<name>.html".
        WriteText("Sys/Resource/Template/h/" & Args(0) & ".html", Args(1))
        With New Generate
            .HtmlToAspx("h/" & Args(0))
        End With
        ' Flush pushes anything the engine wrote to Response into Output before Output is read.
        HttpContext.Current.Response.Flush()
        ' The response text and the generated .aspx are joined with a NUL; callers take index 1 of
        ' Split(vbNullChar) for the page, or the start of the string for messages.
        AppDomain.CurrentDomain.SetData("Result", Output.ToString() & vbNullChar & File.ReadAllText(Root & Args(0) & ".aspx"))
    End Sub

    ''' <summary>Opens the engine's attribute and string helpers.</summary>
    Private Class Engine
        Inherits Generate
        ''' <summary>
        ''' Returns the value of Name in Tag as GetTagAttr finds it. The tag tests below fix its
        ''' rules: an element beats an attribute, entities are decoded, and an absent name gives "".
        ''' </summary>
        Public Function Attr(ByVal Tag As String, ByVal Name As String) As String
            Return GetTagAttr(Tag, Name)
        End Function
        ''' <summary>
        ''' Turns template text into a VB string expression through GStr. Literal parts are quoted,
        ''' {$...$} parts are spliced in as code, and the parts are joined with &amp;.
        ''' </summary>
        Public Function Str(ByVal Value As String) As String
            Return GStr(Value)
        End Function
    End Class

    ''' <summary>Posts Data as the file field Name (multipart), with the __ fields of the page Html.</summary>
    Private Shared Function PostFile(ByVal B As Browser, ByVal Url As String, ByVal Html As String, ByVal Name As String, ByVal FileName As String, ByVal Type As String, ByVal Data() As Byte) As String
        Dim Form As New MultipartFormDataContent()
        ' Collects hidden fields whose names start with "__" from Html. The regex needs name, id
        ' and value in that order, and an Html of "" yields no fields, as in the template uploads.
        For Each M As Match In Regex.Matches(Html, "name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            ' The values come out of HTML attribute text, so they are entity-decoded before being
            ' posted back.
            Form.Add(New StringContent(System.Net.WebUtility.HtmlDecode(M.Groups(2).Value)), """" & M.Groups(1).Value & """")
        Next
        Dim Part As New ByteArrayContent(Data)
        Part.Headers.ContentType = New Headers.MediaTypeHeaderValue(Type)
        Form.Add(Part, """" & Name & """", """" & FileName & """")
        ' The handler shares the Browser's cookie container, so the admin session signed in
        ' through B also goes with this post.
        Using Client As New HttpClient(New HttpClientHandler With {.CookieContainer = B.Cookies})
            ' The post blocks on Result, and the body is returned whatever the status code, so
            ' callers check content instead.
            Return Client.PostAsync(Browser.BaseUrl & Url, Form).Result.Content.ReadAsStringAsync().Result
        End Using
    End Function

    ''' <summary>Adds a news category under Parent through Admin_NewsCategory and returns its id.</summary>
    Private Shared Function NewCategory(ByVal B As Browser, ByVal Parent As Integer, ByVal Name As String) As Integer
        ' The add form posts rows by index; CountRows "0" with the _0 fields sends a single
        ' category under Parent.
        B.Post("Admin_NewsCategory.aspx?act=add&TID=" & Parent, "", "CountRows", "0", "Name_0", Name, "OrderID_0", "0")
        ' The new id is found by name, so each name must be unique; callers append a GUID
        ' fragment.
        Return CInt(Field("Select T_ID From [BV_NewsCategory] Where T_Name='" & Name & "'"))
    End Function

    ''' <summary>Adds an article through Admin_News and returns its id.</summary>
    Private Shared Function NewNews(ByVal B As Browser, ByVal Category As Integer, ByVal Title As String, Optional ByVal Pic As String = "", Optional ByVal RanNum As String = "") As Integer
        ' The form is fetched first so that its hidden fields and its RanNum go back with the
        ' post.
        Dim Html As String = B.Get("Admin_News.aspx")
        ' A caller-given RanNum is kept so the article joins an upload made earlier under that
        ' number; otherwise the form's own value is used.
        If RanNum = "" Then RanNum = Regex.Match(Html, "name=""RanNum"" value=""(\d+)""").Groups(1).Value
        ' A saved article is recognised by a reference to Admin_NewsList.aspx in the response.
        Assert.Contains("Admin_NewsList.aspx", B.Post("Admin_News.aspx", Html, "RanNum", RanNum, "N_Title", Title, "N_CategoryID", Category.ToString(), "N_PreviewPic", Pic, "N_Text", "正文 " & Title, "N_OrderID", "0", "Button1", "保存"))
        Return CInt(Field("Select N_ID From [BV_News] Where N_Title='" & Title & "'"))
    End Function

    ''' <summary>
    ''' Image bytes sent as an image/png upload for a preview picture.
    ''' </summary>
    Private Shared ReadOnly Png() As Byte = Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAEAAAAAwCAIAAAAuKetIAAAAQ0lEQVR42u3PQQkAAAgEsItjRCMaywp+hcEKLNP1WgQEBAQEBAQEBAQEBAQEBAQEBAQEBAQEBAQEBAQEBAQEBAQErhaJouDxNuBloAAAAABJRU5ErkJggg==")

    <Fact>
    Public Sub NewsCategoriesAndNewsWithAPreviewPictureAreManaged()
        Dim B As New Browser() : B.SignInAdmin()
        ' Eight hex characters of a new GUID mark every name in this run, so lookups by name hit
        ' only this run's rows.
        Dim G As String = Guid.NewGuid().ToString("N").Substring(0, 8)
        ' P sits at the top level (parent 0) and C is its child; cleanup relies on deleting P to
        ' remove C as well.
        Dim P As Integer = NewCategory(B, 0, "h1p" & G), C As Integer = NewCategory(B, P, "h1c" & G)
        Assert.Contains("<a href=""?TID="">h1p" & G & "</a>", B.Get("Admin_NewsCategory.aspx?TID=" & C))
        ' The edit form sends a list of ids in T_ID and per-row fields suffixed with each id; here
        ' C is renamed to h1d and given order 3.
        B.Post("Admin_NewsCategory.aspx?act=edit", "", "T_ID", C.ToString(), "T_Name_" & C, "h1d" & G, "T_OrderID_" & C, "3")
        Assert.Contains("value=""h1d" & G & """", B.Get("Admin_NewsCategory.aspx?TID=" & P))
        Dim Html As String = B.Get("Admin_News.aspx")
        Dim RanNum As String = Regex.Match(Html, "name=""RanNum"" value=""(\d+)""").Groups(1).Value
        ' Category 0 is not a real category, so saving under it must be refused with the 非法提交
        ' message.
        Assert.Contains("非法提交", B.Post("Admin_News.aspx", Html, "RanNum", RanNum, "N_Title", "h1x" & G, "N_CategoryID", "0", "N_Text", "x", "Button1", "保存"))
        ' The upload page is fetched first for its hidden fields. ID=0 marks an article that does
        ' not exist yet, and r ties the file to RanNum.
        Dim Up As String = PostFile(B, "Upload.aspx?r=" & RanNum & "&t=news&ID=0", B.Get("Upload.aspx?r=" & RanNum & "&t=news&ID=0"), "FileUpload1", "a.png", "image/png", Png)
        ' The upload answer calls parent.UpReturn with the stored file path as its second
        ' argument, and the regex captures that path.
        Dim Pic As String = Regex.Match(Up, "parent.UpReturn\('','([^']+)',0\)").Groups(1).Value
        Assert.NotEqual("", Pic)
        ' N1 goes in the child C with the uploaded picture and the same RanNum; N2 goes straight
        ' in P with no picture.
        Dim N1 As Integer = NewNews(B, C, "h1n" & G, Pic, RanNum), N2 As Integer = NewNews(B, P, "h1o" & G)
        Assert.Equal(Pic, Field("Select N_PreviewPic From [BV_News] Where N_ID=" & N1))
        Assert.Equal(Net.HttpStatusCode.OK, B.GetResponse("UpFile/" & Pic).StatusCode)
        Html = B.Get("Admin_News.aspx?ID=" & N1)
        Assert.Contains("<option value=""" & C & """ selected=""selected"">", Html)
        ' The edit post sends no RanNum; the article is chosen by the ID in the URL.
        B.Post("Admin_News.aspx?ID=" & N1, Html, "N_Title", "h1m" & G, "N_CategoryID", C.ToString(), "N_PreviewPic", Pic, "N_Text", "改", "N_OrderID", "0", "Button1", "保存")
        ' Listing P with Key G must show N1, which sits in P's child C, so a parent's list
        ' includes its subcategories.
        Html = B.Get("Admin_NewsList.aspx?TID=" & P & "&Key=" & G)
        Assert.Contains("h1m" & G, Html) : Assert.Contains("h1o" & G, Html)
        ' N2 gets the non-numeric order "x"; only N1's order is checked afterwards.
        B.Post("Admin_NewsList.aspx?act=edit", "", "N_ID", N1 & "," & N2, "N_OrderID_" & N1, "7", "N_OrderID_" & N2, "x")
        Assert.Equal("7", Field("Select N_OrderID From [BV_News] Where N_ID=" & N1))
        Assert.DoesNotContain("h1o" & G, B.Get("Admin_NewsList.aspx?act=del&N_ID=" & N2))
        ' Deleting P must also remove its child C and N1, the article under C; N2 was already
        ' deleted.
        B.Get("Admin_NewsCategory.aspx?act=del&T_ID=" & P)
        Assert.Equal("0", Field("Select Count(*) From [BV_News] Where N_ID In (" & N1 & "," & N2 & ")"))
        Assert.Equal("0", Field("Select Count(*) From [BV_NewsCategory] Where T_ID In (" & P & "," & C & ")"))
    End Sub

    <Fact>
    Public Sub NewsCommentsAreListedByArticleAndDeleted()
        Dim B As New Browser() : B.SignInAdmin()
        Dim G As String = Guid.NewGuid().ToString("N").Substring(0, 8)
        ' The three variables are passed to ExecuteNonQuery and then used as the ids of the rows
        ' it inserted.
        Dim N As Integer, R1 As Integer, R2 As Integer
        DbHelper.ExecuteNonQuery(N, "Insert Into [BV_News] (N_Title,N_CategoryID) Values ('h1r" & G & "',1)")
        DbHelper.ExecuteNonQuery(R1, "Insert Into [BV_NewsReviews] (R_NewsID,R_Text) Values (" & N & ",'r1" & G & "')")
        DbHelper.ExecuteNonQuery(R2, "Insert Into [BV_NewsReviews] (R_NewsID,R_Text) Values (" & N & ",'r2" & G & "')")
        ' The Nid filter must show the article's title next to both of its comments.
        Dim Html As String = B.Get("Admin_NewsReviewsList.aspx?Nid=" & N)
        Assert.Contains("r1" & G, Html) : Assert.Contains("r2" & G, Html) : Assert.Contains("h1r" & G, Html)
        B.Get("Admin_NewsReviewsList.aspx?act=del&ID=" & R1)
        Html = B.Get("Admin_NewsReviewsList.aspx?Nid=" & N)
        Assert.DoesNotContain("r1" & G, Html) : Assert.Contains("r2" & G, Html)
        ' Both filters apply together: another member wrote none of this article's comments.
        Assert.DoesNotContain("r2" & G, B.Get("Admin_NewsReviewsList.aspx?Uid=999999&Nid=" & N))
        ' Deleting the article must also delete R2, its remaining comment.
        B.Get("Admin_NewsList.aspx?act=del&N_ID=" & N)
        Assert.Equal("0", Field("Select Count(*) From [BV_NewsReviews] Where R_ID=" & R2))
    End Sub

    <Fact>
    Public Sub LabelsAreAddedRenamedEditedAndDeleted()
        Dim B As New Browser() : B.SignInAdmin()
        Dim G As String = Guid.NewGuid().ToString("N").Substring(0, 8)
        ' A hyphen makes the name invalid (非法文件名); label names are also file names, as
        ' GenerateWork's Label folder shows.
        Assert.Contains("非法文件名", B.Post("Admin_LabelList.aspx?act=add", "", "L_Name", "h2-" & G, "L_Title", "x", "L_Text", "x"))
        B.Post("Admin_LabelList.aspx?act=add", "", "L_Name", "h2a" & G, "L_Title", "甲", "L_Text", "<b>甲</b>")
        B.Post("Admin_LabelList.aspx?act=add", "", "L_Name", "h2b" & G, "L_Title", "乙", "L_Text", "乙")
        ' "H2A" differs from the saved "h2a" only in case, and it is still refused as existing, so
        ' the name check ignores case.
        Assert.Contains("文件已存在", B.Post("Admin_LabelList.aspx?act=add", "", "L_Name", "H2A" & G, "L_Title", "x", "L_Text", "x"))
        Dim A As String = Field("Select L_ID From [BV_Label] Where L_Name='h2a" & G & "'"), Bb As String = Field("Select L_ID From [BV_Label] Where L_Name='h2b" & G & "'")
        Dim Html As String = B.Get("Admin_LabelList.aspx?Key=" & G)
        Assert.Contains("value=""h2a" & G & """", Html) : Assert.Contains("value=""h2b" & G & """", Html)
        ' The list edit uses the same id-list and id-suffix form as categories, renaming A to h2c.
        B.Post("Admin_LabelList.aspx?act=edit", "", "L_ID", A, "L_Name_" & A, "h2c" & G, "L_Title_" & A, "丙")
        ' A name another label holds is refused.
        B.Post("Admin_LabelList.aspx?act=edit", "", "L_ID", Bb, "L_Name_" & Bb, "h2c" & G, "L_Title_" & Bb, "乙")
        ' Bb still has its old name after the clash, so a refused rename leaves the row as it was.
        Assert.Equal("h2b" & G, Field("Select L_Name From [BV_Label] Where L_ID=" & Bb))
        Html = B.Get("Admin_LabelEdit.aspx?ID=" & A)
        ' The editor shows the label text HTML-encoded inside its form.
        Assert.Contains("value=""h2c" & G & """", Html) : Assert.Contains("&lt;b&gt;甲&lt;/b&gt;", Html)
        B.Post("Admin_LabelEdit.aspx?ID=" & A, Html, "L_Name", "h2c" & G, "L_Title", "丙", "L_Text", "<i>丙</i>", "Button1", "保存")
        Assert.Contains("&lt;i&gt;丙&lt;/i&gt;", B.Get("Admin_LabelEdit.aspx?ID=" & A))
        ' Adding 100000 to A gives an id with no label here, and the page answers 参数错误.
        Assert.Contains("参数错误", B.Get("Admin_LabelEdit.aspx?ID=" & (CInt(A) + 100000)))
        ' Delete takes a comma-separated id list.
        B.Get("Admin_LabelList.aspx?act=del&L_ID=" & A & "," & Bb)
        Assert.Equal("0", Field("Select Count(*) From [BV_Label] Where L_ID In (" & A & "," & Bb & ")"))
    End Sub

    <Fact>
    Public Sub TemplatesAndTheirFilesAreManaged()
        Dim B As New Browser() : B.SignInAdmin()
        Dim G As String = Guid.NewGuid().ToString("N").Substring(0, 8)
        B.Post("Admin_Template.aspx?act=add", "", "T_Name", "模板" & G, "T_Folder", "h3t" & G)
        Dim T As String = Field("Select T_ID From [BV_Template] Where T_Folder='h3t" & G & "'")
        ' The folder differs but the name repeats, and that is enough for 模板名或目录重复.
        Assert.Contains("模板名或目录重复", B.Post("Admin_Template.aspx?act=add", "", "T_Name", "模板" & G, "T_Folder", "h3u" & G))
        B.Post("Admin_Template.aspx?act=edit&ID=" & T, "", "Edit_T_Name", "改名" & G)
        Assert.Contains("value=""改名" & G & """", B.Get("Admin_Template.aspx?ID=" & T))
        ' A name without an extension makes a folder; the uploads below go into "css", and
        ' deleting "/css" later removes it.
        B.Post("Admin_Template.aspx?act=addfile&ID=" & T & "&Path=", "", "T_Name", "css")
        B.Post("Admin_Template.aspx?act=addfile&ID=" & T & "&Path=", "", "T_Name", "page.html")
        ' Only html, css and js files may be added by name, so "x.php" is refused.
        Assert.Contains("只能添加html,css,js文件", B.Post("Admin_Template.aspx?act=addfile&ID=" & T & "&Path=", "", "T_Name", "x.php"))
        ' No page is fetched for the upload, so no hidden fields go with it; the answer links the
        ' stored file as Path=css/site.css.
        Assert.Contains("Path=css/site.css", PostFile(B, "Admin_Template.aspx?act=upfile&ID=" & T & "&Path=css", "", "File1", "site.css", "text/css", Text.Encoding.UTF8.GetBytes("body{}")))
        ' Pictures and scripts as today's browsers send them.
        Assert.Contains("Path=/logo.png", PostFile(B, "Admin_Template.aspx?act=upfile&ID=" & T & "&Path=", "", "File1", "logo.png", "image/png", {137, 80, 78, 71}))
        ' The answer's link starts with "/" when Path is empty.
        Assert.Contains("Path=/site.js", PostFile(B, "Admin_Template.aspx?act=upfile&ID=" & T & "&Path=", "", "File1", "site.js", "text/javascript", Text.Encoding.UTF8.GetBytes("var a;")))
        ' Name carries no extension; the moved page is reached afterwards as /home.html.
        B.Get("Admin_Template.aspx?act=movefile&ID=" & T & "&Path=/page.html&Name=home")
        ' The editor is fetched for its hidden fields before saving.
        Dim Html As String = B.Get("Admin_TemplateEdit.aspx?ID=" & T & "&Path=/home.html")
        B.Post("Admin_TemplateEdit.aspx?ID=" & T & "&Path=/home.html", Html, "T_Text", "<p>主页</p>", "Button1", "保存")
        Assert.Contains("&lt;p&gt;主页&lt;/p&gt;", B.Get("Admin_TemplateEdit.aspx?ID=" & T & "&Path=/home.html"))
        B.Get("Admin_Template.aspx?act=delfile&ID=" & T & "&Path=/css")
        Html = B.Get("Admin_Template.aspx?ID=" & T)
        Assert.DoesNotContain("Path=/css", Html) : Assert.Contains("Path=/home.html", Html)
        B.Get("Admin_Template.aspx?act=del&ID=" & T)
        Assert.Equal("0", Field("Select Count(*) From [BV_Template] Where T_ID=" & T))
    End Sub

    <Fact>
    Public Sub AGeneratedPageServesLabelsPageCodeCategoriesCodeDataListAndPager()
        Dim B As New Browser() : B.SignInAdmin()
        Dim G As String = Guid.NewGuid().ToString("N").Substring(0, 8), Dir As String = "h3g" & G
        ' The page is added to the default template, so its output is served from the site root
        ' under Dir.
        Dim T As String = Field("Select T_ID From [BV_Template] Where T_Default=1")
        Dim P As Integer = NewCategory(B, 0, "h3p" & G), C1 As Integer = NewCategory(B, P, "h3c" & G), C2 As Integer = NewCategory(B, P, "h3d" & G)
        ' The three articles go in C1 in order, so h3n1 has the lowest N_ID and h3n3 the highest.
        For i As Integer = 1 To 3
            NewNews(B, C1, "h3n" & i & G)
        Next
        ' Label h3a includes h3b and {$TName$}; on C1's page this must render as <h1>新闻：h3c…</h1>,
        ' with TName giving the current category's name.
        B.Post("Admin_LabelList.aspx?act=add", "", "L_Name", "h3a" & G, "L_Title", "", "L_Text", "<h1><brisavia:mytag name=""h3b" & G & """/>{$TName$}</h1>")
        B.Post("Admin_LabelList.aspx?act=add", "", "L_Name", "h3b" & G, "L_Title", "", "L_Text", "新闻：")
        B.Post("Admin_Template.aspx?act=addfile&ID=" & T & "&Path=", "", "T_Name", Dir)
        B.Post("Admin_Template.aspx?act=addfile&ID=" & T & "&Path=" & Dir, "", "T_Name", "List.html")
        Dim Html As String = B.Get("Admin_TemplateEdit.aspx?ID=" & T & "&Path=/" & Dir & "/List.html")
        ' newslist(2) sets a page size of 2. The datalist takes the first PageID*2 rows in N_ID
        ' order from row PageID*2-1. Page 1 takes rows 1 and 2 (n1, n2); page 2 takes the top 4
        ' from row 3, which is n3 alone.
        B.Post("Admin_TemplateEdit.aspx?ID=" & T & "&Path=/" & Dir & "/List.html", Html, "T_Text", String.Join(vbCrLf,
            "<brisavia:pagecode name=""newslist(2)""/>",
            "<brisavia:mytag name=""h3a" & G & """/>",
            "<brisavia:category name=""newscategory"" id=""{$TPID$}"" separated="" | ""><item><a href=""List.aspx?TID={${@t_id@}$}"">{${@t_name@}$}</a></item></brisavia:category>",
            "<% If RecordCount > 0 Then",
            "Do While Dr.Read() %>",
            "<p>{$Dr(""N_Title"")$}</p>",
            "<% Loop",
            "Dr.Close()",
            "End If %>",
            "<brisavia:datalist sql=""Select Top {$PageID * 2$} N_Title From [{$TablePrefix$}News] Where N_CategoryID={$TID$} Order By N_ID"" start=""{$PageID * 2 - 1$}""><item><li>{${@N_Title@}$}</li></item></brisavia:datalist>",
            "<brisavia:pager PageCount=""{$PageCount$}"" PageID=""{$PageID$}"" AlwaysShow=""false"" Item=""&lt;a href=&quot;{@url@}&quot;&gt;[{@page@}]&lt;/a&gt;"" CurrentPage=""&lt;b&gt;[{@page@}]&lt;/b&gt;""/>"), "Button1", "保存")
        ' Saving the template already serves List.aspx before the act=generate call below.
        Html = B.Get(Dir & "/List.aspx?TID=" & C1)
        Assert.Contains("<h1>新闻：h3c" & G & "</h1>", Html)
        Assert.Contains("<a href=""List.aspx?TID=" & C1 & """>h3c" & G & "</a>", Html) : Assert.Contains("<a href=""List.aspx?TID=" & C2 & """>h3d" & G & "</a>", Html) : Assert.Contains("</a> | <a", Html)
        ' The code block lists C1 newest first, two per page: n3 then n2 on page 1, and n1 on page
        ' 2.
        Assert.Matches("<p>h3n3" & G & "</p>\s*<p>h3n2" & G & "</p>", Html)
        Assert.Contains("<li>h3n1" & G & "</li><li>h3n2" & G & "</li>", Html)
        ' The pager puts the current page in bold and links the others under /Dir with the same
        ' TID and a Page parameter.
        Assert.Contains("<b>[1]</b>", Html) : Assert.Contains("<a href=""/" & Dir & "/List.aspx?TID=" & C1 & "&Page=2"">[2]</a>", Html)
        Assert.Contains("生成完成", B.Get("Admin_Template.aspx?act=generate"))
        Html = B.Get(Dir & "/List.aspx?TID=" & C1 & "&Page=2")
        Assert.Contains("<p>h3n1" & G & "</p>", Html) : Assert.Contains("<li>h3n3" & G & "</li>", Html) : Assert.Contains("<b>[2]</b>", Html)
        B.Get("Admin_Template.aspx?act=delfile&ID=" & T & "&Path=/" & Dir)
        ' Deleting the template folder must also remove its generated page, so the request gets a
        ' 404.
        Assert.Equal(Net.HttpStatusCode.NotFound, B.GetResponse(Dir & "/List.aspx").StatusCode)
        B.Get("Admin_LabelList.aspx?act=del&L_ID=" & Field("Select L_ID From [BV_Label] Where L_Name='h3a" & G & "'") & "," & Field("Select L_ID From [BV_Label] Where L_Name='h3b" & G & "'"))
        B.Get("Admin_NewsCategory.aspx?act=del&T_ID=" & P)
    End Sub

    ''' <summary>
    ''' Site domain work: Args(0) is a new template folder. It is added, given a page and an asset
    ''' and set as default over an old default with output of its own; Result tells the new default
    ''' folder, whether the old output is there, and whether the new asset and page are. The old
    ''' default is restored after.
    ''' </summary>
    Private Shared Sub SetDefaultWork()
        Dim Folder As String = CType(AppDomain.CurrentDomain.GetData("Args"), String())(0)
        ' The database is queried before NewSiteRequest, which throws while StringExt.TablePrefix
        ' is Nothing.
        Field("Select 1")
        NewSiteRequest()
        ' The old default's folder and id are taken from the cached template table so Finally can
        ' restore that default.
        Dim Old As String = WebCache.Template.Folder, OldId As Integer = WebCache.Category.Read("Template").Select("t_default=1")(0)("T_ID")
        ' The old default gets a page and a subfolder page, and the site root gets matching .aspx
        ' output; the switch must remove that output.
        WriteText("Sys/Resource/Template/" & Old & "/keep.html", "<p>旧</p>")
        WriteText("Sys/Resource/Template/" & Old & "/olddir/x.html", "x")
        WriteText("keep.aspx", "旧") : WriteText("olddir/x.aspx", "旧")
        TemplateData.Add(Folder, Folder)
        ' {$1 + 1$} must be compiled into the generated page as code, not as literal text.
        WriteText("Sys/Resource/Template/" & Folder & "/page.html", "<p>{$1 + 1$}</p>")
        WriteText("Sys/Resource/Template/" & Folder & "/css/s.css", "p{}")
        ' The new template's id is read back from the cached table by folder after Add.
        Dim Id As Integer = WebCache.Category.Read("Template").Select("t_folder='" & Folder & "'")(0)("T_ID")
        Try
            TemplateData.SetDefault(Id)
            ' The result joins five parts with "|": the new default's folder, whether old
            ' keep.aspx and olddir remain, whether the css asset was copied to the root, and
            ' whether page.aspx holds the spliced 1 + 1.
            AppDomain.CurrentDomain.SetData("Result", String.Join("|", WebCache.Template.Folder, File.Exists(Root & "keep.aspx"), Directory.Exists(Root & "olddir"), File.Exists(Root & "css/s.css"), File.ReadAllText(Root & "page.aspx").Contains("BrisaViaStr.Append(""<p>"" & 1 + 1 & ""</p>"")")))
        Finally
            ' Finally restores the old default before deleting the new template, so one default
            ' remains even if SetDefault throws.
            TemplateData.SetDefault(OldId)
            TemplateData.Del(Id)
        End Try
    End Sub

    <Fact>
    Public Sub SettingADefaultTemplateReplacesTheOldOutputWithItsAssetsAndPages()
        Dim Folder As String = "h3s" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' The expected result: the new folder is default, the old output is gone, and the asset
        ' and page are present.
        Assert.Equal(Folder & "|False|False|True|True", OnTempSite(AddressOf SetDefaultWork, Folder))
        Assert.Equal("0", Field("Select Count(*) From [BV_Template] Where T_Folder='" & Folder & "'"))
        ' After the domain has run, exactly one template must still be the default.
        Assert.Equal("1", Field("Select Count(*) From [BV_Template] Where T_Default=1"))
    End Sub

    <Fact>
    Public Sub TagValuesComeFromElementsBeforeAttributesAndDecodeEntities()
        Dim E As New Engine
        ' A child <Item> element wins over an item attribute, and element names match without
        ' regard to case.
        Assert.Equal("b", E.Attr("<brisavia:datalist item=""a""><Item>b</item></brisavia:datalist>", "item"))
        ' "xitem" must not match "item", attribute names ignore case, and entities such as &lt;
        ' and &quot; are decoded.
        Assert.Equal("<a href=""{@url@}"">", E.Attr("<brisavia:pager xitem=""no"" Item=""&lt;a href=&quot;{@url@}&quot;&gt;""/>", "item"))
        ' Quotes inside {$...$} do not end the attribute value.
        Assert.Equal("{$F(""a"")$} x", E.Attr("<brisavia:datalist sql=""{$F(""a"")$} x""><item>1</item></brisavia:datalist>", "sql"))
        Assert.Equal("", E.Attr("<brisavia:datalist xsql=""a"">1</brisavia:datalist>", "sql"))
        ' With no item element and no item attribute, the tag's inner content serves as the item.
        Assert.Equal("text<b>1</b>", E.Attr("<brisavia:datalist>text<b>1</b></brisavia:datalist>", "item"))
    End Sub

    <Fact>
    Public Sub ValuesBecomeStringExpressionsWithSplicedCode()
        Dim E As New Engine
        ' Code parts stand bare and literal text is quoted, joined by &; "{$A$}-x" gives A & "-x".
        Assert.Equal("A & ""-x""", E.Str("{$A$}-x"))
        Assert.Equal("""x"" & A", E.Str("x{$A$}"))
        ' Literal quotes are doubled and a CRLF becomes chr(13) & chr(10) between the quoted
        ' parts.
        Assert.Equal("""say """"hi"""""" & chr(13) & chr(10) & B(""k"")", E.Str("say ""hi""" & vbCrLf & "{$B(""k"")$}"))
    End Sub

    <Fact>
    Public Sub GenerationExpandsLabelsPageCodeCodeBlocksAndNestedTags()
        ' Label h_outer includes h_inner, so two levels of labels are expanded.
        Dim Aspx As String = OnTempSite(AddressOf GenerateWork, "Gen", "<brisavia:pagecode name=""NewsList(3)""/>" & vbCrLf &
            "<brisavia:import namespace=""System.IO""/>" & vbCrLf &
            "<p><brisavia:mytag name=""h_outer""/></p>" & vbCrLf &
            "<% Dim N As Integer = RecordCount + 1 %>" & vbCrLf &
            "<a href=""{$WebPath$}x.aspx?n={$N$}"">""q""</a>" & vbCrLf &
            "{$N$}" & vbCrLf &
            "<brisavia:category name=""newscategory"" id=""0"" separated="", ""><item>{${@t_name@}$}<brisavia:category name=""newscategory"" id=""{${@t_id@}$}""><item>-{${@t_name@}$}</item></brisavia:category></item></brisavia:category>" & vbCrLf &
            "<brisavia:nosuchtag/>",
            "h_outer", "[<brisavia:mytag name=""h_inner""/>]", "h_inner", "inner").Split(vbNullChar)(1)
        Assert.StartsWith("<%@ Page Language=""vb"" AutoEventWireup=""true"" %>", Aspx)
        Assert.Contains("<%@ Import Namespace=""System.IO"" %>", Aspx)
        ' The number in NewsList(3) becomes the page size.
        Assert.Contains("Dim PageSize As Integer = 3", Aspx)
        Assert.Contains("BrisaViaStr.AppendLine(""<p>[inner]</p>"")", Aspx)
        ' A one-line code block is copied onto its own line as plain code.
        Assert.Matches("\n +Dim N As Integer = RecordCount \+ 1 *\n", Aspx)
        ' {$WebPath$} is resolved while the page is generated, to "/" from the site's virtual
        ' path, while {$N$} stays a runtime expression.
        Assert.Contains("BrisaViaStr.AppendLine(""<a href=""""/x.aspx?n="" & N & """""">""""q""""</a>"")", Aspx)
        Assert.Contains("BrisaViaStr.AppendLine(N)", Aspx)
        ' Each nested category tag gets its own numbered variables, _1 for the outer tag and _2
        ' for the inner one, so the loops do not collide.
        Assert.Contains("BrisaViaStr.Append(Dr_1(i_1 - 1)(""t_name""))", Aspx)
        ' The inner tag's id expression reads the outer loop's current row.
        Assert.Contains("Dim ID_2 As Integer = Val(Dr_1(i_1 - 1)(""t_id""))", Aspx)
        Assert.Contains("BrisaViaStr.Append(""-"" & Dr_2(i_2 - 1)(""t_name"") & """")", Aspx)
        ' The separator is written after every outer item except the last (E_1).
        Assert.Contains("If i_1 <> E_1 Then", Aspx)
        ' An unknown brisavia tag is replaced with the 错误标签 text, and no tag markup is left.
        Assert.Contains("BrisaViaStr.Append(""错误标签"")", Aspx)
        Assert.DoesNotContain("brisavia:", Aspx)
    End Sub

    <Fact>
    Public Sub APagerUsesItsOwnPageNumber()
        Dim Aspx As String = OnTempSite(AddressOf GenerateWork, "Pager", "<brisavia:pager PageCount=""3"" PageID=""2""><prevpage>p</prevpage><nextpage>n</nextpage></brisavia:pager>").Split(vbNullChar)(1)
        ' The pager's previous and next checks use its own numbered PageID_1 and PageCount_1, so
        ' they do not read the page's variables.
        Assert.Contains("IIf(PageID_1>1,", Aspx) : Assert.Contains("IIf(PageID_1<PageCount_1,", Aspx)
    End Sub

    <Fact>
    Public Sub LabelsThatIncludeEachOtherStopGeneration()
        ' h_loopa includes h_loopb, which includes h_loopa again, so expansion would never end.
        Dim Output As String = OnTempSite(AddressOf GenerateWork, "Loop", "a<brisavia:mytag name=""h_loopa""/>b", "h_loopa", "<brisavia:mytag name=""h_loopb""/>", "h_loopb", "x<brisavia:mytag name=""h_loopa""/>")
        ' The message names the template path and says the custom labels loop endlessly (无限循环),
        ' and it comes at the start of the response text.
        Assert.StartsWith("h/Loop.html 页自定义标签无限循环", Output)
    End Sub
End Class
