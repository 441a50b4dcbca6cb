Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>Back office: about pages, help, links, adverts.</summary>
Public Class AreaDTests
    Private Shared Function Row(ByVal Sql As String) As String
        ' Joins every column of the first row with "|"; for example, a title and order give "X|7".
        ' A query with no rows fails with an exception.
        Return String.Join("|", DbHelper.ExecuteDataset(Sql).Tables(0).Rows(0).ItemArray)
    End Function

    Private Shared Function NewName(ByVal Head As String) As String
        ' A new Guid's first 8 hex digits keep names distinct between runs, so rows can be found
        ' by exact name.
        Return Head & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>The text area Name of an edit form as the browser leaves it after the page's load script: each of the page's .replace(/pattern/g, 'text') run on it.</summary>
    Private Shared Function EditText(ByVal Html As String, ByVal Name As String) As String
        ' Reads the text area's content, dropping the one ignored line break after the tag, and
        ' decodes its entities.
        Dim Text As String = WebUtility.HtmlDecode(Regex.Match(Html, "<textarea[^>]* name=""" & Name & """[^>]*>\r?\n?([\s\S]*?)</textarea>").Groups(1).Value)
        ' Finds each /pattern/g literal, including escaped slashes, with a single-quoted
        ' replacement, and applies them in page order. Each pattern runs as a .NET regex just as
        ' written, and a "\n" in the replacement becomes a line feed.
        For Each M As Match In Regex.Matches(Html, "\.replace\(/((?:\\/|[^/])+)/g, '([^']*)'\)")
            Text = Regex.Replace(Text, M.Groups(1).Value, M.Groups(2).Value.Replace("\n", vbLf))
        Next
        Return Text
    End Function

    ''' <summary>Uploads a small PNG through the upload iframe page (Upload.aspx?r=RanNum&amp;ID=n) and returns the path it hands to parent.UpReturn.</summary>
    Private Shared Function UploadPicture(ByVal B As Browser, ByVal RanNum As String, ByVal Id As Integer) As String
        Dim Url As String = "Upload.aspx?r=" & RanNum & "&ID=" & Id
        Dim Html As String = B.Get(Url)
        Dim Form As New MultipartFormDataContent()
        ' Copies the page's hidden fields so the post-back is accepted; the pattern expects type
        ' before name in each input.
        For Each M As Match In Regex.Matches(Html, "<input type=""hidden"" name=""([^""]+)""[^>]*value=""([^""]*)""")
            Form.Add(New StringContent(Net.WebUtility.HtmlDecode(M.Groups(2).Value)), M.Groups(1).Value)
        Next
        Dim File As New ByteArrayContent(Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAgAAAAECAIAAAA8r+mnAAAAEklEQVR4nGP4z8CAFWEXJUsCAFpeH+EeQoQoAAAAAElFTkSuQmCC"))
        File.Headers.ContentType = New Headers.MediaTypeHeaderValue("image/png")
        ' The file part is named FileUpload1 and filename logo.png, typed image/png.
        Form.Add(File, "FileUpload1", "logo.png")
        ' The client shares B's cookie container, so the upload runs in the signed-in
        ' administrator's session; the .Result calls block until the answer arrives.
        Using Client As New HttpClient(New HttpClientHandler With {.CookieContainer = B.Cookies})
            Dim Answer As String = Client.PostAsync(Browser.BaseUrl & Url, Form).Result.Content.ReadAsStringAsync().Result
            Dim Result As Match = Regex.Match(Answer, "parent\.UpReturn\('([^']*)','([^']*)',(\d+)\)")
            ' The answer calls parent.UpReturn(error, path, id). The test requires an empty error
            ' and the ID echoed back, and shows the whole answer if either check fails.
            Assert.True(Result.Success AndAlso Result.Groups(1).Value = "" AndAlso Result.Groups(3).Value = Id.ToString(), Answer)
            Return Result.Groups(2).Value
        End Using
    End Function

    <Fact>
    Public Sub AboutPagesAreAddedUnderAParentEditedListedAndDeleted()
        Dim B As New Browser() : B.SignInAdmin()
        Dim T As String = NewName("关于")
        Dim Html As String = B.Get("Admin_About.aspx")
        ' An empty title is refused with 非法提交.
        Assert.Contains("非法提交", B.Post("Admin_About.aspx", Html, "A_Title", "", "A_Text", "正文", "Button1", "保存"))
        B.Post("Admin_About.aspx", Html, "A_Title", T, "A_Text", "我们是谁", "A_OrderId", "1", "Button1", "保存")
        Dim Id As String = Field("Select A_ID From [BV_About] Where A_Title='" & T & "'")
        Html = B.Get("Admin_About.aspx?PID=" & Id)
        ' With PID the form names the parent as a link to the parent's child list.
        Assert.Contains("Admin_AboutList.aspx?id=" & Id & """>" & T, Html)
        ' The child gets an address instead of text.
        B.Post("Admin_About.aspx?PID=" & Id, Html, "A_Title", T & "联系", "A_Url", "http://example.com/contact", "Button1", "保存")
        Dim ChildId As String = Field("Select A_ID From [BV_About] Where A_Pid=" & Id)
        Assert.Contains(T & "联系", B.Get("Admin_AboutList.aspx?id=" & Id))
        ' The top-level list leaves children out.
        Assert.DoesNotContain(T & "联系", B.Get("Admin_AboutList.aspx"))
        ' Batch edit from the list: A_ID names the row, and its fields are suffixed by that ID.
        B.Post("Admin_AboutList.aspx?act=edit", "", "A_ID", ChildId, "A_Title_" & ChildId, T & "联系方式", "A_OrderID_" & ChildId, "7")
        Assert.Equal(T & "联系方式|7", Row("Select A_Title,A_OrderId From [BV_About] Where A_ID=" & ChildId))
        Html = B.Get("Admin_About.aspx?ID=" & Id)
        Assert.Contains(T, Html)
        B.Post("Admin_About.aspx?ID=" & Id, Html, "A_Title", T, "A_OrderId", "1", "A_Text", "[b]新的[/b]介绍", "Button1", "保存")
        ' UBB tags are turned into HTML when the page is saved.
        Assert.Equal("<b>新的</b>介绍", Field("Select A_Text From [BV_About] Where A_ID=" & Id))
        B.Get("Admin_AboutList.aspx?act=del&ID=" & Id)
        ' Deleting the parent removes its child as well.
        Assert.Equal("0", Field("Select Count(*) From [BV_About] Where A_ID In (" & Id & "," & ChildId & ")"))
    End Sub

    <Fact>
    Public Sub DeletingAnAboutPageTakesItsWholeSubtreeAndNothingElse()
        Dim B As New Browser() : B.SignInAdmin()
        Dim T As String = NewName("树")
        Dim Ids(3) As Integer
        For i As Integer = 0 To 3
            ' Root, its child, the child's child, and an unrelated top page.
            DbHelper.ExecuteNonQuery(Ids(i), "Insert into [BV_About] (A_Pid,A_Title,A_RanNum) values (" & If(i = 1 OrElse i = 2, Ids(i - 1), 0) & ",'" & T & i & "','" & StringExt.GetRanNum() & "')")
        Next
        ' The grandchild is listed under its own parent, row 1.
        Assert.Contains(T & "2", B.Get("Admin_AboutList.aspx?id=" & Ids(1)))
        B.Get("Admin_AboutList.aspx?act=del&ID=" & Ids(0))
        Assert.Equal("0", Field("Select Count(*) From [BV_About] Where A_ID In (" & Ids(0) & "," & Ids(1) & "," & Ids(2) & ")"))
        ' The unrelated top page survives the subtree delete.
        Assert.Equal("1", Field("Select Count(*) From [BV_About] Where A_ID=" & Ids(3)))
    End Sub

    <Fact>
    Public Sub HelpCategoriesAndArticlesAreAddedSearchedEditedAndDeleted()
        Dim B As New Browser() : B.SignInAdmin()
        Dim C As String = NewName("分类")
        ' Rows run from 0 to CountRows, so Name_2 is still added and the absent row 1 is skipped.
        B.Post("Admin_HelpCategory.aspx?act=add", "", "CountRows", "2", "Name_0", C & "A", "OrderID_0", "1", "Name_2", C & "B", "OrderID_2", "2")
        ' T_Type 1 marks help categories in the shared category table.
        Dim Cat As String = Field("Select T_ID From [BV_OtherCategory] Where T_Type=1 And T_Name='" & C & "A'")
        Dim CatB As String = Field("Select T_ID From [BV_OtherCategory] Where T_Type=1 And T_Name='" & C & "B'")
        Assert.Contains(C & "B", B.Get("Admin_HelpCategory.aspx"))
        B.Post("Admin_HelpCategory.aspx?act=edit", "", "T_ID", CatB, "T_Name_" & CatB, C & "C", "T_OrderID_" & CatB, "3")
        Assert.Equal(C & "C", Field("Select T_Name From [BV_OtherCategory] Where T_ID=" & CatB))
        Dim T As String = NewName("帮助")
        Dim Html As String = B.Get("Admin_Help.aspx")
        ' An H_Url that is not an address is refused with 非法提交.
        Assert.Contains("非法提交", B.Post("Admin_Help.aspx", Html, "H_Title", T, "H_CategoryId", Cat, "H_Url", "not a url", "Button1", "保存"))
        B.Post("Admin_Help.aspx", Html, "H_Title", T & "付款", "H_CategoryId", Cat, "H_Text", "It's  easy[hr/]end", "Button1", "保存")
        B.Post("Admin_Help.aspx", Html, "H_Title", T & "退款", "H_CategoryId", CatB, "H_Url", "http://example.com/refund", "Button1", "保存")
        Dim Id As String = Field("Select H_ID From [BV_Help] Where H_Title='" & T & "付款'")
        ' The double space becomes two &nbsp;, [hr/] becomes <hr />, and the apostrophe is kept as
        ' typed.
        Assert.Equal("It's&nbsp;&nbsp;easy<hr />end", Field("Select H_Text From [BV_Help] Where H_ID=" & Id))
        Dim List As String = B.Get("Admin_HelpList.aspx?TID=" & Cat)
        Assert.Contains(T & "付款", List)
        Assert.DoesNotContain(T & "退款", List)
        ' Key matches part of a title across all categories.
        Assert.Contains(T & "退款", B.Get("Admin_HelpList.aspx?Key=" & Uri.EscapeDataString(T & "退")))
        B.Post("Admin_HelpList.aspx?act=edit", "", "H_ID", Id, "H_Title_" & Id, T & "支付", "H_OrderID_" & Id, "4")
        Assert.Equal(T & "支付|4", Row("Select H_Title,H_OrderId From [BV_Help] Where H_ID=" & Id))
        Html = B.Get("Admin_Help.aspx?ID=" & Id)
        ' EditText gives back the text a browser would post, so an unchanged save must round-trip.
        ' The same post moves the article to CatB.
        B.Post("Admin_Help.aspx?ID=" & Id, Html, "H_Title", T & "支付", "H_Text", EditText(Html, "H_Text"), "H_OrderId", "4", "H_CategoryId", CatB, "Button1", "保存")
        ' Saved again unchanged from the edit form, the text stays as it was.
        Assert.Equal("It's&nbsp;&nbsp;easy<hr />end", Field("Select H_Text From [BV_Help] Where H_ID=" & Id))
        Assert.Equal(CatB, Field("Select H_CategoryId From [BV_Help] Where H_ID=" & Id))
        ' An administrator who may only add articles is refused an edit posted back from the form.
        Dim Adder As String = "d" & Tag()
        ' Code 33 alone lets this account add articles but not edit them.
        B.Post("Admin_Admin.aspx", B.Get("Admin_Admin.aspx"), "UserName", Adder, "UserPass", "pw", "oPass", "pw", "Permissions", "33", "Button1", "提交")
        Dim AddOnly As New Browser() : AddOnly.SignInAdmin(Adder, "pw")
        ' The form comes from the add page, but the post targets ?ID=, so it counts as an edit and
        ' is refused.
        Assert.Contains("权限不足", AddOnly.Post("Admin_Help.aspx?ID=" & Id, AddOnly.Get("Admin_Help.aspx"), "H_Title", T & "改", "H_CategoryId", Cat, "H_Text", "x", "Button1", "保存"))
        Assert.Equal(T & "支付", Field("Select H_Title From [BV_Help] Where H_ID=" & Id))
        B.Get("Admin_AdminList.aspx?act=del&ID=" & Field("Select A_ID From [BV_Admin] Where A_UserName='" & Adder & "'"))
        B.Get("Admin_HelpList.aspx?act=del&H_ID=" & Id)
        Assert.Equal("0", Field("Select Count(*) From [BV_Help] Where H_ID=" & Id))
        ' Deleting a category deletes the articles filed under it.
        B.Get("Admin_HelpCategory.aspx?act=del&T_ID=" & CatB)
        Assert.Equal("0", Field("Select Count(*) From [BV_Help] Where H_Title='" & T & "退款'"))
        ' The other category is untouched until its own delete below.
        Assert.Equal("1", Field("Select Count(*) From [BV_OtherCategory] Where T_ID=" & Cat))
        B.Get("Admin_HelpCategory.aspx?act=del&T_ID=" & Cat)
    End Sub

    <Fact>
    Public Sub AnImagesAltTextKeepsItsQuotesInsideTheAttribute()
        ' Quotes in the alt text are encoded as &quot;, so the attribute stays closed.
        Assert.Equal("<img src=""/a.jpg"" alt=""say &quot;hi&quot;"" />", Ubb.ubb2html("[img=say ""hi""]/a.jpg[/img]"))
    End Sub

    <Fact>
    Public Sub TextAndLogoLinksAreAddedSearchedEditedAndDeleted()
        Dim B As New Browser() : B.SignInAdmin()
        Dim N As String = NewName("友链")
        Dim Html As String = B.Get("Admin_Link.aspx?T=0")
        ' An address without a scheme is refused.
        Assert.Contains("非法提交", B.Post("Admin_Link.aspx?T=0", Html, "L_Name", N, "L_Type", "0", "L_Url", "example.com", "Button1", "保存"))
        B.Post("Admin_Link.aspx?T=0", Html, "L_Name", N & "文字", "L_Type", "0", "L_Url", "http://example.com/a?x=1&y=2", "Button1", "保存")
        ' The site's cache file of text links stays well-formed XML with the "&" of the address.
        Assert.Contains("http://example.com/a?x=1&y=2", XDocument.Parse(B.Get("Sys/Resource/Cache/textlink.xml")).Root.ToString(SaveOptions.DisableFormatting).Replace("&amp;", "&"))
        Html = B.Get("Admin_Link.aspx?T=1")
        ' The form's RanNum is passed to the upload page so the upload belongs to this form.
        Dim RanNum As String = Regex.Match(Html, "name=""RanNum""[^>]*value=""(\d+)""").Groups(1).Value
        ' ID 0 is used because the link is not saved yet.
        Dim Logo As String = UploadPicture(B, RanNum, 0)
        B.Post("Admin_Link.aspx?T=1", Html, "L_Name", N & "图片", "L_Type", "1", "L_Url", "http://example.com/b", "L_Logo", Logo, "Button1", "保存")
        Dim TextId As String = Field("Select L_ID From [BV_Link] Where L_Name='" & N & "文字'")
        ' The lookup checks type and logo path too, so an empty PicId means the picture link was
        ' stored wrongly.
        Dim PicId As String = Field("Select L_ID From [BV_Link] Where L_Name='" & N & "图片' And L_Type=1 And L_Logo='" & Logo & "'")
        Assert.NotEqual("", PicId)
        Dim Pics As String = B.Get("Admin_PicLinkList.aspx?Key=" & Uri.EscapeDataString(N))
        Assert.Contains("/UpFile/" & Logo, Pics)
        Assert.DoesNotContain(N & "文字", Pics)
        ' The uploaded file is served under UpFile/.
        Assert.Equal(HttpStatusCode.OK, B.GetResponse("UpFile/" & Logo).StatusCode)
        Assert.Contains(N & "文字", B.Get("Admin_TextLinkList.aspx?Key=" & Uri.EscapeDataString(N)))
        B.Post("Admin_TextLinkList.aspx?act=edit", "", "L_ID", TextId, "L_Name_" & TextId, N & "改名", "L_Url_" & TextId, "http://example.com/c", "L_OrderID_" & TextId, "9")
        Assert.Equal(N & "改名|http://example.com/c|9", Row("Select L_Name,L_Url,L_OrderId From [BV_Link] Where L_ID=" & TextId))
        ' Editing a text link rewrites the cache file too.
        Assert.Contains(N & "改名", B.Get("Sys/Resource/Cache/textlink.xml"))
        B.Get("Admin_TextLinkList.aspx?act=del&L_ID=" & TextId)
        B.Get("Admin_PicLinkList.aspx?act=del&L_ID=" & PicId)
        Assert.Equal("0", Field("Select Count(*) From [BV_Link] Where L_ID In (" & TextId & "," & PicId & ")"))
        ' Deleting the picture link also deletes its uploaded file.
        Assert.Equal(HttpStatusCode.NotFound, B.GetResponse("UpFile/" & Logo).StatusCode)
    End Sub

    <Fact>
    Public Sub TextPictureAndCodeAdvertsAreAddedEditedListedAndDeleted()
        Dim B As New Browser() : B.SignInAdmin()
        Dim N As String = NewName("广告")
        ' Empty advert text is refused.
        Assert.Contains("非法提交", B.Post("Admin_Ad_Text.aspx?act=add", "", "A_Text", "", "A_Url", "http://example.com/"))
        B.Post("Admin_Ad_Text.aspx?act=add", "", "A_Text", N & "文字", "A_Url", "http://example.com/t", "A_Description", "首页")
        Dim TextId As String = Field("Select A_ID From [BV_AD] Where A_Type=0 And A_Text='" & N & "文字'")
        B.Post("Admin_Ad_Text.aspx?act=edit", "", "A_ID", TextId, "A_Text_" & TextId, N & "新字", "A_Url_" & TextId, "http://example.com/t2", "A_Description_" & TextId, "顶部")
        ' Text adverts list 20 to a page, and (OrderId + 19) \ 20 rounds up; for example, OrderId
        ' 41 gives 60 \ 20 = 3.
        Assert.Contains(N & "新字", B.Get("Admin_Ad_Text.aspx?page=" & ((Val(Field("Select A_OrderId From [BV_AD] Where A_ID=" & TextId)) + 19) \ 20)))

        Dim Html As String = B.Get("Admin_Ad_Pic.aspx")
        Dim RanNum As String = Regex.Match(Html, "name=""A_RanNum"" value=""(\d+)""").Groups(1).Value
        ' A picture path that no upload of this form produced is refused.
        Assert.Contains("非法提交", B.Post("Admin_Ad_Pic.aspx?act=add", Html, "A_Text", "2000-1/none.jpg"))
        Dim Pic As String = UploadPicture(B, RanNum, 0)
        B.Post("Admin_Ad_Pic.aspx?act=add", Html, "A_Text", Pic, "A_Url", "http://example.com/p", "A_Description", N)
        Dim PicId As Integer = Val(Field("Select A_ID From [BV_AD] Where A_Type=1 And A_Text='" & Pic & "'"))
        ' A new picture uploaded for the advert replaces the old one, whose file is removed.
        Dim NewPic As String = UploadPicture(B, RanNum, PicId)
        ' Batch edit from the list, with the new path as the advert's text.
        B.Post("Admin_Ad_Pic.aspx?act=edit", "", "A_ID", PicId.ToString(), "A_Text_" & PicId, NewPic, "A_Url_" & PicId, "http://example.com/p2", "A_Description_" & PicId, N)
        Assert.Equal(NewPic & "|http://example.com/p2", Row("Select A_Text,A_Url From [BV_AD] Where A_ID=" & PicId))
        Assert.Equal(HttpStatusCode.NotFound, B.GetResponse("UpFile/" & Pic).StatusCode)
        Assert.Equal(HttpStatusCode.OK, B.GetResponse("UpFile/" & NewPic).StatusCode)

        B.Post("Admin_Ad_Code1.aspx?act=add", "", "A_Text", "<script>var a='" & N & "';</script>", "A_Description", "侧栏")
        Dim CodeId As String = Field("Select A_ID From [BV_AD] Where A_Type=2 And A_Text Like '%" & N & "%'")
        ' Code adverts keep their script exactly as posted.
        Assert.Equal("<script>var a='" & N & "';</script>", Field("Select A_Text From [BV_AD] Where A_ID=" & CodeId))

        ' Deletes one advert of each type.
        For Each Page As String In {"Admin_Ad_Text.aspx?act=del&ID=" & TextId, "Admin_Ad_Pic.aspx?act=del&ID=" & PicId, "Admin_Ad_Code1.aspx?act=del&ID=" & CodeId}
            B.Get(Page)
        Next
        ' Deleting the picture advert removes its file as well.
        Assert.Equal(HttpStatusCode.NotFound, B.GetResponse("UpFile/" & NewPic).StatusCode)
    End Sub

    <Fact>
    Public Sub AdvertsAreNumberedInOrderAndOnlyTheLastCanBeDeleted()
        Dim B As New Browser() : B.SignInAdmin()
        Dim N As String = NewName("序号")
        B.Post("Admin_Ad_Code1.aspx?act=add", "", "A_Text", N & "甲")
        B.Post("Admin_Ad_Code1.aspx?act=add", "", "A_Text", N & "乙")
        Dim First As String = Field("Select A_ID From [BV_AD] Where A_Text='" & N & "甲'")
        Dim Second As String = Field("Select A_ID From [BV_AD] Where A_Text='" & N & "乙'")
        ' Each new advert takes the next order number after the one before.
        Assert.Equal(Val(Field("Select A_OrderId From [BV_AD] Where A_ID=" & First)) + 1, Val(Field("Select A_OrderId From [BV_AD] Where A_ID=" & Second)))
        ' Deleting an advert that is not the last numbered is refused, and it stays.
        Assert.Contains("只能从最后开始删除", B.Get("Admin_Ad_Code1.aspx?act=del&ID=" & First))
        Assert.Equal("1", Field("Select Count(*) From [BV_AD] Where A_ID=" & First))
        Assert.DoesNotContain("只能从最后开始删除", B.Get("Admin_Ad_Code1.aspx?act=del&ID=" & Second))
        ' Once the second is gone, the first is last and can be deleted.
        B.Get("Admin_Ad_Code1.aspx?act=del&ID=" & First)
        Assert.Equal("0", Field("Select Count(*) From [BV_AD] Where A_ID In (" & First & "," & Second & ")"))
    End Sub
End Class
