Imports System.Web '//增加WebPage注册Http,用来指定HttpContext环境
Imports BrisaVia.DbHelpers
Imports BrisaVia.BLL.WebCache

Namespace Category


    ''' <summary>
    ''' 文章分类
    ''' </summary>
    Public Class NewsCategory
        ''' <summary>
        ''' 添加文章分类
        ''' </summary>
        ''' <param name="PID">属于根分类值</param>
        ''' <param name="Path">属于分类转换位置符串</param>
        Public Shared Sub Add(ByVal PID As Integer, ByVal Path As String)
            ' Count is the highest row index of the submitted form, and the loop runs 0 To Count
            ' inclusive. A Count of 2 reads Name_0, Name_1 and Name_2; a negative Count stops
            ' before anything is read.
            Dim Count As Integer = Val(System.Web.HttpContext.Current.Request.Form("CountRows"))
            '=====================
            Dim str As String
            Dim Order As Integer
            If Count < 0 Then Return
            ' A top-level category starts from the path ",", so with PID 0 a new category with ID
            ' 7 gets ",7,". For a child, Path is the parent's full path, so ",3," gives ",3,7,".
            If PID = 0 Then Path = ","
            Dim dt As DataTable = Read("NewsCategory")
            Dim dr As Data.DataRow
            '=====================
            Dim ID As Integer
            For i As Integer = 0 To Count
                str = StringExt.FilterStr(System.Web.HttpContext.Current.Request.Form("Name_" & i), False).Replace("&nbsp;", "")
                Order = Val(System.Web.HttpContext.Current.Request.Form("OrderID_" & i))
                If str = "" Then Continue For
                ' Names are unique only among children of the same parent. Each inserted row is
                ' also added to dt, so a name repeated in one submission is inserted only once.
                If dt.Select("T_Pid=" & PID & " And T_Name='" & str & "'").Length = 0 Then
                    ' ID is passed in so the insert can hand back the new key. The path cannot
                    ' hold that key yet, so it is first stored as the parent path and completed by
                    ' the update that follows.
                    DbHelper.ExecuteNonQuery(ID, "Insert Into [" & StringExt.TablePrefix & "NewsCategory] (T_Pid,T_Path,T_Name,T_OrderId) values (" & PID & ",'" & Path & "','" & str & "'," & Order & ")")
                    DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "NewsCategory] Set T_Path='" & Path & ID & ",' Where T_ID=" & ID)
                    '=================================================
                    dr = dt.NewRow
                    dr("T_ID") = ID
                    dr("T_Pid") = PID
                    dr("T_Path") = Path & ID & ","
                    dr("T_Name") = str
                    dr("T_OrderId") = Order
                    dt.Rows.Add(dr)
                End If
            Next
            dr = Nothing
            dt = Nothing
            '=================================================
            Update("NewsCategory")
        End Sub

        ''' <summary>
        ''' 删除文章分类
        ''' </summary>
        Public Shared Function Del() As Integer
            ' T_ID may hold several comma-separated IDs. Spaces are removed and each part goes
            ' through Val, so a non-numeric part becomes 0 and matches no category.
            Dim IDs() As String = Split(StringExt.FilterStr(HttpContext.Current.Request.QueryString("T_ID"), False).Replace(" ", ""), ",")
            Dim ID As Integer
            Dim PID As Integer
            Dim dt As DataTable = Read("NewsCategory")
            Dim rows() As DataRow
            Dim dr As SqlClient.SqlDataReader
            Dim Ids2 As String
            For i As Integer = 0 To UBound(IDs)
                ID = Val(IDs(i))
                rows = dt.Select("t_id=" & ID)
                If rows.Length > 0 Then
                    PID = rows(0).Item("t_pid")
                    ' Paths are comma-delimited prefixes, so this removes the category and every
                    ' descendant. Deleting ",3," also removes ",3,7," and ",3,7,12," but not
                    ' ",31,".
                    DbHelper.ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "NewsCategory] Where T_Path Like '" & rows(0).Item("t_path") & "%'")
                    ' News filed anywhere in the removed subtree is gathered here, and each row's
                    ' N_RanNum is passed to Upload.RanNumDel. The reader is closed before the
                    ' deletes below run.
                    dr = DbHelper.ExecuteReader(CommandType.Text, "Select N_ID,N_RanNum From [" & StringExt.TablePrefix & "News] Where N_CategoryPath Like '" & rows(0).Item("t_path") & "%'")
                    Ids2 = ""
                    Do While dr.Read()
                        Upload.RanNumDel(dr("N_RanNum"))
                        Ids2 &= "," & dr("N_ID")
                    Loop
                    dr.Close()
                    If Ids2 <> "" Then
                        ' Drops the leading comma, turning ",4,9" into "4,9" for the IN lists that
                        ' delete the news and its reviews.
                        Ids2 = Ids2.Substring(1)
                        DbHelper.ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "News] Where N_ID in (" & Ids2 & ")")
                        DbHelper.ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "NewsReviews] Where R_NewsId in (" & Ids2 & ")")
                    End If
                End If
            Next
            IDs = Nothing
            rows = Nothing
            dt = Nothing
            '=====================
            Update("NewsCategory")
            ' Returns the parent of the last listed category that was found, or 0 when none
            ' matched.
            Return PID
        End Function

        ''' <summary>
        ''' 修改文章分类
        ''' </summary>
        Public Shared Sub Edit()
            Dim str As String
            Dim rows() As Data.DataRow
            Dim IDs() As String = Split(StringExt.FilterStr(HttpContext.Current.Request.Form("T_ID"), False).Replace(" ", ""), ",")
            Dim dt As DataTable = Read("NewsCategory")
            '=========================
            Dim ID As Integer
            Dim Order As Integer
            For i As Integer = 0 To UBound(IDs)
                ID = Val(IDs(i))
                ' Form fields are keyed by category ID, so category 5 reads T_Name_5 and
                ' T_OrderID_5. IDs of 0 or below and blank names are skipped.
                str = StringExt.FilterStr(System.Web.HttpContext.Current.Request.Form("T_Name_" & ID), False).Replace("&nbsp;", "")
                Order = Val(System.Web.HttpContext.Current.Request.Form("T_OrderID_" & ID))
                If ID > 0 AndAlso str <> "" Then
                    rows = dt.Select("t_id=" & ID)
                    ' A rename is refused when another category under the same parent already has
                    ' that name. The row's own ID is excluded, so saving an unchanged name still
                    ' passes.
                    If rows.Length > 0 AndAlso dt.Select("T_ID<>" & ID & " And T_Pid=" & rows(0)("t_pid") & " And T_Name='" & str & "'").Length = 0 Then
                        DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "NewsCategory] Set T_Name='" & str & "',T_OrderId=" & Order & " Where T_ID=" & ID)
                        rows(0).Item("T_Name") = str
                    End If
                End If
            Next
            rows = Nothing
            dt = Nothing
            IDs = Nothing
            '=========================
            Update("NewsCategory")
        End Sub

        ''' <summary>
        ''' 获取文章分类数据
        ''' </summary>
        ''' <param name="ID">文章分类ID</param>
        ''' <param name="PID">属于根分类值</param>
        ''' <param name="Path">属于分类转换位置符串</param>
        ''' <param name="Name">文章分类名称</param>
        Public Shared Sub GetData(ByRef ID As Integer, Optional ByRef PID As Integer = 0, Optional ByRef Path As String = "", Optional ByRef Name As String = "")
            Dim rows() As DataRow = Read("NewsCategory").Select("t_id=" & ID)
            ' When no row is found, every output, including ID, is reset to 0 or empty, so callers
            ' can test ID = 0 afterwards.
            If rows.Length = 0 Then
                ID = 0
                PID = 0
                Path = ""
                Name = ""
            Else
                PID = rows(0).Item("t_pid")
                Path = rows(0).Item("t_path")
                Name = rows(0).Item("t_name")
            End If
            rows = Nothing
        End Sub

    End Class

End Namespace
