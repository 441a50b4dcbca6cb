Imports BrisaVia.DbHelpers
Imports System.IO
Imports System.Data
Imports System.Text
Imports System.Web
''' <summary>
''' Stores, reorders, flags and deletes the picture rows of a scenery record, building every SQL
''' statement by string concatenation against the prefixed SceneryPic table. Add turns form fields
''' from an upload page into rows, but only for files still registered in the UpFile table under the
''' posted batch number; it then calls AddShuiYin to make scaled, watermarked copies. Edit and Del
''' keep each scenery's P_OrderId values gap-free by swapping or shifting them. SetDefault keeps a
''' single P_Default picture per scenery and copies its path into the Scenery table.
''' </summary>
Public Class SceneryPic
    Public Shared Sub Add(ByVal SceneryId As Int32)
        Dim RanNum As String = StringExt.FilterStr(System.Web.HttpContext.Current.Request.Form("P_RanNum"), False)
        ' P_UPs is the number of indexed P_Pic_n/P_Title_n field pairs the form posted.
        Dim Num As Int32 = Val(System.Web.HttpContext.Current.Request.Form("P_UPs"))

        If Num = 0 Then
            Exit Sub
        End If

        ' New pictures are numbered after the existing ones. For example, if the highest order is
        ' 3 and two pairs qualify, they get 4 and 5.
        Dim OrderId As Int32 = Val(DbHelper.ExecuteScalar(CommandType.Text, "Select Max(P_OrderId) From [" & StringExt.TablePrefix & "SceneryPic] Where P_S_Id=" & SceneryId).ToString)
        Dim PPath As String
        Dim PTitle As String
        For n As Int16 = 0 To Num - 1
            PPath = StringExt.FilterStr(System.Web.HttpContext.Current.Request.Form("P_Pic_" & n), False)
            PTitle = StringExt.FilterStr(System.Web.HttpContext.Current.Request.Form("P_Title_" & n), False)
            ' A pair is skipped when either its path or its title is empty, and skipped pairs do
            ' not use up an order number.
            If PPath <> "" AndAlso PTitle <> "" Then
                ' The file must still have a pending UpFile record with F_Dy=0 and the same batch
                ' number. Otherwise the pair is ignored.
                If Val(DbHelper.ExecuteScalar(CommandType.Text, "Select F_ID From [" & StringExt.TablePrefix & "UpFile] Where F_Dy=0 And F_RanNum='" & RanNum & "' And F_Name='" & PPath & "'").ToString) > 0 Then
                    OrderId += 1
                    ' P_Preview receives the count returned by AddShuiYin, so the thumbnails and
                    ' watermarks are made before the row is written.
                    DbHelper.ExecuteNonQuery("Insert Into [" & StringExt.TablePrefix & "SceneryPic] (P_S_Id,P_UserId,P_Pic,P_Title,P_Mark,P_OrderId,P_Preview) values (" & SceneryId & ",1,'" & PPath & "','" & PTitle & "',1," & OrderId & "," & AddShuiYin(PPath) & ")")
                    ' Removing the UpFile record means the same upload cannot be inserted again by
                    ' a second submission.
                    DbHelper.ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "UpFile] Where F_Dy=0 And F_RanNum='" & RanNum & "' And F_Name='" & PPath & "'")
                End If
            End If
        Next
    End Sub

    Public Shared Function Count(ByVal Where As String) As Int32
        If Where <> "" Then
            ' Callers pass the condition without the keyword, and an empty condition counts every
            ' row.
            Where = "Where " & Where
        End If
        Return Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select Count(P_ID) From [" & StringExt.TablePrefix & "SceneryPic] " & Where))
    End Function


    Public Shared Sub Edit()
        Dim PID As Int32 = Val(System.Web.HttpContext.Current.Request.Form("P_ID"))
        ' Non-breaking space entities are removed from the title before it is checked for
        ' emptiness.
        Dim PTitle As String = StringExt.FilterStr(System.Web.HttpContext.Current.Request.Form("P_Title"), False).Replace("&nbsp;", "")
        Dim OrderId As Int32 = Val(System.Web.HttpContext.Current.Request.Form("P_OrderId"))

        If OrderId > 0 AndAlso PID > 0 AndAlso PTitle <> "" Then
            Dim Dt As DataTable = DbHelper.ExecuteDataset("Select P_OrderId,P_Title,P_S_Id From [" & StringExt.TablePrefix & "SceneryPic] Where P_ID=" & PID).Tables(0)
            If Dt.Rows.Count > 0 Then
                ' Moving a picture to a new position swaps it with the picture of the same scenery
                ' that holds that position. For example, moving order 2 to 5 gives the former
                ' holder of 5 the order 2.
                If Dt.Rows(0)("P_OrderId") <> OrderId Then
                    Dim OtherId As Int32 = Val(DbHelper.ExecuteScalar(CommandType.Text, "Select P_Id From [" & StringExt.TablePrefix & "SceneryPic] Where P_OrderID=" & OrderId & " And P_S_Id=" & Dt.Rows(0)("P_S_Id")).ToString)
                    If OtherId > 0 Then
                        DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "SceneryPic] Set P_OrderId=" & Dt.Rows(0)("P_OrderId") & " Where P_ID=" & OtherId)
                    End If
                End If
                DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "SceneryPic] Set P_Title='" & PTitle & "',P_OrderId=" & OrderId & " Where P_ID=" & PID)

            End If
            Dt.Dispose()
        End If
    End Sub

    Public Shared Sub SetDefault()
        Dim PID As Int32 = Val(System.Web.HttpContext.Current.Request.QueryString("P_ID"))
        Dim Dt As DataTable = SceneryPic.GetData(PID, "P_S_Id,P_Pic")
        If Dt.Rows.Count = 0 Then
            Dt.Clear()
            Exit Sub
        End If
        Dim Sid As Int32 = Dt.Rows(0)("P_S_Id")


        DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Scenery] Set S_PreviewPic='" & Dt.Rows(0)("P_Pic") & "' Where S_ID=" & Sid)
        Dt.Clear()

        ' Every picture of the scenery is cleared before the chosen one is set, which leaves
        ' exactly one default.
        DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "SceneryPic] Set P_Default=0 Where P_S_Id=" & Sid)
        DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "SceneryPic] Set P_Default=1 Where P_ID=" & PID)

    End Sub

    Public Shared Sub Del(ByVal PID As String)
        ' Accepts a comma-separated ID list. Entries whose Val is not positive are skipped.
        PID = PID.Replace(" ", "")
        Dim PIDs() As String = Split(PID, ",")
        Dim PIDsTemp As StringBuilder = New StringBuilder
        Dim ID As Int32

        Dim PicPath As String = ""
        Dim Dt As DataTable
        For n As Int32 = 0 To UBound(PIDs)
            ID = Val(PIDs(n))
            If ID > 0 Then

                Dim Sid As Int32 = 0
                Dim OrderID As Int32
                ' Only rows with P_Default=0 are looked up here, so the files are removed and the
                ' orders shifted only for a non-default picture.
                Dt = DbHelper.ExecuteDataset("Select P_Pic,P_OrderId,P_S_Id From [" & StringExt.TablePrefix & "SceneryPic] Where P_Default=0 And P_ID=" & ID).Tables(0)
                If Dt.Rows.Count > 0 Then
                    PicPath = HttpContext.Current.Server.MapPath(StringExt.UpFolder & Dt.Rows(0)("P_Pic"))
                    Sid = Dt.Rows(0)("P_S_Id")
                    OrderID = Dt.Rows(0)("P_OrderId")
                End If
                Dt.Dispose()

                If Sid > 0 Then
                    If IO.File.Exists(PicPath) = True Then
                        IO.File.Delete(PicPath)
                    End If
                    ' Besides the main file, derived copies marked with the letters a through k
                    ' are deleted through FormatPic.
                    For i As Int16 = 0 To 10 Step 1
                        If IO.File.Exists(StringExt.FormatPic(PicPath, Chr(97 + i))) = True Then
                            IO.File.Delete(StringExt.FormatPic(PicPath, Chr(97 + i)))
                        End If
                    Next

                    ' The gap left by the picture is closed. For example, deleting order 3 of 5
                    ' turns 4 and 5 into 3 and 4.
                    DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "SceneryPic] Set P_OrderId=P_OrderId-1 Where P_OrderId>" & OrderID & " And P_S_Id=" & Sid)

                End If
                PIDsTemp.Append(",").Append(ID)
            End If
        Next
        PIDs = Nothing

        If PIDsTemp.ToString <> "" Then
            ' Strips the leading comma that each Append adds, so the IN list is valid.
            PIDsTemp.Remove(0, 1)
            DbHelper.ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "SceneryPic] Where P_ID in (" & PIDsTemp.ToString & ")")
        End If
        PIDsTemp = Nothing
    End Sub

    Public Shared Function GetData(ByVal PId As Int32, Optional ByVal ReturnFields As String = "") As DataTable
        ' An empty field list selects all columns.
        If ReturnFields = "" Then
            ReturnFields = "*"
        End If
        Dim Sql As String = "SELECT " & ReturnFields & " FROM [" & StringExt.TablePrefix & "SceneryPic] WHERE P_ID=" & PId
        Return DbHelper.ExecuteDataset(Sql).Tables(0)
    End Function

    Public Shared Function AddShuiYin(ByVal Pic As String) As Int32
        ' Item 6 of the cached SceneryReviews setting holds pipe-separated percentages, and items
        ' 4 and 5 hold the base width and height.
        Dim ImgSet() As String = WebCache.Sys.Read("SceneryReviews")(6).ToString.Split("|"c)
        Dim Width As Int16 = Val(WebCache.Sys.Read("SceneryReviews")(4))
        Dim Height As Int16 = Val(WebCache.Sys.Read("SceneryReviews")(5))
        Dim SurePath As String = HttpContext.Current.Server.MapPath(StringExt.UpFolder)
        Dim PicPath As String

        Dim Num As Int16 = 1

        For n As Int16 = 0 To ImgSet.Length - 1
            If Val(ImgSet(n)) > 0 Then
                Num += 1
                ' The letter goes right after each slash, so "pics/x.jpg" with Num 2 becomes
                ' "pics\ax.jpg".
                PicPath = SurePath & Pic.Replace("/", "\" & Chr(95 + Num))
                ' A 50 percent entry with a base width of 800 gives a thumbnail 400 wide.
                Upload.MakeThumbnail(SurePath & Pic.Replace("/", "\"), PicPath, Width * Val(ImgSet(n)) / 100, Height * Val(ImgSet(n)) / 100)
                Upload.AddShuiYinPic(PicPath)
                ' The loop stops once Num passes 10, which limits it to ten copies, letters a
                ' through j.
                If Num > 10 Then
                    Exit For
                End If
            End If
        Next
        Upload.AddShuiYinPic(SurePath & Pic)
        ' Returns one plus the number of copies made. For example, "50|0|25" makes two copies and
        ' returns 3.
        Return Num
    End Function

End Class
