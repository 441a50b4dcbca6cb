Imports System.Data.SqlClient
Imports System.Web

''' <summary>
''' 广告数据操作. A_Type: 0 text, 1 picture, 2 code. Each type is numbered 1..n by A_OrderId
''' without gaps (the lists page by A_OrderId), so a new advert goes last and only the last one
''' may be deleted. Form fields: A_Text, A_Url, A_Description, A_RanNum (add), and for the batch
''' edit the list A_ID with A_Text_id, A_Url_id, A_Description_id.
''' </summary>
Public Class Ad
    Private Shared ReadOnly CacheNames() As String = {"AdText", "AdPic", "AdCode"}

    '添加一条广告, 返回新编号, 0 为失败
    Public Shared Function Add(ByVal Type As Integer) As Integer
        Dim Form = HttpContext.Current.Request.Form
        Dim Text As String = AdText(Type, Form("A_Text"))
        If Text = "" Then Return 0
        Dim RanNum As String = Clean(Form("A_RanNum"))
        ' A picture advert needs a file uploaded under its A_RanNum.
        If Type = 1 Then
            Dim Files As String = Upload.Extraction(RanNum, Text)
            If Files = "" Then Return 0
            Upload.UpdateUp(Files, RanNum)
        End If
        Dim OrderId As Integer = Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select Count(A_ID) From [" & StringExt.TablePrefix & "AD] Where A_Type=@Type", New SqlParameter("@Type", Type))) + 1
        Dim ThisID As Integer
        DbHelper.ExecuteNonQuery(ThisID, "Insert into [" & StringExt.TablePrefix & "AD] (A_Type,A_OrderId,A_Text,A_Url,A_RanNum,A_Description) values (@Type,@OrderId,@Text,@Url,@RanNum,@Description)",
            New SqlParameter("@Type", Type), New SqlParameter("@OrderId", OrderId), New SqlParameter("@Text", Text), New SqlParameter("@Url", Clean(Form("A_Url"))),
            New SqlParameter("@RanNum", RanNum), New SqlParameter("@Description", Clean(Form("A_Description"))))
        WebCache.Category.Update(CacheNames(Type))
        Return ThisID
    End Function

    '修改(批量)
    Public Shared Sub Edit(ByVal Type As Integer)
        Dim Form = HttpContext.Current.Request.Form
        For Each Item As String In Split(Clean(Form("A_ID")).Replace(" ", ""), ",")
            Dim ThisID As Integer = Val(Item)
            Dim Text As String = AdText(Type, Form("A_Text_" & ThisID))
            If ThisID > 0 AndAlso Text <> "" Then
                If Type = 1 Then
                    ' A picture uploaded with the advert's own A_RanNum replaces the old file.
                    Dim RanNum As String = Convert.ToString(DbHelper.ExecuteScalar(CommandType.Text, "Select A_RanNum From [" & StringExt.TablePrefix & "AD] Where A_ID=@ID", New SqlParameter("@ID", ThisID)))
                    Dim Files As String = Upload.Extraction(RanNum, Text)
                    If Files <> "" Then Upload.UpdateUp(Files, RanNum)
                End If
                DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "AD] Set A_Text=@Text,A_Url=@Url,A_Description=@Description Where A_ID=@ID And A_Type=@Type",
                    New SqlParameter("@Text", Text), New SqlParameter("@Url", Clean(Form("A_Url_" & ThisID))), New SqlParameter("@Description", Clean(Form("A_Description_" & ThisID))),
                    New SqlParameter("@ID", ThisID), New SqlParameter("@Type", Type))
            End If
        Next
        WebCache.Category.Update(CacheNames(Type))
    End Sub

    '删除查询串 ID 指定的广告; 不是最后一条时返回 False
    Public Shared Function Del(ByVal Type As Integer) As Boolean
        Dim ThisID As Integer = Val(HttpContext.Current.Request.QueryString("ID"))
        Dim Last As Integer = Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select Top 1 A_ID From [" & StringExt.TablePrefix & "AD] Where A_Type=@Type Order By A_OrderId Desc", New SqlParameter("@Type", Type)))
        If ThisID = 0 OrElse ThisID <> Last Then Return False
        Upload.RanNumDel(Convert.ToString(DbHelper.ExecuteScalar(CommandType.Text, "Select A_RanNum From [" & StringExt.TablePrefix & "AD] Where A_ID=@ID", New SqlParameter("@ID", ThisID))))
        DbHelper.ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "AD] Where A_ID=@ID", New SqlParameter("@ID", ThisID))
        WebCache.Category.Update(CacheNames(Type))
        Return True
    End Function

    ' Code adverts keep their HTML as typed; the others are filtered.
    Private Shared Function AdText(ByVal Type As Integer, ByVal Text As String) As String
        If Type = 2 Then Return Trim(Text)
        Return Clean(Text)
    End Function

    ' Form values pass FilterStr, as every other form value on the site does.
    Private Shared Function Clean(ByVal Text As String) As String
        Return StringExt.FilterStr(Text, False)
    End Function
End Class
