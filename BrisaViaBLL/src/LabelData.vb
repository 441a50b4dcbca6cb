' Manages labels, each a row in the Label table with a name and a title, with its text kept in the
' file Sys/Resource/Label/<name>.html. The name links each row to its file, so Add, both Edit
' overloads and Del change the row and then create, rename, rewrite or delete the matching file.
' Names are lowercased and must match ^(\w+)$ before they are stored, and a name that another
' label already holds is refused. GetData loads a row and reads its file. Del and the form-based
' Edit take their ids from the current request.
Imports System.Data.SqlClient
Imports System.Data.OleDb
''' <summary>
''' 标签管理类
''' </summary>
Public Class LabelData
    ''' <summary>
    ''' 获取数据
    ''' </summary>
    Public Shared Sub GetData(ByRef ThisID As Integer, ByRef L_Name As String, ByRef L_Title As String, ByRef L_Text As String)
        ' Only the name and title come from the table; the text is read from the file named after
        ' the label.
        Dim tb As DataTable = DbHelpers.DbHelper.ExecuteDataset("Select L_Name,L_Title From [" & StringExt.TablePrefix & "Label] Where L_ID=" & ThisID).Tables(0)
        ' ThisID is ByRef, so for an unknown id it is reset to 0 and every output is emptied,
        ' which the caller can test.
        If tb.Rows.Count = 0 Then
            ThisID = 0
            L_Name = ""
            L_Title = ""
            L_Text = ""
        Else
            L_Name = tb.Rows(0).Item("L_Name").ToString
            L_Title = tb.Rows(0).Item("L_Title").ToString
            L_Text = StringExt.ReadFile("Sys/Resource/Label/" & L_Name & ".html")
        End If
        tb.Clear()
    End Sub
    ''' <summary>
    ''' 添加记录
    ''' </summary>
    Public Shared Function Add(ByVal L_Name As String, ByVal L_Title As String, ByVal L_Text As String) As String
        If L_Name.Trim() = "" Then
            Return "文件名不能为空"
        End If
        ' Names are stored in lowercase, so "Top" and "top" refer to the same row and file.
        L_Name = L_Name.ToLower()
        ' \w matches no quote, dot or path separator, so the name is put into SQL and file paths
        ' as it stands.
        If StringExt.ReTest(L_Name, "^(\w+)$") = False Then
            Return "非法文件名"
        End If
        ' Convert.ToInt32 turns a missing row into 0, so zero means no label has this name yet.
        If Convert.ToInt32(DbHelpers.DbHelper.ExecuteScalar(CommandType.Text, "Select L_ID From [" & StringExt.TablePrefix & "Label] Where L_Name='" & L_Name & "'")) = 0 Then
            ' The row is inserted before the file is written. An empty return string means
            ' success; any other string is the message to show the user.
            Dim sql As String = "Insert Into [" & StringExt.TablePrefix & "Label] (L_Name,L_Title) values ('" & L_Name & "','" & If(L_Title, "").Replace("'", "''") & "')"
            DbHelpers.DbHelper.ExecuteNonQuery(sql)
            StringExt.WriteFile("Sys/Resource/Label/" + L_Name + ".html", L_Text)
        Else
            Return "文件已存在"
        End If
        Return ""
    End Function
    ''' <summary>
    ''' 删除记录
    ''' </summary>
    Public Shared Sub Del()
        ' L_ID comes from the query string as a comma-separated list; entries that are not numbers
        ' become 0 and find no row.
        Dim strarr() As String = Split(StringExt.FilterStr(System.Web.HttpContext.Current.Request.QueryString("L_ID"), False).Replace(" ", ""), ",")
        Dim L_ID, i As Integer
        Dim L_Name, FilePath As String
        For i = 0 To UBound(strarr)
            L_ID = Val(strarr(i))
            L_Name = Convert.ToString(DbHelpers.DbHelper.ExecuteScalar(CommandType.Text, "Select L_Name From [" & StringExt.TablePrefix & "Label] Where L_ID=" & L_ID))
            If L_Name <> "" Then
                ' The row is deleted by name rather than by id, and its file is removed
                ' afterwards.
                DbHelpers.DbHelper.ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "Label] Where L_Name='" & L_Name & "'")
                FilePath = System.Web.HttpContext.Current.Server.MapPath(StringExt.WebPath + "Sys/Resource/Label/" & L_Name & ".html")
                ' A missing file is not treated as an error; the row is already gone.
                If IO.File.Exists(FilePath) Then System.IO.File.Delete(FilePath)
            End If
        Next
        strarr = Nothing
    End Sub
    ''' <summary>
    ''' 修改记录
    ''' </summary>
    Public Shared Sub Edit()
        ' The form lists the edited ids, and each id's new values come from the fields L_Name_<id>
        ' and L_Title_<id>.
        Dim strarr() As String = Split(StringExt.FilterStr(System.Web.HttpContext.Current.Request.Form("L_ID"), False).Replace(" ", ""), ",")
        Dim L_ID As Integer
        Dim L_Name, L_Title As String
        Dim OldName, OldFile, NewFile As String
        For i As Integer = 0 To UBound(strarr)
            L_ID = Val(strarr(i))
            L_Name = StringExt.FilterStr(System.Web.HttpContext.Current.Request.Form("L_Name_" & L_ID), False).Replace("&nbsp;", "").ToLower()
            L_Title = StringExt.FilterStr(System.Web.HttpContext.Current.Request.Form("L_Title_" & L_ID), False).Replace("&nbsp;", "")
            ' An id of 0, or a name that fails the pattern (an empty name included), is skipped
            ' without any message.
            If L_ID > 0 AndAlso StringExt.ReTest(L_Name, "^(\w+)$") = True Then
                OldName = Convert.ToString(DbHelpers.DbHelper.ExecuteScalar(CommandType.Text, "Select L_Name From [" & StringExt.TablePrefix & "Label] Where L_ID=" & L_ID))
                ' A name that another label already holds is refused, as Add refuses it.
                If OldName <> "" AndAlso (OldName = L_Name OrElse Convert.ToInt32(DbHelpers.DbHelper.ExecuteScalar(CommandType.Text, "Select L_ID From [" & StringExt.TablePrefix & "Label] Where L_Name=@Name", New SqlParameter("@Name", L_Name))) = 0) Then
                    DbHelpers.DbHelper.ExecuteNonQuery("UpDate [" + StringExt.TablePrefix + "Label] Set L_Name='" & L_Name & "',L_Title='" & If(L_Title, "").Replace("'", "''") & "' Where L_ID=" & L_ID)
                    ' The file is renamed only when the name changed, and only if no file has the
                    ' new name yet and the old file exists; otherwise the files stay as they are,
                    ' although the row already has the new name.
                    If OldName <> L_Name Then
                        NewFile = System.Web.HttpContext.Current.Server.MapPath(StringExt.WebPath + "Sys/Resource/Label/" & L_Name & ".html")
                        OldFile = System.Web.HttpContext.Current.Server.MapPath(StringExt.WebPath + "Sys/Resource/Label/" & OldName & ".html")
                        If IO.File.Exists(NewFile) = False AndAlso IO.File.Exists(OldFile) = True Then System.IO.File.Move(OldFile, NewFile)
                    End If
                End If
            End If
        Next
        strarr = Nothing
    End Sub
    ''' <summary>
    ''' 修改记录
    ''' </summary>
    Public Shared Sub Edit(ByVal ThisID As Integer, ByVal L_Name As String, ByVal L_Title As String, ByVal L_Text As String)
        ' An empty name, one that is not made of word characters, or one that another label
        ' holds makes this call do nothing.
        If L_Name.Trim() = "" Then Exit Sub
        L_Name = L_Name.ToLower()
        If StringExt.ReTest(L_Name, "^(\w+)$") = False Then Exit Sub
        ' An unknown ThisID gives an empty OldName, so nothing is written.
        Dim OldName As String = Convert.ToString(DbHelpers.DbHelper.ExecuteScalar(CommandType.Text, "Select L_Name From [" & StringExt.TablePrefix & "Label] Where L_ID=" & ThisID))
        If OldName <> "" AndAlso (OldName = L_Name OrElse Convert.ToInt32(DbHelpers.DbHelper.ExecuteScalar(CommandType.Text, "Select L_ID From [" & StringExt.TablePrefix & "Label] Where L_Name=@Name", New SqlParameter("@Name", L_Name))) = 0) Then
            DbHelpers.DbHelper.ExecuteNonQuery("UpDate [" + StringExt.TablePrefix + "Label] Set L_Name='" & L_Name.Replace("'", "''") & "',L_Title='" & If(L_Title, "").Replace("'", "''") & "' Where L_ID=" & ThisID)
            If OldName <> L_Name Then
                Dim NewFile As String = System.Web.HttpContext.Current.Server.MapPath(StringExt.WebPath + "Sys/Resource/Label/" & L_Name & ".html")
                Dim OldFile As String = System.Web.HttpContext.Current.Server.MapPath(StringExt.WebPath + "Sys/Resource/Label/" & OldName & ".html")
                If IO.File.Exists(NewFile) = False AndAlso IO.File.Exists(OldFile) = True Then System.IO.File.Move(OldFile, NewFile)
            End If
            ' Unlike the form-based Edit, this overload also rewrites the file with L_Text, after
            ' any rename.
            StringExt.WriteFile("Sys/Resource/Label/" & L_Name & ".html", L_Text)
        End If
    End Sub
    ''' <summary>
    ''' 获取记录总数
    ''' </summary>
    Public Shared Function Count(Optional ByVal WhereStr As String = "") As Integer
        ' WhereStr is a raw SQL condition without the keyword; an empty string counts all labels.
        If WhereStr <> "" Then
            WhereStr = " Where " & WhereStr
        End If
        Return Convert.ToInt32(DbHelpers.DbHelper.ExecuteScalar(CommandType.Text, "Select Count(L_ID) From [" & StringExt.TablePrefix & "Label]" & WhereStr))
    End Function
End Class
