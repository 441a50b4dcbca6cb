Imports System.Data.SqlClient

''' <summary>The database behind the site: the administrator's login, paging, identities.</summary>
Public Class DatabaseTests
    <Fact>
    Public Sub AdminLoginTakesTheSeededPasswordAndRefusesAWrongOne()
        InProcess.NewRequest()
        Assert.False(Admin.AdminLogin("admin", "wrong-password"))
        Assert.Equal(0, CInt(Admin.CheckLogin()))
        Assert.True(Admin.AdminLogin("admin", "admin888"))
        Assert.Equal(1, CInt(Admin.CheckLogin()))
    End Sub

    <Fact>
    Public Sub BackOfficeIsServedAfterTheCookieLoginOnly()
        ' Auto-redirect is on, so the anonymous request ends on the login page; the same client
        ' then gets the back office once the cookies are in its container.
        Dim B As New Browser()
        Assert.EndsWith("/Admin_Login.aspx", B.GetResponse("Default.aspx").RequestMessage.RequestUri.AbsolutePath)
        B.SignInAdmin()
        Assert.Contains("Admin_Menu.html", B.Get("Default.aspx"))
    End Sub

    <Fact>
    Public Sub CommonPageReturnsTheAskedPageInOrder()
        ' The random tag keeps these rows apart from any others in BV_City, so the Like filter
        ' sees exactly the seven inserted here.
        Dim Tag As String = Guid.NewGuid().ToString("N").Substring(0, 8)
        For i As Integer = 1 To 7
            ' T_OrderId runs 9 down to 3, so ascending order gives tag7, tag6, tag5, then tag4,
            ' tag3, tag2, then tag1.
            DbHelper.ExecuteNonQuery("Insert into [BV_City] (T_Name,T_OrderId,T_Py) values ('" & Tag & i & "'," & (10 - i) & ",'x')")
        Next
        Dim Names As New List(Of String)
        Using Reader As SqlDataReader = Procedure.CommonPage("T_ID,T_Name", "[BV_City]", "T_Name Like '" & Tag & "%'", " Order By T_OrderId", 3, 2, 7)
            While Reader.Read()
                Names.Add(Reader("T_Name").ToString())
            End While
        End Using
        ' With 3 rows per page, page 2 is the second group of three in T_OrderId order: tag4 (6),
        ' tag3 (7), tag2 (8).
        Assert.Equal({Tag & "4", Tag & "3", Tag & "2"}, Names.ToArray())
        DbHelper.ExecuteNonQuery("Delete From [BV_City] Where T_Name Like '" & Tag & "%'")
    End Sub

    <Fact>
    Public Sub IdentCurrentKeepsTheLastIdentityAfterADelete()
        Dim Id As Integer
        ' This overload hands back the new row's identity in Id.
        DbHelper.ExecuteNonQuery(Id, "Insert into [BV_City] (T_Name,T_OrderId,T_Py) values ('ident',0,'x')")
        DbHelper.ExecuteNonQuery("Delete From [BV_City] Where T_ID=" & Id)
        ' IDENT_CURRENT keeps the table's last identity even after that row is deleted; later
        ' inserts can only raise it, hence >= rather than =.
        Assert.True(Val(DbHelper.ExecuteScalar(CommandType.Text, "SELECT IDENT_CURRENT('BV_City')")) >= Id)
        ' No row is found, so ExecuteScalar gives nothing, which Convert.ToInt32 turns into 0.
        Assert.Equal(0, Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select T_ID From [BV_City] Where T_ID=" & Id)))
    End Sub
End Class
