Imports System.Web
Imports BrisaVia.DbHelpers
Imports BrisaVia.DbHelpers.StringExt
''' -----------------------------------------------------------------------------
''' Project	 : BrisaVia.BLL
''' Class	 : LinkData
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' 友情连接数据操作
''' </summary>
Public Class LinkData
    '获取一条友情连接
    Public Shared Function GetData(ByVal ThisID As Integer, Optional ByVal ReturnFields As String = "") As DataTable
        ' An empty ReturnFields selects all columns; the table has no rows when the ID does not
        ' exist.
        If ReturnFields = "" Then ReturnFields = "*"
        Return DbHelper.ExecuteDataset("SELECT " & ReturnFields & " FROM [" & TablePrefix & "Link] WHERE L_ID=" & ThisID).Tables(0)
    End Function
    '添加友情连接
    Public Shared Function Add(ByVal L_Name As String, ByVal L_Type As Integer, ByVal L_Url As String, ByVal L_Logo As String, ByVal L_OrderId As Integer,ByVal L_RanNum As String) As Integer
        ' Name, URL, logo and batch number are passed as parameters, while type and order are
        ' written as numbers. Only the cache matching the type is refreshed: type 0 refreshes text
        ' links, and any other type refreshes picture links.
        Dim lid As Integer
        DbHelper.ExecuteNonQuery(lid, "Insert into [" & TablePrefix & "Link] (L_Name,L_Type,L_Url,L_Logo,L_OrderId,L_RanNum) values (@Name," & L_Type & ",@Url,@Logo," & L_OrderId & ",@RanNum)", New SqlClient.SqlParameter("@Name", L_Name), New SqlClient.SqlParameter("@Url", L_Url), New SqlClient.SqlParameter("@Logo", L_Logo), New SqlClient.SqlParameter("@RanNum", L_RanNum))
        If L_Type = 0 Then
            WebCache.Category.Update("textlink")
        Else
            WebCache.Category.Update("piclink")
        End If
        Return lid
    End Function
    '编辑友情连接
    Public Shared Function UpDate(ByVal ThisID As Integer, ByVal L_Name As String, ByVal L_Type As Integer, ByVal L_Url As String, ByVal L_Logo As String, ByVal L_OrderId As Integer) As Integer
        Dim Str As String = ""
        ' In VB an empty string also equals Nothing, so a Nothing or empty logo leaves the stored
        ' logo unchanged.
        If L_Logo <> Nothing Then Str = ",L_Logo=@Logo"
        UpDate = DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "Link] Set L_Name=@Name,L_Type=" & L_Type & ",L_Url=@Url" & Str & ",L_OrderId=" & L_OrderId & " Where L_ID=" & ThisID, New SqlClient.SqlParameter("@Name", L_Name), New SqlClient.SqlParameter("@Url", L_Url), New SqlClient.SqlParameter("@Logo", If(L_Logo, "")))
        ' Both caches are refreshed because the edit may have moved the link from one type to the
        ' other.
        WebCache.Category.Update("textlink")
        WebCache.Category.Update("piclink")
    End Function
    '删除指定的ID数组对应的友情连接(单个或多个)
    Public Shared Sub Del()
        ' Takes the comma-separated L_ID query value. For each positive ID, the row's upload batch
        ' is read and passed to Upload.RanNumDel before the row is deleted, since the batch number
        ' is lost once the row is gone.
        Dim PID() As String = Split(FilterStr(HttpContext.Current.Request.QueryString("L_ID"), False).Replace(" ", ""), ",")
        Dim I As Integer
        Dim PNum As Integer
        For I = 0 To UBound(PID)
            PNum = Val(PID(I))
            If PNum > 0 Then
                Upload.RanNumDel(Convert.ToString(DbHelper.ExecuteScalar(CommandType.Text, "Select L_RanNum From [" & TablePrefix & "Link] Where L_ID=" & PNum)))
                DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "Link] Where L_ID=" & PNum)
            End If
        Next
        WebCache.Category.Update("textlink")
        WebCache.Category.Update("piclink")
        PID = Nothing
    End Sub
    '友情连接总数
    Public Shared Function Count(Optional ByVal WhereStr As String = "") As Integer
        ' WhereStr is condition text without the keyword; an empty string counts every link.
        If WhereStr <> "" Then WhereStr = " Where " & WhereStr
        Return Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select Count(L_ID) From [" & TablePrefix & "Link]" & WhereStr))
    End Function
End Class
