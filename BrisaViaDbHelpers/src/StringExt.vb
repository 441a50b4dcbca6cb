Imports System.Configuration
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web

''' <summary>
''' Site-wide helpers: settings from Web.config, text filtering and checks, session and cookies,
''' files under the site root, the captcha check and the site-closed switch.
''' </summary>
Public Module StringExt

    ''' <summary>Prefix of every table name (appSettings TETablePrefix).</summary>
    Public ReadOnly Property TablePrefix As String = ConfigurationManager.AppSettings("TETablePrefix")

    ''' <summary>Virtual path of the site root, ending in "/".</summary>
    Public ReadOnly Property WebPath As String
        Get
            Dim Root As String = HttpRuntime.AppDomainAppVirtualPath
            If String.IsNullOrEmpty(Root) Then Return "/"
            If Not Root.EndsWith("/") Then Root &= "/"
            Return Root
        End Get
    End Property

    Private ReadOnly UpFolderName As String = ConfigurationManager.AppSettings("TEUpFolder")

    ''' <summary>Virtual path of the upload folder (appSettings TEUpFolder), ending in "/".</summary>
    Public ReadOnly Property UpFolder As String
        Get
            Return WebPath & UpFolderName & "/"
        End Get
    End Property

    ''' <summary>
    ''' Cleans form input for storing: trims, drops the "§" and "|" separators, turns single
    ''' quotes into ’ and double quotes into ”, so no quote is left to end a SQL literal. With
    ''' KeepLines line breaks become "&lt;br /&gt;", else they are removed and runs of spaces
    ''' collapse to one.
    ''' </summary>
    <Extension()>
    Public Function FilterStr(ByVal Str As String, Optional ByVal KeepLines As Boolean = False) As String
        If String.IsNullOrEmpty(Str) Then Return ""
        Str = Str.Trim().Replace(vbNullChar, "").Replace("|", "｜").Replace("§", "").Replace("%20", "")
        Str = Str.Replace("'", ChrW(&H2019)).Replace("""", ChrW(&H201D)).Replace(vbTab, " ")
        If KeepLines Then
            Str = Str.Replace(vbCrLf, "<br />").Replace(vbLf, "<br />").Replace(vbCr, "<br />")
            While Str.Contains("   ") OrElse Str.Contains("<br /><br /><br />")
                Str = Str.Replace("   ", "  ").Replace("<br /><br /><br />", "<br /><br />")
            End While
        Else
            Str = Regex.Replace(Str.Replace(vbCr, "").Replace(vbLf, ""), " {2,}", " ")
        End If
        Return Str
    End Function

    ''' <summary>
    ''' Tests Str against a named pattern (email, mobile, realname, username, tel, zipcode, url)
    ''' or else against the regular expression given, ignoring case.
    ''' </summary>
    <Extension()>
    Public Function ReTest(ByVal Str As String, ByVal Pattern As String) As Boolean
        If String.IsNullOrEmpty(Str) Then Return False
        Select Case Pattern
            Case "email" : Pattern = "^[\w.+-]+@[\w-]+(\.[\w-]+)+$"
            Case "mobile" : Pattern = "^1[3-9]\d{9}$"
            Case "realname" : Pattern = "^([\u4e00-\u9fa5·]{2,15}|[a-zA-Z][a-zA-Z .]{1,29})$"
            Case "username" : Pattern = "^[a-zA-Z\u4e00-\u9fa5][\w\u4e00-\u9fa5]{2,19}$"
            Case "tel" : Pattern = "^(\d{3,4}-?)?\d{7,8}(-\d{1,6})?$"
            Case "zipcode" : Pattern = "^\d{6}$"
            Case "url" : Pattern = "^https?://[^\s'""<>]+$"
        End Select
        Return Regex.IsMatch(Str, Pattern, RegexOptions.IgnoreCase)
    End Function

    ''' <summary>Lower-case hex MD5 of the UTF-8 bytes; Length 16 gives the middle 16 digits.</summary>
    Public Function MD5(ByVal Str As String, Optional ByVal Length As Integer = 32) As String
        Dim Hash As New StringBuilder
        Using Md As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
            For Each B As Byte In Md.ComputeHash(Encoding.UTF8.GetBytes(If(Str, "")))
                Hash.Append(B.ToString("x2"))
            Next
        End Using
        If Length = 16 Then Return Hash.ToString(8, 16)
        Return Hash.ToString()
    End Function

    ''' <summary>The client's IP address, or "" when it is not a valid address.</summary>
    Public Function GetIP() As String
        Dim Ip As Net.IPAddress = Nothing
        Dim Address As String = HttpContext.Current.Request.UserHostAddress
        If Net.IPAddress.TryParse(Address, Ip) Then Return Ip.ToString()
        Return ""
    End Function

    ''' <summary>Checks a resident ID card number: 15 digits, or 17 digits and a check digit.</summary>
    Public Function CheckIDCard(ByVal IdCard As String) As Boolean
        If IdCard Is Nothing Then Return False
        IdCard = IdCard.ToUpper()
        Dim Birth As String
        If Regex.IsMatch(IdCard, "^\d{15}$") Then
            Birth = "19" & IdCard.Substring(6, 6)
        ElseIf Regex.IsMatch(IdCard, "^\d{17}[\dX]$") Then
            Birth = IdCard.Substring(6, 8)
            Dim Weights() As Integer = {7, 9, 10, 5, 8, 4, 2, 1, 6, 3, 7, 9, 10, 5, 8, 4, 2}
            Dim Sum As Integer = 0
            For i As Integer = 0 To 16
                Sum += (AscW(IdCard(i)) - 48) * Weights(i)
            Next
            If "10X98765432"(Sum Mod 11) <> IdCard(17) Then Return False
        Else
            Return False
        End If
        Dim BirthDate As Date
        Return Date.TryParseExact(Birth, "yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, BirthDate) AndAlso BirthDate <= Date.Today
    End Function

    ''' <summary>The path of a picture's thumbnail: Letter put in front of the file name.</summary>
    Public Function FormatPic(ByVal Path As String, ByVal Letter As String) As String
        If Path Is Nothing Then Return ""
        Dim i As Integer = Math.Max(Path.LastIndexOf("/"c), Path.LastIndexOf("\"c)) + 1
        Return Path.Substring(0, i) & Letter & Path.Substring(i)
    End Function

    Private ReadOnly Random As New Random()

    ''' <summary>A new random number of 17 digits: the time to the second and three random digits.</summary>
    Public Function GetRanNum() As String
        SyncLock Random
            Return Now.ToString("yyyyMMddHHmmss") & Random.Next(0, 1000).ToString("000")
        End SyncLock
    End Function

    Private Function MapSitePath(ByVal RelativePath As String) As String
        Return HttpContext.Current.Server.MapPath(WebPath & RelativePath.TrimStart("/"c))
    End Function

    ''' <summary>Writes a UTF-8 text file at a path relative to the site root.</summary>
    Public Sub WriteFile(ByVal RelativePath As String, ByVal Content As String)
        Dim FullPath As String = MapSitePath(RelativePath)
        Directory.CreateDirectory(Path.GetDirectoryName(FullPath))
        File.WriteAllText(FullPath, Content, New UTF8Encoding(False))
    End Sub

    ''' <summary>Reads a text file at a path relative to the site root; "" when it is missing.</summary>
    Public Function ReadFile(ByVal RelativePath As String) As String
        Dim FullPath As String = MapSitePath(RelativePath)
        If Not File.Exists(FullPath) Then Return ""
        Return File.ReadAllText(FullPath, Encoding.UTF8)
    End Function

    Public Function GetSession(ByVal Name As String) As Object
        Return HttpContext.Current.Session(Name)
    End Function

    Public Sub SetSession(ByVal Name As String, ByVal Value As Object)
        HttpContext.Current.Session(Name) = Value
    End Sub

    Public Function GetCookies(ByVal Name As String) As String
        Dim Cookie As HttpCookie = HttpContext.Current.Request.Cookies(Name)
        If Cookie Is Nothing Then Return Nothing
        Return HttpUtility.UrlDecode(Cookie.Value)
    End Function

    ''' <summary>Sets a cookie for the whole site; an empty value removes it.</summary>
    Public Sub SetCookies(ByVal Name As String, ByVal Value As String)
        Dim Cookie As New HttpCookie(Name, HttpUtility.UrlEncode(Value))
        Cookie.Path = WebPath
        If String.IsNullOrEmpty(Value) Then Cookie.Expires = Date.Now.AddDays(-1)
        HttpContext.Current.Response.Cookies.Set(Cookie)
        HttpContext.Current.Request.Cookies.Set(Cookie)
    End Sub

    ''' <summary>Session key of the code that the captcha image shows.</summary>
    Public Const CheckCodeKey As String = "CheckCode"

    ''' <summary>Compares the code typed with the captcha shown, once: the code is spent.</summary>
    Public Function CheckCode(ByVal Code As String) As Boolean
        Dim Shown As String = CStr(GetSession(CheckCodeKey))
        SetSession(CheckCodeKey, Nothing)
        Return Not String.IsNullOrEmpty(Shown) AndAlso String.Equals(Shown, Code, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Ends the request with the closing notice (WebSet(10)) when the site switch (WebSet(9)) is
    ''' off, "0", as the registration switch is.
    ''' </summary>
    Public Sub CloseWeb()
        Dim WebSet() As String = Split(Convert.ToString(DbHelper.ExecuteScalar(CommandType.Text, "Select [S_WebSet] From [" & TablePrefix & "Sysset]")), "§")
        If WebSet.Length > 10 AndAlso WebSet(9) = "0" Then
            HttpContext.Current.Response.Write(WebSet(10))
            HttpContext.Current.Response.End()
        End If
    End Sub
End Module
