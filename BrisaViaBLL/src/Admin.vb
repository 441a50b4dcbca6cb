Option Explicit On

Imports System.Web
Imports System.Text
Imports System.Data
Imports System.Data.SqlClient
Imports BrisaVia.DbHelpers

''' <summary>
''' Shared members for administrator accounts in the prefixed Admin table. Login state is kept in
''' the session keys AdminID and AdminPermissions and in the cookies AdminName and AdminPass, which
''' CheckLogin uses to restore a lost session.
''' </summary>
Public Class Admin


#Region "登录操作"

	''' <summary>
	''' 管理员登入
	''' </summary>
	Public Shared Function AdminLogin(ByVal UserName As String, ByVal UserPass As String, Optional ByVal PassType As Byte = 0) As Boolean
		' Both inputs are filtered before the query, so a quote becomes U+2019 and repeated spaces
		' collapse; a stored name or password only matches in that filtered form.
		UserName = Admin.FilterStr(UserName)
		UserPass = Admin.FilterStr(UserPass)
		' If either value is empty after filtering, login fails without querying the database.
		If UserName = "" OrElse UserPass = "" Then Return False
		' With PassType 0 the typed password is hashed here with StringExt.MD5. CheckLogin passes
		' 1 because the AdminPass cookie already holds the hashed value.
		If PassType = 0 Then UserPass = StringExt.MD5(UserPass, 32)
		Dim mDataTable As DataTable = DbHelper.ExecuteDataset("Select A_UserPass,A_ID,A_Permissions,A_LoginIP," & _
					"A_LoginDate From [" & StringExt.TablePrefix & "Admin] Where A_UserName='" & UserName & "' And A_UserPass='" & UserPass & "'").Tables(0)
		' When no row matches, login fails and the session and cookies are left unchanged.
		If mDataTable.Rows.Count = 0 Then
			mDataTable.Clear()
			Return False
		End If
		' The AdminID session value must be set here because the update at the end of this method
		' reads it back for its Where clause.
		StringExt.SetSession("AdminID", mDataTable.Rows(0)("A_ID").ToString)
		StringExt.SetSession("AdminPermissions", mDataTable.Rows(0)("A_Permissions").ToString)
		' The previous login IP and date go into cookies before the update overwrites them, so
		' they still describe the last visit.
		StringExt.SetCookies("AdminLoginIP", mDataTable.Rows(0)("A_LoginIP").ToString)
		StringExt.SetCookies("AdminLoginDate", mDataTable.Rows(0)("A_LoginDate").ToString)
		StringExt.SetCookies("AdminName", UserName)
		' The cookie keeps the hashed password, which lets CheckLogin log in again with PassType
		' 1.
		StringExt.SetCookies("AdminPass", UserPass)
		mDataTable.Clear()
		DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Admin] Set A_LoginIP='" & StringExt.GetIP() & "',A_LoginDate='" & Now() & "' Where A_ID=" & StringExt.GetSession("AdminID"))
		Return True
	End Function

	''' <summary>
	''' 管理员登出
	''' </summary>
	''' <remarks></remarks>
	Public Shared Sub LoginOut()
		' Values are blanked rather than removed. CheckLogin reads an empty AdminID as 0 through
		' Val.
		StringExt.SetSession("AdminID", "")
		StringExt.SetSession("AdminPermissions", "")
		StringExt.SetCookies("AdminLoginIP", "")
		StringExt.SetCookies("AdminLoginDate", "")
		StringExt.SetCookies("AdminName", "")
		StringExt.SetCookies("AdminPass", "")
	End Sub

	''' <summary>
	''' 判断管理员是否登录
	''' </summary>
	''' <returns>0未登入</returns>
	Public Shared Function CheckLogin()
		' If the session has lost AdminID but the AdminName cookie exists, a silent re-login runs
		' from the cookies. The result is the session ID, where 0 means not logged in.
		If Val(StringExt.GetSession("AdminID")) = 0 AndAlso StringExt.GetCookies("AdminName") IsNot Nothing Then
			Admin.AdminLogin(Admin.FilterStr(StringExt.GetCookies("AdminName")), Admin.FilterStr(StringExt.GetCookies("AdminPass")), 1)
		End If
		Return Val(StringExt.GetSession("AdminID"))
	End Function

	''' <summary>
	''' 判断管理员权限
	''' </summary>
	''' <param name="Permissions">拥有权限1,2,3,4</param>
	''' <remarks></remarks>
	Public Shared Sub CheckPermissions(Optional ByVal Permissions As String = "")
		' On denial, an alert script is written and the response ends, so nothing after this call
		' runs.
		If NotPermissions(Permissions) Then
			HttpContext.Current.Response.Write("<script>alert('权限不足!');history.go(-1);</script>")
			HttpContext.Current.Response.End()
		End If
	End Sub

	''' <summary>
	''' 判断管理员权限
	''' </summary>
	''' <param name="Permissions">拥有权限1,2,3,4</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function NotPermissions(Optional ByVal Permissions As String = "") As Boolean
		Dim AdminPermissions As String = CStr(StringExt.GetSession("AdminPermissions"))
		' AdminPermissions must be wrapped in commas for IndexOf to match. For example, with
		' ",1,3," and Permissions "2,3", "2" fails and ",3," matches, so the result is False
		' (allowed). An empty value on either side also gives False.
		If AdminPermissions <> "" AndAlso Permissions <> "" Then
			For Each TempPermissions As String In Permissions.Split(CChar(","))
				If AdminPermissions.IndexOf("," & TempPermissions & ",") <> -1 Then Return False
			Next
			Return True
		End If
		Return False
	End Function

#End Region

    ''' <summary>
    ''' 格式化字符串
    ''' </summary>
    ''' <param name="Str"></param>
    ''' <param name="T"></param>
    ''' <returns></returns>
    Public Shared Function FilterStr(ByVal Str As String, Optional ByVal T As Boolean = False) As String
		If IsNothing(Str) OrElse IsDBNull(Str) OrElse Str = "" Then Return ""
		Str = Trim(Str)
		Str = Replace(Str, vbNullChar, "")
		Str = Replace(Str, "|", "｜")
		Str = Replace(Str, "§", "")
		Str = Replace(Str, "%20", "")
		Str = Replace(Str, "'", ChrW(&H2019))
		Str = Replace(Str, """", Chr(-24143))
		Str = Replace(Str, vbTab, " ")
		' With T true, line breaks become <br />, and runs are capped: three spaces shrink until
		' at most two remain, and three breaks shrink to two. Otherwise CR and LF are removed and
		' spaces collapse to one.
		If T Then
			Str = Replace(Str, vbNewLine, "<br />")
			Str = Replace(Str, vbLf, "<br />")
			Str = Replace(Str, vbCr, "<br />")
			While InStr(Str, "   ") > 0 OrElse InStr(Str, "<br /><br /><br />") > 0
				Str = Replace(Str, "   ", "  ")
				Str = Replace(Str, "<br /><br /><br />", "<br /><br />")
			End While
		Else
			Str = Replace(Str, vbCr, "")
			Str = Replace(Str, vbLf, "")
			While InStr(Str, "  ") > 0
				Str = Replace(Str, "  ", " ")
			End While
		End If
		FilterStr = Str
    End Function


    ''' <summary>
    ''' 总共后台管理员数
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function Count(Optional ByVal WhereStr As String = "") As Integer
        ' WhereStr is a raw SQL condition added after Where; an empty string counts every row.
        If WhereStr <> "" Then WhereStr = " Where " & WhereStr
        Return Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select Count(A_ID) From [" & StringExt.TablePrefix & "Admin]" & WhereStr))
    End Function

    ''' <summary>
    ''' 删除管理员帐号
    ''' </summary>
    Public Shared Sub Del()
        ' Only the administrator whose session ID is 1 may delete accounts.
        If Val(StringExt.GetSession("AdminID")) <> 1 Then Exit Sub
        Dim AdminArr As String() = Split(Admin.FilterStr(HttpContext.Current.Request.QueryString("ID")).Replace(" ", ""), ",")
        Dim AdminID As Integer
        For i As Integer = 0 To UBound(AdminArr)
            AdminID = CInt(Val(AdminArr(i)))
            ' Only IDs above 1 are deleted, so account 1 always survives. Non-numeric parts give
            ' Val 0 and are skipped.
            If AdminID > 1 Then
                DbHelper.ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "Admin] Where A_ID=" & AdminID)
            End If
        Next
        AdminArr = Nothing
    End Sub
    
    ''' <summary>
    ''' 获取一个管理员的数据
    ''' </summary>
    ''' <returns>管理员的数据</returns>
    Public Shared Function GetData(ByVal ThisID As Integer, Optional ByVal ReturnFields As String = "") As DataTable
        ' An empty ReturnFields selects all columns. The table returned is empty when the ID does
        ' not exist.
        If ReturnFields = "" Then ReturnFields = "*"
        Return DbHelper.ExecuteDataset("SELECT " & ReturnFields & " FROM [" & StringExt.TablePrefix & "Admin] WHERE A_ID=" & ThisID).Tables(0)
    End Function

    ''' <summary>
    ''' 修改管理员密码
    ''' </summary>
    Public Shared Sub UpDate(ByVal AdminId As Integer, ByVal UserName As String, ByVal UserPass As String, Optional ByVal Permissions As String = "")
        Dim SQL As New StringBuilder
        ' When editing your own account, the AdminName cookie is refreshed so a later re-login in
        ' CheckLogin uses the new name.
        If AdminId = Val(StringExt.GetSession("AdminID")) Then StringExt.SetCookies("AdminName", UserName)
        SQL.Append("UpDate [").Append(StringExt.TablePrefix).Append("Admin] Set A_UserName=@UserName")
        ' An empty UserPass leaves the stored password unchanged. Otherwise the value is written
        ' as given, with no hashing here, and copied into your own AdminPass cookie.
        If UserPass <> "" Then

            SQL.Append(",A_UserPass=@UserPass")
            If AdminId = Val(StringExt.GetSession("AdminID")) Then StringExt.SetCookies("AdminPass", UserPass)
        End If
        If Permissions <> "" Then
            SQL.Append(",A_Permissions=@Permissions")
        End If
        ' All three parameters are always supplied, even when the SQL does not reference @UserPass
        ' or @Permissions.
        DbHelper.ExecuteNonQuery(SQL.ToString & " Where A_ID=" & AdminId, New SqlParameter("@UserName", UserName), New SqlParameter("@UserPass", UserPass), New SqlParameter("@Permissions", Permissions))
    End Sub

    ''' <summary>
    ''' 添加管理员帐号
    ''' </summary>
    Public Shared Function Add(ByVal UserName As String, ByVal UserPass As String, ByVal Permissions As String) As String
        ' Returns an empty string on success, or a message for the user.
        If UserName = "" Then Return "请填写用户名"
        If UserPass = "" Then Return "请填写密码"
        ' Convert.ToInt32 turns a missing row (Nothing) into 0, so only an existing ID counts as a
        ' duplicate.
        If Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select A_ID From [" & StringExt.TablePrefix & "Admin] Where A_UserName=@UserName", New SqlParameter("@UserName", UserName))) > 0 Then Return "用户名重复"
        ' The password is stored exactly as passed. AdminLogin with PassType 0 compares the stored
        ' value against the hash of the typed password.
        DbHelper.ExecuteNonQuery("Insert into [" & StringExt.TablePrefix & "Admin] (A_UserName,A_UserPass,A_Permissions) values (" & _
                                    "@UserName,@UserPass,@Permissions)", New SqlParameter("@UserName", UserName), New SqlParameter("@UserPass", UserPass), New SqlParameter("@Permissions", Permissions))
        Return ""
    End Function

End Class
