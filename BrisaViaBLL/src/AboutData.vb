Imports System.Data.SqlClient
Imports System.Web

''' <summary>
''' 关于我们数据操作: pages under a parent (A_PId, 0 for the top), cached as "About". Titles and
''' URLs come through FilterStr and are stored as parameters.
''' </summary>
Public Class AboutData
    '获取一条关于我们
    Public Shared Function GetData(ByVal ThisID As Integer, Optional ByVal ReturnFields As String = "") As DataTable
        If ReturnFields = "" Then ReturnFields = "*"
        Return DbHelper.ExecuteDataset(CommandType.Text, "SELECT " & ReturnFields & " FROM [" & StringExt.TablePrefix & "About] WHERE A_ID=@ID", New SqlParameter("@ID", ThisID)).Tables(0)
    End Function
    '添加关于我们
    Public Shared Function Add(ByVal A_PId As Integer, ByVal A_Title As String, ByVal A_Url As String, ByVal A_Text As String, ByVal A_OrderId As Integer, ByVal A_RanNum As String) As Integer
        ' The result of Upload.Extraction on the text is handed to Upload.UpdateUp before the
        ' insert. The same A_RanNum is stored in the row, so UpDate and DelTree can read it back
        ' later.
        Upload.UpdateUp(Upload.Extraction(A_RanNum, A_Text), A_RanNum)
        Dim ThisID As Integer
        ' ThisID is passed into this ExecuteNonQuery overload and then returned by Add, so that
        ' overload is what gives it a value.
        DbHelper.ExecuteNonQuery(ThisID, "Insert into [" & StringExt.TablePrefix & "About] (A_PId,A_Title,A_Url,A_Text,A_OrderId,A_RanNum) values (@PId,@Title,@Url,@Text,@OrderId,@RanNum)",
            New SqlParameter("@PId", A_PId), New SqlParameter("@Title", A_Title), New SqlParameter("@Url", A_Url),
            New SqlParameter("@Text", A_Text), New SqlParameter("@OrderId", A_OrderId), New SqlParameter("@RanNum", A_RanNum))
        ' The "About" cache entry is refreshed after each write, so cached readers see the change.
        WebCache.Category.Update("About")
        Return ThisID
    End Function
    '编辑关于我们
    Public Shared Sub UpDate(ByVal ThisID As Integer, ByVal A_Title As String, ByVal A_Url As String, ByVal A_Text As String, ByVal A_OrderId As Integer)
        Dim RanNum As String = Convert.ToString(DbHelper.ExecuteScalar(CommandType.Text, "Select A_RanNum From [" & StringExt.TablePrefix & "About] Where A_ID=@ID", New SqlParameter("@ID", ThisID)))
        ' Convert.ToString turns a missing row or a null key into "". In that case nothing is
        ' updated, not even the title.
        If RanNum = "" Then Exit Sub
        Upload.UpdateUp(Upload.Extraction(RanNum, A_Text), RanNum)
        DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "About] Set A_Title=@Title,A_Url=@Url,A_Text=@Text,A_OrderId=@OrderId Where A_ID=@ID",
            New SqlParameter("@Title", A_Title), New SqlParameter("@Url", A_Url), New SqlParameter("@Text", A_Text),
            New SqlParameter("@OrderId", A_OrderId), New SqlParameter("@ID", ThisID))
        WebCache.Category.Update("About")
    End Sub
    '批量修改标题和排序(表单 A_ID 列表, A_Title_编号, A_OrderID_编号)
    Public Shared Sub Edit()
        Dim Form = HttpContext.Current.Request.Form
        ' A_ID is a comma list. Spaces are removed before the split, so "3, 5" gives "3" and "5".
        For Each Item As String In Split(StringExt.FilterStr(Form("A_ID"), False).Replace(" ", ""), ",")
            ' Val turns a non-numeric entry into 0, and the check below skips it.
            Dim ThisID As Integer = Val(Item)
            ' The title is read from A_Title_<id>, so id 5 uses A_Title_5. A title that is empty
            ' once &nbsp; is removed leaves that row unchanged.
            Dim Title As String = StringExt.FilterStr(Form("A_Title_" & ThisID), False).Replace("&nbsp;", "")
            If ThisID > 0 AndAlso Title <> "" Then
                ' The order comes from A_OrderID_<id>. A missing or non-numeric value becomes 0.
                DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "About] Set A_Title=@Title,A_OrderId=@OrderId Where A_ID=@ID",
                    New SqlParameter("@Title", Title), New SqlParameter("@OrderId", CInt(Val(Form("A_OrderID_" & ThisID)))), New SqlParameter("@ID", ThisID))
            End If
        Next
        ' The cache is refreshed once after the whole batch, even when no row changed.
        WebCache.Category.Update("About")
    End Sub
    '删除(查询串 ID, 单个或多个), 连同下级页面
    Public Shared Sub Del()
        For Each Item As String In Split(StringExt.FilterStr(HttpContext.Current.Request.QueryString("ID"), False).Replace(" ", ""), ",")
            ' Each positive id removes that page and, through DelTree, every page below it.
            If Val(Item) > 0 Then DelTree(Val(Item))
        Next
        WebCache.Category.Update("About")
    End Sub
    Private Shared Sub DelTree(ByVal ThisID As Integer)
        ' Children are deleted depth-first, so a parent row goes only after all of its
        ' descendants.
        For Each Row As DataRow In DbHelper.ExecuteDataset(CommandType.Text, "Select A_ID From [" & StringExt.TablePrefix & "About] Where A_PId=@ID", New SqlParameter("@ID", ThisID)).Tables(0).Rows
            DelTree(Row("A_ID"))
        Next
        ' The page's A_RanNum has to be read before its row is deleted, because this select needs
        ' that row.
        Upload.RanNumDel(Convert.ToString(DbHelper.ExecuteScalar(CommandType.Text, "Select A_RanNum From [" & StringExt.TablePrefix & "About] Where A_ID=@ID", New SqlParameter("@ID", ThisID))))
        DbHelper.ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "About] Where A_ID=@ID", New SqlParameter("@ID", ThisID))
    End Sub
    '总数
    Public Shared Function Count(Optional ByVal WhereStr As String = "") As Integer
        ' Callers pass a condition without the Where keyword. An empty condition counts all rows.
        If WhereStr <> "" Then WhereStr = " Where " & WhereStr
        Return Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select Count(A_ID) From [" & StringExt.TablePrefix & "About]" & WhereStr))
    End Function
End Class
