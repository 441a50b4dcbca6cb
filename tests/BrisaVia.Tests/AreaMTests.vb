Imports System.Text.RegularExpressions

''' <summary>
''' Front end, tour lines: search and line pages, favourites, booking and orders, reviews and questions.
''' At most 3 line orders in all (the free edition's cap is shared by every test).
''' </summary>
Public Class AreaMTests
    Private Const Pass As String = "secret1"
    Private Const IdCard As String = "110105198001010016" ' a valid check digit

    ''' <summary>A verified member; returns the name (password Pass).</summary>
    Private Shared Function NewMember() As String
        ' The name is "m" plus Tag(). The row is inserted directly with the hashed Pass; unlike
        ' the spot tests' members, it has no mobile.
        Dim Name As String = "m" & Tag()
        DbHelper.ExecuteNonQuery("Insert into [BV_User] (U_Name,U_Pass,U_Email,U_Mark) values ('" & Name & "','" & StringExt.MD5(Pass, 32) & "','" & Name & "@example.com',1)")
        Return Name
    End Function

    Private Shared Function Signed(ByVal Name As String) As Browser
        Dim B As New Browser()
        B.SignInMember(Name, Pass)
        Return B
    End Function

    ''' <summary>A line as the back office stores it (bonus 20 an adult, 10 a child); returns its id.</summary>
    Private Shared Function NewLine(ByVal Name As String, ByVal Price As Integer, ByVal ChildPrice As Integer, ByVal StartDate As String, Optional ByVal Special As String = "", Optional ByVal Days As Integer = 3) As Integer
        Dim Id As Integer
        ' The integer first argument receives the new id. L_Text holds the day titles, an empty
        ' entry, then the day bodies, so day 1 renders as 第一天 with 游湖. The rack rate is price +
        ' 1000.
        DbHelper.ExecuteNonQuery(Id, "Insert into [BV_Line] (L_Name,L_CategoryId,L_CategoryPath,L_TopicsId,L_Price,L_ChildrenPrice,L_StartDate,L_SpecialPrice,L_TravelDays,L_Text,L_RanNum,L_Bonus,L_ChildrenBonus,L_RackRate) values ('" & Name & "',1,',1,',','," & Price & "," & ChildPrice & ",'" & StartDate & "','" & Special & "'," & Days & ",'第一天|第二天||游湖|登山','" & StringExt.GetRanNum() & "',20,10," & Price + 1000 & ")")
        Return Id
    End Function

    ''' <summary>The booking form's fields for traveller i; no ID card means a child.</summary>
    Private Shared Function Traveller(ByVal i As Integer, ByVal Name As String, Optional ByVal Card As String = "", Optional ByVal Sex As String = "男") As String()
        ' Gives four name/value pairs numbered by i. An empty Card marks a child: Traveller(2,
        ' "张小宝") gives o_ischildren_2 = 1 and an empty o_idcard_2.
        Return {"o_realname_" & i, Name, "o_sex_" & i, Sex, "o_ischildren_" & i, If(Card = "", "1", "0"), "o_idcard_" & i, Card}
    End Function

    ''' <summary>Books the line as the member, in process (the page's captcha can't be read over HTTP).</summary>
    Private Shared Function Book(ByVal Name As String, ByVal LineId As Integer, ByVal Day As Date, ByVal Adults As Integer, ByVal Children As Integer, ByVal ParamArray Travellers As String()()) As Integer
        ' Contact, mobile, email and note are fixed; o_adult and o_children carry the counts. Each
        ' traveller's pairs are appended after them.
        Dim Fields As New List(Of String) From {"o_date", Day.ToString("yyyy-MM-dd"), "o_contact", "张三", "o_mobile", "13912345678", "o_email", "zs@example.com", "o_text", "靠窗座位", "o_adult", Adults.ToString(), "o_children", Children.ToString()}
        For Each T As String() In Travellers
            Fields.AddRange(T)
        Next
        ' The fields become the form of a fresh in-process request for act=save on this line. The
        ' session's UserID is set to the member's id before LineOrder.Add runs, and Add returns 0
        ' when it refuses.
        InProcess.NewRequest("act=save&Id=" & LineId, Fields.ToArray())
        StringExt.SetSession("UserID", CInt(Field("Select U_ID From [BV_User] Where U_Name='" & Name & "'"))) ' signed in
        Return LineOrder.Add(LineId)
    End Function

    <Fact>
    Public Sub SearchFindsLinesAndTheLinePageShowsGalleryReviewsAndQuestions()
        Browser.EnsureGenerated()
        Dim T As String = Tag()
        ' Lake leaves daily, lasts 2 days and costs 1999. Isle leaves on the weekdays 一 and 三,
        ' lasts 6 days and costs 5999.
        Dim Lake As Integer = NewLine("江南" & T, 1999, 999, "天天发团", Days:=2), Isle As Integer = NewLine("海岛" & T, 5999, 2999, "一,三", Days:=6)
        Dim B As New Browser()
        ' OrderId=4 lists dearer lines first, so Isle (5999) must come before Lake (1999). The > 0
        ' check also proves Isle was found.
        Dim Html As String = B.Get("Line/List.aspx?Key=" & T & "&OrderId=4")
        Assert.True(Html.IndexOf("江南" & T) > Html.IndexOf("海岛" & T) AndAlso Html.IndexOf("海岛" & T) > 0, "both, dearest first")
        ' Days=6 keeps only Isle. Below, p2=3000 keeps only Lake, which costs 1999.
        Html = B.Get("Line/List.aspx?Key=" & T & "&Days=6")
        Assert.Contains("Show.aspx?id=" & Isle & """", Html) : Assert.DoesNotContain("江南" & T, Html)
        Html = B.Get("Line/List.aspx?Key=" & T & "&p2=3000")
        Assert.Contains("Show.aspx?id=" & Lake & """", Html) : Assert.DoesNotContain("海岛" & T, Html)

        ' Adds two pictures of Isle in one insert. P_Mark 1 shows in the gallery; P_Mark 0 must
        ' not.
        DbHelper.ExecuteNonQuery("Insert into [BV_LinePic] (P_L_Id,P_Pic,P_Title,P_Mark) values (" & Isle & ",'2030-1/m.jpg','沙滩" & T & "',1),(" & Isle & ",'2030-1/n.jpg','待审" & T & "',0)")
        Html = B.Get("Line/Show.aspx?id=" & Isle)
        Assert.Contains("Booking.aspx?Id=" & Isle & """", Html) : Assert.Contains("Favorites.aspx?id=" & Isle & """", Html)
        Assert.Contains("Reviews.aspx?ID=" & Isle & """", Html) : Assert.Contains("Questions.aspx?ID=" & Isle & """", Html)
        ' The start dates appear as stored. The itinerary from NewLine's L_Text renders day by
        ' day, joined by line feeds.
        Assert.Contains("<td>一,三</td>", Html) : Assert.Contains("<h4>第1天 第一天</h4>" & vbLf & "<p>游湖</p>" & vbLf & "<h4>第2天 第二天</h4>" & vbLf & "<p>登山</p>", Html)
        Assert.Contains("src=""/UpFile/2030-1/m.jpg""", Html) : Assert.DoesNotContain("待审" & T, Html)
        Assert.Contains("参数错误", B.Get("Line/Show.aspx?id=0"))
        Assert.Contains("暂无点评", B.Get("Line/Reviews.aspx?ID=" & Isle))

        Dim Name As String = NewMember()
        B = Signed(Name)
        Html = B.Get("Line/Questions.aspx?ID=" & Isle)
        ' The question form posts to act=save for this line and shows the code image.
        Assert.Contains("action=""Questions.aspx?act=save&amp;ID=" & Isle & """", Html) : Assert.Contains("/CheckCode.ashx", Html)
        ' The code image is fetched first, as a browser would, yet the guessed 0000 is still
        ' refused. The question is therefore added in process with type 2.
        B.Get("CheckCode.ashx")
        Assert.Contains("验证码错误", B.Post("Line/Questions.aspx?act=save&ID=" & Isle, "", "Questions", "要带护照吗？", "Proof", "0000"))
        Questions.Add(2, Isle, CInt(Field("Select U_ID From [BV_User] Where U_Name='" & Name & "'")), "可以带小孩吗" & T)
        Assert.Contains("可以带小孩吗" & T, B.Get("Line/Questions.aspx?ID=" & Isle))
        ' The question shows only on its own line's page and in the member's list.
        Assert.DoesNotContain("可以带小孩吗" & T, B.Get("Line/Questions.aspx?ID=" & Lake))
        Assert.Contains("可以带小孩吗" & T, B.Get("UserCenter/LineQuestions.aspx"))
    End Sub

    <Fact>
    Public Sub AMemberKeepsAndRemovesFavouriteLines()
        Browser.EnsureGenerated()
        Dim T As String = Tag()
        Dim Lake As Integer = NewLine("收藏江南" & T, 1999, 999, "天天发团"), Isle As Integer = NewLine("收藏海岛" & T, 5999, 2999, "天天发团")
        Assert.Equal("/UserCenter/Login.aspx", New Browser().GetResponse("Line/Favorites.aspx?id=" & Lake).RequestMessage.RequestUri.AbsolutePath)
        Dim B As Browser = Signed(NewMember())
        Assert.Contains("收藏成功", B.Get("Line/Favorites.aspx?id=" & Lake))
        ' A second add of Lake is answered 您已收藏 and leaves L_Favorites at 1. Id 0 gives the
        ' parameter error.
        Assert.Contains("您已收藏", B.Get("Line/Favorites.aspx?id=" & Lake))
        Assert.Contains("收藏成功", B.Get("Line/Favorites.aspx?id=" & Isle))
        Assert.Contains("参数错误", B.Get("Line/Favorites.aspx?id=0"))
        Dim Html As String = B.Get("UserCenter/LineFavorites.aspx")
        Assert.Contains("收藏江南" & T, Html) : Assert.Contains("收藏海岛" & T, Html)
        Assert.Equal("1", Field("Select L_Favorites From [BV_Line] Where L_ID=" & Lake))
        ' Finds the favourite row by type 2 and Lake's id; its delete link must be on the member's
        ' list.
        Dim FavId As String = Field("Select F_ID From [BV_Favorites] Where F_Type=2 And F_Adid=" & Lake)
        Assert.Contains("LineFavorites.aspx?act=del&amp;ID=" & FavId & """", Html)
        Assert.Contains("删除成功", B.Get("UserCenter/LineFavorites.aspx?act=del&ID=" & FavId))
        Html = B.Get("UserCenter/LineFavorites.aspx")
        Assert.DoesNotContain("收藏江南" & T, Html) : Assert.Contains("收藏海岛" & T, Html)
        ' Deleting the favourite takes Lake's counter back to 0, while Isle stays listed.
        Assert.Equal("0", Field("Select L_Favorites From [BV_Line] Where L_ID=" & Lake))
    End Sub

    <Fact>
    Public Sub AMemberBooksALineSeesTheOrderAndCancelsIt()
        Browser.EnsureGenerated()
        ' Day is a year ahead. The line leaves only on that month-day and has a special price
        ' then, written "M-D:adult:child": 1799 for an adult and 899 for a child.
        Dim T As String = Tag(), Day As Date = Date.Today.AddYears(1)
        Dim Line As Integer = NewLine("古镇" & T, 1999, 999, Day.Month & "-" & Day.Day, Day.Month & "-" & Day.Day & ":1799:899")
        Dim Name As String = NewMember(), B As Browser = Signed(Name)
        Dim Html As String = B.Get("Line/Booking.aspx?Id=" & Line)
        Assert.Contains("古镇" & T, Html) : Assert.Contains("name=""o_idcard_1""", Html)
        Assert.Contains("action=""Booking.aspx?act=save&amp;Id=" & Line & """", Html)
        ' As with questions, the HTTP booking with a guessed code is refused, so the bookings
        ' below go through Book.
        B.Get("CheckCode.ashx")
        Assert.Contains("验证码错误", B.Post("Line/Booking.aspx?act=save&Id=" & Line, Html, "o_date", Day.ToString("yyyy-MM-dd"), "o_adult", "1", "Proof", "0000"))
        ' A date the line doesn't leave on, then an ID card with a wrong check digit: refused.
        Assert.Equal(0, Book(Name, Line, Day.AddDays(1), 1, 1, Traveller(1, "张三", IdCard), Traveller(2, "张小宝")))
        Assert.Equal(0, Book(Name, Line, Day, 1, 1, Traveller(1, "张三", "110105198001010017"), Traveller(2, "张小宝")))
        ' One adult with the valid card and one child, on the departure day, is accepted.
        Dim Id As Integer = Book(Name, Line, Day, 1, 1, Traveller(1, "张三", IdCard), Traveller(2, "张小宝"))
        Assert.True(Id > 0)
        Html = B.Get("Line/OrderView.aspx?id=" & Id)
        ' 1799 for the adult plus 899 for the child gives 2698, not 1999 + 999.
        Assert.Contains("古镇" & T, Html) : Assert.Contains("处理中", Html) : Assert.Contains(">2698元<", Html) ' the special price of that day
        ' Each traveller shows as name, sex and card, separated by <br>; the child's card is
        ' blank.
        Assert.Contains("张三,男," & IdCard & "<br>张小宝,男,", Html)
        Html = B.Get("UserCenter/LineOrderList.aspx?Status=1")
        Assert.Contains("OrderView.aspx?id=" & Id & """", Html) : Assert.Contains("LineOrderList.aspx?act=close&amp;id=" & Id & """", Html)
        ' Cancelling works once. A second cancel is refused because the order is no longer 处理中,
        ' and the order moves from Status=1 to Status=6.
        Assert.Contains("取消成功", B.Get("UserCenter/LineOrderList.aspx?act=close&id=" & Id))
        Assert.Contains("只有处理中的订单才能取消", B.Get("UserCenter/LineOrderList.aspx?act=close&id=" & Id))
        Assert.DoesNotContain("OrderView.aspx?id=" & Id & """", B.Get("UserCenter/LineOrderList.aspx?Status=1"))
        Assert.Contains("OrderView.aspx?id=" & Id & """", B.Get("UserCenter/LineOrderList.aspx?Status=6"))
        Assert.Contains("已取消", B.Get("Line/OrderView.aspx?id=" & Id))
    End Sub

    <Fact>
    Public Sub AMemberReviewsATourAndSeesItPublished()
        Browser.EnsureGenerated()
        Dim T As String = Tag(), Line As Integer = NewLine("点评" & T, 1999, 999, "天天发团")
        Dim Admin As New Browser()
        Admin.SignInAdmin()
        ' Adds a line impression through the back office. It lands in BV_OtherCategory with T_Type
        ' 7 and is found by its tagged name.
        Admin.Post("Admin_LineImpression.aspx?act=add", "", "CountRows", "0", "Name_0", "导游好" & T)
        Dim Impression As String = Field("Select T_ID From [BV_OtherCategory] Where T_Type=7 And T_Name='导游好" & T & "'")
        Dim Name As String = NewMember(), B As Browser = Signed(Name)
        ' Books one adult and no children three days ahead; the review page refuses the order in
        ' its new state.
        Dim Id As Integer = Book(Name, Line, Date.Today.AddDays(3), 1, 0, Traveller(1, "李四", IdCard))
        Assert.Contains("入住后才能点评", B.Get("UserCenter/LineReviews.aspx?Id=" & Id))
        ' The order edit form is fetched so Post can resubmit it with O_Mark 3.
        Dim Html As String = Admin.Get("Admin_LineOrderEdit.aspx?Id=" & Id)
        Admin.Post("Admin_LineOrderEdit.aspx?Id=" & Id, Html, "O_Mark", "3", "Button1", "保存") ' the tour has left
        ' At Status=3 the order list offers the review link.
        Assert.Contains("LineReviews.aspx?Id=" & Id & """", B.Get("UserCenter/LineOrderList.aspx?Status=3"))
        Html = B.Get("UserCenter/LineReviews.aspx?Id=" & Id)
        ' The review form offers the tagged impression and a picture upload for lines.
        Assert.Contains("name=""R_Impression"" value=""" & Impression & """", Html) : Assert.Contains("/Upload.aspx?t=line&r=", Html)
        Dim Text As String = "行程安排合理，导游讲解细致" & T
        ' The ratings 5, 5, 4 and 4 sum to the 18 later read from O_R_Count.
        Dim Review() As String = {"R_Rating_0", "5", "R_Rating_1", "5", "R_Rating_2", "4", "R_Rating_3", "4", "R_Impression", Impression, "R_Text", Text}
        ' This post appends a second R_Text of 太短 after the good one, and it is refused with 非法提交.
        Assert.Contains("非法提交", B.Post("UserCenter/LineReviews.aspx?act=save&Id=" & Id, Html, Review.Concat({"R_Text", "太短"}).ToArray()))
        Assert.Contains("恭喜您提交成功", B.Post("UserCenter/LineReviews.aspx?act=save&Id=" & Id, Html, Review))
        ' After saving, O_Mark is 4, the impression is stored as ",id," and O_R_Count is 5 + 5 + 4
        ' + 4 = 18.
        Assert.Equal("4|," & Impression & ",|18", Field("Select Cast(O_Mark as nvarchar)+'|'+O_R_Impression+'|'+Cast(O_R_Count as nvarchar) From [BV_LineOrder] Where O_ID=" & Id))
        ' Posting the same review again is refused, since the order is no longer at mark 3.
        Assert.Contains("入住后才能点评", B.Post("UserCenter/LineReviews.aspx?act=save&Id=" & Id, Html, Review))
        Assert.Contains(Text, B.Get("UserCenter/LineReviewsList.aspx"))
        Assert.DoesNotContain(Text, B.Get("Line/Reviews.aspx?ID=" & Line))
        Html = Admin.Get("Admin_LineReviews.aspx?id=" & Id)
        ' Finds the audit form's checkbox (R_Impression$ plus an index) that carries this
        ' impression's id, so the approval post ticks it.
        Dim Tick As String = Regex.Match(Html, "name=""(R_Impression\$\d+)""[^>]*value=""" & Impression & """").Groups(1).Value
        Assert.Contains("审核成功", Admin.Post("Admin_LineReviews.aspx?id=" & Id, Html, Tick, Impression, "R_Text", Text, "Submit1", "审核通过并发布"))
        Html = B.Get("Line/Reviews.aspx?ID=" & Line)
        ' Once approved, the review shows on the public page with the member's name.
        Assert.Contains(Text, Html) : Assert.Contains(Name, Html)
    End Sub

    <Fact>
    Public Sub AnOrderChargesAdultAndChildPricesAndKeepsTheTravellerList()
        Dim Name As String = NewMember(), Day As Date = Date.Today.AddDays(20)
        ' A special price of 1 and 1 applies only on the day after Day. Booking on Day must
        ' therefore charge full prices.
        Dim Line As Integer = NewLine("亲子" & Tag(), 12000, 9999, "天天发团", Day.AddDays(1).Month & "-" & Day.AddDays(1).Day & ":1:1")
        Dim Kids As New List(Of String()) ' a child's ID card is not asked for
        ' Adds seven children, numbered 2 to 8. "一二三四五六七八"(i - 1) picks the i-th character, so i =
        ' 2 gives 王小二. Even i sends 女 and odd i sends "?"; each child also sends IdCard.
        For i As Integer = 2 To 8
            Kids.Add({"o_realname_" & i, "王小" & "一二三四五六七八"(i - 1), "o_sex_" & i, If(i Mod 2 = 0, "女", "?"), "o_ischildren_" & i, "1", "o_idcard_" & i, IdCard})
        Next
        ' A child bonus of 10000 makes the children's share of the bonus total easy to see.
        DbHelper.ExecuteNonQuery("UpDate [BV_Line] Set L_ChildrenBonus=10000 Where L_ID=" & Line)
        Dim Id As Integer = Book(Name, Line, Day, 1, 7, {Traveller(1, "王大", IdCard)}.Concat(Kids).ToArray())
        Assert.True(Id > 0)
        Dim Order As DataRow = LineOrder.GetData(Id, "O_FeesCount,O_BonusCount,O_Visitor").Rows(0)
        ' 12000 + 7 × 9999 = 81993.
        Assert.Equal(12000 + 7 * 9999, CInt(Order("O_FeesCount"))) ' the next day's special price doesn't apply
        ' The adult's bonus of 20 plus 7 × 10000 gives 70020.
        Assert.Equal(20 + 7 * 10000, CInt(Order("O_BonusCount")))
        ' O_Visitor holds one "name,sex,card" entry per traveller, separated by |.
        Dim Visitors() As String = Split(Order("O_Visitor"), "|")
        Assert.Equal(8, Visitors.Length)
        Assert.Equal("王大,男," & IdCard, Visitors(0))
        Assert.Equal("王小二,女,", Visitors(1)) ' a child's ID card is not kept
        Assert.Equal("王小三,女,", Visitors(2)) ' anything but 男 is 女
    End Sub

    <Fact>
    Public Sub ABookingIsRefusedOffTheLinesDatesOrWithABadTravellerAndNothingIsStored()
        Dim Name As String = NewMember(), Y As Integer = Date.Today.Year + 1
        Dim Tuesday As Date = New Date(Y, 6, 1)
        ' Steps from June 1 of next year to its first Tuesday, a day the "一,三" line doesn't leave.
        Do While Tuesday.DayOfWeek <> DayOfWeek.Tuesday : Tuesday = Tuesday.AddDays(1) : Loop
        Dim Adult() As String = Traveller(1, "张三", IdCard)
        ' Each line here leaves on listed days only: month-days, weekdays or days of the month.
        ' Booking a day off those lists returns 0.
        Assert.Equal(0, Book(Name, NewLine("十月" & Tag(), 100, 50, "10-1,10-15"), New Date(Y, 10, 2), 1, 0, Adult))
        Assert.Equal(0, Book(Name, NewLine("周一三" & Tag(), 100, 50, "一,三"), Tuesday, 1, 0, Adult))
        Assert.Equal(0, Book(Name, NewLine("每月" & Tag(), 100, 50, "1,15"), New Date(Y, 6, 2), 1, 0, Adult))
        Dim Daily As Integer = NewLine("天天" & Tag(), 100, 50, "天天发团")
        Assert.Equal(0, Book(Name, Daily, Date.Today, 1, 0, Adult)) ' not before tomorrow
        Assert.Equal(0, Book(Name, Daily, Date.Today.AddDays(5), 0, 1, Traveller(1, "张小宝"))) ' no adult
        Assert.Equal(0, Book(Name, Daily, Date.Today.AddDays(5), 1, 1, Adult, Traveller(2, "x1"))) ' not a name
        Assert.Equal(0, Book(Name, Daily, Date.Today.AddDays(5), 2, 0, Adult, {"o_realname_2", "李四", "o_ischildren_2", "0", "o_idcard_2", ""})) ' an adult without ID card
        ' The zero count shows no refused booking left an order row for this member.
        Assert.Equal("0", Field("Select Count(*) From [BV_LineOrder] Where O_UserId=(Select U_ID From [BV_User] Where U_Name='" & Name & "')"))
    End Sub
End Class
