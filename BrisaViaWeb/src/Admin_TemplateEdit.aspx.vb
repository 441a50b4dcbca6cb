' Edits the text of one html, css or js file inside a template. Page_Load validates ID and Path,
' resolves the template folder and, on first load only, builds the breadcrumb and loads the file
' text. Button1_Click relies on the Path and Folder set by that earlier Load. It writes the text
' back and, when this template is the active one, republishes the file: an .html file is converted
' through Generate.HtmlToAspx, and any other file is copied to the same relative path under the
' site root.
Imports BrisaVia.BLL
Partial Class Admin_TemplateEdit
    Inherits System.Web.UI.Page
    Private ThisID As Integer
    Private Path, Folder As String
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions()

        ThisID = Val(Request.QueryString("ID"))
        '检查path参数安全性
        Path = Request.QueryString("Path").FilterStr
        ' A leading slash is added so Path appends directly after Folder: "css/a.css" becomes
        ' "/css/a.css".
        If Not Path.StartsWith("/") Then Path = "/" + Path
        ' Accepts only word characters and slashes ending in .html, .css or .js.
        If Not Path.ReTest("^([\w\/])+\.(html|css|js)$") Then
            Response.Write("<script>alert('参数错误');history.go(-1);</script>")
            Response.End()
        End If
        Dim CurrentTemplateData() As DataRow = WebCache.Category.Read("Template").Select("t_id=" & ThisID)
        If CurrentTemplateData.Length = 0 Then
            CurrentTemplateData = Nothing
            Response.Write("<script>alert('参数错误');history.go(-1);</script>")
            Response.End()
        End If
        Folder = CurrentTemplateData(0)("t_folder")
        If Not IsPostBack Then
            '导航
            navIgation.Text = " &gt; <a href=""admin_Template.aspx?id=" & ThisID & """>" & CurrentTemplateData(0)("t_name") & "</a>"
            Dim Path1 As String() = Split(Path, "/")
            Dim TmpPath As String = ""
            ' Because of the leading slash, Path1(0) is empty. Entries 1 to i-1 are folders and
            ' entry i is the file. For "/css/img/a.css", i is 3, "css" and "img" become links, and
            ' "a.css" is plain text.
            Dim i As Int16 = UBound(Path1)
            If i > 1 Then
                navIgation.Text &= " &gt; "
                For j As Integer = 1 To i - 1
                    TmpPath &= "/" & Path1(j)
                    navIgation.Text &= "/<a href=""admin_Template.aspx?id=" & ThisID & "&Path=" & TmpPath & """>" & Path1(j) & "</a>"
                Next
            End If
            navIgation.Text &= "/" & Path1(i)
            Path1 = Nothing
            '显示文本
            T_Text.Text = ReadFile("Sys/Resource/Template/" & Folder & Path)
        End If
        CurrentTemplateData = Nothing
    End Sub

    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        WriteFile("Sys/Resource/Template/" & Folder & Path, T_Text.Text)
        ' Republishing happens only when the edited template's folder matches the active template
        ' folder.
        If WebCache.Template.Folder = Folder.ToLower Then
            If Path.EndsWith(".html", True, Nothing) Then
                With New Generate
                    ' Strips the five characters of ".html": Folder "blue" with Path "/index.html"
                    ' passes "blue/index".
                    .HtmlToAspx(Folder & Left(Path, Len(Path) - 5))
                    .Dispose()
                End With
            Else
                ' Any file that is not .html is copied out of the template folder to the matching
                ' path under the site root.
                FileCopy(Server.MapPath(WebPath + "Sys/Resource/Template/" + Folder + Path), Server.MapPath(WebPath + Path))
            End If
        End If

    End Sub
End Class
