Imports System.IO
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Hosting

''' <summary>Back office: news, labels, templates; the template engine that generates the front end.</summary>
Public Class AreaHTests
    ''' <summary>A throwaway site root for generating in process.</summary>
    Private Shared ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "bv-areah") & "/"

    ''' <summary>Generates Template (and its Labels, name/text pairs) in process on Root and returns the .aspx.</summary>
    Private Shared Function Generated(ByVal Name As String, ByVal Template As String, ByVal ParamArray Labels() As String) As String
        For i As Integer = 0 To Labels.Length - 2 Step 2
            WriteText("Sys/Resource/Label/" & Labels(i) & ".html", Labels(i + 1))
        Next
        WriteText("Sys/Resource/Template/h/" & Name & ".html", Template)
        With New Generate
            .HtmlToAspx("h/" & Name)
        End With
        Return File.ReadAllText(Root & Name & ".aspx")
    End Function

    Private Shared Sub WriteText(ByVal RelativePath As String, ByVal Text As String)
        Directory.CreateDirectory(Path.GetDirectoryName(Root & RelativePath))
        File.WriteAllText(Root & RelativePath, Text.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf))
    End Sub

    ''' <summary>Makes HttpContext.Current a request on Root (so MapPath works) under the site's zh-CN culture.</summary>
    Private Shared Function OnTempSite() As StringWriter
        AppDomain.CurrentDomain.SetData(".appPath", Root)
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        Dim Output As New StringWriter()
        HttpContext.Current = New HttpContext(New SimpleWorkerRequest("x.aspx", "", Output))
        Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("zh-CN")
        Return Output
    End Function

    ''' <summary>Opens the engine's attribute and string helpers.</summary>
    Private Class Engine
        Inherits Generate
        Public Function Attr(ByVal Tag As String, ByVal Name As String) As String
            Return GetTagAttr(Tag, Name)
        End Function
        Public Function Str(ByVal Value As String) As String
            Return GStr(Value)
        End Function
    End Class

    Private Shared Function Field(ByVal Sql As String) As String
        Return DbHelper.ExecuteScalarToStr(CommandType.Text, Sql)
    End Function

    ''' <summary>Posts Data as the file field Name (multipart), with the __ fields of the page Html.</summary>
    Private Shared Function PostFile(ByVal B As Browser, ByVal Url As String, ByVal Html As String, ByVal Name As String, ByVal FileName As String, ByVal Type As String, ByVal Data() As Byte) As String
        Dim Form As New MultipartFormDataContent()
        For Each M As Match In Regex.Matches(Html, "name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            Form.Add(New StringContent(HttpUtility.HtmlDecode(M.Groups(2).Value)), """" & M.Groups(1).Value & """")
        Next
        Dim Part As New ByteArrayContent(Data)
        Part.Headers.ContentType = New Headers.MediaTypeHeaderValue(Type)
        Form.Add(Part, """" & Name & """", """" & FileName & """")
        Using Client As New HttpClient(New HttpClientHandler With {.CookieContainer = B.Cookies})
            Return Client.PostAsync(Browser.BaseUrl & Url, Form).Result.Content.ReadAsStringAsync().Result
        End Using
    End Function

    ''' <summary>Adds a news category under Parent through Admin_NewsCategory and returns its id.</summary>
    Private Shared Function NewCategory(ByVal B As Browser, ByVal Parent As Integer, ByVal Name As String) As Integer
        B.Post("Admin_NewsCategory.aspx?act=add&TID=" & Parent, "", "CountRows", "0", "Name_0", Name, "OrderID_0", "0")
        Return CInt(Field("Select T_ID From [BV_NewsCategory] Where T_Name='" & Name & "'"))
    End Function

    ''' <summary>Adds an article through Admin_News and returns its id.</summary>
    Private Shared Function NewNews(ByVal B As Browser, ByVal Category As Integer, ByVal Title As String, Optional ByVal Pic As String = "", Optional ByVal RanNum As String = "") As Integer
        Dim Html As String = B.Get("Admin_News.aspx")
        If RanNum = "" Then RanNum = Regex.Match(Html, "name=""RanNum"" value=""(\d+)""").Groups(1).Value
        Assert.Contains("Admin_NewsList.aspx", B.Post("Admin_News.aspx", Html, "RanNum", RanNum, "N_Title", Title, "N_CategoryID", Category.ToString(), "N_PreviewPic", Pic, "N_Text", "正文 " & Title, "N_OrderID", "0", "Button1", "保存"))
        Return CInt(Field("Select N_ID From [BV_News] Where N_Title='" & Title & "'"))
    End Function

    Private Shared ReadOnly Png() As Byte = Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAEAAAAAwCAIAAAAuKetIAAAAQ0lEQVR42u3PQQkAAAgEsItjRCMaywp+hcEKLNP1WgQEBAQEBAQEBAQEBAQEBAQEBAQEBAQEBAQEBAQEBAQEBAQErhaJouDxNuBloAAAAABJRU5ErkJggg==")

    <Fact>
    Public Sub NewsCategoriesAndNewsWithAPreviewPictureAreManaged()
        Dim B As New Browser() : B.SignInAdmin()
        Dim G As String = Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim P As Integer = NewCategory(B, 0, "h1p" & G), C As Integer = NewCategory(B, P, "h1c" & G)
        Assert.Contains("<a href=""?TID="">h1p" & G & "</a>", B.Get("Admin_NewsCategory.aspx?TID=" & C))
        B.Post("Admin_NewsCategory.aspx?act=edit", "", "T_ID", C.ToString(), "T_Name_" & C, "h1d" & G, "T_OrderID_" & C, "3")
        Assert.Contains("value=""h1d" & G & """", B.Get("Admin_NewsCategory.aspx?TID=" & P))
        Dim Html As String = B.Get("Admin_News.aspx")
        Dim RanNum As String = Regex.Match(Html, "name=""RanNum"" value=""(\d+)""").Groups(1).Value
        Assert.Contains("非法提交", B.Post("Admin_News.aspx", Html, "RanNum", RanNum, "N_Title", "h1x" & G, "N_CategoryID", "0", "N_Text", "x", "Button1", "保存"))
        Dim Up As String = PostFile(B, "Upload.aspx?r=" & RanNum & "&t=news&ID=0", B.Get("Upload.aspx?r=" & RanNum & "&t=news&ID=0"), "FileUpload1", "a.png", "image/png", Png)
        Dim Pic As String = Regex.Match(Up, "parent.UpReturn\('','([^']+)',0\)").Groups(1).Value
        Assert.NotEqual("", Pic)
        Dim N1 As Integer = NewNews(B, C, "h1n" & G, Pic, RanNum), N2 As Integer = NewNews(B, P, "h1o" & G)
        Assert.Equal(Pic, Field("Select N_PreviewPic From [BV_News] Where N_ID=" & N1))
        Assert.Equal(Net.HttpStatusCode.OK, B.GetResponse("UpFile/" & Pic).StatusCode)
        Html = B.Get("Admin_News.aspx?ID=" & N1)
        Assert.Contains("<option value=""" & C & """ selected=""selected"">", Html)
        B.Post("Admin_News.aspx?ID=" & N1, Html, "N_Title", "h1m" & G, "N_CategoryID", C.ToString(), "N_PreviewPic", Pic, "N_Text", "改", "N_OrderID", "0", "Button1", "保存")
        Html = B.Get("Admin_NewsList.aspx?TID=" & P & "&Key=" & G)
        Assert.Contains("h1m" & G, Html) : Assert.Contains("h1o" & G, Html)
        B.Post("Admin_NewsList.aspx?act=edit", "", "N_ID", N1 & "," & N2, "N_OrderID_" & N1, "7", "N_OrderID_" & N2, "x")
        Assert.Equal("7", Field("Select N_OrderID From [BV_News] Where N_ID=" & N1))
        Assert.DoesNotContain("h1o" & G, B.Get("Admin_NewsList.aspx?act=del&N_ID=" & N2))
        B.Get("Admin_NewsCategory.aspx?act=del&T_ID=" & P)
        Assert.Equal("0", Field("Select Count(*) From [BV_News] Where N_ID In (" & N1 & "," & N2 & ")"))
        Assert.Equal("0", Field("Select Count(*) From [BV_NewsCategory] Where T_ID In (" & P & "," & C & ")"))
    End Sub

    <Fact>
    Public Sub NewsCommentsAreListedByArticleAndDeleted()
        Dim B As New Browser() : B.SignInAdmin()
        Dim G As String = Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim N As Integer, R1 As Integer, R2 As Integer
        DbHelper.ExecuteNonQuery(N, "Insert Into [BV_News] (N_Title,N_CategoryID) Values ('h1r" & G & "',1)")
        DbHelper.ExecuteNonQuery(R1, "Insert Into [BV_NewsReviews] (R_NewsID,R_Text) Values (" & N & ",'r1" & G & "')")
        DbHelper.ExecuteNonQuery(R2, "Insert Into [BV_NewsReviews] (R_NewsID,R_Text) Values (" & N & ",'r2" & G & "')")
        Dim Html As String = B.Get("Admin_NewsReviewsList.aspx?Nid=" & N)
        Assert.Contains("r1" & G, Html) : Assert.Contains("r2" & G, Html) : Assert.Contains("h1r" & G, Html)
        B.Get("Admin_NewsReviewsList.aspx?act=del&ID=" & R1)
        Html = B.Get("Admin_NewsReviewsList.aspx?Nid=" & N)
        Assert.DoesNotContain("r1" & G, Html) : Assert.Contains("r2" & G, Html)
        B.Get("Admin_NewsList.aspx?act=del&N_ID=" & N)
        Assert.Equal("0", Field("Select Count(*) From [BV_NewsReviews] Where R_ID=" & R2))
    End Sub

    <Fact>
    Public Sub TagValuesComeFromElementsBeforeAttributesAndDecodeEntities()
        Dim E As New Engine
        Assert.Equal("b", E.Attr("<brisavia:datalist item=""a""><Item>b</item></brisavia:datalist>", "item"))
        Assert.Equal("<a href=""{@url@}"">", E.Attr("<brisavia:pager xitem=""no"" Item=""&lt;a href=&quot;{@url@}&quot;&gt;""/>", "item"))
        Assert.Equal("{$F(""a"")$} x", E.Attr("<brisavia:datalist sql=""{$F(""a"")$} x""><item>1</item></brisavia:datalist>", "sql"))
        Assert.Equal("", E.Attr("<brisavia:datalist xsql=""a"">1</brisavia:datalist>", "sql"))
        Assert.Equal("text<b>1</b>", E.Attr("<brisavia:datalist>text<b>1</b></brisavia:datalist>", "item"))
    End Sub

    <Fact>
    Public Sub ValuesBecomeStringExpressionsWithSplicedCode()
        Dim E As New Engine
        Assert.Equal("A & ""-x""", E.Str("{$A$}-x"))
        Assert.Equal("""x"" & A", E.Str("x{$A$}"))
        Assert.Equal("""say """"hi"""""" & chr(13) & chr(10) & B(""k"")", E.Str("say ""hi""" & vbCrLf & "{$B(""k"")$}"))
    End Sub

    <Fact>
    Public Sub GenerationExpandsLabelsPageCodeCodeBlocksAndNestedTags()
        Dim Culture = Threading.Thread.CurrentThread.CurrentCulture
        OnTempSite()
        Try
            Dim Aspx As String = Generated("Gen", "<brisavia:pagecode name=""NewsList(3)""/>" & vbCrLf &
                "<brisavia:import namespace=""System.IO""/>" & vbCrLf &
                "<p><brisavia:mytag name=""h_outer""/></p>" & vbCrLf &
                "<% Dim N As Integer = RecordCount + 1 %>" & vbCrLf &
                "<a href=""{$WebPath$}x.aspx?n={$N$}"">""q""</a>" & vbCrLf &
                "{$N$}" & vbCrLf &
                "<brisavia:category name=""newscategory"" id=""0"" separated="", ""><item>{${@t_name@}$}<brisavia:category name=""newscategory"" id=""{${@t_id@}$}""><item>-{${@t_name@}$}</item></brisavia:category></item></brisavia:category>" & vbCrLf &
                "<brisavia:nosuchtag/>",
                "h_outer", "[<brisavia:mytag name=""h_inner""/>]", "h_inner", "inner")
            Assert.StartsWith("<%@ Page Language=""vb"" AutoEventWireup=""true"" %>", Aspx)
            Assert.Contains("<%@ Import Namespace=""System.IO"" %>", Aspx)
            Assert.Contains("Dim PageSize As Integer = 3", Aspx)
            Assert.Contains("BrisaViaStr.AppendLine(""<p>[inner]</p>"")", Aspx)
            Assert.Matches("\n +Dim N As Integer = RecordCount \+ 1 *\n", Aspx)
            Assert.Contains("BrisaViaStr.AppendLine(""<a href=""""/x.aspx?n="" & N & """""">""""q""""</a>"")", Aspx)
            Assert.Contains("BrisaViaStr.AppendLine(N)", Aspx)
            Assert.Contains("BrisaViaStr.Append(Dr_1(i_1 - 1)(""t_name""))", Aspx)
            Assert.Contains("Dim ID_2 As Integer = Val(Dr_1(i_1 - 1)(""t_id""))", Aspx)
            Assert.Contains("BrisaViaStr.Append(""-"" & Dr_2(i_2 - 1)(""t_name"") & """")", Aspx)
            Assert.Contains("If i_1 <> E_1 Then", Aspx)
            Assert.Contains("BrisaViaStr.Append(""错误标签"")", Aspx)
            Assert.DoesNotContain("brisavia:", Aspx)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Culture
        End Try
    End Sub

    <Fact>
    Public Sub LabelsThatIncludeEachOtherStopGeneration()
        Dim Culture = Threading.Thread.CurrentThread.CurrentCulture
        Dim Output As StringWriter = OnTempSite()
        Try
            Generated("Loop", "a<brisavia:mytag name=""h_loopa""/>b", "h_loopa", "<brisavia:mytag name=""h_loopb""/>", "h_loopb", "x<brisavia:mytag name=""h_loopa""/>")
            HttpContext.Current.Response.Flush()
            Assert.Contains("h/Loop.html 页自定义标签无限循环", Output.ToString())
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Culture
        End Try
    End Sub
End Class
