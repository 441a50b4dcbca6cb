Imports System.Drawing
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>Back office, hotels: categories, brands, impressions, hotels, rooms, pictures and uploads, orders, reviews, questions.</summary>
Public Class AreaETests
    ''' <summary>
    ''' Eight hex characters cut from a new GUID. Tests append this to names and numbers so each run
    ''' makes rows of its own in a shared database, and DoesNotContain checks cannot be fooled by
    ''' leftovers from earlier runs.
    ''' </summary>
    Private Shared Function U() As String
        Return Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>
    ''' The returned number is used everywhere as the key of the new row, so the
    ''' DbHelper.ExecuteNonQuery overload that takes Id first must fill it.
    ''' </summary>
    Private Shared Function Insert(ByVal Sql As String) As Integer
        Dim Id As Integer
        DbHelper.ExecuteNonQuery(Id, Sql)
        Return Id
    End Function

    Private Shared Function NewHotel() As Integer
        ' Needs a city and a hotel category with id 1 already in the database. The unique name
        ' suffix lets tests find this hotel alone.
        Return Insert("Insert into [BV_Hotel] (H_Name,H_CityId,H_CategoryId,H_Text,H_RanNum) values ('酒店" & U() & "',1,1,'介绍','" & StringExt.GetRanNum() & "')")
    End Function

    Private Shared Function NewRoom(ByVal HId As Integer, ByVal Price As Integer) As Integer
        ' The rack rate is twice the price, and the Friday, Saturday and weekend rates all equal
        ' the price. For example, Price 300 gives a rack rate of 600, four rates of 300, and bonus
        ' 10.
        Return Insert("Insert into [BV_Room] (R_HotelID,R_Name,R_RackRate,R_Price,R_Friday,R_Saturday,R_Weekend,R_Bonus) values (" & HId & ",'标准间'," & Price * 2 & "," & Price & "," & Price & "," & Price & "," & Price & ",10)")
    End Function

    Private Shared Function NewOrder(ByVal HId As Integer, ByVal RId As Integer, ByVal UId As Integer, Optional ByVal Mark As Integer = 0) As Integer
        ' Every order made here has the same stay, fees 600 and bonus 20. Only Mark changes: it
        ' defaults to 0, and the review test passes 4.
        Dim Id As Integer = Insert("Insert into [BV_HotelOrder] (O_HotelID,O_RoomID,O_UserID,O_StartDate,O_StopDate,O_Rooms,O_ComeNames,O_Mobile,O_Contact,O_Arrivelatetime,O_FeesCount,O_BonusCount,O_Mark) values (" & HId & "," & RId & "," & UId & ",'2030-05-01','2030-05-03',1,'张三','13800000001','张三','2030-05-01 18:00',600,20," & Mark & ")")
        ' The number is set after the insert, from a fresh U(), so a search by number matches this
        ' order only.
        DbHelper.ExecuteNonQuery("UpDate [BV_HotelOrder] Set O_Number='H" & U() & "' Where O_ID=" & Id)
        Return Id
    End Function

    Private Shared Function NewMember() As Integer
        ' The password is a placeholder. The member exists only so orders and questions have a
        ' user id to point at.
        Return Insert("Insert into [BV_User] (U_Name,U_Pass) values ('e" & U() & "','-')")
    End Function

    ''' <summary>A picture of one colour, as JPEG bytes.</summary>
    Private Shared Function Picture(ByVal Width As Integer, ByVal Height As Integer) As Byte()
        ' All three objects are disposed when the block ends. The stream's bytes are copied out by
        ' ToArray before that happens.
        Using Bmp As New Bitmap(Width, Height), G As Graphics = Graphics.FromImage(Bmp), S As New IO.MemoryStream()
            ' Every pixel has blue 220. The watermark checks rely on this: a blue value below 180
            ' means something was drawn there, and above 190 means the pixel is untouched.
            G.Clear(Color.FromArgb(40, 140, 220))
            Bmp.Save(S, Imaging.ImageFormat.Jpeg)
            Return S.ToArray()
        End Using
    End Function

    ''' <summary>Posts a file through the upload frame Upload.aspx as its script does; returns the frame's answer.</summary>
    Private Shared Function Upload(ByVal B As Browser, ByVal Query As String, ByVal FileName As String, ByVal Bytes() As Byte) As String
        ' The frame's page is fetched first, and every hidden ASP.NET field (names starting with
        ' two underscores) is copied into the form, so the post reaches the server as a postback
        ' of that page.
        Dim Form As New MultipartFormDataContent()
        For Each M As Match In Regex.Matches(B.Get("Upload.aspx?" & Query), "name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            Form.Add(New StringContent(M.Groups(2).Value), M.Groups(1).Value)
        Next
        ' The field name is the one the frame's file control posts under. FileName carries the
        ' extension the frame judges by, as the .txt refusal in the brand test shows.
        Form.Add(New ByteArrayContent(Bytes), "FileUpload1", FileName)
        ' Reusing the Browser's cookie container sends the admin sign-in along with the upload.
        Using Client As New HttpClient(New HttpClientHandler With {.CookieContainer = B.Cookies})
            Return Client.PostAsync(Browser.BaseUrl & "Upload.aspx?" & Query, Form).Result.Content.ReadAsStringAsync().Result
        End Using
    End Function

    Private Shared Function UploadedPath(ByVal Answer As String) As String
        ' Takes the second argument of the parent.UpReturn call the frame writes back. It returns
        ' an empty string when the frame answers with anything else, such as a refusal.
        Return Regex.Match(Answer, "parent\.UpReturn\('','([^']+)'").Groups(1).Value
    End Function

    Private Shared Function Hidden(ByVal Html As String, ByVal Name As String) As String
        ' The pattern expects the attributes in the order id, name, value, and returns an empty
        ' string if the field is absent.
        Return Regex.Match(Html, "id=""" & Name & """ name=""" & Name & """ value=""([^""]*)""").Groups(1).Value
    End Function

    ''' <summary>The site root, where the uploads are kept.</summary>
    Private Shared Function SiteFile(ByVal UpPath As String) As String
        ' Climbs from the test's output folder until it reaches the folder that contains the web
        ' project.
        Dim Dir As New IO.DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not IO.Directory.Exists(IO.Path.Combine(Dir.FullName, "BrisaViaWeb"))
            Dir = Dir.Parent
        End While
        ' The folder matches the /UpFile/ prefix the pages put in front of uploaded paths, as the
        ' brand test checks.
        Return IO.Path.Combine(Dir.FullName, "BrisaViaWeb", "src", "UpFile", UpPath)
    End Function

    ''' <summary>
    ''' Both category posts reuse the first page's hidden fields. The category with no picture is
    ''' expected to be refused and never listed.
    ''' </summary>
    <Fact>
    Public Sub CategoriesAndImpressionsAreAddedEditedAndDeleted()
        Dim B As New Browser() : B.SignInAdmin()
        Dim N As String = U()
        Dim Html As String = B.Get("Admin_HotelCategory.aspx")
        B.Post("Admin_HotelCategory.aspx", Html, "T_Name", "经济" & N, "T_Pic", "images/a.gif", "T_OrderId", "1", "Button1", "添加")
        B.Post("Admin_HotelCategory.aspx", Html, "T_Name", "无图" & N, "T_Pic", "", "Button1", "添加")
        Dim Id As String = Field("Select T_ID From [BV_HotelCategory] Where T_Name='经济" & N & "'")
        Html = B.Get("Admin_HotelCategory.aspx")
        Assert.Contains("value=""经济" & N & """", Html)
        Assert.DoesNotContain("无图" & N, Html)
        ' Row edits post the id in T_ID, and each field name carries that id as a suffix, as the
        ' list page names its inputs.
        B.Post("Admin_HotelCategory.aspx?act=edit", "", "T_ID", Id, "T_Name_" & Id, "精选" & N, "T_OrderID_" & Id, "4", "T_Pic_" & Id, "images/b.gif")
        ' Joining name, order and picture into one string checks all three edited columns with a
        ' single query.
        Assert.Equal("精选" & N & "|4|images/b.gif", Field("Select T_Name+'|'+Cast(T_OrderId As nvarchar(9))+'|'+T_Pic From [BV_HotelCategory] Where T_ID=" & Id))
        B.Get("Admin_HotelCategory.aspx?act=del&T_ID=" & Id)
        Assert.DoesNotContain("精选" & N, B.Get("Admin_HotelCategory.aspx"))

        ' Impressions are stored in BV_OtherCategory with T_Type 2, which the lookup on the next
        ' line relies on.
        B.Post("Admin_HotelImpression.aspx?act=add", "", "CountRows", "2", "Name_0", "安静" & N, "OrderID_0", "1", "Name_1", "早餐好" & N, "OrderID_1", "2")
        Dim Quiet As String = Field("Select T_ID From [BV_OtherCategory] Where T_Type=2 And T_Name='安静" & N & "'")
        B.Post("Admin_HotelImpression.aspx?act=edit", "", "T_ID", Quiet, "T_Name_" & Quiet, "很安静" & N, "T_OrderID_" & Quiet, "3")
        Assert.Contains("删除成功", B.Get("Admin_HotelImpression.aspx?act=del&T_ID=" & Quiet))
        Html = B.Get("Admin_HotelImpression.aspx")
        Assert.Contains("早餐好" & N, Html)
        ' The renamed row's name contains the original name as a substring, so this one check
        ' shows that both the old and the new name are gone.
        Assert.DoesNotContain("安静" & N, Html)
    End Sub

    <Fact>
    Public Sub BrandIsAddedWithAnUploadedLogoAndDeletedWithIt()
        Dim B As New Browser() : B.SignInAdmin()
        Dim Name As String = "品牌" & U()
        Dim Html As String = B.Get("Admin_HotelBrand.aspx")
        ' The brand form's random number ties uploads to this form, and the upload frame receives
        ' it as r.
        Dim RanNum As String = Hidden(Html, "T_RanNum")
        ' Two bytes under a .txt name must be turned away with the page's allowed-types message.
        Assert.Contains("只允许上传", Upload(B, "r=" & RanNum & "&t=&ID=0", "logo.txt", {65, 66}))
        ' The bytes are JPEG, but the name ends in .png.
        Dim Logo As String = UploadedPath(Upload(B, "r=" & RanNum & "&t=&ID=0", "logo.png", Picture(160, 60)))
        B.Post("Admin_HotelBrand.aspx", Html, "T_Name", Name, "T_OrderID", "1", "T_Logo", Logo, "Button1", "添加")
        Html = B.Get("Admin_HotelBrand.aspx")
        Assert.Contains("value=""" & Name & """", Html)
        Assert.Contains("src=""/UpFile/" & Logo & """", Html)
        Assert.True(IO.File.Exists(SiteFile(Logo)))
        B.Get("Admin_HotelBrand.aspx?act=del&T_ID=" & Field("Select T_ID From [BV_HotelBrand] Where T_Name='" & Name & "'"))
        Assert.DoesNotContain(Name, B.Get("Admin_HotelBrand.aspx"))
        ' Deleting the brand must also remove its logo file from disk.
        Assert.False(IO.File.Exists(SiteFile(Logo)))
    End Sub

    <Fact>
    Public Sub HotelIsAddedEditedFilteredReorderedAndDeleted()
        Dim B As New Browser() : B.SignInAdmin()
        Dim N As String = U()
        ' Makes a new city and category so the list filters on the next lines match this hotel
        ' only.
        B.Post("Admin_City.aspx?act=add", "", "CountRows", "0", "Name_0", "城" & N, "Py_0", "c" & N)
        B.Post("Admin_HotelCategory.aspx", B.Get("Admin_HotelCategory.aspx"), "T_Name", "类" & N, "T_Pic", "c.gif", "Button1", "添加")
        Dim City As String = Field("Select T_ID From [BV_City] Where T_Name='城" & N & "'")
        Dim Cat As String = Field("Select T_ID From [BV_HotelCategory] Where T_Name='类" & N & "'")
        Dim Html As String = B.Get("Admin_Hotel.aspx")
        ' An empty description must be refused with the page's illegal-submit message, and nothing
        ' is saved.
        Assert.Contains("非法提交", B.Post("Admin_Hotel.aspx", Html, "H_Name", "海风" & N, "H_CityId", City, "H_CategoryId", Cat, "H_Text", "", "Button1", "保存"))
        ' The apostrophe in the text checks that quoting survives the insert. Checkboxes post "on"
        ' when ticked.
        B.Post("Admin_Hotel.aspx", Html, "H_Name", "海风" & N, "H_CityId", City, "H_CategoryId", Cat, "H_Text", "It's临海", "H_Fitness", "on", "H_TJ", "on", "Button1", "保存")
        Dim Id As String = Field("Select H_ID From [BV_Hotel] Where H_Name='海风" & N & "'")

        ' The edit form shows the stored flags, so saving it again keeps them.
        Html = B.Get("Admin_Hotel.aspx?ID=" & Id)
        Assert.Matches("name=""H_Fitness"" checked=""checked""", Html)
        B.Post("Admin_Hotel.aspx?ID=" & Id, Html, "H_Name", "海风大" & N, "H_CityId", City, "H_CategoryId", Cat, "H_Text", "It's临海", "H_Fitness", "on", "H_TJ", "on", "Button1", "保存")
        ' Ticked checkboxes are stored as 1.
        Assert.Equal("海风大" & N & "|1|1", Field("Select H_Name+'|'+Cast(H_Fitness As nvarchar(9))+'|'+Cast(H_Tj As nvarchar(9)) From [BV_Hotel] Where H_ID=" & Id))

        ' City, category, keyword and recommended filters combined must still find the hotel. The
        ' next line shows that a keyword with one extra character finds nothing.
        Assert.Contains("海风大" & N, B.Get("Admin_HotelList.aspx?CID=" & City & "&TID=" & Cat & "&Key=" & N & "&TJ=1"))
        Assert.DoesNotContain("海风大" & N, B.Get("Admin_HotelList.aspx?Key=" & N & "x"))
        ' List-page reordering posts the id plus a suffixed order field, as on the category page.
        B.Post("Admin_HotelList.aspx?act=edit", "", "H_ID", Id, "H_OrderID_" & Id, "7")
        Assert.Equal("7", Field("Select H_OrderId From [BV_Hotel] Where H_ID=" & Id))
        B.Get("Admin_HotelList.aspx?act=del&H_ID=" & Id)
        Assert.Equal("0", Field("Select Count(*) From [BV_Hotel] Where H_ID=" & Id))
    End Sub

    <Fact>
    Public Sub RoomsAreAddedEditedRenamedAndDeletedKeepingTheHotelsPriceRange()
        Dim B As New Browser() : B.SignInAdmin()
        Dim HId As Integer = NewHotel()
        ' Formats the hotel's cached range as "min-max price/min-max bonus", such as
        ' "300-560/10-20".
        Dim Range As String = "Select Cast(H_MinPrice As nvarchar(9))+'-'+Cast(H_MaxPrice As nvarchar(9))+'/'+Cast(H_MinBonus As nvarchar(9))+'-'+Cast(H_MaxBonus As nvarchar(9)) From [BV_Hotel] Where H_ID=" & HId
        Dim Html As String = B.Get("Admin_Room.aspx?HID=" & HId)
        ' An empty price must be refused and must not touch the range.
        Assert.Contains("非法提交", B.Post("Admin_Room.aspx?HID=" & HId, Html, "R_Name", "无价", "R_RackRate", "500", "R_Price", "", "Button1", "保存"))
        ' Special prices are posted one per line as date:price.
        B.Post("Admin_Room.aspx?HID=" & HId, Html, "R_Name", "标准间", "R_RackRate", "500", "R_Price", "300", "R_Bonus", "10", "R_SpecialPrice", "10-1:688" & vbCrLf & "10-2:688", "Button1", "保存")
        ' A name with single quotes checks escaping. The lookup below doubles each quote to match
        ' it in SQL.
        B.Post("Admin_Room.aspx?HID=" & HId, Html, "R_Name", "海景房 'A'", "R_RackRate", "900", "R_Price", "560", "R_Bonus", "20", "Button1", "保存")
        ' From rooms at 300/10 and 560/20: minimum price 300, maximum 560, bonus from 10 to 20.
        Assert.Equal("300-560/10-20", Field(Range))
        Dim Std As String = Field("Select R_ID From [BV_Room] Where R_HotelID=" & HId & " And R_Name='标准间'")
        Dim Sea As String = Field("Select R_ID From [BV_Room] Where R_HotelID=" & HId & " And R_Name='海景房 ''A'''")
        ' The two special-price lines come back joined by "|". Saturday, not posted, takes the
        ' room price of 300.
        Assert.Equal("10-1:688|10-2:688|300", Field("Select R_SpecialPrice+'|'+Cast(R_Saturday As nvarchar(9)) From [BV_Room] Where R_ID=" & Std))

        Html = B.Get("Admin_Room.aspx?ID=" & Std)
        B.Post("Admin_Room.aspx?ID=" & Std, Html, "R_Name", "标准间", "R_RackRate", "500", "R_Price", "280", "R_Bonus", "10", "Button1", "保存")
        ' Lowering the standard room to 280 moves only the minimum: 280-560/10-20.
        Assert.Equal("280-560/10-20", Field(Range))
        B.Post("Admin_RoomList.aspx?act=edit&ID=" & HId, "", "R_ID", Std, "R_Name_" & Std, "双床间", "R_OrderID_" & Std, "5")
        Assert.Contains("value=""双床间""", B.Get("Admin_RoomList.aspx?ID=" & HId))
        B.Get("Admin_RoomList.aspx?act=del&ID=" & HId & "&R_ID=" & Sea)
        Assert.DoesNotContain("海景房", B.Get("Admin_RoomList.aspx?ID=" & HId))
        ' With only the 280/10 room left, both ends of each range become 280 and 10.
        Assert.Equal("280-280/10-10", Field(Range))
    End Sub

    <Fact>
    Public Sub PicturesAreUploadedThumbnailedAndWatermarked()
        Dim B As New Browser() : B.SignInAdmin()
        Dim HId As Integer = NewHotel()
        Dim Html As String = B.Get("Admin_HotelPic.aspx?Id=" & HId)
        ' The picture form's random number goes to every upload on that page.
        Dim RanNum As String = Hidden(Html, "P_RanNum")
        ' This upload goes through slot 1 of the frame and the hotel type.
        Dim Answer As String = Upload(B, "r=" & RanNum & "&t=hotel&ID=1", "room.jpg", Picture(800, 600))
        ' The frame reports its own slot and reloads keeping it, for the next upload from the same slot.
        Assert.Matches("UpReturn\('','[^']+',1\);location='\?r=" & RanNum & "&t=hotel&ID=1'", Answer)
        ' Pics(0) comes through slot 0 and Pics(1) from slot 1, which is the order they are posted
        ' in below.
        Dim Pics As String() = {UploadedPath(Upload(B, "r=" & RanNum & "&t=hotel&ID=0", "lobby.jpg", Picture(800, 600))), UploadedPath(Answer)}
        B.Post("Admin_HotelPic.aspx?Id=" & HId, Html, "P_Ups", "5", "P_Pic_0", Pics(0), "P_Title_0", "大堂", "P_Pic_1", Pics(1), "P_Title_1", "客房", "Button1", "保存图片")
        Html = B.Get("Admin_HotelPicList.aspx?HID=" & HId)
        Assert.Contains("value=""大堂""", Html)
        Assert.Contains("value=""客房""", Html)
        ' Saved pictures get display orders 1 and 2 in the order they were posted.
        Assert.Equal("1,2", String.Join(",", DbHelper.ExecuteDataset("Select P_OrderId From [BV_HotelPic] Where P_H_Id=" & HId & " Order By P_ID").Tables(0).Rows.Cast(Of DataRow).Select(Function(R) R(0).ToString())))

        ' Thumbnails at 50% and 20% of 600×450 take the letters a and b before the file name; the
        ' watermark goes on the picture and on thumbnails of at least 200×150, 10px from the bottom right.
        Dim File As String = SiteFile(Pics(0))
        ' FormatPic gives the path of the thumbnail that carries the letter.
        Using Big As New Bitmap(File), A As New Bitmap(StringExt.FormatPic(File, "a")), Small As New Bitmap(StringExt.FormatPic(File, "b"))
            ' 300×225 and 120×90 are 50% and 20% of 600×450, and both keep the 4:3 shape of
            ' 800×600.
            Assert.Equal({800, 600, 300, 225, 120, 90}, {Big.Width, Big.Height, A.Width, A.Height, Small.Width, Small.Height})
            ' Each pixel checked sits 16 and 14 pixels in from its image's bottom right corner,
            ' inside the watermark.
            Assert.True(Big.GetPixel(784, 586).B < 180 AndAlso A.GetPixel(284, 211).B < 180, "watermarked")
            ' The top-left pixel of the full picture stays blue. So does the small thumbnail's
            ' corner, because at 120×90 it is under the watermark size limit.
            Assert.True(Big.GetPixel(20, 20).B > 190 AndAlso Small.GetPixel(110, 80).B > 190, "plain")
        End Using
        ' Deletes the lobby picture, which was saved with order 1.
        B.Get("Admin_HotelPicList.aspx?act=del&HID=" & HId & "&P_ID=" & Field("Select P_ID From [BV_HotelPic] Where P_H_Id=" & HId & " And P_OrderId=1"))
        ' The delete must remove the file and its "a" thumbnail.
        Assert.False(IO.File.Exists(File) OrElse IO.File.Exists(StringExt.FormatPic(File, "a")))
    End Sub

    <Fact>
    Public Sub AdminUploadHandlerRegistersAndWatermarksThePicture()
        Dim B As New Browser() : B.SignInAdmin()
        ' A fresh random number the handler has not seen, so its upload row can be found by it
        ' below.
        Dim RanNum As String = StringExt.GetRanNum()
        Using Client As New HttpClient(New HttpClientHandler With {.CookieContainer = B.Cookies})
            ' Posts a 400×300 JPEG under field "file" and returns the handler's JSON-like reply,
            ' which uses single quotes.
            Dim Post = Function(R As String) Client.PostAsync(Browser.BaseUrl & "Admin_Upload1.ashx?r=" & R, New MultipartFormDataContent() From {{New ByteArrayContent(Picture(400, 300)), "file", "a.jpg"}}).Result.Content.ReadAsStringAsync().Result
            ' A random number that fails the handler's check gets the error reply and no file.
            Assert.Equal("{'err':'随机码错误','msg':''}", Post("123"))
            ' Captures the path after /UpFile/. It is empty if the reply is not a success.
            Dim Msg As String = Regex.Match(Post(RanNum), "^\{'err':'','msg':'/UpFile/([^']+)'\}$").Groups(1).Value
            ' The handler records the upload in BV_UpFile under the random number.
            Assert.Equal(Msg, Field("Select F_Name From [BV_UpFile] Where F_RanNum='" & RanNum & "'"))
            Using Pic As New Bitmap(SiteFile(Msg))
                ' 384,286 is 16 and 14 pixels in from the bottom right of 400×300, in the
                ' watermark. 20,20 must stay plain.
                Assert.True(Pic.GetPixel(384, 286).B < 180 AndAlso Pic.GetPixel(20, 20).B > 190)
            End Using
            ' A sound file, also allowed, keeps its own type.
            Dim Sound As String = Client.PostAsync(Browser.BaseUrl & "Admin_Upload1.ashx?r=" & RanNum, New MultipartFormDataContent() From {{New ByteArrayContent({73, 68, 51, 3}), "file", "a.mp3"}}).Result.Content.ReadAsStringAsync().Result
            ' Passes the reply as the failure message, so a refused upload shows why.
            Assert.True(IO.File.Exists(SiteFile(Regex.Match(Sound, "^\{'err':'','msg':'/UpFile/([^']+\.mp3)'\}$").Groups(1).Value)), Sound)
        End Using
    End Sub

    <Fact>
    Public Sub APictureStaysAsItIsWhenTheWatermarkFileIsMissing()
        ' Must run first, since the lines below use HttpContext.Current and its cache.
        InProcess.NewRequest()
        ' The cache key for the upload settings, made from the configured cache-name prefix.
        Dim Key As String = System.Configuration.ConfigurationManager.AppSettings("TECacheName") & "_sys_upset"
        Dim Path As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, U() & ".jpg"), Bytes() As Byte = Picture(400, 300)
        IO.File.WriteAllBytes(Path, Bytes)
        Try
            ' Replaces the cached settings with ones whose watermark image has a fresh random
            ' name, so no such file exists.
            Web.HttpContext.Current.Cache(Key) = {"10", "10", "Sys/Images/" & U() & ".png", "3", "0", "0", "90", "0"}
            Global.BrisaVia.BLL.Upload.AddShuiYinPic(Path)
            ' The file must come back byte for byte as written, with no exception.
            Assert.Equal(Bytes, IO.File.ReadAllBytes(Path))
        Finally
            ' Removing the entry lets later tests load the real upload settings again, and the
            ' temporary picture is deleted either way.
            Web.HttpContext.Current.Cache.Remove(Key)
            IO.File.Delete(Path)
        End Try
    End Sub

    <Fact>
    Public Sub PictureOrderSwapsAndClosesUpOnDelete()
        Dim B As New Browser() : B.SignInAdmin()
        Dim HId As Integer = NewHotel()
        ' Four pictures with display orders 1 to 4, in id order.
        Dim Ids As Integer() = Enumerable.Range(1, 4).Select(Function(i) Insert("Insert Into [BV_HotelPic] (P_H_Id,P_Pic,P_Title,P_Mark,P_OrderId) values (" & HId & ",'x/p" & i & ".jpg','图" & i & "',1," & i & ")")).ToArray()
        ' Max over no rows is NULL, so IsNull turns a deleted picture into 0 instead of an empty
        ' field.
        Dim Orders = Function() String.Join(",", Ids.Select(Function(i) Field("Select IsNull(Max(P_OrderId),0) From [BV_HotelPic] Where P_ID=" & i)))
        ' Moving the fourth picture to order 1 swaps it with the picture that held 1, which gives
        ' 4,2,3,1.
        B.Post("Admin_HotelPicList.aspx?act=edit&HID=" & HId, "", "P_ID", Ids(3).ToString(), "P_Title", "图4", "P_OrderId", "1")
        Assert.Equal("4,2,3,1", Orders())
        B.Get("Admin_HotelPicList.aspx?act=del&HID=" & HId & "&P_ID=" & Ids(1))
        ' Deleting the picture with order 2 closes the gap: 4 becomes 3, 3 becomes 2, and 1 stays.
        ' Hence 3,0,2,1.
        Assert.Equal("3,0,2,1", Orders())
    End Sub

    <Fact>
    Public Sub AHotelHasOneCoverPicture()
        Dim HId As Integer = NewHotel()
        Dim P1 As Integer = Insert("Insert Into [BV_HotelPic] (P_H_Id,P_Pic,P_Mark,P_OrderId) values (" & HId & ",'x/c1.jpg',1,1)")
        Dim P2 As Integer = Insert("Insert Into [BV_HotelPic] (P_H_Id,P_Pic,P_Mark,P_OrderId) values (" & HId & ",'x/c2.jpg',1,2)")
        For Each P As Integer In {P1, P2}
            ' Builds a request whose query string holds the picture id that SetDefault reads.
            NewRequest("P_ID=" & P)
            HotelPic.SetDefault()
        Next
        ' Setting the second picture clears the first, so exactly one row is the default.
        Assert.Equal(P2.ToString(), Field("Select P_ID From [BV_HotelPic] Where P_Default=1 And P_H_Id=" & HId))
        ' The hotel's preview picture follows the default picture's path.
        Assert.Equal("x/c2.jpg", Field("Select H_PreviewPic From [BV_Hotel] Where H_ID=" & HId))
    End Sub

    <Fact>
    Public Sub OrdersAreListedSearchedSetAndDeleted()
        Dim B As New Browser() : B.SignInAdmin()
        Dim HId As Integer = NewHotel(), RId As Integer = NewRoom(HId, 300), UId As Integer = NewMember()
        Dim O1 As Integer = NewOrder(HId, RId, UId), O2 As Integer = NewOrder(HId, RId, UId)
        Dim N1 As String = Field("Select O_Number From [BV_HotelOrder] Where O_ID=" & O1), N2 As String = Field("Select O_Number From [BV_HotelOrder] Where O_ID=" & O2)
        Dim Html As String = B.Get("Admin_HotelOrder.aspx?HId=" & HId)
        Assert.Contains(N1, Html) : Assert.Contains(N2, Html)
        ' t=1 searches by order number, so only the second order appears.
        Html = B.Get("Admin_HotelOrder.aspx?t=1&key=" & N2)
        Assert.Contains(N2, Html) : Assert.DoesNotContain(N1, Html)
        ' t=2 with a keyword nobody matches must list neither order.
        Assert.DoesNotContain(N1, B.Get("Admin_HotelOrder.aspx?t=2&key=nobody" & U()))

        Html = B.Get("Admin_HotelOrderEdit.aspx?Id=" & O1)
        Assert.Contains("13800000001", Html)
        ' Posts a status and cancel reason. The check below reads both back as "1|行程有变".
        B.Post("Admin_HotelOrderEdit.aspx?Id=" & O1, Html, "O_Mark", "1", "O_CancelReason", "行程有变", "Button1", "保存")
        Assert.Equal("1|行程有变", Field("Select Cast(O_Mark As nvarchar(9))+'|'+O_CancelReason From [BV_HotelOrder] Where O_ID=" & O1))
        B.Get("Admin_HotelOrder.aspx?act=del&ID=" & O2)
        Assert.DoesNotContain(N2, B.Get("Admin_HotelOrder.aspx?HId=" & HId))
    End Sub

    <Fact>
    Public Sub ReviewAuditPublishesTheReviewAndPaysTheBonus()
        Dim B As New Browser() : B.SignInAdmin()
        Dim N As String = U()
        ' Makes two impressions, whose ids are put in the order's review below.
        B.Post("Admin_HotelImpression.aspx?act=add", "", "CountRows", "1", "Name_0", "干净" & N, "Name_1", "吵闹" & N)
        Dim Clean As String = Field("Select T_ID From [BV_OtherCategory] Where T_Name='干净" & N & "'"), Noisy As String = Field("Select T_ID From [BV_OtherCategory] Where T_Name='吵闹" & N & "'")
        Dim HId As Integer = NewHotel(), RId As Integer = NewRoom(HId, 300), UId As Integer = NewMember()
        Dim OId As Integer = NewOrder(HId, RId, UId, 4)
        ' Ratings 5,4,4,3, with the impression ids stored comma-wrapped as ",a,b,".
        DbHelper.ExecuteNonQuery("UpDate [BV_HotelOrder] Set O_R_Rating_0=5,O_R_Rating_1=4,O_R_Rating_2=4,O_R_Rating_3=3,O_R_Impression='," & Clean & "," & Noisy & ",',O_R_Text='很好' Where O_ID=" & OId)
        ' Each review picture is uploaded with its own fresh random number.
        Dim Pics As String() = {"r1.jpg", "r2.jpg"}.Select(Function(F) UploadedPath(Upload(B, "r=" & StringExt.GetRanNum() & "&t=hotel&ID=0", F, Picture(600, 450)))).ToArray()
        Dim Kept As Integer = Insert("Insert Into [BV_HotelPic] (P_H_Id,P_UserId,P_O_Id,P_Pic,P_Title,P_OrderId,P_Preview) values (" & HId & "," & UId & "," & OId & ",'" & Pics(0) & "','窗外',1,1)")
        ' Both pictures are linked to the order with preview 1. Only the first is posted back
        ' below, and the check expects the other to be deleted.
        Dim Dropped As Integer = Insert("Insert Into [BV_HotelPic] (P_H_Id,P_UserId,P_O_Id,P_Pic,P_Title,P_OrderId,P_Preview) values (" & HId & "," & UId & "," & OId & ",'" & Pics(1) & "','模糊',2,1)")

        Dim Html As String = B.Get("Admin_HotelReviews.aspx?id=" & OId)
        ' Finds the generated name of the checkbox whose value is the first impression's id.
        Dim Box As String = Regex.Match(Html, "name=""(R_Impression\$\d+)""[^>]*value=""" & Clean & """").Groups(1).Value
        ' An empty review text must be refused with the illegal-submit message.
        Assert.Contains("非法提交", B.Post("Admin_HotelReviews.aspx?id=" & OId, Html, Box, Clean, "R_Text", "", "Submit1", "审核通过并发布"))
        ' Keeps only the first impression, raises the fourth rating to 4, and keeps and retitles
        ' one picture.
        B.Post("Admin_HotelReviews.aspx?id=" & OId, Html, Box, Clean, "R_Rating_3", "4", "R_Text", "房间很好", "P_Preview_" & Kept, "1", "P_Title_" & Kept, "海景", "Submit1", "审核通过并发布")

        ' Mark goes from 4 to 5, and ratings 5+4+4+4 give the count of 17. The second impression
        ' is dropped, one picture is counted, and bonus goes from 20 to 21.
        Assert.Equal("5|5,4,4,4|," & Clean & "|房间很好|17|1|21", Field("Select Cast(O_Mark As nvarchar(9))+'|'+Cast(O_R_Rating_0 As nvarchar(9))+','+Cast(O_R_Rating_1 As nvarchar(9))+','+Cast(O_R_Rating_2 As nvarchar(9))+','+Cast(O_R_Rating_3 As nvarchar(9))+'|'+O_R_Impression+'|'+O_R_Text+'|'+Cast(O_R_Count As nvarchar(9))+'|'+Cast(O_R_Pics As nvarchar(9))+'|'+Cast(O_BonusCount As nvarchar(9)) From [BV_HotelOrder] Where O_ID=" & OId))
        Assert.Equal("1|海景|0", Field("Select Cast(P_Mark As nvarchar(9))+'|'+P_Title+'|'+Cast((Select Count(*) From [BV_HotelPic] Where P_ID=" & Dropped & ") As nvarchar(9)) From [BV_HotelPic] Where P_ID=" & Kept))
        Assert.Equal("21", Field("Select U_Bonus From [BV_User] Where U_ID=" & UId))
        ' The hotel's review count and good-review count each become 1.
        Assert.Equal("1|1", Field("Select Cast(H_Reviewss As nvarchar(9))+'|'+Cast(H_HaoPing As nvarchar(9)) From [BV_Hotel] Where H_ID=" & HId))
        ' Publishing builds the "a" thumbnail for the kept picture.
        Assert.True(IO.File.Exists(StringExt.FormatPic(SiteFile(Pics(0)), "a")))
    End Sub

    <Fact>
    Public Sub QuestionsAreAnsweredAndDeleted()
        Dim B As New Browser() : B.SignInAdmin()
        Dim HId As Integer = NewHotel(), UId As Integer = NewMember(), N As String = U()
        Dim Q1 As Integer = Insert("Insert into [BV_Questions] (Q_Adid,Q_UserID,Q_Questions,Q_Type) values (" & HId & "," & UId & ",'有停车场吗" & N & "',0)")
        ' The second question is stored under user 1 rather than the new member.
        Dim Q2 As Integer = Insert("Insert into [BV_Questions] (Q_Adid,Q_UserID,Q_Questions,Q_Type) values (" & HId & ",1,'能带宠物吗" & N & "',0)")
        Assert.Contains("能带宠物吗" & N, B.Get("Admin_HotelQuestions.aspx"))
        ' Saves an empty answer, which must stay empty.
        B.Post("Admin_HotelQuestions.aspx?act=save&ID=" & Q2, "", "Q_Questions", "能带宠物吗" & N, "Q_Answers", "")
        B.Post("Admin_HotelQuestions.aspx?act=save&ID=" & Q1, "", "Q_Questions", "有停车场吗" & N, "Q_Answers", "有，免费。" & vbCrLf & "It's free.")
        ' The line break is stored as <br />, and the straight apostrophe becomes a typographic
        ' one.
        Assert.Equal("有，免费。<br />It’s free.", Field("Select Q_Answers From [BV_Questions] Where Q_ID=" & Q1))
        Assert.Equal("", Field("Select Q_Answers From [BV_Questions] Where Q_ID=" & Q2))
        ' The delete request's page must no longer list the question.
        Assert.DoesNotContain("能带宠物吗" & N, B.Get("Admin_HotelQuestions.aspx?act=del&Q_ID=" & Q2))
    End Sub
End Class
