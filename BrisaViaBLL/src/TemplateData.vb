Imports BrisaVia.DbHelpers
Imports System.IO
Imports System.Web

Public Class TemplateData
    ''' <summary>
    ''' 添加模板
    ''' </summary>
    ''' <param name="Name">模板名称</param>
    ''' <param name="Folder">目录名</param>
    ''' <returns>返回错误信息</returns>
    Public Shared Function Add(ByVal Name As String, ByVal Folder As String) As String
        Dim Msg As String = ""
        If Folder = "" OrElse Name = "" Then Return "模板名或目录为空"
        Dim ThisTable As DataTable = WebCache.Category.Read("Template")
        Dim ThisId As Integer
        ' Rejects the new template if its name or its folder already appears in the cached table;
        ' quotes are doubled for the DataTable filter expression.
        If ThisTable.Select("t_name='" & Name.Replace("'", "''") & "' or t_folder='" & Folder.Replace("'", "''") & "'").Length > 0 Then
            ThisTable = Nothing
            Return "模板名或目录重复"
        End If
        ' Creates the template's folder under Sys/Resource/Template before the row is inserted;
        ' CreateDirectory does nothing if the folder already exists.
        Directory.CreateDirectory(Web.HttpContext.Current.Server.MapPath(WebPath() & "Sys/Resource/Template/" & Folder))
        DbHelper.ExecuteNonQuery(ThisId, "Insert Into [" & TablePrefix & "Template] (T_Name,T_Folder) values ('" & Name.Replace("'", "''") & "','" & Folder.Replace("'", "''") & "')")
        ' The new row is appended to the table Read returned instead of reloading it, with
        ' T_default 0; ThisId is 0 if the insert gave back no identity.
        Dim ThisRow As DataRow = ThisTable.NewRow()
        ThisRow.Item("T_ID") = ThisId
        ThisRow.Item("T_Name") = Name
        ThisRow.Item("T_Folder") = Folder
        ThisRow.Item("T_default") = 0
        ThisTable.Rows.Add(ThisRow)
        ThisRow = Nothing
        ThisTable = Nothing
        Return Msg
    End Function


    ''' <summary>
    ''' 删除模板
    ''' </summary>
    ''' <param name="ThisID">模板ID</param>
    ''' <returns>返回错误信息</returns>
    Public Shared Function Del(ByVal ThisID As Integer) As String
        Dim Msg As String = ""
        ' The filter only matches templates that are not the default, so the current template,
        ' like an unknown ID, yields the error message.
        Dim DTr() As DataRow = WebCache.Category.Read("Template").Select("t_id=" & ThisID & " and t_default=0")
        If DTr.Length = 0 Then
            DTr = Nothing
            Return "参数错误"
        End If
        DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "Template] Where T_ID=" & ThisID)
        ' The folder name is taken from the cached row, which is still readable in memory after
        ' the database row is gone; the folder goes with all its contents.
        Dim ThisFoler As String = HttpContext.Current.Server.MapPath(WebPath() & "Sys/Resource/Template/" & DTr(0).Item("t_folder"))
        If Directory.Exists(ThisFoler) Then Directory.Delete(ThisFoler, True)
        DTr = Nothing
        WebCache.Category.Update("Template")
        Return Msg
    End Function

    ''' <summary>
    ''' 编辑模板
    ''' </summary>
    ''' <param name="ThisID">模板ID</param>
    ''' <param name="Name">模板名称</param>
    ''' <returns>返回错误信息</returns>
    Public Shared Function Edit(ByVal ThisID As Integer, ByVal Name As String) As String
        Dim Msg As String = ""
        If Name = "" Then Return ("模板名不能为空")
        Dim ThisTable As DataTable = WebCache.Category.Read("Template")
        If ThisTable.Select("t_id=" & ThisID).Length = 0 Then
            ThisTable = Nothing
            Return "参数错误"
        End If
        ' The name is checked against every row, including the one being renamed, so setting a
        ' template's name to its current name returns the duplicate message.
        If ThisTable.Select("t_name='" & Name.Replace("'", "''") & "'").Length = 0 Then
            DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "Template] Set T_Name='" & Name.Replace("'", "''") & "' Where T_ID=" & ThisID)
            ThisTable.Select("t_id=" & ThisID)(0).Item("T_Name") = Name
            ThisTable = Nothing
        Else
            ThisTable = Nothing
            Return "模板名重复"
        End If
        Return Msg
    End Function

    ''' <summary>
    ''' 设置当前模板
    ''' </summary>
    ''' <param name="ThisID">模板ID</param>
    ''' <returns>返回错误信息</returns>
    Public Shared Function SetDefault(ByVal ThisID As Integer) As String
        Dim Msg As String = ""
        Dim ThisTable As DataTable = WebCache.Category.Read("Template")
        Dim DTr() As DataRow = ThisTable.Select("t_id=" & ThisID)
        If DTr.Length = 0 OrElse DTr(0).Item("t_default") > 0 Then
            DTr = Nothing
            ThisTable = Nothing
            Return "参数错误"
        End If


        ' Built from WebCache.Template.Folder before the database and cache change; the top-level
        ' entries of this folder decide what is removed from the site root.
        Dim OldFolder As String = HttpContext.Current.Server.MapPath(WebPath() & "Sys/Resource/Template/" & WebCache.Template.Folder & "/")
        Dim WebRoot As String = HttpContext.Current.Server.MapPath(WebPath)
        Dim ThisDir As New DirectoryInfo(OldFolder)


        '删除模板目录
        For Each Dir As DirectoryInfo In ThisDir.GetDirectories
            If Directory.Exists(WebRoot & Dir.Name) Then Directory.Delete(WebRoot & Dir.Name, True)
        Next

        For Each FileItem As FileInfo In ThisDir.GetFiles("*.*", SearchOption.TopDirectoryOnly)
            ' An .html template file maps to the .aspx page of the same stem: index.html (10
            ' characters) keeps its first 6, index., plus aspx to give index.aspx; other files are
            ' removed under their own name.
            If FileItem.Name.ToLower.EndsWith(".html") Then
                If File.Exists(WebRoot & Left(FileItem.Name, Len(FileItem.Name) - 4) & "aspx") Then File.Delete(WebRoot & Left(FileItem.Name, Len(FileItem.Name) - 4) & "aspx")
            Else
                If File.Exists(WebRoot & FileItem.Name) Then File.Delete(WebRoot & FileItem.Name)
            End If
        Next

        ' Clears every old default before setting the new one, so the database ends with a single
        ' default row.
        DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "Template] Set T_Default=0 Where T_Default=1")
        DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "Template] Set T_Default=1 Where T_ID=" & ThisID)

        ' Must run before DTr(0) is set, else the filter could find the new row; it expects a
        ' cached row with T_Default=1, and with none the (0) index throws.
        ThisTable.Select("T_Default=1")(0).Item("t_default") = 0
        DTr(0).Item("t_default") = 1

        DTr = Nothing
        ThisTable = Nothing

        ' Removes the cache entry named by the TECacheName setting plus _template_folder before
        ' WebCache.Template.Folder is read again for the copy and generation steps.
        System.Web.HttpContext.Current.Cache.Remove(System.Configuration.ConfigurationManager.AppSettings("TECacheName") & "_template_folder")
        ' Non-html files of the new template are copied over the site root, then its html files
        ' are turned into pages by GenerateAll.
        CopyFolder(WebPath() & "Sys/Resource/Template/" & WebCache.Template.Folder & "/", WebPath)
        GenerateAll(HttpContext.Current.Server.MapPath(WebPath() & "Sys/Resource/Template/" & WebCache.Template.Folder & "/"))
        Return Msg
    End Function

    ''' <summary>
    ''' 拷贝目录
    ''' </summary>
    ''' <param name="OPath">原目录路径</param>
    ''' <param name="NPath">目标目录路径</param>
    Public Shared Sub CopyFolder(ByVal OPath As String, ByVal NPath As String)
        ' OPath and NPath are virtual paths; file targets are TargetPath joined directly with the
        ' file name, and each recursive call passes paths ending in /.
        Dim TargetPath As String = Web.HttpContext.Current.Server.MapPath(NPath)
        Dim Dir As New DirectoryInfo(Web.HttpContext.Current.Server.MapPath(OPath))
        If Not Directory.Exists(TargetPath) Then Directory.CreateDirectory(TargetPath)
        For Each FileItem As FileInfo In Dir.GetFiles("*.*", SearchOption.TopDirectoryOnly)
            ' Html files are skipped because their pages come from GenerateAll; existing files are
            ' overwritten.
            If Not FileItem.Name.ToLower.EndsWith(".html") Then
                IO.File.Copy(FileItem.FullName, TargetPath & FileItem.Name, True)
            End If
        Next
        For Each Dir2 As DirectoryInfo In Dir.GetDirectories
            CopyFolder(OPath & Dir2.Name & "/", NPath & Dir2.Name & "/")
        Next
    End Sub

    ''' <summary>
    ''' 添加文件或目录
    ''' </summary>
    ''' <param name="Name">名称</param>
    ''' <param name="Path">路径</param>
    ''' <returns>返回错误信息</returns>
    Public Shared Function AddFile(ByRef Name As String, ByRef Path As String) As String
        If Name = "" Then Return "名称不能为空"
        ' Path has the form template-folder/subfolder; the part after the first / plus Name is
        ' checked against the system folders as a site-root path.
        If IsSysPath(WebPath() & Mid(Path, InStr(Path, "/") + 1) & "/" & Name) Then Return "不能添加系统目录"
        ' Any dot in Name marks a file, which must end in .html, .css or .js; a name without a dot
        ' is a folder.
        Dim IsFile As Boolean = InStr(Name, ".") > 0
        If IsFile AndAlso Not ReTest(Name, "\.(html|css|js)$") Then Return "只能添加html,css,js文件"

        ' Path must contain a /; with none InStr gives 0 and Left(Path, -1) throws. For blue/css,
        ' TemplateFolder is blue and HtmlFolder is css.
        Dim InStrpos As String = InStr(Path, "/")
        Dim HtmlFolder As String = Mid(Path, InStrpos + 1).ToLower
        Dim TemplateFolder As String = Left(Path, InStrpos - 1).ToLower
        Dim TemlateDTrow() As DataRow = WebCache.Category.Read("Template").Select("t_folder='" & TemplateFolder & "'")
        If TemlateDTrow.Length = 0 Then
            TemlateDTrow = Nothing
            Return "非法路径"
        End If
        Dim IsDefault As Boolean = TemlateDTrow(0).Item("t_default") = 1
        TemlateDTrow = Nothing

        Dim ThisPath As String = HttpContext.Current.Server.MapPath(WebPath() & "Sys/Resource/Template/" & Path & "/" & Name)
        ' Refuses a Name that resolves outside the target folder.
        If Not IsInFolder(ThisPath, HttpContext.Current.Server.MapPath(WebPath() & "Sys/Resource/Template/" & Path)) Then Return "非法路径"
        If IsFile Then
            If File.Exists(ThisPath) Then Return "文件已存在"
            WriteFile("Sys/Resource/Template/" & Path & "/" & Name, "")
            ' Only for the default template is the entry mirrored into the site root; an .html
            ' file gets an empty .aspx counterpart, a.html losing its last four characters and
            ' gaining aspx.
            If IsDefault Then
                If Name.ToLower.EndsWith(".html") Then
                    WriteFile(HtmlFolder & "/" & Left(Name, Len(Name) - 4) & "aspx", "")
                Else
                    WriteFile(HtmlFolder & "/" & Name, "")
                End If
            End If
        Else
            If Directory.Exists(ThisPath) Then Return Name & "文件夹已存在"
            Directory.CreateDirectory(ThisPath)
            If IsDefault Then
                Directory.CreateDirectory(HttpContext.Current.Server.MapPath(WebPath() & HtmlFolder & "/" & Name))
            End If
        End If
        Return ""
    End Function

    Public Shared Function DelFile(ByRef Name As String, ByRef Folder As String) As String
        If Name = "" Then Return "非法操作"
        Dim [Type] As String = ""
        ' Splits at the first dot; Name is ByRef, so the caller's variable is left holding only
        ' the stem. For a.b.html, Type is .b.html, which is not .html, so the site-root target
        ' stays a.b.html.
        Dim InPos As Integer = InStr(Name, ".")
        If InPos > 0 Then
            [Type] = Mid(Name, InPos)
            Name = Left(Name, InPos - 1)
        End If
        Dim ThisPath As String = HttpContext.Current.Server.MapPath(WebPath() & "Sys/Resource/Template/" & Folder & "/" & Name & [Type])
        Dim RootPath As String
        If [Type] <> "" Then
            If [Type].ToLower = ".html" Then
                RootPath = HttpContext.Current.Server.MapPath(WebPath() & Name & ".aspx")
            Else
                RootPath = HttpContext.Current.Server.MapPath(WebPath() & Name & [Type])
            End If
        Else
            RootPath = HttpContext.Current.Server.MapPath(WebPath() & Name)
        End If
        ' Both paths must stay inside their base folders, and the site-root one must not be a
        ' system path, before anything is deleted.
        If Not IsInFolder(ThisPath, HttpContext.Current.Server.MapPath(WebPath() & "Sys/Resource/Template/")) Then Return "非法操作"
        If Not IsInFolder(RootPath, HttpContext.Current.Server.MapPath(WebPath())) OrElse IsSysPath(WebPath() & Name & [Type]) Then Return "非法操作"
        If [Type] <> "" Then
            If File.Exists(ThisPath) Then File.Delete(ThisPath)
            ThisPath = RootPath
            If File.Exists(ThisPath) Then File.Delete(ThisPath)
        Else
            If Directory.Exists(ThisPath) Then Directory.Delete(ThisPath, True)
            ThisPath = RootPath
            If Directory.Exists(ThisPath) Then Directory.Delete(ThisPath, True)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' GetFullPath resolves .. segments; the base gets exactly one trailing separator, so a base
    ''' ending in tpl does not accept a path under tpl2. Comparison ignores case, and the base
    ''' folder itself, written without a trailing separator, does not count as inside.
    ''' </summary>
    Private Shared Function IsInFolder(ByVal FullPath As String, ByVal BaseFolder As String) As Boolean
        Dim Base As String = IO.Path.GetFullPath(BaseFolder).TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        Return IO.Path.GetFullPath(FullPath).StartsWith(Base, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Shared Sub UpFile(ByRef Path As String, ByRef Folder As String)
        ' The upload folder must already exist and lie inside the template root; otherwise the
        ' request's files are ignored.
        Dim ThisPath As String = HttpContext.Current.Server.MapPath(WebPath() & "Sys/Resource/Template/" & Folder & "/" & Path & "/")
        If Not IO.Directory.Exists(ThisPath) OrElse Not IsInFolder(ThisPath, HttpContext.Current.Server.MapPath(WebPath() & "Sys/Resource/Template/")) Then Exit Sub
        Dim HaveGenerate As Boolean
        HaveGenerate = (WebCache.Template.Folder = Folder.ToLower)
        ' Each type is wrapped in pipes so the lookup of |type| matches only a whole entry.
        Dim SafeMime As String = "|image/x-icon|image/jpeg|image/gif|image/bmp|image/png|image/pjpeg|image/swf|video/avi|application/x-javascript|text/javascript|text/css|text/html|"
        Dim Html As New Generate
        Dim ThisFile As HttpPostedFile
        Dim FileName As String
        For I As Integer = 0 To Web.HttpContext.Current.Request.Files.Count - 1
            ThisFile = HttpContext.Current.Request.Files(I)
            ' Keeps only the part after the last slash or backslash, for clients that send a full
            ' path.
            FileName = Mid(ThisFile.FileName, InStrRev(ThisFile.FileName.Replace("/", "\"), "\") + 1)
            ' A file is kept only if its name ends in an allowed extension and its reported
            ' content type is in SafeMime; files already present are skipped, never overwritten.
            If ThisFile.FileName <> "" AndAlso ReTest(FileName, "\.(ico|jpg|jpeg|bmp|gif|png|swf|avi|js|css|html)$") AndAlso InStr(SafeMime, "|" & ThisFile.ContentType.ToLower & "|") > 0 Then
                If IO.File.Exists(ThisPath & FileName) Then Continue For
                ThisFile.SaveAs(ThisPath & FileName)
                ' Only for the current template: page.html loses its last five characters and
                ' Folder/Path/page goes to HtmlToAspx; any other file is saved a second time into
                ' the same relative folder under the site root.
                If HaveGenerate Then
                    If FileName.ToLower().EndsWith(".html") Then
                        Html.HtmlToAspx(Folder & "/" & Path & "/" & Left(FileName, Len(FileName) - 5))
                        Html.Dispose()
                    Else
                        ThisFile.SaveAs(Web.HttpContext.Current.Server.MapPath(WebPath & "/" & Path & "/" & FileName))
                    End If
                End If
            End If
        Next
        Html = Nothing
    End Sub

    Public Shared Function MoveFile(ByRef Path As String, ByRef Folder As String, ByRef Name As String) As String
        ' Name must be word characters only; a non-empty Path must be word-character segments,
        ' optionally ending in one extension. An empty Path passes this check but matches neither
        ' branch below, so nothing is moved.
        If Not ReTest(Name, "^\w+$") OrElse (Path <> "" AndAlso Not ReTest(Path, "^(\/?[\w]+)+\.([a-zA-Z]+)$") AndAlso Not ReTest(Path, "^(\/?[\w]+)+$")) Then Return "非法操作"
        Dim PathSaveString As String
        Dim TypeString As String
        Dim ThisFullPath As String
        If Path = "" Then
            ThisFullPath = WebPath() & Name
        Else
            ThisFullPath = WebPath() & Path & "/" & Name
        End If
        If IsSysPath(ThisFullPath) Then Return "不能修改为系统目录"
        ' The directory part of Path including its last /, e.g. css/ for css/site.css, or empty
        ' when Path has no /.
        PathSaveString = Left(Path, InStrRev(Path, "/"))

        Dim OriginalPath As String = HttpContext.Current.Server.MapPath(WebPath() & "Sys/Resource/Template/" & Folder & "/" & Path)
        If Not IsInFolder(OriginalPath, HttpContext.Current.Server.MapPath(WebPath() & "Sys/Resource/Template/")) Then Return "非法操作"
        ' File branch: for Path css/site.css and Name main, the template file becomes
        ' css/main.css; an existing target returns a message instead of overwriting.
        If ReTest(Path, "^(\/?[\w]+)+\.([a-zA-Z]+)$") Then
            TypeString = Mid(Path, InStrRev(Path, ".")).ToLower
            Dim NewPath As String = HttpContext.Current.Server.MapPath(WebPath() & "Sys/Resource/Template/" & Folder & "/" & PathSaveString & Name & TypeString)
            If File.Exists(OriginalPath) Then
                If File.Exists(NewPath) Then Return "文件名已存在"
                File.Move(OriginalPath, NewPath)
                ' For the current template the site-root copy is renamed too, with .html sources
                ' tracked through their .aspx pages.
                If WebCache.Template.Folder = Folder.ToLower Then
                    If TypeString = ".html" Then
                        OriginalPath = HttpContext.Current.Server.MapPath(WebPath() & Left(Path, Len(Path) - 4) & "aspx")
                        NewPath = HttpContext.Current.Server.MapPath(WebPath() & PathSaveString & "/" & Name & ".aspx")
                    Else
                        OriginalPath = HttpContext.Current.Server.MapPath(WebPath() & Path)
                        NewPath = HttpContext.Current.Server.MapPath(WebPath() & PathSaveString & "/" & Name & TypeString)
                    End If
                    If File.Exists(OriginalPath) Then File.Move(OriginalPath, NewPath)
                End If
            End If
        ElseIf ReTest(Path, "^(\/?[\w]+)+$") Then
            ' Folder branch: renames the directory to Name in the same parent; Directory.Move
            ' throws if the target already exists.
            Dim NewPath As String = HttpContext.Current.Server.MapPath(WebPath() & "Sys/Resource/Template/" & Folder & "/" & PathSaveString & Name)
            If Directory.Exists(OriginalPath) Then
                Directory.Move(OriginalPath, NewPath)
                If WebCache.Template.Folder = Folder.ToLower Then
                    OriginalPath = HttpContext.Current.Server.MapPath(WebPath() & Path)
                    NewPath = HttpContext.Current.Server.MapPath(WebPath() & PathSaveString & "/" & Name)
                    If Directory.Exists(OriginalPath) Then Directory.Move(OriginalPath, NewPath)
                End If
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' 静态化所有
    ''' </summary>
    ''' <param name="Folder">目录</param>
    Public Shared Sub GenerateAll(ByVal Folder As String)
        Dim FolderInfo As New DirectoryInfo(Folder)
        ' One-based start, for Mid, of the part of a full path that follows the template root.
        Dim LenWebPath As Integer = Len(HttpContext.Current.Server.MapPath(WebPath() & "Sys/Resource/Template/")) + 1
        Dim FilesInfo() As FileSystemInfo
        Dim Html As Generate

        ' The part of Folder after the current template's folder; for a subfolder such as news\
        ' the matching folder is created at the site root, while the template folder itself gives
        ' an empty string.
        Dim GenerateFolder As String = Mid(Folder, HttpContext.Current.Server.MapPath(WebPath & "Sys/Resource/Template/" & WebCache.Template.Folder & "/").Length + 1)
        If GenerateFolder <> "" Then
            GenerateFolder = HttpContext.Current.Server.MapPath(WebPath()) & GenerateFolder
            If Not IO.Directory.Exists(GenerateFolder) Then IO.Directory.CreateDirectory(GenerateFolder)
        End If

        FilesInfo = FolderInfo.GetFileSystemInfos()
        Html = New Generate
        For I As Integer = 0 To FilesInfo.Length - 1
            If FilesInfo(I).FullName.ToLower().EndsWith(".html") Then
                ' With the mapped template root of length r, LenWebPath is r+1 and the length
                ' passed is the remainder minus five, so blue\index.html (15 characters after the
                ' root) becomes blue\index and then blue/index.
                Html.HtmlToAspx(Mid(FilesInfo(I).FullName, LenWebPath, Len(FilesInfo(I).FullName) - 4 - LenWebPath).Replace("\", "/"))
                Html.Dispose()
            ElseIf Directory.Exists(FilesInfo(I).FullName) Then
                GenerateAll(FilesInfo(I).FullName & "\")
            End If
        Next
        Html = Nothing
    End Sub
    Public Shared Function IsSysPath(ByVal Path As String) As Boolean
        ' The admin and upload folders come from appSettings and must be set, since ToLower on a
        ' missing key throws; sys and bin are fixed.
        Dim SysPath() As String = {System.Configuration.ConfigurationManager.AppSettings("TEAdminFolder").ToLower(), System.Configuration.ConfigurationManager.AppSettings("TEUpFolder").ToLower(), "sys", "bin"}
        ' Both sides end in a separator after mapping, so sysinfo is not taken for sys while
        ' anything under sys is; comparison is on lowercased physical paths.
        If Not Path.EndsWith("/") Then Path = Path & "/"
        Path = HttpContext.Current.Server.MapPath(Path).ToLower
        For Each ThisPath As String In SysPath
            ThisPath = Web.HttpContext.Current.Server.MapPath(WebPath() & ThisPath & "/").ToLower
            If Path.StartsWith(ThisPath) Then Return True
        Next
        Return False
    End Function
End Class
