Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web

''' <summary>
''' Shared routines for hotel orders: booking, counting, loading, cancelling, changing status and
''' deleting. Each write that can change the new-order list removes the cache entry named by the
''' TECacheName app setting plus "_hotelneworder".
''' </summary>
Public Class HotelOrder
    ''' <summary>
    ''' Books room RId for the logged-in user from the posted form and returns the new O_ID. It
    ''' returns 0 when the login, date, contact, user, room or price checks fail.
    ''' </summary>
    Public Shared Function Add(ByVal RId As Integer) As Integer
        If Member.CheckLogin = 0 Then Return 0
        ' IDENT_CURRENT returns the last identity issued for the order table, so this counts ids
        ' handed out, not rows still present. Past 20 the response is ended with a message rather
        ' than returning a value.
        If Val(DbHelpers.DbHelper.ExecuteScalar(CommandType.Text, "SELECT IDENT_CURRENT('" & TablePrefix & "HotelOrder')")) > 20 Then
            HttpContext.Current.Response.Write("已达免费版订单数量上限!")
            HttpContext.Current.Response.End()
        End If
        Dim Tm1 As String = FilterStr(HttpContext.Current.Request.Form("Tm1"), False)
        Dim Tm2 As String = FilterStr(HttpContext.Current.Request.Form("Tm2"), False)
        Dim rooms As UInt16 = Val(HttpContext.Current.Request.Form("Rooms")), ComeNames As String = FilterStr(HttpContext.Current.Request.Form("ComeNames"), False), Mobile As String = FilterStr(HttpContext.Current.Request.Form("Mobile"), False), Email As String = FilterStr(HttpContext.Current.Request.Form("Email"), False), Contact As String = FilterStr(HttpContext.Current.Request.Form("Contact"), False), OText As String = FilterStr(HttpContext.Current.Request.Form("OText"), False)
        If Not IsDate(Tm1) OrElse Not IsDate(Tm2) Then Return 0
        ' Check-in is cut to a date-only string so an arrival time can be appended to it below.
        Tm1 = CDate(Tm1).ToString("yyyy-MM-dd")
        ' Tm4 is the day after check-in, used by the options that fall after midnight; it is
        ' reused as scratch text in the price loop.
        Dim Tm4 As String = DateAdd(DateInterval.Day, 1, CDate(Tm1)).ToString("yyyy-MM-dd"), Tm5 As String, ArrivelatetimeOption As Double = Val(HttpContext.Current.Request.Form("Arrivelatetime"))
        ' Options 1 to 14 give 10:00 to 23:00 on check-in day, and 15 gives 23:59. Options 16 to
        ' 20 give 02:00 to 06:00 the next day. Anything else, including a missing field that Val
        ' reads as 0, gives 9:00.
        If ArrivelatetimeOption = 1 Then
            Tm5 = Tm1 & " 10:00"
        ElseIf ArrivelatetimeOption = 2 Then
            Tm5 = Tm1 & " 11:00"
        ElseIf ArrivelatetimeOption = 3 Then
            Tm5 = Tm1 & " 12:00"
        ElseIf ArrivelatetimeOption = 4 Then
            Tm5 = Tm1 & " 13:00"
        ElseIf ArrivelatetimeOption = 5 Then
            Tm5 = Tm1 & " 14:00"
        ElseIf ArrivelatetimeOption = 6 Then
            Tm5 = Tm1 & " 15:00"
        ElseIf ArrivelatetimeOption = 7 Then
            Tm5 = Tm1 & " 16:00"
        ElseIf ArrivelatetimeOption = 8 Then
            Tm5 = Tm1 & " 17:00"
        ElseIf ArrivelatetimeOption = 9 Then
            Tm5 = Tm1 & " 18:00"
        ElseIf ArrivelatetimeOption = 10 Then
            Tm5 = Tm1 & " 19:00"
        ElseIf ArrivelatetimeOption = 11 Then
            Tm5 = Tm1 & " 20:00"
        ElseIf ArrivelatetimeOption = 12 Then
            Tm5 = Tm1 & " 21:00"
        ElseIf ArrivelatetimeOption = 13 Then
            Tm5 = Tm1 & " 22:00"
        ElseIf ArrivelatetimeOption = 14 Then
            Tm5 = Tm1 & " 23:00"
        ElseIf ArrivelatetimeOption = 15 Then
            Tm5 = Tm1 & " 23:59"
        ElseIf ArrivelatetimeOption = 16 Then
            Tm5 = Tm4 & " 02:00"
        ElseIf ArrivelatetimeOption = 17 Then
            Tm5 = Tm4 & " 03:00"
        ElseIf ArrivelatetimeOption = 18 Then
            Tm5 = Tm4 & " 04:00"
        ElseIf ArrivelatetimeOption = 19 Then
            Tm5 = Tm4 & " 05:00"
        ElseIf ArrivelatetimeOption = 20 Then
            Tm5 = Tm4 & " 06:00"
        Else
            Tm5 = Tm1 & " 9:00"
        End If
        ' Days counts nights: a check-in on the 3rd and check-out on the 5th gives 2.
        Dim UID As Integer = Val(GetSession("UserID")), StartDate As DateTime = Tm1, StopDate As DateTime = Tm2, Days As Integer = DateDiff(DateInterval.Day, StartDate, StopDate)
        ' Rejects a stay of less than one night, a check-in before today, and an arrival earlier
        ' than check-in.
        If Days < 1 OrElse DateDiff(DateInterval.Day, Date.Today, StartDate) < 0 OrElse CType(Tm5, DateTime) < StartDate Then Return 0
        ' Email is optional but must match its pattern when given; mobile and contact name are
        ' always tested.
        If Mobile.Length = 0 OrElse rooms < 1 OrElse ComeNames = "" OrElse Not ReTest(Mobile, "mobile") OrElse Not ReTest(Contact, "realname") OrElse (Email <> "" AndAlso Not ReTest(Email, "email")) Then Return 0
        ' ExecuteScalar gives Nothing when no row matches, which Convert.ToInt32 turns into 0, so
        ' a session id with no User row is refused.
        If Convert.ToInt32(DbHelpers.DbHelper.ExecuteScalar(CommandType.Text, "Select U_ID From [" & TablePrefix & "User] Where U_ID=" & UID)) = 0 Then Return 0
        Dim rsRoom As DataTable = RoomData.GetData(RId, "R_HotelID,R_Price,R_Breakfast,R_Internet,R_Bonus,R_Friday,R_Saturday,R_Weekend,R_SpecialPrice")
        If rsRoom.Rows.Count = 0 Then
            rsRoom.Clear()
            Return 0
        End If
        Dim HId As Integer = rsRoom.Rows(0)("R_HotelID"), room_price As Integer, Order_Fees As Integer, Order_Bonus As Integer, P As Integer, SpecialPrice As String
        ' Wrapping in pipes lets each "month-day:price" entry be found as "|month-day:" even when
        ' it is first or last. Month and day are unpadded, as DateTime gives them.
        SpecialPrice = "|" & rsRoom.Rows(0)("R_SpecialPrice") & "|"
        Dim WeekNum As Integer, ThisDate As DateTime, I As Integer
        ' Each night is priced on its own. A special date price wins; otherwise Friday, Saturday
        ' or Sunday (DayOfWeek 0) use their own rates, and other days keep R_Price.
        For I = 0 To Days - 1
            room_price = rsRoom.Rows(0)("R_Price")
            ThisDate = DateAdd(DateInterval.Day, I, StartDate)
            P = InStr(SpecialPrice, "|" & ThisDate.Month & "-" & ThisDate.Day & ":")
            WeekNum = ThisDate.DayOfWeek
            If P > 0 Then
                ' Tm4 takes the text after the colon. Left keeps it up to and including the next
                ' pipe, and Val reads the leading number. For "|12-24:300|1-1:400|" on 24 December
                ' this gives "300|", which is 300.
                Tm4 = Mid(SpecialPrice, InStr(P, SpecialPrice, ":") + 1)
                room_price = Val(Left(Tm4, InStr(Tm4, "|")))
            ElseIf WeekNum > 4 OrElse WeekNum < 1 Then
                If WeekNum = 5 Then
                    room_price = rsRoom.Rows(0)("R_Friday")
                ElseIf WeekNum = 6 Then
                    room_price = rsRoom.Rows(0)("R_Saturday")
                Else
                    room_price = rsRoom.Rows(0)("R_Weekend")
                End If
            End If
            Order_Fees += room_price
        Next I
        ' Bonus is R_Bonus for every night, whatever the nightly price.
        Order_Bonus = Days * rsRoom.Rows(0)("R_Bonus")
        rsRoom.Clear()
        ' A zero total means no rate was set, so no order is written.
        If Order_Fees = 0 Then Return 0
        ' Totals scale by room count: nights at 300 and 350 for 2 rooms give 1300.
        Order_Fees = Order_Fees * rooms
        Order_Bonus = Order_Bonus * rooms
        Dim OID As Integer
        ' OID is handed to the helper and then used as the new order's id by the update below and
        ' as the return value.
        DbHelpers.DbHelper.ExecuteNonQuery(OID, "Insert into [" & TablePrefix & "HotelOrder] (O_HotelID,O_RoomID,O_UserID,O_StartDate,O_StopDate,O_Rooms,O_ComeNames,O_Mobile,O_Email,O_Contact,O_Arrivelatetime,O_Text,O_FeesCount,O_BonusCount) values (" & HId & "," & RId & "," & UID & ",'" & StartDate & "','" & StopDate & "'," & rooms & ",'" & Replace(ComeNames, "'", "''") & "','" & Replace(Mobile, "'", "''") & "','" & Replace(Email, "'", "''") & "','" & Replace(Contact, "'", "''") & "','" & Replace(Tm5, "'", "''") & "','" & Replace(OText, "'", "''") & "'," & Order_Fees & "," & Order_Bonus & ")")
        ' The order number is "H", today's date as yyMMdd, then the id, so id 57 gives "H" plus
        ' six date digits plus "57".
        DbHelpers.DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "HotelOrder] Set O_Number='H" & Date.Today.ToString("yyMMdd") & OID & "' Where O_ID=" & OID)
        ' The cached new-order list is dropped so it reloads with this order.
        System.Web.HttpContext.Current.Cache.Remove(ConfigurationManager.AppSettings("TECacheName") & "_hotelneworder")
        Return OID
    End Function

    ''' <summary>
    ''' Where is raw condition text without the keyword; an empty value counts every order.
    ''' </summary>
    Public Shared Function Count(Optional ByVal Where As String = "") As Integer
        If Where <> "" Then Where = " Where " & Where
        Return Convert.ToInt32(DbHelpers.DbHelper.ExecuteScalar(CommandType.Text, "Select Count(O_ID) From [" & TablePrefix & "HotelOrder] " & Where))
    End Function

    ''' <summary>
    ''' Inner joins mean an order whose hotel or room row is missing returns no rows. An empty
    ''' ReturnFields selects every column of all three tables.
    ''' </summary>
    Public Shared Function GetData(ByVal OId As Integer, Optional ByVal ReturnFields As String = "") As DataTable
        If ReturnFields = "" Then ReturnFields = "*"
        Return DbHelpers.DbHelper.ExecuteDataset("SELECT " & ReturnFields & " FROM [" & TablePrefix & "HotelOrder] INNER JOIN [" & TablePrefix & "Hotel] ON O_HotelID=H_ID INNER JOIN [" & TablePrefix & "Room] ON O_RoomID=R_ID WHERE O_ID=" & OId).Tables(0)
    End Function

    ''' <summary>
    ''' Cancels only an existing order whose O_Mark is 0 and whose owner is UserId, setting O_Mark
    ''' to 1 with the reason. Otherwise it returns False without writing.
    ''' </summary>
    Public Shared Function UserCancel(ByVal UserId As Integer, ByVal OId As Integer, ByVal CancelReason As String) As Boolean
        Dim rsHotelOrder As DataTable = GetData(OId, "O_Mark,O_UserId")
        If rsHotelOrder.Rows.Count = 0 OrElse rsHotelOrder.Rows(0)("O_Mark") <> 0 OrElse rsHotelOrder.Rows(0)("O_UserId") <> UserId Then
            rsHotelOrder.Clear()
            Return False
        End If
        rsHotelOrder.Clear()
        DbHelpers.DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "HotelOrder] Set O_Mark=1,O_CancelReason='" & Replace(CancelReason, "'", "''") & "' Where O_Id=" & OId)
        ' The cache is cleared only when the cancelled order appears in the cached new-order list.
        If BrisaVia.BLL.WebCache.NewOrder.Hotel().Select("O_ID=" & OId).Length > 0 Then System.Web.HttpContext.Current.Cache.Remove(ConfigurationManager.AppSettings("TECacheName") & "_hotelneworder")
        Return True
    End Function

    ''' <summary>
    ''' Sets any order's status to a Mark from 0 to 5 with no owner check; a reason is stored only
    ''' for Mark 1 when one is given.
    ''' </summary>
    Public Shared Function UpDate(ByVal OId As Integer, ByVal Mark As Integer, Optional ByVal CancelReason As String = Nothing) As Boolean
        ' The old status is read first so the cache is cleared only on a real change to 1.
        Dim Ostate As UInt16 = Val(DbHelpers.DbHelper.ExecuteScalar(CommandType.Text, "Select O_Mark From [" & TablePrefix & "HotelOrder] Where O_ID=" & OId))
        Dim SQL As String = "UpDate [" & TablePrefix & "HotelOrder] Set O_Mark=" & Mark
        ' An out-of-range Mark returns False before any write, though the read above has already
        ' run.
        If Mark > 5 OrElse Mark < 0 Then Return False
        If Mark = 1 AndAlso CancelReason IsNot Nothing Then SQL = SQL & ",O_CancelReason='" & Replace(CancelReason, "'", "''") & "'"
        DbHelpers.DbHelper.ExecuteNonQuery(SQL & " Where O_Id=" & OId)
        If Ostate <> Mark AndAlso Mark = 1 AndAlso BrisaVia.BLL.WebCache.NewOrder.Hotel().Select("O_ID=" & OId).Length > 0 Then System.Web.HttpContext.Current.Cache.Remove(ConfigurationManager.AppSettings("TECacheName") & "_hotelneworder")
        Return True
    End Function
    ''' <summary>
    ''' Takes a comma-separated id list with spaces removed. Val turns a non-numeric entry into 0,
    ''' which matches no order.
    ''' </summary>
    Public Shared Sub Del(ByVal OID As String)
        Dim OIDs As String() = Split(OID.Replace(" ", ""), ",")
        Dim Id As Integer, PicIds As String = "", SetSql As String = ""
        Dim rs As DataTable, rsDR As SqlDataReader, OrderIds As String = ""
        Dim I As Integer
        For I = 0 To UBound(OIDs)
            Id = Val(OIDs(I))
            rs = DbHelpers.DbHelper.ExecuteDataset("Select O_ID,O_HotelID,O_R_Count,O_Mark From [" & TablePrefix & "HotelOrder] Where O_ID=" & Id).Tables(0)
            If rs.Rows.Count > 0 Then
                ' Ids of orders found are gathered for one cache check at the end.
                OrderIds = OrderIds & "," & Id
                '删除订单的时候判断是否评论过的，如果评论过则连同评论一起删除(以前订单删除时不删除点评，现在加上删除点评，并重新计算酒店的点评)
                If rs.Rows(0)("O_R_Count") > 0 Then
                    '修改酒店点评数，点评的图片成为无主状态
                    PicIds = ""
                    '1表示点评的图片是无主状态
                    DbHelpers.DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "HotelPic] Set P_UserId=1 Where P_Mark=1 And P_O_Id=" & Id)
                    'O_R_Count表示酒店订单是否评论
                    rsDR = DbHelpers.DbHelper.ExecuteReader(CommandType.Text, "Select P_ID From [" & TablePrefix & "HotelPic] Where P_Mark=0 And P_O_Id=" & Id)
                    ' Pictures with P_Mark=0 are collected for HotelPic.Del; those with P_Mark=1
                    ' were just reassigned to user 1 instead.
                    Do While rsDR.Read
                        PicIds = PicIds & "," & rsDR("P_ID")
                    Loop
                    ' The reader is closed before HotelPic.Del and the hotel update issue further
                    ' commands.
                    rsDR.Close()
                    If PicIds <> "" Then HotelPic.Del(PicIds.Substring(1))
                    ' Only a status-5 order has its review undone in the hotel totals. O_R_Count
                    ' is compared with the 10th and then the 11th HotelReviews values to pick the
                    ' counter; if they were 4 and 2, a score of 3 would lower H_ZhongPing.
                    If rs.Rows(0)("O_Mark") = 5 Then
                        SetSql = "H_Reviewss=H_Reviewss-1"
                        If rs.Rows(0)("O_R_Count") >= Val(WebCache.Sys.Read("HotelReviews")(9)) Then
                            SetSql = SetSql & ",H_HaoPing=H_HaoPing-1"
                        ElseIf rs.Rows(0)("O_R_Count") >= Val(WebCache.Sys.Read("HotelReviews")(10)) Then
                            SetSql = SetSql & ",H_ZhongPing=H_ZhongPing-1"
                        Else
                            SetSql = SetSql & ",H_ChaPing=H_ChaPing-1"
                        End If
                        DbHelpers.DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "Hotel] Set " & SetSql & " Where H_ID=" & rs.Rows(0)("O_HotelID"))
                    End If
                End If
                rs.Clear()
                ' The order row goes last, after its pictures and hotel counters are adjusted.
                DbHelpers.DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "HotelOrder] Where O_ID=" & Id)
            Else
                rs.Clear()
            End If
        Next I
        ' One DataTable.Select with an IN list tests all deleted ids against the cached list at
        ' once.
        If OrderIds <> "" AndAlso BrisaVia.BLL.WebCache.NewOrder.Hotel().Select("O_ID In (" & OrderIds.Substring(1) & ")").Length > 0 Then System.Web.HttpContext.Current.Cache.Remove(ConfigurationManager.AppSettings("TECacheName") & "_hotelneworder")
        OIDs = Nothing
    End Sub
End Class
