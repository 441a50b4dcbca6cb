Imports System.Net

''' <summary>Back office, members: list, edit, bonus, log in as a member, withdrawals.</summary>
Public Class AreaITests
    ''' <summary>
    ''' Creates a member row straight in the database with a fresh name, the MD5 of "secret1" as
    ''' password, and the given bonus and mark. ExecuteNonQuery fills Id with the new row's id,
    ''' which every test here then uses as U_ID.
    ''' </summary>
    Private Shared Function NewMember(Optional ByVal Bonus As Integer = 0, Optional ByVal Mark As Integer = 0) As Integer
        Dim Id As Integer
        ' "m" plus the first 10 hex digits of a GUID gives a name no other member shares, so a
        ' search on it can match only this member.
        Dim Name As String = "m" & Guid.NewGuid().ToString("N").Substring(0, 10)
        DbHelper.ExecuteNonQuery(Id, "Insert into [BV_User] (U_Name,U_Pass,U_Email,U_Bonus,U_Mark) values ('" & Name & "','" & StringExt.MD5("secret1", 32) & "','" & Name & "@example.com'," & Bonus & "," & Mark & ")")
        Return Id
    End Function

    <Fact>
    Public Sub MemberListSearchesApprovesAndDeletes()
        Dim B As New Browser() : B.SignInAdmin()
        Dim Id As Integer = NewMember(), Name As String = Field("Select U_Name From [BV_User] Where U_ID=" & Id)
        Dim Html As String = B.Get("Admin_UserList.aspx?Key=" & Name)
        Assert.Contains(Name, Html)
        ' The closing quote anchors the link: without it, "ID=1" would also match a link to member
        ' 10 or 12. So this checks that the keyword search left member 1 out of the list.
        Assert.DoesNotContain("Admin_User.aspx?ID=1""", Html)
        ' The list's save form names each row's mark field after the member id, for example
        ' U_Mark_42 for member 42. U_ID says which row is posted.
        B.Post("Admin_UserList.aspx?act=save", "", "U_ID", Id.ToString(), "U_Mark_" & Id, "1")
        Assert.Equal("1", Field("Select U_Mark From [BV_User] Where U_ID=" & Id))
        ' Deletion is a plain GET on the list page, and the row count of 0 confirms it.
        B.Get("Admin_UserList.aspx?act=del&U_ID=" & Id)
        Assert.Equal("0", Field("Select Count(*) From [BV_User] Where U_ID=" & Id))
    End Sub

    <Fact>
    Public Sub MemberEditRefusesABadMobileAndSavesTheProfile()
        Dim B As New Browser() : B.SignInAdmin()
        Dim Id As Integer = NewMember()
        Dim Html As String = B.Get("Admin_User.aspx?ID=" & Id)
        ' Posting the page's own HTML as the form base with a 5-digit mobile must bring back the
        ' invalid-mobile message and save nothing.
        Assert.Contains("手机号码不合法", B.Post("Admin_User.aspx?ID=" & Id, Html, "U_Mobile", "12345", "Button2", "保存"))
        ' Builds an 11-digit number that differs for each member id below 100000000. For example,
        ' id 4321 gives 13900004321.
        Dim Mobile As String = "139" & (Id Mod 100000000).ToString("00000000")
        ' U_Mark "on" is a ticked checkbox. The row read back below must then hold 1.
        B.Post("Admin_User.aspx?ID=" & Id, Html, "U_RealName", "李四", "U_Mobile", Mobile, "U_Sex", "男", "U_YuanYin$1", "商务出差", "U_Mark", "on", "Button2", "保存")
        Dim Row As DataRow = DbHelper.ExecuteDataset("Select U_RealName,U_Mobile,U_Sex,U_YuanYin,U_Mark From [BV_User] Where U_ID=" & Id).Tables(0).Rows(0)
        ' Compares all five columns as strings, in the order of the Select.
        Assert.Equal({"李四", Mobile, "男", "商务出差", "1"}, Row.ItemArray.Select(Function(V) V.ToString()).ToArray())
    End Sub

    <Fact>
    Public Sub BonusHistoryListsAMembersEntriesAndFiltersByType()
        Dim B As New Browser() : B.SignInAdmin()
        Dim Id As Integer = NewMember()
        Dim Entry As Integer
        ' Entry receives the new bonus row's id. BonusData.GetData then reads its count back by
        ' that id.
        DbHelper.ExecuteNonQuery(Entry, "Insert into [BV_BonusDetails] (B_UserId,B_Type,B_BonusCount) values (" & Id & ",7,123457)")
        Assert.Equal(123457, CInt(BonusData.GetData(Entry, "B_BonusCount").Rows(0)(0)))
        ' A second entry of another type, with a count that cannot be mistaken for the first one.
        DbHelper.ExecuteNonQuery("Insert into [BV_BonusDetails] (B_UserId,B_Type,B_BonusCount) values (" & Id & ",2,765432)")
        Dim Html As String = B.Get("Admin_UserDetails.aspx?Uid=" & Id)
        Assert.Contains("123457", Html) : Assert.Contains("765432", Html)
        ' With T=7 the bonus page shows only type-7 entries of this member, so the type-2 amount
        ' must be absent.
        Html = B.Get("Admin_BonusDetails.aspx?T=7&UserId=" & Id)
        Assert.Contains("123457", Html) : Assert.DoesNotContain("765432", Html)
    End Sub

    <Fact>
    Public Sub LogInAsAMemberOpensTheMemberCentre()
        Dim B As New Browser() : B.SignInAdmin()
        ' A member left at mark 0 gets the not-verified message instead of being logged in.
        Assert.Contains("未通过验证", B.Get("Admin_UserLogin.aspx?ID=" & NewMember()))
        ' The response comes from after any redirects, so RequestMessage.RequestUri is the final
        ' page. For a member with mark 1 that is the member centre.
        Dim Response = B.GetResponse("Admin_UserLogin.aspx?ID=" & NewMember(Mark:=1))
        Assert.Equal("/UserCenter/", Response.RequestMessage.RequestUri.AbsolutePath)
    End Sub

    <Fact>
    Public Sub WithdrawalsArePaidOrDeletedAndADeletedPendingOneIsRefunded()
        Dim B As New Browser() : B.SignInAdmin()
        Dim Id As Integer = NewMember(Bonus:=50)
        Dim Paid, Pending As Integer
        ' Paid and Pending receive the ids of two withdrawals of 300 and 200 for the same member.
        DbHelper.ExecuteNonQuery(Paid, "Insert into [BV_Withdraw] (W_UserId,W_Money,W_KardName) values (" & Id & ",300,'张三')")
        DbHelper.ExecuteNonQuery(Pending, "Insert into [BV_Withdraw] (W_UserId,W_Money,W_KardName) values (" & Id & ",200,'张三')")
        Dim Html As String = B.Get("Admin_Withdraw.aspx?Id=" & Paid)
        ' Setting W_Mark to 2 marks the 300 withdrawal as paid. From then on the t=1 list below
        ' shows only the 200 one.
        B.Post("Admin_Withdraw.aspx?Id=" & Paid, Html, "W_Mark", "2", "Button1", "保存")
        Assert.Contains("Admin_Withdraw.aspx?Id=" & Pending & """", B.Get("Admin_WithdrawList.aspx?t=1&UserId=" & Id))
        Assert.DoesNotContain("Admin_Withdraw.aspx?Id=" & Paid & """", B.Get("Admin_WithdrawList.aspx?t=1&UserId=" & Id))
        ' Both ids go in one request, separated by a comma.
        B.Get("Admin_WithdrawList.aspx?act=del&ID=" & Paid & "," & Pending)
        ' Only the still-pending withdrawal goes back to the bonus: 50 + 200 = 250. The paid 300
        ' is not refunded.
        Assert.Equal("250", Field("Select U_Bonus From [BV_User] Where U_ID=" & Id))
        Assert.Equal("0", Field("Select Count(*) From [BV_Withdraw] Where W_UserId=" & Id))
    End Sub
End Class
