Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>Front end: home, members, forgotten password, news, messages, withdrawals, feedback, help and about.</summary>
Public Class AreaJTests
    ''' <summary>
    ''' Password of every member made in this class. It is stored as its 32-character MD5.
    ''' </summary>
    Private Const Pass As String = "pass123"

    ''' <summary>
    ''' Eight hex digits of a GUID, used to keep names, titles and keys apart between tests and
    ''' runs.
    ''' </summary>
    Private Shared Function Unique() As String
        Return Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>A member (name, e-mail name@example.com, the mobile given) who can log in with Pass; returns the name.</summary>
    Private Shared Function NewMember(Optional ByVal Mobile As String = "", Optional ByVal Bonus As Integer = 0) As String
        Dim Name As String = "j" & Unique()
        ' U_Mark 1 lets the member log in at once. The mobile is stored as given, empty by
        ' default.
        DbHelper.ExecuteNonQuery("Insert into [BV_User] (U_Name,U_Pass,U_Email,U_Mobile,U_Mark,U_Bonus) values ('" & Name & "','" & StringExt.MD5(Pass, 32) & "','" & Name & "@example.com','" & Mobile & "',1," & Bonus & ")")
        Return Name
    End Function

    Private Shared Function SignedIn(ByVal Name As String) As Browser
        ' Called before the first Browser, as in the other tests that reach the site over HTTP.
        Browser.EnsureGenerated()
        Dim B As New Browser()
        B.SignInMember(Name, Pass)
        Return B
    End Function

    ''' <summary>Changes one setting of BV_Sysset for the site (and this process) until the result is disposed.</summary>
    Private Class Setting
        Implements IDisposable
        ''' <summary>
        ''' Old holds the column's whole §-separated value from before the change. Dispose writes it
        ''' back unchanged.
        ''' </summary>
        Private ReadOnly Column, Old As String

        ''' <summary>
        ''' Reads the column, replaces only the part at Index and writes the rest back as it was.
        ''' For example, Old "a§b§c" with Index 1 and Value "0" becomes "a§0§c". An Index past the
        ''' last part throws before anything is written.
        ''' </summary>
        Public Sub New(ByVal Column As String, ByVal Index As Integer, ByVal Value As String)
            Me.Column = Column
            Old = Field("Select " & Column & " From [BV_Sysset]")
            Dim Parts() As String = Split(Old, "§")
            Parts(Index) = Value
            Write(Join(Parts, "§"))
        End Sub

        ''' <summary>
        ''' The UPDATE has no WHERE, so it sets the column in every BV_Sysset row. Quotes are
        ''' doubled to keep the SQL literal intact.
        ''' </summary>
        Private Sub Write(ByVal Value As String)
            DbHelper.ExecuteNonQuery("UpDate [BV_Sysset] Set " & Column & "='" & Value.Replace("'", "''") & "'")
            Dim Admin As New Browser()
            Admin.SignInAdmin()
            ' Clears the site's own cache through the back office, so pages served over HTTP read
            ' the new value.
            Admin.Get("Admin_CacheClear.aspx")
            ' In-process calls such as BLL.Member.Withdraw read this process's cache, so its
            ' matching entries go too. The key suffix is the column without its first two
            ' characters, lower-cased: "S_RegSet" gives "_sys_regset". ToList takes the keys
            ' before any removal, so the cache is not changed while it is being enumerated.
            For Each Key As String In Web.HttpRuntime.Cache.Cast(Of DictionaryEntry)().Select(Function(E) CStr(E.Key)).Where(Function(K) K.EndsWith("_sys_" & Column.Substring(2).ToLower())).ToList()
                Web.HttpRuntime.Cache.Remove(Key)
            Next
        End Sub

        ''' <summary>
        ''' Restores the old value through the same Write. A Using block therefore puts the setting
        ''' back even when an assertion inside it fails.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Write(Old)
        End Sub
    End Class

    ''' <summary>A site root of its own, whose web.config is the tests' App.config (mail settings included).</summary>
    Private Shared ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "bv-areaj") & "/"

    ''' <summary>Runs Work in an AppDomain hosting Root, with Args; returns the Result it sets.</summary>
    Private Shared Function OnSite(ByVal Work As CrossAppDomainDelegate, ByVal ParamArray Args() As String) As String
        ' The config file is copied over any earlier web.config on every call, so the site domain
        ' always sees the tests' current settings.
        Directory.CreateDirectory(Root)
        File.Copy(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile, Root & "web.config", True)
        ' The new domain reuses this domain's setup, so it loads the same assemblies from the same
        ' base directory.
        Dim Domain As AppDomain = AppDomain.CreateDomain("AreaJ", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            ' ".appPath" and ".appVPath" are the keys the ASP.NET runtime reads for the
            ' application's physical and virtual paths. Args travels as domain data because the
            ' callback takes no parameters.
            Domain.SetData(".appPath", Root) : Domain.SetData(".appVPath", "/") : Domain.SetData("Args", Args)
            Domain.SetData(".:!MonoAspNetHostedApp!:.", "yes") ' Mono reads Root's web.config only for a hosted application
            ' DoCallBack runs Work inside the new domain. Result is read before Finally unloads
            ' the domain, since its data is gone afterwards.
            Domain.DoCallBack(Work)
            Return CStr(Domain.GetData("Result"))
        Finally
            AppDomain.Unload(Domain)
        End Try
    End Function

    ''' <summary>Site domain work: the forgotten-password mail to the address Args(0); Result is the member's id.</summary>
    Private Shared Sub SendMailWork()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("zh-CN")
        Field("Select 1")
        ' Gives the mail code a current HttpContext over a dummy request whose output goes to a
        ' StringWriter. This way it can run outside a web server.
        Web.HttpContext.Current = New Web.HttpContext(New Web.Hosting.SimpleWorkerRequest("x.aspx", "", New StringWriter()))
        ' Type 0 sends by e-mail. The member id it returns is turned into a string so it can come
        ' back as domain data.
        AppDomain.CurrentDomain.SetData("Result", CStr(BLL.Member.ForgetPwdSend(0, CType(AppDomain.CurrentDomain.GetData("Args"), String())(0))))
    End Sub

    <Fact>
    Public Sub HomePageShowsTheHeaderAndTheLatestNews()
        Browser.EnsureGenerated()
        Dim Title As String = "J首页新闻" & Unique()
        ' Category 0 and a unique title, so the home page's latest-news block must show this very
        ' item.
        DbHelper.ExecuteNonQuery("Insert into [BV_News] (N_Title,N_CategoryID,N_Text) values ('" & Title & "',0,'x')")
        Dim Html As String = New Browser().Get("")
        ' Each header link must appear with exactly this href, including the leading slash.
        For Each Link As String In {"/", "/News/List.aspx", "/Hotel/List.aspx", "/Scenery/List.aspx", "/Line/List.aspx", "/Help.aspx", "/About.aspx", "/FeedBack.aspx", "/UserCenter/Login.aspx", "/UserCenter/Reg.aspx", "/UserCenter/"}
            Assert.Contains("href=""" & Link & """", Html)
        Next
        Assert.Contains(">" & Title & "</a>", Html)
    End Sub

    <Fact>
    Public Sub RegisterLogInEditTheProfileAndLogOut()
        Browser.EnsureGenerated()
        Dim B As New Browser()
        Dim Name As String = "j" & Unique()
        ' Over HTTP no captcha code was ever issued, so any Proof is refused.
        Assert.Contains("验证码错误", B.Post("UserCenter/Reg.aspx?act=save", "", "U_Name", Name, "U_Pass", Pass, "U_Email", Name & "@example.com", "Proof", "nope"))
        ' The captcha stands in the way over HTTP: the registration itself runs in process, with the code "seen".
        InProcess.NewRequest("act=save", "U_Name", Name, "U_Pass", Pass, "U_Email", Name & "@example.com", "U_RealName", "张三", "Proof", "abcd")
        ' Puts into the session the same code that was posted as Proof, which makes Reg's captcha
        ' check pass.
        StringExt.SetSession(StringExt.CheckCodeKey, "abcd")
        Assert.True(BLL.Member.Reg() > 0)

        Assert.Contains("欢迎您，" & Name, B.Post("UserCenter/Login.aspx?act=login", "", "UserName", Name, "UserPass", Pass))
        ' A 3-character password is refused before anything is saved.
        Assert.Contains("密码最少为6位", B.Post("UserCenter/Profile.aspx?act=save", "", "U_Pass", "123"))
        Assert.Contains("资料已保存", B.Post("UserCenter/Profile.aspx?act=save", "", "U_Email", Name & "@example.com", "U_RealName", "李四", "U_Address", "杭州西湖"))
        ' The saved address comes back as the field's value on the profile form.
        Assert.Contains("value=""杭州西湖""", B.Get("UserCenter/Profile.aspx"))
        B.Get("UserCenter/Login.aspx?act=out")
        ' After logging out, the member centre shows the login box again.
        Assert.Contains("会员登录", B.Get("UserCenter/"))
    End Sub

    <Fact>
    Public Sub ForgottenPasswordByMailLinkAndBySmsCode()
        Browser.EnsureGenerated()
        ' Random.Next's upper bound is exclusive, so this adds 8 digits from 10000000 to 99999998
        ' and gives an 11-digit mobile.
        Dim Mobile As String = "139" & New Random().Next(10000000, 99999999)
        Dim Name As String = NewMember(Mobile)
        Dim B As New Browser()
        ' Type 0 is the e-mail route. Without a valid captcha nothing is sent.
        Assert.Contains("验证码错误", B.Post("UserCenter/ForgetPwd.aspx?act=send", "", "Type", "0", "EmailMobile", Name & "@example.com", "Proof", "nope"))

        ' By e-mail: the link in the mail leads to the new-password form; the code works once.
        Dim Id As Integer = Val(OnSite(AddressOf SendMailWork, Name & "@example.com"))
        ' Single fails if no mail, or more than one, in the pickup folder was addressed to this
        ' member.
        Dim Mail As String = Directory.GetFiles(Root & "App_Data/Mail", "*.eml").Select(Function(F) File.ReadAllText(F)).Single(Function(T) T.Contains("To: " & Name & "@"))
        ' The body starts after the first blank line that ends the headers. It is read as one
        ' base64 block of UTF-8 text.
        Dim Body As String = Text.Encoding.UTF8.GetString(Convert.FromBase64String(Mail.Substring(Mail.IndexOf(vbCrLf & vbCrLf)).Trim()))
        ' The link carries the member id and a one-time code made of word characters.
        Dim Link As String = Regex.Match(Body, "UserCenter/ForgetPwd\.aspx\?act=forget&id=" & Id & "&Code=\w+").Value
        ' Opening the link returns a page that redirects with a script location='/...'. Its path,
        ' without the leading slash, is fetched to get the new-password form.
        Dim Form As String = B.Get(Regex.Match(B.Get(Link), "location='/([^' ]+)").Groups(1).Value)
        ' The form's action is HTML-encoded, so &amp; becomes & before it is posted to.
        Dim Edit As String = Regex.Match(Form, "action=""(ForgetPwd\.aspx\?act=edit[^""]+)""").Groups(1).Value.Replace("&amp;", "&")
        Assert.Contains("密码最少为6位", B.Post("UserCenter/" & Edit, "", "U_Pass", "short"))
        ' A valid password is saved and the reply sends the member to the member centre.
        Assert.Contains("location='/UserCenter/'", B.Post("UserCenter/" & Edit, "", "U_Pass", "mailpass1"))
        ' The same code is refused once used.
        Assert.Contains("验证码错误", B.Post("UserCenter/" & Edit, "", "U_Pass", "mailpass2"))
        Assert.Equal(StringExt.MD5("mailpass1", 32), Field("Select U_Pass From [BV_User] Where U_ID=" & Id))

        ' By mobile: the code the SMS gateway recorded.
        InProcess.NewRequest()
        ' Type 1 sends the code by SMS to the mobile, and it finds the same member.
        Assert.Equal(Id, BLL.Member.ForgetPwdSend(1, Mobile))
        ' While the code is pending, the e-mail is changed only with the account's password.
        InProcess.NewRequest("ID=" & Id, "Email", "n" & Name & "@example.com", "Pass", "wrongpass")
        ' The wrong account password must throw and leave the e-mail unchanged.
        Assert.Throws(Of BrisaViaException)(Sub() BLL.Member.ChangeEmail())
        InProcess.NewRequest("ID=" & Id, "Email", "n" & Name & "@example.com", "Pass", "mailpass1")
        BLL.Member.ChangeEmail()
        Assert.Equal("n" & Name & "@example.com", Field("Select U_Email From [BV_User] Where U_ID=" & Id))
        ' Takes the last outbox line that holds this mobile between tabs, and reads the 6-digit
        ' code at its end.
        Dim Code As String = Regex.Match(File.ReadAllLines(SmsGateway.Sms.OutboxFile).Last(Function(L) L.Contains(vbTab & Mobile & vbTab)), "(\d{6})$").Value
        Assert.Contains("请输入", B.Get("UserCenter/ForgetPwd.aspx?id=" & Id))
        ' Picks a code that surely differs from the real one: 111111 if the real code is 000000,
        ' otherwise 000000.
        Assert.Contains("验证码错误", B.Post("UserCenter/ForgetPwd.aspx?act=forget&id=" & Id, "", "Code", If(Code = "000000", "111111", "000000")))
        ' The right code leads on to the edit step, with the code carried in the link.
        Assert.Contains("&Code=" & Code, B.Post("UserCenter/ForgetPwd.aspx?act=forget&id=" & Id, "", "Code", Code))
        B.Post("UserCenter/ForgetPwd.aspx?act=edit&id=" & Id & "&Code=" & Code, "", "U_Pass", "smspass1")
        ' A fresh browser logs in with the mobile as user name and the password set through the
        ' SMS route.
        Assert.Contains("欢迎您，" & Name, New Browser().Post("UserCenter/Login.aspx?act=login", "", "UserName", Mobile, "UserPass", "smspass1"))
    End Sub

    <Fact>
    Public Sub NewsListSearchArticlePagesAndComments()
        Browser.EnsureGenerated()
        Dim Key As String = "J新闻" & Unique()
        Dim Id As Integer
        ' The <hr /> splits the article into pages, so page 2 must show the text after it.
        DbHelper.ExecuteNonQuery(Id, "Insert into [BV_News] (N_Title,N_CategoryID,N_Text) values ('" & Key & "甲',0,'第一页<hr />第二页')")
        DbHelper.ExecuteNonQuery("Insert into [BV_News] (N_Title,N_CategoryID,N_Text) values ('" & Key & "乙',0,'x')")
        Dim B As New Browser()
        ' The key holds Chinese characters, so it is escaped for the query string.
        Dim List As String = B.Get("News/List.aspx?Key=" & Uri.EscapeDataString(Key))
        Assert.Contains("Show.aspx?Id=" & Id & """>" & Key & "甲", List)
        Assert.Contains(Key & "乙", List)
        Assert.Contains("第二页", B.Get("News/Show.aspx?Id=" & Id & "&Page=2"))
        ' An empty review is refused as an invalid submission.
        Assert.Contains("非法提交", B.Post("News/Reviews.aspx?act=save&Id=" & Id, "", "R_Text", ""))
        Assert.Contains("点评成功", B.Post("News/Reviews.aspx?act=save&Id=" & Id, "", "R_Text", "It's 好"))
        ' The straight apostrophe that was posted is shown as a typographic one.
        Assert.Contains("It’s 好", B.Get("News/Reviews.aspx?Id=" & Id))
    End Sub

    <Fact>
    Public Sub MemberReadsTheirMessagesAndNotOthers()
        Dim Name As String = NewMember()
        ' Val returns a Double, which is narrowed to Integer here.
        Dim Uid As Integer = Val(Field("Select U_ID From [BV_User] Where U_Name='" & Name & "'"))
        Dim Mine As String = "J消息" & Unique(), Others As String = "J他人" & Unique()
        BLL.Message.Add(Uid, Mine, "正文" & Mine, 0)
        ' A message for a user id far from this member's, so it must stay out of this member's
        ' list.
        BLL.Message.Add(Uid + 100000, Others, "x", 0)
        Dim OthersId As String = Field("Select M_ID From [BV_Message] Where M_Title='" & Others & "'")
        Dim B As Browser = SignedIn(Name)
        Dim List As String = B.Get("UserCenter/MessageList.aspx")
        Assert.Contains(Mine, List)
        Assert.DoesNotContain(Others, List)
        ' Reads the message id from the list link whose text is this member's title.
        Dim MineId As String = Regex.Match(List, "Message\.aspx\?Id=(\d+)"">" & Mine).Groups(1).Value
        Assert.Contains("正文" & Mine, B.Get("UserCenter/Message.aspx?Id=" & MineId))
        ' Opening another member's message by its id gives the parameter-error message instead of
        ' its text.
        Assert.Contains("参数错误", B.Get("UserCenter/Message.aspx?Id=" & OthersId))
    End Sub

    <Fact>
    Public Sub WithdrawalRequestListAndBonusHistory()
        Dim Name As String = NewMember(Bonus:=300)
        Dim Uid As String = Field("Select U_ID From [BV_User] Where U_Name='" & Name & "'")
        ' Bonus entries of type 2 (180) and type 7 (120), used for the bonus-history labels below.
        DbHelper.ExecuteNonQuery("Insert into [BV_BonusDetails] (B_UserId,B_Type,B_BonusCount) values (" & Uid & ",2,180)")
        DbHelper.ExecuteNonQuery("Insert into [BV_BonusDetails] (B_UserId,B_Type,B_BonusCount) values (" & Uid & ",7,120)")
        Dim B As Browser = SignedIn(Name)
        Dim Fields() As String = {"BankName", "招商银行", "KardName", "张三", "KardID", "6225880123456789", "CardId", "110105199003071239", "Mobile", "13900000001"}
        ' 50 is refused as a wrong amount, while the 120 posted next is accepted.
        Assert.Contains("提现金额错误", B.Post("UserCenter/Withdraw.aspx?act=save", "", Fields.Concat({"Money", "50"}).ToArray()))
        Assert.Contains("提现申请已提交", B.Post("UserCenter/Withdraw.aspx?act=save", "", Fields.Concat({"Money", "120"}).ToArray()))
        Dim Page As String = B.Get("UserCenter/Withdraw.aspx")
        ' 300 minus the 120 requested leaves 180 available.
        Assert.Contains("可用奖金：180", Page)
        Assert.Contains("<tr><td>120</td><td>张三</td>", Page)
        Dim Bonus As String = B.Get("UserCenter/BonusDetails.aspx")
        ' The history names type 2 a hotel order and type 7 registration, each next to its amount.
        Assert.Contains("<td>酒店订单</td><td>180</td>", Bonus)
        Assert.Contains("<td>注册</td><td>120</td>", Bonus)
    End Sub

    <Fact>
    Public Sub FeedbackHelpAndAboutPages()
        Browser.EnsureGenerated()
        Dim Tag As String = Unique()
        Dim B As New Browser()
        ' Feedback without contact details is refused as an invalid submission.
        Assert.Contains("非法提交", B.Post("FeedBack.aspx?act=save", "", "F_Type", "建议", "F_Text", "J反馈" & Tag, "F_Contact", ""))
        Assert.Contains("感谢您的反馈", B.Post("FeedBack.aspx?act=save", "", "F_Type", "建议", "F_Text", "J反馈" & Tag & " it's", "F_Contact", "j@example.com"))
        ' The straight apostrophe is stored as a typographic one.
        Assert.Equal("J反馈" & Tag & " it’s", Field("Select F_Text From [BV_FeedBack] Where F_Text Like 'J反馈" & Tag & "%'"))

        Dim Cid, HelpId, AboutId As Integer
        ' T_Type 1 makes this category a help category. The help item is filed under it.
        DbHelper.ExecuteNonQuery(Cid, "Insert into [BV_OtherCategory] (T_Name,T_Type) values ('J帮助类" & Tag & "',1)")
        DbHelper.ExecuteNonQuery(HelpId, "Insert into [BV_Help] (H_Title,H_CategoryId,H_Text) values ('J帮助" & Tag & "'," & Cid & ",'帮助正文" & Tag & "')")
        DbHelper.ExecuteNonQuery(AboutId, "Insert into [BV_About] (A_Title,A_Text) values ('J关于" & Tag & "','关于正文" & Tag & "')")
        Dim Admin As New Browser()
        Admin.SignInAdmin()
        ' The help and about pages are read after the site cache is cleared, so the rows added
        ' here appear.
        Admin.Get("Admin_CacheClear.aspx")
        Dim Help As String = B.Get("Help.aspx")
        Assert.Contains("J帮助类" & Tag, Help)
        Assert.Contains("Help.aspx?Id=" & HelpId & """>J帮助" & Tag, Help)
        Assert.Contains("帮助正文" & Tag, B.Get("Help.aspx?Id=" & HelpId))
        Assert.Contains("About.aspx?Id=" & AboutId & """>J关于" & Tag, B.Get("About.aspx"))
        Assert.Contains("关于正文" & Tag, B.Get("About.aspx?Id=" & AboutId))
    End Sub

    <Fact>
    Public Sub RegSetSwitchesCloseRegistrationAndTheCaptcha()
        Browser.EnsureGenerated()
        Dim B As New Browser()
        Using New Setting("S_RegSet", 0, "0")
            ' With part 0 of S_RegSet at 0, the page shows the registration-closed text from
            ' S_RegClose.
            Assert.Contains(Field("Select S_RegClose From [BV_Sysset]"), B.Get("UserCenter/Reg.aspx"))
        End Using
        Using New Setting("S_RegSet", 2, "0")
            ' With part 2 at 0 the form has no captcha field. The post below, without Proof, must
            ' still register.
            Assert.DoesNotContain("Proof", B.Get("UserCenter/Reg.aspx"))
            Dim Name As String = "j" & Unique()
            Assert.Contains("注册成功", B.Post("UserCenter/Reg.aspx?act=save", "", "U_Name", Name, "U_Pass", Pass, "U_Email", Name & "@example.com"))
            Assert.Equal("1", Field("Select Count(*) From [BV_User] Where U_Name='" & Name & "'"))
        End Using
        ' After Dispose restores the setting, the captcha field is back.
        Assert.Contains("Proof", B.Get("UserCenter/Reg.aspx"))
    End Sub

    <Fact>
    Public Sub FailedLoginsAreCountedUntilTheCaptchaIsAsked()
        Browser.EnsureGenerated()
        Dim Name As String = NewMember()
        Dim B As New Browser()
        ' The failure count is kept per session, so this browser's cookies carry it.
        Assert.DoesNotContain("Proof", B.Post("UserCenter/Login.aspx?act=login", "", "UserName", Name, "UserPass", "wrong1"))
        ' A name that does not exist counts as a failure too.
        Assert.DoesNotContain("Proof", B.Post("UserCenter/Login.aspx?act=login", "", "UserName", "nobody" & Unique(), "UserPass", "wrong2"))
        ' After two failures, the reply to the third attempt already asks for the captcha.
        Assert.Contains("Proof", B.Post("UserCenter/Login.aspx?act=login", "", "UserName", Name, "UserPass", "wrong3"))
        ' With the captcha required, even the right password fails without a valid code.
        Assert.Contains("验证码错误", B.Post("UserCenter/Login.aspx?act=login", "", "UserName", Name, "UserPass", Pass))
        ' A successful login clears the count.
        InProcess.NewRequest()
        ' A fresh in-process request gives a session with no count, so one failure makes it
        ' exactly 1.
        BLL.Member.Login(Name, "wrong")
        Assert.Equal(1.0, Val(StringExt.GetSession("UserErrorLogin")))
        ' A successful login returns an empty string and resets the count to 0.
        Assert.Equal("", BLL.Member.Login(Name, Pass))
        Assert.Equal(0.0, Val(StringExt.GetSession("UserErrorLogin")))
    End Sub

    <Fact>
    Public Sub CloseWebClosesTheSite()
        Browser.EnsureGenerated()
        Dim B As New Browser()
        ' Part 10 of S_WebSet is the notice the closed site shows.
        Dim Notice As String = Split(Field("Select S_WebSet From [BV_Sysset]"), "§")(10)
        Dim Closed As String
        ' Part 9 at 0 closes the site for as long as the Using block lasts.
        Using New Setting("S_WebSet", 9, "0")
            Closed = B.Get("index.aspx")
        End Using
        ' While closed, the page body is only the notice.
        Assert.Equal(Notice, Closed.Trim())
        Assert.Contains("/News/List.aspx", B.Get("index.aspx"))
    End Sub

    <Fact>
    Public Sub WithdrawalsKeepToTheMinimumTheBalanceAndHundreds()
        Dim Name As String = NewMember(Bonus:=250)
        ' Each call builds a new request, logs the member in again and returns Withdraw's message,
        ' which is empty on success.
        Dim Try_ = Function(Money As String) As String
                       InProcess.NewRequest("act=save", "Money", Money, "BankName", "中国银行", "KardName", "王五", "KardID", "6225880123456789", "CardId", "110105199003071239", "Mobile", "13900000001")
                       BLL.Member.Login(Name, Pass)
                       Return BLL.Member.Withdraw()
                   End Function
        ' 99 is below the minimum.
        Assert.Equal("提现金额错误", Try_("99"))
        ' 300 is more than the 250 bonus.
        Assert.Equal("余额不足", Try_("300"))
        Using New Setting("S_WebSet", 17, "1")
            ' With part 17 of S_WebSet at 1, an amount that is not a whole hundred, such as 150,
            ' is refused.
            Assert.Equal("提现金额错误", Try_("150"))
        End Using
        Assert.Equal("", Try_("150"))
        ' The successful 150 leaves 250 - 150 = 100.
        Assert.Equal("100", Field("Select U_Bonus From [BV_User] Where U_Name='" & Name & "'"))
    End Sub

    <Fact>
    Public Sub RejectedWithdrawalIsCorrectedAndSentAgain()
        Dim Name As String = NewMember(Bonus:=300)
        Dim Uid As String = Field("Select U_ID From [BV_User] Where U_Name='" & Name & "'")
        Dim B As Browser = SignedIn(Name)
        Dim Fields() As String = {"BankName", "招商银行", "KardName", "张三", "KardID", "6225880123456789", "CardId", "110105199003071239", "Mobile", "13900000001"}
        ' The request takes 150 from the 300 bonus and is the member's only withdrawal, so the
        ' Select below finds its id.
        Assert.Contains("提现申请已提交", B.Post("UserCenter/Withdraw.aspx?act=save", "", Fields.Concat({"Money", "150"}).ToArray()))
        Dim Id As String = Field("Select W_ID From [BV_Withdraw] Where W_UserId=" & Uid)
        Dim Admin As New Browser() : Admin.SignInAdmin()
        ' W_Mark 1 with a reason rejects the request.
        Admin.Post("Admin_Withdraw.aspx?Id=" & Id, Admin.Get("Admin_Withdraw.aspx?Id=" & Id), "W_Mark", "1", "W_RejectReason", "账号不符", "Button1", "保存")
        ' The member's list shows the reason with a link that reopens the request for editing.
        Assert.Contains("账号不符 <a href=""Withdraw.aspx?id=" & Id & """>", B.Get("UserCenter/Withdraw.aspx"))
        Dim Page As String = B.Get("UserCenter/Withdraw.aspx?id=" & Id)
        ' The edit form posts to act=edit for this id and comes prefilled with the old amount.
        Assert.Contains("action=""Withdraw.aspx?act=edit&amp;id=" & Id & """", Page) : Assert.Contains("name=""Money"" value=""150""", Page)
        ' Editing keeps to the same amount rules as a new request, so 50 is refused.
        Assert.Contains("提现金额错误", B.Post("UserCenter/Withdraw.aspx?act=edit&id=" & Id, "", Fields.Concat({"Money", "50"}).ToArray()))
        Assert.Contains("提现申请已提交", B.Post("UserCenter/Withdraw.aspx?act=edit&id=" & Id, "", Fields.Concat({"Money", "200"}).ToArray()))
        ' Pending again, and the bonus follows the larger amount: 300 - 200.
        Assert.Contains("<tr><td>200</td><td>张三</td>", B.Get("UserCenter/Withdraw.aspx"))
        Assert.Equal("100", Field("Select U_Bonus From [BV_User] Where U_ID=" & Uid))
        ' The lazy match ties the 200 amount to the nearest pending label after it.
        Assert.Matches("<td>200</td>[\s\S]*?<td>待处理</td>", Admin.Get("Admin_WithdrawList.aspx?UserId=" & Uid))
    End Sub
End Class
