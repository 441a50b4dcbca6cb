Imports System.Text.RegularExpressions

''' <summary>
''' Front end, scenic spots: search and the spot pages, favourites, ticket booking and orders,
''' reviews and questions.
''' </summary>
Public Class AreaLTests
    ''' <summary>
    ''' Password shared by every member these tests create; NewMember stores only its MD5 hash in
    ''' U_Pass.
    ''' </summary>
    Private Const Pass As String = "secret1"

    ''' <summary>Two spots in a new city, three tickets, a member and that member's two orders.</summary>
    Private Class Spots
        ''' <summary>
        ''' Tag is eight random hex characters added to every name made here, so searches and name
        ''' lookups find only this run's rows.
        ''' </summary>
        Public Tag, MemberName As String
        ''' <summary>
        ''' City through Imp2 are ids of back-office category rows; A and B are the two spots; A1
        ''' and A2 are A's tickets and B1 is B's; Order1 and Order2 are order ids.
        ''' </summary>
        Public City, Category, Level, Crowd, Imp1, Imp2, A, B, A1, A2, B1, Order1, Order2 As Integer
    End Class

    ' Made once per run: the whole suite may make only a few ticket orders (the order cap).
    Private Shared ReadOnly Data As New Lazy(Of Spots)(AddressOf MakeSpots)

    Private Shared Function NewMember(ByVal Tag As String) As String
        ' The name is "l", the tag, then four more hex characters, so several members made in one
        ' run stay distinct. The mobile is 139 followed by a random eight-digit tail.
        Dim Name As String = "l" & Tag & Guid.NewGuid().ToString("N").Substring(0, 4)
        DbHelper.ExecuteNonQuery("Insert into [BV_User] (U_Name,U_Pass,U_Email,U_Mobile,U_Mark) values ('" & Name & "','" & StringExt.MD5(Pass, 32) & "','" & Name & "@example.com','139" & New Random().Next(10000000, 99999999) & "',1)")
        Return Name
    End Function

    ''' <summary>Adds a row through a back-office category page and returns its id.</summary>
    Private Shared Function AddCategory(ByVal Admin As Browser, ByVal Page As String, ByVal Table As String, ByVal Name As String) As Integer
        ' Posts the add form with a single row, numbered 0. The new id is then read back by name,
        ' which every caller makes unique with the tag.
        Admin.Post(Page & "?act=add", "", "CountRows", "0", "Name_0", Name, "OrderID_0", "0")
        Return Val(Field("Select T_ID From [BV_" & Table & "] Where T_Name='" & Name & "'"))
    End Function

    Private Shared Function AddTicket(ByVal Admin As Browser, ByVal SID As Integer, ByVal Name As String, ByVal RackRate As Integer, ByVal Price As Integer, ByVal Discount As Integer, ByVal Bonus As Integer) As Integer
        ' The ticket form is fetched first and handed to Post along with the fields. The new
        ' ticket is then found by its tagged name.
        Dim Html As String = Admin.Get("Admin_Tickets.aspx?SID=" & SID)
        Admin.Post("Admin_Tickets.aspx?SID=" & SID, Html, "T_Name", Name, "T_RackRate", RackRate.ToString(), "T_Price", Price.ToString(), "T_DiscountPrice", Discount.ToString(), "T_Bonus", Bonus.ToString(), "T_OrderId", "0", "Button1", "保存")
        Return Val(Field("Select T_ID From [BV_Tickets] Where T_Name='" & Name & "'"))
    End Function

    ''' <summary>
    ''' Runs once per run through Data. Every test reads the same spots, tickets and orders, and
    ''' some tests change the orders' state.
    ''' </summary>
    Private Shared Function MakeSpots() As Spots
        Dim S As New Spots With {.Tag = Guid.NewGuid().ToString("N").Substring(0, 8)}
        Dim Admin As New Browser() : Admin.SignInAdmin()
        ' Some categories share the BV_OtherCategory table: category, level, crowd and both
        ' impressions. They are told apart only by their tagged names.
        S.City = AddCategory(Admin, "Admin_City.aspx", "City", "景城" & S.Tag)
        S.Category = AddCategory(Admin, "Admin_SceneryCategory.aspx", "OtherCategory", "山水" & S.Tag)
        S.Level = AddCategory(Admin, "Admin_SceneryLevel.aspx", "OtherCategory", "五A" & S.Tag)
        S.Crowd = AddCategory(Admin, "Admin_SceneryFitCrowd.aspx", "OtherCategory", "亲子" & S.Tag)
        S.Imp1 = AddCategory(Admin, "Admin_SceneryImpression.aspx", "OtherCategory", "壮观" & S.Tag)
        S.Imp2 = AddCategory(Admin, "Admin_SceneryImpression.aspx", "OtherCategory", "清静" & S.Tag)
        Dim Columns As String = "Insert into [BV_Scenery] (S_Name,S_Level,S_Category,S_CityID,S_Add,S_Text,S_TakeWay,S_BuyNotes) values ('"
        ' The integer first argument receives the new spot's id. S_Category is stored as a
        ' comma-wrapped list such as ",5,", while level and city go in as plain numbers.
        DbHelper.ExecuteNonQuery(S.A, Columns & "瀑布" & S.Tag & "'," & S.Level & ",'," & S.Category & ",'," & S.City & ",'山路1号','瀑布介绍','凭短信取票','儿童免票')")
        DbHelper.ExecuteNonQuery(S.B, Columns & "古镇" & S.Tag & "'," & S.Level & ",'," & S.Category & ",'," & S.City & ",'水街2号','古镇介绍','凭身份证取票','无')")
        ' Only spot A gets the crowd, so the f=Crowd filter later keeps A and drops B.
        DbHelper.ExecuteNonQuery("UpDate [BV_Scenery] Set S_Fitcrowd='," & S.Crowd & ",' Where S_ID=" & S.A)
        ' The arguments are rack rate, price, discount price and bonus. A's tickets sell at 80 and
        ' 60 and B's at 30; the discount prices are 70, 50 and 25.
        S.A1 = AddTicket(Admin, S.A, "成人票" & S.Tag, 100, 80, 70, 5)
        S.A2 = AddTicket(Admin, S.A, "学生票" & S.Tag, 70, 60, 50, 2)
        S.B1 = AddTicket(Admin, S.B, "门票" & S.Tag, 40, 30, 25, 1)
        ' Two pictures of A. The row with P_Mark 1 shows on the picture page; the row with P_Mark
        ' 0 must not.
        DbHelper.ExecuteNonQuery("Insert into [BV_SceneryPic] (P_S_Id,P_UserId,P_Pic,P_Title,P_Mark,P_OrderId) values (" & S.A & ",1,'2025-1/a.jpg','全景" & S.Tag & "',1,1)")
        DbHelper.ExecuteNonQuery("Insert into [BV_SceneryPic] (P_S_Id,P_UserId,P_Pic,P_Title,P_Mark,P_OrderId) values (" & S.A & ",1,'2025-1/b.jpg','待审" & S.Tag & "',0,2)")
        ' The booking page's own call once its code is passed (the captcha stays in force).
        S.MemberName = NewMember(S.Tag)
        ' Starts a fresh in-process request before site code is called directly, outside any HTTP
        ' round trip.
        InProcess.NewRequest()
        Dim Uid As Integer = Member.GetNameByID(S.MemberName)
        Dim Mobile As String = Field("Select U_Mobile From [BV_User] Where U_ID=" & Uid)
        ' Order1 is two tickets of A1 three days ahead: fees are 2 × 80 = 160 and bonus is 2 × 5 =
        ' 10. Order2 is ten tickets of B1 five days ahead, charged at the discount price: 10 × 25
        ' = 250.
        S.Order1 = SceneryOrder.Add(S.A1, Uid, Today.AddDays(3), 2, "张明", Mobile, S.MemberName & "@example.com")
        S.Order2 = SceneryOrder.Add(S.B1, Uid, Today.AddDays(5), 10, "张明", Mobile, "")
        ' SceneryOrder.Add returns 0 for a refused booking, so two positive ids show the orders
        ' were made.
        Assert.True(S.Order1 > 0 AndAlso S.Order2 > 0)
        Return S
    End Function

    <Fact>
    Public Sub SearchFindsSpotsAndTheSpotPageLeadsToTicketsPicturesAndReviews()
        Browser.EnsureGenerated()
        Dim S As Spots = Data.Value, B As New Browser()
        ' A search by the tag finds both spots. The trailing quote in each check stops id 12 from
        ' matching inside 123.
        Dim Html As String = B.Get("Scenery/List.aspx?Key=" & S.Tag)
        Assert.Contains("Show.aspx?id=" & S.A & """", Html) : Assert.Contains("Show.aspx?id=" & S.B & """", Html)
        ' The filter keeps the same city, category and level, with P2=50. B, whose ticket sells at
        ' 30, is listed; A, whose tickets sell at 80 and 60, is not. The city dropdown keeps the
        ' chosen city selected.
        Html = B.Get("Scenery/List.aspx?CID=" & S.City & "&TID=" & S.Category & "&l=" & S.Level & "&P2=50&o=2")
        Assert.DoesNotContain("Show.aspx?id=" & S.A & """", Html) : Assert.Contains("Show.aspx?id=" & S.B & """", Html)
        Assert.Contains("value=""" & S.City & """ selected>", Html)
        Html = B.Get("Scenery/List.aspx?Key=" & S.Tag & "&f=" & S.Crowd)
        Assert.Contains("Show.aspx?id=" & S.A & """", Html) : Assert.DoesNotContain("Show.aspx?id=" & S.B & """", Html)
        ' A's page links both of A's tickets to booking, but not B's ticket.
        Html = B.Get("Scenery/Show.aspx?id=" & S.A)
        Assert.Contains("景城" & S.Tag, Html)
        Assert.Contains("Booking.aspx?Id=" & S.A1 & """", Html) : Assert.Contains("Booking.aspx?Id=" & S.A2 & """", Html)
        Assert.DoesNotContain("Booking.aspx?Id=" & S.B1 & """", Html)
        Html = B.Get("Scenery/Pic.aspx?ID=" & S.A)
        Assert.Contains("全景" & S.Tag, Html) : Assert.DoesNotContain("待审" & S.Tag, Html)
        Assert.Contains("暂无点评", B.Get("Scenery/Reviews.aspx?ID=" & S.A))
        ' An id 100000 past B names no spot, so the page gives the error text.
        Assert.Contains("参数错误", B.Get("Scenery/Show.aspx?id=" & (S.B + 100000)))
    End Sub

    <Fact>
    Public Sub FavouritesAreAddedOnceListedAndRemovedOnlyByTheirOwner()
        Browser.EnsureGenerated()
        Dim S As Spots = Data.Value, B As New Browser()
        ' Signed out, the favourite link ends on the login page; the check reads the final request
        ' URI after redirects.
        Assert.Equal("/UserCenter/Login.aspx", B.GetResponse("Scenery/Favorites.aspx?id=" & S.A).RequestMessage.RequestUri.AbsolutePath)
        Dim Name As String = NewMember(S.Tag) : B.SignInMember(Name, Pass)
        Assert.Contains("收藏成功", B.Get("Scenery/Favorites.aspx?id=" & S.A))
        ' A second add of the same spot is answered 已收藏, and the final counters show it added
        ' nothing.
        Assert.Contains("已收藏", B.Get("Scenery/Favorites.aspx?id=" & S.A))
        Assert.Contains("收藏成功", B.Get("Scenery/Favorites.aspx?id=" & S.B))
        Dim Html As String = B.Get("UserCenter/SceneryFavorites.aspx")
        Assert.Contains("瀑布" & S.Tag, Html) : Assert.Contains("古镇" & S.Tag, Html)
        ' Looks up the favourite row by type 1, spot A and this member.
        Dim FId As String = Field("Select F_ID From [BV_Favorites] Where F_Type=1 And F_Adid=" & S.A & " And F_UserId=" & Member.GetNameByID(Name))
        Dim Other As New Browser() : Other.SignInMember(NewMember(S.Tag), Pass)
        ' Another member's delete of that id leaves the row in place; only the owner's delete
        ' removes it.
        Other.Get("UserCenter/SceneryFavorites.aspx?act=del&ID=" & FId)
        Assert.Equal("1", Field("Select Count(*) From [BV_Favorites] Where F_ID=" & FId))
        Assert.Contains("删除成功", B.Get("UserCenter/SceneryFavorites.aspx?act=del&ID=" & FId))
        Html = B.Get("UserCenter/SceneryFavorites.aspx")
        Assert.DoesNotContain("瀑布" & S.Tag, Html) : Assert.Contains("古镇" & S.Tag, Html)
        ' After an add, a repeated add and a removal, A's counter is back to 0 and B's is at 1.
        Assert.Equal("0|1", Field("Select S_Favorites From [BV_Scenery] Where S_ID=" & S.A) & "|" & Field("Select S_Favorites From [BV_Scenery] Where S_ID=" & S.B))
    End Sub

    <Fact>
    Public Sub BookingNeedsTheCodeAndTheMemberViewsListsAndCancelsOwnOrders()
        Browser.EnsureGenerated()
        Dim S As Spots = Data.Value, B As New Browser()
        Assert.Equal("/UserCenter/Login.aspx", B.GetResponse("Scenery/Booking.aspx?Id=" & S.A1).RequestMessage.RequestUri.AbsolutePath)
        B.SignInMember(S.MemberName, Pass)
        Dim Html As String = B.Get("Scenery/Booking.aspx?Id=" & S.A1)
        Assert.Contains("瀑布" & S.Tag, Html) : Assert.Contains("成人票" & S.Tag, Html)
        Assert.Contains("Booking.aspx?act=save&amp;Id=" & S.A1 & """", Html)
        ' The HTTP save with a guessed code is refused. The real bookings are therefore made
        ' through SceneryOrder.Add in MakeSpots.
        Assert.Contains("验证码错误", B.Post("Scenery/Booking.aspx?act=save&Id=" & S.A1, "", "PlayDate", Today.AddDays(2).ToString("yyyy-MM-dd"), "Quantity", "1", "Contact", "张明", "UserMobile", "13800138000", "Proof", "x"))
        Html = B.Get("Scenery/OrderView.aspx?id=" & S.Order1)
        Assert.Contains(Field("Select O_Number From [BV_SceneryOrder] Where O_ID=" & S.Order1), Html)
        ' 160 元 is Order1's fee: two tickets at 80.
        Assert.Contains("成人票" & S.Tag, Html) : Assert.Contains(">160 元<", Html)
        Html = B.Get("UserCenter/SceneryOrderList.aspx")
        Assert.Contains("OrderView.aspx?id=" & S.Order1 & """", Html) : Assert.Contains("OrderView.aspx?id=" & S.Order2 & """", Html)
        ' A new order is listed under Status=1.
        Assert.Contains("OrderView.aspx?id=" & S.Order1 & """", B.Get("UserCenter/SceneryOrderList.aspx?Status=1"))
        Dim Other As New Browser() : Other.SignInMember(NewMember(S.Tag), Pass)
        ' A member who doesn't own the order can't cancel it. The owner can cancel once; a second
        ' cancel is refused the same way. Afterwards the order moves from Status=1 to Status=6.
        Assert.Contains("非法提交", Other.Get("UserCenter/SceneryOrderList.aspx?act=close&id=" & S.Order1))
        Assert.Contains("取消成功", B.Get("UserCenter/SceneryOrderList.aspx?act=close&id=" & S.Order1))
        Assert.Contains("非法提交", B.Get("UserCenter/SceneryOrderList.aspx?act=close&id=" & S.Order1))
        Assert.DoesNotContain("OrderView.aspx?id=" & S.Order1 & """", B.Get("UserCenter/SceneryOrderList.aspx?Status=1"))
        Assert.Contains("OrderView.aspx?id=" & S.Order1 & """", B.Get("UserCenter/SceneryOrderList.aspx?Status=6"))
        Assert.Contains("已取消", B.Get("Scenery/OrderView.aspx?id=" & S.Order1))
    End Sub

    <Fact>
    Public Sub BookingRefusesAPastDateOrNoTicketsAndChargesTheGroupPriceFromTenTickets()
        Dim S As Spots = Data.Value
        Dim Uid As Integer = Member.GetNameByID(S.MemberName)
        InProcess.NewRequest()
        ' A date before today and a quantity of 0 are each refused with 0. The count of two orders
        ' that follows shows neither attempt stored a row.
        Assert.Equal(0, SceneryOrder.Add(S.A1, Uid, Today.AddDays(-1), 2, "张明", "13800138000", ""))
        Assert.Equal(0, SceneryOrder.Add(S.A1, Uid, Today.AddDays(1), 0, "张明", "13800138000", ""))
        Assert.Equal("2", Field("Select Count(*) From [BV_SceneryOrder] Where O_UserID=" & Uid))
        ' Order1 keeps 2 × 80 fees and 2 × 5 bonus. Order2's ten tickets are charged at the 25
        ' discount price (10 × 25 = 250) rather than at 30.
        Assert.Equal("160|10", Field("Select O_FeesCount From [BV_SceneryOrder] Where O_ID=" & S.Order1) & "|" & Field("Select O_BonusCount From [BV_SceneryOrder] Where O_ID=" & S.Order1))
        Assert.Equal("250", Field("Select O_FeesCount From [BV_SceneryOrder] Where O_ID=" & S.Order2))
    End Sub

    <Fact>
    Public Sub ACollectedOrderIsReviewedListedAndShownOnceAudited()
        Browser.EnsureGenerated()
        Dim S As Spots = Data.Value, B As New Browser() : B.SignInMember(S.MemberName, Pass)
        Dim Text As String = "古镇很安静，水街两边的小店很有特色" & S.Tag
        ' Order1 is still in its booked state, so the review page refuses it.
        Assert.Contains("取票后才能点评", B.Get("UserCenter/SceneryReviews.aspx?Id=" & S.Order1))
        ' Setting O_Mark to 3 puts Order2 in the state the review page accepts.
        DbHelper.ExecuteNonQuery("UpDate [BV_SceneryOrder] Set O_Mark=3 Where O_ID=" & S.Order2)
        Dim Other As New Browser() : Other.SignInMember(NewMember(S.Tag), Pass)
        ' A member who doesn't own the order gets the parameter error.
        Assert.Contains("参数错误", Other.Get("UserCenter/SceneryReviews.aspx?Id=" & S.Order2))
        Dim Html As String = B.Get("UserCenter/SceneryReviews.aspx?Id=" & S.Order2)
        ' Each impression is offered as an option whose value is its category id.
        Assert.Contains("value=""" & S.Imp1 & """>壮观" & S.Tag, Html)
        Dim Url As String = "UserCenter/SceneryReviews.aspx?act=save&Id=" & S.Order2
        ' A text this short is refused with 非法提交. R_RanNum is sent as the same fixed value in both
        ' posts.
        Assert.Contains("非法提交", B.Post(Url, Html, "R_RanNum", "20250101120000123", "R_Rating_0", "5", "R_Rating_1", "4", "R_Rating_2", "5", "R_Rating_3", "4", "R_Text", "太短"))
        Assert.Contains("提交成功", B.Post(Url, Html, "R_RanNum", "20250101120000123", "R_Rating_0", "5", "R_Rating_1", "4", "R_Rating_2", "5", "R_Rating_3", "4", "R_Text", Text, "R_Impression", S.Imp1 & "," & S.Imp2))
        ' After saving, O_Mark is 4 and the impressions are stored as a comma-wrapped list, e.g.
        ' ",12,13,".
        Assert.Equal("4|," & S.Imp1 & "," & S.Imp2 & ",", Field("Select O_Mark From [BV_SceneryOrder] Where O_ID=" & S.Order2) & "|" & Field("Select O_R_Impression From [BV_SceneryOrder] Where O_ID=" & S.Order2))
        Assert.Contains(Text, B.Get("UserCenter/SceneryReviewsList.aspx"))
        ' The review shows in the member's own list but not on the public page before the audit.
        Assert.DoesNotContain(Text, B.Get("Scenery/Reviews.aspx?ID=" & S.B))
        ' The back office publishes it with the impressions it was given (ticked there).
        Dim Admin As New Browser() : Admin.SignInAdmin()
        Html = Admin.Get("Admin_SceneryReviews.aspx?id=" & S.Order2)
        Dim Fields As New List(Of String) From {"R_Text", Text, "Submit1", "审核通过"}
        ' Collects the name and value of every ticked box on the audit form, so the approval post
        ' keeps them ticked.
        For Each M As Match In Regex.Matches(Html, "name=""([^""]+)"" checked=""checked"" value=""(\d+)""")
            Fields.Add(M.Groups(1).Value) : Fields.Add(M.Groups(2).Value)
        Next
        ' Four fixed entries plus a name and a value for each of the two ticked impressions make
        ' 8.
        Assert.Equal(8, Fields.Count)
        Assert.Contains("审核成功", Admin.Post("Admin_SceneryReviews.aspx?id=" & S.Order2, Html, Fields.ToArray()))
        Html = B.Get("Scenery/Reviews.aspx?ID=" & S.B)
        ' After approval the public page shows the text, an impression name and the member's name.
        Assert.Contains(Text, Html) : Assert.Contains("壮观" & S.Tag, Html) : Assert.Contains(S.MemberName, Html)
    End Sub

    <Fact>
    Public Sub AQuestionNeedsALoginAndTheCodeAndShowsOnTheSpotAndInTheMembersList()
        Browser.EnsureGenerated()
        Dim S As Spots = Data.Value, B As New Browser(), Text As String = "有停车场吗" & S.Tag
        ' Signed out, the question is refused before the code is checked. Signed in, the guessed
        ' code is refused.
        Assert.Contains("请先登录", B.Post("Scenery/Questions.aspx?act=save&ID=" & S.A, "", "Questions", Text, "Proof", "x"))
        Dim Name As String = NewMember(S.Tag) : B.SignInMember(Name, Pass)
        Assert.Contains("验证码错误", B.Post("Scenery/Questions.aspx?act=save&ID=" & S.A, "", "Questions", Text, "Proof", "x"))
        ' Past the code the page adds it for the signed-in member.
        InProcess.NewRequest()
        ' Type 1 is used for a spot question here; the line tests use 2. A nonzero return means
        ' the question was added.
        Assert.NotEqual(0, Questions.Add(1, S.A, Member.GetNameByID(Name), Text))
        ' The spot's question page shows the text, a full-width bracket, then the asker's name.
        Assert.Contains(Text & "（" & Name, B.Get("Scenery/Questions.aspx?ID=" & S.A))
        Dim Html As String = B.Get("UserCenter/SceneryQuestions.aspx")
        ' A new question shows 等待回复 in the member's list.
        Assert.Contains(Text, Html) : Assert.Contains("等待回复", Html)
    End Sub
End Class
