Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>Back office, tour lines: categories, topics, impressions, lines, pictures, orders, reviews, questions.</summary>
Public Class AreaFTests
    ''' <summary>
    ''' Takes the first 8 hex digits of a new GUID ("N" format has no hyphens). Tests append it to
    ''' every name they create so that lookups by name, such as T_Name='…', find only this run's
    ''' rows.
    ''' </summary>
    Private Shared Function Uid() As String
        Return Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>Adds categories under Pid through the category page and returns their ids.</summary>
    Private Shared Function AddCategories(ByVal B As Browser, ByVal Pid As Integer, ByVal ParamArray Names() As String) As Integer()
        ' CountRows carries the last row index, not the number of rows. Two names send "1" with
        ' rows Name_0 and Name_1, and AddTopic sends "0" for its single row.
        Dim Fields As New List(Of String) From {"CountRows", (Names.Length - 1).ToString()}
        For i As Integer = 0 To Names.Length - 1
            ' Row i gets OrderID i, so the first name has order 0 and the categories keep the
            ' order of Names.
            Fields.AddRange({"Name_" & i, Names(i), "OrderID_" & i, i.ToString()})
        Next
        ' TID is the parent category, and 0 adds root categories. No page HTML is passed here,
        ' unlike SaveLine, which fetches the form first.
        B.Post("Admin_LineCategory.aspx?act=add&TID=" & Pid, "", Fields.ToArray())
        ' Ids are read back one query per name and returned in the same order as Names. This
        ' relies on each name being unique, which the Uid suffix provides.
        Return Names.Select(Function(N) CInt(Field("Select T_ID From [BV_LineCategory] Where T_Name='" & N & "'"))).ToArray()
    End Function

    Private Shared Function AddTopic(ByVal B As Browser, ByVal Name As String) As Integer
        ' A single topic row: CountRows "0" is the last index.
        B.Post("Admin_LineTopics.aspx?act=add", "", "CountRows", "0", "Name_0", Name, "OrderID_0", "1")
        ' Topics share BV_OtherCategory with other kinds of entry, so T_Type=0 keeps this lookup
        ' to topics.
        Return CInt(Field("Select T_ID From [BV_OtherCategory] Where T_Type=0 And T_Name='" & Name & "'"))
    End Function

    ''' <summary>Fills in the line form as a user does (two days of itinerary) and returns the answer.</summary>
    Private Shared Function SaveLine(ByVal B As Browser, ByVal Path As String, ByVal Name As String, ByVal CategoryId As Integer, ByVal Topic As String, ByVal StartDate As String) As String
        ' The form is fetched first. Its hidden RanNum goes back with the post, and Ticked reads
        ' the generated name and value of the topic check box from that same HTML.
        Dim Html As String = B.Get(Path), T() As String = Ticked(Html, Topic)
        ' Itinerary titles and texts are stored in one field. For example, F2 reads back "第一天
        ' 杭州|第二天 乌镇||游西湖<br />宿杭州|游乌镇": titles joined by "|", then "||", then the texts with line
        ' breaks turned into <br />. Special-price lines split by CRLF come back joined by "|".
        ' StartDate is the one value tests vary, to check which dates the page accepts.
        Return B.Post(Path, Html, "RanNum", Hidden(Html, "RanNum"), "L_Name", Name, "L_CategoryId", CategoryId.ToString(), T(0), T(1),
                      "L_RackRate", "2999", "L_Price", "1999", "L_ChildrenPrice", "999", "L_Bonus", "20", "L_ChildrenBonus", "10",
                      "L_StartDate", StartDate, "L_SpecialPrice", "5-1:2199:1099" & vbCrLf & "10-1:2299:1199", "L_Traffic", "飞机", "L_EarlyBird", "",
                      "L_TravelDays", "2", "L_Title_1", "第一天 杭州", "L_Text_1", "游西湖" & vbLf & "宿杭州", "L_Title_2", "第二天 乌镇", "L_Text_2", "游乌镇",
                      "L_FeeIncludes", "往返机票" & vbCrLf & "住宿", "L_OrderId", "0", "Button1", "保存")
    End Function

    ''' <summary>The posted name and value of the check box labelled Label (Mono checks the value).</summary>
    Private Shared Function Ticked(ByVal Html As String, ByVal Label As String) As String()
        ' Matches a check-box list item: a name ending in "$" and digits, its value, then the
        ' label whose text is exactly Label (escaped so regex characters in it are literal). On no
        ' match, both groups are empty strings.
        Dim M As Match = Regex.Match(Html, "name=""([^""]+\$\d+)""[^>]*value=""([^""]*)"" />\s*<label[^>]*>" & Regex.Escape(Label) & "<")
        Return {M.Groups(1).Value, M.Groups(2).Value}
    End Function

    ''' <summary>The value of a server HiddenField (Mono writes its id before its name, which Browser.Post skips).</summary>
    Private Shared Function NewOrder(ByVal LineId As Integer, ByVal Mark As Integer, Optional ByVal UserId As Integer = 1) As Integer
        ' Inserts an order straight into the database, bypassing the site. The id that
        ' ExecuteNonQuery fills in is used for the follow-up update. The fixed values are 2
        ' adults, 1 child, fees 4997 and bonus 50. Mark is the status the tests choose, for
        ' example 0 for a new order and 4 for a reviewed one.
        Dim Id As Integer
        DbHelper.ExecuteNonQuery(Id, "Insert into [BV_LineOrder] (O_LineID,O_UserId,O_StartDate,o_adult,o_children,o_contact,O_Mobile,O_Email,o_text,o_visitor,O_FeesCount,O_BonusCount,O_Mark) values (" & LineId & "," & UserId & ",'2030-05-01',2,1,'张三','13900001111','','','张三,男,',4997,50," & Mark & ")")
        ' The order number is written after the insert so that it can use a fresh Uid. F4 searches
        ' for one order by this unique number.
        DbHelper.ExecuteNonQuery("UpDate [BV_LineOrder] Set O_Number='LT" & Uid() & "' Where O_ID=" & Id)
        Return Id
    End Function

    Private Shared Function NewLine(ByVal Name As String) As Integer
        Dim Id As Integer
        ' Inserts a line straight into the database, in category 1 (path ",1,") with no topics
        ' (","). L_Text 'a||b' follows the titles||texts layout that SaveLine produces.
        DbHelper.ExecuteNonQuery(Id, "Insert into [BV_Line] (L_Name,L_CategoryId,L_CategoryPath,L_TopicsId,L_Price,L_ChildrenPrice,L_StartDate,L_TravelDays,L_Text,L_RanNum) values ('" & Name & "',1,',1,',',',100,50,'天天发团',1,'a||b','" & StringExt.GetRanNum() & "')")
        Return Id
    End Function

    <Fact>
    Public Sub F1_CategoryTreeTopicsAndImpressions()
        ' Category tree, line topics and impressions are exercised through the admin pages of one
        ' signed-in Browser.
        Dim B As New Browser() : B.SignInAdmin()
        Dim U As String = Uid()
        Dim Roots() As Integer = AddCategories(B, 0, "国内" & U, "出境" & U)
        Dim Child As Integer = AddCategories(B, Roots(0), "华东" & U)(0)
        ' Listing a root category shows its children as editable inputs and the root itself as a
        ' link, but not the other root.
        Dim Html As String = B.Get("Admin_LineCategory.aspx?TID=" & Roots(0))
        Assert.Contains("value=""华东" & U & """", Html)
        Assert.Contains(">国内" & U & "</a>", Html)
        Assert.DoesNotContain("出境" & U, Html)
        ' Bulk edit posts the ids in T_ID, and each edited field carries the id as a suffix. The
        ' stored result is read back as name|order|top.
        B.Post("Admin_LineCategory.aspx?act=edit", "", "T_ID", Child.ToString(), "T_Name_" & Child, "江浙" & U, "T_OrderID_" & Child, "3", "T_Top_" & Child, "1")
        Assert.Equal("江浙" & U & "|3|1", Field("Select T_Name+'|'+Cast(T_OrderId as nvarchar)+'|'+Cast(T_Top as nvarchar) From [BV_LineCategory] Where T_ID=" & Child))

        Dim Topics() As Integer = {AddTopic(B, "海岛" & U), AddTopic(B, "亲子" & U)}
        B.Post("Admin_LineTopics.aspx?act=edit", "", "T_ID", Topics(0).ToString(), "T_Name_" & Topics(0), "海滨" & U, "T_OrderID_" & Topics(0), "2")
        ' Topics are deleted by a plain GET with the id in the query string.
        B.Get("Admin_LineTopics.aspx?act=del&T_ID=" & Topics(1))
        Html = B.Get("Admin_LineTopics.aspx")
        Assert.Contains("value=""海滨" & U & """", Html)
        Assert.DoesNotContain("亲子" & U, Html)

        ' CountRows "1" means rows 0 and 1, so both impressions are added by one post.
        B.Post("Admin_LineImpression.aspx?act=add", "", "CountRows", "1", "Name_0", "好玩" & U, "Name_1", "实惠" & U)
        Html = B.Get("Admin_LineImpression.aspx")
        Assert.Contains("value=""好玩" & U & """", Html)
        Assert.Contains("value=""实惠" & U & """", Html)
    End Sub

    <Fact>
    Public Sub CategoryPathsNestAndDeletingABranchDeletesItsCategoriesAndLines()
        ' Checks that each category stores its full path and that deleting a middle category
        ' removes it, its subtree and the lines filed under it.
        Dim B As New Browser() : B.SignInAdmin()
        Dim U As String = Uid()
        Dim Root As Integer = AddCategories(B, 0, "根" & U)(0)
        Dim Child As Integer = AddCategories(B, Root, "子" & U)(0)
        Dim Grand As Integer = AddCategories(B, Child, "孙" & U)(0)
        ' A category's path is its parent's path plus its own id, for example
        ' ",root,child,grand,".
        Assert.Equal("," & Root & "," & Child & "," & Grand & ",", Field("Select T_Path From [BV_LineCategory] Where T_ID=" & Grand))
        Dim Html As String = B.Get("Admin_LineCategory.aspx?TID=" & Grand)
        ' In the breadcrumb, each category links to the listing of its parent. The root links to
        ' "?TID=" (the top level), and the grandchild links to TID=Child.
        Assert.Contains("<a href=""?TID="">根" & U & "</a>", Html)
        Assert.Contains("<a href=""?TID=" & Child & """>孙" & U & "</a>", Html)
        AddTopic(B, "T" & U)
        SaveLine(B, "Admin_Line.aspx", "L" & U, Grand, "T" & U, "天天发团")
        ' A saved line copies the full path of its category into L_CategoryPath.
        Assert.Equal("," & Root & "," & Child & "," & Grand & ",", Field("Select L_CategoryPath From [BV_Line] Where L_Name='L" & U & "'"))
        ' The delete answers with a script that returns to the parent's listing, here the root.
        Assert.Contains("location='?TID=" & Root & "'", B.Get("Admin_LineCategory.aspx?act=del&T_ID=" & Child))
        ' Of the three categories named with U only the root is left (count 1), and the line filed
        ' under the grandchild is gone too (count 0).
        Assert.Equal("1|0", Field("Select Cast(Count(*) as nvarchar) From [BV_LineCategory] Where T_Name Like '%" & U & "'") & "|" & Field("Select Count(*) From [BV_Line] Where L_Name='L" & U & "'"))
    End Sub

    <Fact>
    Public Sub F2_LineAddEditListFilterReorderDelete()
        ' Covers the line form from add through edit, then the list's filters, ordering and
        ' delete.
        Dim B As New Browser() : B.SignInAdmin()
        Dim U As String = Uid()
        Dim Cats() As Integer = AddCategories(B, 0, "C1" & U, "C2" & U)
        Dim Topics() As Integer = {AddTopic(B, "T1" & U), AddTopic(B, "T2" & U)}, TopicNames() As String = {"T1" & U, "T2" & U}
        Assert.Contains("非法提交", SaveLine(B, "Admin_Line.aspx", "坏日期" & U, Cats(0), TopicNames(0), "五月一号"))
        ' A valid save answers with a redirect script to the line list.
        Assert.Contains("location='Admin_LineList.aspx'", SaveLine(B, "Admin_Line.aspx", "杭州" & U, Cats(0), TopicNames(0), "5-1,5-15"))
        SaveLine(B, "Admin_Line.aspx", "三亚" & U, Cats(1), TopicNames(1), "一,三")
        Dim L1 As Integer = CInt(Field("Select L_ID From [BV_Line] Where L_Name='杭州" & U & "'"))
        Dim L2 As Integer = CInt(Field("Select L_ID From [BV_Line] Where L_Name='三亚" & U & "'"))
        Assert.Equal("0", Field("Select Count(*) From [BV_Line] Where L_Name='坏日期" & U & "'"))
        ' Shows the itinerary layout SaveLine's two days produce: titles, "||", then texts with
        ' <br />.
        Assert.Equal("第一天 杭州|第二天 乌镇||游西湖<br />宿杭州|游乌镇", Field("Select L_Text From [BV_Line] Where L_ID=" & L1))
        Assert.Equal("5-1:2199:1099|10-1:2299:1199", Field("Select L_SpecialPrice From [BV_Line] Where L_ID=" & L1))

        Dim Html As String = B.Get("Admin_Line.aspx?ID=" & L1)
        Assert.Contains("第一天 杭州|第二天 乌镇", Html)
        ' The edit form shows the stored start date back as the input value.
        Assert.Contains("value=""5-1,5-15""", Html)
        ' Posting to the form with ?ID= updates row L1 in place, not a new line.
        SaveLine(B, "Admin_Line.aspx?ID=" & L1, "杭州乌镇" & U, Cats(0), TopicNames(0), "天天发团")
        Assert.Equal("杭州乌镇" & U & "|天天发团", Field("Select L_Name+'|'+L_StartDate From [BV_Line] Where L_ID=" & L1))

        ' Key matches by name, so the shared U finds both lines.
        Html = B.Get("Admin_LineList.aspx?Key=" & U)
        Assert.Contains("杭州乌镇" & U, Html) : Assert.Contains("三亚" & U, Html)
        Html = B.Get("Admin_LineList.aspx?TID1=" & Cats(1))
        Assert.Contains("三亚" & U, Html) : Assert.DoesNotContain("杭州乌镇" & U, Html)
        Html = B.Get("Admin_LineList.aspx?TID2=" & Topics(0))
        Assert.Contains("杭州乌镇" & U, Html) : Assert.DoesNotContain("三亚" & U, Html)

        ' L_ID holds the comma-separated ids being reordered, and each gets its own L_OrderID_<id>
        ' field.
        B.Post("Admin_LineList.aspx?act=edit", "", "L_ID", L1 & "," & L2, "L_OrderID_" & L1, "7", "L_OrderID_" & L2, "9")
        ' Both order values are read in one query by summing only the matching row for each id.
        Assert.Equal("7|9", Field("Select Cast(Sum(Case When L_ID=" & L1 & " Then L_OrderID Else 0 End) as nvarchar)+'|'+Cast(Sum(Case When L_ID=" & L2 & " Then L_OrderID Else 0 End) as nvarchar) From [BV_Line]"))
        Html = B.Get("Admin_LineList.aspx?Key=" & U)
        ' With order 7 for L1 and 9 for L2, 三亚 is listed first, so the line list puts the higher
        ' order value first.
        Assert.True(Html.IndexOf("三亚" & U) < Html.IndexOf("杭州乌镇" & U))
        B.Get("Admin_LineList.aspx?act=del&L_ID=" & L2)
        Assert.DoesNotContain("三亚" & U, B.Get("Admin_LineList.aspx?Key=" & U))
    End Sub

    ''' <summary>
    ''' Base64 image bytes that UploadPicture sends as the uploaded file.
    ''' </summary>
    Private Const Png As String = "iVBORw0KGgoAAAANSUhEUgAAAZAAAAEsCAIAAABi1XKVAAAC90lEQVR42u3UQQ0AAAjEsFOCTiQiCx2QJlWwx1I9ACdEAsCwAAwLMCwAwwIwLMCwAAwLwLAAwwIwLADDAgwLwLAADAswLADDAjAswLAADAvAsADDAjAsAMMCDAvAsAAMCzAsAMMCDEsFwLAADAswLADDAjAswLAADAvAsADDAjAsAMMCDAvAsAAMCzAsAMMCMCzAsAAMC8CwAMMCMCwAwwIMC8CwAAwLMCwAwwIMSwXAsAAMCzAsAMMCMCzAsAAMC8CwAMMCMCwAwwIMC8CwAAwLMCwAwwIwLMCwAAwLwLAAwwIwLADDAgwLwLAADAswLADDAgwLwLAADAswLADDAjAswLAADAvAsADDAjAsAMMCDAvAsAAMCzAsAMMCMCzAsAAMC8CwAMMCMCwAwwIMC8CwAAwLMCwAwwIMC8CwAAwLMCwAwwIwLMCwAAwLwLAAwwIwLADDAgwLwLAADAswLADDAjAswLAADAvAsADDAjAsAMMCDAvAsAAMCzAsAMMCDAvAsAAMCzAsAMMCMCzAsAAMC8CwAMMCMCwAwwIMC8CwAAwLMCwAwwIwLMCwAAwLwLAAwwIwLADDAgwLwLAADAswLADDAgwLwLAADAswLADDAjAswLAADAvAsADDAjAsAMMCDAvAsAAMCzAsAMMCMCzAsAAMC8CwAMMCMCwAwwIMC8CwAAwLMCwAwwIMC8CwAAwLMCwAwwIwLMCwAAwLwLAAwwIwLADDAgwLwLAADAswLADDAjAswLAADAvAsADDAjAsAMMCDAvAsAAMCzAsAMMCDAvAsAAMCzAsAMMCMCzAsAAMC8CwAMMCMCwAwwIMC8CwAAwLMCwAwwIwLMCwAAwLwLAAwwIwLADDAgwLwLAAw5IAMCwAwwIMC8CwAAwLMCwAwwIwLMCwAAwLwLAAwwIwLADDAgwLwLAADAswLADDAjAswLAADAvAsADDAjAsAMMCDAvAsADDUgEwLADDAgwLwLAADAswLADDAjAswLAADAvAsIDPFuEABBBVBNcOAAAAAElFTkSuQmCC"

    ''' <summary>Uploads a picture through Upload.aspx as the iframe of slot Slot does; returns the stored name.</summary>
    Private Shared Function UploadPicture(ByVal B As Browser, ByVal RanNum As String, ByVal Slot As Integer) As String
        ' r ties the upload to the picture form's random number, and ID is the form slot that the
        ' result is returned to.
        Dim Path As String = "Upload.aspx?r=" & RanNum & "&t=line&ID=" & Slot
        Dim Html As String = B.Get(Path)
        Dim Form As New MultipartFormDataContent()
        ' Every hidden input of the upload page is posted back, HTML-decoded, so the ASP.NET
        ' postback carries the page's own state.
        For Each M As Match In Regex.Matches(Html, "<input type=""hidden"" name=""([^""]+)""[^>]*value=""([^""]*)""")
            Form.Add(New StringContent(Net.WebUtility.HtmlDecode(M.Groups(2).Value)), M.Groups(1).Value)
        Next
        Form.Add(New ByteArrayContent(Convert.FromBase64String(Png)), "FileUpload1", "trip.png")
        ' A separate HttpClient posts the multipart body. It shares the Browser's cookie
        ' container, so the admin sign-in goes with it. .Result blocks until the answer arrives.
        Dim Client As New HttpClient(New HttpClientHandler With {.CookieContainer = B.Cookies})
        Dim Answer As String = Client.PostAsync(Browser.BaseUrl & Path, Form).Result.Content.ReadAsStringAsync().Result
        ' The answer is a script calling parent.UpReturn('', name, slot). Group 1 is the stored
        ' file name, and the page text is the assertion message if no name is found.
        Dim Pic As String = Regex.Match(Answer, "parent\.UpReturn\('','([^']+)'," & Slot & "\)").Groups(1).Value
        Assert.True(Pic <> "", Answer)
        Return Pic
    End Function

    <Fact>
    Public Sub F3_LinePicturesUploadTitleCoverDelete()
        ' Pictures of a line are uploaded, saved with titles, edited, made the cover and deleted.
        Dim B As New Browser() : B.SignInAdmin()
        Dim U As String = Uid()
        Dim Line As Integer = NewLine("图" & U)
        Dim Html As String = B.Get("Admin_LinePic.aspx?Id=" & Line)
        Dim RanNum As String = Hidden(Html, "P_RanNum")
        ' Both uploads use the form's P_RanNum, as the page's upload frames do.
        Dim Pics() As String = {UploadPicture(B, RanNum, 0), UploadPicture(B, RanNum, 1)}
        Assert.Contains("Admin_LinePicList.aspx?LID=" & Line, B.Post("Admin_LinePic.aspx?Id=" & Line, Html, "P_RanNum", RanNum, "P_Ups", "5", "P_Pic_0", Pics(0), "P_Title_0", "西湖" & U, "P_Pic_1", Pics(1), "P_Title_1", "乌镇" & U, "P_Pic_2", "2000-1/forged.jpg", "P_Title_2", "伪造", "Button1", "保存图片"))
        Html = B.Get("Admin_LinePicList.aspx?LID=" & Line)
        Assert.Contains("西湖" & U, Html) : Assert.Contains("乌镇" & U, Html) : Assert.DoesNotContain("伪造", Html)
        Dim P1 As Integer = CInt(Field("Select P_ID From [BV_LinePic] Where P_Title='西湖" & U & "'"))
        Dim P2 As Integer = CInt(Field("Select P_ID From [BV_LinePic] Where P_Title='乌镇" & U & "'"))

        B.Post("Admin_LinePicList.aspx?LID=" & Line & "&act=edit", "", "P_ID", P1.ToString(), "P_Title", "断桥" & U, "P_OrderId", "2")
        Assert.Equal("断桥" & U & "|2", Field("Select P_Title+'|'+Cast(P_OrderId as nvarchar) From [BV_LinePic] Where P_ID=" & P1))
        Assert.Equal("1", Field("Select P_OrderId From [BV_LinePic] Where P_ID=" & P2))
        ' act=default makes P2 the cover, and the line's L_PreviewPic becomes P2's stored file
        ' name.
        B.Get("Admin_LinePicList.aspx?LID=" & Line & "&act=default&P_ID=" & P2)
        Assert.Equal(Pics(1), Field("Select L_PreviewPic From [BV_Line] Where L_ID=" & Line))
        B.Get("Admin_LinePicList.aspx?LID=" & Line & "&act=del&P_ID=" & P1)
        Html = B.Get("Admin_LinePicList.aspx?LID=" & Line)
        Assert.DoesNotContain("断桥" & U, Html) : Assert.Contains("乌镇" & U, Html)
        ' Deleting the picture also removes its file, so the URL under UpFile answers 404.
        Assert.Equal(Net.HttpStatusCode.NotFound, B.GetResponse("UpFile/" & Pics(0)).StatusCode)
    End Sub

    <Fact>
    Public Sub F4_OrderListFiltersAndStatusChanges()
        ' The order list's filters are checked first, then status changes, then delete.
        Dim B As New Browser() : B.SignInAdmin()
        Dim U As String = Uid()
        Dim Line As Integer = NewLine("单" & U), Other As Integer = NewLine("另" & U)
        ' Two orders belong to Line and one to Other, so the SId filter must show exactly the
        ' first two.
        Dim O1 As Integer = NewOrder(Line, 0), O2 As Integer = NewOrder(Line, 0), O3 As Integer = NewOrder(Other, 0)
        Dim N1 As String = Field("Select O_Number From [BV_LineOrder] Where O_ID=" & O1)
        Dim Html As String = B.Get("Admin_LineOrder.aspx?SId=" & Line)
        ' The closing quote in each link stops Id=1 from matching the link of Id=12 and similar
        ' ids.
        Assert.Contains("Admin_LineOrderEdit.aspx?Id=" & O1 & """", Html) : Assert.Contains("Admin_LineOrderEdit.aspx?Id=" & O2 & """", Html)
        Assert.DoesNotContain("Admin_LineOrderEdit.aspx?Id=" & O3 & """", Html)
        ' The order number narrows the list of one line's orders.
        Html = B.Get("Admin_LineOrder.aspx?SId=" & Line & "&UId=0&t=1&key=" & N1)
        Assert.Contains("Admin_LineOrderEdit.aspx?Id=" & O1 & """", Html) : Assert.DoesNotContain("Admin_LineOrderEdit.aspx?Id=" & O2 & """", Html)

        Html = B.Get("Admin_LineOrderEdit.aspx?Id=" & O1)
        Assert.Contains("单" & U, Html)
        ' Status 1 is saved together with its cancel reason.
        B.Post("Admin_LineOrderEdit.aspx?Id=" & O1, Html, "O_Mark", "1", "O_CancelReason", "客人改期", "Button1", "保存")
        Assert.Equal("1|客人改期", Field("Select Cast(O_Mark as nvarchar)+'|'+O_CancelReason From [BV_LineOrder] Where O_ID=" & O1))
        Html = B.Get("Admin_LineOrderEdit.aspx?Id=" & O2)
        ' With status 2, the cancel reason is not stored and stays empty.
        B.Post("Admin_LineOrderEdit.aspx?Id=" & O2, Html, "O_Mark", "2", "O_CancelReason", "不该保存", "Button1", "保存")
        Assert.Equal("2|", Field("Select Cast(O_Mark as nvarchar)+'|'+O_CancelReason From [BV_LineOrder] Where O_ID=" & O2))
        ' Orders are deleted by GET, and the row count confirms the delete.
        B.Get("Admin_LineOrder.aspx?act=del&ID=" & O3)
        Assert.Equal("0", Field("Select Count(*) From [BV_LineOrder] Where O_ID=" & O3))
    End Sub

    <Fact>
    Public Sub F4_ReviewedOrderIsAuditedAndPublished()
        ' Checks that approving a reviewed order (mark 4) changes the order, the line's counters
        ' and the order's pictures.
        Dim B As New Browser() : B.SignInAdmin()
        Dim U As String = Uid()
        ' Both impressions come from one post, because CountRows "1" means rows 0 and 1.
        B.Post("Admin_LineImpression.aspx?act=add", "", "CountRows", "1", "Name_0", "风景美" & U, "Name_1", "导游好" & U)
        Dim I1 As String = Field("Select T_ID From [BV_OtherCategory] Where T_Name='风景美" & U & "'")
        Dim I2 As String = Field("Select T_ID From [BV_OtherCategory] Where T_Name='导游好" & U & "'")
        Dim Line As Integer = NewLine("审" & U), O As Integer = NewOrder(Line, 4)
        ' The review is written directly into the order. O_R_Impression lists the impression ids
        ' between commas, for example ",12,13,".
        DbHelper.ExecuteNonQuery("UpDate [BV_LineOrder] Set O_R_Rating_0=5,O_R_Rating_1=4,O_R_Rating_2=4,O_R_Rating_3=3,O_R_Text='很好的行程',O_R_Impression='," & I1 & "," & I2 & ",' Where O_ID=" & O)
        ' A visitor picture tied to the order through P_O_Id.
        DbHelper.ExecuteNonQuery("Insert Into [BV_LinePic] (P_L_Id,P_UserId,P_O_Id,P_Pic,P_Title,P_OrderId) values (" & Line & ",1," & O & ",'2000-1/none" & U & ".jpg','游客照',1)")
        ' A reviewed order keeps its status on the order page, which links to the audit instead.
        Dim Html As String = B.Get("Admin_LineOrderEdit.aspx?Id=" & O)
        Assert.Contains("Admin_LineReviews.aspx?id=" & O, Html) : Assert.DoesNotContain("name=""O_Mark""", Html)
        B.Post("Admin_LineOrderEdit.aspx?Id=" & O, Html, "O_Mark", "0", "Button1", "保存")
        Assert.Equal("4", Field("Select O_Mark From [BV_LineOrder] Where O_ID=" & O))
        Html = B.Get("Admin_LineReviews.aspx?id=" & O)
        Assert.Contains("很好的行程", Html) : Assert.Contains("游客照", Html)
        ' Only the 导游好 box is ticked, so the approved impression list keeps only I2.
        Dim T() As String = Ticked(Html, "导游好" & U)
        ' Approval with empty review text is refused.
        Assert.Contains("非法提交", B.Post("Admin_LineReviews.aspx?id=" & O, Html, T(0), T(1), "R_Rating_0", "5", "R_Rating_1", "4", "R_Rating_2", "4", "R_Rating_3", "4", "R_Text", "", "Submit1", "审核通过并发布"))
        Assert.Contains("审核成功", B.Post("Admin_LineReviews.aspx?id=" & O, Html, T(0), T(1), "R_Rating_0", "5", "R_Rating_1", "4", "R_Rating_2", "4", "R_Rating_3", "4", "R_Text", "很好的行程，推荐", "Submit1", "审核通过并发布"))
        ' Approval sets mark 5. O_R_Count 17 is the sum of the posted ratings, 5+4+4+4. The
        ' impression list is stored as "," plus I2.
        Assert.Equal("5|17|很好的行程，推荐|," & I2, Field("Select Cast(O_Mark as nvarchar)+'|'+Cast(O_R_Count as nvarchar)+'|'+O_R_Text+'|'+O_R_Impression From [BV_LineOrder] Where O_ID=" & O))
        ' L_SalesStatistics 3 matches the order's 2 adults plus 1 child, and the line now counts
        ' one review and one good review.
        Assert.Equal("1|1|3", Field("Select Cast(L_Reviewss as nvarchar)+'|'+Cast(L_HaoPing as nvarchar)+'|'+Cast(L_SalesStatistics as nvarchar) From [BV_Line] Where L_ID=" & Line))
        ' No picture fields were posted with the approval, and afterwards the order's picture row
        ' is gone.
        Assert.Equal("0", Field("Select Count(*) From [BV_LinePic] Where P_O_Id=" & O))
    End Sub

    <Fact>
    Public Sub F4_QuestionsAreAnsweredAndDeleted()
        Dim B As New Browser() : B.SignInAdmin()
        Dim U As String = Uid()
        Dim Line As Integer = NewLine("问" & U)
        ' Questions.Add is called with 2 as its first argument for lines. AreaGTests uses 1 for
        ' spots.
        Dim Q1 As Integer = Questions.Add(2, Line, 1, "几月去最好？" & U)
        Dim Q2 As Integer = Questions.Add(2, Line, 1, "含门票吗？" & U)
        Dim Html As String = B.Get("Admin_LineQuestions.aspx")
        Assert.Contains("几月去最好？" & U, Html) : Assert.Contains("问" & U, Html)
        ' The answer's line feed is stored as <br />.
        B.Post("Admin_LineQuestions.aspx?act=save&ID=" & Q1, "", "Q_Questions", "几月去最好？" & U, "Q_Answers", "四五月" & vbLf & "秋季也好")
        Assert.Equal("四五月<br />秋季也好", Field("Select Q_Answers From [BV_Questions] Where Q_ID=" & Q1))
        Html = B.Get("Admin_LineQuestions.aspx?act=del&Q_ID=" & Q2)
        Assert.DoesNotContain("含门票吗？" & U, Html)
        ' After the delete, the page shows the saved answer with a real line break again.
        Assert.Contains("四五月" & vbLf & "秋季也好", Html)
    End Sub
End Class
