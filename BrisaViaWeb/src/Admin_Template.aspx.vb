' Lets an administrator manage site templates and browse and edit the files inside one of them.
' Page_Load first applies a template-level action taken from the "act" query value, such as set
' default, add, delete, rename or regenerate. It then works out ThisID, then Folder, then Path,
' each from the one before, and applies any file action. Finally it lists the current directory's
' subfolders followed by its files in the repeater and builds a breadcrumb trail. After a file is
' deleted or moved, Path steps up to the parent folder so the listing shows the containing
' directory.
Imports BrisaVia.BLL
Imports System.IO
Imports System.Web.UI.WebControls
Partial Public Class Admin_Template
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds a message returned by a BLL call; when it is non-empty it is shown in a browser alert
    ''' through the js label.
    ''' </summary>
    Private ErrStr As String
    Public T_DefaultID, ThisID As Integer
    Public Path As String
    Public Folder As String
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions()

        ' Val yields 0 for a missing or non-numeric ID, and 0 later falls back to the default
        ' template.
        ThisID = Val(Request.QueryString("ID"))
        Dim act As String = LCase(Request.QueryString("act").FilterStr)
        Select Case act
            Case "default"
                ErrStr = TemplateData.SetDefault(ThisID)
            Case "add"
                ErrStr = TemplateData.Add(Request.Form("T_Name").FilterStr.Replace("&nbsp;", "").ToLower, Request.Form("T_Folder").FilterStr.Replace("&nbsp;", "").ToLower)
            Case "del"
                ErrStr = TemplateData.Del(ThisID)
                ' ThisID is reset so the lookup below falls back to the default template instead
                ' of the row just removed.
                ThisID = 0
            Case "edit"
                ErrStr = TemplateData.Edit(ThisID, Request.Form("Edit_T_Name").FilterStr.Replace("&nbsp;", "").ToLower)
            Case "generate"
                ' Regeneration uses the folder of the currently active template from WebCache, not
                ' the template selected by ThisID.
                TemplateData.GenerateAll(Server.MapPath(WebPath + "Sys/Resource/Template/" + WebCache.Template.Folder + "/"))
                ErrStr = "生成完成"
        End Select
        If ErrStr <> "" Then js.Text = "<script language=""javascript"">alert('" + ErrStr + "');</script>"

        Dim TempData As DataTable = WebCache.Category.Read("Template")
        ' Takes the first row flagged t_default=1, so the cached template table must contain such
        ' a row.
        T_DefaultID = TempData.Select("t_default=1")(0)("T_ID")
        If ThisID = 0 OrElse TempData.Select("t_id=" & ThisID).Length = 0 Then
            ThisID = T_DefaultID
        End If
        Folder = TempData.Select("t_id=" & ThisID)(0)("t_folder")
        TempData = Nothing

        Path = Request.QueryString("Path").FilterStr
        ' Path must be slash-separated word segments, optionally ending in a dot and a
        ' letters-only extension: "css/main.css" and "css/img" pass, "../x" is emptied.
        If Path <> "" AndAlso (Not Path.ReTest("^(\/?[\w]+)+\.([a-zA-Z]+)$")) AndAlso (Not Path.ReTest("^(\/?[\w]+)+$")) Then
            Path = ""
        End If
        ' The leading slash is dropped so Path joins after Folder + "/" without a double slash.
        If Path.StartsWith("/") Then Path = Mid(Path, 2)
        If Path.EndsWith("/") Then Path = Left(Path, Len(Path) - 1)
        If Path <> "" AndAlso TemplateData.IsSysPath(WebPath + Path) Then '禁止访问系统文件夹
            Response.Write("<script language=""javascript"">alert('非法路径！');</script>")
            Response.End()
        End If
        '操作
        Select Case act
            Case "upfile" '上传文件
                TemplateData.UpFile(Path, Folder)
            Case "delfile" '删除文件
                ErrStr = TemplateData.DelFile(Path, Folder)
                If ErrStr <> "" Then js.Text = "<script language=""javascript"">alert('" + ErrStr + "');</script>"
                ' Moves Path to the parent of the deleted item: "css/a.css" becomes "css", and a
                ' single segment becomes "".
                If InStr(Path, "/") > 0 Then
                    Path = Left(Path, InStrRev(Path, "/") - 1)
                Else
                    Path = ""
                End If
            Case "movefile" '移动文件
                ErrStr = TemplateData.MoveFile(Path, Folder, Request.QueryString("Name").FilterStr.Replace("&nbsp;", ""))
                If ErrStr <> "" Then js.Text = "<script language=""javascript"">alert('" + ErrStr + "');</script>"
                If InStr(Path, "/") > 0 Then
                    Path = Left(Path, InStrRev(Path, "/") - 1)
                Else
                    Path = ""
                End If
        End Select
        '绑定文件数据
        Dim CurPath As String = Server.MapPath(WebPath + "Sys/Resource/Template/" + Folder + "/" + Path)
        ' A missing directory falls back to the template root, and in that case addfile is not
        ' run.
        If Directory.Exists(CurPath) = False Then
            js.Text = "<script>alert('文件夹不存在！');</script>"
            CurPath = Server.MapPath(WebPath + "Sys/Resource/Template/" + Folder)
            Path = ""
        ElseIf act = "addfile" Then
            ErrStr = TemplateData.AddFile(Request.Form("T_Name").FilterStr.Replace("&nbsp;", ""), Folder + "/" + Path)
            If ErrStr <> "" Then js.Text = "<script language=""javascript"">alert('" + ErrStr + "');</script>"
        End If
        Dim RowNum As Integer
        Dim DT, DF As New DataTable, DS As New DataSet, DR As DataRow, DC As DataColumn
        ' DF collects folders and DT, which is a schema clone, collects files. Each is sorted by
        ' path and then merged, so folders are listed before files.
        DC = New DataColumn("t_id", System.Type.GetType("System.Int32"))
        DC.AutoIncrement = True
        DF.Columns.Add(DC)
        DF.Columns.Add(New DataColumn("T_FilePath", System.Type.GetType("System.String")))
        DF.Columns.Add(New DataColumn("T_Name", System.Type.GetType("System.String")))
        DF.Columns.Add(New DataColumn("T_Ext", System.Type.GetType("System.String")))
        DT = DF.Clone()
        Dim FolderData As New DirectoryInfo(CurPath)
        For Each d As DirectoryInfo In FolderData.GetDirectories
            ' RowNum keeps counting across both loops, so T_ID values stay unique in the merged
            ' table.
            RowNum += 1
            DR = DF.NewRow()
            DR("T_ID") = RowNum
            ' When Path is empty the stored path starts with a slash, for example "/css".
            DR("T_FilePath") = Path + "/" + d.Name
            DR("T_Name") = d.Name
            DR("T_Ext") = ""
            DF.Rows.Add(DR)
        Next
        DF.DefaultView.Sort = "T_FilePath asc"
        DF = DF.DefaultView.ToTable

        For Each f As FileInfo In FolderData.GetFiles("*.*", SearchOption.TopDirectoryOnly)
            RowNum += 1
            DR = DT.NewRow()
            DR("T_ID") = RowNum
            DR("T_FilePath") = Path + "/" + f.Name
            ' Splits the name from the extension: "Index.HTML" gives name "Index" and extension
            ' ".html".
            DR("T_Name") = Left(f.Name, Len(f.Name) - Len(f.Extension))
            DR("T_Ext") = f.Extension.ToLower
            DT.Rows.Add(DR)
        Next
        DT.DefaultView.Sort = "T_FilePath asc"
        DT = DT.DefaultView.ToTable
        ' Merge appends the sorted file rows after the sorted folder rows.
        DF.Merge(DT)
        DS.Tables.Add(DF)
        Repeater.DataSource = DS
        Repeater.DataBind()
        ' The tables are cleared only after DataBind has built the repeater items.
        DF.Clear()
        DT.Clear()
        DS.Clear()
        '导航
        navIgation.Text = "<a href=""Admin_Template.aspx?id=" & ThisID & """>根目录</a>"
        If Path <> "" Then
            Dim Path1 As String() = Path.Split("/")
            Dim TmpPath As String
            TmpPath = ""
            Dim i As Integer
            For i = 0 To UBound(Path1)
                TmpPath = TmpPath & "/" & Path1(i)
                navIgation.Text &= "/<a href=""?id=" & ThisID & "&Path=" & TmpPath & """>" & Path1(i) & "</a>"
            Next
            Path1 = Nothing
        End If
    End Sub
    Protected WithEvents navIgation As Label
    Protected WithEvents Repeater As Repeater
    Protected WithEvents js As Label
End Class
