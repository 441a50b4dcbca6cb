' An admin page for adding or editing one hotel record, in two passes. Page_Load checks the login
' and permissions, reads the record ID from the query string, fills the dropdowns and checkbox
' lists from cached categories and comma-separated system settings, and on an edit loads the
' stored row into the form. Button1_Click reads the form back, rejects a missing name, city,
' category or body text, looks up the selected city, category and brand, and then either updates
' or adds the record before sending the browser to the hotel list. ThisID is set on every request
' and decides which path both handlers take. The hidden RanNum field carries a random number from
' the first load to the save.
Imports System.Data
Imports System.Text
Imports BrisaVia.BLL

Partial Class Admin_Hotel
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Record ID from the query string: 0 means add and a positive value means edit. Page_Load sets
    ''' it on postbacks too, so Button1_Click can rely on it.
    ''' </summary>
    Dim ThisID As Integer

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' When the check returns 0, a script sends the top frame to the login page and
        ' Response.End stops the request, so nothing below runs.
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If

        ' Both permission codes are accepted at first. On the first load the check is narrowed to
        ' "8" for an add or "9" for an edit once ThisID is known.
        Admin.CheckPermissions("8,9")

        ' Val reads leading digits and gives 0 when there are none. "12abc" becomes 12, and a
        ' missing or non-numeric ID becomes 0, which means add.
        ThisID = Val(Request.QueryString("ID"))

        ' The lists are filled only on the first request. On a postback, view state keeps their
        ' items and selections, and filling them again would duplicate the items.
        If Not IsPostBack Then
            Dim tb As DataTable, i As Integer

            H_CityId.DataSource = WebCache.Category.Read("City")
            H_CityId.DataTextField = "t_name"
            H_CityId.DataValueField = "t_id"
            H_CityId.DataBind()

            H_CategoryId.DataSource = WebCache.Category.Read("HotelCategory")
            H_CategoryId.DataTextField = "t_name"
            H_CategoryId.DataValueField = "t_id"
            H_CategoryId.DataBind()

            tb = WebCache.Category.Read("HotelBrand")
            ' The placeholder has value 0, so choosing no brand is allowed. Button1_Click rejects
            ' 0 only for city and category.
            H_BrandId.Items.Add(New ListItem("请选择", 0))
            For Each dr As DataRow In tb.Rows
                H_BrandId.Items.Add(New ListItem(dr("t_name"), dr("t_id")))
            Next
            tb.Dispose()

            Dim s() As String
            ' Each setting is a comma-separated list, and every piece becomes both the text and
            ' the value of a checkbox. The edit branch and the save both match on these values.
            s = WebCache.Sys.Read("HotelSupportCards").Split(",")
            For i = 0 To UBound(s)
                H_SupportCards.Items.Add(New ListItem(s(i), s(i)))
            Next
            s = WebCache.Sys.Read("HotelServicesProject").Split(",")
            For i = 0 To UBound(s)
                H_ServicesProject.Items.Add(New ListItem(s(i), s(i)))
            Next
            s = WebCache.Sys.Read("HotelCateringServices").Split(",")
            For i = 0 To UBound(s)
                H_CateringServices.Items.Add(New ListItem(s(i), s(i)))
            Next
            s = WebCache.Sys.Read("HotelEntertainment").Split(",")
            For i = 0 To UBound(s)
                H_Entertainment.Items.Add(New ListItem(s(i), s(i)))
            Next
            s = WebCache.Sys.Read("HotelFacility").Split(",")
            For i = 0 To UBound(s)
                H_Facility.Items.Add(New ListItem(s(i), s(i)))
            Next

            ' No ID means a new hotel: it checks the add permission and creates a fresh random
            ' number for the hidden field, which the save reads back on postback.
            If ThisID = 0 Then
                Admin.CheckPermissions("8")
                navIgation.Text = "添加酒店"
                RanNum.Value = StringExt.GetRanNum()
            Else
                Admin.CheckPermissions("9")
                tb = HotelData.GetData(ThisID, "")
                ' An ID with no matching row stops the request here, so the Rows(0) reads below
                ' are never reached with an empty table.
                If tb.Rows.Count = 0 Then
                    tb.Dispose()
                    Response.Write("参数错误")
                    Response.End()
                End If

                navIgation.Text = "修改酒店"
                ' An edit keeps the random number already stored with the record instead of making
                ' a new one.
                RanNum.Value = tb.Rows(0)("H_RanNum").ToString
                H_Name.Text = tb.Rows(0)("H_Name").ToString
                H_CityId.SelectedValue = tb.Rows(0)("H_CityId")
                H_CategoryId.SelectedValue = tb.Rows(0)("H_CategoryId")
                H_BrandId.SelectedValue = tb.Rows(0)("H_BrandId")
                H_Text.Text = tb.Rows(0)("H_Text").ToString
                H_OpeningDate.Text = tb.Rows(0)("H_OpeningDate").ToString
                H_Add.Text = tb.Rows(0)("H_Add").ToString
                H_Nid.Value = tb.Rows(0)("H_Nid").ToString
                ' Stored multi-line fields contain <br /> and &nbsp;. These are turned back into
                ' line breaks and spaces for editing. The same fields are saved through FilterStr
                ' with True.
                H_Traffic.Text = tb.Rows(0)("H_Traffic").ToString.Replace("<br />", vbCrLf).Replace("&nbsp;", " ")
                H_Environment.Text = tb.Rows(0)("H_Environment").ToString.Replace("<br />", vbCrLf).Replace("&nbsp;", " ")
                H_Distance.Text = tb.Rows(0)("H_Distance").ToString.Replace("<br />", vbCrLf).Replace("&nbsp;", " ")
                H_ContactWay.Text = tb.Rows(0)("H_ContactWay").ToString
                H_Prompt.Text = tb.Rows(0)("H_Prompt").ToString.Replace("<br />", vbCrLf).Replace("&nbsp;", " ")
                H_AdditionalServices.Text = tb.Rows(0)("H_AdditionalServices").ToString.Replace("<br />", vbCrLf).Replace("&nbsp;", " ")
                H_Video.Text = tb.Rows(0)("H_Video").ToString
                H_OrderId.Text = tb.Rows(0)("H_OrderId")
                ' Flags are stored as 1 for on. Any other value leaves the checkbox in its default
                ' unchecked state.
                If tb.Rows(0)("H_Tj") = 1 Then
                    H_TJ.Checked = True
                End If
                If tb.Rows(0)("H_Restaurants") = 1 Then
                    H_Restaurants.Checked = True
                End If
                If tb.Rows(0)("H_Swimming") = 1 Then
                    H_Swimming.Checked = True
                End If
                If tb.Rows(0)("H_Airbus") = 1 Then
                    H_Airbus.Checked = True
                End If
                If tb.Rows(0)("H_Internet") = 1 Then
                    H_Internet.Checked = True
                End If
                If tb.Rows(0)("H_Parking") = 1 Then
                    H_Parking.Checked = True
                End If
                If tb.Rows(0)("H_Fitness") = 1 Then
                    H_Fitness.Checked = True
                End If
                Dim str As String
                ' The stored list is wrapped in commas and each item is searched as ",value,", so
                ' only whole items match. With a stored "A,BC", item "B" looks for ",B," in
                ' ",A,BC," and stays unchecked, while "A" and "BC" are checked.
                str = "," & tb.Rows(0)("H_SupportCards").ToString & ","
                For i = 0 To H_SupportCards.Items.Count - 1
                    If InStr(str, "," & H_SupportCards.Items(i).Value & ",") > 0 Then
                        H_SupportCards.Items(i).Selected = True
                    End If
                Next
                str = "," & tb.Rows(0)("H_ServicesProject").ToString & ","
                For i = 0 To H_ServicesProject.Items.Count - 1
                    If InStr(str, "," & H_ServicesProject.Items(i).Value & ",") > 0 Then
                        H_ServicesProject.Items(i).Selected = True
                    End If
                Next
                str = "," & tb.Rows(0)("H_CateringServices").ToString & ","
                For i = 0 To H_CateringServices.Items.Count - 1
                    If InStr(str, "," & H_CateringServices.Items(i).Value & ",") > 0 Then
                        H_CateringServices.Items(i).Selected = True
                    End If
                Next
                str = "," & tb.Rows(0)("H_Entertainment").ToString & ","
                For i = 0 To H_Entertainment.Items.Count - 1
                    If InStr(str, "," & H_Entertainment.Items(i).Value & ",") > 0 Then
                        H_Entertainment.Items(i).Selected = True
                    End If
                Next
                str = "," & tb.Rows(0)("H_Facility").ToString & ","
                For i = 0 To H_Facility.Items.Count - 1
                    If InStr(str, "," & H_Facility.Items(i).Value & ",") > 0 Then
                        H_Facility.Items(i).Selected = True
                    End If
                Next

                tb.Dispose()
            End If
            s = Nothing
        End If
    End Sub

    Protected Sub Button1_Click(sender As Object, e As System.EventArgs) Handles Button1.Click
        ' The narrowed permission is checked again here because the narrowing in Page_Load runs
        ' only on the first request, not on this postback.
        Admin.CheckPermissions(If(ThisID > 0, "9", "8"))
        ' These locals have the same names as the controls, so the control values are reached
        ' below through Me.
        Dim H_Name As String, H_CityId As Integer, H_CityName As String = "", H_CategoryId As Integer, H_CategoryName As String = "",
        H_Text As String, H_BrandId As Integer, H_BrandName As String = "", H_BrandEn As String = "",
        H_Video As String, H_OrderId As Integer, sRanNum As String

        H_Name = StringExt.FilterStr(Me.H_Name.Text, False)
        H_CityId = Val(Me.H_CityId.SelectedValue)
        Category.City.GetData(H_CityId, H_CityName)
        H_CategoryId = Val(Me.H_CategoryId.SelectedValue)
        Category.HotelCategory.GetData(H_CategoryId, H_CategoryName, "")
        ' The body is converted from UBB to HTML before the empty check, so the check tests the
        ' converted text.
        H_Text = Ubb.ubb2html(Me.H_Text.Text)
        H_BrandId = Val(Me.H_BrandId.SelectedValue)
        Category.HotelBrand.GetData(H_BrandId, H_BrandName, H_BrandEn, "")
        H_Video = StringExt.FilterStr(Me.H_Video.Text, False)
        H_OrderId = Val(Me.H_OrderId.Text)

        ' Missing required fields stop the request, so nothing is saved and no upload routine
        ' runs.
        If H_Name = "" OrElse H_CityId = 0 OrElse H_CategoryId = 0 OrElse H_Text = "" Then
            Response.Write("非法提交")
            Response.End()
        End If

        ' On an edit, the random number comes from the stored row and the posted hidden field is
        ' ignored. A missing row stops the request, as in Page_Load.
        If ThisID > 0 Then
            Dim tb As DataTable
            tb = HotelData.GetData(ThisID, "")
            If tb.Rows.Count = 0 Then
                tb.Dispose()
                Response.Write("参数错误")
                Response.End()
            End If
            sRanNum = tb.Rows(0)("H_RanNum").ToString
            tb.Dispose()
        Else
            ' On an add, the random number made on the first load is read back from the hidden
            ' field and passed through FilterStr.
            sRanNum = StringExt.FilterStr(RanNum.Value, False)
        End If

        ' The upload routines receive the random number and the converted body text before the
        ' record is written.
        Upload.UpdateUp(Upload.Extraction(sRanNum, H_Text), sRanNum)

        Dim SupportCards As StringBuilder, ServicesProject As StringBuilder, CateringServices As StringBuilder,
                Entertainment As StringBuilder, Facility As StringBuilder
        SupportCards = New StringBuilder
        ServicesProject = New StringBuilder
        CateringServices = New StringBuilder
        Entertainment = New StringBuilder
        Facility = New StringBuilder

        ' Each selected value is added with a leading comma, and that first comma is removed
        ' afterwards. Selecting A and C builds ",A,C", which becomes "A,C". With nothing selected
        ' the length is 0, so Remove is skipped and an empty string is saved. The same pattern
        ' repeats for the four lists below.
        For i As Integer = 0 To H_SupportCards.Items.Count - 1
            If H_SupportCards.Items(i).Selected = True Then
                SupportCards.Append(",").Append(H_SupportCards.Items(i).Value)
            End If
        Next
        If SupportCards.ToString.Length > 0 Then SupportCards.Remove(0, 1)

        For i As Integer = 0 To H_ServicesProject.Items.Count - 1
            If H_ServicesProject.Items(i).Selected = True Then
                ServicesProject.Append(",").Append(H_ServicesProject.Items(i).Value)
            End If
        Next
        If ServicesProject.ToString.Length > 0 Then ServicesProject.Remove(0, 1)

        For i As Integer = 0 To H_CateringServices.Items.Count - 1
            If H_CateringServices.Items(i).Selected = True Then
                CateringServices.Append(",").Append(H_CateringServices.Items(i).Value)
            End If
        Next
        If CateringServices.ToString.Length > 0 Then CateringServices.Remove(0, 1)

        For i As Integer = 0 To H_Entertainment.Items.Count - 1
            If H_Entertainment.Items(i).Selected = True Then
                Entertainment.Append(",").Append(H_Entertainment.Items(i).Value)
            End If
        Next
        If Entertainment.ToString.Length > 0 Then Entertainment.Remove(0, 1)

        For i As Integer = 0 To H_Facility.Items.Count - 1
            If H_Facility.Items(i).Selected = True Then
                Facility.Append(",").Append(H_Facility.Items(i).Value)
            End If
        Next
        If Facility.ToString.Length > 0 Then Facility.Remove(0, 1)

        ' Update and Add take the same values in the same order, except that Add also takes the
        ' random number. Checkboxes are sent as 1 or 0. Multi-line fields are filtered with True,
        ' matching the <br /> and &nbsp; reversal when Page_Load loads them.
        If ThisID > 0 Then
            HotelData.UpDate(ThisID, H_Name, H_CityId, H_CategoryId, H_BrandId, H_BrandName, H_Text,
                             StringExt.FilterStr(Me.H_OpeningDate.Text, False), StringExt.FilterStr(Me.H_Add.Text, False), StringExt.FilterStr(Me.H_Nid.Value, False),
                             StringExt.FilterStr(Me.H_Traffic.Text, True), StringExt.FilterStr(Me.H_Environment.Text, True), StringExt.FilterStr(Me.H_Distance.Text, True), StringExt.FilterStr(Me.H_ContactWay.Text, False),
                             StringExt.FilterStr(Me.H_Prompt.Text, True), SupportCards.ToString, StringExt.FilterStr(Me.H_AdditionalServices.Text, True),
                             IIf(Me.H_Restaurants.Checked = True, 1, 0), IIf(Me.H_Swimming.Checked = True, 1, 0), IIf(Me.H_Fitness.Checked = True, 1, 0),
                             IIf(Me.H_Airbus.Checked = True, 1, 0), IIf(Me.H_Internet.Checked = True, 1, 0), IIf(Me.H_Parking.Checked = True, 1, 0),
                             ServicesProject.ToString, CateringServices.ToString, Entertainment.ToString, Facility.ToString,
                             IIf(Me.H_TJ.Checked = True, 1, 0), H_Video, H_OrderId
                         )
        Else
            HotelData.Add(H_Name, H_CityId, H_CategoryId, H_BrandId, H_BrandName, H_Text,
                          StringExt.FilterStr(Me.H_OpeningDate.Text, False), StringExt.FilterStr(Me.H_Add.Text, False), StringExt.FilterStr(Me.H_Nid.Value, False),
                          StringExt.FilterStr(Me.H_Traffic.Text, True), StringExt.FilterStr(Me.H_Environment.Text, True), StringExt.FilterStr(Me.H_Distance.Text, True), StringExt.FilterStr(Me.H_ContactWay.Text, False),
                          StringExt.FilterStr(Me.H_Prompt.Text, True), SupportCards.ToString, StringExt.FilterStr(Me.H_AdditionalServices.Text, True),
                          IIf(Me.H_Restaurants.Checked = True, 1, 0), IIf(Me.H_Swimming.Checked = True, 1, 0), IIf(Me.H_Fitness.Checked = True, 1, 0),
                          IIf(Me.H_Airbus.Checked = True, 1, 0), IIf(Me.H_Internet.Checked = True, 1, 0), IIf(Me.H_Parking.Checked = True, 1, 0),
                          ServicesProject.ToString, CateringServices.ToString, Entertainment.ToString, Facility.ToString,
                          IIf(Me.H_TJ.Checked = True, 1, 0), sRanNum, H_Video, H_OrderId
                         )
        End If

        SupportCards = Nothing
        ServicesProject = Nothing
        CateringServices = Nothing
        Entertainment = Nothing
        Facility = Nothing

        ' Both paths end here: a script sends the browser to the hotel list and Response.End stops
        ' any further output.
        Response.Write("<script>location='Admin_HotelList.aspx';</script>")
        Response.End()
    End Sub
End Class
