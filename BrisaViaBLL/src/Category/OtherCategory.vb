Imports System.Web '//增加WebPage注册Http,用来指定HttpContext环境
Imports BrisaVia.DbHelpers
Imports BrisaVia.BLL.WebCache

Namespace Category

    ''' <summary>
    ''' 其他分类
    ''' </summary>
    Public Class OtherCategory

        ''' <summary>
        ''' 添加其他分类
        ''' </summary>
        ''' <param name="CategoryName">分类名称</param>
        Public Shared Sub Add(ByVal CategoryName As String)
            Dim str As String
            ' Same row protocol as news categories: Count is the last row index, fields Name_0
            ' through Name_Count are read, and a negative Count does nothing.
            Dim Count As Integer = Val(System.Web.HttpContext.Current.Request.Form("CountRows"))
            '=====================
            Dim Type As Integer
            Dim Order As Integer
            '=========================
            CategoryName = CategoryName.ToLower()
            If Count < 0 Then Return
            If CategoryName = "linetopics" Then
                Type = 0
            ElseIf CategoryName = "helpcategory" Then
                Type = 1
            ElseIf CategoryName = "hotelimpression" Then
                Type = 2
            ElseIf CategoryName = "scenerycategory" Then
                Type = 3
            ElseIf CategoryName = "sceneryimpression" Then
                Type = 4
            ElseIf CategoryName = "sceneryfitcrowd" Then
                Type = 5
            ElseIf CategoryName = "scenerylevel" Then
                Type = 6
            ElseIf CategoryName = "lineimpression" Then
                Type = 7
            Else
                Return
            End If
            ' Each kind has its own table from Read, while all kinds are stored in the single
            ' OtherCategory table and told apart by T_Type.
            Dim dt As DataTable = Read(CategoryName)
            Dim dr As DataRow
            '=========================
            Dim ID As Integer
            For i As Integer = 0 To Count
                str = StringExt.FilterStr(System.Web.HttpContext.Current.Request.Form("Name_" & i), False).Replace("&nbsp;", "")
                Order = Val(System.Web.HttpContext.Current.Request.Form("OrderID_" & i))
                ' Names must be unique within the kind, with no parent involved. Rows added to dt
                ' below make a name repeated within one submission count as a duplicate too.
                If str = "" OrElse dt.Select("T_Name='" & str & "'").Length > 0 Then Continue For
                ' ID is passed so the insert can hand back the new key, which the row added to dt
                ' then uses.
                DbHelper.ExecuteNonQuery(ID, "Insert Into [" & StringExt.TablePrefix & "OtherCategory] (T_Name,T_OrderId,T_Type) values ('" & str & "'," & Order & "," & Type & ")")
                '=================================================
                dr = dt.NewRow
                dr("T_ID") = ID
                dr("T_Name") = str
                dr("T_OrderId") = Order
                dt.Rows.Add(dr)
            Next
            dr = Nothing
            dt = Nothing
            '=================================================
            Update(CategoryName)
        End Sub

        ''' <summary>
        ''' 删除其他分类
        ''' </summary>
        ''' <param name="CategoryName">分类名称</param>
        Public Shared Sub Del(ByVal CategoryName As String)
            CategoryName = CategoryName.ToLower()
            ' The list is wrapped in commas so IndexOf matches whole names only: ",line," is not
            ' found even though "line" occurs inside other entries.
            Dim str As String = ",linetopics,helpcategory,hotelimpression,scenerycategory,sceneryimpression,sceneryfitcrowd,scenerylevel,lineimpression,"
            If str.IndexOf("," & CategoryName & ",") = -1 Then Return
            '=========================
            Dim dr As SqlClient.SqlDataReader
            Dim dt As DataTable = Read(CategoryName)
            Dim DataIDs As String
            Dim PID As Integer
            Dim Sql As String
            Dim IDs() As String = Split(StringExt.FilterStr(HttpContext.Current.Request.QueryString("T_ID"), False).Replace(" ", ""), ",")
            Dim ID As Integer
            Dim rows() As DataRow
            For i As Integer = 0 To UBound(IDs)
                ID = Val(IDs(i))
                rows = dt.Select("t_id=" & ID)
                If rows.Length > 0 Then
                    PID = rows(0).Item("t_pid")
                    Sql = ""
                    ' Only the category row itself is deleted here; the records that reference it
                    ' are looked up next.
                    DbHelper.ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "OtherCategory] Where T_ID=" & ID)
                    If CategoryName = "linetopics" Then
                        ' Multi-value fields hold comma-wrapped ID lists, so Like '%,5,%' finds
                        ' category 5 in ",2,5,8," but not in ",15," or ",51,".
                        Sql = "Select L_ID From [" & StringExt.TablePrefix & "line] Where L_TopicsId Like '%," & ID & ",%'"
                    ElseIf CategoryName = "helpcategory" Then
                        ' Help categories and scenery levels are stored as single values, so these
                        ' two kinds use plain equality instead of a list match.
                        Sql = "Select H_ID From [" & StringExt.TablePrefix & "Help] Where H_CategoryId=" & ID
                    ElseIf CategoryName = "hotelimpression" Then
                        Sql = "Select O_ID From [" & StringExt.TablePrefix & "HotelOrder] Where O_R_Impression Like '%," & ID & ",%'"
                    ElseIf CategoryName = "scenerycategory" Then
                        Sql = "Select S_ID From [" & StringExt.TablePrefix & "Scenery] Where S_Category Like '%," & ID & ",%'"
                    ElseIf CategoryName = "sceneryimpression" Then
                        Sql = "Select O_ID From [" & StringExt.TablePrefix & "SceneryOrder] Where O_R_Impression Like '%," & ID & ",%'"
                    ElseIf CategoryName = "sceneryfitcrowd" Then
                        Sql = "Select S_ID From [" & StringExt.TablePrefix & "Scenery] Where S_FitCrowd Like '%," & ID & ",%'"
                    ElseIf CategoryName = "scenerylevel" Then
                        Sql = "Select S_ID From [" & StringExt.TablePrefix & "Scenery] Where S_Level=" & ID
                    ElseIf CategoryName = "lineimpression" Then
                        Sql = "Select O_ID From [" & StringExt.TablePrefix & "LineOrder] Where O_R_Impression Like '%," & ID & ",%'"
                    End If
                    DataIDs = ""
                    dr = DbHelper.ExecuteReader(CommandType.Text, Sql)
                    Do While dr.Read()
                        DataIDs &= "," & dr(0)
                    Loop
                    dr.Close()
                    If DataIDs <> "" Then
                        ' Mid from position 2 drops the leading comma, so ",10,12" becomes "10,12"
                        ' before the list is passed on.
                        DataIDs = Mid(DataIDs, 2)
                        Select Case CategoryName
                            Case "linetopics"
                                LineData.Del(DataIDs)
                            Case "helpcategory"
                                HelpData.Del(DataIDs)
                            Case "hotelimpression"
                                HotelOrder.Del(DataIDs)
                            ' All three scenery kinds match scenery records, so their IDs go to
                            ' SceneryData.Del. Every other kind goes to the Del of the class whose
                            ' table it searched.
                            Case "scenerycategory", "sceneryfitcrowd", "scenerylevel"
                                SceneryData.Del(DataIDs)
                            Case "sceneryimpression"
                                SceneryOrder.Del(DataIDs)
                            Case "lineimpression"
                                LineOrder.Del(DataIDs)
                        End Select
                    End If
                End If
            Next
            IDs = Nothing
            rows = Nothing
            dt = Nothing
            '=====================
            Update(CategoryName)
            ' Besides the kind's own name, the combined OtherCategory name is also passed to
            ' Update, both here and after edits.
            Update("OtherCategory")
        End Sub

        ''' <summary>
        ''' 修改其他分类
        ''' </summary>
        ''' <param name="CategoryName">分类名称</param>
        Public Shared Sub Edit(ByVal CategoryName As String)
            Dim str As String
            Dim rows() As Data.DataRow
            Dim IDs() As String = Split(StringExt.FilterStr(HttpContext.Current.Request.Form("T_ID"), False).Replace(" ", ""), ",")
            '=========================
            CategoryName = CategoryName.ToLower()
            Dim CategoryStr As String = ",linetopics,helpcategory,hotelimpression,scenerycategory,sceneryimpression,sceneryfitcrowd,scenerylevel,lineimpression,"
            If CategoryStr.IndexOf("," & CategoryName & ",") = -1 Then Return
            Dim dt As DataTable = Read(CategoryName)
            '=========================
            Dim ID As Integer
            Dim Order As Integer
            For i As Integer = 0 To UBound(IDs)
                ID = Val(IDs(i))
                ' Form fields are keyed by ID: for category 5 the name comes from T_Name_5 and the
                ' order from T_OrderID_5.
                str = StringExt.FilterStr(System.Web.HttpContext.Current.Request.Form("T_Name_" & ID), False).Replace("&nbsp;", "")
                Order = Val(System.Web.HttpContext.Current.Request.Form("T_OrderID_" & ID))
                '=========================
                If ID > 0 AndAlso str <> "" Then
                    rows = dt.Select("t_id=" & ID)
                    If rows.Length > 0 Then
                        ' There is no parent here, so the new name must not appear on any other
                        ' row of this kind. The row's own ID is excluded, so an unchanged name
                        ' passes.
                        If dt.Select("T_ID<>" & ID & " And T_Name='" & str & "'").Length = 0 Then
                            DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "OtherCategory] Set T_Name='" & str & "',T_OrderId=" & Order & " Where T_ID=" & ID)
                            rows(0).Item("T_Name") = str
                        End If
                    End If
                End If
            Next
            rows = Nothing
            dt = Nothing
            '=========================
            Update(CategoryName)
            Update("OtherCategory")
        End Sub

        ''' <summary>
        ''' 获取其他分类数据
        ''' </summary>
        ''' <param name="CategoryName">分类名称</param>
        ''' <param name="ID">分类ID</param>
        ''' <param name="Name">分类名称</param>
        Public Shared Sub GetData(ByVal CategoryName As String, ByRef ID As Integer, Optional ByRef Name As String = "")
            CategoryName = CategoryName.ToLower()
            Dim str As String = ",linetopics,helpcategory,hotelimpression,scenerycategory,sceneryimpression,sceneryfitcrowd,scenerylevel,lineimpression,"
            ' An unknown kind returns with ID and Name left as passed in. A known kind with no
            ' matching row sets ID to 0 and Name to empty.
            If str.IndexOf("," & CategoryName & ",") = -1 Then Return
            '=========================
            Dim rows() As DataRow = Read(CategoryName).Select("t_id=" & ID)
            If rows.Length = 0 Then
                ID = 0
                Name = ""
            Else
                Name = rows(0).Item("t_name")
            End If
            rows = Nothing
        End Sub

    End Class

End Namespace
