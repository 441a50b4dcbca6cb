Imports System.Web
Imports BrisaVia.BLL.WebCache

''' <summary>
''' Shared review workflow for hotel orders. Add lets the customer submit a review, which moves the
''' order from O_Mark 3 to 4. Mark then finalizes that review, which moves the order to 5 and
''' applies the statistics and bonus points.
''' </summary>
Public Class HotelReviews
    ''' <summary>
    ''' Returns an empty string on success; otherwise it returns a message for the caller to show.
    ''' Every value is read from the current request's form, and the order must belong to the
    ''' session user.
    ''' </summary>
    Public Shared Function Add(ByVal OId As Integer) As String
        ' Val yields 0 for a missing or non-numeric field, so such a rating fails the 1 to 5 range
        ' check below.
        Dim R_Rating_0 As Integer = Val(HttpContext.Current.Request.Form("R_Rating_0"))
        Dim R_Rating_1 As Integer = Val(HttpContext.Current.Request.Form("R_Rating_1"))
        Dim R_Rating_2 As Integer = Val(HttpContext.Current.Request.Form("R_Rating_2"))
        Dim R_Rating_3 As Integer = Val(HttpContext.Current.Request.Form("R_Rating_3"))
        Dim R_Text As String = HttpContext.Current.Request.Form("R_Text").ToString
        ' The length is taken before filtering, so the limits apply to the text as the user typed
        ' it.
        Dim R_TextLen As Integer = R_Text.Length
        R_Text = StringExt.FilterStr(R_Text, False)
        Dim R_RanNum As String = StringExt.FilterStr(HttpContext.Current.Request.Form("R_RanNum"), False)
        ' Non-breaking-space entities are stripped from the impression after filtering.
        Dim R_Impression As String = StringExt.FilterStr(HttpContext.Current.Request.Form("R_Impression"), False).Replace("&nbsp;", "")
        If R_Rating_0 < 1 OrElse R_Rating_1 < 1 OrElse R_Rating_2 < 1 OrElse R_Rating_3 < 1 OrElse R_Rating_0 > 5 OrElse R_Rating_1 > 5 OrElse R_Rating_2 > 5 OrElse R_Rating_3 > 5 Then
            Return "非法提交"
        End If
        ' Settings entries 7 and 8 act as the minimum and maximum allowed raw text length.
        If R_TextLen < Val(Sys.Read("HotelReviews")(7)) OrElse R_TextLen > Val(Sys.Read("HotelReviews")(8)) Then
            Return "非法提交"
        End If
        ' R_RanNum ties the uploaded files to this submission; the picture lookup below matches on
        ' it.
        If R_RanNum = "" Then
            Return "非法提交"
        End If
        ' A missing session value gives 0, which cannot match a real order owner.
        Dim UserID As Integer = Val(StringExt.GetSession("UserID"))
        Dim dt As DataTable = HotelOrder.GetData(OId, "O_HotelID,O_UserId,O_Arrivelatetime,O_Mark")
        ' Only the order's owner may review, and only while O_Mark is 3. Add later sets O_Mark to
        ' 4, so a second submission is rejected here.
        If dt.Rows.Count = 0 OrElse dt.Rows(0)("O_UserId") <> UserID OrElse dt.Rows(0)("O_Mark") <> 3 Then
            dt.Dispose()
            Return "非法提交"
        End If
        Dim HId As Integer = dt.Rows(0)("O_HotelID")
        dt.Dispose()
        Dim R_Pic As String = StringExt.FilterStr(HttpContext.Current.Request.Form("R_Pic"), False)
        If R_Pic <> "" Then
            Dim Pics() As String = R_Pic.Split(","c)
            ' Settings entry 0 caps the picture count. The split counts empty entries too, so
            ' "a.jpg,,b.jpg" counts as three.
            If Pics.Length > Val(Sys.Read("HotelReviews")(0)) Then
                Pics = Nothing
                Return "最多上传" & Sys.Read("HotelReviews")(0) & "张图片"
            End If
            Dim FId, OrderId As Integer
            Dim CPreview As Short
            Dim PicTitle, FIDs, sql As String
            ' An empty table gives DBNull, whose ToString is "", so Val gives 0. New pictures then
            ' continue numbering after the hotel's highest P_OrderId. For example, with an
            ' existing maximum of 7, two pictures get 8 and 9.
            OrderId = Val(DbHelpers.DbHelper.ExecuteScalar(CommandType.Text, "Select Max(P_OrderId) From [" & StringExt.TablePrefix & "HotelPic] Where P_H_Id = " & HId).ToString)
            FIDs = ""
            CPreview = 0
            Dim ThumbnailWidth As Single = Val(Sys.Read("HotelReviews")(4))
            Dim ThumbnailHeight As Single = Val(Sys.Read("HotelReviews")(5))
            Dim PicImg As Drawing.Image
            Dim PicW, PicH As Single
            ' k indexes the comma-split list, and title field R_Pic_Title_k belongs to entry k.
            ' Empty entries keep their index but are skipped.
            For k As Short = 0 To Pics.Length - 1
                If Pics(k) <> "" Then
                    If HttpContext.Current.Request.Form("R_Pic_Title_" & k) IsNot Nothing Then
                        PicTitle = StringExt.FilterStr(HttpContext.Current.Request.Form("R_Pic_Title_" & k), False)
                        ' The file must be an upload registered under this submission's R_RanNum
                        ' with F_Dy 0; otherwise FId is 0 and the picture is ignored.
                        FId = Val(DbHelpers.DbHelper.ExecuteScalar(CommandType.Text, "Select F_ID From [" & StringExt.TablePrefix & "UpFile] Where F_RanNum = @RanNum And F_Dy=0 And F_Name=@Pic", New SqlClient.SqlParameter("@RanNum", R_RanNum), New SqlClient.SqlParameter("@Pic", Pics(k))).ToString)
                        If PicTitle <> "" AndAlso FId > 0 Then
                            FIDs &= "," & FId
                            OrderId += 1
                            ' Only the size is needed here. The image is disposed right away so
                            ' the file is no longer held open before it may be overwritten below.
                            PicImg = Drawing.Image.FromFile(HttpContext.Current.Server.MapPath(StringExt.UpFolder & Pics(k)))
                            PicW = PicImg.Width : PicH = PicImg.Height
                            PicImg.Dispose()
                            CPreview = 0
                            ' A zero thumbnail width or height disables thumbnailing, and CPreview
                            ' stays 0.
                            If ThumbnailWidth * CInt(ThumbnailHeight) > 0 Then
                                ' Only an exact aspect-ratio match is resized. For example,
                                ' 800x600 against a 400x300 setting gives 1.333 on both sides, so
                                ' the file is overwritten in place and marked as a preview. Any
                                ' other ratio keeps the original.
                                If (PicW / PicH) = (ThumbnailWidth / ThumbnailHeight) Then
                                    Upload.MakeThumbnail(HttpContext.Current.Server.MapPath(StringExt.UpFolder & Pics(k)), HttpContext.Current.Server.MapPath(StringExt.UpFolder & Pics(k)), CInt(ThumbnailWidth), CInt(ThumbnailHeight))
                                    CPreview = 1
                                End If
                            End If
                            sql = "Insert Into [" & StringExt.TablePrefix & "HotelPic] (P_H_Id,P_UserId,P_O_Id,P_Pic,P_Title,P_OrderId,P_Preview) values (" & _
                                              HId & "," & UserID & "," & OId & ",@Pic,@Title," & OrderId & "," & CPreview & ")"
                            DbHelpers.DbHelper.ExecuteNonQuery(sql, New SqlClient.SqlParameter("@Pic", Pics(k)), New SqlClient.SqlParameter("@Title", PicTitle))
                        End If
                    End If
                End If
            Next
            ' FIDs starts with a comma, for example ",12,15", so Substring(1) leaves "12,15". The
            ' matched upload records are removed in one statement.
            If FIDs <> "" Then
                sql = "Delete From [" & StringExt.TablePrefix & "UpFile] Where F_ID in (" & FIDs.Substring(1) & ")"
                DbHelpers.DbHelper.ExecuteNonQuery(sql)
            End If
            Pics = Nothing
        End If
        ' In VB, + binds tighter than &, so O_R_Count is the numeric sum (4 to 20) rather than
        ' concatenated digits. The impression is stored wrapped in commas, for example ",quiet,".
        DbHelpers.DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "HotelOrder] Set O_R_Rating_0=" & R_Rating_0 & _
                                                        ",O_R_Rating_1=" & R_Rating_1 & _
                                                        ",O_R_Rating_2=" & R_Rating_2 & _
                                                        ",O_R_Rating_3=" & R_Rating_3 & _
                                                        ",O_R_Text =@Text" & _
                                                        ",O_R_Impression =@Impression,O_Mark=4,O_R_Date=GetDate()" & _
                                                        ",O_R_Count=" & R_Rating_0 + R_Rating_1 + R_Rating_2 + R_Rating_3 & _
                                                        " Where O_ID=" & OId, New SqlClient.SqlParameter("@Text", R_Text), New SqlClient.SqlParameter("@Impression", "," & R_Impression & ","))
        Return ""
    End Function
    ''' <summary>
    ''' Where is a raw condition without the keyword. An empty string counts every HotelOrder row.
    ''' </summary>
    Public Shared Function Count(ByVal Where As String) As Integer
        If Where <> "" Then
            Where = " Where " & Where
        End If
        Count = Convert.ToInt32(DbHelpers.DbHelper.ExecuteScalar(CommandType.Text, "Select Count(O_ID) From [" & StringExt.TablePrefix & "HotelOrder]" & Where))
    End Function
    ''' <summary>
    ''' Expects the order row to exist. It applies the review's effects to the hotel, room,
    ''' pictures, bonus points and user balance, and stores the given ratings.
    ''' </summary>
    Public Shared Sub Mark(ByVal OID As UInteger, ByVal R0 As UShort, ByVal R1 As UShort, ByVal R2 As UShort, ByVal R3 As UShort, ByVal RImpression As String, ByVal RText As String)
        Dim dt As DataTable = HotelOrder.GetData(CInt(OID), "O_HotelID,O_UserId,O_RoomID,O_Rooms,O_BonusCount")
        Dim UserId As UInteger = dt.Rows(0)("O_UserId")
        Dim HotelId As UInteger = dt.Rows(0)("O_HotelID")
        Dim RoomId As UInteger = dt.Rows(0)("O_RoomId")
        Dim R_Rooms As UShort = dt.Rows(0)("O_Rooms")
        Dim BonusCount As UInteger = dt.Rows(0)("O_BonusCount")
        dt.Dispose()
        ' SumCout holds the four ratings' total, which is compared against settings entries 9 and
        ' 10.
        Dim SumCout As UShort = R0 + R1 + R2 + R3
        Dim sql As String = "H_SalesStatistics=H_SalesStatistics+" & R_Rooms
        ' Entry 9 is the higher threshold and entry 10 the lower one. For example, with 16 and 10,
        ' ratings 4, 4, 4, 3 sum to 15, so H_ZhongPing is incremented.
        If SumCout >= Val(Sys.Read("HotelReviews")(9)) Then
            sql &= ",H_HaoPing=H_HaoPing+1"
        ElseIf SumCout >= Val(Sys.Read("HotelReviews")(10)) Then
            sql &= ",H_ZhongPing=H_ZhongPing+1"
        Else
            sql &= ",H_ChaPing=H_ChaPing+1"
        End If
        ' The hotel's sales figure grows by the order's room count, and H_Reviewss grows by one
        ' per call.
        DbHelpers.DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Hotel] Set " & sql & ",H_Reviewss=H_Reviewss+1 Where H_ID=" & HotelId)
        DbHelpers.DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Room] Set R_SalesStatistics=R_SalesStatistics+" & R_Rooms & " Where R_ID=" & RoomId)
        Dim dr As SqlClient.SqlDataReader
        Dim PicIds As String = ""
        ' Pictures of this order still at P_Mark 0 are collected and passed to HotelPic.Del as a
        ' comma list. Only P_Mark 1 pictures are counted afterwards.
        dr = Procedure.DataList("Select P_ID From [" & StringExt.TablePrefix & "HotelPic] Where P_Mark=0 And P_O_ID=" & OID, 0)
        Do While dr.Read
            PicIds &= "," & dr("P_ID")
        Loop
        dr.Close()
        If PicIds <> "" Then
            HotelPic.Del(PicIds.Substring(1))
        End If
        ' Settings entry 3 is the bonus per picture. For example, 3 pictures at 5 points give
        ' BonusPic 15, recorded as bonus type 1. With no pictures, BonusPic stays 0.
        Dim PicNum As UInteger = Convert.ToInt32(DbHelpers.DbHelper.ExecuteScalar(CommandType.Text, "Select Count(P_ID) From [" & StringExt.TablePrefix & "HotelPic] Where P_Mark=1 And P_O_ID=" & OID))
        Dim BonusPic As Integer
        If PicNum > 0 Then
            If Val(Sys.Read("HotelReviews")(3)) > 0 Then
                BonusPic = PicNum * Val(Sys.Read("HotelReviews")(3))
                DbHelpers.DbHelper.ExecuteNonQuery("Insert into [" & StringExt.TablePrefix & "BonusDetails] (B_UserId,B_Type,B_BonusCount) values (" & UserId & ",1," & BonusPic & ")")
            End If
        End If
        ' Sets O_Mark to 5. The text fields are embedded as quoted literals through SqlLiteral,
        ' and the order's O_BonusCount grows by the picture bonus.
        DbHelpers.DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "HotelOrder] Set O_R_Rating_0=" & R0 & _
                                                        ",O_R_Rating_1=" & R1 & _
                                                        ",O_R_Rating_2=" & R2 & _
                                                        ",O_R_Rating_3=" & R3 & _
                                                        ",O_R_Text ='" & SqlLiteral(RText) & "',O_R_Impression ='" & SqlLiteral(RImpression) & "',O_Mark=5,O_R_Count=" & SumCout & ",O_R_Pics=" & PicNum & ",O_BonusCount=O_BonusCount+" & BonusPic & ",O_R_PicBonusCount=" & BonusPic & _
                                                        " Where O_ID=" & OID)
        ' BonusCount was read before the update above, so it excludes the picture bonus; it is
        ' recorded separately as type 2.
        If BonusCount > 0 Then
            DbHelpers.DbHelper.ExecuteNonQuery("Insert into [" & StringExt.TablePrefix & "BonusDetails] (B_UserId,B_Type,B_BonusCount) values (" & UserId & ",2," & BonusCount & ")")
        End If
        ' + evaluates before &, so the user gains the combined total. For example, 20 + 15 gives
        ' 35.
        If BonusCount + BonusPic > 0 Then
            DbHelpers.DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "User] Set U_Bonus=U_Bonus+" & BonusCount + BonusPic & " Where U_ID=" & UserId)
        End If
    End Sub
    ''' <summary>
    ''' Doubles single quotes for use inside a quoted literal, for example O'Neil becomes O''Neil;
    ''' Nothing becomes an empty string.
    ''' </summary>
    Private Shared Function SqlLiteral(ByVal Value As String) As String
        If Value Is Nothing Then
            Return ""
        End If
        Return Value.Replace("'", "''")
    End Function
End Class
