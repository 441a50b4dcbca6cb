Imports System.Web
Imports BrisaVia.DbHelpers
Imports System.Data.SqlClient

''' <summary>
''' Handles customer reviews of line orders in two stages. Add reads a posted review form for an
''' order that belongs to the session user and has O_Mark 3, checks it against the LineReviews
''' settings, records the attached pictures, and moves the order to mark 4. Mark then finalizes a
''' reviewed order. It updates the line's sales and rating counters, deletes pictures still at
''' P_Mark 0, and awards bonus points for kept pictures and for the order. Finally it sets mark 5.
''' Both methods read indexed values from WebCache.Sys.Read("LineReviews").
''' </summary>
Public Class LineReviews


    ''' <summary>
    ''' Returns an empty string on success, otherwise a message for the user; nothing is written
    ''' until every check passes.
    ''' </summary>
    Public Shared Function Add(ByVal OId As Integer) As String
        ' Val gives 0 for a missing or non-numeric field, so such a rating fails the 1 to 5 check
        ' below.
        Dim Rating0 As Integer = Val(HttpContext.Current.Request.Form("R_Rating_0"))
        Dim Rating1 As Integer = Val(HttpContext.Current.Request.Form("R_Rating_1"))
        Dim Rating2 As Integer = Val(HttpContext.Current.Request.Form("R_Rating_2"))
        Dim Rating3 As Integer = Val(HttpContext.Current.Request.Form("R_Rating_3"))
        Dim RText As String = HttpContext.Current.Request.Form("R_Text").ToString
        ' The length is taken before FilterStr, so the configured limits apply to the text as
        ' typed.
        Dim RLen As Integer = RText.Length
        RText = FilterStr(RText)
        Dim RanNum As String = FilterStr(HttpContext.Current.Request.Form("R_RanNum"))
        Dim RImpression As String = FilterStr(HttpContext.Current.Request.Form("R_Impression")).Replace("&nbsp;", "")

        ' Settings 7 and 8 bound the text length: with 10 and 500, a 9-character review is
        ' rejected. RanNum must be present because it is the key used to find the uploaded files.
        If (Rating0 < 1 OrElse Rating1 < 1 OrElse Rating2 < 1 OrElse Rating3 < 1) OrElse (Rating0 > 5 OrElse Rating1 > 5 OrElse Rating2 > 5 OrElse Rating3 > 5) OrElse (RLen < Val(WebCache.Sys.Read("LineReviews")(7)) OrElse RLen > Val(WebCache.Sys.Read("LineReviews")(8))) OrElse RanNum = "" Then Return "非法提交"
        Dim UserID As Integer = Val(GetSession("UserID"))
        Dim Odr As DataTable = LineOrder.GetData(OId, "O_LineID,O_UserId,O_Mark")
        ' OrElse short-circuits, so Rows(0) is only read when a row exists.
        If Odr.Rows.Count = 0 OrElse Odr.Rows(0)("O_UserId") <> UserID OrElse Odr.Rows(0)("O_Mark") <> 3 Then
            Odr.Dispose()
            Return "非法提交"
        End If
        Dim lineID As Integer = Odr.Rows(0)("O_LineID")
        Odr.Dispose()
        '上传图片
        Dim RPic As String = FilterStr(HttpContext.Current.Request.Form("R_Pic"))
        Dim ArrPic() As String, PicTitle As String, PicID As Integer, n As Integer, FileIds As String
        If RPic <> "" Then
            ArrPic = RPic.Split(",")
            ' Setting 0 is the maximum number of pictures per review.
            If ArrPic.Length > Val(WebCache.Sys.Read("LineReviews")(0)) Then
                ArrPic = Nothing
                Return "最多上传" & WebCache.Sys.Read("LineReviews")(0) & "张图片"
            End If
            ' Numbering continues after the line's highest P_OrderId; when the line has no
            ' pictures, Max is NULL, its string is empty, Val gives 0, and the first new picture
            ' gets 1.
            n = Val(DbHelper.ExecuteScalar(CommandType.Text, "Select Max(P_OrderId) From [" & TablePrefix & "LinePic] Where P_L_Id = " & lineID).ToString)
            FileIds = ""
            Dim Preview As Short = 0
            Dim FileImg As System.Drawing.Image, FileWidth, FileHeight As Single, ThumbnailWidth As Single = Val(WebCache.Sys.Read("LineReviews")(4)), ThumbnailHeight As Single = Val(WebCache.Sys.Read("LineReviews")(5))
            For i As Short = 0 To ArrPic.Length - 1
                ' A picture is skipped unless a title field with the same index was posted.
                If ArrPic(i) <> "" AndAlso HttpContext.Current.Request.Form("R_Pic_Title_" & i) IsNot Nothing Then
                    PicTitle = FilterStr(HttpContext.Current.Request.Form("R_Pic_Title_" & i))
                    ' A name with no matching upload record under this RanNum and F_Dy=0 yields 0
                    ' and is skipped.
                    PicID = Val(DbHelper.ExecuteScalar(CommandType.Text, "Select F_ID From [" & TablePrefix & "UpFile] Where F_RanNum = '" & RanNum & "' And F_Dy=0 And F_Name='" & ArrPic(i) & "'").ToString)
                    If PicTitle <> "" AndAlso PicID > 0 Then
                        FileIds &= "," & PicID
                        n += 1
                        ' The image is opened only to read its size and is disposed at once, so
                        ' the file is not held open when MakeThumbnail writes to the same path.
                        FileImg = System.Drawing.Image.FromFile(HttpContext.Current.Server.MapPath(UpFolder & ArrPic(i)))
                        FileWidth = FileImg.Width
                        FileHeight = FileImg.Height
                        FileImg.Dispose()
                        Preview = 0
                        '生成缩略图，裁切后存储
                        If ThumbnailWidth * CInt(ThumbnailHeight) > 0 AndAlso FileWidth / FileHeight = ThumbnailWidth / ThumbnailHeight Then
                            Upload.MakeThumbnail(HttpContext.Current.Server.MapPath(UpFolder & ArrPic(i)), HttpContext.Current.Server.MapPath(UpFolder & ArrPic(i)), ThumbnailWidth, ThumbnailHeight)
                            Preview = 1
                        End If
                        DbHelper.ExecuteNonQuery("Insert Into [" & TablePrefix & "LinePic] (P_L_Id,P_UserId,P_O_Id,P_Pic,P_Title,P_OrderId,P_Preview) values (" & lineID & "," & UserID & "," & OId & ",'" & ArrPic(i) & "','" & PicTitle & "'," & n & "," & Preview & ")")
                    End If
                End If
            Next
            ' Deleting the consumed upload records means the lookup above will no longer find
            ' them; Substring(1) drops the leading comma.
            If FileIds <> "" Then DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "UpFile] Where F_ID in (" & FileIds.Substring(1) & ")")
            ArrPic = Nothing
        End If
        ' O_R_Count is the sum of the four ratings, so it ranges from 4 to 20. The impression is
        ' stored wrapped in commas.
        DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "LineOrder] Set O_R_Rating_0=" & Rating0 & ",O_R_Rating_1=" & Rating1 & ",O_R_Rating_2=" & Rating2 & ",O_R_Rating_3=" & Rating3 & ",O_R_Text ='" & RText & "',O_R_Impression ='," & RImpression & ",',O_Mark=4,O_R_Date=GetDate(),O_R_Count=" & Rating0 + Rating1 + Rating2 + Rating3 & " Where O_ID=" & OId)
        Return ""
    End Function

    ''' <summary>
    ''' Where is a bare condition without the keyword; an empty string counts every order.
    ''' </summary>
    Public Shared Function Count(ByVal Where As String) As Integer
        If Where <> "" Then Where = " Where " & Where
        Return Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select Count(O_ID) From [" & TablePrefix & "LineOrder]" & Where))
    End Function
    ''' <summary>
    ''' The order's mark is not checked here. Rows(0) assumes the order exists.
    ''' </summary>
    Public Shared Sub Mark(ByVal OID As Integer, ByVal R0 As UShort, ByVal R1 As UShort, ByVal R2 As UShort, ByVal R3 As UShort, ByVal RImpression As String, ByVal RText As String)
        Dim Odr As DataTable = LineOrder.GetData(OID, "O_LineID,O_UserId,O_Children,O_Adult,O_BonusCount")
        Dim toUserId As Integer = Odr.Rows(0)("O_UserId")
        Dim LineID As Integer = Odr.Rows(0)("O_LineID")
        ' The number of travellers, children plus adults, is added to the line's sales statistic.
        Dim OrderPersons As UShort = Odr.Rows(0)("O_Children") + Odr.Rows(0)("O_Adult")
        Dim OrderBonus As Integer = Odr.Rows(0)("O_BonusCount")
        Odr.Dispose()
        Dim RCount As UShort = R0 + R1 + R2 + R3
        Dim LineStr As String = "L_SalesStatistics=L_SalesStatistics+" & OrderPersons
        ' Settings 9 and 10 are thresholds on the rating sum. With 16 and 10, a sum of 18 is
        ' counted as HaoPing, 12 as ZhongPing, and 8 as ChaPing.
        If RCount >= Val(WebCache.Sys.Read("LineReviews")(9)) Then
            LineStr &= ",L_HaoPing=L_HaoPing+1"
        ElseIf RCount >= Val(WebCache.Sys.Read("LineReviews")(10)) Then
            LineStr &= ",L_ZhongPing=L_ZhongPing+1"
        Else
            LineStr &= ",L_ChaPing=L_ChaPing+1"
        End If
        DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "Line] Set " & LineStr & ",L_Reviewss=L_Reviewss+1 Where L_ID=" & LineID)

        '图片
        Dim UPicCount As UInteger, PicReader As SqlDataReader, PicIds As String = ""
        ' Pictures still at P_Mark 0 for this order are collected and deleted; only those at
        ' P_Mark 1 are counted toward the bonus.
        PicReader = Procedure.DataList("Select P_ID From [" & TablePrefix & "LinePic] Where P_Mark=0 And P_O_ID=" & OID, 0)
        While PicReader.Read
            PicIds &= "," & PicReader("P_ID")
        End While
        ' The reader is closed before the next queries run on the database.
        PicReader.Close()
        If PicIds <> "" Then LinePic.Del(PicIds.Substring(1))
        UPicCount = Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select Count(P_ID) From [" & TablePrefix & "LinePic] Where P_Mark=1 And P_O_ID=" & OID))
        Dim PointBonus As Integer
        ' Setting 3 gives the points per picture: 3 kept pictures at 5 points give 15. When there
        ' are none, PointBonus stays 0 and O_BonusCount is unchanged.
        If UPicCount > 0 AndAlso Val(WebCache.Sys.Read("LineReviews")(3)) > 0 Then
            PointBonus = UPicCount * Val(WebCache.Sys.Read("LineReviews")(3))
            '积分奖励记录
            DbHelper.ExecuteNonQuery("Insert into [" & TablePrefix & "BonusDetails] (B_UserId,B_Type,B_BonusCount) values (" & toUserId & ",5," & PointBonus & ")")
        End If
        '订单评价
        DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "LineOrder] Set O_R_Rating_0=" & R0 & ",O_R_Rating_1=" & R1 & ",O_R_Rating_2=" & R2 & ",O_R_Rating_3=" & R3 & ",O_R_Text ='" & RText & "',O_R_Impression ='" & RImpression & "',O_Mark=5,O_R_Count=" & RCount & ",O_R_Pics=" & UPicCount & ",O_BonusCount=O_BonusCount+" & PointBonus & ",O_R_PicBonusCount=" & PointBonus & " Where O_ID=" & OID)
        ' The order's own bonus gets a separate type 6 record. The user's U_Bonus is then raised
        ' once by the sum of both bonuses.
        If OrderBonus > 0 Then
            '积分奖励记录
            DbHelper.ExecuteNonQuery("Insert into [" & TablePrefix & "BonusDetails] (B_UserId,B_Type,B_BonusCount) values (" & toUserId & ",6," & OrderBonus & ")")
        End If
        '用户奖励
        If OrderBonus + PointBonus > 0 Then DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "User] Set U_Bonus=U_Bonus+" & OrderBonus + PointBonus & " Where U_ID=" & toUserId)
    End Sub
End Class
