Imports System.Data.SqlClient
Imports BrisaVia.DbHelpers
Imports System.Web

''' <summary>
''' Turns a user's form submission into a review on one of their own scenery orders (Add), and later
''' settles that review into scenery, ticket and bonus totals (Mark); the order moves from O_Mark 3
''' to 4 to 5 across these calls.
''' </summary>
Public Class SceneryReviews
    Public Shared Function Add(ByVal OId As Integer) As String
        Dim SR_R0 As Integer = Val(HttpContext.Current.Request.Form("R_Rating_0"))
        Dim SR_R1 As Integer = Val(HttpContext.Current.Request.Form("R_Rating_1"))
        Dim SR_R2 As Integer = Val(HttpContext.Current.Request.Form("R_Rating_2"))
        Dim SR_R3 As Integer = Val(HttpContext.Current.Request.Form("R_Rating_3"))
        Dim SR_Text As String = HttpContext.Current.Request.Form("R_Text").ToString
        ' The raw length is checked against the maximum, while the filtered text is checked
        ' against the minimum.
        Dim SR_Text_Length As Integer = SR_Text.Length '获取原始字符串长度
        SR_Text = StringExt.FilterStr(SR_Text, False)
        Dim RanNum As String = StringExt.FilterStr(HttpContext.Current.Request.Form("R_RanNum"), False) '验证码随机值
        Dim SR_Impression As String = StringExt.FilterStr(HttpContext.Current.Request.Form("R_Impression"), False).Replace("&nbsp;", "")
        ' Each rating must be 1 to 5, so the O_R_Count saved later falls between 4 and 20; setting
        ' indexes 7 and 8 give the minimum and maximum text length.
        If SR_R0 < 1 OrElse SR_R1 < 1 OrElse SR_R2 < 1 OrElse SR_R3 < 1 OrElse SR_R0 > 5 OrElse SR_R1 > 5 OrElse SR_R2 > 5 OrElse SR_R3 > 5 OrElse SR_Text.Length < Val(WebCache.Sys.Read("SceneryReviews")(7)) OrElse SR_Text_Length > Val(WebCache.Sys.Read("SceneryReviews")(8)) OrElse RanNum = "" Then
            '由于是模式一验证，除了可能恶意构造，是不可能出现如下非法提交的
            Return "非法提交"
        End If

        Dim Uid As Integer = Val(StringExt.GetSession("UserID")) '获取登录UID
        Dim tmpDt As DataTable = SceneryOrder.GetData(OId, "O_SceneryID,O_UserId,O_Mark")
        ' Only the logged-in user's own order, and only while O_Mark is 3, may be reviewed; the
        ' same message is returned for a missing order.
        If tmpDt.Rows.Count = 0 OrElse tmpDt.Rows(0)("O_UserId") <> Uid OrElse tmpDt.Rows(0)("O_Mark") <> 3 Then '验证订单是否存在，用户是否操作自己的订单,定单状态是否正确
            tmpDt.Dispose() : Return "非法提交"
        End If

        Dim SceneryID As Integer = tmpDt.Rows(0)("O_SceneryID")
        Dim OrderId As Integer
        Dim FileID As Integer
        Dim PicId_Str As String
        Dim Pic_Title As String
        tmpDt.Dispose()

        PicId_Str = StringExt.FilterStr(HttpContext.Current.Request.Form("R_Pic"), False) '获取上传图片的FileUrl
        If PicId_Str <> "" Then
            Dim SRPics() As String = PicId_Str.Split(",")
            ' Setting index 0 caps how many picture names may be sent, counting empty entries left
            ' by the comma split.
            If SRPics.Length > Val(WebCache.Sys.Read("SceneryReviews")(0)) Then
                SRPics = Nothing : Return "最多上传" & WebCache.Sys.Read("SceneryReviews")(0) & "张图片"
            End If
            ' New pictures are numbered after the scenery's current highest P_OrderId; with no
            ' pictures the scalar is DBNull, whose ToString is empty, so Val gives 0 and numbering
            ' starts at 1.
            OrderId = Val(DbHelper.ExecuteScalar(CommandType.Text, "Select Max(P_OrderId) From [" & TablePrefix & "SceneryPic] Where P_S_Id = " & SceneryID).ToString)
            Dim FileIds As String = ""
            Dim Preview As Short = 0 '默认没有预览功能，预览功能为增加图片查看方式主要用于推荐组合的展现
            Dim OldW, OldH As Single
            Dim NewW, NewH As Single
            Dim I As Short
            Dim Image As Drawing.Image
            NewW = Val(WebCache.Sys.Read("SceneryReviews")(4))
            NewH = Val(WebCache.Sys.Read("SceneryReviews")(5))
            For I = 0 To SRPics.Length - 1
                ' A picture is used only if its title field for the same index was posted and,
                ' after filtering, is not empty, and an UpFile row matches this submission's
                ' RanNum, F_Dy=0 and the file name.
                If SRPics(I) <> "" AndAlso HttpContext.Current.Request.Form("R_Pic_Title_" & I) IsNot Nothing Then
                    Pic_Title = StringExt.FilterStr(HttpContext.Current.Request.Form("R_Pic_Title_" & I), False)
                    FileID = Val(DbHelper.ExecuteScalar(CommandType.Text, "Select F_ID From [" & TablePrefix & "UpFile] Where F_RanNum = '" & RanNum & "' And F_Dy=0 And F_Name='" & SRPics(I) & "'").ToString)
                    If Pic_Title <> "" AndAlso FileID > 0 Then
                        FileIds &= "," & FileID
                        OrderId += 1
                        Image = Drawing.Image.FromFile(HttpContext.Current.Server.MapPath(StringExt.UpFolder & SRPics(I)))
                        OldW = Image.Width : OldH = Image.Height
                        Image.Dispose()

                        Preview = 0
                        ' The file is resized in place only when a target size is set and the
                        ' aspect ratio matches exactly, e.g. 800x600 with target 400x300 (both
                        ' 1.333); only then is Preview 1.
                        If NewW * CInt(NewH) > 0 AndAlso OldW / OldH = NewW / NewH Then
                            Upload.MakeThumbnail(HttpContext.Current.Server.MapPath(StringExt.UpFolder & SRPics(I)), HttpContext.Current.Server.MapPath(StringExt.UpFolder & SRPics(I)), NewW, NewH)
                            Preview = 1
                        End If
                        DbHelper.ExecuteNonQuery("Insert Into [" & TablePrefix & "SceneryPic] (P_S_Id,P_UserId,P_O_Id,P_Pic,P_Title,P_OrderId,P_Preview) values (" & SceneryID & "," & Uid & "," & OId & ",'" & SRPics(I) & "','" & Pic_Title & "'," & OrderId & "," & Preview & ")")
                    End If
                End If
            Next
            ' The matched upload records are removed after the inserts, so those files no longer
            ' match the UpFile lookup.
            If FileIds <> "" Then DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "UpFile] Where F_ID in (" & FileIds.Substring(1) & ")")
            SRPics = Nothing
        End If
        ' The impression is stored wrapped in commas, e.g. ",a,b,", and the order moves to O_Mark
        ' 4.
        DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "SceneryOrder] Set O_R_Rating_0=" & SR_R0 & ",O_R_Rating_1=" & SR_R1 & ",O_R_Rating_2=" & SR_R2 & ",O_R_Rating_3=" & SR_R3 & ",O_R_Text ='" & SR_Text & "',O_R_Impression ='," & SR_Impression & ",',O_Mark=4,O_R_Date=GetDate(),O_R_Count=" & SR_R0 + SR_R1 + SR_R2 + SR_R3 & " Where O_ID=" & OId)
        Return ""
    End Function


    Public Shared Function Count(ByVal Where As String) As Integer
        ' An empty filter counts every scenery order.
        If Where <> "" Then Where = " Where " & Where
        Return Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select Count(O_ID) From [" & TablePrefix & "SceneryOrder]" & Where))
    End Function

    ''' <summary>
    ''' Expects the order to exist, because row 0 is read without a check; it finalises a review
    ''' with the ratings and text given by the caller, which can differ from what the user
    ''' submitted.
    ''' </summary>
    Public Shared Sub Mark(ByVal OID As Integer, ByVal R0 As UInt16, ByVal R1 As UInt16, ByVal R2 As UInt16, ByVal R3 As UInt16, ByVal RImpression As String, ByVal RText As String)
        Dim ScoreOrder As DataTable = SceneryOrder.GetData(OID, "O_SceneryID,O_UserId,O_TicketsId,O_Quantity,O_BonusCount")
        Dim UID As Integer = ScoreOrder.Rows(0)("O_UserId"), SceneryId As Integer = ScoreOrder.Rows(0)("O_SceneryID"), TicketsId As Integer = ScoreOrder.Rows(0)("O_TicketsId")
        Dim T_O_Quantity As UInt16 = ScoreOrder.Rows(0)("O_Quantity"), BonusCount As Integer, OrderBonusCount As Integer = ScoreOrder.Rows(0)("O_BonusCount")
        ScoreOrder.Dispose()

        ' Sales totals grow by the order's quantity only when the review is marked.
        Dim Vote As UInt16 = R0 + R1 + R2 + R3, SetSql As String = "S_SalesStatistics=S_SalesStatistics+" & T_O_Quantity
        ' The rating sum picks the bucket: at least setting 9 is good, at least setting 10 is
        ' middle, otherwise bad; e.g. 5+4+4+3=16.
        If Vote >= Val(WebCache.Sys.Read("SceneryReviews")(9)) Then '好评
            SetSql &= ",S_HaoPing=S_HaoPing+1"
        ElseIf Vote >= Val(WebCache.Sys.Read("SceneryReviews")(10)) Then
            SetSql &= ",S_ZhongPing=S_ZhongPing+1"
        Else
            SetSql &= ",S_ChaPing=S_ChaPing+1"
        End If
        DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "Scenery] Set " & SetSql & ",S_Reviewss=S_Reviewss+1 Where S_ID=" & SceneryId)
        DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "Tickets] Set T_SalesStatistics=T_SalesStatistics+" & T_O_Quantity & " Where T_ID=" & TicketsId)

        '删除相关的非法图片并分别计算数量得到奖品积分等信息
        Dim PicIdValues As String = ""

        ' Pictures still at P_Mark 0 are deleted before the approved (P_Mark 1) ones are counted,
        ' so only approved pictures earn a bonus.
        Dim rsdata As SqlDataReader = Procedure.DataList("Select P_ID From [" & TablePrefix & "SceneryPic] Where P_Mark=0 And P_O_ID=" & OID, 0)
        Do While rsdata.Read()
            PicIdValues &= "," & rsdata("P_ID")
        Loop
        rsdata.Close()
        If PicIdValues <> "" Then SceneryPic.Del(PicIdValues.Substring(1))

        '计算有效图片数量得到奖品
        Dim Pics As UInt32 = Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select Count(P_ID) From [" & TablePrefix & "SceneryPic] Where P_Mark=1 And P_O_ID=" & OID))
        If Pics > 0 AndAlso Val(WebCache.Sys.Read("SceneryReviews")(3)) > 0 Then '反馈图片奖品
            ' The picture bonus is the count times setting index 3, e.g. 3 pictures at 10 points
            ' give 30; otherwise BonusCount stays 0.
            BonusCount = Pics * Val(WebCache.Sys.Read("SceneryReviews")(3))
            DbHelper.ExecuteNonQuery("Insert into [" & TablePrefix & "BonusDetails] (B_UserId,B_Type,B_BonusCount) values (" & UID & ",3," & BonusCount & ")")
        End If

        ' OrderBonusCount was read before this update, so it excludes the picture bonus now added
        ' to O_BonusCount.
        DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "SceneryOrder] Set O_R_Rating_0=" & R0 & ",O_R_Rating_1=" & R1 & ",O_R_Rating_2=" & R2 & ",O_R_Rating_3=" & R3 & ",O_R_Text ='" & SqlText(RText) & "',O_R_Impression ='" & SqlText(RImpression) & "',O_Mark=5,O_R_Count=" & Vote & ",O_R_Pics=" & Pics & ",O_BonusCount=O_BonusCount+" & BonusCount & ",O_R_PicBonusCount=" & BonusCount & " Where O_ID=" & OID)
        If OrderBonusCount > 0 Then
            ' The order's earlier bonus is logged as type 4, separate from the type 3 picture
            ' bonus entry.
            DbHelper.ExecuteNonQuery("Insert into [" & TablePrefix & "BonusDetails] (B_UserId,B_Type,B_BonusCount) values (" & UID & ",4," & OrderBonusCount & ")")
        End If

        '累计赠送分到会员账号
        If OrderBonusCount + BonusCount > 0 Then DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "User] Set U_Bonus=U_Bonus+" & OrderBonusCount + BonusCount & " Where U_ID=" & UID)
    End Sub

    ''' <summary>
    ''' Doubles single quotes so text can sit inside a quoted SQL literal; Nothing becomes an empty
    ''' string.
    ''' </summary>
    Private Shared Function SqlText(ByVal Value As String) As String
        If Value Is Nothing Then Return ""
        Return Value.Replace("'", "''")
    End Function
End Class
