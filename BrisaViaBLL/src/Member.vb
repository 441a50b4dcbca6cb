Imports System.Data.SqlClient
Imports System.Text
Imports System.Web
Imports BrisaVia.DbHelpers.StringExt
Imports BrisaVia.DbHelpers

''' <summary>
''' Handles the member account lifecycle: registration, login and logout, profile edits by the
''' member and by an administrator, deletion, approval marks, counting, bonus withdrawal, email
''' change and password recovery. Most methods read posted form fields from the current HTTP
''' request, check them with ReTest, CheckIDCard and MD5-compare helpers, and build SQL against the
''' prefixed User table. Login state lives in the session keys UserID, UserName, UserPass and
''' UserErrorLogin, mirrored in cookies. Login writes that state, OutLogin clears it, and CheckLogin
''' rebuilds it from the cookies. Reg, Edit and ForgetPwdUpDate all finish by calling Login, so a
''' member is signed in right after those changes.
''' </summary>
Public Class Member
    '''<summary>
    '''注册开关
    '''</summary>
    '''<value></value>
    '''<returns></returns>
    '''<remarks></remarks>
    Public Shared ReadOnly Property RegSwitch() As String
        Get
            ' Takes the first item of the cached RegSet setting and maps it to 0 when its numeric
            ' value is zero and to 1 otherwise; Reg then compares this result with "0".
            Return IIf(Val(WebCache.Sys.Read("RegSet")(0)) = "0", 0, 1)
        End Get
    End Property
    '''<summary>
    '''是否需要验证码
    '''</summary>
    '''<value></value>
    '''<returns></returns>
    '''<remarks></remarks>
    Public Shared ReadOnly Property RegCode() As String
        Get
            ' The third item of RegSet; Reg asks for a captcha only when this equals 1.
            Return WebCache.Sys.Read("RegSet")(2)
        End Get
    End Property

    Public Shared ReadOnly Property RegClose() As String
        Get
            Return WebCache.Sys.Read("RegClose").ToString()
        End Get
    End Property

    '''<summary>
    '''邮箱重复
    '''</summary>
    '''<param name="Email"></param>
    '''<returns></returns>
    '''<remarks></remarks>
    Public Shared Function EmailIsRepeat(ByVal Email As String) As Boolean
        ' Convert.ToInt32 turns a missing row (Nothing) into 0, so the method returns False when
        ' no user has this address and True when a matching U_ID is found, since the IDs are
        ' positive.
        Return Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select U_ID From [" & TablePrefix & "User] Where U_Email='" & Email & "'")) > 0
    End Function

    '''<summary>
    '''手机重复
    '''</summary>
    '''<param name="Mobile"></param>
    '''<returns></returns>
    '''<remarks></remarks>
    Public Shared Function MobileIsRepeat(ByVal Mobile As String) As Boolean
        Return Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select U_ID From [" & TablePrefix & "User] Where U_Mobile='" & Mobile & "'")) > 0
    End Function

    '''<summary>
    '''用户名重复
    '''</summary>
    '''<param name="Name"></param>
    '''<returns></returns>
    '''<remarks></remarks>
    Public Shared Function NameIsRepeat(ByVal Name As String) As Boolean
        Return Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select U_ID From [" & TablePrefix & "User] Where U_Name='" & Name & "'")) > 0
    End Function

    '''<summary>
    '''注册
    '''</summary>
    '''<returns></returns>
    '''<remarks></remarks>
    Public Shared Function Reg() As Integer
        ' The registration switch and the captcha are checked before any form field is read, so a
        ' closed registration or a wrong captcha fails with codes 1 or 2 whatever else was posted.
        If RegSwitch = "0" Then
            Throw New BrisaViaException(1, "暂停注册")
        End If
        ' The posted Proof value is lowercased before CheckCode sees it.
        If RegCode = 1 AndAlso Not CheckCode(FilterStr(HttpContext.Current.Request.Form("Proof"), False).ToLower()) Then
            Throw New BrisaViaException(2, "验证码错误")
        End If

        Dim Fields As StringBuilder
        Dim Value, U_RanNum, U_Email, U_Mobile As String
        ' Every required field goes through FilterStr(…, False) before it is used, and the same
        ' filtered values go into the insert below.
        Dim U_Name As String = FilterStr(HttpContext.Current.Request.Form("U_Name"), False)
        Dim U_Pass As String = FilterStr(HttpContext.Current.Request.Form("U_Pass"), False)
        U_RanNum = FilterStr(HttpContext.Current.Request.Form("U_RanNum"), False)
        U_Email = FilterStr(HttpContext.Current.Request.Form("U_Email"), False)
        U_Mobile = FilterStr(HttpContext.Current.Request.Form("U_Mobile"), False)
        ' The checks run in order, and the first failure throws with its own code: empty name (3),
        ' password shorter than 6 characters (4), name failing the "username" rule (5), name taken
        ' (6), bad email (7), email taken (8). For example, name "ab" with password "12345" fails
        ' at code 4, and the name is never looked up.
        If U_Name = "" Then
            Throw New BrisaViaException(3, "用户名不合法")
        ElseIf U_Pass.Length < 6 Then
            Throw New BrisaViaException(4, "密码最少为6位")
        ElseIf U_Name = "" OrElse Not ReTest(U_Name, "username") Then
            Throw New BrisaViaException(5, "用户名不合法")
        ElseIf NameIsRepeat(U_Name) Then
            Throw New BrisaViaException(6, "用户名已被占用")
        ElseIf U_Email = "" OrElse Not ReTest(U_Email, "email") Then
            Throw New BrisaViaException(7, "Email不合法")
        ElseIf EmailIsRepeat(U_Email) Then
            Throw New BrisaViaException(8, "Email已被占用")
        ElseIf U_Mobile <> "" Then
            If Not ReTest(U_Mobile, "mobile") Then
                Throw New BrisaViaException(10, "用户名不合法")
            ElseIf MobileIsRepeat(U_Mobile) Then
                Throw New BrisaViaException(11, "用户名已被占用")
            End If
        End If

        ' Fields and Values are built side by side, so the column at each position must match the
        ' value at the same position when the insert is put together.
        Fields = New StringBuilder()
        Dim InsertId As Integer
        Dim Values As New StringBuilder()
        Fields.Append("u_name,u_pass,u_email,u_mobile,u_randcode,u_lastloginip,U_Mark")
        ' The password is stored as a 32-character MD5 hash, the random code is stored empty, the
        ' current client IP becomes the last-login IP, and U_Mark is 1, so Login at the end
        ' accepts the new account.
        Values.Append("'" & U_Name & "','" & MD5(U_Pass, 32) & "','" & U_Email & "','" & U_Mobile & "','','" & GetIP() & "',1")
        ' Each optional column is added only when its form field was posted (Nothing means
        ' absent). A field posted empty is still written, as an empty string.
        Value = HttpContext.Current.Request.Form("U_RealName")
        If Not Value Is Nothing Then
            Fields.Append(",U_RealName")
            Values.Append(",'" & FilterStr(Value, False) & "'")
        End If
        Value = HttpContext.Current.Request.Form("U_Sex")
        If Not Value Is Nothing Then
            Fields.Append(",U_Sex")
            Values.Append(",'" & FilterStr(Value, False) & "'")
        End If
        Value = HttpContext.Current.Request.Form("U_Phone")
        If Not Value Is Nothing Then
            ' Phone, ID card and zip are checked only when non-empty, so an empty value passes and
            ' is stored as blank.
            If Value <> "" AndAlso Not ReTest(Value, "tel") Then
                Throw New BrisaViaException(12, "电话号码不合法")
            End If
            Fields.Append(",U_Phone")
            Values.Append(",'" & FilterStr(Value, False) & "'")
        End If
        Value = HttpContext.Current.Request.Form("U_CardId")
        If Not Value Is Nothing Then
            If Value <> "" AndAlso Not CheckIDCard(Value) Then
                Throw New BrisaViaException(13, "身份证号不合法")
            End If
            Fields.Append(",U_CardId")
            Values.Append(",'" & FilterStr(Value, False) & "'")
        End If
        Value = HttpContext.Current.Request.Form("U_Zip")
        If Not Value Is Nothing Then
            If Value <> "" AndAlso Not ReTest(Value, "zipcode") Then
                Throw New BrisaViaException(14, "邮政编码不合法")
            End If
            Fields.Append(",U_Zip")
            Values.Append(",'" & FilterStr(Value, False) & "'")
        End If
        Value = HttpContext.Current.Request.Form("U_Address")
        If Not Value Is Nothing Then
            Fields.Append(",U_Address")
            Values.Append(",'" & FilterStr(Value, False) & "'")
        End If
        Value = HttpContext.Current.Request.Form("U_Working")
        If Not Value Is Nothing Then
            Fields.Append(",U_Working")
            Values.Append(",'" & FilterStr(Value, False) & "'")
        End If
        Value = HttpContext.Current.Request.Form("U_EDU")
        If Not Value Is Nothing Then
            Fields.Append(",U_EDU")
            Values.Append(",'" & FilterStr(Value, False) & "'")
        End If
        Value = HttpContext.Current.Request.Form("U_ShouRu")
        If Not Value Is Nothing Then
            Fields.Append(",U_ShouRu")
            Values.Append(",'" & FilterStr(Value, False) & "'")
        End If
        Value = HttpContext.Current.Request.Form("U_Marry")
        If Not Value Is Nothing Then
            Fields.Append(",U_Marry")
            Values.Append(",'" & FilterStr(Value, False) & "'")
        End If
        Value = HttpContext.Current.Request.Form("U_YuanYin")
        If Not Value Is Nothing Then
            Fields.Append(",U_YuanYin")
            Values.Append(",'" & FilterStr(Value, False) & "'")
        End If
        Value = HttpContext.Current.Request.Form("U_TuJing")
        If Not Value Is Nothing Then
            Fields.Append(",U_TuJing")
            Values.Append(",'" & FilterStr(Value, False) & "'")
        End If
        Value = HttpContext.Current.Request.Form("U_Face")
        ' The avatar is taken only when a U_RanNum was posted with it, because that number links
        ' the uploaded file to this form.
        If Not Value Is Nothing AndAlso U_RanNum <> "" Then
            If Value <> "" Then
                Value = FilterStr(Value, False)
                ' The file name must match an unclaimed upload row (F_Dy=0) with the same random
                ' number. The row is deleted when the avatar is claimed; with no match the avatar
                ' is stored empty.
                If Val(DbHelper.ExecuteScalar(CommandType.Text, "Select F_ID From [" & TablePrefix & "UpFile] Where F_Dy=0 And F_RanNum='" & U_RanNum & "' And F_Name='" & Value & "'").ToString()) > 0 Then
                    DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "UpFile] Where F_Dy=0 And F_RanNum='" & U_RanNum & "' And F_Name='" & Value & "'")
                Else
                    Value = ""
                End If
            End If
            Fields.Append(",U_Face")
            Values.Append(",'" & Value & "'")
        End If
        ' InsertId is handed to the helper along with the insert and is then used as the new
        ' user's ID for the bonus rows and the return value.
        DbHelper.ExecuteNonQuery(InsertId, "Insert into [" & TablePrefix & "User] (" & Fields.ToString() & ") values (" & Values.ToString() & ")")
        ' When WebSet item 19 is positive, that amount is logged in BonusDetails with type 7 and
        ' added to U_Bonus. Both statements run separately after the user row already exists.
        If Val(WebCache.Sys.Read("WebSet")(19)) > 0 Then
            DbHelper.ExecuteNonQuery("Insert into [" & TablePrefix & "BonusDetails] (B_UserId,B_Type,B_BonusCount) values (" & InsertId & ",7," & Val(WebCache.Sys.Read("WebSet")(19)) & ")")
            DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "User] Set U_Bonus=U_Bonus+" & Val(WebCache.Sys.Read("WebSet")(19)) & " Where U_ID=" & InsertId)
        End If

        Fields = Nothing
        Values = Nothing
        ' The hash is passed with PassType True so Login does not hash it again, which signs the
        ' new member in and sets cookies.
        Login(U_Name, MD5(U_Pass, 32), True)
        Return InsertId
    End Function

    '###########会员登陆部门###############
    '''<summary>
    '''登出
    '''</summary>
    '''<remarks></remarks>
    Public Shared Sub OutLogin(Optional ByVal DzOut As Boolean = True)
        ' Resets the failed-login counter as well as clearing identity. Login's unknown-user path
        ' saves and restores the counter around this call for that reason.
        SetSession("UserErrorLogin", 0)
        SetSession("UserName", "")
        SetSession("UserID", "")
        SetSession("UserPass", "")
        SetCookies("UserName", "")
        SetCookies("UserPass", "")
        SetCookies("UserLastLoginDate", "")
        SetCookies("UserLastLoginIp", "")
        SetCookies("UserEMail", "")
        SetCookies("UserMobile", "")
        SetCookies("UserPhone", "")
        SetCookies("UserRealName", "")
    End Sub
    '''<summary>
    '''用户登陆
    '''</summary>
    '''<param name="UserName">用户名</param>
    '''<param name="UserPass">用户密码</param>
    '''<param name="PassType">密码是否已编码,false为未编码</param>
    '''<remarks></remarks>
    Public Shared Function Login(ByVal UserName As String, ByVal UserPass As String, Optional ByVal PassType As Boolean = False) As String
        Dim Where As String
        Dim U_DzUserID As Integer
        Dim Result As DataTable
        Dim UserID As Integer
        Dim LastLoginIp, UserEMail, UserMobile, UserPhone, UserRealName, DbPass, UserLastLoginDate As String
        Dim U_Mark As Integer

        ' Returns "" on success, or a message for empty input, an unknown user, a wrong password
        ' or an unapproved account.
        UserName = FilterStr(UserName, False)
        UserPass = FilterStr(UserPass, False)

        If UserName = "" OrElse UserPass = "" Then Return "用户名或密码为空"

        ' The identifier can be an email, a mobile number or a user name. It is tested in that
        ' order, so a string that passes the email rule is never looked up as a name.
        If ReTest(UserName, "email") Then
            Where = "U_Email='" & UserName & "'"
        ElseIf ReTest(UserName, "mobile") Then
            Where = "U_Mobile='" & UserName & "'"
        Else
            Where = "U_Name='" & UserName & "'"
        End If

        ' The counter goes up before the lookup and is set back to 0 only on success, so wrong
        ' passwords and unapproved accounts both leave it raised.
        SetSession("UserErrorLogin", Val(GetSession("UserErrorLogin")) + 1)
        Result = DbHelper.ExecuteDataset("Select U_ID,U_DzUserId,U_Name,U_Pass,U_Mark,U_LastLoginDate,U_LastLoginIp,U_EMail,U_Mobile,U_Phone,U_RealName From [" & TablePrefix & "User] Where " & Where).Tables(0)
        If Result.Rows.Count = 0 Then
            ' OutLogin clears the count of failed logins, which an unknown name adds to as well.
            Dim ErrorLogin As Object = GetSession("UserErrorLogin")
            OutLogin(True)
            SetSession("UserErrorLogin", ErrorLogin)
            Result.Clear()
            Return "用户名不存在"
        End If

        ' Every field is copied out of the row before Result is cleared. The name stored in the
        ' row replaces the one typed, so an email login still puts the real user name into the
        ' session and cookie.
        UserName = Result.Rows(0)("U_Name")              '用户名
        DbPass = Result.Rows(0)("U_Pass")                '密码
        UserID = Result.Rows(0)("U_ID")                         '用户ID
        U_Mark = Result.Rows(0)("U_Mark")                       '审核
        UserLastLoginDate = Result.Rows(0)("U_LastLoginDate").ToString                           '最后登陆时间
        LastLoginIp = Result.Rows(0)("U_LastLoginIp").ToString                             '最后登陆IP

        UserEMail = Result.Rows(0)("U_EMail").ToString                               'EMail
        UserMobile = Result.Rows(0)("U_Mobile").ToString                             '手机
        UserPhone = Result.Rows(0)("U_Phone").ToString                               '电话
        UserRealName = Result.Rows(0)("U_RealName").ToString                         '姓名
        U_DzUserID = Result.Rows(0)("U_DzUserId")
        Result.Clear()

        ' With PassType False the input is plaintext and is hashed here. Reg, CheckLogin and
        ' ForgetPwdUpDate pass an existing hash with True.
        If Not PassType Then UserPass = MD5(UserPass, 32)

        If DbPass <> UserPass Then
            Return "密码错误"
        End If

        ' Only U_Mark = 1 may log in; the password is checked first, so a wrong password on an
        ' unapproved account gives the password message.
        If U_Mark <> 1 Then
            Return "您的会员账号未通过验证或未被审核！"
        End If

        ' An account that never had a login IP records the current IP in the cookie instead of an
        ' empty one.
        If LastLoginIp = "" Then LastLoginIp = GetIP()

        SetSession("UserErrorLogin", 0)
        SetSession("UserName", UserName)
        SetSession("UserID", UserID)
        SetSession("UserPass", UserPass)
        ' The login date and IP in the database are updated only when no UserName cookie exists
        ' yet, so CheckLogin's cookie-based re-login does not change them.
        If (GetCookies("UserName") = "") Then
            DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "User] Set U_LastLoginDate=GetDate(),U_LastLoginIp='" & GetIP() & "' Where U_ID=" & UserID)
        End If

        ' The cookies hold the date and IP read before the update above, that is the previous
        ' login, and the hashed password that CheckLogin later replays.
        SetCookies("UserName", UserName)
        SetCookies("UserPass", UserPass)
        SetCookies("UserLastLoginDate", UserLastLoginDate)
        SetCookies("UserLastLoginIp", LastLoginIp)
        SetCookies("UserEMail", UserEMail)
        SetCookies("UserMobile", UserMobile)
        SetCookies("UserPhone", UserPhone)
        SetCookies("UserRealName", UserRealName)
        Return ""
    End Function

    '''<summary>
    '''检测用户登陆
    '''</summary>
    '''<returns>返回登陆ID</returns>
    '''<remarks></remarks>
    Public Shared Function CheckLogin() As Integer
        ' With no user ID in the session, the cookie pair is replayed through Login as an
        ' already-hashed password. The result is read back from the session, so 0 means not logged
        ' in, including when the replay fails.
        If Val(GetSession("UserID")) = 0 Then
            If GetCookies("UserName") <> "" AndAlso GetCookies("UserPass") <> "" Then
                Login(GetCookies("UserName"), GetCookies("UserPass"), True)
            End If
        End If
        Return Val(GetSession("UserID"))
    End Function

    '###########会员信息部分###############
    '''<summary>
    '''根据用户名得到UID
    '''</summary>
    '''<param name="Name"></param>
    '''<returns></returns>
    '''<remarks></remarks>
    Public Shared Function GetNameByID(ByVal Name As String) As Integer
        Return Val(DbHelper.ExecuteScalar(CommandType.Text, "Select U_ID From [" & TablePrefix & "User] Where U_Name='" & Name & "'"))
    End Function
    '''<summary>
    '''读取
    '''</summary>
    '''<param name="ReturnField">要返回的字段</param>
    '''<param name="UserID">用户ID</param>
    '''<returns></returns>
    '''<remarks></remarks>
    Public Shared Function GetData(Optional ByVal ReturnField As String = "*", Optional ByVal UserID As Integer = -1) As DataRow
        ' -1 stands for the current session user; ReturnField is inserted into the select list as
        ' given, so callers pass column names such as "U_Bonus".
        If UserID = -1 Then UserID = Val(GetSession("UserID"))
        Dim SearchData As DataTable = DbHelper.ExecuteDataset("Select " & ReturnField & " From [" & TablePrefix & "User] Where U_ID=" & UserID).Tables(0)
        Dim Result As DataRow
        ' Returns Nothing when the ID matches no row, so callers should test for that before
        ' indexing.
        If SearchData.Rows.Count = 0 Then Result = Nothing Else Result = SearchData.Rows(0)
        SearchData.Dispose()
        Return Result
    End Function

    '###########################################################
    '会员信息修改部分
    '###########################################################
    '''<summary>
    '''编辑基本资料 false 未完善 true 完善重填 
    '''</summary>
    '''<returns></returns>
    '''<remarks></remarks>
    Public Shared Function Edit() As Boolean
        Dim strSql As StringBuilder
        Dim OldInfo As DataTable
        Dim NewPass, RanNum As String
        Dim Value As String
        Dim UserID As Integer = Val(GetSession("UserID"))
        Dim OldEmail As String
        Dim OldFace, OldName As String
        Dim OldMobile As String
        Dim OldPhone As String
        Dim IsPerfect As Boolean
        Dim OldPass As String

        ' The session user's stored values are loaded first. They decide which posted fields count
        ' as changes, and whether this edit is the first profile completion.
        OldInfo = DbHelper.ExecuteDataset("Select U_Name,U_Pass,U_Email,U_Mobile,U_Perfect,U_Face,U_Phone,U_CardId From [" & TablePrefix & "User] Where U_ID=" & UserID).Tables(0)
        If OldInfo.Rows.Count = 0 Then
            OldInfo.Dispose()
            Throw New BrisaViaException(1, "用户不存在")
        End If
        IsPerfect = OldInfo.Rows(0)("U_Perfect")
        OldPass = OldInfo.Rows(0)("U_Pass").ToString()
        OldEmail = OldInfo.Rows(0)("U_Email").ToString()
        OldMobile = OldInfo.Rows(0)("U_Mobile").ToString()
        OldFace = OldInfo.Rows(0)("U_Face").ToString()
        OldName = OldInfo.Rows(0)("U_Name").ToString()
        OldPhone = OldInfo.Rows(0)("U_Phone").ToString()
        OldInfo.Dispose()


        RanNum = FilterStr(HttpContext.Current.Request.Form("U_RanNum"), False)
        strSql = New StringBuilder()

        NewPass = HttpContext.Current.Request.Form("U_Pass")
        strSql.Append("UpDate [" & TablePrefix & "User] Set ")
        ' U_Pass is always the first assignment so that every later column can start with a comma.
        ' A new hash is written only for a non-empty value different from the stored one;
        ' otherwise the stored hash is written back.
        If Not NewPass Is Nothing AndAlso NewPass <> "" AndAlso NewPass <> OldPass Then
            strSql.Append("U_Pass='" & MD5(NewPass, 32) & "'")
        Else
            strSql.Append("U_Pass='" & OldPass & "'")
        End If

        Value = HttpContext.Current.Request.Form("U_Phone")
        ' Phone, mobile and email are written only when the posted value differs from the stored
        ' one. An empty mobile or email skips the format and uniqueness checks and clears the
        ' column.
        If (Not Value Is Nothing) AndAlso OldPhone <> Value Then
            Value = FilterStr(Value, False)
            If Value <> "" AndAlso Not ReTest(Value, "tel") Then
                Throw New BrisaViaException(2, "电话号码不合法")
            End If
            strSql.Append(",U_Phone='" & Value & "'")
        End If
        Value = HttpContext.Current.Request.Form("U_Mobile")
        If (Not Value Is Nothing) AndAlso OldMobile <> Value Then
            Value = FilterStr(Value, False)
            If Value <> "" Then
                If Not ReTest(Value, "mobile") Then
                    Throw New BrisaViaException(3, "手机号码不合法")
                ElseIf MobileIsRepeat(Value) Then
                    Throw New BrisaViaException(4, "手机号码已被占用")
                End If
            End If
            strSql.Append(",U_Mobile='" & Value & "'")
        End If
        Value = HttpContext.Current.Request.Form("U_Email")
        If Not Value Is Nothing AndAlso OldEmail <> Value Then
            Value = FilterStr(Value, False)
            If Value <> "" Then
                If Not ReTest(Value, "email") Then
                    Throw New BrisaViaException(5, "Email不合法")
                ElseIf EmailIsRepeat(Value) Then
                    Throw New BrisaViaException(6, "Email已被占用")
                End If
            End If
            strSql.Append(",U_Email='" & Value & "'")
        End If
        ' Card ID, zip and the remaining profile fields are written whenever they are posted, even
        ' when they have not changed.
        Value = HttpContext.Current.Request.Form("U_CardId")
        If Not Value Is Nothing Then
            If Value <> "" AndAlso Not CheckIDCard(Value) Then
                Throw New BrisaViaException(7, "身份证号不合法")
            End If
            strSql.Append(",U_CardId='" & FilterStr(Value, False) & "'")
        End If
        Value = HttpContext.Current.Request.Form("U_Zip")
        If Not Value Is Nothing Then
            If Value <> "" AndAlso Not ReTest(Value, "zipcode") Then
                Throw New BrisaViaException(8, "邮政编码不合法")
            End If
            strSql.Append(",U_Zip='" & FilterStr(Value, False) & "'")
        End If
        Value = HttpContext.Current.Request.Form("U_RealName")
        If Not Value Is Nothing Then

            strSql.Append(",U_RealName='" & FilterStr(Value, False) & "'")
        End If
        Value = HttpContext.Current.Request.Form("U_Sex")
        If Not Value Is Nothing Then
            strSql.Append(",U_Sex='" & FilterStr(Value, False) & "'")
        End If
        Value = HttpContext.Current.Request.Form("U_Address")
        If Not Value Is Nothing Then
            strSql.Append(",U_Address='" & FilterStr(Value, False) & "'")
        End If
        Value = HttpContext.Current.Request.Form("U_Working")
        If Not Value Is Nothing Then
            strSql.Append(",U_Working='" & FilterStr(Value, False) & "'")
        End If

        Value = HttpContext.Current.Request.Form("U_EDU")
        If Not Value Is Nothing Then
            strSql.Append(",U_EDU='" & FilterStr(Value, False) & "'")
        End If
        Value = HttpContext.Current.Request.Form("U_ShouRu")
        If Not Value Is Nothing Then
            strSql.Append(",U_ShouRu='" & FilterStr(Value, False) & "'")
        End If
        Value = HttpContext.Current.Request.Form("U_Marry")
        If Not Value Is Nothing Then
            strSql.Append(",U_Marry='" & FilterStr(Value, False) & "'")
        End If
        Value = HttpContext.Current.Request.Form("U_YuanYin")
        If Not Value Is Nothing Then
            strSql.Append(",U_YuanYin='" & FilterStr(Value, False) & "'")
        End If
        Value = HttpContext.Current.Request.Form("U_TuJing")
        If Not Value Is Nothing Then
            strSql.Append(",U_TuJing='" & FilterStr(Value, False) & "'")
        End If

        Value = HttpContext.Current.Request.Form("U_Face")
        ' The avatar changes only when a U_RanNum is posted and the name differs from the current
        ' one.
        If Not Value Is Nothing AndAlso RanNum <> "" AndAlso OldFace <> Value Then
            ' The old avatar file is deleted from disk before the new name is checked. If the new
            ' name matches no upload, the column becomes empty and the old file is already gone.
            If OldFace <> "" AndAlso System.IO.File.Exists(HttpContext.Current.Server.MapPath(UpFolder & OldFace)) Then System.IO.File.Delete(HttpContext.Current.Server.MapPath(UpFolder & OldFace))
            Value = FilterStr(Value, False)
            If Value <> "" Then
                If Val(DbHelper.ExecuteScalar(CommandType.Text, "Select F_ID From [" & TablePrefix & "UpFile] Where F_Dy=0 And F_RanNum='" & RanNum & "' And F_Name='" & Value & "'").ToString()) > 0 Then
                    DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "UpFile] Where F_Dy=0 And F_RanNum='" & RanNum & "' And F_Name='" & Value & "'")
                Else
                    Value = ""
                End If
            End If
            strSql.Append(",U_Face='" & FilterStr(Value, False) & "'")
        End If
        ' The first successful edit sets U_Perfect to 1. IsPerfect still holds the old value, so
        ' the bonus below and the return value reflect this first completion only.
        If Not IsPerfect Then
            strSql.Append(",U_Perfect=" & 1)
        End If

        DbHelper.ExecuteNonQuery(strSql.ToString() & " Where U_ID=" & UserID)
        ' WebSet item 20 is paid once, on the first completion, logged with type 8 and added to
        ' U_Bonus, in the same way as the registration bonus.
        If Val(WebCache.Sys.Read("WebSet")(20)) > 0 AndAlso Not IsPerfect Then
            DbHelper.ExecuteNonQuery("Insert into [" & TablePrefix & "BonusDetails] (B_UserId,B_Type,B_BonusCount) values (" & UserID & ",8," & Val(WebCache.Sys.Read("WebSet")(20)) & ")")
            DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "User] Set U_Bonus=U_Bonus+" & Val(WebCache.Sys.Read("WebSet")(20)) & " Where U_ID=" & UserID)
        End If
        ' After a password change, Login gets the plaintext and hashes it, so the session and
        ' cookies carry the new hash.
        If (Not NewPass Is Nothing AndAlso NewPass <> "" AndAlso NewPass <> OldPass) Then
            Login(OldName, NewPass, False)
        End If
        ' True means this edit completed the profile for the first time; False means it was
        ' already complete.
        Return Not IsPerfect
    End Function

    '''<summary>
    '''后台 编辑会员资料
    '''</summary>
    '''<param name="UserId"></param>
    '''<param name="Pass"></param>
    '''<param name="RealName"></param>
    '''<param name="Sex"></param>
    '''<param name="Phone"></param>
    '''<param name="Mobile"></param>
    '''<param name="Email"></param>
    '''<param name="Address"></param>
    '''<param name="Zip"></param>
    '''<param name="Working"></param>
    '''<param name="EDU"></param>
    '''<param name="ShouRu"></param>
    '''<param name="Marry"></param>
    '''<param name="YuanYin"></param>
    '''<param name="TuJing"></param>
    '''<param name="Mark"></param>
    '''<param name="Face"></param>
    '''<param name="CardId"></param>
    '''<remarks></remarks>
    Public Shared Sub AdminEdit(ByVal UserId As Integer, ByVal Pass As String, ByVal RealName As String, ByVal Sex As String, ByVal Phone As String, ByVal Mobile As String, ByVal Email As String, ByVal Address As String, ByVal Zip As String, ByVal Working As String, ByVal EDU As String, ByVal ShouRu As String, ByVal Marry As String, ByVal YuanYin As String, ByVal TuJing As String, ByVal Mark As Integer, ByVal Face As String, ByVal CardId As String)
        Dim SqlString As New System.Text.StringBuilder()
        SqlString.Append("UpDate [" & TablePrefix & "User] Set ")
        ' Every column is overwritten with the values passed in, and no checks are made here, so
        ' the caller must supply all current values, not only the changed ones.
        SqlString.Append("U_RealName='" & RealName & "',U_Sex='" & Sex & "',U_Phone='" & Phone & "',U_Mobile='" & Mobile & "',U_Email='" & Email & "',U_Address='" & Address & "',U_Zip='" & Zip & "',U_Working='" & Working & "',U_EDU='" & EDU & "',U_ShouRu='" & ShouRu & "',U_Marry='" & Marry & "',U_YuanYin='" & YuanYin & "',U_TuJing='" & TuJing & "',U_Mark=" & Mark & ",U_Face='" & Face & "',U_CardId='" & CardId & "'")
        ' An empty Pass keeps the stored password; any other value is hashed and replaces it.
        If Pass <> "" Then SqlString.Append(",U_Pass='" & MD5(Pass, 32) & "'")
        DbHelper.ExecuteNonQuery(SqlString.ToString() & " Where U_ID=" & UserId)
    End Sub

    '''<summary>
    '''同时删除相关的收藏/反馈/等信息
    '''</summary>
    '''<param name="UID">字符串 删除UID 要,分隔 </param>
    '''<param name="IsDz"></param>
    '''<remarks></remarks>
    Public Shared Sub Del(ByVal UID As String, Optional ByVal IsDz As Boolean = False)
        ' UID is a comma list; entries whose Val is not positive are dropped, so "3,abc,0,7"
        ' becomes WhereUser ",3,7" and then "3,7". With no valid IDs the method returns before
        ' touching any table.
        Dim temp() As String = Split(UID, ",")
        Dim Da As SqlDataReader
        Dim UserID As Integer

        Dim OrderID, WhereUser As String
        OrderID = ""
        WhereUser = ""
        For i As Integer = 0 To UBound(temp)
            UserID = Val(temp(i))
            If UserID > 0 Then WhereUser &= "," & UserID
        Next
        temp = Nothing
        If WhereUser.Length = 0 Then Return

        WhereUser = Mid(WhereUser, 2)

        ' Bonus details, messages, withdrawals, favorites and questions belonging to these users
        ' are deleted directly.
        DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "BonusDetails] Where B_UserID In (" & WhereUser & ")")
        DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "Message] Where M_UserID In (" & WhereUser & ")")
        DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "Withdraw] Where W_UserID In (" & WhereUser & ")")
        DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "Favorites] Where F_UserId In (" & WhereUser & ")")
        DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "Questions] Where Q_UserID In (" & WhereUser & ")")


        ' Hotel, scenery and line orders are collected into ID lists and passed to each order
        ' class's own Del. OrderID is reset after each pass so one table's IDs never go into the
        ' next call.
        Da = DbHelper.ExecuteReader(CommandType.Text, "Select O_ID From [" & TablePrefix & "HotelOrder] Where O_UserID In (" & WhereUser & ")")
        Do While Da.Read
            OrderID &= "," & Da("O_ID")
        Loop
        Da.Close()
        If OrderID <> "" Then
            HotelOrder.Del(OrderID.Substring(1))
            OrderID = ""
        End If


        Da = DbHelper.ExecuteReader(CommandType.Text, "Select O_ID From [" & TablePrefix & "SceneryOrder] Where O_UserID In (" & WhereUser & ")")
        Do While Da.Read
            OrderID &= "," & Da("O_ID")
        Loop
        Da.Close()
        If OrderID <> "" Then
            SceneryOrder.Del(OrderID.Substring(1))
            OrderID = ""
        End If


        Da = DbHelper.ExecuteReader(CommandType.Text, "Select O_ID From [" & TablePrefix & "LineOrder] Where O_UserID In (" & WhereUser & ")")
        Do While Da.Read
            OrderID &= "," & Da("O_ID")
        Loop
        Da.Close()
        If OrderID <> "" Then
            LineOrder.Del(OrderID.Substring(1))
            OrderID = ""
        End If

        ' Avatar file names are read before the user rows are deleted, because the paths come from
        ' those rows.
        Da = DbHelper.ExecuteReader(CommandType.Text, "Select U_Face From [" & TablePrefix & "User] Where U_ID In (" & WhereUser & ")")
        Do While Da.Read
            If System.IO.File.Exists(HttpContext.Current.Server.MapPath(UpFolder & Da("U_Face"))) Then System.IO.File.Delete(HttpContext.Current.Server.MapPath(UpFolder & Da("U_Face")))
        Loop
        Da.Close()
        DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "User] Where U_ID In (" & WhereUser & ")")
    End Sub

    '''<summary>
    '''修改审核状态
    '''</summary>
    '''<remarks></remarks>
    Public Shared Sub UpDateMark()
        ' U_ID is a comma list with spaces removed, for example "4, 9" becomes "4" and "9"; each
        ' user's new mark comes from the field U_Mark_4, U_Mark_9 and so on, and a missing field
        ' gives 0.
        Dim Temp() As String = Split(FilterStr(HttpContext.Current.Request.Form("U_ID"), False).Replace(" ", ""), ",")
        Dim i, UserID As Integer
        Dim Mark As Integer
        Dim Result As DataTable
        For i = 0 To UBound(Temp)
            UserID = Val(Temp(i))
            Mark = Val(HttpContext.Current.Request.Form("U_Mark_" & UserID))
            Result = DbHelper.ExecuteDataset("Select U_Mark,U_DzUserId From [" & TablePrefix & "User] Where U_ID=" & UserID).Tables(0)
            ' Only existing users are updated, and U_RandCode is cleared with the mark, the same
            ' column ChangeEmail and password recovery use.
            If Result.Rows.Count > 0 Then
                DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "User] Set U_RandCode='',U_Mark=" & Mark & " Where U_ID=" & UserID)

            End If
            Result.Clear()
        Next
        Temp = Nothing
    End Sub

    '###########################################################
    '会员统计部分
    '###########################################################
    '''<summary>
    '''统计会员数量
    '''</summary>
    '''<param name="Where">条件</param>
    '''<returns></returns>
    '''<remarks></remarks>
    Public Shared Function Count(ByVal Where As String) As Integer
        ' Where is appended as raw SQL; an empty string counts every user.
        Dim strSQL As String = "Select Count(U_ID) From [" & TablePrefix & "User]"
        If Where <> "" Then strSQL &= " Where " & Where
        Return Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, strSQL))
    End Function

    '###########################################################
    '会员提现操作
    '###########################################################
    '''<summary>
    '''会员提现
    '''</summary>
    '''<returns>返回空字符串表示提现成功,否则为错误提示</returns>
    '''<remarks></remarks>
    Public Shared Function Withdraw() As String
        Dim WithdrawBank, RealName, BankId, CardId, Mobile, Bak As String
        Dim UserMoney As UInteger
        Dim UserId As Integer
        Dim Result As DataRow
        ' The amount comes from Val and is held as an unsigned integer; a balance is compared and
        ' subtracted in the same units.
        Dim Money As UInteger = Val(HttpContext.Current.Request.Form("Money"))

        WithdrawBank = FilterStr(HttpContext.Current.Request.Form("BankName"), False)
        RealName = FilterStr(HttpContext.Current.Request.Form("KardName"), False)
        BankId = FilterStr(HttpContext.Current.Request.Form("KardID"), False)
        CardId = FilterStr(HttpContext.Current.Request.Form("CardId"), False)
        Mobile = FilterStr(HttpContext.Current.Request.Form("Mobile"), False)
        Bak = FilterStr(HttpContext.Current.Request.Form("Bak"), True)

        Dim tmpStr As String = ","
        ' Surrounding both the bank list in WebSet item 18 and the bank name with commas forces a
        ' whole-item match: with list "A,B", ",B," is found in ",A,B," while "AB" is not.
        If InStr(tmpStr & WebCache.Sys.Read("WebSet")(18) & ",", "," & WithdrawBank & ",") = 0 Then
            Return "银行名称错误"
        ElseIf Not ReTest(RealName, "realname") Then
            Return "开户名错误"
        ElseIf Not ReTest(BankId, "^[1-9][0-9]{15,18}$") Then
            Return "账号错误"
        ElseIf Not CheckIDCard(CardId) Then
            Return "身份证号错误"
        ElseIf Mobile = "" OrElse Not ReTest(Mobile, "mobile") Then
            Return "手机号错误"
        ElseIf Not (WebSet.BonusMinWithdraw <= Money AndAlso (Val(WebCache.Sys.Read("WebSet")(17)) <> 1 OrElse (Money Mod 100) = 0)) Then
            Return "提现金额错误"
        End If

        ' The form is checked before the login check, so a logged-out user with bad input sees the
        ' input error first.
        UserId = CheckLogin()
        If UserId = 0 Then Return "请先登陆"

        ' GetData with -1 reads the session user, which CheckLogin has just ensured.
        Result = GetData("U_Bonus", -1)
        UserMoney = Result("U_Bonus")
        Result = Nothing
        If UserMoney < Money Then Return "余额不足"

        ' The update subtracts only while U_Bonus is still at least the amount. Zero affected rows
        ' means the balance fell in the meantime, so the earlier check alone does not decide.
        If DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "User] Set U_Bonus=U_Bonus-" & Money & " Where U_ID=" & UserId & " And U_Bonus>=" & Money) = 0 Then Return "余额不足"
        ' The withdrawal record is inserted only after the balance has been reduced.
        DbHelper.ExecuteNonQuery("Insert into [" & TablePrefix & "Withdraw] (W_UserId,W_Money,W_BankName,W_KardName,W_KardID,W_CardId,W_Mobile,W_Bak) values (" & UserId & "," & Money & ",'" & WithdrawBank & "','" & RealName & "','" & BankId & "','" & CardId & "','" & Mobile & "','" & Bak & "')")
        Return ""
    End Function

    Public Shared Sub ChangeEmail()
        ' The user ID is read from any request collection, and the email from the form, falling
        ' back to the query string.
        Dim UserId As Integer = Val(HttpContext.Current.Request("ID"))
        Dim Email As String = FilterStr(HttpContext.Current.Request.Form("Email"), False)
        Dim Result As DataRow
        If Email = "" Then Email = FilterStr(HttpContext.Current.Request.QueryString("Email"), False)

        If Email = "" OrElse Not ReTest(Email, "email") Then
            Throw New BrisaViaException(1, "Email不合法")
        ElseIf EmailIsRepeat(Email) Then
            Throw New BrisaViaException(2, "Email已被占用")
        ElseIf UserId < 2 Then
            Throw New BrisaViaException(3, "用户不存在")
        End If
        Result = GetData("u_randcode,u_pass", UserId)

        If Result Is Nothing Then
            Throw New BrisaViaException(3, "用户不存在")
        ElseIf Result("u_randcode") = "" Then
            Result = Nothing
            Throw New BrisaViaException(4, "用户已激活,请在会员中心更换")
        ElseIf Result("u_pass") <> MD5(FilterStr(HttpContext.Current.Request.Form("Pass"), False), 32) Then
            Result = Nothing
            Throw New BrisaViaException(5, "密码错误")
        End If
        DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "User] Set U_Email='" & Email & "' Where U_ID=" & UserId)
    End Sub

    '###########################################################
    '找回密码
    '###########################################################
    '''<summary>
    '''找回密码:生成一次性验证码存入U_RandCode,T=0 把带验证码的链接发到注册邮箱(Web.config 的 mailSettings),否则把验证码以短信发到注册手机
    '''</summary>
    '''<param name="T">0 邮箱,其他 手机</param>
    '''<param name="EmailMobile">注册时的邮箱或手机</param>
    '''<returns>用户ID</returns>
    '''<remarks></remarks>
    Public Shared Function ForgetPwdSend(ByVal T As UShort, ByVal EmailMobile As String) As Integer
        Dim Result As DataTable
        Dim UserId As Integer
        Dim UserName, Code As String
        ' 16 random bytes from the cryptographic generator feed both kinds of code.
        Dim Bytes(15) As Byte

        EmailMobile = FilterStr(EmailMobile, False)
        If T = 0 AndAlso Not ReTest(EmailMobile, "email") Then
            Throw New BrisaViaException(1, "Email不合法")
        ElseIf T <> 0 AndAlso Not ReTest(EmailMobile, "mobile") Then
            Throw New BrisaViaException(2, "手机号码不合法")
        End If
        ' The lookup is parameterized, and only the column name is chosen by T, from two fixed
        ' strings. Accounts with ID 1 are never matched.
        Result = DbHelper.ExecuteDataset(CommandType.Text, "Select U_ID,U_Name From [" & TablePrefix & "User] Where U_ID>1 And " & IIf(T = 0, "U_Email", "U_Mobile") & "=@EmailMobile", New SqlParameter("@EmailMobile", EmailMobile)).Tables(0)
        If Result.Rows.Count = 0 Then
            Result.Dispose()
            Throw New BrisaViaException(3, "用户不存在")
        End If
        UserId = Result.Rows(0)("U_ID")
        UserName = Result.Rows(0)("U_Name").ToString()
        Result.Dispose()

        System.Security.Cryptography.RandomNumberGenerator.Create().GetBytes(Bytes)
        If T = 0 Then
            ' For email the code is the 16 bytes as 32 lowercase hex characters, for use in the
            ' link.
            Code = BitConverter.ToString(Bytes).Replace("-", "").ToLower()
        Else
            ' For SMS the first four bytes form a UInt32 reduced to six digits: 1234567 becomes
            ' "234567", and 42 becomes "000042".
            Code = (BitConverter.ToUInt32(Bytes, 0) Mod 1000000).ToString("000000")
        End If
        ' The code is stored before anything is sent, and it replaces any earlier code, so only
        ' the latest message works. A failed send leaves the new code stored.
        DbHelper.ExecuteScalar(CommandType.Text, "UpDate [" & TablePrefix & "User] Set U_RandCode=@Code Where U_ID=@UserId", New SqlParameter("@Code", Code), New SqlParameter("@UserId", UserId))

        If T = 0 Then
            Dim Mail As New System.Net.Mail.MailMessage()
            Mail.To.Add(EmailMobile)
            Mail.SubjectEncoding = Encoding.UTF8
            Mail.BodyEncoding = Encoding.UTF8
            Mail.Subject = WebSet.Name & " 找回密码"
            ' The link carries the user ID and code, which ForgetPwdCheck compares with the stored
            ' U_RandCode.
            Mail.Body = UserName & "，您好！" & vbCrLf & "请打开下面的链接设置新密码，链接只能使用一次：" & vbCrLf &
                HttpContext.Current.Request.Url.GetLeftPart(UriPartial.Authority) & WebPath & "UserCenter/ForgetPwd.aspx?act=forget&id=" & UserId & "&Code=" & Code
            Dim Client As New System.Net.Mail.SmtpClient()
            ' Mono's SmtpClient takes only the server and From from mailSettings, so the delivery
            ' method is applied here; a pickup directory relative to the site root (App_Data/Mail) is
            ' mapped and created.
            Dim Smtp As System.Net.Configuration.SmtpSection = System.Configuration.ConfigurationManager.GetSection("system.net/mailSettings/smtp")
            If Smtp IsNot Nothing AndAlso Smtp.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.SpecifiedPickupDirectory Then
                Dim Folder As String = Smtp.SpecifiedPickupDirectory.PickupDirectoryLocation
                If Not System.IO.Path.IsPathRooted(Folder) Then Folder = HttpContext.Current.Server.MapPath(WebPath & Folder)
                System.IO.Directory.CreateDirectory(Folder)
                Client.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.SpecifiedPickupDirectory
                Client.PickupDirectoryLocation = Folder
            End If
            ' Only SmtpException is turned into error 4; other failures propagate. The message is
            ' disposed in both cases.
            Try
                Client.Send(Mail)
            Catch ex As System.Net.Mail.SmtpException
                Throw New BrisaViaException(4, "邮件发送失败")
            Finally
                Mail.Dispose()
            End Try
        Else
            ' Any value of T other than 0 sends the six-digit code by SMS to the number given.
            SmsGateway.Sms.Send(EmailMobile, WebSet.Name & " 找回密码验证码：" & Code)
        End If
        Return UserId
    End Function

    '''<summary>
    '''检查找回密码的验证码
    '''</summary>
    '''<param name="UserId">用户ID</param>
    '''<param name="Code">验证码</param>
    '''<returns></returns>
    '''<remarks></remarks>
    Public Shared Function ForgetPwdCheck(ByVal UserId As Integer, ByVal Code As String) As Boolean
        ' The empty-code guard is needed because U_RandCode is '' for accounts without a pending
        ' code, so an empty code would otherwise match them.
        If UserId < 2 OrElse Code = "" Then Return False
        ' The user ID must match and the code must be equal to the stored one; a row found means
        ' the code is valid.
        Return Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select U_ID From [" & TablePrefix & "User] Where U_ID=@UserId And U_RandCode=@Code", New SqlParameter("@UserId", UserId), New SqlParameter("@Code", Code))) > 0
    End Function

    '''<summary>
    '''找回密码:验证码正确时保存新密码并作废验证码,然后登陆
    '''</summary>
    '''<param name="UserId">用户ID</param>
    '''<param name="Code">验证码</param>
    '''<param name="Pass">新密码</param>
    '''<remarks></remarks>
    Public Shared Sub ForgetPwdUpDate(ByVal UserId As Integer, ByVal Code As String, ByVal Pass As String)
        ' The code is checked before the length rule, so a bad link fails with code 1 whatever
        ' password is given.
        If Not ForgetPwdCheck(UserId, Code) Then
            Throw New BrisaViaException(1, "验证码错误")
        ElseIf Pass.Length < 6 Then
            Throw New BrisaViaException(2, "密码最少为6位")
        End If
        ' The name is read before the update so Login can be called afterwards.
        Dim UserName As String = Convert.ToString(DbHelper.ExecuteScalar(CommandType.Text, "Select U_Name From [" & TablePrefix & "User] Where U_ID=@UserId", New SqlParameter("@UserId", UserId)))
        ' Clearing U_RandCode in the same statement as the new password makes the code single-use:
        ' a second ForgetPwdCheck with it fails.
        DbHelper.ExecuteScalar(CommandType.Text, "UpDate [" & TablePrefix & "User] Set U_Pass=@Pass,U_RandCode='' Where U_ID=@UserId", New SqlParameter("@Pass", MD5(Pass, 32)), New SqlParameter("@UserId", UserId))
        ' The hash is passed with PassType True, so the member is signed in with the new password
        ' at once.
        Login(UserName, MD5(Pass, 32), True)
    End Sub
End Class
