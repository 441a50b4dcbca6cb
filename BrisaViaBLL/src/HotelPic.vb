' Manages a hotel's picture rows in the HotelPic table and the image files behind them, reading
' most inputs straight from the current HTTP request. Add turns uploads recorded in the UpFile
' table into picture rows, numbering them after the hotel's current highest P_OrderId and calling
' AddShuiYin to make resized, watermarked copies. Edit and Del keep each hotel's order numbers
' contiguous by swapping a row with a sibling or by shifting the later siblings. SetDefault copies
' one picture's path into the hotel row and leaves only that picture flagged as default. Del's
' lookup skips default pictures, so their files are left in place.
Imports System.Data.SqlClient
Imports System.Data.OleDb

''' <summary>
''' 酒店图片处理类
''' </summary>
Public Class HotelPic
    ''' <summary>
    ''' 添加记录
    ''' </summary>
    ''' <param name="HotelId">酒店ID</param>
    Public Shared Sub Add(ByVal HotelId As Integer)
        ' ranNum ties this form post to the UpFile rows written during upload; only files recorded
        ' under the same value with F_Dy=0 are accepted below.
        Dim ranNum As String = StringExt.FilterStr(System.Web.HttpContext.Current.Request.Form("P_RanNum"), False)
        Dim UPs As Integer = Val(System.Web.HttpContext.Current.Request.Form("P_UPs"))
        ' P_UPs is the number of posted P_Pic_n/P_Title_n field pairs; zero or a non-numeric value
        ' means there is nothing to add.
        If UPs = 0 Then Exit Sub
        Dim pic, title As String
        ' Max returns NULL for a hotel with no pictures, which becomes an empty string and Val
        ' gives 0, so the first picture gets order 1. Example: existing orders 1 to 3 give Id 3,
        ' and two accepted pictures then get 4 and 5.
        Dim Id As Integer = Val(DbHelpers.DbHelper.ExecuteScalar(CommandType.Text, "Select Max(P_OrderId) From [" & StringExt.TablePrefix & "HotelPic] Where P_H_Id=" & HotelId).ToString)
        Dim sql As String
        Dim i As Short
        For i = 0 To UPs - 1
            pic = StringExt.FilterStr(System.Web.HttpContext.Current.Request.Form("P_Pic_" & i), False)
            title = StringExt.FilterStr(System.Web.HttpContext.Current.Request.Form("P_Title_" & i), False)
            ' A pair with an empty picture or an empty title is skipped and does not use up an
            ' order number.
            If pic <> "" AndAlso title <> "" Then
                ' Only a picture that has a matching upload record becomes a row, so a posted name
                ' that was never uploaded is ignored.
                If Val(DbHelpers.DbHelper.ExecuteScalar(CommandType.Text, "Select F_ID From [" & StringExt.TablePrefix & "UpFile] Where F_Dy=0 And F_RanNum='" & If(ranNum, "").Replace("'", "''") & "' And F_Name='" & pic.Replace("'", "''") & "'").ToString) > 0 Then
                    Id += 1
                    ' AddShuiYin runs while the SQL string is built, so the thumbnails exist
                    ' before the insert, and the count it returns is stored in P_Preview.
                    sql = "Insert Into [" & StringExt.TablePrefix & "HotelPic] (P_H_Id,P_UserId,P_Pic,P_Title,P_Mark,P_OrderId,P_Preview) values (" & HotelId & ",1,'" & pic.Replace("'", "''") & "','" & title.Replace("'", "''") & "',1," & Id & "," & AddShuiYin(pic) & ")"
                    DbHelpers.DbHelper.ExecuteNonQuery(sql)
                    ' Removing the upload record after the insert means the same upload cannot be
                    ' added a second time.
                    sql = "Delete From [" & StringExt.TablePrefix & "UpFile] Where F_Dy=0 And F_RanNum='" & If(ranNum, "").Replace("'", "''") & "' And F_Name='" & pic.Replace("'", "''") & "'"
                    DbHelpers.DbHelper.ExecuteNonQuery(sql)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' 获取记录总数
    ''' </summary>
    ''' <param name="Where">筛选条件</param>
    Public Shared Function Count(ByVal Where As String) As Integer
        ' Where is a raw SQL condition supplied without the keyword; an empty string counts every
        ' picture.
        If Where <> "" Then
            Where = "Where " & Where
        End If
        Return Convert.ToInt32(DbHelpers.DbHelper.ExecuteScalar(CommandType.Text, "Select Count(P_ID) From [" & StringExt.TablePrefix & "HotelPic] " & Where))
    End Function
    ''' <summary>
    ''' 修改记录
    ''' </summary>
    Public Shared Sub Edit()
        Dim Id As Integer = Val(System.Web.HttpContext.Current.Request.Form("P_ID"))
        Dim Title As String = StringExt.FilterStr(System.Web.HttpContext.Current.Request.Form("P_Title"), False).Replace("&nbsp;", "")
        Dim OrderId As Integer = Val(System.Web.HttpContext.Current.Request.Form("P_OrderId"))
        If OrderId > 0 AndAlso Id > 0 AndAlso Title <> "" Then
            Dim tb As DataTable = DbHelpers.DbHelper.ExecuteDataset("Select P_OrderId,P_Title,P_H_Id From [" & StringExt.TablePrefix & "HotelPic] Where P_ID=" & Id).Tables(0)
            If tb.Rows.Count > 0 Then
                ' When the order changes, the sibling of the same hotel that holds the target
                ' order takes the old one, so the two rows swap. Example: moving the picture at 2
                ' to 5 sets the picture at 5 to 2.
                If tb.Rows(0).Item("P_OrderId") <> OrderId Then DbHelpers.DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "HotelPic] Set P_OrderId=" & tb.Rows(0).Item("P_OrderId") & " Where P_H_Id=" & tb.Rows(0).Item("P_H_Id") & " And P_OrderId=" & OrderId)
                DbHelpers.DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "HotelPic] Set P_Title='" & Title.Replace("'", "''") & "',P_OrderId=" & OrderId & " Where P_ID=" & Id)
            End If
            tb.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' 设置某图片为酒店缩略图
    ''' </summary>
    Public Shared Sub SetDefault()
        Dim P_Id As Integer = Val(System.Web.HttpContext.Current.Request.QueryString("P_ID"))
        Dim tb As DataTable = GetData(P_Id, "P_H_ID,P_Pic")
        ' An unknown id leaves the hotel row and all default flags unchanged.
        If tb.Rows.Count = 0 Then tb.Clear() : Exit Sub
        Dim H_ID As Integer = tb.Rows(0).Item("P_H_ID")
        DbHelpers.DbHelper.ExecuteNonQuery("UpDate [" + StringExt.TablePrefix + "Hotel] Set H_PreviewPic='" & tb.Rows(0).Item("P_Pic").ToString().Replace("'", "''") & "' Where H_ID=" & H_ID)
        tb.Clear()
        ' Clearing the flag on all of the hotel's pictures before setting the chosen one leaves it
        ' the only default.
        DbHelpers.DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "HotelPic] Set P_Default=0 Where P_H_ID=" & H_ID)
        DbHelpers.DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "HotelPic] Set P_Default=1 Where P_ID=" & P_Id)
    End Sub
    ''' <summary>
    ''' 删除记录
    ''' </summary>
    ''' <param name="PID">图片编号，多个用,格开，删除多个时不处理是否为默认图片</param>
    Public Shared Sub Del(Optional ByVal PID As String = "")
        ' PID is a comma-separated list; spaces are dropped, and entries that Val reads as zero or
        ' less are ignored.
        PID = PID.Replace(" ", "")
        Dim strarr() As String = Split(PID, ",")
        Dim tb As DataTable
        Dim P_ID, H_Id, OrderId, i As Integer
        Dim Pic As String = ""
        Dim sb As New System.Text.StringBuilder()
        For i = 0 To UBound(strarr)
            P_ID = Val(strarr(i))
            If P_ID > 0 Then
                H_Id = 0
                ' Because of the P_Default=0 filter, a default picture returns no row, so its
                ' files stay and no orders shift. Its id is still collected below, so the final
                ' Delete removes its row.
                tb = DbHelpers.DbHelper.ExecuteDataset("Select P_Pic,P_OrderId,P_H_Id From [" & StringExt.TablePrefix & "HotelPic] Where P_Default=0 And P_ID=" & P_ID).Tables(0)
                If tb.Rows.Count > 0 Then
                    Pic = System.Web.HttpContext.Current.Server.MapPath(StringExt.UpFolder & tb.Rows(0).Item("P_Pic"))
                    H_Id = tb.Rows(0).Item("P_H_Id")
                    OrderId = tb.Rows(0).Item("P_OrderId")
                End If
                tb.Dispose()
                If H_Id > 0 Then
                    If IO.File.Exists(Pic) Then System.IO.File.Delete(Pic)
                    ' Besides the main file, the names FormatPic builds with the suffix letters a
                    ' to k are deleted when they exist; AddShuiYin writes lettered copies.
                    For N As Short = 0 To 10
                        If IO.File.Exists(StringExt.FormatPic(Pic, Chr(97 + N))) Then System.IO.File.Delete(StringExt.FormatPic(Pic, Chr(97 + N)))
                    Next
                    ' Later pictures of the same hotel move up one place, so the orders stay
                    ' contiguous. Example: deleting order 2 from 1 to 4 leaves 1 to 3.
                    DbHelpers.DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "HotelPic] Set P_OrderId=P_OrderId-1 Where P_OrderId>" & OrderId & " And P_H_Id=" & H_Id)
                End If
                sb.Append(",").Append(P_ID)
            End If
        Next
        strarr = Nothing
        ' All collected ids are removed by a single Delete with an IN list, after the leading
        ' comma from the first Append is stripped.
        If sb.ToString() <> "" Then
            sb.Remove(0, 1)
            DbHelpers.DbHelper.ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "HotelPic] Where P_ID in (" & sb.ToString & ")")
        End If
        sb = Nothing
    End Sub
    ''' <summary>
    ''' 按编号获取一行数据
    ''' </summary>
    ''' <param name="PId">图片编号，如果为0则获取全部</param>
    ''' <param name="ReturnFields">返回列表</param>
    Public Shared Function GetData(ByVal PId As Integer, Optional ByVal ReturnFields As String = "") As DataTable
        ' An empty field list selects every column. The table holds the rows whose P_ID equals
        ' PId, and callers read Rows(0).
        If ReturnFields = "" Then ReturnFields = "*"
        Return DbHelpers.DbHelper.ExecuteDataset("SELECT " & ReturnFields & " FROM [" & StringExt.TablePrefix & "HotelPic] WHERE P_ID=" & PId).Tables(0)
    End Function
    ''' <summary>
    ''' 批量添加水印
    ''' </summary>
    ''' <param name="Pic">源图片地址</param>
    Public Shared Function AddShuiYin(ByVal Pic As String) As Integer
        ' Item 6 of the cached settings is a "|"-separated list of percentages. Items 4 and 5 are
        ' the base width and height.
        Dim thumb() As String = WebCache.Sys.Read("HotelReviews")(6).ToString.Split("|"c)
        Dim ShowWidth As Short = Val(WebCache.Sys.Read("HotelReviews")(4))
        Dim ShowHeight As Short = Val(WebCache.Sys.Read("HotelReviews")(5))
        ' webpath is the physical upload folder, and Pic is a path relative to it with forward
        ' slashes.
        Dim webpath As String = System.Web.HttpContext.Current.Server.MapPath(StringExt.UpFolder)
        Dim sPic As String
        Dim Num As Short = 1
        For i As Short = 0 To thumb.Length - 1
            ' Entries that are zero, negative or not numbers produce no thumbnail and use up no
            ' letter.
            If Val(thumb(i)) > 0 Then
                Num += 1
                ' Num is 2 at the first thumbnail, so Chr(95 + Num) gives "a", then "b" for the
                ' next. The letter follows a backslash in place of every "/", so "h/p.jpg" becomes
                ' "h\ap.jpg".
                sPic = webpath & Pic.Replace("/", "\" & Chr(95 + Num))
                ' Sizes are percentages of the base: width 600 at 50 gives 300.
                Upload.MakeThumbnail(webpath & Pic.Replace("/", "\"), sPic, ShowWidth * Val(thumb(i)) / 100, ShowHeight * Val(thumb(i)) / 100)
                Upload.AddShuiYinPic(sPic)
                ' The loop stops once Num passes 10, so at most ten thumbnails, lettered a to j,
                ' are made.
                If Num > 10 Then Exit For
            End If
        Next
        ' The original is watermarked after all of its thumbnails have been cut from it.
        Upload.AddShuiYinPic(webpath & Pic)
        ' Returns one more than the number of thumbnails made; Add stores this value in P_Preview.
        Return Num
    End Function
End Class
