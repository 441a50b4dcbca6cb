' Admin settings page that loads site-wide settings from WebCache.Sys into form controls on the
' first request and writes them back when Button1 is clicked. Several settings are single strings
' split on "§" and read back as String() arrays, so each array index is bound to one control. Load
' and save must therefore keep the same field order. Both paths run only after the login and
' permission checks in Page_Load. On save, review thresholds are normalised, and if they changed,
' the Hotel, Scenery and Line tables have their review counts recomputed before the new thresholds
' are cached.
Imports BrisaVia.BLL,BrisaVia.DbHelpers
Imports System.Text

Partial Class Admin_Sysset
    Inherits System.Web.UI.Page
    Dim Dr As System.Data.DataTable
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A result of 0 sends the top frame to the login page, and Response.End stops the request,
        ' so neither the form fill nor any save handler runs.
        If Admin.CheckLogin() = 0 Then
            Response.Write ("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End
        End If
        ' Runs on every request, postbacks included, so the save handler is never reached without
        ' passing this check.
        Admin.CheckPermissions("")
        ' Controls are filled only on the first request; on a postback this is skipped so the
        ' admin's edits survive into Button1_Click instead of being overwritten by cached values.
        If Not IsPostBack Then
            HotelSupportCards.Text = WebCache.Sys.Read("HotelSupportCards")
			HotelServicesProject.Text = WebCache.Sys.Read("HotelServicesProject")
			HotelCateringServices.Text = WebCache.Sys.Read("HotelCateringServices")
			HotelEntertainment.Text = WebCache.Sys.Read("HotelEntertainment")
			HotelFacility.Text = WebCache.Sys.Read("HotelFacility")
			BedCategory.Text = WebCache.Sys.Read("BedCategory")
			RoomCategory.Text = WebCache.Sys.Read("RoomCategory")
			HotelAdvance.Text = WebCache.Sys.Read("HotelAdvance")
            HotelMaxBooking.Text = WebCache.Sys.Read("HotelMaxBooking")
        
            ' The indexes here must match the append order in Button1_Click, which writes 30
            ' fields (0 to 29). Index 21 is saved as 0, and indexes 22, 23 and 26 are saved empty,
            ' so none of those four is bound to a control.
            Dim WebSet() As String = CType(WebCache.Sys.Read("WebSet"), String())
            WebSet_0.Text = WebSet(0)
            WebSet_1.Text = WebSet(1)
            WebSet_2.Text = WebSet(2)
            WebSet_3.Text = WebSet(3)
            WebSet_4.Text = WebSet(4)
            WebSet_5.Text = WebSet(5)
            WebSet_6.Text = WebSet(6)
            WebSet_7.Text = WebSet(7)
            WebSet_8.Text = WebSet(8)
            WebSet_9.SelectedValue = WebSet(9)
            ' The stored value holds "<br />" tags for line breaks; they are shown as real line
            ' breaks in the text box.
            WebSet_10.Text = Replace(WebSet(10), "<br />", vbCrLf)
            WebSet_11.SelectedValue = WebSet(11)
            WebSet_12.SelectedValue = WebSet(12)
            WebSet_13.Text = WebSet(13)
            WebSet_14.Text = WebSet(14)
            WebSet_15.Text = WebSet(15)
            WebSet_16.Text = WebSet(16)
            ' Only the exact string "1" ticks the box, matching the 1/0 that save writes.
            WebSet_17.Checked= IIf(WebSet(17) = "1", True, False)
            ' Stored as a comma list, edited one entry per line.
            WebSet_18.Text = Replace(WebSet(18), ",", vbCrLf)
            WebSet_19.Text = WebSet(19)
            WebSet_20.Text = WebSet(20)
            WebSet_24.Text = WebSet(24)
            WebSet_25.Value = WebSet(25)
            WebSet_27.Text = WebSet(27)
			WebSet_28.Text = WebSet(28)
			WebSet_29.Text = WebSet(29)

            ' HotelReviews holds 11 fields. Index 6 is a "|"-separated list of numbers, and
            ' indexes 9 and 10 are the count thresholds that drive the recalculation in
            ' Button1_Click.
            Dim HotelReviews() As String = CType(WebCache.Sys.Read("HotelReviews"), String())
            HotelReviews_0.Text = HotelReviews(0)
            HotelReviews_1.Text = HotelReviews(1)
            HotelReviews_2.Text = HotelReviews(2)
            HotelReviews_3.Text = HotelReviews(3)
            HotelReviews_4.Text = HotelReviews(4)
            HotelReviews_5.Text = HotelReviews(5)
            HotelReviews_6.Text = HotelReviews(6)
            HotelReviews_7.Text = HotelReviews(7)
            HotelReviews_8.Text = HotelReviews(8)
            HotelReviews_9.Text = HotelReviews(9)
            HotelReviews_10.Text = HotelReviews(10)
			
			Dim SceneryReviews() As String = CType(WebCache.Sys.Read("SceneryReviews"), String())
            SceneryReviews_0.Text = SceneryReviews(0)
            SceneryReviews_1.Text = SceneryReviews(1)
            SceneryReviews_2.Text = SceneryReviews(2)
            SceneryReviews_3.Text = SceneryReviews(3)
            SceneryReviews_4.Text = SceneryReviews(4)
            SceneryReviews_5.Text = SceneryReviews(5)
            SceneryReviews_6.Text = SceneryReviews(6)
            SceneryReviews_7.Text = SceneryReviews(7)
            SceneryReviews_8.Text = SceneryReviews(8)
            SceneryReviews_9.Text = SceneryReviews(9)
            SceneryReviews_10.Text = SceneryReviews(10)
			
			Dim LineReviews() As String = CType(WebCache.Sys.Read("LineReviews"), String())
            LineReviews_0.Text = LineReviews(0)
            LineReviews_1.Text = LineReviews(1)
            LineReviews_2.Text = LineReviews(2)
            LineReviews_3.Text = LineReviews(3)
            LineReviews_4.Text = LineReviews(4)
            LineReviews_5.Text = LineReviews(5)
            LineReviews_6.Text = LineReviews(6)
            LineReviews_7.Text = LineReviews(7)
            LineReviews_8.Text = LineReviews(8)
            LineReviews_9.Text = LineReviews(9)
            LineReviews_10.Text = LineReviews(10)

            Dim UpSet() As String = CType(WebCache.Sys.Read("UpSet"), String())
            UpSet_0.Text = UpSet(0)
            UpSet_1.Text = UpSet(1)
            UpSet_2.Text = UpSet(2)
            UpSet_3.Text = UpSet(3)
            UpSet_4.Text = UpSet(4)
            UpSet_5.Text = UpSet(5)
            UpSet_6.Text = UpSet(6)
            ' The box is only ever ticked here, never cleared, so it relies on the control's
            ' initial unchecked state.
            If UpSet(7) = "1" Then
                UpSet_7.Checked = True
            End If
            UpSet = Nothing

            ' Shown from the WebSet properties but saved as a single four-field "WebContact"
            ' string in the same order.
            WebContact_0.Text = BrisaVia.BLL.WebSet.Email
            WebContact_1.Text = BrisaVia.BLL.WebSet.Tel
            WebContact_2.Text = BrisaVia.BLL.WebSet.QQ
            WebContact_3.Text = BrisaVia.BLL.WebSet.Address

            ' Save stores these as "switch§0§code", with a fixed 0 in the middle field.
            RegSwitch.SelectedValue = Member.RegSwitch
            RegCode.SelectedValue = Member.RegCode
            RegClose.Text = Replace(Member.RegClose, "<br />", vbCrLf)
        End If
    End Sub
    ''' <summary>
    ''' Writes every group back to WebCache.Sys in turn. Numeric inputs go through Val, so text that
    ''' is not a number is stored as 0. For each review group, the old cached thresholds are read
    ''' before the new ones are written. That comparison must stay ahead of the Write, or the
    ''' recount would never run.
    ''' </summary>
    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        WebCache.Sys.Write("HotelSupportCards", Admin.FilterStr(HotelSupportCards.Text, False))
		WebCache.Sys.Write("HotelServicesProject", Admin.FilterStr(HotelServicesProject.Text, False))
		WebCache.Sys.Write("HotelCateringServices", Admin.FilterStr(HotelCateringServices.Text, False))
		WebCache.Sys.Write("HotelEntertainment", Admin.FilterStr(HotelEntertainment.Text, False))
		WebCache.Sys.Write("HotelFacility", Admin.FilterStr(HotelFacility.Text, False))
		WebCache.Sys.Write("BedCategory", Admin.FilterStr(BedCategory.Text, False))
		WebCache.Sys.Write("RoomCategory", Admin.FilterStr(RoomCategory.Text, False))
		WebCache.Sys.Write("HotelAdvance", Val(HotelAdvance.Text))
        WebCache.Sys.Write("HotelMaxBooking", Val(HotelMaxBooking.Text))
		
        Dim WebSet_All As New System.Text.StringBuilder
        ' Field 17 becomes 1 or 0. For field 18, commas are removed first so they cannot be
        ' mistaken for separators. Next, each "<br /><br />" pair becomes one tag, and the
        ' remaining tags turn into commas. For example, "x<br /><br />y" becomes "x,y", but three
        ' tags in a row leave "x,,y". In field 29, the full-width "｜" is turned into ASCII "|".
        WebSet_All.Append(FilterStr(WebSet_0.Text, False)).Append("§").Append(Admin.FilterStr(WebSet_1.Text, False)).Append("§").Append(Admin.FilterStr(WebSet_2.Text, False)).Append("§").Append(Admin.FilterStr(WebSet_3.Text, False)).Append("§").Append(Admin.FilterStr(WebSet_4.Text, False)).Append("§").Append(Admin.FilterStr(WebSet_5.Text, False)).Append("§").Append(Admin.FilterStr(WebSet_6.Text, False)).Append("§").Append(Admin.FilterStr(WebSet_7.Text, False)).Append("§").Append(Admin.FilterStr(WebSet_8.Text, False)).Append("§").Append(Val(WebSet_9.SelectedValue)).Append("§").Append(Admin.FilterStr(WebSet_10.Text, True)).Append("§").Append(Val(WebSet_11.SelectedValue)).Append("§").Append(Val(WebSet_12.SelectedValue)).Append("§").Append(Val(WebSet_13.Text)).Append("§").Append(Admin.FilterStr(WebSet_14.Text, False)).Append("§").Append(Admin.FilterStr(WebSet_15.Text, False)).Append("§").Append(Val(WebSet_16.Text)).Append("§").Append(IIf(WebSet_17.Checked, 1, 0)).Append("§").Append(Replace(Replace(Replace(Admin.FilterStr(WebSet_18.Text, True), ",", ""), "<br /><br />", "<br />"), "<br />", ",")).Append("§").Append(Val(WebSet_19.Text)).Append("§").Append(Val(WebSet_20.Text)).Append("§").Append(0).Append("§§§").Append(FilterStr(WebSet_24.Text, False)).Append("§").Append(FilterStr(WebSet_25.Value.Replace(" ", ""), False)).Append("§").Append("").Append("§").Append(Val(WebSet_27.Text)).Append("§").Append(Val(WebSet_28.Text)).Append("§").Append(FilterStr(WebSet_29.Text, False).Replace("｜", "|"))
        WebCache.Sys.Write("WebSet", WebSet_All.ToString())
        WebSet_All.Remove(0, WebSet_All.Length)
        ' The middle field is always written as 0, whatever was stored before.
        WebCache.Sys.Write("RegSet", RegSwitch.SelectedValue & "§0§" & RegCode.SelectedValue)
        WebCache.Sys.Write("RegClose", Admin.FilterStr(RegClose.Text, True))

		WebCache.Sys.Write("WebContact", Admin.FilterStr(WebContact_0.Text, False) & "§" & Admin.FilterStr(WebContact_1.Text, False) & "§" & Admin.FilterStr(WebContact_2.Text, False) & "§" & Admin.FilterStr(WebContact_3.Text, False))
		
		' Keeps only the entries of the "|" list whose value is above zero, rounded by CInt. For
		' example, "10|abc|0|25.6" gives "|10|26", and the leading bar is then dropped to leave
		' "10|26".
		Dim sArr() As String = HotelReviews_6.Text.Split("|"c),ThumbRatios As String="",i As Int16
        For i = 0 To sArr.Length-1
            If CInt(Val(sArr(i))) > 0 Then
				ThumbRatios &="|"&CInt(Val(sArr(i)))
            End If
        Next
		If ThumbRatios<>"" Then ThumbRatios = ThumbRatios.Substring (1)
		
		' Any value below 2 becomes 1 (for example 0 or 1.5). Field 9 is then forced above field
		' 10: with 10=4 and 9=3, field 9 becomes 5. The controls are updated so the page shows the
		' adjusted numbers.
		If Val(HotelReviews_10.Text)<2 Then HotelReviews_10.Text=1
		If Val(HotelReviews_9.Text) <= Val(HotelReviews_10.Text) Then HotelReviews_9.Text = Val(HotelReviews_10.Text) + 1
		' The recount runs only when either threshold differs from the cached one. For orders with
		' O_Mark=5, O_R_Count at or above field 9 goes to H_HaoPing, counts from field 10 up to
		' field 9 minus 1 go to H_ZhongPing, and the rest go to H_ChaPing. With 9=4 and 10=2,
		' counts of 5, 3 and 1 land in those three columns in turn.
		If Not (Val(HotelReviews_9.Text) = Val(WebCache.Sys.Read("HotelReviews")(9)) AndAlso Val(HotelReviews_10.Text) = Val(WebCache.Sys.Read("HotelReviews")(10))) Then
			DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Hotel] Set H_Reviewss=(Select COUNT(*) From [" & StringExt.TablePrefix & "HotelOrder] Where O_HotelID=H_ID And O_Mark=5);UpDate [" & StringExt.TablePrefix & "Hotel] Set H_HaoPing=(Select COUNT(O_ID) From [" & StringExt.TablePrefix & "HotelOrder] Where O_HotelID=H_ID And O_Mark=5 And O_R_Count>" & Val(HotelReviews_9.Text) - 1 & "),H_ZhongPing=(Select COUNT(O_ID) From [" & StringExt.TablePrefix & "HotelOrder] Where O_HotelID=H_ID And O_Mark=5 And O_R_Count>" & Val(HotelReviews_10.Text) - 1 & " And O_R_Count<" & Val(HotelReviews_9.Text) & ") Where H_Reviewss>0")
			' H_ChaPing is derived from the columns set by the previous statement, so this
			' statement must run after it.
			DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Hotel] Set H_ChaPing=H_Reviewss-H_HaoPing-H_ZhongPing Where H_Reviewss>0")
		End If
		' Field 6 is written as the filtered list, and fields 9 and 10 as the adjusted thresholds.
		WebCache.Sys.Write("HotelReviews", Val(HotelReviews_0.Text) & "§" & Val(HotelReviews_1.Text) & "§" & Val(HotelReviews_2.Text) & "§" & Val(HotelReviews_3.Text) & "§" & Val(HotelReviews_4.Text) & "§" & Val(HotelReviews_5.Text) & "§" & ThumbRatios & "§" & Val(HotelReviews_7.Text) & "§" & Val(HotelReviews_8.Text) & "§" & Val(HotelReviews_9.Text) & "§" & Val(HotelReviews_10.Text))
		
		' Same filtering, clamping and conditional recount as the hotel block, applied to the
		' Scenery tables. Here the ChaPing update is sent in the same batch after the other two
		' statements.
		sArr = SceneryReviews_6.Text.Split("|"c)
		ThumbRatios = ""
		For i = 0 To sArr.Length-1
            If CInt(Val(sArr(i))) > 0 Then
				ThumbRatios &="|"&CInt(Val(sArr(i)))
            End If
        Next
		If ThumbRatios<>"" Then ThumbRatios = ThumbRatios.Substring (1)
		If Val(SceneryReviews_10.Text)<2 Then SceneryReviews_10.Text=1
		If Val(SceneryReviews_9.Text) <= Val(SceneryReviews_10.Text) Then SceneryReviews_9.Text = Val(SceneryReviews_10.Text) + 1
		If Not (Val(SceneryReviews_9.Text) = Val(WebCache.Sys.Read("SceneryReviews")(9)) AndAlso Val(SceneryReviews_10.Text) = Val(WebCache.Sys.Read("SceneryReviews")(10))) Then
			DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Scenery] Set S_Reviewss=(Select COUNT(*) From [" & StringExt.TablePrefix & "SceneryOrder] Where O_SceneryID=S_ID And O_Mark=5);UpDate [" & StringExt.TablePrefix & "Scenery] Set S_HaoPing=(Select COUNT(O_ID) From [" & StringExt.TablePrefix & "SceneryOrder] Where O_SceneryID=S_ID And O_Mark=5 And O_R_Count>" & Val(SceneryReviews_9.Text) - 1 & "),S_ZhongPing=(Select COUNT(O_ID) From [" & StringExt.TablePrefix & "SceneryOrder] Where O_SceneryID=S_ID And O_Mark=5 And O_R_Count>" & Val(SceneryReviews_10.Text) - 1 & " And O_R_Count<" & Val(SceneryReviews_9.Text) & ") Where S_Reviewss>0;UpDate [" & StringExt.TablePrefix & "Scenery] Set S_ChaPing=S_Reviewss-S_HaoPing-S_ZhongPing Where S_Reviewss>0")
		End If
		WebCache.Sys.Write("SceneryReviews", Val(SceneryReviews_0.Text) & "§" & Val(SceneryReviews_1.Text) & "§" & Val(SceneryReviews_2.Text) & "§" & Val(SceneryReviews_3.Text) & "§" & Val(SceneryReviews_4.Text) & "§" & Val(SceneryReviews_5.Text) & "§" & ThumbRatios & "§" & Val(SceneryReviews_7.Text) & "§" & Val(SceneryReviews_8.Text) & "§" & Val(SceneryReviews_9.Text) & "§" & Val(SceneryReviews_10.Text))

		' Same steps again for the Line tables and the LineReviews setting.
		sArr = LineReviews_6.Text.Split("|"c)
		ThumbRatios = ""
		For i = 0 To sArr.Length-1
            If CInt(Val(sArr(i))) > 0 Then
				ThumbRatios &="|"&CInt(Val(sArr(i)))
            End If
        Next
		If ThumbRatios<>"" Then ThumbRatios = ThumbRatios.Substring (1)
		If Val(LineReviews_10.Text)<2 Then LineReviews_10.Text=1
		If Val(LineReviews_9.Text) <= Val(LineReviews_10.Text) Then LineReviews_9.Text = Val(LineReviews_10.Text) + 1
		If Not (Val(LineReviews_9.Text) = Val(WebCache.Sys.Read("LineReviews")(9)) AndAlso Val(LineReviews_10.Text) = Val(WebCache.Sys.Read("LineReviews")(10))) Then
			DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Line] Set L_Reviewss=(Select COUNT(*) From [" & StringExt.TablePrefix & "LineOrder] Where O_LineID=L_ID And O_Mark=5);UpDate [" & StringExt.TablePrefix & "Line] Set L_HaoPing=(Select COUNT(O_ID) From [" & StringExt.TablePrefix & "LineOrder] Where O_LineID=L_ID And O_Mark=5 And O_R_Count>" & Val(LineReviews_9.Text) - 1 & "),L_ZhongPing=(Select COUNT(O_ID) From [" & StringExt.TablePrefix & "LineOrder] Where O_LineID=L_ID And O_Mark=5 And O_R_Count>" & Val(LineReviews_10.Text) - 1 & " And O_R_Count<" & Val(LineReviews_9.Text) & ") Where L_Reviewss>0;UpDate [" & StringExt.TablePrefix & "Line] Set L_ChaPing=L_Reviewss-L_HaoPing-L_ZhongPing Where L_Reviewss>0")
		End If
		WebCache.Sys.Write("LineReviews", Val(LineReviews_0.Text) & "§" & Val(LineReviews_1.Text) & "§" & Val(LineReviews_2.Text) & "§" & Val(LineReviews_3.Text) & "§" & Val(LineReviews_4.Text) & "§" & Val(LineReviews_5.Text) & "§" & ThumbRatios & "§" & Val(LineReviews_7.Text) & "§" & Val(LineReviews_8.Text) & "§" & Val(LineReviews_9.Text) & "§" & Val(LineReviews_10.Text))

        ' Eight fields: index 2 is free text, index 7 is the 1/0 checkbox flag, and the rest are
        ' numeric.
        WebCache.Sys.Write("UpSet", Val(UpSet_0.Text) & "§" & Val(UpSet_1.Text) & "§" & FilterStr(UpSet_2.Text, False) & "§" & Val(UpSet_3.Text) & "§" & Val(UpSet_4.Text) & "§" & Val(UpSet_5.Text) & "§" & Val(UpSet_6.Text) & "§" & IIf(UpSet_7.Checked, 1, 0))
    End Sub
    ''' <summary>
    ''' Strips the "§" field separator so the text cannot split a stored record, and doubles each
    ''' apostrophe, as SQL string literals require. For example, "a§b'c" becomes "ab''c".
    ''' </summary>
    Function F(ByVal T As String) As String
        Return Replace(Replace(T, "§", ""), "'", "''")
    End Function
End Class
