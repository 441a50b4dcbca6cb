Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports BrisaVia.BLL


Partial Public Class Admin_Room
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' ThisID is the room being edited; zero means a new room is being added.
    ''' </summary>
    Private ThisID As Integer
    ''' <summary>
    ''' ThisHID is the hotel a new room is added under.
    ''' </summary>
    Private ThisHID As Integer

    ''' <summary>
    ''' Runs on every request, including before Button1_Click on a post, so ThisID and ThisHID are
    ''' read again from the query string each time.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        ' 18 adds a room, 19 edits one.
        Admin.CheckPermissions("18,19")
        ' Val gives 0 for a missing or non-numeric value. ID selects edit mode, HID selects add
        ' mode, and the page stops when both are 0.
        ThisID = Val(Request.QueryString.Item("ID"))
        ThisHID = Val(Request.QueryString.Item("HID"))
        If ThisID = 0 And ThisHID = 0 Then
            Response.Write("参数错误")
            Response.End()
        End If

        ' The bed list and the fields are filled only on the first request, so values posted to
        ' Button1_Click are not overwritten. The options come from the comma-separated BedCategory
        ' setting.
        If IsPostBack = False Then
            Dim s() As String = WebCache.Sys.Read("BedCategory").Split(",")
            For i As Integer = 0 To UBound(s)
                R_BedCategory.Items.Add(New ListItem(s(i), s(i)))
            Next
            If ThisID = 0 Then
                ' Add mode needs right 18 and an existing hotel, whose name goes into the heading.
                Admin.CheckPermissions("18")
                Dim _Hotel As DataTable = HotelData.GetData(ThisHID, "H_Name")
                If _Hotel.Rows.Count = 0 Then
                    _Hotel.Dispose()
                    Response.Write("参数错误")
                    Response.End()
                End If
                navIgation.Text = "添加房间(" & _Hotel.Rows(0).Item("H_Name").ToString & ")"
                _Hotel.Dispose()
                ListUrl.NavigateUrl = "Admin_RoomList.aspx?ID=" & ThisHID
            Else
                Admin.CheckPermissions("19")
                ' Edit mode needs right 19. The room is loaded first, and its hotel is then found
                ' through R_HotelID, which replaces any HID from the query string.
                Dim _Room As DataTable = RoomData.GetData(ThisID, "")
                If _Room.Rows.Count = 0 Then
                    _Room.Dispose()
                    Response.Write("参数错误")
                    Response.End()
                End If
                Dim _Hotel As DataTable = HotelData.GetData(_Room.Rows(0).Item("R_HotelID"), "H_ID,H_Name")
                If _Hotel.Rows.Count = 0 Then
                    _Hotel.Dispose()
                    _Room.Dispose()
                    Response.Write("参数错误")
                    Response.End()
                End If
                ThisHID = _Hotel.Rows(0).Item("H_ID")
                navIgation.Text = "修改房间(" & _Hotel.Rows(0).Item("H_Name").ToString & ")"
                _Hotel.Dispose()
                ListUrl.NavigateUrl = "Admin_RoomList.aspx?ID=" & ThisHID

                With _Room.Rows(0)
                    R_Name.Text = .Item("R_Name").ToString
                    ' A stored bed category that is no longer in the configured list is added as
                    ' an option, so setting SelectedValue does not fail.
                    If R_BedCategory.Items.FindByValue(.Item("R_BedCategory").ToString) Is Nothing Then R_BedCategory.Items.Add(.Item("R_BedCategory").ToString)
                    R_BedCategory.SelectedValue = .Item("R_BedCategory").ToString
                    R_RackRate.Text = .Item("R_RackRate")
                    R_Price.Text = .Item("R_Price")
                    R_Friday.Text = .Item("R_Friday")
                    R_Saturday.Text = .Item("R_Saturday")
                    R_Weekend.Text = .Item("R_Weekend")
                    ' Special prices are stored with "|" between entries and shown one per line,
                    ' and Button1_Click turns the lines back into "|".
                    R_SpecialPrice.Text = .Item("R_SpecialPrice").ToString.Replace("|", vbCrLf)
                    R_Area.Text = .Item("R_Area")
                    R_Bonus.Text = .Item("R_Bonus")
                    R_Breakfast.SelectedValue = .Item("R_Breakfast")
                    R_Internet.SelectedValue = .Item("R_Internet")
                    R_Floor.Text = .Item("R_Floor").ToString
                    R_Windows.Text = .Item("R_Windows").ToString
                    R_Bathroom.Text = .Item("R_Bathroom").ToString
                    R_AddBed.SelectedValue = .Item("R_AddBed")
                    R_OrderID.Text = .Item("R_OrderID")
                End With
                _Room.Dispose()
            End If
        End If
    End Sub


    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' On a post, Page_Load only checks rights 18 and 19 together, so the right for the mode in
        ' use is checked here.
        Admin.CheckPermissions(If(ThisID > 0, "19", "18"))
        ' RoomData quotes the texts itself, so they are only trimmed here.
        Dim strName As String = Trim(R_Name.Text)
        ' Val returns a Double that is rounded into the Integer, so "12.7" becomes 13 and text
        ' with no leading digits becomes 0.
        Dim intRackRate As Integer = Val(R_RackRate.Text)
        Dim intPrice As Integer = Val(R_Price.Text)
        ' An empty Friday, Saturday or Sunday price books at the daily price.
        Dim intFriday As Integer = IIf(Val(R_Friday.Text) < 1, intPrice, Val(R_Friday.Text))
        ' For example, a blank Saturday gives Val 0, which is below 1, so the Saturday price takes
        ' intPrice.
        Dim intSaturday As Integer = IIf(Val(R_Saturday.Text) < 1, intPrice, Val(R_Saturday.Text))
        Dim intWeekend As Integer = IIf(Val(R_Weekend.Text) < 1, intPrice, Val(R_Weekend.Text))
        ' Special prices are kept as "M-D:price|M-D:price", the form HotelOrder.Add reads.
        Dim strSpecial As String = R_SpecialPrice.Text.Trim().Replace(vbCr, "").Replace(vbLf, "|").Replace("§", "")
        ' Only the name, rack rate and daily price are required, and a blank or zero price stops
        ' the save. Special price lines "10-1:500" and "10-2:480" have already been joined into
        ' "10-1:500|10-2:480" above.
        If strName = "" OrElse intRackRate < 1 OrElse intPrice < 1 Then
            Response.Write("非法提交")
            Response.End()
        End If
        If ThisID > 0 Then
            ' UpDate returns the room's hotel id, which is used for the redirect because ThisHID
            ' is not looked up again on a post.
            Dim HID As Integer = RoomData.UpDate(ThisID, strName, R_BedCategory.SelectedValue, intRackRate, intPrice, intFriday, intSaturday, intWeekend, strSpecial,
                            Val(R_Area.Text), Val(R_Bonus.Text), Val(R_Breakfast.SelectedValue), Val(R_Internet.SelectedValue),
                            Trim(R_Floor.Text), Trim(R_Windows.Text), Trim(R_Bathroom.Text), Val(R_AddBed.SelectedValue), Val(R_OrderID.Text))
            Response.Write("<script>location='Admin_RoomList.aspx?ID=" & HID & "';</script>")
        Else
            ' ThisHID comes from the query string HID, read in Page_Load on this same post.
            RoomData.Add(ThisHID, strName, R_BedCategory.SelectedValue, intRackRate, intPrice, intFriday, intSaturday, intWeekend, strSpecial,
                         Val(R_Area.Text), Val(R_Bonus.Text), Val(R_Breakfast.SelectedValue), Val(R_Internet.SelectedValue),
                         Trim(R_Floor.Text), Trim(R_Windows.Text), Trim(R_Bathroom.Text), Val(R_AddBed.SelectedValue), Val(R_OrderID.Text))
            ' After adding, reloads an empty add form for the same hotel.
            Response.Write("<script>location='?HID=" & ThisHID & "';</script>")
        End If
        ' Ends the response so the form is not drawn again under the redirect script.
        Response.End()
    End Sub
End Class
