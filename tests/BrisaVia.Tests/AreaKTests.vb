''' <summary>
''' Front end, hotels: search and hotel pages, favourites, booking and orders, reviews and questions.
''' At most 3 hotel orders in all (the free edition's cap is shared by every test).
''' </summary>
Public Class AreaKTests
    ''' <summary>
    ''' Password of every member made in this class. It is stored as its 32-character MD5.
    ''' </summary>
    Private Const Pass As String = "secret1"

    ''' <summary>A verified member with a mobile; returns the name (password Pass).</summary>
    Private Shared Function NewMember() As String
        Dim Name As String = "k" & Tag()
        ' Every member gets the same mobile. The booking defaults below use it too, and the
        ' booking form shows it prefilled.
        DbHelper.ExecuteNonQuery("Insert into [BV_User] (U_Name,U_Pass,U_Email,U_Mobile,U_Mark) values ('" & Name & "','" & StringExt.MD5(Pass, 32) & "','" & Name & "@example.com','13912345678',1)")
        Return Name
    End Function

    Private Shared Function Signed(ByVal Name As String) As Browser
        Dim B As New Browser()
        B.SignInMember(Name, Pass)
        Return B
    End Function

    ''' <summary>A hotel with the facilities given in a city; returns its id.</summary>
    Private Shared Function NewHotel(ByVal Name As String, ByVal CityId As Integer, Optional ByVal Internet As Integer = 0) As Integer
        ' Each hotel gets a new category of its own, named with a fresh tag.
        Dim CategoryId, Id As Integer
        DbHelper.ExecuteNonQuery(CategoryId, "Insert into [BV_HotelCategory] (T_Name) values ('类" & Tag() & "')")
        DbHelper.ExecuteNonQuery(Id, "Insert into [BV_Hotel] (H_Name,H_CityId,H_CategoryId,H_Add,H_Internet) values ('" & Name & "'," & CityId & "," & CategoryId & ",'滨海路8号'," & Internet & ")")
        Return Id
    End Function

    Private Shared Function NewCity() As Integer
        Dim Id As Integer
        DbHelper.ExecuteNonQuery(Id, "Insert into [BV_City] (T_Name) values ('城" & Tag() & "')")
        Return Id
    End Function

    ''' <summary>A room at one price every night (Friday, Saturday and Sunday the same unless given).</summary>
    Private Shared Function NewRoom(ByVal HotelId As Integer, ByVal Name As String, ByVal Price As Integer, ByVal Bonus As Integer, Optional ByVal Friday As Integer = 0, Optional ByVal Saturday As Integer = 0, Optional ByVal Sunday As Integer = 0, Optional ByVal Special As String = "") As Integer
        ' A weekday price of 0 means "same as Price", so a real price of 0 cannot be given for
        ' Friday, Saturday or Sunday. The first price passed is Price + 100.
        Return RoomData.Add(HotelId, Name, "大床", Price + 100, Price, If(Friday = 0, Price, Friday), If(Saturday = 0, Price, Saturday), If(Sunday = 0, Price, Sunday), Special, 25, Bonus, 1, 1, "5", "有", "独立", 0, 0)
    End Function

    ''' <summary>Signs the member in for the current in-process request (Member.CheckLogin reads the session).</summary>
    Private Shared Sub SignIn(ByVal Name As String)
        ' Setting UserID and UserName in the session is all it takes to sign the member in for the
        ' in-process request.
        StringExt.SetSession("UserID", CInt(Field("Select U_ID From [BV_User] Where U_Name='" & Name & "'")))
        StringExt.SetSession("UserName", Name)
    End Sub

    ''' <summary>Makes the current request a booking of the room by the member, with the fields given on top of good ones.</summary>
    Private Shared Function Book(ByVal Name As String, ByVal RoomId As Integer, ByVal Tm1 As Date, ByVal Tm2 As Date, ByVal ParamArray Fields() As String) As Integer
        ' Starts from a complete, valid booking form. Each pair in Fields then replaces or adds
        ' one field: {"Rooms", "2"} sets Rooms to 2. An odd last element is ignored.
        Dim Values As New Dictionary(Of String, String) From {
            {"Tm1", Tm1.ToString("yyyy-MM-dd")}, {"Tm2", Tm2.ToString("yyyy-MM-dd")}, {"Rooms", "1"}, {"ComeNames", "张三"},
            {"Contact", "张三"}, {"Mobile", "13912345678"}, {"Email", "zs@example.com"}, {"Arrivelatetime", "8"}, {"OText", "无烟房"}}
        For i As Integer = 0 To Fields.Length - 2 Step 2
            Values(Fields(i)) = Fields(i + 1)
        Next
        InProcess.NewRequest("act=save&Id=" & RoomId, Values.SelectMany(Function(P) {P.Key, P.Value}).ToArray())
        ' Signs in after NewRequest, so the session values land on the request that HotelOrder.Add
        ' reads.
        SignIn(Name)
        ' Returns the new order's id, or 0 when the form is refused, as the tests below expect.
        Return HotelOrder.Add(RoomId)
    End Function

    <Fact>
    Public Sub SearchFindsHotelsAndTheirPagesShowRoomsPicturesAndQuestions()
        Browser.EnsureGenerated()
        Dim T As String = Tag(), City As Integer = NewCity()
        ' Only Sea has H_Internet set. The i=1 search below relies on this.
        Dim Sea As Integer = NewHotel("海景" & T, City, Internet:=1), Hill As Integer = NewHotel("山居" & T, City)
        Dim Suite As Integer = NewRoom(Sea, "海景套房" & T, 500, 20), Twin As Integer = NewRoom(Sea, "标准双床" & T, 300, 10)
        NewRoom(Hill, "木屋" & T, 200, 5)
        Dim B As New Browser()
        ' o=2 sorts by price. The hill hotel's 200 room must come before the sea hotel's 300 and
        ' 500 rooms, and IndexOf > 0 also proves it is there.
        Dim Html As String = B.Get("Hotel/List.aspx?CID=" & City & "&o=2")
        Assert.True(Html.IndexOf("山居" & T) > 0 AndAlso Html.IndexOf("山居" & T) < Html.IndexOf("海景" & T), "both, cheapest first")
        ' i=1 keeps only hotels with internet. The check-out date given is before the check-in.
        Html = B.Get("Hotel/List.aspx?CID=" & City & "&i=1&Tm1=2031-05-10&Tm2=2031-05-08")
        Assert.Contains("Show.aspx?id=" & Sea & """", Html) : Assert.DoesNotContain("山居" & T, Html)
        Assert.Contains("value=""2031-05-11""", Html) ' check-out before check-in: one night from check-in

        Html = B.Get("Hotel/Show.aspx?id=" & Sea)
        ' The page links each of this hotel's rooms to its booking form, and never shows another
        ' hotel's rooms.
        Assert.Contains("Booking.aspx?Id=" & Suite & """", Html) : Assert.Contains("标准双床" & T, Html)
        Assert.Contains("Favorites.aspx?id=" & Sea, Html) : Assert.DoesNotContain("木屋" & T, Html)
        Assert.Contains("参数错误", B.Get("Hotel/Show.aspx?id=0"))

        ' A picture row with P_Mark 1 must show on the hotel's picture page.
        DbHelper.ExecuteNonQuery("Insert into [BV_HotelPic] (P_H_Id,P_Pic,P_Title,P_Mark) values (" & Sea & ",'2030-1/k.jpg','大堂" & T & "',1)")
        Assert.Contains("大堂" & T, B.Get("Hotel/Pic.aspx?ID=" & Sea))
        Assert.Contains("暂无点评", B.Get("Hotel/Reviews.aspx?ID=" & Sea))

        Dim Name As String = NewMember()
        B = Signed(Name)
        Html = B.Get("Hotel/Questions.aspx?ID=" & Sea)
        Assert.Contains("action=""Questions.aspx?act=save&amp;ID=" & Sea & """", Html)
        ' Fetching the image gives this browser's session a captcha code, so the wrong Proof below
        ' meets a real check.
        B.Get("CheckCode.ashx")
        Assert.Contains("验证码错误", B.Post("Hotel/Questions.aspx?act=save&ID=" & Sea, "", "Questions", "有停车位吗？", "Proof", "0000"))
        ' Adds the question directly, which skips the captcha. It must show both on the hotel page
        ' and in the member's own list.
        Questions.Add(0, Sea, CInt(Field("Select U_ID From [BV_User] Where U_Name='" & Name & "'")), "可以带宠物吗" & T)
        Assert.Contains("可以带宠物吗" & T, B.Get("Hotel/Questions.aspx?ID=" & Sea))
        Assert.Contains("可以带宠物吗" & T, B.Get("UserCenter/HotelQuestions.aspx"))
    End Sub

    <Fact>
    Public Sub AMemberKeepsAndRemovesFavouriteHotels()
        Browser.EnsureGenerated()
        Dim T As String = Tag(), City As Integer = NewCity()
        Dim Sea As Integer = NewHotel("收藏海景" & T, City), Hill As Integer = NewHotel("收藏山居" & T, City)
        Dim B As New Browser()
        ' An anonymous visitor is redirected to the member login.
        Assert.Equal("/UserCenter/Login.aspx", B.GetResponse("Hotel/Favorites.aspx?id=" & Sea).RequestMessage.RequestUri.AbsolutePath)
        B = Signed(NewMember())
        Assert.Contains("收藏成功", B.Get("Hotel/Favorites.aspx?id=" & Sea))
        ' Adding the same hotel twice gives the already-saved message.
        Assert.Contains("您已收藏", B.Get("Hotel/Favorites.aspx?id=" & Sea))
        Assert.Contains("收藏成功", B.Get("Hotel/Favorites.aspx?id=" & Hill))
        Assert.Contains("参数错误", B.Get("Hotel/Favorites.aspx?id=0"))
        Dim Html As String = B.Get("UserCenter/HotelFavorites.aspx")
        Assert.Contains("收藏海景" & T, Html) : Assert.Contains("收藏山居" & T, Html)
        ' Only one member added Sea, so its favourites counter is 1.
        Assert.Equal("1", Field("Select H_Favorites From [BV_Hotel] Where H_ID=" & Sea))
        ' F_Type 0 marks hotel favourites.
        Dim FavId As String = Field("Select F_ID From [BV_Favorites] Where F_Type=0 And F_Adid=" & Sea)
        Assert.Contains("HotelFavorites.aspx?act=del&amp;ID=" & FavId & """", Html)
        Assert.Contains("删除成功", B.Get("UserCenter/HotelFavorites.aspx?act=del&ID=" & FavId))
        Html = B.Get("UserCenter/HotelFavorites.aspx")
        Assert.DoesNotContain("收藏海景" & T, Html) : Assert.Contains("收藏山居" & T, Html)
        ' Deleting the favourite takes the counter back to 0.
        Assert.Equal("0", Field("Select H_Favorites From [BV_Hotel] Where H_ID=" & Sea))
    End Sub

    <Fact>
    Public Sub AMemberBooksARoomSeesTheOrderAndCancelsIt()
        Browser.EnsureGenerated()
        Dim T As String = Tag(), Hotel As Integer = NewHotel("订房" & T, NewCity())
        Dim Room As Integer = NewRoom(Hotel, "大床房" & T, 260, 12)
        NewRoom(Hotel, "双床房" & T, 280, 12)
        Dim Name As String = NewMember(), B As Browser = Signed(Name)
        Dim Html As String = B.Get("Hotel/Booking.aspx?Id=" & Room)
        Assert.Contains("大床房" & T, Html) : Assert.Contains("value=""13912345678""", Html)
        Assert.Contains("action=""Booking.aspx?act=save&amp;Id=" & Room & """", Html)
        B.Get("CheckCode.ashx")
        Assert.Contains("验证码错误", B.Post("Hotel/Booking.aspx?act=save&Id=" & Room, Html, "Tm1", "2031-01-06", "Tm2", "2031-01-07", "ComeNames", "张三", "Contact", "张三", "Proof", "0000"))
        ' The captcha can't be read over HTTP: the booking itself runs in process, first with two mistakes.
        Dim Day As Date = Date.Today.AddDays(30)
        ' Check-out two days before check-in is refused, and 0 is returned.
        Assert.Equal(0, Book(Name, Room, Day, Day.AddDays(-2)))
        ' A 5-digit mobile is refused, and 0 is returned.
        Assert.Equal(0, Book(Name, Room, Day, Day.AddDays(2), "Mobile", "12345"))
        Dim Id As Integer = Book(Name, Room, Day, Day.AddDays(2), "Rooms", "2")
        Assert.True(Id > 0)
        Dim Number As String = Field("Select O_Number From [BV_HotelOrder] Where O_ID=" & Id)
        Html = B.Get("Hotel/OrderView.aspx?id=" & Id)
        ' 260 a night × 2 nights × 2 rooms = 1040.
        Assert.Contains(Number, Html) : Assert.Contains("处理中", Html) : Assert.Contains(">1040 元<", Html)
        Html = B.Get("UserCenter/HotelOrderList.aspx?Status=1")
        Assert.Contains(Number, Html) : Assert.Contains("HotelOrderList.aspx?act=close&amp;id=" & Id & """", Html)
        Assert.Contains("取消成功", B.Get("UserCenter/HotelOrderList.aspx?act=close&id=" & Id))
        ' Once cancelled, the order is no longer pending, so a second cancel is refused.
        Assert.Contains("只有处理中的订单才能取消", B.Get("UserCenter/HotelOrderList.aspx?act=close&id=" & Id))
        ' Status 6 lists the cancelled orders.
        Assert.Contains(Number, B.Get("UserCenter/HotelOrderList.aspx?Status=6"))
        Assert.Contains("已取消", B.Get("Hotel/OrderView.aspx?id=" & Id))
    End Sub

    <Fact>
    Public Sub AMemberReviewsAStayOnceAndSeesItPublished()
        Browser.EnsureGenerated()
        Dim T As String = Tag(), Hotel As Integer = NewHotel("点评" & T, NewCity())
        Dim Room As Integer = NewRoom(Hotel, "江景房" & T, 400, 30), Impression As Integer
        ' T_Type 2 makes this category an impression that the review form offers.
        DbHelper.ExecuteNonQuery(Impression, "Insert into [BV_OtherCategory] (T_Name,T_Type) values ('安静" & T & "',2)")
        Dim Name As String = NewMember(), B As Browser = Signed(Name)
        Dim Id As Integer = Book(Name, Room, Date.Today.AddDays(10), Date.Today.AddDays(11))
        ' Before the stay is marked, the review page refuses.
        Assert.Contains("入住后才能点评", B.Get("UserCenter/HotelReviews.aspx?Id=" & Id))
        HotelOrder.UpDate(Id, 3) ' the back office marks the stay
        Assert.Contains("HotelReviews.aspx?Id=" & Id & """", B.Get("UserCenter/HotelOrderList.aspx?Status=3"))
        Dim Html As String = B.Get("UserCenter/HotelReviews.aspx?Id=" & Id)
        ' The form offers the impression by its id.
        Assert.Contains("name=""R_Impression"" value=""" & Impression & """", Html)
        Dim Text As String = "房间干净，江景很美，早餐丰富" & T
        Dim Review() As String = {"R_Rating_0", "5", "R_Rating_1", "4", "R_Rating_2", "5", "R_Rating_3", "4", "R_Impression", Impression.ToString(), "R_Text", Text}
        ' A second R_Text with a very short text is appended, and the post is refused as invalid.
        Assert.Contains("非法提交", B.Post("UserCenter/HotelReviews.aspx?act=save&Id=" & Id, Html, Review.Concat({"R_Text", "太短"}).ToArray()))
        Assert.Contains("恭喜您提交成功", B.Post("UserCenter/HotelReviews.aspx?act=save&Id=" & Id, Html, Review))
        ' After one review, even the same form is refused.
        Assert.Contains("入住后才能点评", B.Post("UserCenter/HotelReviews.aspx?act=save&Id=" & Id, Html, Review))
        ' A fresh request with a new R_RanNum value, so the refusal below cannot come from a
        ' reused form.
        InProcess.NewRequest("act=save&Id=" & Id, Review.Concat({"R_RanNum", "20300101000000"}).ToArray())
        SignIn(Name)
        Assert.Equal("非法提交", HotelReviews.Add(Id)) ' once per order, whatever the page
        Html = B.Get("UserCenter/HotelReviewsList.aspx")
        Assert.Contains(Text, Html) : Assert.Contains("安静" & T, Html)
        ' The impression list starts with a comma, as this call takes it.
        HotelReviews.Mark(Id, 5, 4, 5, 4, "," & Impression, Text) ' the back office publishes it
        Html = B.Get("Hotel/Reviews.aspx?ID=" & Hotel)
        Assert.Contains(Text, Html) : Assert.Contains("安静" & T, Html)
        ' Once published, the member has the room's 30 bonus for 1 night × 1 room.
        Assert.Equal("30", Field("Select U_Bonus From [BV_User] Where U_Name='" & Name & "'"))
    End Sub

    <Fact>
    Public Sub AnOrderIsPricedNightByNightAndOnlyItsMemberCancelsItWhilePending()
        Dim Hotel As Integer = NewHotel("计价" & Tag(), NewCity())
        ' (8 - DayOfWeek) Mod 7 is the number of days up to the next Monday, or 0 if today is
        ' Monday. Adding 14 makes Monday fall 14 to 20 days ahead. For example, on a Wednesday
        ' (3): 14 + 5 = 19 days, which is a Monday.
        Dim Monday As Date = Date.Today.AddDays(14 + (8 - Date.Today.DayOfWeek) Mod 7), Wednesday As Date = Monday.AddDays(2)
        ' The special entry, month-day:999, prices that Wednesday alone at 999.
        Dim Room As Integer = NewRoom(Hotel, "周价房", 300, 15, Friday:=350, Saturday:=400, Sunday:=380, Special:=Wednesday.Month & "-" & Wednesday.Day & ":999")
        Dim Name As String = NewMember()
        Dim Id As Integer = Book(Name, Room, Monday, Monday.AddDays(7), "Rooms", "2", "Arrivelatetime", "3")
        Dim Order As DataRow = HotelOrder.GetData(Id, "O_FeesCount,O_BonusCount,O_UserId,O_Arrivelatetime").Rows(0)
        ' With Arrivelatetime 3, the latest arrival is stored as the check-in day at 12:00.
        Assert.Equal(Monday.ToString("yyyy-MM-dd") & " 12:00", CDate(Order("O_Arrivelatetime")).ToString("yyyy-MM-dd HH:mm"))
        ' The nights from Monday to Sunday cost 300 + 300 + 999 (the special Wednesday) + 300 +
        ' 350 + 400 + 380 = 3029, and 2 rooms make 6058.
        Assert.Equal((300 + 300 + 999 + 300 + 350 + 400 + 380) * 2, CInt(Order("O_FeesCount")))
        ' Bonus counts every night and every room alike: 7 × 15 × 2 = 210.
        Assert.Equal(7 * 15 * 2, CInt(Order("O_BonusCount")))
        Dim Other As Integer = CInt(Field("Select U_ID From [BV_User] Where U_Name='" & NewMember() & "'"))
        ' A different member cannot cancel the order.
        Assert.False(HotelOrder.UserCancel(Other, Id, "会员取消"))
        HotelOrder.UpDate(Id, 2) ' confirmed by the hotel
        Assert.False(HotelOrder.UserCancel(Order("O_UserId"), Id, "会员取消"))
        ' Setting the status back to 0 makes the order pending again, so its own member can cancel
        ' it.
        HotelOrder.UpDate(Id, 0)
        Assert.True(HotelOrder.UserCancel(Order("O_UserId"), Id, "会员取消"))
        ' After the cancel the test expects O_Mark 1.
        Assert.Equal("1", Field("Select O_Mark From [BV_HotelOrder] Where O_ID=" & Id))
    End Sub
End Class
