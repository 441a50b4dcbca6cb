Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports BrisaVia.BLL


Partial Public Class Admin_RoomList
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The hotel whose rooms are listed (QueryString ID).
    ''' </summary>
    Private ThisID As Integer


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        ' The page opens for any of rights 18, 19 and 20, and delete and edit then check rights 20
        ' and 19 on their own.
        Admin.CheckPermissions("18,19,20")
        ' act is filtered and lower-cased, so "DEL" and "del" match alike.
        Dim ThisAct As String = LCase(StringExt.FilterStr(Request.QueryString.Item("act"), False))
        ThisID = Val(Request.QueryString.Item("ID"))

        If ThisAct = "del" Then
            Admin.CheckPermissions("20")
            ' Del reads the room ids from QueryString R_ID and recounts the hotel's price range
            ' from the rooms left.
            RoomData.Del()
            ' Each action redirects to the list for the same hotel, dropping act from the address
            ' so a reload does not repeat it.
            Response.Write("<script>location='?ID=" & ThisID & "';</script>")
            Response.End()
        ElseIf ThisAct = "edit" Then
            Admin.CheckPermissions("19")
            Edit()
            Response.Write("<script>location='?ID=" & ThisID & "';</script>")
            Response.End()
        End If

        ' Reached only when no action ran, and an unknown hotel id stops the page.
        Dim _Hotel As DataTable = HotelData.GetData(ThisID, "H_Name")
        If _Hotel.Rows.Count = 0 Then
            _Hotel.Dispose()
            Response.Write("参数错误")
            Response.End()
        End If
        navIgation.Text = "(" & _Hotel.Rows(0).Item("H_Name").ToString & ")"
        _Hotel.Dispose()
        AddRoom.NavigateUrl = "Admin_Room.aspx?HID=" & ThisID

        ' Lists all rooms of the hotel on one page by asking for page 1 with page size and record
        ' count both 1000, ordered by R_OrderID and then R_ID.
        Repeater.DataSource = Procedure.CommonPage("R_ID,R_Name,R_BedCategory,R_RackRate,R_Price,R_Bonus,R_OrderID", "[" & StringExt.TablePrefix & "Room]", "R_HotelID=" & ThisID, " Order By R_OrderID,R_ID", 1000, 1, 1000)
        Repeater.DataBind()
    End Sub

    ''' <summary>
    ''' For each room, reads one name field and one order field, named R_Name_ and R_OrderID_
    ''' followed by the room id.
    ''' </summary>
    Sub Edit()
        ' R_ID carries the submitted room ids separated by commas; only rooms of this hotel change.
        Dim R_ID As String() = Split(StringExt.FilterStr(Request.Form.Item("R_ID"), False).Replace(" ", ""), ",")
        Dim Name As String
        Dim RID As Integer
        For I As Integer = 0 To UBound(R_ID)
            RID = Val(R_ID(I))
            Name = Trim(Request.Form.Item("R_Name_" & RID))
            ' Ids of 0, blank names and rooms whose R_HotelID is not this hotel are skipped, so
            ' rooms of other hotels are left as they are.
            If RID > 0 AndAlso Name <> "" AndAlso RoomData.GetData(RID, "R_HotelID").Select("R_HotelID=" & ThisID).Length > 0 Then
                RoomData.UpDateNameOrder(RID, Name, Val(Request.Form.Item("R_OrderID_" & RID)))
            End If
        Next
    End Sub

End Class
