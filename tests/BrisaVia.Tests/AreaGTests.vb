Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>Back office, scenery: categories, spots, tickets, pictures, ticket orders, reviews, questions.</summary>
Public Class AreaGTests
    Private Shared Function Uid() As String
        ' First 8 hex digits of a new GUID, appended to created names so that name lookups find
        ' only this run's rows.
        Return Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>The value of a server HiddenField (Mono writes its id before its name, which Browser.Post skips).</summary>
    ''' <summary>Adds one entry through a category page (Admin_SceneryCategory …) and returns its id.</summary>
    Private Shared Function AddCategory(ByVal B As Browser, ByVal Page As String, ByVal Name As String) As Integer
        ' CountRows "4" allows rows 0 to 4, but only row 0 is filled. The id is read back by name
        ' without a type filter, which relies on the name being unique across BV_OtherCategory.
        B.Post(Page & "?act=add", "", "CountRows", "4", "Name_0", Name, "OrderID_0", "1")
        Return CInt(Field("Select T_ID From [BV_OtherCategory] Where T_Name='" & Name & "'"))
    End Function

    Private Shared Function NewSpot(ByVal Name As String) As Integer
        ' Adds a spot through the data class, in category path ",1," with no impressions (",").
        Return SceneryData.Add(Name, 1, ",1,", 1, "", "", ",", "介绍", "", "", "", "", "", 0, "", "", 0)
    End Function

    Private Shared Function NewMember(ByVal Name As String) As Integer
        Dim Id As Integer
        ' Inserts a member directly. The id filled in by ExecuteNonQuery is returned for use as an
        ' order's user id.
        DbHelper.ExecuteNonQuery(Id, "Insert into [BV_User] (U_Name,U_Pass,U_Email) values ('" & Name & "','-','" & Name & "@example.com')")
        Return Id
    End Function

    Private Shared Function NewOrder(ByVal Spot As Integer, ByVal Ticket As Integer, ByVal UserId As Integer, ByVal Mark As Integer, Optional ByVal Impression As Integer = 0) As Integer
        Dim Id As Integer
        ' Inserts an order with a unique "S" number, quantity 2, fees 200 and bonus 10. All four
        ' ratings are 4, the text is '风景很美' and the impression list is ",id,". The default
        ' Impression 0 gives ",0,".
        DbHelper.ExecuteNonQuery(Id, "Insert into [BV_SceneryOrder] (O_Number,O_SceneryID,O_TicketsID,O_UserID,O_PlayDate,O_Quantity,O_Contact,O_Mobile,O_FeesCount,O_BonusCount,O_Mark,O_R_Rating_0,O_R_Rating_1,O_R_Rating_2,O_R_Rating_3,O_R_Impression,O_R_Text) values ('S" & Uid() & "'," & Spot & "," & Ticket & "," & UserId & ",'2030-05-01',2,'张三','13900001111',200,10," & Mark & ",4,4,4,4,'," & Impression & ",','风景很美')")
        Return Id
    End Function

    ''' <summary>
    ''' Base64 image bytes posted as the uploaded picture file.
    ''' </summary>
    Private Const Png As String = "iVBORw0KGgoAAAANSUhEUgAAAZAAAAEsCAIAAABi1XKVAAAC90lEQVR42u3UQQ0AAAjEsFOCTiQiCx2QJlWwx1I9ACdEAsCwAAwLMCwAwwIwLMCwAAwLwLAAwwIwLADDAgwLwLAADAswLADDAjAswLAADAvAsADDAjAsAMMCDAvAsAAMCzAsAMMCDEsFwLAADAswLADDAjAswLAADAvAsADDAjAsAMMCDAvAsAAMCzAsAMMCMCzAsAAMC8CwAMMCMCwAwwIMC8CwAAwLMCwAwwIMSwXAsAAMCzAsAMMCMCzAsAAMC8CwAMMCMCwAwwIMC8CwAAwLMCwAwwIwLMCwAAwLwLAAwwIwLADDAgwLwLAADAswLADDAgwLwLAADAswLADDAjAswLAADAvAsADDAjAsAMMCDAvAsAAMCzAsAMMCMCzAsAAMC8CwAMMCMCwAwwIMC8CwAAwLMCwAwwIMC8CwAAwLMCwAwwIwLMCwAAwLwLAAwwIwLADDAgwLwLAADAswLADDAjAswLAADAvAsADDAjAsAMMCDAvAsAAMCzAsAMMCDAvAsAAMCzAsAMMCMCzAsAAMC8CwAMMCMCwAwwIMC8CwAAwLMCwAwwIwLMCwAAwLwLAAwwIwLADDAgwLwLAADAswLADDAgwLwLAADAswLADDAjAswLAADAvAsADDAjAsAMMCDAvAsAAMCzAsAMMCMCzAsAAMC8CwAMMCMCwAwwIMC8CwAAwLMCwAwwIMC8CwAAwLMCwAwwIwLMCwAAwLwLAAwwIwLADDAgwLwLAADAswLADDAjAswLAADAvAsADDAjAsAMMCDAvAsAAMCzAsAMMCDAvAsAAMCzAsAMMCMCzAsAAMC8CwAMMCMCwAwwIMC8CwAAwLMCwAwwIwLMCwAAwLwLAAwwIwLADDAgwLwLAAw5IAMCwAwwIMC8CwAAwLMCwAwwIwLMCwAAwLwLAAwwIwLADDAgwLwLAADAswLADDAjAswLAADAvAsADDAjAsAMMCDAvAsADDUgEwLADDAgwLwLAADAswLADDAjAswLAADAvAsIDPFuEABBBVBNcOAAAAAElFTkSuQmCC"

    ''' <summary>Uploads a picture through the upload frame (Upload.aspx) and returns the path it hands to parent.UpReturn.</summary>
    Private Shared Function UploadPicture(ByVal B As Browser, ByVal RanNum As String) As String
        Dim Path As String = "Upload.aspx?r=" & RanNum & "&t=scenery"
        Dim Form As New MultipartFormDataContent()
        ' The hidden inputs of the upload page are sent back HTML-decoded, so the postback carries
        ' the page's state.
        For Each M As Match In Regex.Matches(B.Get(Path), "<input type=""hidden"" name=""([^""]+)""[^>]*value=""([^""]*)""")
            Form.Add(New StringContent(Net.WebUtility.HtmlDecode(M.Groups(2).Value)), M.Groups(1).Value)
        Next
        Form.Add(New ByteArrayContent(Convert.FromBase64String(Png)), "FileUpload1", "spot.png")
        ' A separate HttpClient sends the multipart post with the Browser's cookies, keeping the
        ' admin session.
        Dim Answer As String = New HttpClient(New HttpClientHandler With {.CookieContainer = B.Cookies}).PostAsync(Browser.BaseUrl & Path, Form).Result.Content.ReadAsStringAsync().Result
        ' No slot is passed here, so the pattern takes the name from the first UpReturn call
        ' whatever its slot.
        Dim Pic As String = Regex.Match(Answer, "parent\.UpReturn\('','([^']+)',").Groups(1).Value
        Assert.True(Pic <> "", Answer)
        Return Pic
    End Function

    <Fact>
    Public Sub G1_CategoryGroupImpressionAndLevelListsAddRenameDelete()
        ' All four pages keep their entries in BV_OtherCategory, and each gets the same add,
        ' order, rename and delete checks with a fresh suffix.
        Dim B As New Browser() : B.SignInAdmin()
        For Each Page As String In {"Admin_SceneryCategory.aspx", "Admin_SceneryFitCrowd.aspx", "Admin_SceneryImpression.aspx", "Admin_SceneryLevel.aspx"}
            Dim U As String = Uid()
            ' The third row repeats the first name and is skipped.
            B.Post(Page & "?act=add", "", "CountRows", "4", "Name_0", "甲" & U, "OrderID_0", "2", "Name_1", "乙" & U, "OrderID_1", "1", "Name_2", "甲" & U)
            ' The repeated name 甲 exists only once after the add.
            Assert.Equal("1", Field("Select Count(*) From [BV_OtherCategory] Where T_Name='甲" & U & "'"))
            Dim A As String = Field("Select T_ID From [BV_OtherCategory] Where T_Name='甲" & U & "'"), C As String = Field("Select T_ID From [BV_OtherCategory] Where T_Name='乙" & U & "'")
            Dim Html As String = B.Get(Page)
            ' 乙 (order 1) comes before 甲 (order 2), so these lists show lower order values first.
            Assert.True(Html.IndexOf("乙" & U) < Html.IndexOf("甲" & U), Page)
            ' Renames A to 丙 with order 0 while C keeps its name, in one bulk edit keyed by the
            ' T_ID list.
            B.Post(Page & "?act=edit", "", "T_ID", A & "," & C, "T_Name_" & A, "丙" & U, "T_OrderID_" & A, "0", "T_Name_" & C, "乙" & U, "T_OrderID_" & C, "1")
            Html = B.Get(Page)
            Assert.Contains("value=""丙" & U & """", Html) : Assert.DoesNotContain("甲" & U, Html)
            Assert.Contains("删除成功", B.Get(Page & "?act=del&T_ID=" & C))
            Assert.DoesNotContain("乙" & U, B.Get(Page))
            ' The delete both reports "删除成功" and removes the row.
            Assert.Equal("0", Field("Select Count(*) From [BV_OtherCategory] Where T_ID=" & C))
        Next
    End Sub

    <Fact>
    Public Sub G2_SpotIsAddedEditedFilteredReorderedAndDeleted()
        ' A spot is added, edited, filtered, reordered and deleted using a category, a level and a
        ' city created by this test.
        Dim B As New Browser() : B.SignInAdmin()
        Dim U As String = Uid()
        Dim Cat As Integer = AddCategory(B, "Admin_SceneryCategory.aspx", "山水" & U), Level As Integer = AddCategory(B, "Admin_SceneryLevel.aspx", "5A" & U)
        ' Cities are added like categories: CountRows "0" is one row, with a name and pinyin.
        B.Post("Admin_City.aspx?act=add", "", "CountRows", "0", "Name_0", "城" & U, "Py_0", "c")
        Dim City As String = Field("Select T_ID From [BV_City] Where T_Name='城" & U & "'")
        Dim Html As String = B.Get("Admin_Scenery.aspx")
        ' Finds the generated name of the category check box whose value is Cat, because only a
        ' ticked box posts that name.
        Dim CatBox As String = Regex.Match(Html, "name=""(S_Category\$\d+)"" value=""" & Cat & """").Groups(1).Value
        ' Without a category the spot is refused.
        Assert.Contains("非法提交", B.Post("Admin_Scenery.aspx", Html, "S_Name", "湖" & U, "S_CityID", City, "S_Level", Level.ToString(), "S_Text", "介绍", "Button1", "保存"))
        For Each Name As String In {"湖" & U, "园" & U}
            ' Both spots are saved with the category ticked, and each save redirects to the spot
            ' list.
            Assert.Contains("Admin_SceneryList.aspx", B.Post("Admin_Scenery.aspx", Html, "S_Name", Name, "S_CityID", City, "S_Level", Level.ToString(), CatBox, Cat.ToString(),
                                                          "S_Text", "[b]介绍[/b]", "S_Traffic", "公交7路" & vbCrLf & "地铁1号线", "S_OrderId", "1", "Button1", "保存"))
        Next
        Dim Lake As String = Field("Select S_ID From [BV_Scenery] Where S_Name='湖" & U & "'"), Park As String = Field("Select S_ID From [BV_Scenery] Where S_Name='园" & U & "'")
        ' The [b] tags in the text become <b>, and CRLF in the traffic field becomes <br />.
        Assert.Equal("<b>介绍</b>|公交7路<br />地铁1号线", Field("Select S_Text+'|'+S_Traffic From [BV_Scenery] Where S_ID=" & Lake))

        Html = B.Get("Admin_Scenery.aspx?ID=" & Lake)
        Assert.Contains("value=""湖" & U & """", Html)
        B.Post("Admin_Scenery.aspx?ID=" & Lake, Html, "S_Name", "Tom's 湖" & U, "S_CityID", City, "S_Level", Level.ToString(), CatBox, Cat.ToString(), "S_Text", "介绍", "S_Tj", "on", "Button1", "保存")
        ' The apostrophe is stored as ’, and the S_Tj box posted as "on" is stored as 1.
        Assert.Equal("Tom’s 湖" & U & "|1", Field("Select S_Name+'|'+Cast(S_Tj as nvarchar) From [BV_Scenery] Where S_ID=" & Lake))

        ' City, category and TJ=1 together leave out 园, which was saved without S_Tj.
        Html = B.Get("Admin_SceneryList.aspx?CID=" & City & "&TID=" & Cat & "&TJ=1")
        Assert.Contains("Tom’s 湖" & U, Html) : Assert.DoesNotContain("园" & U, Html)
        ' The key is URL-escaped because it contains non-ASCII text.
        Assert.Contains("园" & U, B.Get("Admin_SceneryList.aspx?Key=" & Uri.EscapeDataString("园" & U)))
        B.Post("Admin_SceneryList.aspx?act=edit", "", "S_ID", Lake & "," & Park, "S_OrderID_" & Lake, "7", "S_OrderID_" & Park, "8")
        Html = B.Get("Admin_SceneryList.aspx?CID=" & City)
        ' With order 7 for the lake and 8 for the park, the park is listed first, so the spot list
        ' puts higher values first.
        Assert.True(Html.IndexOf("园" & U) < Html.IndexOf("湖" & U))
        B.Get("Admin_SceneryList.aspx?act=del&S_ID=" & Park)
        Assert.DoesNotContain("园" & U, B.Get("Admin_SceneryList.aspx?CID=" & City))
        Assert.Equal("0", Field("Select Count(*) From [BV_Scenery] Where S_ID=" & Park))
    End Sub

    <Fact>
    Public Sub G3_TicketsAreAddedEditedListedAndDeleted()
        ' Tickets of one spot are added, edited, reordered and deleted through the admin pages.
        Dim B As New Browser() : B.SignInAdmin()
        Dim U As String = Uid(), Spot As Integer = NewSpot("票" & U)
        Dim Path As String = "Admin_Tickets.aspx?SID=" & Spot, Html As String = B.Get(Path)
        Assert.Contains("Admin_TicketsList.aspx?id=" & Spot, Html)
        ' A ticket with every price at zero is refused.
        Assert.Contains("非法提交", B.Post(Path, Html, "T_Name", "免费" & U, "T_RackRate", "0", "T_Price", "0", "T_DiscountPrice", "0", "Button1", "保存"))
        B.Post(Path, Html, "T_Name", "成人" & U, "T_RackRate", "120", "T_Price", "100", "T_DiscountPrice", "90", "T_Bonus", "5", "T_OrderId", "1", "Button1", "保存")
        B.Post(Path, Html, "T_Name", "儿童" & U, "T_RackRate", "60", "T_Price", "50", "T_DiscountPrice", "45", "T_Bonus", "2", "T_OrderId", "2", "Button1", "保存")
        Dim Adult As String = Field("Select T_ID From [BV_Tickets] Where T_Name='成人" & U & "'"), Child As String = Field("Select T_ID From [BV_Tickets] Where T_Name='儿童" & U & "'")

        Html = B.Get("Admin_Tickets.aspx?ID=" & Child)
        Assert.Contains("value=""50""", Html)
        Assert.Contains("Admin_TicketsList.aspx?ID=" & Spot, B.Post("Admin_Tickets.aspx?ID=" & Child, Html, "T_Name", "Kid's " & U, "T_RackRate", "70", "T_Price", "60", "T_DiscountPrice", "55", "T_Bonus", "3", "T_OrderId", "2", "Button1", "保存"))
        Assert.Equal("Kid’s " & U & "|60", Field("Select T_Name+'|'+Cast(T_Price as nvarchar) From [BV_Tickets] Where T_ID=" & Child))

        B.Post("Admin_TicketsList.aspx?act=edit", "", "T_ID", Adult & "," & Child, "T_Name_" & Adult, "全价" & U, "T_OrderID_" & Adult, "9", "T_Name_" & Child, "半价" & U, "T_OrderID_" & Child, "1")
        Html = B.Get("Admin_TicketsList.aspx?ID=" & Spot)
        ' The IndexOf > 0 check makes sure 半价 is present at all. Its order 1 places it before 全价's
        ' 9.
        Assert.True(Html.IndexOf("半价" & U) > 0 AndAlso Html.IndexOf("半价" & U) < Html.IndexOf("全价" & U), Html)
        ' The delete answers with the updated list itself.
        Html = B.Get("Admin_TicketsList.aspx?act=del&ID=" & Adult)
        Assert.Contains("半价" & U, Html) : Assert.DoesNotContain("全价" & U, Html)
    End Sub

    <Fact>
    Public Sub G3_SpotPriceRangeFollowsItsTicketsThroughEditAndDelete()
        InProcess.NewRequest()
        Dim Spot As Integer = NewSpot("价" & Uid()), Other As Integer = NewSpot("价" & Uid())
        ' Reads a spot's range as "minPrice-maxPrice/minBonus-maxBonus".
        Dim Range As Func(Of Integer, String) = Function(S) Field("Select Cast(S_MinPrice as nvarchar)+'-'+Cast(S_MaxPrice as nvarchar)+'/'+Cast(S_MinBonus as nvarchar)+'-'+Cast(S_MaxBonus as nvarchar) From [BV_Scenery] Where S_ID=" & S)
        ' Prices 50 and 100 with bonuses 2 and 5 give "50-100/2-5". The ticket added to Other must
        ' not affect Spot.
        Dim Cheap As Integer = TicketsData.Add(Spot, "a", 60, 50, 45, 2, 0), Dear As Integer = TicketsData.Add(Spot, "b", 120, 100, 90, 5, 0)
        TicketsData.Add(Other, "c", 90, 80, 70, 3, 0)
        Assert.Equal("50-100/2-5", Range(Spot))
        ' Raising the cheap ticket to price 150 and bonus 8 shifts the range to "100-150/5-8".
        TicketsData.UpDate(Cheap, "a", 200, 150, 140, 8, 0)
        Assert.Equal("100-150/5-8", Range(Spot))
        InProcess.NewRequest("ID=" & Cheap)
        ' Del returns the spot of the deleted ticket. Only the 100/5 ticket is left, so min and
        ' max are equal.
        Assert.Equal(Spot, TicketsData.Del())
        Assert.Equal("100-100/5-5", Range(Spot))
        ' The other spot keeps the range of its single ticket.
        Assert.Equal("80-80/3-3", Range(Other))
    End Sub

    <Fact>
    Public Sub G4_PicturesAreUploadedTitledOrderedMadeDefaultAndDeleted()
        ' Pictures of a spot are uploaded, saved, edited, made the cover and deleted.
        Dim B As New Browser() : B.SignInAdmin()
        Dim U As String = Uid(), Spot As Integer = NewSpot("图" & U)
        Dim Html As String = B.Get("Admin_SceneryPic.aspx?Id=" & Spot), RanNum As String = Hidden(Html, "P_RanNum")
        Dim Pics() As String = {UploadPicture(B, RanNum), UploadPicture(B, RanNum)}
        Assert.Contains("Admin_SceneryPicList.aspx?SID=" & Spot, B.Post("Admin_SceneryPic.aspx?Id=" & Spot, Html, "P_RanNum", RanNum, "P_Ups", "3",
            "P_Pic_0", Pics(0), "P_Title_0", "湖光" & U, "P_Pic_1", Pics(1), "P_Title_1", "山色" & U, "P_Pic_2", "2000-1/forged.jpg", "P_Title_2", "伪造" & U, "Button1", "保存图片"))
        Html = B.Get("Admin_SceneryPicList.aspx?SId=" & Spot)
        Assert.Contains("湖光" & U, Html) : Assert.Contains("山色" & U, Html) : Assert.DoesNotContain("伪造", Html)
        Dim P1 As String = Field("Select P_ID From [BV_SceneryPic] Where P_Title='湖光" & U & "'"), P2 As String = Field("Select P_ID From [BV_SceneryPic] Where P_Title='山色" & U & "'")

        B.Post("Admin_SceneryPicList.aspx?act=edit&SId=" & Spot, "", "P_ID", P1, "P_Title", "断桥" & U, "P_OrderId", "2")
        Assert.Equal("断桥" & U & "|2", Field("Select P_Title+'|'+Cast(P_OrderId as nvarchar) From [BV_SceneryPic] Where P_ID=" & P1))
        ' Editing P1 leaves P2's order as it was.
        Assert.Equal("1", Field("Select P_OrderId From [BV_SceneryPic] Where P_ID=" & P2))
        ' act=default copies P2's file name into S_PreviewPic, and the list then marks the cover
        ' with "默认图片".
        B.Get("Admin_SceneryPicList.aspx?act=default&SId=" & Spot & "&P_ID=" & P2)
        Assert.Equal(Pics(1), Field("Select S_PreviewPic From [BV_Scenery] Where S_ID=" & Spot))
        Assert.Contains("默认图片", B.Get("Admin_SceneryPicList.aspx?SId=" & Spot))
        B.Get("Admin_SceneryPicList.aspx?act=del&SId=" & Spot & "&P_ID=" & P1)
        Assert.DoesNotContain("断桥" & U, B.Get("Admin_SceneryPicList.aspx?SId=" & Spot))
        ' The deleted picture's file is gone too and answers 404.
        Assert.Equal(Net.HttpStatusCode.NotFound, B.GetResponse("UpFile/" & Pics(0)).StatusCode)
    End Sub

    <Fact>
    Public Sub G5_OrdersAreFilteredSearchedSetAndDeleted()
        Dim B As New Browser() : B.SignInAdmin()
        ' The order list is checked by spot, by order number and by member name, then status
        ' changes and a bulk delete follow.
        Dim U As String = Uid(), Spot As Integer = NewSpot("单" & U), Other As Integer = NewSpot("另" & U), Member As String = "客" & U
        Dim Ticket As Integer = TicketsData.Add(Spot, "票" & U, 120, 100, 90, 5, 0), OtherTicket As Integer = TicketsData.Add(Other, "票" & U, 120, 100, 90, 5, 0)
        Dim UserId As Integer = NewMember(Member)
        ' O1 and O3 belong to the new member, and O2 to user 1. O1 and O2 are on Spot, and O3 is a
        ' reviewed order (mark 4) on Other.
        Dim O1 As Integer = NewOrder(Spot, Ticket, UserId, 0), O2 As Integer = NewOrder(Spot, Ticket, 1, 0), O3 As Integer = NewOrder(Other, OtherTicket, UserId, 4)
        ' The trailing quote keeps Id=1 from matching links such as Id=12.
        Dim Link As Func(Of Integer, String) = Function(O) "Admin_SceneryOrderEdit.aspx?Id=" & O & """"
        Dim Html As String = B.Get("Admin_SceneryOrder.aspx?SId=" & Spot)
        Assert.Contains(Link(O1), Html) : Assert.Contains(Link(O2), Html) : Assert.DoesNotContain(Link(O3), Html)
        ' t=1 searches by order number across all spots.
        Html = B.Get("Admin_SceneryOrder.aspx?t=1&key=" & Field("Select O_Number From [BV_SceneryOrder] Where O_ID=" & O2))
        Assert.Contains(Link(O2), Html) : Assert.DoesNotContain(Link(O1), Html)
        ' t=2 searches by member name, finding O1 and O3 but not O2.
        Html = B.Get("Admin_SceneryOrder.aspx?t=2&key=" & Uri.EscapeDataString(Member))
        Assert.Contains(Link(O1), Html) : Assert.Contains(Link(O3), Html) : Assert.DoesNotContain(Link(O2), Html)
        ' A member name that matches nobody finds no orders.
        Assert.DoesNotContain("Admin_SceneryOrderEdit.aspx", B.Get("Admin_SceneryOrder.aspx?t=2&key=nobody" & U))

        Html = B.Get("Admin_SceneryOrderEdit.aspx?Id=" & O1)
        Assert.Contains(Member, Html)
        ' Status 1 is saved along with the cancel reason.
        B.Post("Admin_SceneryOrderEdit.aspx?Id=" & O1, Html, "O_Mark", "1", "O_CancelReason", "行程有变", "Button1", "保存")
        Assert.Equal("1|行程有变", Field("Select Cast(O_Mark as nvarchar)+'|'+O_CancelReason From [BV_SceneryOrder] Where O_ID=" & O1))
        ' A reviewed order (mark 4) keeps its mark and links to its review.
        Html = B.Get("Admin_SceneryOrderEdit.aspx?Id=" & O3)
        Assert.Contains("Admin_SceneryReviews.aspx?id=" & O3, Html)
        B.Post("Admin_SceneryOrderEdit.aspx?Id=" & O3, Html, "O_Mark", "0", "Button1", "保存")
        Assert.Equal("4", Field("Select O_Mark From [BV_SceneryOrder] Where O_ID=" & O3))

        ' ID takes a comma-separated list, so both orders are deleted in one request.
        Html = B.Get("Admin_SceneryOrder.aspx?SId=" & Spot & "&act=del&ID=" & O1 & "," & O2)
        Assert.DoesNotContain(Link(O1), Html) : Assert.DoesNotContain(Link(O2), Html)
        Assert.Equal("0", Field("Select Count(*) From [BV_SceneryOrder] Where O_ID In (" & O1 & "," & O2 & ")"))
    End Sub

    <Fact>
    Public Sub G5_ReviewIsApprovedWithItsKeptPicturesAndBonus()
        ' A reviewed order is approved. The approval keeps one picture, drops the other and pays
        ' out the bonus.
        Dim B As New Browser() : B.SignInAdmin()
        Dim U As String = Uid(), Spot As Integer = NewSpot("评" & U), UserId As Integer = NewMember("评" & U)
        Dim Impression As Integer = AddCategory(B, "Admin_SceneryImpression.aspx", "秀美" & U)
        Dim Order As Integer = NewOrder(Spot, TicketsData.Add(Spot, "票", 120, 100, 90, 5, 0), UserId, 4, Impression)
        ' A fresh random number is used only for the uploads, because both pictures are then
        ' linked to the order by direct inserts with P_O_Id and P_Preview 1.
        Dim RanNum As String = StringExt.GetRanNum(), Kept As Integer, Dropped As Integer
        Dim Pics() As String = {UploadPicture(B, RanNum), UploadPicture(B, RanNum)}
        DbHelper.ExecuteNonQuery(Kept, "Insert Into [BV_SceneryPic] (P_S_Id,P_UserId,P_O_Id,P_Pic,P_Title,P_OrderId,P_Preview) values (" & Spot & "," & UserId & "," & Order & ",'" & Pics(0) & "','照片',1,1)")
        DbHelper.ExecuteNonQuery(Dropped, "Insert Into [BV_SceneryPic] (P_S_Id,P_UserId,P_O_Id,P_Pic,P_Title,P_OrderId,P_Preview) values (" & Spot & "," & UserId & "," & Order & ",'" & Pics(1) & "','模糊',2,1)")
        Dim Path As String = "Admin_SceneryReviews.aspx?id=" & Order, Html As String = B.Get(Path)
        Assert.Contains("风景很美", Html)
        ' Finds the impression box that the page renders already ticked for the order's
        ' impression.
        Dim Box As String = Regex.Match(Html, "name=""(R_Impression\$\d+)"" checked=""checked"" value=""" & Impression & """").Groups(1).Value
        ' Only Kept gets P_Preview_ and P_Title_ fields, and Dropped gets none. The same list is
        ' reused for both posts, and only R_Text differs.
        Dim Fields As New List(Of String) From {"R_Rating_0", "5", "R_Rating_1", "5", "R_Rating_2", "4", "R_Rating_3", "4", Box, Impression.ToString(), "P_Preview_" & Kept, "1", "P_Title_" & Kept, "断桥", "Submit1", "审核通过"}
        ' Empty review text is refused.
        Assert.Contains("非法提交", B.Post(Path, Html, Fields.Concat({"R_Text", ""}).ToArray()))
        Assert.Contains("审核成功", B.Post(Path, Html, Fields.Concat({"R_Text", "值得一去"}).ToArray()))

        ' Approval sets mark 5. O_R_Count 18 is 5+5+4+4, and O_R_Pics 1 counts the one kept
        ' picture.
        Assert.Equal("5|18|值得一去|1", Field("Select Cast(O_Mark as nvarchar)+'|'+Cast(O_R_Count as nvarchar)+'|'+O_R_Text+'|'+Cast(O_R_Pics as nvarchar) From [BV_SceneryOrder] Where O_ID=" & Order))
        Assert.Equal("1|1", Field("Select Cast(S_Reviewss as nvarchar)+'|'+Cast(S_HaoPing as nvarchar) From [BV_Scenery] Where S_ID=" & Spot))
        ' The kept picture takes the posted title, and its P_Mark becomes 1.
        Assert.Equal("断桥|1", Field("Select P_Title+'|'+Cast(P_Mark as nvarchar) From [BV_SceneryPic] Where P_ID=" & Kept))
        ' The picture posted without fields is deleted.
        Assert.Equal("0", Field("Select Count(*) From [BV_SceneryPic] Where P_ID=" & Dropped))
        ' The order's bonus (10) plus the bonus for one kept picture (1 in the seeded settings).
        Assert.Equal("11", Field("Select U_Bonus From [BV_User] Where U_ID=" & UserId))
        ' Opening the review again after approval answers "参数错误".
        Assert.Contains("参数错误", B.Get(Path))
    End Sub

    <Fact>
    Public Sub G5_QuestionsAreAnsweredAndDeleted()
        ' Spot questions are listed, answered and deleted.
        Dim B As New Browser() : B.SignInAdmin()
        Dim U As String = Uid(), Spot As Integer = NewSpot("问" & U), UserId As Integer = NewMember("问" & U)
        ' Questions.Add is called with 1 as its first argument for spots, where AreaFTests uses 2
        ' for lines.
        Dim Q1 As Integer = Questions.Add(1, Spot, UserId, "几点开门" & U), Q2 As Integer = Questions.Add(1, Spot, UserId, "能带宠物吗" & U)
        Dim Html As String = B.Get("Admin_SceneryQuestions.aspx")
        Assert.Contains("几点开门" & U, Html) : Assert.Contains("能带宠物吗" & U, Html) : Assert.Contains("问" & U, Html)
        ' An empty answer is not saved.
        B.Post("Admin_SceneryQuestions.aspx?act=save&ID=" & Q2, "", "Q_Questions", "能带宠物吗" & U, "Q_Answers", "")
        Assert.Equal("", Field("Select Q_Answers From [BV_Questions] Where Q_ID=" & Q2))
        Html = B.Post("Admin_SceneryQuestions.aspx?act=save&ID=" & Q1, "", "Q_Questions", "景区几点开门" & U, "Q_Answers", "全天开放" & vbCrLf & "8点售票")
        Assert.Contains("全天开放" & vbCrLf & "8点售票</textarea>", Html)
        Assert.Equal("景区几点开门" & U & "|全天开放<br />8点售票", Field("Select Q_Questions+'|'+Q_Answers From [BV_Questions] Where Q_ID=" & Q1))
        ' Deleting by GET returns the list, which no longer holds Q2 but still holds the edited
        ' Q1.
        Html = B.Get("Admin_SceneryQuestions.aspx?act=del&Q_ID=" & Q2)
        Assert.DoesNotContain("能带宠物吗" & U, Html) : Assert.Contains("景区几点开门" & U, Html)
    End Sub
End Class
