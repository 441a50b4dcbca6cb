Imports System.Web
Imports BrisaVia.DbHelpers
''' -----------------------------------------------------------------------------
''' Project	 : BrisaVia.BLL
''' Class	 : LinePic
''' 
''' -----------------------------------------------------------------------------
Public Class LinePic
    ''' <summary>
    ''' Reads the upload batch number and the row count P_UPs from the posted form, and does nothing
    ''' when the count is zero. Each row i supplies P_Pic_i and P_Title_i. A row is stored only when
    ''' both values are non-empty and a matching UpFile record (F_Dy=0, same batch number and file
    ''' name) exists.
    ''' </summary>
    Public Shared Sub Add(ByVal LineId As Integer)
        Dim RanNum As String = DbHelpers.StringExt.FilterStr(HttpContext.Current.Request.Form("P_RanNum"), False)'要绑定的上传文件的随机编号
        Dim UPs As Integer = Val(HttpContext.Current.Request.Form("P_UPs"))
        If UPs = 0 Then Exit Sub
        Dim I As Short
        Dim P_Pic As String
        Dim P_Title As String
        ' Order numbers continue after the line's current maximum, and Val turns an empty result
        ' into 0, so the first picture gets 1. For example, with a maximum of 3 and two valid
        ' rows, the new pictures get 4 and 5.
        Dim OrderId As Integer = Val(DbHelper.ExecuteScalar(CommandType.Text, "Select Max(P_OrderId) From [" & StringExt.TablePrefix & "LinePic] Where P_L_Id=" & LineId).ToString)
        For I = 0 To UPs - 1
            P_Pic = DbHelpers.StringExt.FilterStr(HttpContext.Current.Request.Form("P_Pic_" & I), False)
            P_Title = DbHelpers.StringExt.FilterStr(HttpContext.Current.Request.Form("P_Title_" & I), False)
            If P_Pic <> "" AndAlso P_Title <> "" Then
                ' A row without its UpFile record is skipped and does not use up an order number.
                If Val(DbHelper.ExecuteScalar(CommandType.Text, "Select F_ID From [" + StringExt.TablePrefix + "UpFile] Where F_Dy=0 And F_RanNum='" & RanNum & "' And F_Name='" & P_Pic & "'").ToString) > 0 Then
                    OrderId = OrderId + 1
                    ' OrderId only advances for rows that are inserted, so the new numbers stay
                    ' consecutive. P_Preview is given the return value of AddShuiYin, which makes
                    ' the thumbnails before the row is written.
                    DbHelper.ExecuteNonQuery("Insert Into [" & StringExt.TablePrefix & "LinePic] (P_L_Id,P_UserId,P_Pic,P_Title,P_Mark,P_OrderId,P_Preview) values (" & LineId & ",1,'" & P_Pic & "','" & P_Title & "',1," & OrderId & "," & AddShuiYin(P_Pic) & ")")
                    ' Removing the UpFile record after the insert means a later call with the same
                    ' batch number no longer finds it, so that file is not inserted a second time.
                    DbHelper.ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "UpFile] Where F_Dy=0 And F_RanNum='" & RanNum & "' And F_Name='" & P_Pic & "'")
                End If
            End If
        Next 
    End Sub
    ''' <summary>
    ''' Where is condition text without the keyword; an empty string counts every row of LinePic.
    ''' </summary>
    Public Shared Function Count(ByVal Where As String) As Integer
        If Where <> "" Then Where = "Where " & Where
        Return Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select Count(P_ID) From [" & StringExt.TablePrefix & "LinePic] " & Where))
    End Function
    ''' <summary>
    ''' Changes a picture's title and position from the form. When the requested order number
    ''' differs from the current one, the picture in the same line that holds it is given the old
    ''' number, so the two swap places.
    ''' </summary>
    Public Shared Sub Edit()
        Dim P_ID As Integer = Val(HttpContext.Current.Request.Form("P_ID"))
        ' The "&nbsp;" text is removed after filtering, so a title made only of it becomes empty
        ' and the check below skips the edit.
        Dim P_Title As String = DbHelpers.StringExt.FilterStr(HttpContext.Current.Request.Form("P_Title"), False).Replace("&nbsp;", "")
        Dim P_OrderId As Integer = Val(HttpContext.Current.Request.Form("P_OrderId"))

        If P_OrderId > 0 AndAlso P_ID > 0 AndAlso P_Title <> "" Then
            Dim P As DataTable = DbHelper.ExecuteDataset("Select P_OrderId,P_Title,P_L_Id From [" & StringExt.TablePrefix & "LinePic] Where P_ID=" & P_ID).Tables(0)
            If P.Rows.Count > 0 Then
                ' Example: moving a picture from 2 to 5 first sets the picture at 5 to 2, then
                ' this one to 5. If no picture holds 5, only this one changes.
                If P.Rows(0)("P_OrderId") <> P_OrderId Then
                    Dim ID As Integer = Val(DbHelper.ExecuteScalar(CommandType.Text, "Select P_Id From [" & StringExt.TablePrefix & "LinePic] Where P_OrderID=" & P_OrderId & " And P_L_Id=" & P.Rows(0)("P_L_Id")).ToString)
                    If ID > 0 Then DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "LinePic] Set P_OrderId=" & P.Rows(0)("P_OrderId") & " Where P_ID=" & ID)
                End If
                DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "LinePic] Set P_Title='" & P_Title & "',P_OrderId=" & P_OrderId & " Where P_ID=" & P_ID)
            End If
            P.Dispose()
        End If
    End Sub
    '设为首页预览
    Public Shared Sub SetDefault()
        ' Copies the chosen picture's P_Pic into the line's L_PreviewPic. It then clears P_Default
        ' on every picture of that line before setting it on this one, so only this picture stays
        ' flagged. An unknown ID exits with no change.
        Dim P_ID As Integer = Val(HttpContext.Current.Request.QueryString("P_ID"))
        Dim P_L_ID As Integer
        Dim P As DataTable = GetData(P_ID,"P_L_ID,P_Pic")
        If P.Rows.Count = 0 Then
            P.Clear()
            Exit Sub
        End If
        P_L_ID = P.Rows(0)("P_L_ID")
        DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Line] Set L_PreviewPic='" & P.Rows(0)("P_Pic") & "' Where L_ID=" & P_L_ID)
        P.Clear()
        DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "LinePic] Set P_Default=0 Where P_L_ID=" & P_L_ID)
        DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "LinePic] Set P_Default=1 Where P_ID=" & P_ID)
    End Sub
    ''' <summary>
    ''' PID is a comma-separated ID list; spaces are stripped, and entries that Val turns into 0 or
    ''' less are ignored.
    ''' </summary>
    Public Shared Sub Del(ByVal PID As String)
        PID = PID.Replace(" ", "")
        Dim P_L_Id As Integer
        Dim P_OrderId As Integer
        Dim ID() As String=Split(PID,",")
        Dim I As Integer
        Dim PNum As Integer
        Dim P As DataTable
        Dim sb As New System.Text.StringBuilder()
        Dim Path_Pic As String = ""
        Dim st As Short
        For I = 0 To UBound(ID)
            PNum = Val(ID(I))
            If PNum > 0 Then
                ' Reset for each ID so that a row not found here does not reuse the previous ID's
                ' line and order.
                P_L_Id = 0
                ' The current preview picture (P_Default=1) is not matched here, so its files are
                ' kept and no orders shift. Its ID is still added to sb below and goes into the
                ' final Delete.
                P = DbHelper.ExecuteDataset("Select P_Pic,P_OrderId,P_L_Id From [" & StringExt.TablePrefix & "LinePic] Where P_Default=0 And P_ID=" & PNum).Tables(0)
                If P.Rows.Count > 0 Then
                    Path_Pic = HttpContext.Current.Server.MapPath(StringExt.UpFolder & P.Rows(0)("P_Pic"))
                    P_L_Id = P.Rows(0)("P_L_Id")
                    P_OrderId = P.Rows(0)("P_OrderId")
                End If
                P.Dispose()
                If P_L_Id > 0 Then
                    If System.IO.File.Exists(Path_Pic) Then System.IO.File.Delete(Path_Pic)
                    ' Also deletes the variants FormatPic builds with the eleven suffix letters a
                    ' to k, when they exist.
                    For st = 0 To 10
                        If System.IO.File.Exists(StringExt.FormatPic(Path_Pic,Chr(97 + st))) Then System.IO.File.Delete( StringExt.FormatPic(Path_Pic,Chr(97 + st)) ) 
                    Next
                    ' Pictures after the removed one in the same line move up by one; deleting
                    ' order 2 of 1..4 turns 3 and 4 into 2 and 3.
                    DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "LinePic] Set P_OrderId=P_OrderId-1 Where P_OrderId>" & P_OrderId & " And P_L_Id=" & P_L_Id)
                End If
                ' Collects every positive ID as ",5,8"; the leading comma is removed before a
                ' single Delete with IN.
                sb.Append(",").Append(PNum)
            End If	
        Next
        ID = Nothing
        If sb.ToString <> "" Then
            sb.Remove(0, 1)
            DbHelper.ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "LinePic] Where P_ID in (" & sb.ToString & ")")
        End If
        sb = Nothing
    End Sub
    '获取指定照片的数据
    Public Shared Function GetData(ByVal PId As Integer, Optional ReturnFields As String = "") As DataTable
        If ReturnFields = "" Then ReturnFields = "*"
        Return DbHelper.ExecuteDataset("SELECT " & ReturnFields & " FROM [" & StringExt.TablePrefix & "LinePic] WHERE P_ID=" & PId).Tables(0)
    End Function
    
    '给照片批量加水印
    Public Shared Function AddShuiYin(ByVal Pic As String) As Integer
        Dim Num,Width, Height As Short'源图片的大小
        Dim Path_Pic As String  '保存的路径
        Dim Path_Upload As String
        
        ' Entry 6 of the cached LineReviews settings is a pipe-separated list of percentages, and
        ' entries 4 and 5 give the base width and height.
        Dim ImgSet() As String = WebCache.Sys.Read("LineReviews")(6).ToString.Split("|") '获取限制上传大小
        Width = Val(WebCache.Sys.Read("LineReviews")(4))
        Height = Val(WebCache.Sys.Read("LineReviews")(5)) '图片限制的大小没有必要写入到缓存，
        
        Path_Pic = HttpContext.Current.Server.MapPath(StringExt.UpFolder)
        ' Num counts the original plus each thumbnail made; the first thumbnail uses Chr(97), the
        ' letter a. For example, "50|0|25" makes thumbnails at 50% and 25% with letters a and b
        ' and returns 3.
        Num=1
        Dim I As Short
        For I = 0 To ImgSet.Length - 1
            If Val(ImgSet(I)) > 0 Then
                Num=Num+1
                ' The letter is inserted after every slash in Pic, so "dir/x.jpg" becomes
                ' "dir\ax.jpg" under the upload folder.
                Path_Upload = Path_Pic & Pic.Replace("/", "\" & Chr(95 + Num))
                ' Sizes are percentages of the configured base; a width of 800 at 50 gives 400.
                Upload.MakeThumbnail(Path_Pic & Pic.Replace("/", "\"), Path_Upload, Width * Val(ImgSet(I)) / 100, Height * Val(ImgSet(I)) / 100)
                Upload.AddShuiYinPic(Path_Upload)
                ' Stops once ten thumbnails have been made.
                If Num>10 Then Exit For
            End If
        Next
        Upload.AddShuiYinPic( Path_Pic & Pic)
        ' Add stores this count in P_Preview.
        Return Num
    End Function
End Class
