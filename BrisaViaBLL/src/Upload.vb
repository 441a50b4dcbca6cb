Imports System.IO
Imports System.Web
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Data.SqlClient
Imports System.Text
Imports BrisaVia.DbHelpers


''' <summary>
''' Shared helpers that save uploaded files under UpFolder in a year-month subfolder, each with a
''' GetRanNum() name, and log each one as a row in the UpFile table tagged with the caller's RanNum.
''' The later methods compare those rows with the names a form actually kept: they delete the rest,
''' both file and row, and set F_DY on the ones that stay.
''' </summary>
Public Class Upload

    ''' <summary>
    ''' Images only; Type picks the size settings, and no overlay step runs.
    ''' </summary>
    Public Shared Function Up(ByVal MyFile As System.Web.HttpPostedFile, ByVal RanNum As String, ByVal Type As String) As String
        Return Up(MyFile, RanNum, Type, "jpg|jpeg|bmp|gif|png")
    End Function
    ''' <summary>
    ''' Also allows flash, audio and video. Every image extension is renamed to .jpg, so every image
    ''' saved here also gets AddShuiYinPic. The returned value is relative to UpFolder, which is why
    ''' UpFolder &amp; MyFileName maps back to the saved file.
    ''' </summary>
    Public Shared Function Up(ByVal MyFile As System.Web.HttpPostedFile, ByVal RanNum As String) As String
        Dim MyFileName As String = Up(MyFile, RanNum, "", "jpg|jpeg|bmp|gif|png|swf|avi|wmv|avi|wma|mp3|mid")
        If MyFileName.EndsWith(".jpg") Then AddShuiYinPic(HttpContext.Current.Server.MapPath(UpFolder & MyFileName))
        Return MyFileName
    End Function
    ''' <summary>
    ''' RanNum must be 14 to 18 characters long and the file name must not be empty, or it throws.
    ''' It returns "folder/newname". A failed extension check or size check throws before any UpFile
    ''' row is written.
    ''' </summary>
    Private Shared Function Up(ByVal MyFile As System.Web.HttpPostedFile, ByVal RanNum As String, ByVal Type As String, ByVal AllowType As String) As String
        If RanNum.Length < 14 OrElse RanNum.Length > 18 Then Throw New Exception("随机码错误")
        If MyFile.FileName.Length = 0 Then Throw New Exception("请上传文件")
        ' Pictures are kept as .jpg; other allowed files (audio, video, flash) keep their own type.
        Dim IsImage As Boolean = ReTest(MyFile.FileName, "\.(jpg|jpeg|bmp|gif|png)$")
        Dim fileNewName As String = GetRanNum() & If(IsImage, ".jpg", LCase(Mid(MyFile.FileName, InStrRev(MyFile.FileName, "."))))
        Type = Type.ToLower
        Dim ThumbnailWidth As Single, ThumbnailHeight As Single, MinWidth As Single, MinHeight As Single
        ' Any Type not listed leaves all four sizes at 0, which turns off both the minimum-size
        ' check and the thumbnail.
        Select Case Type
            Case "hotel", "scenery", "line"
                MinWidth = CSng(Val(WebCache.Sys.Read(Type & "Reviews")(1)))
                MinHeight = CSng(Val(WebCache.Sys.Read(Type & "Reviews")(2)))
                ThumbnailWidth = CSng(Val(WebCache.Sys.Read(Type & "Reviews")(4)))
                ThumbnailHeight = CSng(Val(WebCache.Sys.Read(Type & "Reviews")(5)))
            Case "news"
                ThumbnailWidth = CSng(Val(WebCache.Sys.Read("WebSet")(27)))
                ThumbnailHeight = CSng(Val(WebCache.Sys.Read("WebSet")(28)))
        End Select
        ' AllowType is put into the pattern as a regex alternation that must match at the end of
        ' the file name.
        If ReTest(MyFile.FileName, "\.(" & AllowType.ToLower & ")$") = False Then
            Throw New Exception("只允许上传" & Chr(-24144) & Replace(AllowType, "|", ",") & Chr(-24143) & "类型文件")
        End If
        ' The month is not zero-padded, so March gives a folder name ending in "-3".
        Dim FloderName As String = Year(Today) & "-" & Month(Today)
        Dim MapPathImg As String = HttpContext.Current.Server.MapPath(UpFolder)
        ' MapPathImg is joined to the folder name with no separator, so UpFolder must map to a
        ' path that ends in one.
        If Directory.Exists(MapPathImg & FloderName) = False Then Directory.CreateDirectory(MapPathImg & FloderName)
        MyFile.SaveAs(MapPathImg & FloderName & "\" & fileNewName)
        Dim myImage As System.Drawing.Image = Nothing, iWidth, iHeight As Single
        If IsImage Then
            ' The image is read back only for its size and is disposed at once, because the file
            ' is overwritten or deleted later in this method or by AddShuiYinPic.
            myImage = System.Drawing.Image.FromFile(MapPathImg & FloderName & "/" & fileNewName)
            iWidth = myImage.Width
            iHeight = myImage.Height
            myImage.Dispose()
        End If
        ' This runs only when both minimums are positive, and it fails if either side is too
        ' small. The saved file is deleted first, so a rejected upload leaves no file and no row.
        If MinWidth > 0 AndAlso MinHeight > 0 AndAlso (iWidth < MinWidth OrElse iHeight < MinHeight) Then
            myImage.Dispose()
            If IO.File.Exists(MapPathImg & FloderName & "\" & fileNewName) Then File.Delete(MapPathImg & FloderName & "\" & fileNewName)
            Throw New Exception("图片最小尺寸为" & MinWidth & "×" & MinHeight)
        End If

        DbHelper.ExecuteNonQuery("Insert Into [" & TablePrefix & "UpFile] (F_Name,F_IP,F_RanNum) values ('" & FloderName & "/" & fileNewName & "','" & Replace(GetIP(), "'", "''") & "','" & Replace(RanNum, "'", "''") & "')")
        ' For a non-image, iWidth/iHeight is 0/0 in Single, which gives NaN; NaN is never equal,
        ' so the thumbnail is skipped. For an image the ratios must match exactly: 800×600 against
        ' 400×300 gives 4/3 on both sides, so the file is shrunk in place, while 800×500 is kept
        ' as is.
        If Val(WebCache.Sys.Read("UpSet")(7)) = 1 AndAlso ThumbnailWidth * CInt(ThumbnailHeight) > 0 AndAlso (iWidth / iHeight) = (ThumbnailWidth / ThumbnailHeight) Then MakeThumbnail(MapPathImg & FloderName & "\" & fileNewName, MapPathImg & FloderName & "\" & fileNewName, CInt(ThumbnailWidth), CInt(ThumbnailHeight))
        Return FloderName & "/" & fileNewName
    End Function
    ''' <summary>
    ''' Stretches the whole source to exactly width×height, ignoring aspect ratio, and saves it as
    ''' JPEG at quality UpSet(6). The source is disposed before saving, so the input and output
    ''' paths may be the same file, as Up passes them.
    ''' </summary>
    Public Shared Sub MakeThumbnail(ByVal originalImagePath As String, ByVal thumbnailPath As String, ByVal width As Int32, ByVal height As Int32)
        ' System.Drawing opens and saves through libgdiplus off Windows, which takes no "\"; "/" works everywhere.
        originalImagePath = originalImagePath.Replace("\", "/") : thumbnailPath = thumbnailPath.Replace("\", "/")
        Dim originalImage = System.Drawing.Image.FromFile(originalImagePath)
        Dim thumbnailImage As Bitmap = New Bitmap(width, height)
        Dim graph As Graphics = Graphics.FromImage(thumbnailImage)
        graph.InterpolationMode = InterpolationMode.HighQualityBicubic
        graph.SmoothingMode = SmoothingMode.HighQuality
        graph.CompositingQuality = CompositingQuality.HighQuality
        graph.Clear(Color.Transparent)
        graph.DrawImage(originalImage, New Rectangle(0, 0, width, height), New Rectangle(0, 0, originalImage.Width, originalImage.Height), GraphicsUnit.Pixel)
        originalImage.Dispose()
        ' If several encoders report image/jpeg, the last one found wins.
        Dim bytesArrary As System.Drawing.Imaging.ImageCodecInfo() = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()
        Dim storgeImgJpeg, codec As System.Drawing.Imaging.ImageCodecInfo
        storgeImgJpeg = Nothing
        For Each codec In bytesArrary
            If codec.MimeType = "image/jpeg" Then storgeImgJpeg = codec
        Next codec
        Dim qualityParam As EncoderParameters = New EncoderParameters(1)
        qualityParam.Param(0) = New EncoderParameter(System.Drawing.Imaging.Encoder.Quality, CInt(Val(WebCache.Sys.Read("UpSet")(6))))
        ' The Finally disposes the encoder parameters, bitmap and graphics whether or not Save
        ' throws.
        Try
            thumbnailImage.Save(thumbnailPath, storgeImgJpeg, qualityParam)
        Catch errWord As Exception
            Throw errWord
        Finally
            qualityParam.Dispose()
            thumbnailImage.Dispose()
            graph.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Draws fixed blue Verdana 16 text at (15,15) and saves the result to Path_sy. Path stays open
    ''' from FromFile until the end, so Path_sy has to be a different file.
    ''' </summary>
    Public Shared Sub AddShuiYinWord(ByVal Path As String, ByVal Path_sy As String)
        'Path原图
        'Path_sy加水印后的图
        Dim shuiYinWord As String = "测试水印" '水印文字
        Dim image As System.Drawing.Image = System.Drawing.Image.FromFile(Path)
        Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(image)

        g.DrawImage(image, 0, 0, image.Width, image.Height)
        Dim f As New System.Drawing.Font("Verdana", 16)
        Dim b As System.Drawing.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Blue)

        g.DrawString(shuiYinWord, f, b, 15, 15)
        g.Dispose()
        f.Dispose()
        b.Dispose()

        image.Save(Path_sy)
        image.Dispose()
    End Sub
    ''' <summary>
    ''' Draws the image at WebPath &amp; UpSet(2) onto the file at Path and writes the result back
    ''' to Path. It returns without changes if that file is missing, or if the overlay is larger
    ''' than the base on either side.
    ''' </summary>
    Public Shared Sub AddShuiYinPic(ByVal Path As String)
        Path = Path.Replace("\", "/")
        Dim bottomImg As System.Drawing.Image, topImg As System.Drawing.Image
        Dim g As System.Drawing.Graphics
        Dim iTop, iLeft As Short, iTopFile As String
        Dim UpSet As String() = WebCache.Sys.Read("UpSet")
        iLeft = Val(UpSet(0))
        iTop = Val(UpSet(1))
        iTopFile = HttpContext.Current.Server.MapPath(WebPath & UpSet(2))
        If File.Exists(iTopFile) = False Then Exit Sub
        bottomImg = System.Drawing.Image.FromFile(Path)
        topImg = System.Drawing.Image.FromFile(iTopFile)
        ' UpSet(0) and UpSet(1) act only as gates here and are overwritten below. For example,
        ' UpSet(0)=200 skips any base image narrower than 200 pixels, and values below 1 skip
        ' every image.
        If iLeft < 1 OrElse iTop < 1 OrElse iLeft > bottomImg.Width OrElse iTop > bottomImg.Height OrElse topImg.Height > bottomImg.Height OrElse topImg.Width > bottomImg.Width OrElse File.Exists(iTopFile) = False Then
            topImg.Dispose()
            bottomImg.Dispose()
            Exit Sub
        End If
        ' UpSet(3) picks the corner and UpSet(4)/(5) are the x/y margins. With base width 800,
        ' overlay width 100 and margin 10, a right corner gives 800-100-10=690. The centred case
        ' also subtracts the margin before halving, giving (800-100-10)/2=345.
        Select Case UpSet(3)
            Case "0" '右上
                iLeft = bottomImg.Width - topImg.Width - Val(UpSet(4))
                iTop = Val(UpSet(5))
            Case "1" '左上
                iLeft = Val(UpSet(4))
                iTop = Val(UpSet(5))
            Case "2" '左下
                iLeft = Val(UpSet(4))
                iTop = bottomImg.Height - topImg.Height - Val(UpSet(5))
            Case "3" '右下
                iLeft = bottomImg.Width - topImg.Width - Val(UpSet(4))
                iTop = bottomImg.Height - topImg.Height - Val(UpSet(5))
            Case Else '居中
                iLeft = (bottomImg.Width - topImg.Width - Val(UpSet(4))) / 2
                iTop = (bottomImg.Height - topImg.Height - Val(UpSet(5))) / 2
        End Select
        g = System.Drawing.Graphics.FromImage(bottomImg)
        g.InterpolationMode = InterpolationMode.HighQualityBicubic
        g.SmoothingMode = SmoothingMode.HighQuality
        g.CompositingQuality = CompositingQuality.HighQuality
        g.DrawImage(topImg, New Rectangle(CInt(iLeft), CInt(iTop), topImg.Width, topImg.Height), 0, 0, topImg.Width, topImg.Height, GraphicsUnit.Pixel)
        g.Dispose()
        topImg.Dispose()
        ' bottomImg still holds Path open, so the result is saved beside it and moved over Path
        ' only after bottomImg is disposed.
        bottomImg.Save(Path & "1")
        bottomImg.Dispose()
        File.Delete(Path)
        File.Move(Path & "1", Path)
    End Sub

    ''' <summary>
    ''' Errors are returned as a String instead of thrown. On success it returns a String() holding
    ''' the relative path and the size in KB, so callers must check which type came back. It handles
    ''' only the first posted file of the current request, keeps the file's own extension and does
    ''' no image work.
    ''' </summary>
    Public Shared Function Exe(ByVal RanNum As String, Optional ByVal Type As String = "jpg|jpeg|bmp|gif|png") As Object
        If RanNum.Length < 14 OrElse RanNum.Length > 18 Then Return "随机码错误"
        Dim MyFileName, FloderName As String
        FloderName = Year(Today) & "-" & Month(Today)
        Dim MapPathImg As String = HttpContext.Current.Server.MapPath(UpFolder)
        If Directory.Exists(MapPathImg & FloderName) = False Then Directory.CreateDirectory(MapPathImg & FloderName)
        Type = Type.ToLower
        If HttpContext.Current.Request.Files(0).FileName <> "" Then
            ' An empty Type skips the extension check entirely.
            If Type <> "" Then
                If ReTest(HttpContext.Current.Request.Files(0).FileName, "\.(" & Type & ")$") = False Then
                    Return "只允许上传" & Chr(-24144) & Replace(Type, "|", ",") & Chr(-24143) & "类型文件"
                End If
            End If
            Dim MyFileInfo As New FileInfo(HttpContext.Current.Request.Files(0).FileName)
            MyFileName = GetRanNum() & MyFileInfo.Extension
            ' ContentLength/1024 is a Double turned into text, so 1536 bytes gives "1.5".
            Dim Result As String() = New String() {FloderName & "/" & MyFileName, HttpContext.Current.Request.Files(0).ContentLength / 1024}
            Try
                HttpContext.Current.Request.Files(0).SaveAs(MapPathImg & FloderName & "\" & MyFileName)
                DbHelper.ExecuteNonQuery("Insert Into [" & TablePrefix & "UpFile] (F_Name,F_IP,F_RanNum) values ('" & FloderName & "/" & MyFileName & "','" & Replace(GetIP(), "'", "''") & "','" & Replace(RanNum, "'", "''") & "')")
            Catch er As Exception
                Return er.Message
            End Try
            Return Result
        Else
            Return "请选择您要上传的文件"
        End If
    End Function
    ''' <summary>
    ''' Records a name that is already stored, without saving any file.
    ''' </summary>
    Public Shared Sub Add(ByVal Name As String, ByVal RanNum As String)
        DbHelper.ExecuteNonQuery("Insert Into [" & TablePrefix & "UpFile] (F_Name,F_IP,F_RanNum) values ('" & Replace(Name, "'", "''") & "','" & Replace(GetIP(), "'", "''") & "','" & Replace(RanNum, "'", "''") & "')")
    End Sub
    ''' <summary>
    ''' Returns, joined by commas, the F_Name values under RanNum that appear anywhere in Text as a
    ''' substring. It returns "" if either input is empty or nothing matches.
    ''' </summary>
    Public Shared Function Extraction(ByVal RanNum As String, ByVal Text As String) As String
        If Text = "" OrElse RanNum = "" Then Return ""
        Dim myReader As SqlDataReader
        Dim Newname As New StringBuilder
        myReader = DbHelper.ExecuteReader(CommandType.Text, "Select F_Name From [" & TablePrefix & "UpFile] Where F_RanNum = '" & Replace(RanNum, "'", "''") & "'")
        While myReader.Read
            If InStr(Text, myReader("F_Name")) > 0 Then Newname.Append(",").Append(myReader("F_Name"))
        End While
        myReader.Close()
        If Newname.ToString <> "" Then Newname.Remove(0, 1)
        Return Newname.ToString
    End Function

    ''' <summary>
    ''' Both arguments are lists separated by "|". Names in OFileName that are missing from FileName
    ''' are removed through the recursive call. Then every name in FileName gets F_DY=1. For
    ''' example, OFileName "a|b" with FileName "b" deletes a's file and row and marks b.
    ''' </summary>
    Public Sub UpDateFile(ByVal FileName As String, ByVal OFileName As String)
        Dim I As UInt32, FileStr As String = "", FN As String()
        Dim sSql As String = ""
        If FileName <> "" Then
            If OFileName <> "" Then
                FN = Split(OFileName, "|")
                For I = 0 To UBound(FN)
                    ' Padding both sides with "|" makes only whole entries match, so "a" does not
                    ' match inside "ab".
                    If InStr("|" & FileName & "|", "|" & FN(I) & "|") = 0 Then
                        ' The trailing "|" leaves an empty last element after Split, and the FN(I)
                        ' <> "" check skips it.
                        FileStr = FileStr & FN(I) & "|"
                    End If
                Next
                If FileStr <> "" Then
                    UpDateFile("", FileStr)
                End If
                FN = Nothing
            End If
            FN = Split(FileName, "|")
            For I = 0 To Val(UBound(FN))
                If FN(I) <> "" Then
                    sSql = sSql & "Or F_Name='" & Replace(FN(I), "'", "''") & "'"
                End If
            Next
            If sSql <> "" Then
                ' Each term starts with "Or", so Mid(sSql, 3) removes the first one.
                DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "UpFile] Set F_DY=1 Where " & Mid(sSql, 3))
            End If
            FN = Nothing
        ElseIf OFileName <> "" Then
            FN = Split(OFileName, "|")
            For I = 0 To UBound(FN)
                If FN(I) <> "" Then
                    If IO.File.Exists(HttpContext.Current.Server.MapPath(UpFolder & FN(I))) Then
                        IO.File.Delete(HttpContext.Current.Server.MapPath(UpFolder & FN(I)))
                    End If
                    sSql = sSql & "Or F_Name='" & Replace(FN(I), "'", "''") & "'"
                End If
            Next
            DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "UpFile] Where " & Mid(sSql, 3))
            FN = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Picstr is the comma-separated list of names to keep. Rows under RanNum that are not in it
    ''' lose their file and row. All remaining rows under RanNum get F_Dy=1, and the kept names are
    ''' returned comma-joined in reader order.
    ''' </summary>
    Public Shared Function UpdateUp(ByVal Picstr As String, ByVal RanNum As String) As String
        If RanNum = "" Then Return ""
        Dim myReader As SqlDataReader, delid, FileStr As String
        ' The surrounding commas make the InStr check match whole names only.
        Picstr = "," & Picstr & ","
        FileStr = "" : delid = ""
        myReader = DbHelper.ExecuteReader(CommandType.Text, "Select F_ID,F_Name From [" & TablePrefix & "UpFile] Where F_RanNum = '" & Replace(RanNum, "'", "''") & "'")
        Try
            While myReader.Read
                If InStr(Picstr, "," & myReader("F_Name") & ",") = 0 Then
                    delid = delid & "," & myReader("F_ID")
                    Dim mapPath As String = HttpContext.Current.Server.MapPath(UpFolder & myReader("F_Name"))
                    If IO.File.Exists(mapPath) Then IO.File.Delete(mapPath)
                Else
                    FileStr = FileStr & "," & myReader("F_Name")
                End If
            End While
        Finally
            myReader.Close()
        End Try
        ' Row deletion waits until the reader is closed, using the collected F_ID list with its
        ' leading comma removed.
        If delid <> "" Then DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "UpFile] Where F_ID in (" & Mid(delid, 2) & ")")
        DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "UpFile] Set F_Dy=1 Where F_RanNum = '" & Replace(RanNum, "'", "''") & "'")
        If FileStr <> "" Then FileStr = Mid(FileStr, 2)
        Return FileStr
    End Function

    ''' <summary>
    ''' Deletes the stored file of every row under RanNum; the rows themselves stay in the table.
    ''' </summary>
    Public Shared Sub RanNumDel(ByVal RanNum As String)
        If RanNum = "" Then Exit Sub
        Dim myReader As SqlDataReader
        myReader = DbHelper.ExecuteReader(CommandType.Text, "Select F_Name From [" & TablePrefix & "UpFile] Where F_RanNum = '" & Replace(RanNum, "'", "''") & "'")
        While myReader.Read
            If IO.File.Exists(HttpContext.Current.Server.MapPath(UpFolder & myReader("F_Name"))) Then
                IO.File.Delete(HttpContext.Current.Server.MapPath(UpFolder & myReader("F_Name")))
            End If
        End While
        myReader.Close()
    End Sub
End Class
