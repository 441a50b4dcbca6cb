Imports BrisaVia.DbHelpers
''' <summary>
''' Each shared method returns Visual Basic source text rather than a result. That text uses
''' Request, Response, Server, GetSession, FilterStr, WebPath, TablePrefix and Exit Sub, so it
''' compiles only inside a Sub of a page where those names are in scope, together with
''' SqlDataReader, DataTable and the data classes it calls. Several methods join fragments end to
''' end. A name declared by an earlier fragment, such as ThisID, Dr or Dt, is then read by the later
''' fragment.
''' </summary>
Public Class PageCode
    ''' <summary>
    ''' Builds the paging block used by most list methods. CountStr and ListStr are pasted in
    ''' verbatim as code, so each must be a valid expression in the page. ListStr supplies the
    ''' leading arguments of Procedure.CommonPage: field list, table source, filter and order
    ''' clause. The block then appends PageSize, PageID and RecordCount. Dr becomes the name of the
    ''' emitted SqlDataReader variable, so a caller that already has a Dr can choose another name.
    ''' </summary>
    Protected Shared Function PagerStr(ByVal PageSize As Integer, ByVal CountStr As String, ByVal ListStr As String, ByVal Dr As String) As String
        ' The page count rounds up. RecordCount 23 with PageSize 10 gives 23 Mod 10 = 3, so
        ' PageCount = 23 \ 10 + 1 = 3. Page=7 is clamped to 3, and a missing or non-numeric Page
        ' gives Val 0, which becomes 1. With RecordCount 0, PageCount stays 0 and the first test
        ' sets PageID to 1. The reader is then never assigned and stays Nothing, so the page must
        ' check RecordCount or the reader before reading rows.
        Return "Dim PageSize As Integer = " & PageSize & "'每页记录数" & vbCrLf &
            "Dim PageCount As Integer '总页数" & vbCrLf &
            "Dim RecordCount As Integer = " & CountStr & " '统计记录数" & vbCrLf &
            "If RecordCount > 0 Then '统计总页数" & vbCrLf &
            "   If RecordCount Mod PageSize = 0 Then" & vbCrLf &
            "       PageCount = RecordCount \ PageSize" & vbCrLf &
            "   Else" & vbCrLf &
            "       PageCount = RecordCount \ PageSize + 1" & vbCrLf &
            "   End If" & vbCrLf &
            "End If" & vbCrLf &
            "Dim PageID As Integer = Val(Request.QueryString(""Page"")) '当前页数" & vbCrLf &
            "If PageID < 1 Then" & vbCrLf &
            "    PageID = 1" & vbCrLf &
            "ElseIf PageID > PageCount Then" & vbCrLf &
            "    PageID = PageCount" & vbCrLf &
            "End If" & vbCrLf &
            "Dim " & Dr & " As SqlDataReader" & vbCrLf &
            "If RecordCount > 0 Then" & vbCrLf &
            "   " & Dr & " =  Procedure.CommonPage(" & ListStr & ", PageSize, PageID, RecordCount)" & vbCrLf &
            "End If"
    End Function

#Region "头条"
    ''' <summary>
    ''' Emits a news detail block. It loads one row by the Id query value and writes an error text
    ''' and stops when no row comes back. It then raises the item's popularity before anything else.
    ''' A row with a non-empty N_Url redirects there instead of being shown, so those visits are
    ''' still counted by NewsData.UpDatePopularity.
    ''' </summary>
    Public Shared Function NewsShow()
        ' The body is paged by splitting N_Text on "<hr />", one segment per page, with PageSize
        ' fixed at 1. Text containing two separators gives Tmp.Length 3, so Page=5 is clamped to 3
        ' and N_Text in the row is replaced by Tmp(2). Nothing in the emitted code writes the row
        ' back. The last call passes the row's category id together with TPId, TPath and TName to
        ' Category.NewsCategory.GetData, and those names are left declared for the page.
        Return "Dim ThisId As Integer = Val(Request.QueryString(""Id""))" & vbCrLf &
            "Dim Dt As DataTable = NewsData.GetData(ThisID)" & vbCrLf &
            "Dim Dr As DataRow" & vbCrLf &
            "If Dt.Rows.Count = 0 Then" & vbCrLf &
            "   Dt.Clear()" & vbCrLf &
            "   Response.Write(""参数错误"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dr = Dt.Rows(0)" & vbCrLf &
            "Dt = Nothing" & vbCrLf &
            "NewsData.UpDatePopularity(ThisId)" & vbCrLf &
            "If Dr(""N_Url"").ToString() <> """" Then" & vbCrLf &
            "   Dim Url As String = Dr(""N_Url"").ToString()" & vbCrLf &
            "   Dr = Nothing" & vbCrLf &
            "   Response.Redirect(Url)" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim Tmp As String() = Split(Dr(""N_Text""),""<hr />"")" & vbCrLf &
            "Dim PageSize As Integer = 1'每页记录数" & vbCrLf &
            "Dim PageCount As Integer = Tmp.Length '总页数" & vbCrLf &
            "Dim RecordCount As Integer = Tmp.Length '统计记录数" & vbCrLf &
            "Dim PageID As Integer = Val(Request.QueryString(""Page"")) '当前页数" & vbCrLf &
            "If PageID < 1 Then" & vbCrLf &
            "    PageID = 1" & vbCrLf &
            "ElseIf PageID > PageCount Then" & vbCrLf &
            "    PageID = PageCount" & vbCrLf &
            "End If" & vbCrLf &
            "Dr(""N_Text"") = Tmp(PageID - 1)" & vbCrLf &
            "Erase Tmp" & vbCrLf &
            "Dim TId, TPId As Integer" & vbCrLf &
            "Dim TName, TPath As String" & vbCrLf &
            "TId = Dr(""N_CategoryId"")" & vbCrLf &
            "Category.NewsCategory.GetData(TId, TPId, TPath, TName)"
    End Function

    ''' <summary>
    ''' Emits a paged news list filtered by category and title keyword, ordered by N_Top, then N_Tj,
    ''' N_OrderID and N_ID, all descending.
    ''' </summary>
    Public Shared Function NewsList(ByVal PageSize As Integer) As String
        ' Only an exact 0 is replaced by 10. A negative size is written into the emitted code
        ' unchanged.
        If PageSize = 0 Then
            PageSize = 10
        End If
        ' Each condition is appended with a leading " And ", and Mid(Where, 5) then removes the
        ' first four characters while keeping one space. For example, " And N_Title Like '%x%'"
        ' becomes " N_Title Like '%x%'". The category test is a prefix match on N_CategoryPath, so
        ' rows whose path starts with the selected category's path, including deeper levels, are
        ' kept. It is added only when TID > 0. The same Where string feeds both NewsData.Count and
        ' the page query, so the count and the rows agree.
        Return "Dim TID, TPID As Integer" & vbCrLf &
            "Dim TName, TPath, Key, Where As String" & vbCrLf &
            "TID = Val(Request.QueryString(""TID""))" & vbCrLf &
            "Category.NewsCategory.GetData(TID, TPID, TPath, TName)" & vbCrLf &
            "Key = FilterStr(Request.QueryString(""Key""))" & vbCrLf &
            "'拼写条件与排序" & vbCrLf &
            "Where = """"" & vbCrLf &
            "If TID > 0 Then '当前分类" & vbCrLf &
            "    Where &= "" And N_CategoryPath Like '"" & TPath & ""%'""" & vbCrLf &
            "End If" & vbCrLf &
            "If Key <> """" Then" & vbCrLf &
            "    Where &= "" And N_Title Like '%"" & Key & ""%'""" & vbCrLf &
            "End If" & vbCrLf &
            "If Where <> """" Then" & vbCrLf &
            "    Where = Mid(Where, 5)" & vbCrLf &
            "End If" & vbCrLf &
            PagerStr(PageSize, "NewsData.Count(Where)", """N_ID,N_Title,N_AddDate,N_Top,N_Tj,N_OrderID"", ""["" & TablePrefix & ""News]"", Where, ""Order By N_Top Desc,N_Tj Desc,N_OrderID Desc,N_ID Desc""", "Dr")
    End Function
#End Region

#Region "头条点评"
    ''' <summary>
    ''' Emits a review handler plus a paged review list for one news item. On act=save,
    ''' NewsReviews.Add returns an empty string on success; otherwise its message is shown in an
    ''' alert before going back. On success the browser returns to the referring page, whose address
    ''' is run through JavaScriptStringEncode because it sits inside a quoted location string. Both
    ''' save outcomes end the Sub, so the list is built only on other requests.
    ''' </summary>
    Public Shared Function NewsReviews(ByVal PageSize As Integer) As String
        ' Only an exact 0 falls back to 10.
        If PageSize = 0 Then
            PageSize = 10
        End If
        ' Reviews are joined to the user table so U_Name can be shown, newest R_ID first. The
        ' count and the list share the condition R_NewsId = ThisId.
        Return "Dim ThisId As Integer = Val(Request.QueryString(""Id""))" & vbCrLf &
            "If FilterStr(Request.QueryString(""act"")) = ""save"" Then" & vbCrLf &
            "   Dim R_Text As String = FilterStr(Request.Form(""R_Text""), True)" & vbCrLf &
            "   Dim Tmp As String = NewsReviews.Add(ThisId, R_Text)" & vbCrLf &
            "   If Tmp <> """" Then" & vbCrLf &
            "       Response.Write(""<script>alert('"" & Tmp & ""');history.go(-1);</"" & ""script>"")" & vbCrLf &
            "       Exit Sub" & vbCrLf &
            "   End If" & vbCrLf &
            "   Response.Write(""<script>alert('恭喜您！点评成功!');location='"" & System.Web.HttpUtility.JavaScriptStringEncode(Request.ServerVariables(""HTTP_REFERER"")) & ""';</"" & ""script>"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            PagerStr(PageSize, "NewsReviews.Count(""R_NewsId="" & ThisId)", """R_Text,R_AddDate,R_ID,U_ID,U_Name"", ""["" & TablePrefix & ""NewsReviews] INNER JOIN ["" & TablePrefix & ""User] On R_UserID=U_ID"", ""R_NewsId="" & ThisId, ""Order By R_ID Desc""", "Dr")
    End Function
#End Region

#Region "忘记密码"
    ''' <summary>
    ''' Emits a three-step password recovery handler driven by the lowercased act query value. The
    ''' reset code is read from the query string and, when empty there, from the posted form, so it
    ''' can arrive either way. Each recognised act ends the Sub; any other act falls through and the
    ''' page renders normally.
    ''' </summary>
    Public Shared Function ForgetPwd() As Object
        ' For "send", the captcha is checked first. Member.ForgetPwdSend then returns the user id.
        ' Type 0 alerts that the password went to the registered email; any other Type moves to
        ' ForgetPwd.aspx with that id. Type is converted by CUShort before the Try, so a value
        ' outside 0 to 65535 raises OverflowException, which the BrisaViaException catch does not
        ' handle. "edit" passes id, code and new password to Member.ForgetPwdUpDate. "forget"
        ' verifies id and code with Member.ForgetPwdCheck and, on success, reloads with both in
        ' the query string.
        Return "Dim Code As String = FilterStr(Request.QueryString(""Code""))" & vbCrLf &
            "Dim UserId As Integer = Val(Request.QueryString(""Id""))" & vbCrLf &
            "Dim act As String = FilterStr(Request.QueryString(""act"")).ToLower" & vbCrLf &
            "Dim msg As String = """"" & vbCrLf &
            "If Code = """" Then" & vbCrLf &
            "   Code = FilterStr(Request.Form(""Code""))" & vbCrLf &
            "End If" & vbCrLf &
            "If act=""send"" Then" & vbCrLf &
            "   Dim T As UShort = CUShort(Val(Request.Form(""Type"")))" & vbCrLf &
            "   If Not CheckCode(FilterStr(Request.Form(""Proof"")).ToLower) Then" & vbCrLf &
            "       Response.Write(""<script>alert('验证码错误!');history.go(-1);</"" & ""script>"")" & vbCrLf &
            "       Exit Sub" & vbCrLf &
            "   End If" & vbCrLf &
            "   Try" & vbCrLf &
            "       UserId = Member.ForgetPwdSend(T, FilterStr(Request.Form(""EmailMobile"")))" & vbCrLf &
            "       If T = 0 Then" & vbCrLf &
            "           Response.Write(""<script>alert('您的密码已经发送到您注册时的邮箱，请查收！');location='"" & WebPath & ""UserCenter/';</"" & ""script>"")" & vbCrLf &
            "       Else" & vbCrLf &
            "           Response.Write(""<script>location='"" & WebPath & ""UserCenter/ForgetPwd.aspx?id="" & UserId & ""';</"" & ""script>"")" & vbCrLf &
            "       End If" & vbCrLf &
            "   Catch ex As BrisaViaException" & vbCrLf &
            "       Response.Write(""<script>alert('"" & ex.ErrorMessage & ""!');history.go(-1);</"" & ""script>"")" & vbCrLf &
            "   End Try" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "ElseIf act=""edit"" Then" & vbCrLf &
            "   Try" & vbCrLf &
            "       Member.ForgetPwdUpDate(UserId,Code,FilterStr(Request.Form(""U_Pass"")))" & vbCrLf &
            "       Response.Write(""<script>location='"" & WebPath & ""UserCenter/';</"" & ""script>"")" & vbCrLf &
            "   Catch ex As BrisaViaException" & vbCrLf &
            "       Response.Write(""<script>alert('"" & ex.ErrorMessage & ""!');history.go(-1);</"" & ""script>"")" & vbCrLf &
            "   End Try" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "ElseIf act=""forget"" Then" & vbCrLf &
            "   If Member.ForgetPwdCheck(UserId, Code) Then" & vbCrLf &
            "       Response.Write(""<script>location='"" & WebPath & ""UserCenter/ForgetPwd.aspx?id="" & UserId & ""&Code="" & Code & "" ';</"" & ""script>"")" & vbCrLf &
            "   Else" & vbCrLf &
            "       Response.Write(""<script>alert('验证码错误!');history.go(-1);</"" & ""script>"")" & vbCrLf &
            "   End If" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If"
    End Function
#End Region

#Region "用户注册"
    ''' <summary>
    ''' Emits the registration handler. When Member.RegSwitch is "0", it writes Member.RegClose and
    ''' stops before anything else. On act=save, a BrisaViaException from Member.Reg is shown as an
    ''' alert and ends the Sub before any redirect.
    ''' </summary>
    Public Shared Function Reg()
        ' The return target PageUrl is URL-decoded first, then resolved against Request.Url with
        ' Uri.TryCreate. Only an http or https result is kept, stored as AbsoluteUri. A relative
        ' value such as /Hotel/Show.aspx?id=3 therefore becomes an absolute address on the current
        ' host. A value that fails to parse or uses another scheme, such as mailto:, is cleared,
        ' and the user is then sent to WebPath & "UserCenter/". The kept address is passed through
        ' JavaScriptStringEncode because it is placed inside a quoted script string.
        Return "If Member.RegSwitch = ""0"" Then '关闭注册" & vbCrLf &
            "   Response.Write(Member.RegClose)" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim PageUrl As String = """"" & vbCrLf &
            "If Not Request.QueryString(""PageUrl"") Is Nothing Then" & vbCrLf &
            "    PageUrl = Server.UrlDecode(Request.QueryString(""PageUrl""))" & vbCrLf &
            "End If" & vbCrLf &
            "If FilterStr(Request.QueryString(""act"")) = ""save"" Then" & vbCrLf &
            "   Try" & vbCrLf &
            "       Member.Reg()" & vbCrLf &
            "   Catch ex As BrisaViaException" & vbCrLf &
            "       Response.Write(""<script>alert('"" & ex.ErrorMessage & ""!');history.go(-1);</"" & ""script>"")" & vbCrLf &
            "       Exit Sub" & vbCrLf &
            "   End Try" & vbCrLf &
            "   If PageUrl.length>0 Then" & vbCrLf &
            "       Dim PageUri As Uri = Nothing" & vbCrLf &
            "       If Uri.TryCreate(Request.Url, PageUrl, PageUri) AndAlso (PageUri.Scheme = Uri.UriSchemeHttp OrElse PageUri.Scheme = Uri.UriSchemeHttps) Then" & vbCrLf &
            "           PageUrl = PageUri.AbsoluteUri" & vbCrLf &
            "       Else" & vbCrLf &
            "           PageUrl = """"" & vbCrLf &
            "       End If" & vbCrLf &
            "   End If" & vbCrLf &
            "   If PageUrl.length>0 Then" & vbCrLf &
            "       Response.Write(""<script>alert('恭喜您注册成功!');location='"" & System.Web.HttpUtility.JavaScriptStringEncode(PageUrl) & ""';</"" & ""script>"")" & vbCrLf &
            "   Else" & vbCrLf &
            "       Response.Write(""<script>alert('恭喜您注册成功!');location='"" & WebPath & ""UserCenter/';</"" & ""script>"")" & vbCrLf &
            "   End If" & vbCrLf &
            "End If"
    End Function
#End Region

#Region "提现记录"
    ''' <summary>
    ''' Emits the logged-in user's withdrawal history, newest W_ID first.
    ''' </summary>
    Public Shared Function UserWithdrawList(ByVal PageSize As Integer) As String
        ' Any size below 1, including negatives, becomes 10.
        If PageSize < 1 Then
            PageSize = 10
        End If
        ' When Member.CheckLogin returns 0, the browser goes to Login.aspx and the Sub ends before
        ' any query runs. The count and the list both filter on W_UserID equal to the session
        ' UserID, so RecordCount matches the rows paged.
        Return "If Member.CheckLogin = 0 Then" & vbCrLf &
            "   Response.Write(""<script>location='Login.aspx';</"" & ""script>"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            PagerStr(PageSize, "WithdrawData.Count(""W_UserID="" & Val(GetSession(""UserID"")))", """W_ID,W_Money,W_Date,W_Mark,W_KardName,W_KardID,W_RejectReason"", ""["" & TablePrefix & ""Withdraw] "", ""W_UserID="" & Val(GetSession(""UserID"")), "" Order By W_ID Desc""", "Dr")
    End Function
#End Region

#Region "用户留言"
    ''' <summary>
    ''' Emits the logged-in user's message list.
    ''' </summary>
    Public Shared Function UserMessageList(ByVal PageSize As Integer) As String
        If PageSize < 1 Then
            PageSize = 10
        End If
        ' The filter is "M_UserId=1 Or M_UserID=" plus the session id. Rows whose M_UserId is 1
        ' are therefore listed for every user, alongside the user's own rows. Ordering is
        ' ascending by M_OrderId, then newest M_ID within equal order values.
        Return "If Member.CheckLogin = 0 Then" & vbCrLf &
            "   Response.Write(""<script>location='Login.aspx';</"" & ""script>"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            PagerStr(PageSize, "Message.Count(""M_UserId=1 Or M_UserID="" & Val(GetSession(""UserID"")))", """M_ID,M_Title,M_Date,M_UserID,M_OrderId"", ""["" & TablePrefix & ""Message] "", ""M_UserId=1 Or M_UserID="" & Val(GetSession(""UserID"")), "" Order By M_OrderId,M_ID Desc""", "Dr")
    End Function

    ''' <summary>
    ''' Emits a single-message view for the logged-in user.
    ''' </summary>
    Public Shared Function UserViewMessage() As String
        ' Message.GetData receives both the message id and the session user id. An empty result
        ' disposes the table, writes an error and stops. Otherwise Dt stays open for the page to
        ' read.
        Return "If Member.CheckLogin = 0 Then" & vbCrLf &
            "   Response.Write(""<script>location='Login.aspx';</"" & ""script>"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim ThisId As Integer = Val(Request.QueryString(""Id""))" & vbCrLf &
            "Dim Dt As DataTable = Message.GetData(ThisId,Val(GetSession(""UserID"")))" & vbCrLf &
            "If Dt.Rows.Count = 0 Then" & vbCrLf &
            "    Dt.Dispose()" & vbCrLf &
            "    Response.Write(""参数错误！"")" & vbCrLf &
            "    Exit Sub" & vbCrLf &
            "End If"
    End Function
#End Region

#Region "酒店列表"
    ''' <summary>
    ''' Emits a hotel search with city, category, price, amenity, brand and keyword filters plus a
    ''' selectable sort. The resulting stay dates are also saved to cookies.
    ''' </summary>
    Public Shared Function HotelList(ByVal PageSize As Integer) As String
        ' Only an exact 0 becomes 3. A negative size passes through to the emitted code.
        If PageSize = 0 Then
            PageSize = 3
        End If
        ' Stay dates fall back in order: the query value, then the tm1/tm2 cookie, then today for
        ' Tm1 and Tm1 plus one day for Tm2. A Tm2 not at least one day after Tm1 is reset to Tm1
        ' plus one day. Both dates are written back so later pages and HotelBooking see them.
        ' Price bounds are inclusive for whole numbers: P1=200 adds H_MinPrice > 199 and P2=500
        ' adds H_MaxPrice<501. An amenity filter is added only when its flag is exactly 1. OrderId
        ' 2 yields "Order By H_MinPrice Asc,H_Tj Desc,H_OrderID Desc,H_ID Desc". Any value other
        ' than 1 or 2 keeps only the default keys.
        Return "Dim CID, TID, P1, P2, Internet, Airbus, Restaurants, Swimming, Parking, Fitness, BrandId, OrderId As Integer" & vbCrLf &
            "Dim CName, Key, Tm1, Tm2 As String" & vbCrLf &
            "CID = Val(Request.QueryString(""CID""))" & vbCrLf &
            "TID = Val(Request.QueryString(""TID""))" & vbCrLf &
            "Category.City.GetData(CID, CName)" & vbCrLf &
            "Category.HotelCategory.GetData(TID)" & vbCrLf &
            "Key = FilterStr(Request.QueryString(""Key""))" & vbCrLf &
            "Tm1 = FilterStr(Request.QueryString(""Tm1""))" & vbCrLf &
            "Tm2 = FilterStr(Request.QueryString(""Tm2""))" & vbCrLf &
            "P1 = Val(Request.QueryString(""P1""))" & vbCrLf &
            "P2 = Val(Request.QueryString(""P2""))" & vbCrLf &
            "Internet = Val(Request.QueryString(""i""))" & vbCrLf &
            "Airbus = Val(Request.QueryString(""a""))" & vbCrLf &
            "Restaurants = Val(Request.QueryString(""r""))" & vbCrLf &
            "Swimming = Val(Request.QueryString(""s""))" & vbCrLf &
            "Parking = Val(Request.QueryString(""p""))" & vbCrLf &
            "Fitness = Val(Request.QueryString(""f""))" & vbCrLf &
            "BrandId = Val(Request.QueryString(""b""))" & vbCrLf &
            "OrderId = Val(Request.QueryString(""o""))" & vbCrLf &
            "If Not IsDate(Tm1) Then" & vbCrLf &
            "    Tm1 = GetCookies(""tm1"")" & vbCrLf &
            "    If Not IsDate(Tm1) Then" & vbCrLf &
            "    Tm1 = Date.Today" & vbCrLf &
            "    End If" & vbCrLf &
            "End If" & vbCrLf &
            "If Not IsDate(Tm2) Then" & vbCrLf &
            "    Tm2 = GetCookies(""tm2"")" & vbCrLf &
            "    If Not IsDate(Tm2) Then" & vbCrLf &
            "    Tm2 = DateAdd(DateInterval.Day, 1, CDate(Tm1))" & vbCrLf &
            "    End If" & vbCrLf &
            "End If" & vbCrLf &
            "If DateDiff(DateInterval.Day, CDate(Tm1), CDate(Tm2)) < 1 Then" & vbCrLf &
            "    Tm2 = DateAdd(DateInterval.Day, 1, CDate(Tm1))" & vbCrLf &
            "End If" & vbCrLf &
            "SetCookies(""tm1"", Tm1)" & vbCrLf &
            "SetCookies(""tm2"", Tm2)" & vbCrLf &
            "'拼写条件与排序" & vbCrLf &
            "Dim Where = """", OrderBy As String" & vbCrLf &
            "If CID > 0 Then" & vbCrLf &
            "    Where &= "" And H_CityId="" & CID" & vbCrLf &
            "End If" & vbCrLf &
            "If TID > 0 Then '当前分类" & vbCrLf &
            "    Where &= "" And H_CategoryId="" & TID" & vbCrLf &
            "End If" & vbCrLf &
            "If P1 > 0 Then" & vbCrLf &
            "   Where &= "" And H_MinPrice > "" & P1 - 1" & vbCrLf &
            "End If" & vbCrLf &
            "If P2 > 0 Then" & vbCrLf &
            "    Where &= "" And H_MaxPrice<"" & P2 + 1" & vbCrLf &
            "End If" & vbCrLf &
            "If Internet = 1 Then" & vbCrLf &
            "    Where &= "" And H_Internet = "" & Internet" & vbCrLf &
            "End If" & vbCrLf &
            "If Airbus = 1 Then" & vbCrLf &
            "    Where &= "" And H_Airbus="" & Airbus" & vbCrLf &
            "End If" & vbCrLf &
            "If Restaurants = 1 Then" & vbCrLf &
            "    Where &= "" And H_Restaurants="" & Restaurants" & vbCrLf &
            "End If" & vbCrLf &
            "If Swimming = 1 Then" & vbCrLf &
            "    Where &= "" And H_Swimming="" & Swimming" & vbCrLf &
            "End If" & vbCrLf &
            "If Parking = 1 Then" & vbCrLf &
            "    Where &= "" And H_Parking="" & Parking" & vbCrLf &
            "End If" & vbCrLf &
            "If Fitness = 1 Then" & vbCrLf &
            "    Where &= "" And H_Fitness="" & Fitness" & vbCrLf &
            "End If" & vbCrLf &
            "If BrandId > 0 Then" & vbCrLf &
            "    Where &= "" And H_BrandId="" & BrandId" & vbCrLf &
            "End If" & vbCrLf &
            "If Key <> """" Then" & vbCrLf &
            "   Where &= "" And H_Name Like '%"" & Key & ""%'""" & vbCrLf &
            "End If" & vbCrLf &
            "If Where <> """" Then" & vbCrLf &
            "    Where = Mid(Where, 5)" & vbCrLf &
            "End If" & vbCrLf &
            "OrderBy = ""Order By """ & vbCrLf &
            "Select Case OrderId" & vbCrLf &
            "    Case 1" & vbCrLf &
            "        OrderBy &= ""H_MinBonus Desc,""" & vbCrLf &
            "    Case 2" & vbCrLf &
            "        OrderBy &= ""H_MinPrice Asc,""" & vbCrLf &
            "End Select" & vbCrLf &
            "OrderBy &= ""H_Tj Desc,H_OrderID Desc,H_ID Desc""" & vbCrLf &
            PagerStr(PageSize, "HotelData.Count(Where)", """H_ID,H_Name,H_Add,H_Text,H_PreviewPic,H_Restaurants,H_Swimming,H_Fitness,H_Airbus,H_Internet,H_Parking,H_Tj,T_Pic,T_Name,H_OpeningDate,H_MinBonus,H_MinPrice,H_Reviewss,H_OrderID"", ""["" & TablePrefix & ""Hotel] INNER JOIN ["" & TablePrefix & ""HotelCategory] ON H_CategoryID=T_ID"", Where, OrderBy", "Dr")
    End Function

    ''' <summary>
    ''' Emits the hotel detail loader. It reads ThisID from the ID query value, stops with an error
    ''' text when no row exists, and leaves the row in Dr. HotelPic, HotelReviews and HotelQuestions
    ''' put this text first and then read ThisID and Dr, so they name their own reader Dr1 to avoid
    ''' a second declaration of Dr.
    ''' </summary>
    Public Shared Function HotelShow() As String
        Return "Dim ThisID As Integer = Val(Request.QueryString(""ID""))" & vbCrLf &
            "Dim Dt As DataTable = HotelData.GetData(ThisID)" & vbCrLf &
            "Dim Dr As DataRow" & vbCrLf &
            "If Dt.Rows.Count = 0 Then" & vbCrLf &
            "   Dt.Clear()" & vbCrLf &
            "   Response.Write(""参数错误"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dr = Dt.Rows(0)" & vbCrLf &
            "Dt = Nothing"
    End Function
#End Region

#Region "酒店图片"
    ''' <summary>
    ''' Emits the hotel detail block followed by a paged list of that hotel's pictures.
    ''' </summary>
    Public Shared Function HotelPic(ByVal PageSize As Integer) As String
        ' Sizes below 1 fall back to 15.
        If PageSize < 1 Then
            PageSize = 15
        End If
        ' The pager text refers to ThisId, which binds to the ThisID declared by HotelShow because
        ' Visual Basic names ignore case. Only pictures with P_Mark=1 are counted and listed. They
        ' are ordered by ascending P_OrderId, then newest P_Id.
        Return HotelShow() & vbCrLf & PagerStr(PageSize, "HotelPic.Count(""P_Mark=1 And P_H_Id="" & ThisId)", """*"", ""["" & TablePrefix & ""HotelPic]"", ""P_Mark=1 And P_H_Id="" & ThisId, ""Order By P_OrderId,P_Id Desc""", "Dr1")
    End Function
#End Region

#Region "酒店收藏"
    ''' <summary>
    ''' Emits the add-to-favorites action for a hotel. A guest is redirected to the login page with
    ''' the current URL, encoded, as PageUrl, so the request can be returned to afterwards.
    ''' </summary>
    Public Shared Function HotelFavorites() As String
        ' HotelFavorites.Add's result selects the reply. 1 writes a parameter error, 2 alerts that
        ' the hotel is already saved, and any other value alerts success. Both alerts return to
        ' the hotel's Show.aspx page.
        Return "If Member.CheckLogin() = 0 Then" & vbCrLf &
            "   Response.Redirect(WebPath & ""UserCenter/Login.aspx?PageUrl="" & Server.UrlEncode(Request.Url.ToString()))" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim HId As Integer = Val(Request.QueryString(""id""))" & vbCrLf &
            "Select Case HotelFavorites.Add(HId)" & vbCrLf &
            "    Case 1" & vbCrLf &
            "        Response.Write(""参数错误"")" & vbCrLf &
            "    Case 2" & vbCrLf &
            "        Response.Write(""<script>alert('抱歉，您已收藏！请到会员中心（我的酒店收藏）查阅');location='"" & WebPath & ""Hotel/Show.aspx?id="" & HId & ""';</"" & ""script>"")" & vbCrLf &
            "    Case Else" & vbCrLf &
            "        Response.Write(""<script>alert('恭喜您，收藏成功！请到会员中心（我的酒店收藏）查阅');location='"" & WebPath & ""Hotel/Show.aspx?id="" & HId & ""';</"" & ""script>"")" & vbCrLf &
            "End Select"
    End Function
#End Region

#Region "酒店预定"
    ''' <summary>
    ''' Emits the hotel booking page logic. A guest is redirected to login first. On act=save, a
    ''' failed captcha goes back. Otherwise HotelOrder.Add receives the room id in RId, and its
    ''' return value replaces RId as the new order id. 0 writes an error. Any other value opens
    ''' OrderView.aspx for that order.
    ''' </summary>
    Public Shared Function HotelBooking() As String
        ' Without act=save, the code loads the user's mobile and email, the room row, and then the
        ' hotel row named by the room's R_HotelId. A missing room or hotel writes an error and
        ' stops. Hotel fields are copied into strings and HDt is cleared, but Dt is kept for the
        ' page to read the room. If either date cookie is not a valid date, both are reset
        ' together to today and tomorrow, so a valid date is never paired with a stale one.
        Return "If Member.CheckLogin() = 0 Then" & vbCrLf &
            "   Response.Redirect(WebPath & ""UserCenter/Login.aspx?PageUrl="" & Server.UrlEncode(Request.Url.ToString()))" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim RId As Integer = Val(Request.QueryString(""Id""))" & vbCrLf &
            "Dim HPrompt, HAdd, HName, UserMobile, UserEmail,CName As String" & vbCrLf &
            "Dim CId As Integer" & vbCrLf &
            "If FilterStr(Request.QueryString(""act"")) = ""save"" Then" & vbCrLf &
            "   If Not CheckCode(FilterStr(Request.Form(""Proof"")).ToLower) Then" & vbCrLf &
            "      Response.Write(""<script>alert('验证码错误!');history.go(-1);</"" & ""script>"")" & vbCrLf &
            "      Exit Sub" & vbCrLf &
            "   End If" & vbCrLf &
            "   RId = HotelOrder.Add(RId)" & vbCrLf &
            "   If RId = 0 Then" & vbCrLf &
            "       Response.Write(""非法提交！"")" & vbCrLf &
            "       Exit Sub" & vbCrLf &
            "   End If" & vbCrLf &
            "   Response.Write(""<script>location='"" & WebPath & ""Hotel/OrderView.aspx?id="" & RId & ""';</"" & ""script>"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim Breakfast As String() = {""无"", ""含早"", ""双早"", ""有(收费)""}" & vbCrLf &
            "Dim Internet As String() = {""无"", ""有(免费)"", ""双早"", ""有(收费)""}" & vbCrLf &
            "Dim Dt, HDt As DataTable" & vbCrLf &
            "'用户信息" & vbCrLf &
            "Dim UserDr As DataRow = Member.GetData(""U_Mobile,U_Email"")" & vbCrLf &
            "UserMobile = UserDr(""U_Mobile"").ToString" & vbCrLf &
            "UserEmail = UserDr(""U_Email"").ToString" & vbCrLf &
            "UserDr = Nothing" & vbCrLf &
            "'房间信息" & vbCrLf &
            "Dt = RoomData.GetData(RId, ""R_HotelId,R_Name,R_BedCategory,R_Breakfast,R_Bonus,R_Internet,R_Area,R_Floor,R_Bathroom,R_Windows,R_AddBed,R_Price,R_Friday,R_Saturday,R_Weekend,R_SpecialPrice"")" & vbCrLf &
            "If Dt.Rows.Count = 0 Then" & vbCrLf &
            "    Dt.Clear()" & vbCrLf &
            "    Response.Write(""参数错误"")" & vbCrLf &
            "    Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "'酒店信息" & vbCrLf &
            "HDt = HotelData.GetData(Dt.Rows(0)(""R_HotelId""), ""H_Name,H_Add,H_CityId,H_Prompt"")" & vbCrLf &
            "If HDt.Rows.Count = 0 Then" & vbCrLf &
            "   HDt.Clear()" & vbCrLf &
            "   Response.Write(""参数错误"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "HAdd = HDt.Rows(0)(""H_Add"")" & vbCrLf &
            "HName = HDt.Rows(0)(""H_Name"")" & vbCrLf &
            "CId = HDt.Rows(0)(""H_CityId"")" & vbCrLf &
            "HPrompt = HDt.Rows(0)(""H_Prompt"")" & vbCrLf &
            "HDt.Clear()" & vbCrLf &
            "Category.City.GetData(CId, CName)" & vbCrLf &
            "If Not IsDate(GetCookies(""tm1"")) OrElse Not IsDate(GetCookies(""tm2"")) Then" & vbCrLf &
            "   SetCookies(""tm1"", Date.Today)" & vbCrLf &
            "   SetCookies(""tm2"", DateAdd(DateInterval.Day, 1, Date.Today))" & vbCrLf &
            "End If"
    End Function
#End Region

#Region "酒店订单查阅"
    ''' <summary>
    ''' Emits the hotel order detail view for a logged-in user. It loads the order with its hotel
    ''' and room columns, stops on no row, and resolves the city name from H_CityId.
    ''' </summary>
    Public Shared Function HotelOrderView() As String
        ' O_Mark maps to a status label: 0 processing, 1 cancelled with the stored reason
        ' appended, 2 processed awaiting check-in, 3 checked in awaiting review, 4 reviewed
        ' awaiting approval. Any other value shows as ended. UserHotelOrderList's Status filter
        ' and the review methods use the same numbering.
        Return "If Member.CheckLogin() = 0 Then" & vbCrLf &
            "    Response.Redirect(WebPath & ""UserCenter/Login.aspx?PageUrl="" & Server.UrlEncode(Request.Url.ToString()))" & vbCrLf &
            "    Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim OId As Integer = Val(Request.QueryString(""Id""))" & vbCrLf &
            "Dim Dt As DataTable = HotelOrder.GetData(OId, ""O_ID,O_Number,H_CityId,H_Name,O_Contact,O_BonusCount,O_StartDate,R_Name,O_StopDate,O_Rooms,O_Arrivelatetime,O_FeesCount,H_Add,H_ID,O_Mark,O_ComeNames,O_Mobile,O_Email,O_Text,O_CancelReason,O_R_Pics,O_R_PicBonusCount"")" & vbCrLf &
            "Dim Dr As DataRow" & vbCrLf &
            "If Dt.Rows.Count = 0 Then" & vbCrLf &
            "   Dt.Clear()" & vbCrLf &
            "   Response.Write(""参数错误！"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dr = Dt.Rows(0)" & vbCrLf &
            "Dt = NoThing" & vbCrLf &
            "Dim CId As Integer" & vbCrLf &
            "Dim CName, Status As String" & vbCrLf &
            "CId = Dr(""H_CityId"")" & vbCrLf &
            "Category.City.GetData(CId, CName)" & vbCrLf &
            "Select Case Dr(""O_Mark"")" & vbCrLf &
            "    Case 0" & vbCrLf &
            "        Status = ""处理中""" & vbCrLf &
            "    Case 1" & vbCrLf &
            "        Status = ""已取消(原因："" & Dr(""O_CancelReason"").ToString() & "")""" & vbCrLf &
            "    Case 2" & vbCrLf &
            "        Status = ""已处理(待入住)""" & vbCrLf &
            "    Case 3" & vbCrLf &
            "        Status = ""已入住(待点评)""" & vbCrLf &
            "    Case 4" & vbCrLf &
            "        Status = ""已点评(待审核)""" & vbCrLf &
            "    Case Else" & vbCrLf &
            "        Status = ""已结束""" & vbCrLf &
            "End Select"
    End Function
#End Region

#Region "酒店点评"
    ''' <summary>
    ''' Emits the hotel detail block plus a paged list of published reviews.
    ''' </summary>
    Public Shared Function HotelReviews(ByVal PageSize As Integer) As String
        ' Sizes below 1 fall back to 5.
        If PageSize < 1 Then
            PageSize = 5
        End If
        ' The paging block is written out inline, repeating PagerStr's text with the reader named
        ' Dr1 rather than calling it, so changes to PagerStr do not reach this method. Only orders
        ' of this hotel with O_Mark=5, the ended state in the status mapping, are counted and
        ' listed. They are joined to room and user rows for R_Name and U_Name.
        Return HotelShow() & vbCrLf &
            "Dim PageSize As Integer = " & PageSize & "'每页记录数" & vbCrLf &
            "Dim PageCount As Integer '总页数" & vbCrLf &
            "Dim RecordCount As Integer = HotelReviews.Count(""O_Mark=5 And O_HotelId="" & ThisId) '统计记录数" & vbCrLf &
            "If RecordCount > 0 Then '统计总页数" & vbCrLf &
            "    If RecordCount Mod PageSize = 0 Then" & vbCrLf &
            "       PageCount = RecordCount \ PageSize" & vbCrLf &
            "    Else" & vbCrLf &
            "       PageCount = RecordCount \ PageSize + 1" & vbCrLf &
            "    End If" & vbCrLf &
            "End If" & vbCrLf &
            "Dim PageID As Integer = Val(Request.QueryString(""Page"")) '当前页数" & vbCrLf &
            "If PageID < 1 Then" & vbCrLf &
            "    PageID = 1" & vbCrLf &
            "ElseIf PageID > PageCount Then" & vbCrLf &
            "    PageID = PageCount" & vbCrLf &
            "End If" & vbCrLf &
            "Dim Dr1 As SqlDataReader" & vbCrLf &
            "If RecordCount > 0 Then" & vbCrLf &
            "   Dr1 =  Procedure.CommonPage(""O_Id,O_BonusCount,U_Name,O_R_Date,O_R_Count,R_Name,O_RoomId,O_R_Text,O_R_Impression,O_R_Pics,O_R_PicBonusCount"", ""["" & TablePrefix & ""HotelOrder] INNER JOIN ["" & TablePrefix & ""Room] ON O_RoomId=R_Id INNER JOIN ["" & TablePrefix & ""User] ON O_UserID=U_ID"", ""O_Mark=5 And O_HotelId="" & ThisId, ""Order By O_Id Desc"", PageSize, PageID, RecordCount)" & vbCrLf &
            "End If"
    End Function
#End Region

#Region "咨询"
    ''' <summary>
    ''' Emits hotel questions: a submit handler and a paged list, placed after the hotel detail
    ''' block.
    ''' </summary>
    Public Shared Function HotelQuestions(ByVal PageSize As Integer) As String
        ' Sizes below 1 fall back to 8.
        If PageSize < 1 Then
            PageSize = 8
        End If
        ' The result of Member.CheckLogin() is not tested, so guests can read the list. Saving
        ' requires a non-zero session UserID and a correct captcha. The first argument 0 to
        ' Questions.Add is the same type value the list filters with Q_Type=0. Scenery uses 1 and
        ' lines use 2. Add returning 0 is reported as an invalid submission. The count and the
        ' list use the same two conditions written in different order.
        Return HotelShow() & vbCrLf &
            "Member.CheckLogin()" & vbCrLf &
            "Dim UserID As Integer = Val(GetSession(""UserID""))" & vbCrLf &
            "If FilterStr(Request.QueryString(""act"")) = ""save"" Then" & vbCrLf &
            "   Dr = Nothing" & vbCrLf &
            "   If UserID = 0 Then" & vbCrLf &
            "       Response.Write(""<script>alert('请先登录！');history.go(-1);</"" & ""script>"")" & vbCrLf &
            "       Exit Sub" & vbCrLf &
            "   End If" & vbCrLf &
            "   If Not CheckCode(FilterStr(Request.Form(""Proof"")).ToLower) Then" & vbCrLf &
            "       Response.Write(""<script>alert('验证码错误，请刷新后重填！');history.go(-1);</"" & ""script>"")" & vbCrLf &
            "       Exit Sub" & vbCrLf &
            "   End If" & vbCrLf &
            "   If Questions.Add(0, ThisID, UserID, FilterStr(Request.form(""Questions""))) = 0 Then" & vbCrLf &
            "       Response.Write(""<script>alert('非法提交！');history.go(-1);</"" & ""script>"")" & vbCrLf &
            "       Exit Sub" & vbCrLf &
            "   End If" & vbCrLf &
            "   Response.Write(""<script>location='"" & System.Web.HttpUtility.JavaScriptStringEncode(Request.ServerVariables(""HTTP_REFERER"")) & ""';</"" & ""script>"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            PagerStr(PageSize, "Questions.Count(""Q_Type=0 And Q_Adid="" & ThisId)", """Q_ID,Q_Questions,Q_QDate,Q_Answers,Q_ADate,U_Name"", ""["" & TablePrefix & ""Questions] INNER JOIN ["" & TablePrefix & ""User] ON Q_UserId=U_ID"", "" Q_Adid="" & ThisId & "" And Q_Type=0"", ""Order By Q_ID Desc""", "Dr1")
    End Function
#End Region

#Region "用户酒店订单列表"
    ''' <summary>
    ''' Emits the logged-in user's hotel order list with an optional status filter and a cancel
    ''' action.
    ''' </summary>
    Public Shared Function UserHotelOrderList(ByVal PageSize As Integer) As String
        ' Sizes below 1 fall back to 10.
        If PageSize < 1 Then
            PageSize = 10
        End If
        ' act=close passes the session user id, the order id from the query string and a fixed
        ' cancellation reason to HotelOrder.UserCancel. A False result writes that only processing
        ' orders can be cancelled. The Status query value maps to O_Mark as follows: 1 to 0, 2 to
        ' 2, 3 to 3, 4 to 4, 5 to 5, and 6 to 1 (cancelled). Status 0 or any other value adds no
        ' filter and shows all of the user's orders.
        Return "If Member.CheckLogin = 0 Then" & vbCrLf &
            "   Response.Write(""<script>location='Login.aspx';</"" & ""script>"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "If Request.QueryString(""act"") = ""close"" Then" & vbCrLf &
            "   If HotelOrder.UserCancel(Val(GetSession(""UserId"")), Val(Request.QueryString(""id"")),""会员取消"") Then" & vbCrLf &
            "       Response.Write(""<script>alert('取消成功!');location='"" & WebPath & ""UserCenter/HotelOrderList.aspx';</"" & ""script>"")" & vbCrLf &
            "   Else" & vbCrLf &
            "       Response.Write(""只有处理中的订单才能取消！"")" & vbCrLf &
            "   End If" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim Where As String = ""O_UserID="" & Val(GetSession(""UserID""))" & vbCrLf &
            "Dim Status As Integer = Val(Request.QueryString(""Status""))" & vbCrLf &
            "Select Case Status" & vbCrLf &
            "    Case 1 '处理中" & vbCrLf &
            "        Where &= "" And O_Mark=0""" & vbCrLf &
            "    Case 2 '已处理(待入住)" & vbCrLf &
            "        Where &= "" And O_Mark=2""" & vbCrLf &
            "    Case 3 '已入住(待点评)" & vbCrLf &
            "        Where &= "" And O_Mark=3""" & vbCrLf &
            "    Case 4 '已点评(待审核)" & vbCrLf &
            "        Where &= "" And O_Mark=4""" & vbCrLf &
            "    Case 5 '已结束" & vbCrLf &
            "        Where &= "" And O_Mark=5""" & vbCrLf &
            "    Case 6 '已取消" & vbCrLf &
            "        Where &= "" And O_Mark=1""" & vbCrLf &
            "End Select" & vbCrLf &
            PagerStr(PageSize, "HotelOrder.Count(Where)", """O_ID,O_Number,O_HotelId,H_Name,R_Name,O_StartDate,O_StopDate,O_Rooms,O_FeesCount,O_BonusCount,O_Mark,O_Arrivelatetime,O_R_Pics,O_R_PicBonusCount"", ""["" & TablePrefix & ""HotelOrder] INNER JOIN ["" & TablePrefix & ""Hotel] ON O_HotelId=H_Id INNER JOIN ["" & TablePrefix & ""Room] ON O_RoomID=R_Id"", Where, "" Order By O_ID Desc""", "Dr")
    End Function
#End Region

#Region "用户酒店点评"
    ''' <summary>
    ''' Emits the review page logic for one hotel order. ReturnFields is pasted inside a
    ''' double-quoted literal, so it must contain no double quote and must include O_UserId and
    ''' O_Mark, which the emitted code reads.
    ''' </summary>
    Public Shared Function UserHotelReviews(ByVal ReturnFields As String) As String
        ' OrElse stops evaluation on an empty table, so row 0 is read only when it exists. The
        ' order must belong to the session user and must have O_Mark 3 (checked in); otherwise an
        ' error is written and the Sub ends. On act=save, HotelReviews.Add returns an empty string
        ' on success or a message that is alerted. Without save, Dt stays open for the page's
        ' form.
        Return "If Member.CheckLogin = 0 Then" & vbCrLf &
            "   Response.Write(""<script>location='Login.aspx';</"" & ""script>"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim ThisId As Integer = Val(Request.QueryString(""Id""))" & vbCrLf &
            "Dim Dt As DataTable = HotelOrder.GetData(ThisId,""" & ReturnFields & """)" & vbCrLf &
            "If Dt.Rows.Count = 0 OrElse Dt.Rows(0)(""O_UserId"") <> Val(GetSession(""UserID"")) Then" & vbCrLf &
            "    Dt.Dispose()" & vbCrLf &
            "    Response.Write(""参数错误！"")" & vbCrLf &
            "    Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "If Dt.Rows(0)(""O_Mark"") <> 3 Then" & vbCrLf &
            "   Dt.Dispose()" & vbCrLf &
            "   Response.Write(""入住后才能点评！"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim Temp As String" & vbCrLf &
            "If FilterStr(Request.QueryString(""act"")) = ""save"" Then" & vbCrLf &
            "   Dt.Dispose()" & vbCrLf &
            "   Temp = HotelReviews.Add(ThisId)" & vbCrLf &
            "   If Temp <> """" Then" & vbCrLf &
            "   Response.Write(""<script>alert('"" & Temp & ""');history.go(-1);</"" & ""script>"")" & vbCrLf &
            "Else" & vbCrLf &
            "   Response.Write(""<script>alert('恭喜您提交成功，审核后我们将为您发送点评奖金!');location='HotelOrderList.aspx';</"" & ""script>"")" & vbCrLf &
            "   End If" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            " End If"
    End Function

    ''' <summary>
    ''' Emits the user's hotel review history, filtered by O_Mark&gt;3, which covers 4 (awaiting
    ''' approval) and 5 (ended) in the status mapping.
    ''' </summary>
    Public Shared Function UserHotelReviewsList(ByVal PageSize As Integer) As String
        ' Sizes below 1 fall back to 3.
        If PageSize < 1 Then
            PageSize = 3
        End If
        ' Both the count and the list filter on O_Mark>3 and the session user id. The list is
        ' joined to room and hotel rows for their names.
        Return "If Member.CheckLogin = 0 Then" & vbCrLf &
            "   Response.Write(""<script>location='Login.aspx';</"" & ""script>"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim UserId As Integer = Val(GetSession(""UserID""))" & vbCrLf &
            PagerStr(PageSize, "HotelReviews.Count(""O_Mark>3 And O_UserID="" & UserId)", """O_Id,O_BonusCount,H_Name,O_HotelId,O_R_Date,O_R_Count,R_Name,O_RoomId,O_R_Text,O_R_Impression,O_R_Rating_0,O_R_Rating_1,O_R_Rating_2,O_R_Rating_3,O_R_Pics,O_R_PicBonusCount"", ""["" & TablePrefix & ""HotelOrder] INNER JOIN ["" & TablePrefix & ""Room] ON O_RoomId=R_Id INNER JOIN ["" & TablePrefix & ""Hotel] ON O_HotelId=H_Id"", ""O_Mark>3 And O_UserId="" & UserId, ""Order By O_Id Desc""", "Dr")
    End Function
#End Region

#Region "用户酒店咨询列表"
    ''' <summary>
    ''' Emits the user's own hotel questions, which are the Q_Type 0 rows.
    ''' </summary>
    Public Shared Function UserHotelQuestions(ByVal PageSize As Integer) As String
        ' Sizes below 1 fall back to 8.
        If PageSize < 1 Then
            PageSize = 8
        End If
        ' This list has no user join because every row belongs to the session user.
        Return "If Member.CheckLogin = 0 Then" & vbCrLf &
            "   Response.Write(""<script>location='Login.aspx';</"" & ""script>"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim UserId As Integer = Val(GetSession(""UserID""))" & vbCrLf &
            PagerStr(PageSize, "Questions.Count(""Q_Type=0 And Q_UserID="" & UserId)", """Q_ID,Q_Questions,Q_QDate,Q_Answers,Q_ADate"", ""["" & TablePrefix & ""Questions]"", ""Q_Type=0 And Q_UserId="" & UserId, ""Order By Q_ID Desc""", "Dr")
    End Function
#End Region

#Region "用户酒店收藏列表"
    ''' <summary>
    ''' Emits the user's hotel favorites list, the F_Type 0 rows, with a delete action.
    ''' </summary>
    Public Shared Function UserHotelFavorites(ByVal PageSize As Integer) As String
        ' Sizes below 1 fall back to 10.
        If PageSize < 1 Then
            PageSize = 10
        End If
        ' act=del calls HotelFavorites.Del with the session user id, alerts success and reloads
        ' the list. The count comes from HotelFavorites.Count(UserID), while the page query
        ' filters F_Type=0 and F_UserId itself. The list joins to the hotel table for H_Name.
        Return "If Member.CheckLogin() = 0 Then" & vbCrLf &
            "   Response.Redirect(WebPath & ""UserCenter/Login.aspx?PageUrl="" & Server.UrlEncode(Request.Url.ToString()))" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim UserId As Integer = Val(GetSession(""UserID""))" & vbCrLf &
            "If Request.QueryString(""act"")=""del"" Then" & vbCrLf &
            "   HotelFavorites.Del(UserID)" & vbCrLf &
            "   Response.Write(""<script>alert('删除成功!');location='HotelFavorites.aspx';</"" & ""script>"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            PagerStr(PageSize, "HotelFavorites.Count(UserID)", """F_ID,H_ID,H_Name"", ""["" & TablePrefix & ""Favorites] INNER JOIN ["" & TablePrefix & ""Hotel] ON F_Adid=H_ID"", ""F_Type=0 And F_UserId="" & UserId, ""Order By F_ID Desc""", "Dr")
    End Function
#End Region

#Region "景点信息"
    ''' <summary>
    ''' Emits a scenery search with city, category, price, level, audience and keyword filters plus
    ''' a selectable sort.
    ''' </summary>
    Public Shared Function SceneryList(ByVal PageSize As Integer) As String
        ' Only an exact 0 becomes 3. A negative size passes through unchanged.
        If PageSize = 0 Then
            PageSize = 3
        End If
        ' The category and audience filters match comma-delimited lists. TID 5 adds S_Category
        ' Like '%,5,%', which matches a stored ",3,5," but not ",15,". Prices work as in
        ' HotelList, so P1=50 adds S_MinPrice > 49. The join to OtherCategory uses S_Level=T_ID,
        ' so T_Name is the level's name. OrderId 1 puts S_MinBonus first and 2 puts S_MinPrice
        ' first, ahead of the default keys.
        Return "Dim CID, TID, P1, P2, Level, Fitcrowd, OrderId As Integer" & vbCrLf &
            "Dim CName, Key As String" & vbCrLf &
            "CID = Val(Request.QueryString(""CID""))" & vbCrLf &
            "TID = Val(Request.QueryString(""TID""))" & vbCrLf &
            "Category.City.GetData(CID,CName)" & vbCrLf &
            "Category.OtherCategory.GetData(""SceneryCategory"",TID)" & vbCrLf &
            "Key = FilterStr(Request.QueryString(""Key""))" & vbCrLf &
            "P1 = Val(Request.QueryString(""P1""))" & vbCrLf &
            "P2 = Val(Request.QueryString(""P2""))" & vbCrLf &
            "Level = Val(Request.QueryString(""l""))" & vbCrLf &
            "Fitcrowd = Val(Request.QueryString(""f""))" & vbCrLf &
            "OrderId = Val(Request.QueryString(""o""))" & vbCrLf &
            "'拼写条件与排序" & vbCrLf &
            "Dim Where = """", OrderBy As String" & vbCrLf &
            "If CID > 0 Then" & vbCrLf &
            "    Where &= "" And S_CityId="" & CID" & vbCrLf &
            "End If" & vbCrLf &
            "If TID > 0 Then '当前分类" & vbCrLf &
            "    Where &= "" And S_Category Like '%,"" & TID & "",%'""" & vbCrLf &
            "End If" & vbCrLf &
            "If P1 > 0 Then" & vbCrLf &
            "   Where &= "" And S_MinPrice > "" & P1 - 1" & vbCrLf &
            "End If" & vbCrLf &
            "If P2 > 0 Then" & vbCrLf &
            "    Where &= "" And S_MaxPrice<"" & P2 + 1" & vbCrLf &
            "End If" & vbCrLf &
            "If Level > 0 Then" & vbCrLf &
            "    Where &= "" And S_Level = "" & Level" & vbCrLf &
            "End If" & vbCrLf &
            "If Fitcrowd > 0 Then" & vbCrLf &
            "    Where &= "" And S_Fitcrowd Like '%,"" & Fitcrowd & "",%'""" & vbCrLf &
            "End If" & vbCrLf &
            "If Key <> """" Then" & vbCrLf &
            "    Where &= "" And S_Name Like '%"" & Key & ""%'""" & vbCrLf &
            "End If" & vbCrLf &
            "If Where <> """" Then" & vbCrLf &
            "    Where = Mid(Where, 5)" & vbCrLf &
            "End If" & vbCrLf &
            "OrderBy = ""Order By """ & vbCrLf &
            "Select Case OrderId" & vbCrLf &
            "    Case 1" & vbCrLf &
            "        OrderBy &= ""S_MinBonus Desc,""" & vbCrLf &
            "    Case 2" & vbCrLf &
            "        OrderBy &= ""S_MinPrice Asc,""" & vbCrLf &
            "End Select" & vbCrLf &
            "OrderBy &= ""S_Tj Desc,S_OrderID Desc,S_ID Desc""" & vbCrLf &
            PagerStr(PageSize, "SceneryData.Count(Where)", """S_ID,S_Name,S_CityID,S_Category,S_Add,S_Text,S_PreviewPic,S_Tj,T_Name,S_MinBonus,S_MinPrice,S_Reviewss,S_HaoPing,S_ZhongPing,S_ChaPing,S_OrderID"", ""["" & TablePrefix & ""Scenery] INNER JOIN ["" & TablePrefix & ""OtherCategory] ON S_Level=T_ID"", Where, OrderBy", "Dr")
    End Function
    ''' <summary>
    ''' Emits the scenery detail loader. It reads ThisID from the ID query value, stops when no row
    ''' exists, leaves the row in Dr, and resolves the city name from S_CityId into CName. Later
    ''' scenery fragments rely on ThisID and Dr and name their readers Dr1.
    ''' </summary>
    Public Shared Function SceneryShow() As String
        Return "Dim ThisID As Integer = Val(Request.QueryString(""ID""))" & vbCrLf &
            "Dim Dt As DataTable = SceneryData.GetData(ThisID)" & vbCrLf &
            "Dim Dr As DataRow" & vbCrLf &
            "If Dt.Rows.Count = 0 Then" & vbCrLf &
            "   Dt.Clear()" & vbCrLf &
            "   Response.Write(""参数错误"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dr = Dt.Rows(0)" & vbCrLf &
            "Dt = Nothing" & vbCrLf &
            "Dim Cid As Integer = Dr(""S_CityId"")" & vbCrLf &
            "Dim CName As String = """"" & vbCrLf &
            "Category.City.GetData(Cid, CName)"
    End Function
#End Region

#Region "景点图片"
    ''' <summary>
    ''' Emits the scenery detail block plus the P_Mark=1 pictures for that scenery.
    ''' </summary>
    Public Shared Function SceneryPic(ByVal PageSize As Integer) As String
        ' Sizes below 1 fall back to 15.
        If PageSize < 1 Then
            PageSize = 15
        End If
        ' ThisId binds to SceneryShow's ThisID, and the reader is Dr1 because Dr already holds the
        ' scenery row.
        Return SceneryShow() & vbCrLf & PagerStr(PageSize, "SceneryPic.Count(""P_Mark=1 And P_S_Id="" & ThisId)", """*"", ""["" & TablePrefix & ""SceneryPic]"", ""P_Mark=1 And P_S_Id="" & ThisId, ""Order By P_OrderId,P_Id Desc""", "Dr1")
    End Function
#End Region

#Region "景点收藏"
    ''' <summary>
    ''' Emits the add-to-favorites action for a scenery item, with a login redirect that carries the
    ''' current URL.
    ''' </summary>
    Public Shared Function SceneryFavorites() As String
        ' Result codes follow HotelFavorites: 1 writes a parameter error, 2 means already saved,
        ' and any other value means success. Both alerts return to Scenery/Show.aspx for the same
        ' id.
        Return "If Member.CheckLogin() = 0 Then" & vbCrLf &
            "   Response.Redirect(WebPath & ""UserCenter/Login.aspx?PageUrl="" & Server.UrlEncode(Request.Url.ToString()))" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim SId As Integer = Val(Request.QueryString(""id""))" & vbCrLf &
            "Select Case SceneryFavorites.Add(SId)" & vbCrLf &
            "    Case 1" & vbCrLf &
            "        Response.Write(""参数错误"")" & vbCrLf &
            "    Case 2" & vbCrLf &
            "        Response.Write(""<script>alert('抱歉，您已收藏！请到会员中心（我的景点收藏）查阅');location='"" & WebPath & ""Scenery/Show.aspx?id="" & SId & ""';</"" & ""script>"")" & vbCrLf &
            "    Case Else" & vbCrLf &
            "        Response.Write(""<script>alert('恭喜您，收藏成功！请到会员中心（我的景点收藏）查阅');location='"" & WebPath & ""Scenery/Show.aspx?id="" & SId & ""';</"" & ""script>"")" & vbCrLf &
            "End Select"
    End Function
#End Region

#Region "景点点评"
    ''' <summary>
    ''' Emits the scenery detail block plus ended (O_Mark=5) ticket orders as public reviews.
    ''' </summary>
    Public Shared Function SceneryReviews(ByVal PageSize As Integer) As String
        ' Sizes below 1 fall back to 5.
        If PageSize < 1 Then
            PageSize = 5
        End If
        ' The Tickets join makes T_Name the ticket name here, unlike SceneryList, where T_Name
        ' comes from the level category.
        Return SceneryShow() & vbCrLf & PagerStr(PageSize, "SceneryReviews.Count(""O_Mark=5 And O_SceneryId="" & ThisId)", """O_Id,O_BonusCount,U_Name,O_R_Date,O_R_Count,T_Name,O_TicketsId,O_R_Text,O_R_Impression,O_R_Pics,O_R_PicBonusCount"", ""["" & TablePrefix & ""SceneryOrder] INNER JOIN ["" & TablePrefix & ""Tickets] ON O_TicketsId=T_Id INNER JOIN ["" & TablePrefix & ""User] ON O_UserID=U_ID"", ""O_Mark=5 And O_SceneryId="" & ThisId, ""Order By O_Id Desc""", "Dr1")
    End Function
#End Region

#Region "景点咨询"
    ''' <summary>
    ''' Emits scenery questions: a submit handler and a list after the scenery detail block.
    ''' </summary>
    Public Shared Function SceneryQuestions(ByVal PageSize As Integer) As String
        ' Sizes below 1 fall back to 8.
        If PageSize < 1 Then
            PageSize = 8
        End If
        ' The flow matches HotelQuestions, but type 1 is passed to Questions.Add and used in
        ' Q_Type=1. The save branch drops the Dr row before any reply because every outcome there
        ' ends the Sub.
        Return SceneryShow() & vbCrLf &
            "Member.CheckLogin()" & vbCrLf &
            "Dim UserID As Integer = Val(GetSession(""UserID""))" & vbCrLf &
            "If FilterStr(Request.QueryString(""act"")) = ""save"" Then" & vbCrLf &
            "   Dr = Nothing" & vbCrLf &
            "   If UserID = 0 Then" & vbCrLf &
            "       Response.Write(""<script>alert('请先登录！');history.go(-1);</"" & ""script>"")" & vbCrLf &
            "       Exit Sub" & vbCrLf &
            "   End If" & vbCrLf &
            "   If Not CheckCode(FilterStr(Request.Form(""Proof"")).ToLower) Then" & vbCrLf &
            "       Response.Write(""<script>alert('验证码错误，请刷新后重填！');history.go(-1);</"" & ""script>"")" & vbCrLf &
            "       Exit Sub" & vbCrLf &
            "   End If" & vbCrLf &
            "   If Questions.Add(1, ThisID, UserID, FilterStr(Request.form(""Questions""))) = 0 Then" & vbCrLf &
            "       Response.Write(""<script>alert('非法提交！');history.go(-1);</"" & ""script>"")" & vbCrLf &
            "       Exit Sub" & vbCrLf &
            "   End If" & vbCrLf &
            "   Response.Write(""<script>location='"" & System.Web.HttpUtility.JavaScriptStringEncode(Request.ServerVariables(""HTTP_REFERER"")) & ""';</"" & ""script>"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            PagerStr(PageSize, "Questions.Count(""Q_Type=1 And Q_Adid="" & ThisId)", """Q_ID,Q_Questions,Q_QDate,Q_Answers,Q_ADate,U_Name"", ""["" & TablePrefix & ""Questions] INNER JOIN ["" & TablePrefix & ""User] ON Q_UserId=U_ID"", "" Q_Adid="" & ThisId & "" And Q_Type=1"", ""Order By Q_ID Desc""", "Dr1")
    End Function
#End Region

#Region "景点预订"
    ''' <summary>
    ''' Emits the ticket booking logic for a logged-in user. On act=save, the captcha is checked and
    ''' form fields are read. A PlayDate that IsDate rejects stops with an invalid-submission text.
    ''' SceneryOrder.Add receives the ticket id, the session user id and the converted date. Its
    ''' return value replaces TId as the new order id, and 0 is refused.
    ''' </summary>
    Public Shared Function SceneryBooking() As String
        ' Without act=save, the code loads the user's contact fields, then the ticket row by TId,
        ' then the scenery row named by T_SceneryID. Either row missing stops with an error.
        ' Scenery fields are copied into strings and SDt is cleared, while Dt keeps the ticket row
        ' for the page. The city name is resolved last from S_CityId.
        Return "If Member.CheckLogin() = 0 Then" & vbCrLf &
            "   Response.Redirect(WebPath & ""UserCenter/Login.aspx?PageUrl="" & Server.UrlEncode(Request.Url.ToString()))" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim TId As Integer = Val(Request.QueryString(""Id""))" & vbCrLf &
            "Dim SAdd, SName,SBuyNotes, UserMobile,UserEmail, Contact, PlayDate As String" & vbCrLf &
            "Dim Quantity As Integer" & vbCrLf &
            "If FilterStr(Request.QueryString(""act"")) = ""save"" Then" & vbCrLf &
            "   If Not CheckCode(FilterStr(Request.Form(""Proof"")).ToLower) Then" & vbCrLf &
            "      Response.Write(""<script>alert('验证码错误!');history.go(-1);</"" & ""script>"")" & vbCrLf &
            "      Exit Sub" & vbCrLf &
            "   End If" & vbCrLf &
            "   Quantity = Val(Request.Form(""Quantity""))" & vbCrLf &
            "   PlayDate = FilterStr(Request.Form(""PlayDate""))" & vbCrLf &
            "   UserMobile = FilterStr(Request.Form(""UserMobile""))" & vbCrLf &
            "   UserEmail = FilterStr(Request.Form(""UserEmail""))" & vbCrLf &
            "   Contact = FilterStr(Request.Form(""Contact""))" & vbCrLf &
            "   If Not IsDate(PlayDate) Then" & vbCrLf &
            "       Response.Write(""非法提交！"")" & vbCrLf &
            "       Exit Sub" & vbCrLf &
            "   End If" & vbCrLf &
            "   TId = SceneryOrder.Add(TId, Val(GetSession(""UserID"")), CDate(PlayDate), Quantity, Contact, UserMobile,UserEmail)" & vbCrLf &
            "   If TId = 0 Then" & vbCrLf &
            "       Response.Write(""非法提交！"")" & vbCrLf &
            "       Exit Sub" & vbCrLf &
            "   End If" & vbCrLf &
            "   Response.Write(""<script>location='"" & WebPath & ""Scenery/OrderView.aspx?id="" & TId & ""';</"" & ""script>"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim Dt, SDt As DataTable" & vbCrLf &
            "'用户信息" & vbCrLf &
            "Dim UserDr As DataRow = Member.GetData(""U_Mobile,U_Email"")" & vbCrLf &
            "UserMobile = UserDr(""U_Mobile"").ToString" & vbCrLf &
            "UserEmail = UserDr(""U_Email"").ToString" & vbCrLf &
            "UserDr = Nothing" & vbCrLf &
            "'门票信息" & vbCrLf &
            "Dt = TicketsData.GetData(TId, ""T_SceneryID,T_Name,T_Price,T_RackRate,T_Bonus,T_DiscountPrice"")" & vbCrLf &
            "If Dt.Rows.Count = 0 Then" & vbCrLf &
            "    Dt.Clear()" & vbCrLf &
            "    Response.Write(""参数错误"")" & vbCrLf &
            "    Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "'景区信息" & vbCrLf &
            "SDt = SceneryData.GetData(Dt.Rows(0)(""T_SceneryID""), ""S_Name,S_Add,S_BuyNotes,S_CityId"")" & vbCrLf &
            "If SDt.Rows.Count = 0 Then" & vbCrLf &
            "   SDt.Clear()" & vbCrLf &
            "   Response.Write(""参数错误"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "SAdd = SDt.Rows(0)(""S_Add"")" & vbCrLf &
            "SName = SDt.Rows(0)(""S_Name"")" & vbCrLf &
            "Dim Cid As Integer = SDt.Rows(0)(""S_CityId"")" & vbCrLf &
            "SBuyNotes = SDt.Rows(0)(""S_BuyNotes"")" & vbCrLf &
            "SDt.Clear()" & vbCrLf &
            "Dim CName As String = """"" & vbCrLf &
            "Category.City.GetData(Cid, CName)"
    End Function
#End Region

#Region "景点订单查阅"
    ''' <summary>
    ''' Emits the scenery order detail view for a logged-in user, with the city name resolved from
    ''' S_CityId.
    ''' </summary>
    Public Shared Function SceneryOrderView() As String
        ' The status mapping matches HotelOrderView except for the ticket wording: 2 processed
        ' awaiting ticket pickup, 3 picked up awaiting review. Values above 4 show as ended.
        Return "If Member.CheckLogin() = 0 Then" & vbCrLf &
            "    Response.Redirect(WebPath & ""UserCenter/Login.aspx?PageUrl="" & Server.UrlEncode(Request.Url.ToString()))" & vbCrLf &
            "    Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim OId As Integer = Val(Request.QueryString(""Id""))" & vbCrLf &
            "Dim Dt As DataTable = SceneryOrder.GetData(OId, ""O_Number,O_SceneryId,S_Name,S_Add,S_TakeWay,O_Mark,S_CityId,O_ID,O_Contact,O_Mobile,T_Name,O_Quantity,O_FeesCount,O_BonusCount,O_PlayDate,O_Email,S_BuyNotes,O_CancelReason,O_R_Pics,O_R_PicBonusCount"")" & vbCrLf &
            "Dim Dr As DataRow" & vbCrLf &
            "If Dt.Rows.Count = 0 Then" & vbCrLf &
            "   Dt.Clear()" & vbCrLf &
            "   Response.Write(""参数错误！"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dr = Dt.Rows(0)" & vbCrLf &
            "Dt = NoThing" & vbCrLf &
            "Dim Cid As Integer" & vbCrLf &
            "Dim CName,Status As String" & vbCrLf &
            "Cid = Dr(""S_CityId"")" & vbCrLf &
            "Category.City.GetData(Cid, CName)" & vbCrLf &
            "Select Case Dr(""O_Mark"")" & vbCrLf &
            "    Case 0" & vbCrLf &
            "        Status = ""处理中""" & vbCrLf &
            "    Case 1" & vbCrLf &
            "        Status = ""已取消(原因："" & Dr(""O_CancelReason"").ToString() & "")""" & vbCrLf &
            "    Case 2" & vbCrLf &
            "        Status = ""已处理(待取票)""" & vbCrLf &
            "    Case 3" & vbCrLf &
            "        Status = ""已取票(待点评)""" & vbCrLf &
            "    Case 4" & vbCrLf &
            "        Status = ""已点评(待审核)""" & vbCrLf &
            "    Case Else" & vbCrLf &
            "        Status = ""已结束""" & vbCrLf &
            "End Select"
    End Function
#End Region

#Region "景区订单列表"
    ''' <summary>
    ''' Emits the user's scenery order list with the same Status-to-O_Mark mapping and cancel action
    ''' as UserHotelOrderList.
    ''' </summary>
    Public Shared Function UserSceneryOrderList(ByVal PageSize As Integer) As String
        ' Sizes below 1 fall back to 10.
        If PageSize < 1 Then
            PageSize = 10
        End If
        ' A failed SceneryOrder.UserCancel writes a generic invalid-submission text rather than
        ' the processing-only message. The list joins scenery and ticket rows for S_Name and
        ' T_Name.
        Return "If Member.CheckLogin = 0 Then" & vbCrLf &
            "   Response.Write(""<script>location='Login.aspx';</"" & ""script>"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "If Request.QueryString(""act"") = ""close"" Then" & vbCrLf &
            "   If SceneryOrder.UserCancel(Val(GetSession(""UserId"")), Val(Request.QueryString(""id"")), ""会员取消"") Then" & vbCrLf &
            "       Response.Write(""<script>alert('取消成功!');location='"" & WebPath & ""UserCenter/SceneryOrderList.aspx';</"" & ""script>"")" & vbCrLf &
            "   Else" & vbCrLf &
            "       Response.Write(""非法提交！"")" & vbCrLf &
            "   End If" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim Where As String = ""O_UserID="" & Val(GetSession(""UserID""))" & vbCrLf &
            "Dim Status As Integer = Val(Request.QueryString(""Status""))" & vbCrLf &
            "Select Case Status" & vbCrLf &
            "    Case 1 '处理中" & vbCrLf &
            "        Where &= "" And O_Mark=0""" & vbCrLf &
            "    Case 2 '已处理(待取票)" & vbCrLf &
            "        Where &= "" And O_Mark=2""" & vbCrLf &
            "    Case 3 '已取票(待点评)" & vbCrLf &
            "        Where &= "" And O_Mark=3""" & vbCrLf &
            "    Case 4 '已点评(待审核)" & vbCrLf &
            "        Where &= "" And O_Mark=4""" & vbCrLf &
            "    Case 5 '已结束" & vbCrLf &
            "        Where &= "" And O_Mark=5""" & vbCrLf &
            "    Case 6 '已取消" & vbCrLf &
            "        Where &= "" And O_Mark=1""" & vbCrLf &
            "End Select" & vbCrLf &
            PagerStr(PageSize, "SceneryOrder.Count(Where)", """O_ID,O_SceneryId,S_Name,T_Name,O_PlayDate,O_Quantity,O_FeesCount,O_BonusCount,O_Mark,O_Number,O_R_Pics,O_R_PicBonusCount"", ""["" & TablePrefix & ""SceneryOrder] INNER JOIN ["" & TablePrefix & ""Scenery] ON O_SceneryId=S_Id INNER JOIN ["" & TablePrefix & ""Tickets] ON O_TicketsId=T_Id"", Where, "" Order By O_ID Desc""", "Dr")
    End Function
#End Region

#Region "用户景点点评"
    ''' <summary>
    ''' Emits the review page logic for one scenery order. The rules match UserHotelReviews:
    ''' ReturnFields must include O_UserId and O_Mark and contain no double quote, the order must
    ''' belong to the session user, and it must be in state 3.
    ''' </summary>
    Public Shared Function UserSceneryReviews(ByVal ReturnFields As String) As String
        ' A state other than 3 writes that reviewing requires picking up the tickets. A save goes
        ' through SceneryReviews.Add, whose empty result means success and whose non-empty result
        ' is alerted.
        Return "If Member.CheckLogin = 0 Then" & vbCrLf &
            "   Response.Write(""<script>location='Login.aspx';</"" & ""script>"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim ThisId As Integer = Val(Request.QueryString(""Id""))" & vbCrLf &
            "Dim Dt As DataTable = SceneryOrder.GetData(ThisId,""" & ReturnFields & """)" & vbCrLf &
            "If Dt.Rows.Count = 0 OrElse Dt.Rows(0)(""O_UserId"") <> Val(GetSession(""UserID"")) Then" & vbCrLf &
            "    Dt.Dispose()" & vbCrLf &
            "    Response.Write(""参数错误！"")" & vbCrLf &
            "    Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "If Dt.Rows(0)(""O_Mark"") <> 3 Then" & vbCrLf &
            "   Dt.Dispose()" & vbCrLf &
            "   Response.Write(""取票后才能点评！"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim Temp As String" & vbCrLf &
            "If FilterStr(Request.QueryString(""act"")) = ""save"" Then" & vbCrLf &
            "   Dt.Dispose()" & vbCrLf &
            "   Temp = SceneryReviews.Add(ThisId)" & vbCrLf &
            "   If Temp <> """" Then" & vbCrLf &
            "   Response.Write(""<script>alert('"" & Temp & ""');history.go(-1);</"" & ""script>"")" & vbCrLf &
            "Else" & vbCrLf &
            "   Response.Write(""<script>alert('恭喜您提交成功，审核后我们将为您发送点评奖金！');location='SceneryOrderList.aspx';</"" & ""script>"")" & vbCrLf &
            "   End If" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            " End If"
    End Function

    ''' <summary>
    ''' Emits the user's scenery review history: orders in states 4 and 5 via O_Mark&gt;3, joined to
    ''' ticket and scenery names.
    ''' </summary>
    Public Shared Function UserSceneryReviewsList(ByVal PageSize As Integer) As String
        ' Sizes below 1 fall back to 3.
        If PageSize < 1 Then
            PageSize = 3
        End If
        Return "If Member.CheckLogin = 0 Then" & vbCrLf &
            "   Response.Write(""<script>location='Login.aspx';</"" & ""script>"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim UserId As Integer = Val(GetSession(""UserID""))" & vbCrLf &
            PagerStr(PageSize, "SceneryReviews.Count(""O_Mark>3 And O_UserID="" & UserId)", """O_Id,O_BonusCount,S_Name,O_SceneryId,O_R_Date,O_R_Count,T_Name,O_TicketsId,O_R_Text,O_R_Impression,O_R_Rating_0,O_R_Rating_1,O_R_Rating_2,O_R_Rating_3,O_R_Pics,O_R_PicBonusCount"", ""["" & TablePrefix & ""SceneryOrder] INNER JOIN ["" & TablePrefix & ""Tickets] ON O_TicketsId=T_Id INNER JOIN ["" & TablePrefix & ""Scenery] ON O_SceneryId=S_Id"", ""O_Mark>3 And O_UserId="" & UserId, ""Order By O_Id Desc""", "Dr")
    End Function
#End Region

#Region "用户景点收藏列表"
    ''' <summary>
    ''' Emits the user's scenery favorites list, the F_Type 1 rows, with a delete action that calls
    ''' SceneryFavorites.Del with the session user id.
    ''' </summary>
    Public Shared Function UserSceneryFavorites(ByVal PageSize As Integer) As String
        ' Sizes below 1 fall back to 10.
        If PageSize < 1 Then
            PageSize = 10
        End If
        Return "If Member.CheckLogin() = 0 Then" & vbCrLf &
            "   Response.Redirect(WebPath & ""UserCenter/Login.aspx?PageUrl="" & Server.UrlEncode(Request.Url.ToString()))" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim UserId As Integer = Val(GetSession(""UserID""))" & vbCrLf &
            "If Request.QueryString(""act"")=""del"" Then" & vbCrLf &
            "   SceneryFavorites.Del(UserID)" & vbCrLf &
            "   Response.Write(""<script>alert('删除成功!');location='SceneryFavorites.aspx';</"" & ""script>"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            PagerStr(PageSize, "SceneryFavorites.Count(UserID)", """F_ID,S_ID,S_Name"", ""["" & TablePrefix & ""Favorites] INNER JOIN ["" & TablePrefix & ""Scenery] ON F_Adid=S_ID"", ""F_Type=1 And F_UserId="" & UserId, ""Order By F_ID Desc""", "Dr")
    End Function
#End Region

#Region "用户景点问答"
    ''' <summary>
    ''' Emits the user's own scenery questions, the Q_Type 1 rows, newest first.
    ''' </summary>
    Public Shared Function UserSceneryQuestions(ByVal PageSize As Integer) As String
        ' Sizes below 1 fall back to 8.
        If PageSize < 1 Then
            PageSize = 8
        End If
        Return "If Member.CheckLogin = 0 Then" & vbCrLf &
            "   Response.Write(""<script>location='Login.aspx';</"" & ""script>"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim UserId As Integer = Val(GetSession(""UserID""))" & vbCrLf &
            PagerStr(PageSize, "Questions.Count(""Q_Type=1 And Q_UserID="" & UserId)", """Q_ID,Q_Questions,Q_QDate,Q_Answers,Q_ADate"", ""["" & TablePrefix & ""Questions]"", ""Q_Type=1 And Q_UserId="" & UserId, ""Order By Q_ID Desc""", "Dr")
    End Function
#End Region

#Region "线路列表"
    ''' <summary>
    ''' Emits a travel line search with category, duration, topic, price and keyword filters plus
    ''' one of six explicit sorts.
    ''' </summary>
    Public Shared Function LineList(ByVal PageSize As Integer) As String
        ' Only an exact 0 becomes 10. A negative size passes through unchanged.
        If PageSize = 0 Then
            PageSize = 10
        End If
        ' The category lookup runs only when TID > 0, so otherwise TPath stays "" and TPID stays
        ' 0. Days 9 means more than 8 days, while 1 to 8 match exactly. Topics match inside a
        ' comma-delimited L_TopicsId, as in SceneryList. Mid(Where, 6) removes the whole leading "
        ' And ", so " And L_Price > 99" becomes "L_Price > 99". OrderId 1 to 6 picks one key, and
        ' any other value, including 0, uses L_Tj, L_OrderID and L_ID descending.
        Return "Dim TID,TPID, Days, Topics, p1, p2, OrderId As Integer" & vbCrLf &
            "Dim TPath, TName,Where, OrderBy As String" & vbCrLf &
            "Dim Key As String = FilterStr(Request.QueryString(""Key""))" & vbCrLf &
            "TID = Val(Request.QueryString(""TID""))" & vbCrLf &
            "Days = Val(Request.QueryString(""Days""))" & vbCrLf &
            "Topics = Val(Request.QueryString(""Topics""))" & vbCrLf &
            "p1 = Val(Request.QueryString(""p1""))" & vbCrLf &
            "p2 = Val(Request.QueryString(""p2""))" & vbCrLf &
            "OrderId = Val(Request.QueryString(""OrderId""))" & vbCrLf &
            "TPath = """"" & vbCrLf &
            "TName = """"" & vbCrLf &
            "'拼写条件与排序" & vbCrLf &
            "Where = """"" & vbCrLf &
            "If TID > 0 Then '当前分类" & vbCrLf &
            "   Category.LineCategory.GetData(TID, TPID, TPath, TName)" & vbCrLf &
            "   Where &= "" And L_CategoryPath Like '"" & TPath & ""%'""" & vbCrLf &
            "End If" & vbCrLf &
            "If Days = 9 Then" & vbCrLf &
            "    Where &= "" And L_TravelDays>8""" & vbCrLf &
            "ElseIf Days > 0 Then" & vbCrLf &
            "    Where &= "" And L_TravelDays = "" & Days" & vbCrLf &
            "End If" & vbCrLf &
            "If Topics > 0 Then" & vbCrLf &
            "   Where &= "" And L_TopicsId Like '%,"" & Topics & "",%'""" & vbCrLf &
            "End If" & vbCrLf &
            "If p1 > 0 Then" & vbCrLf &
            "   Where &= "" And L_Price > "" & (p1 - 1)" & vbCrLf &
            "End If" & vbCrLf &
            "If p2 > 0 Then" & vbCrLf &
            "   Where &= "" And L_Price < "" & (p2 + 1)" & vbCrLf &
            "End If" & vbCrLf &
            "If Key <> """" Then" & vbCrLf &
            "   Where &= "" And L_Name Like '%"" & Key & ""%'""" & vbCrLf &
            "End If" & vbCrLf &
            "If Where <> """" Then" & vbCrLf &
            "   Where = Mid(Where, 6)" & vbCrLf &
            "End If" & vbCrLf &
            "Select Case OrderId" & vbCrLf &
            "   Case 1" & vbCrLf &
            "       OrderBy = ""Order By L_ID""" & vbCrLf &
            "   Case 2" & vbCrLf &
            "       OrderBy = ""Order By L_ID Desc""" & vbCrLf &
            "   Case 3" & vbCrLf &
            "       OrderBy = ""Order By L_Price""" & vbCrLf &
            "   Case 4" & vbCrLf &
            "       OrderBy = ""Order By L_Price Desc""" & vbCrLf &
            "   Case 5" & vbCrLf &
            "       OrderBy = ""Order By L_TravelDays Desc""" & vbCrLf &
            "   Case 6" & vbCrLf &
            "       OrderBy = ""Order By L_TravelDays""" & vbCrLf &
            "   Case Else" & vbCrLf &
            "       OrderBy = ""Order By L_Tj Desc,L_OrderID Desc,L_ID Desc""" & vbCrLf &
            "End Select" & vbCrLf &
            PagerStr(PageSize, "LineData.Count(Where)", """L_ID,L_Name,L_TravelDays,L_StartDate,L_SpecialServices,L_PreviewPic,L_CategoryPath,L_Tj,L_Price,L_OrderID"", ""["" & TablePrefix & ""Line]"", Where, OrderBy", "Dr")
    End Function
#End Region

#Region "线路信息"
    ''' <summary>
    ''' Emits the line detail loader. It leaves the row in Dr and ThisID declared. The text ends
    ''' with a line break, so fragments appended after it get an extra blank line, which does not
    ''' change the code.
    ''' </summary>
    Public Shared Function LineShow() As String
        Return "Dim ThisID As Integer = Val(Request.QueryString(""ID""))" & vbCrLf &
            "Dim Dt As DataTable = LineData.GetData(ThisID)" & vbCrLf &
            "Dim Dr As DataRow" & vbCrLf &
            "If Dt.Rows.Count = 0 Then" & vbCrLf &
            "   Dt.Clear()" & vbCrLf &
            "   Response.Write(""参数错误"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dr = Dt.Rows(0)" & vbCrLf &
            "Dt = Nothing" & vbCrLf
    End Function
#End Region

#Region "线路图片"
    ''' <summary>
    ''' Emits the line detail block plus the P_Mark=1 pictures for that line.
    ''' </summary>
    Public Shared Function LinePic(ByVal PageSize As Integer) As String
        ' Sizes below 1 fall back to 15.
        If PageSize < 1 Then
            PageSize = 15
        End If
        ' The reader is named Dr1 because LineShow's Dr holds the line row, and ThisId binds to
        ' LineShow's ThisID.
        Return LineShow() & vbCrLf & PagerStr(PageSize, "LinePic.Count(""P_Mark=1 And P_L_Id="" & ThisId)", """*"", ""["" & TablePrefix & ""LinePic]"", ""P_Mark=1 And P_L_Id="" & ThisId, ""Order By P_OrderId,P_Id Desc""", "Dr1")
    End Function
#End Region

#Region "线路收藏"
    ''' <summary>
    ''' Emits the add-to-favorites action for a line. LineFavorites.Add's 1 writes a parameter
    ''' error, 2 means already saved, and any other value means success. Both alerts return to
    ''' Line/Show.aspx for the same id.
    ''' </summary>
    Public Shared Function LineFavorites() As String
        Return "If Member.CheckLogin() = 0 Then" & vbCrLf &
            "   Response.Redirect(WebPath & ""UserCenter/Login.aspx?PageUrl="" & Server.UrlEncode(Request.Url.ToString()))" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim LId As Integer = Val(Request.QueryString(""id""))" & vbCrLf &
            "Select Case LineFavorites.Add(LId)" & vbCrLf &
            "    Case 1" & vbCrLf &
            "        Response.Write(""参数错误"")" & vbCrLf &
            "    Case 2" & vbCrLf &
            "        Response.Write(""<script>alert('抱歉，您已收藏！请到会员中心（我的线路收藏）查阅');location='"" & WebPath & ""Line/Show.aspx?id="" & LId & ""';</"" & ""script>"")" & vbCrLf &
            "    Case Else" & vbCrLf &
            "        Response.Write(""<script>alert('恭喜您，收藏成功！请到会员中心（我的线路收藏）查阅');location='"" & WebPath & ""Line/Show.aspx?id="" & LId & ""';</"" & ""script>"")" & vbCrLf &
            "End Select"
    End Function
#End Region

#Region "线路点评"
    ''' <summary>
    ''' Emits the line detail block plus ended (O_Mark=5) line orders as reviews, joined only to
    ''' users for U_Name.
    ''' </summary>
    Public Shared Function LineReviews(ByVal PageSize As Integer) As String
        ' Sizes below 1 fall back to 5.
        If PageSize < 1 Then
            PageSize = 5
        End If
        Return LineShow() & vbCrLf & PagerStr(PageSize, "LineReviews.Count(""O_Mark=5 And O_LineId="" & ThisId)", """O_Id,O_BonusCount,U_Name,O_R_Date,O_R_Count,O_R_Text,O_R_Impression,O_R_Pics,O_R_PicBonusCount"", ""["" & TablePrefix & ""LineOrder] INNER JOIN ["" & TablePrefix & ""User] ON O_UserID=U_ID"", ""O_Mark=5 And O_LineId="" & ThisId, ""Order By O_Id Desc""", "Dr1")
    End Function
#End Region

#Region "线路咨询"
    ''' <summary>
    ''' Emits line questions: a submit handler and a list after the line detail block.
    ''' </summary>
    Public Shared Function LineQuestions(ByVal PageSize As Integer) As String
        ' Sizes below 1 fall back to 8.
        If PageSize < 1 Then
            PageSize = 8
        End If
        ' The flow matches HotelQuestions. Type 2 is passed to Questions.Add and filtered with
        ' Q_Type=2, the value UserLineQuestions also uses.
        Return LineShow() & vbCrLf &
            "Member.CheckLogin()" & vbCrLf &
            "Dim UserID As Integer = Val(GetSession(""UserID""))" & vbCrLf &
            "If FilterStr(Request.QueryString(""act"")) = ""save"" Then" & vbCrLf &
            "   Dr = Nothing" & vbCrLf &
            "   If UserID = 0 Then" & vbCrLf &
            "       Response.Write(""<script>alert('请先登录！');history.go(-1);</"" & ""script>"")" & vbCrLf &
            "       Exit Sub" & vbCrLf &
            "   End If" & vbCrLf &
            "   If Not CheckCode(FilterStr(Request.Form(""Proof"")).ToLower) Then" & vbCrLf &
            "       Response.Write(""<script>alert('验证码错误，请刷新后重填！');history.go(-1);</"" & ""script>"")" & vbCrLf &
            "       Exit Sub" & vbCrLf &
            "   End If" & vbCrLf &
            "   If Questions.Add(2, ThisID, UserID, FilterStr(Request.form(""Questions""))) = 0 Then" & vbCrLf &
            "       Response.Write(""<script>alert('非法提交！');history.go(-1);</"" & ""script>"")" & vbCrLf &
            "       Exit Sub" & vbCrLf &
            "   End If" & vbCrLf &
            "   Response.Write(""<script>location='"" & System.Web.HttpUtility.JavaScriptStringEncode(Request.ServerVariables(""HTTP_REFERER"")) & ""';</"" & ""script>"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            PagerStr(PageSize, "Questions.Count(""Q_Type=2 And Q_Adid="" & ThisId)", """Q_ID,Q_Questions,Q_QDate,Q_Answers,Q_ADate,U_Name"", ""["" & TablePrefix & ""Questions] INNER JOIN ["" & TablePrefix & ""User] ON Q_UserId=U_ID"", "" Q_Adid="" & ThisId & "" And Q_Type=2"", ""Order By Q_ID Desc""", "Dr1")
    End Function
#End Region

#Region "线路预订"
    ''' <summary>
    ''' Emits line booking logic for a logged-in user. On act=save, after the captcha check,
    ''' LineOrder.Add receives only the line id. Its return value replaces ThisId as the new order
    ''' id, with 0 refused.
    ''' </summary>
    Public Shared Function LineBooking() As String
        ' Without save, the line row's price, bonus and date fields are copied into locals, and Dt
        ' is then cleared. The page reads only the locals. LPrice and the other Integer locals
        ' take the column values by implicit conversion.
        Return "If Member.CheckLogin() = 0 Then" & vbCrLf &
            "   Response.Redirect(WebPath & ""UserCenter/Login.aspx?PageUrl="" & Server.UrlEncode(Request.Url.ToString()))" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim ThisId As Integer = Val(Request.QueryString(""Id""))" & vbCrLf &
            "If FilterStr(Request.QueryString(""act"")) = ""save"" Then" & vbCrLf &
            "   If Not CheckCode(FilterStr(Request.Form(""Proof"")).ToLower) Then" & vbCrLf &
            "      Response.Write(""<script>alert('验证码错误!');history.go(-1);</"" & ""script>"")" & vbCrLf &
            "      Exit Sub" & vbCrLf &
            "   End If" & vbCrLf &
            "   ThisId = LineOrder.Add(ThisId)" & vbCrLf &
            "   If ThisId = 0 Then" & vbCrLf &
            "       Response.Write(""非法提交！"")" & vbCrLf &
            "       Exit Sub" & vbCrLf &
            "   End If" & vbCrLf &
            "   Response.Write(""<script>location='"" & WebPath & ""Line/OrderView.aspx?id="" & ThisId & ""';</"" & ""script>"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim LName,LSpecialPrice, LStartDate As String" & vbCrLf &
            "Dim LPrice,LChildrenPrice, LBonus, LChildrenBonus As Integer" & vbCrLf &
            "Dim Dt As DataTable = LineData.GetData(ThisId, ""L_Name,L_SpecialPrice,L_StartDate,L_Price,L_ChildrenPrice,L_Bonus,L_ChildrenBonus"")" & vbCrLf &
            "If Dt.Rows.Count = 0 Then" & vbCrLf &
            "   Dt.Clear()" & vbCrLf &
            "   Response.Write(""参数错误"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "LName = Dt.Rows(0)(""L_Name"")" & vbCrLf &
            "LSpecialPrice = Dt.Rows(0)(""L_SpecialPrice"")" & vbCrLf &
            "LStartDate = Dt.Rows(0)(""L_StartDate"")" & vbCrLf &
            "LPrice = Dt.Rows(0)(""L_Price"")" & vbCrLf &
            "LChildrenPrice = Dt.Rows(0)(""L_ChildrenPrice"")" & vbCrLf &
            "LBonus = Dt.Rows(0)(""L_Bonus"")" & vbCrLf &
            "LChildrenBonus = Dt.Rows(0)(""L_ChildrenBonus"")" & vbCrLf &
            "Dt.Clear()"
    End Function
#End Region

#Region "线路订单查阅"
    ''' <summary>
    ''' Emits the line order detail view for a logged-in user. Unlike the hotel and scenery views,
    ''' it does no city lookup.
    ''' </summary>
    Public Shared Function LineOrderView() As String
        ' The mapping follows the same numbering with line wording: 2 processed awaiting
        ' departure, 3 departed awaiting review, 4 reviewed awaiting approval. Values above 4 show
        ' as ended.
        Return "If Member.CheckLogin() = 0 Then" & vbCrLf &
            "    Response.Redirect(WebPath & ""UserCenter/Login.aspx?PageUrl="" & Server.UrlEncode(Request.Url.ToString()))" & vbCrLf &
            "    Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim OId As Integer = Val(Request.QueryString(""Id""))" & vbCrLf &
            "Dim Dt As DataTable = LineOrder.GetData(OId, ""O_Number,L_ID,L_Name,O_Mark,L_CategoryID,O_ID,O_Contact,O_Mobile,O_Email,O_Text,O_StartDate,o_adult,o_children,O_FeesCount,O_BonusCount,o_visitor,O_CancelReason,O_R_Pics,O_R_PicBonusCount"")" & vbCrLf &
            "Dim Dr As DataRow" & vbCrLf &
            "If Dt.Rows.Count = 0 Then" & vbCrLf &
            "   Dt.Clear()" & vbCrLf &
            "   Response.Write(""参数错误！"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dr = Dt.Rows(0)" & vbCrLf &
            "Dt = NoThing" & vbCrLf &
            "Dim Status As String" & vbCrLf &
            "Select Case Dr(""O_Mark"")" & vbCrLf &
            "    Case 0" & vbCrLf &
            "        Status = ""处理中""" & vbCrLf &
            "    Case 1" & vbCrLf &
            "        Status = ""已取消（原因："" & Dr(""O_CancelReason"").ToString() & ""）""" & vbCrLf &
            "    Case 2" & vbCrLf &
            "        Status = ""已处理(待出团)""" & vbCrLf &
            "    Case 3" & vbCrLf &
            "        Status = ""已出团(待点评)""" & vbCrLf &
            "    Case 4" & vbCrLf &
            "        Status = ""已点评(待审核)""" & vbCrLf &
            "    Case Else" & vbCrLf &
            "        Status = ""已结束""" & vbCrLf &
            "End Select"
    End Function
#End Region

#Region "用户线路订单列表"
    ''' <summary>
    ''' Emits the user's line order list with the shared Status-to-O_Mark mapping and a cancel
    ''' action through LineOrder.UserCancel.
    ''' </summary>
    Public Shared Function UserLineOrderList(ByVal PageSize As Integer) As String
        ' Sizes below 1 fall back to 10.
        If PageSize < 1 Then
            PageSize = 10
        End If
        ' A failed cancel writes that only processing orders can be cancelled. The list joins only
        ' the Line table for L_Name and L_CategoryID.
        Return "If Member.CheckLogin = 0 Then" & vbCrLf &
            "   Response.Write(""<script>location='Login.aspx';</"" & ""script>"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "If Request.QueryString(""act"") = ""close"" Then" & vbCrLf &
            "   If LineOrder.UserCancel(Val(GetSession(""UserId"")),Val(Request.QueryString(""id"")),""会员取消"") Then" & vbCrLf &
            "       Response.Write(""<script>alert('取消成功!');location='"" & WebPath & ""UserCenter/LineOrderList.aspx';</"" & ""script>"")" & vbCrLf &
            "   Else" & vbCrLf &
            "       Response.Write(""只有处理中的订单才能取消！"")" & vbCrLf &
            "   End If" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim Where As String = ""O_UserID="" & Val(GetSession(""UserID""))" & vbCrLf &
            "Dim Status As Integer = Val(Request.QueryString(""Status""))" & vbCrLf &
            "Select Case Status" & vbCrLf &
            "    Case 1 '处理中" & vbCrLf &
            "        Where &= "" And O_Mark=0""" & vbCrLf &
            "    Case 2 '已处理(待出团)" & vbCrLf &
            "        Where &= "" And O_Mark=2""" & vbCrLf &
            "    Case 3 '已出团(待点评)" & vbCrLf &
            "        Where &= "" And O_Mark=3""" & vbCrLf &
            "    Case 4 '已点评(待审核)" & vbCrLf &
            "        Where &= "" And O_Mark=4""" & vbCrLf &
            "    Case 5 '已结束" & vbCrLf &
            "        Where &= "" And O_Mark=5""" & vbCrLf &
            "    Case 6 '已取消" & vbCrLf &
            "        Where &= "" And O_Mark=1""" & vbCrLf &
            "End Select" & vbCrLf &
            PagerStr(PageSize, "LineOrder.Count(Where)", """L_ID,O_Number,L_Name,O_Mark,L_CategoryID,O_ID,O_Contact,O_Mobile,O_StartDate,o_adult,o_children,O_FeesCount,O_BonusCount,O_R_Pics,O_R_PicBonusCount"", ""["" & TablePrefix & ""LineOrder] INNER JOIN ["" & TablePrefix & ""Line] ON O_LineId=L_Id"", Where, "" Order By O_ID Desc""", "Dr")
    End Function
#End Region


#Region "用户线路点评"
    ''' <summary>
    ''' Emits the review page logic for one line order. ReturnFields must include O_UserId and
    ''' O_Mark and contain no double quote. The order must belong to the session user and be in
    ''' state 3. A save goes through LineReviews.Add, whose empty result means success.
    ''' </summary>
    Public Shared Function UserLineReviews(ByVal ReturnFields As String) As String
        ' Dt stays open on the non-save path so the page can fill its review form from it. Every
        ' save path disposes it before replying.
        Return "If Member.CheckLogin = 0 Then" & vbCrLf &
            "   Response.Write(""<script>location='Login.aspx';</"" & ""script>"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim ThisId As Integer = Val(Request.QueryString(""Id""))" & vbCrLf &
            "Dim Dt As DataTable = LineOrder.GetData(ThisId,""" & ReturnFields & """)" & vbCrLf &
            "If Dt.Rows.Count = 0 OrElse Dt.Rows(0)(""O_UserId"") <> Val(GetSession(""UserID"")) Then" & vbCrLf &
            "    Dt.Dispose()" & vbCrLf &
            "    Response.Write(""参数错误！"")" & vbCrLf &
            "    Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "If Dt.Rows(0)(""O_Mark"") <> 3 Then" & vbCrLf &
            "   Dt.Dispose()" & vbCrLf &
            "   Response.Write(""入住后才能点评！"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim Temp As String" & vbCrLf &
            "If FilterStr(Request.QueryString(""act"")) = ""save"" Then" & vbCrLf &
            "   Dt.Dispose()" & vbCrLf &
            "   Temp = LineReviews.Add(ThisId)" & vbCrLf &
            "   If Temp <> """" Then" & vbCrLf &
            "   Response.Write(""<script>alert('"" & Temp & ""');history.go(-1);</"" & ""script>"")" & vbCrLf &
            "Else" & vbCrLf &
            "   Response.Write(""<script>alert('恭喜您提交成功，审核后我们将为您发送点评奖金！');location='LineOrderList.aspx';</"" & ""script>"")" & vbCrLf &
            "   End If" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            " End If"
    End Function

    ''' <summary>
    ''' Emits the user's line review history: orders in states 4 and 5 via O_Mark&gt;3, joined to
    ''' Line for L_Name.
    ''' </summary>
    Public Shared Function UserLineReviewsList(ByVal PageSize As Integer) As String
        ' Sizes below 1 fall back to 3.
        If PageSize < 1 Then
            PageSize = 3
        End If
        Return "If Member.CheckLogin = 0 Then" & vbCrLf &
            "   Response.Write(""<script>location='Login.aspx';</"" & ""script>"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim UserId As Integer = Val(GetSession(""UserID""))" & vbCrLf &
            PagerStr(PageSize, "LineReviews.Count(""O_Mark>3 And O_UserID="" & UserId)", """O_Id,O_BonusCount,L_Name,O_LineId,O_R_Date,O_R_Count,O_R_Text,O_R_Impression,O_R_Rating_0,O_R_Rating_1,O_R_Rating_2,O_R_Rating_3,O_R_Pics,O_R_PicBonusCount"", ""["" & TablePrefix & ""LineOrder] INNER JOIN ["" & TablePrefix & ""Line] ON O_LineId=L_Id"", ""O_Mark>3 And O_UserId="" & UserId, ""Order By O_Id Desc""", "Dr")
    End Function
#End Region

#Region "用户线路收藏列表"
    ''' <summary>
    ''' Emits the user's line favorites list, the F_Type 2 rows, with a delete action that calls
    ''' LineFavorites.Del with the session user id.
    ''' </summary>
    Public Shared Function UserLineFavorites(ByVal PageSize As Integer) As String
        ' Sizes below 1 fall back to 10.
        If PageSize < 1 Then
            PageSize = 10
        End If
        Return "If Member.CheckLogin() = 0 Then" & vbCrLf &
            "   Response.Redirect(WebPath & ""UserCenter/Login.aspx?PageUrl="" & Server.UrlEncode(Request.Url.ToString()))" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim UserId As Integer = Val(GetSession(""UserID""))" & vbCrLf &
            "If Request.QueryString(""act"")=""del"" Then" & vbCrLf &
            "   LineFavorites.Del(UserID)" & vbCrLf &
            "   Response.Write(""<script>alert('删除成功!');location='LineFavorites.aspx';</"" & ""script>"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            PagerStr(PageSize, "LineFavorites.Count(UserID)", """F_ID,L_ID,L_Name"", ""["" & TablePrefix & ""Favorites] INNER JOIN ["" & TablePrefix & ""Line] ON F_Adid=L_ID"", ""F_Type=2 And F_UserId="" & UserId, ""Order By F_ID Desc""", "Dr")
    End Function
#End Region

#Region "用户线路问答"
    ''' <summary>
    ''' Emits the user's own line questions, the Q_Type 2 rows, newest first.
    ''' </summary>
    Public Shared Function UserLineQuestions(ByVal PageSize As Integer) As String
        ' Sizes below 1 fall back to 8.
        If PageSize < 1 Then
            PageSize = 8
        End If
        Return "If Member.CheckLogin = 0 Then" & vbCrLf &
            "   Response.Write(""<script>location='Login.aspx';</"" & ""script>"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim UserId As Integer = Val(GetSession(""UserID""))" & vbCrLf &
            PagerStr(PageSize, "Questions.Count(""Q_Type=2 And Q_UserID="" & UserId)", """Q_ID,Q_Questions,Q_QDate,Q_Answers,Q_ADate"", ""["" & TablePrefix & ""Questions]"", ""Q_Type=2 And Q_UserId="" & UserId, ""Order By Q_ID Desc""", "Dr")
    End Function
#End Region

#Region "用户奖金明细"
    ''' <summary>
    ''' Emits the logged-in user's bonus ledger from BonusDetails, newest B_Id first.
    ''' </summary>
    Public Shared Function BonusDetails(ByVal PageSize As Integer) As String
        ' Sizes below 1 fall back to 3.
        If PageSize < 1 Then
            PageSize = 3
        End If
        ' The count and the list share the B_UserID condition, so paging totals match the rows
        ' shown.
        Return "If Member.CheckLogin = 0 Then" & vbCrLf &
            "   Response.Write(""<script>location='Login.aspx';</"" & ""script>"")" & vbCrLf &
            "   Exit Sub" & vbCrLf &
            "End If" & vbCrLf &
            "Dim UserId As Integer = Val(GetSession(""UserID""))" & vbCrLf &
            PagerStr(PageSize, "BonusData.Count(""B_UserID="" & UserId)", """B_ID,B_BonusCount,B_Type,B_Date"", ""["" & TablePrefix & ""BonusDetails]"", ""B_UserID="" & UserId, ""Order By B_Id Desc""", "Dr")
    End Function
#End Region
End Class
