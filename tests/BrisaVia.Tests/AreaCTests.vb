Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Web

''' <summary>Back office: administrators, system settings, caches, cities, feedback, notices.</summary>
Public Class AreaCTests
    Shared Sub New()
        ' Read the settings before anything of System.Web does: Mono then reads them from a web application's files.
        DbHelper.ExecuteScalar(CommandType.Text, "Select " & StringExt.TablePrefix.Length)
    End Sub

    ''' <summary>
    ''' Each call gives a new Browser with its own cookies, signed in with SignInAdmin's default
    ''' account, so tests never share a session.
    ''' </summary>
    Private Shared Function SuperAdmin() As Browser
        Dim B As New Browser() : B.SignInAdmin()
        Return B
    End Function

    ''' <summary>Adds an administrator through Admin_Admin.aspx and returns its ID.</summary>
    Private Shared Function AddAdmin(ByVal B As Browser, ByVal Name As String, ByVal Pass As String, ByVal Permissions As String) As Integer
        ' Posts back the form from the preceding Get, so the page's hidden fields go with it;
        ' oPass carries the same value as UserPass. A successful add answers with something that
        ' names Admin_AdminList.aspx, and the assert requires it.
        Dim Answer As String = B.Post("Admin_Admin.aspx", B.Get("Admin_Admin.aspx"), "UserName", Name, "UserPass", Pass, "oPass", Pass, "Permissions", Permissions, "Button1", "提交")
        Assert.Contains("Admin_AdminList.aspx", Answer)
        ' Searches the list for the name and takes the ID cell of the row whose next cell is
        ' exactly that name. If no row matches, the group is empty and CInt throws, which fails
        ' the test.
        Return CInt(Regex.Match(B.Get("Admin_AdminList.aspx?Key=" & Name), "<td>(\d+)</td><td>" & Name & "</td>").Groups(1).Value)
    End Function

    ''' <summary>What a browser would post from the page's form: text, checked boxes, text areas, selections.</summary>
    Private Shared Function FormFields(ByVal Html As String) As Dictionary(Of String, String)
        ' Keyed by field name, so a later match for the same name overwrites an earlier one.
        Dim F As New Dictionary(Of String, String)
        For Each M As Match In Regex.Matches(Html, "<input ([^>]*)>")
            Dim A As New Dictionary(Of String, String)
            For Each P As Match In Regex.Matches(M.Groups(1).Value, "(\w+)=""([^""]*)""")
                A(P.Groups(1).Value) = WebUtility.HtmlDecode(P.Groups(2).Value)
            Next
            ' Skips nameless inputs, ASP.NET's own fields whose names start with two underscores,
            ' and submit buttons, so only data fields remain. A named input is expected to carry a
            ' type attribute.
            If Not A.ContainsKey("name") OrElse A("name").StartsWith("__") OrElse A("type") = "submit" Then Continue For
            ' Unchecked boxes and radios are left out, as a browser leaves them out; in a radio
            ' group only the checked one's value stays under the shared name.
            If (A("type") = "radio" OrElse A("type") = "checkbox") AndAlso Not A.ContainsKey("checked") Then Continue For
            ' A checked box without a value attribute yields "on", as a browser sends it; any
            ' other input without a value yields an empty string.
            F(A("name")) = If(A.ContainsKey("value"), A("value"), If(A("type") = "checkbox", "on", ""))
        Next
        ' The optional \r?\n? drops the one line break that HTML ignores right after the opening
        ' tag, so the text equals what a browser would submit.
        For Each M As Match In Regex.Matches(Html, "<textarea[^>]* name=""([^""]+)""[^>]*>\r?\n?([\s\S]*?)</textarea>")
            F(M.Groups(1).Value) = WebUtility.HtmlDecode(M.Groups(2).Value)
        Next
        ' Takes the first option marked selected before the select's closing tag; the tempered
        ' pattern keeps the match from reaching into the next select. It relies on the selected
        ' attribute coming before value, and a select with no marked option yields no entry.
        For Each M As Match In Regex.Matches(Html, "<select name=""([^""]+)""[^>]*>(?:(?!</select>)[\s\S])*?<option selected=""selected"" value=""([^""]*)""")
            F(M.Groups(1).Value) = WebUtility.HtmlDecode(M.Groups(2).Value)
        Next
        Return F
    End Function

    Private Shared Function SaveSettings(ByVal B As Browser, ByVal Fields As Dictionary(Of String, String)) As String
        ' Flattens the dictionary into alternating name and value arguments and appends Button1,
        ' so the page handles the post as a save; the answer is the page returned after saving.
        Return B.Post("Admin_Sysset.aspx", B.Get("Admin_Sysset.aspx"), Fields.SelectMany(Function(P) {P.Key, P.Value}).Concat({"Button1", "保存设置"}).ToArray())
    End Function

    <Fact>
    Public Sub NewAdministratorLogsInWithItsPermissionsAndIsRefusedOthers()
        Dim B As Browser = SuperAdmin(), Name As String = "c" & Tag()
        ' An empty user name is answered with 非法提交 and adds nothing.
        Assert.Contains("非法提交", B.Post("Admin_Admin.aspx", B.Get("Admin_Admin.aspx"), "UserName", "", "UserPass", "x", "oPass", "x", "Button1", "提交"))
        Dim Id As Integer = AddAdmin(B, Name, "pw'1", "55,63")
        ' The password is stored and checked through the same quote rule.
        InProcess.NewRequest() : Assert.True(Admin.AdminLogin(Name, "pw'1"))
        Dim Html As String = B.Get("Admin_Admin.aspx?ID=" & Id)
        ' The edit form shows each stored code as a checked box; 63 was granted, so its box is
        ' checked.
        Assert.Contains("value=""63"" checked=""checked""", Html)
        ' Renames the account to Name & "b", changes its password and narrows its permissions to
        ' 55 alone.
        B.Post("Admin_Admin.aspx?ID=" & Id, Html, "UserName", Name & "b", "UserPass", "pw2", "oPass", "pw2", "Permissions", "55", "Button1", "提交")
        ' The signed-in super administrator's own page still shows admin, so editing another
        ' account left this session's account alone.
        Assert.Contains("value=""admin""", B.Get("Admin_AdminPass.aspx"))
        Dim Other As New Browser() : Other.SignInAdmin(Name & "b", "pw2")
        ' With code 55 only, the edited account reaches the feedback page but is refused the
        ' notice list and the administrator form.
        Assert.Contains("<h3>访客留言</h3>", Other.Get("Admin_FeedBack.aspx"))
        Assert.Contains("权限不足", Other.Get("Admin_MessageList.aspx"))
        Assert.Contains("权限不足", Other.Get("Admin_Admin.aspx"))
        ' Removes the test account so reruns start from a clean list.
        B.Get("Admin_AdminList.aspx?act=del&ID=" & Id)
    End Sub

    <Fact>
    Public Sub AdministratorListSearchesAndDeletes()
        Dim B As Browser = SuperAdmin(), Name As String = "c" & Tag()
        Dim Id1 As Integer = AddAdmin(B, Name & "x", "p", "1"), Id2 As Integer = AddAdmin(B, Name & "y", "p", "1")
        Dim Html As String = B.Get("Admin_AdminList.aspx?Key=" & Name)
        Assert.Contains(Name & "x", Html) : Assert.Contains(Name & "y", Html)
        ' The built-in admin is absent, so the Key filters the list rather than listing
        ' everything.
        Assert.DoesNotContain("<td>admin</td>", Html)
        ' Both IDs go as repeated ID parameters, and one request deletes both.
        B.Get("Admin_AdminList.aspx?act=del&ID=" & Id1 & "&ID=" & Id2)
        Assert.DoesNotContain("<td>" & Name, B.Get("Admin_AdminList.aspx?Key=" & Name))
    End Sub

    <Fact>
    Public Sub AdministratorChangesOwnNameAndPassword()
        Dim Name As String = "c" & Tag()
        Dim Id As Integer = AddAdmin(SuperAdmin(), Name, "old1", "55")
        Dim B As New Browser() : B.SignInAdmin(Name, "old1")
        Dim Html As String = B.Get("Admin_AdminPass.aspx")
        Assert.Contains("value=""" & Name & """", Html)
        ' The account edits itself through Admin_AdminPass.aspx, with a new name and password in
        ' one post.
        Assert.Contains("修改成功", B.Post("Admin_AdminPass.aspx", Html, "UserName", Name & "n", "UserPass", "new1", "oPass", "new1", "Button1", "修改"))
        Dim Again As New Browser() : Again.SignInAdmin(Name & "n", "new1")
        Assert.Contains("value=""" & Name & "n""", Again.Get("Admin_AdminPass.aspx"))
        Dim Old As New Browser() : Old.SignInAdmin(Name, "old1")
        ' The old credentials no longer sign in, so the page answers with a script sending the top
        ' frame to the login page.
        Assert.Contains("top.location.href=""Admin_Login.aspx""", Old.Get("Admin_AdminPass.aspx"))
        ' Cleanup goes through a super administrator because B's account now has a different name.
        SuperAdmin().Get("Admin_AdminList.aspx?act=del&ID=" & Id)
    End Sub

    <Fact>
    Public Sub ChangedSettingsShowAfterReloadAndSurviveCacheClear()
        Dim B As Browser = SuperAdmin()
        ' Before holds every field as currently saved, so the Finally can restore the whole form.
        Dim Before As Dictionary(Of String, String) = FormFields(B.Get("Admin_Sysset.aspx"))
        Dim Changed As New Dictionary(Of String, String)(Before)
        ' WebSet_11 is toggled so that it differs from its start value: "1" becomes "0", and
        ' anything else becomes "1".
        Changed("WebSet_5") = "预留" & Tag() : Changed("WebContact_3") = "O'Neil Road " & Tag() : Changed("WebSet_11") = If(Before("WebSet_11") = "1", "0", "1")
        Try
            SaveSettings(B, Changed)
            ' A saved apostrophe reads back as ’, so the expected value is adjusted before the
            ' whole form is compared.
            Changed("WebContact_3") = Changed("WebContact_3").Replace("'", "’")
            Assert.Equal(Changed, FormFields(B.Get("Admin_Sysset.aspx")))
            ' After the cache is cleared, the page must read the settings again; equal fields then
            ' show that they were stored, not only cached.
            B.Get("Admin_CacheClear.aspx")
            Assert.Equal(Changed, FormFields(B.Get("Admin_Sysset.aspx")))
        Finally
            ' Restores the original settings even when an assert fails, since later tests share
            ' them.
            SaveSettings(B, Before)
        End Try
    End Sub

    <Fact>
    Public Sub CacheClearRemovesTheCachedEntries()
        Dim B As Browser = SuperAdmin()
        ' Opening the city page fills the city cache entry; the clear page lists each key it
        ' removes, followed by <br>.
        B.Get("Admin_City.aspx")
        Assert.Contains("BrisaVia_category_city<br>", B.Get("Admin_CacheClear.aspx"))
        ' The first clear already removed the entry, so a second clear no longer lists it.
        Assert.DoesNotContain("BrisaVia_category_city<br>", B.Get("Admin_CacheClear.aspx"))
    End Sub

    <Fact>
    Public Sub ReviewSettingsKeepOnlyWholeNumbersAndOrderedThresholds()
        Dim B As Browser = SuperAdmin()
        Dim Before As Dictionary(Of String, String) = FormFields(B.Get("Admin_Sysset.aspx"))
        Dim Changed As New Dictionary(Of String, String)(Before)
        ' The expected results are as follows. For LineReviews, the list "3|x|0|5" keeps only 3
        ' and 5, threshold 10 raised from 0 to 1 and threshold 9 raised from 0 to 2, one above it.
        ' For HotelReviews, "3 分" keeps 3 and 9 rises from 2 to 4.
        Changed("LineReviews_6") = "3|x|0|5" : Changed("LineReviews_9") = "0" : Changed("LineReviews_10") = "0"
        Changed("HotelReviews_9") = "2" : Changed("HotelReviews_10") = "3 分"
        Try
            SaveSettings(B, Changed)
            ' Field returns the first cell; the setting is stored as 11 parts split by §.
            Dim Stored() As String = Field("Select S_LineReviews From [BV_Sysset]").Split("§"c)
            Assert.Equal(11, Stored.Length)
            Assert.Equal({"3|5", "2", "1"}, {Stored(6), Stored(9), Stored(10)})
            Stored = Field("Select S_HotelReviews From [BV_Sysset]").Split("§"c)
            Assert.Equal({"4", "3"}, {Stored(9), Stored(10)})
        Finally
            SaveSettings(B, Before)
        End Try
    End Sub

    <Fact>
    Public Sub CitiesAreAddedRenamedAndDeletedWithoutDuplicates()
        Dim B As Browser = SuperAdmin(), T As String = Tag()
        ' Rows are read from 0 to CountRows, and absent rows are skipped. Row 2 repeats row 0's
        ' name and is not added a second time.
        B.Post("Admin_City.aspx?act=add", "", "CountRows", "4", "Name_0", "城甲" & T, "Py_0", "a", "OrderID_0", "90", "Name_1", "城乙" & T, "OrderID_1", "91", "Name_2", "城甲" & T)
        Dim Html As String = B.Get("Admin_City.aspx")
        Assert.Equal(1, Regex.Matches(Html, "value=""城甲" & T & """").Count)
        ' The list names each editable field T_Name_<ID>, so the ID is read from the field name.
        Dim Id1 As String = Regex.Match(Html, "name=""T_Name_(\d+)"" value=""城甲" & T).Groups(1).Value
        Dim Id2 As String = Regex.Match(Html, "name=""T_Name_(\d+)"" value=""城乙" & T).Groups(1).Value
        B.Post("Admin_City.aspx?act=edit", "", "ID", Id2, "T_Name_" & Id2, "城丙" & T, "T_Py_" & Id2, "bing", "T_OrderID_" & Id2, "92")
        ' Renaming 城甲 to the name 城乙 now carries is refused as a duplicate, so 城甲 keeps its name,
        ' as asserted below.
        B.Post("Admin_City.aspx?act=edit", "", "ID", Id1, "T_Name_" & Id1, "城丙" & T, "T_OrderID_" & Id1, "90")
        Html = B.Get("Admin_City.aspx")
        Assert.Contains("name=""T_Name_" & Id2 & """ value=""城丙" & T, Html)
        Assert.Contains("name=""T_Name_" & Id1 & """ value=""城甲" & T, Html)
        ' Both IDs go comma-separated in one ID parameter.
        B.Get("Admin_City.aspx?act=del&ID=" & Id1 & "," & Id2)
        Assert.DoesNotContain(T, B.Get("Admin_City.aspx"))
    End Sub

    <Fact>
    Public Sub DeletingACityDeletesItsHotelsAndSceneries()
        Dim B As Browser = SuperAdmin(), T As String = Tag()
        ' With CountRows 0, row 0 alone is read.
        B.Post("Admin_City.aspx?act=add", "", "CountRows", "0", "Name_0", "城丁" & T)
        Dim Id As String = Regex.Match(B.Get("Admin_City.aspx"), "name=""T_Name_(\d+)"" value=""城丁" & T).Groups(1).Value
        ' The hotel and scenery rows are inserted straight into the tables and tied to the new
        ' city's ID.
        DbHelper.ExecuteNonQuery("Insert into [BV_Hotel] (H_Name,H_CityId,H_CategoryId) values ('店" & T & "'," & Id & ",1)")
        DbHelper.ExecuteNonQuery("Insert into [BV_Scenery] (S_Name,S_Level,S_CityID) values ('景" & T & "',1," & Id & ")")
        B.Get("Admin_City.aspx?act=del&ID=" & Id)
        Assert.Equal("0", Field("Select Count(*) From [BV_Hotel] Where H_CityId=" & Id))
        Assert.Equal("0", Field("Select Count(*) From [BV_Scenery] Where S_CityID=" & Id))
    End Sub

    <Fact>
    Public Sub FeedbackIsListedSearchedByTypeAndDeleted()
        Dim B As Browser = SuperAdmin(), T As String = Tag()
        ' Both rows carry the tag in their text, so a Key search for it finds exactly these two.
        DbHelper.ExecuteNonQuery("Insert into [BV_FeedBack] (F_Type,F_Text,F_Contact,F_IP) values ('建议','房间很好it" & ChrW(&H2019) & "s" & T & "','a@example.com','127.0.0.9')")
        DbHelper.ExecuteNonQuery("Insert into [BV_FeedBack] (F_Type,F_Text,F_Contact,F_IP) values ('投诉','早餐太少" & T & "','b@example.com','127.0.0.9')")
        Dim Html As String = B.Get("Admin_FeedBack.aspx?Key=" & T)
        Assert.Contains("房间很好it’s" & T, Html) : Assert.Contains("早餐太少" & T, Html)
        ' An apostrophe is stored as ’ by FilterStr, and a search typed with ' finds it.
        Assert.Contains("房间很好it’s" & T, B.Get("Admin_FeedBack.aspx?Key=" & Uri.EscapeDataString("it's" & T)))
        ' The Type filter narrows the same search to complaints.
        Html = B.Get("Admin_FeedBack.aspx?Type=" & Uri.EscapeDataString("投诉") & "&Key=" & T)
        Assert.DoesNotContain("房间很好it’s" & T, Html) : Assert.Contains("早餐太少" & T, Html)
        ' Each listed checkbox value becomes an F_ID=n pair, and the pairs are joined into one
        ' delete request.
        Dim Ids = Regex.Matches(B.Get("Admin_FeedBack.aspx?Key=" & T), "name=""F_ID"" value=""(\d+)""").Cast(Of Match).Select(Function(M) "F_ID=" & M.Groups(1).Value)
        Assert.Equal(2, Ids.Count())
        B.Get("Admin_FeedBack.aspx?act=del&" & String.Join("&", Ids))
        Assert.DoesNotContain("name=""F_ID""", B.Get("Admin_FeedBack.aspx?Key=" & T))
    End Sub

    <Fact>
    Public Sub NoticesToOneMemberAndToAllAreListedEditedAndDeleted()
        Dim B As Browser = SuperAdmin(), T As String = Tag(), UserId As Integer
        ' UserId receives the new member's ID, which the notice pages below use.
        DbHelper.ExecuteNonQuery(UserId, "Insert into [BV_User] (U_Name,U_Pass) values ('会员" & T & "','x')")
        Dim Html As String = B.Get("Admin_Message.aspx?UserID=" & UserId)
        Assert.Contains("会员" & T, Html)
        ' With UserID the notice goes to that member only; the CRLF in its text is listed as <br
        ' />.
        B.Post("Admin_Message.aspx?UserID=" & UserId, Html, "M_Title", "单发" & T, "M_Text", "你好" & vbCrLf & "再见", "M_OrderID", "0", "Button1", "提交")
        Html = B.Get("Admin_Message.aspx")
        Assert.Contains("全部会员", Html)
        ' Without UserID the form targets all members (全部会员), so this notice goes to everyone.
        B.Post("Admin_Message.aspx", Html, "M_Title", "群发" & T, "M_Text", "通知", "M_OrderID", "0", "Button1", "提交")
        Html = B.Get("Admin_MessageList.aspx?UserId=" & UserId)
        ' The member's list shows only the single notice, not the broadcast.
        Assert.Contains("单发" & T, Html) : Assert.Contains("你好<br />再见", Html) : Assert.DoesNotContain("群发" & T, Html)
        Html = B.Get("Admin_MessageList.aspx")
        Dim One As String = Regex.Match(Html, "name=""M_Title_(\d+)"" value=""单发" & T).Groups(1).Value
        Dim All As String = Regex.Match(Html, "name=""M_Title_(\d+)"" value=""群发" & T).Groups(1).Value
        ' The batch edit takes the IDs comma-joined in M_ID, with each row's fields under names
        ' suffixed by its ID.
        B.Post("Admin_MessageList.aspx?act=edit", Html, "M_ID", One & "," & All, "M_Title_" & One, "单发改" & T, "M_OrderID_" & One, "1", "M_Title_" & All, "群发" & T, "M_OrderID_" & All, "0")
        Html = B.Get("Admin_Message.aspx?ID=" & All)
        ' Editing through the form also stores the apostrophe as ’.
        B.Post("Admin_Message.aspx?ID=" & All, Html, "M_Title", "群发改it's" & T, "M_Text", "通知二", "M_OrderID", "0", "Button1", "提交")
        Html = B.Get("Admin_MessageList.aspx")
        Assert.Contains("value=""单发改" & T, Html) : Assert.Contains("name=""M_OrderID_" & One & """ value=""1""", Html) : Assert.Contains("value=""群发改it’s" & T, Html)
        B.Get("Admin_MessageList.aspx?act=del&M_ID=" & One & "," & All)
        Assert.DoesNotContain(T, B.Get("Admin_MessageList.aspx"))
    End Sub

    <Fact>
    Public Sub PermissionCodesMatchWholeCodesAndAnEmptyListMeansAll()
        InProcess.NewRequest()
        ' Codes are stored wrapped in commas, so a test matches whole codes only.
        StringExt.SetSession("AdminPermissions", ",55,63,")
        ' "5" is not a whole stored code, so it is refused even though "55" contains it.
        Assert.True(Admin.NotPermissions("5"))
        Assert.False(Admin.NotPermissions("55"))
        ' A comma list passes when any one of its codes is held; here 63 is held.
        Assert.False(Admin.NotPermissions("1,63"))
        StringExt.SetSession("AdminPermissions", "")
        ' An empty permission list allows every code, even "0".
        Assert.False(Admin.NotPermissions("0"))
    End Sub

    <Fact>
    Public Sub AddingAnAdministratorAnswersEmptyAndDuplicateNames()
        InProcess.NewRequest()
        Dim Name As String = "c" & Tag()
        ' Admin.Add answers an error text for an empty name, an empty password or a duplicate
        ' name, and an empty string on success.
        Assert.Equal("请填写用户名", Admin.Add("", "x", ",1,"))
        Assert.Equal("请填写密码", Admin.Add(Name, "", ",1,"))
        ' The password goes in already hashed, as a 32-character MD5.
        Assert.Equal("", Admin.Add(Name, StringExt.MD5("x", 32), ",1,"))
        Assert.Equal("用户名重复", Admin.Add(Name, StringExt.MD5("y", 32), ",1,"))
        ' Admin.Add returns no ID, so the row is removed by name.
        DbHelper.ExecuteNonQuery("Delete From [BV_Admin] Where A_UserName='" & Name & "'")
    End Sub
End Class
