Imports System.Net

''' <summary>Back office, members: list, edit, bonus, log in as a member, withdrawals.</summary>
Public Class AreaITests
    Private Shared Function NewMember(Optional ByVal Bonus As Integer = 0) As Integer
        Dim Id As Integer
        Dim Name As String = "m" & Guid.NewGuid().ToString("N").Substring(0, 10)
        DbHelper.ExecuteNonQuery(Id, "Insert into [BV_User] (U_Name,U_Pass,U_Email,U_Bonus) values ('" & Name & "','" & StringExt.MD5("secret1", 32) & "','" & Name & "@example.com'," & Bonus & ")")
        Return Id
    End Function

    Private Shared Function Field(ByVal Sql As String) As String
        Return DbHelper.ExecuteScalarToStr(CommandType.Text, Sql)
    End Function

    <Fact>
    Public Sub MemberListSearchesApprovesAndDeletes()
        Dim B As New Browser() : B.SignInAdmin()
        Dim Id As Integer = NewMember(), Name As String = Field("Select U_Name From [BV_User] Where U_ID=" & Id)
        Dim Html As String = B.Get("Admin_UserList.aspx?Key=" & Name)
        Assert.Contains(Name, Html)
        Assert.DoesNotContain("Admin_User.aspx?ID=1""", Html)
        B.Post("Admin_UserList.aspx?act=save", "", "U_ID", Id.ToString(), "U_Mark_" & Id, "1")
        Assert.Equal("1", Field("Select U_Mark From [BV_User] Where U_ID=" & Id))
        B.Get("Admin_UserList.aspx?act=del&U_ID=" & Id)
        Assert.Equal("0", Field("Select Count(*) From [BV_User] Where U_ID=" & Id))
    End Sub

    <Fact>
    Public Sub MemberEditRefusesABadMobileAndSavesTheProfile()
        Dim B As New Browser() : B.SignInAdmin()
        Dim Id As Integer = NewMember()
        Dim Html As String = B.Get("Admin_User.aspx?ID=" & Id)
        Assert.Contains("手机号码不合法", B.Post("Admin_User.aspx?ID=" & Id, Html, "U_Mobile", "12345", "Button2", "保存"))
        Dim Mobile As String = "139" & (Id Mod 100000000).ToString("00000000")
        B.Post("Admin_User.aspx?ID=" & Id, Html, "U_RealName", "李四", "U_Mobile", Mobile, "U_Sex", "男", "U_YuanYin$1", "商务出差", "U_Mark", "on", "Button2", "保存")
        Dim Row As DataRow = DbHelper.ExecuteDataset("Select U_RealName,U_Mobile,U_Sex,U_YuanYin,U_Mark From [BV_User] Where U_ID=" & Id).Tables(0).Rows(0)
        Assert.Equal({"李四", Mobile, "男", "商务出差", "1"}, Row.ItemArray.Select(Function(V) V.ToString()).ToArray())
    End Sub
End Class
