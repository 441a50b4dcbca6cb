' Admin list of hotel orders that can be filtered by hotel, room and user Ids from the query
' string and searched by order number or user name. Page_Load runs on every request. It may delete
' an order, then builds the Where clause and sets the pager's RecordCount. BindData pages the
' joined order, hotel, room and user rows with that clause.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BrisaVia.BLL

Partial Class Admin_HotelOrder
    Inherits System.Web.UI.Page
    Private HId, RId, UId As Integer
    Private Where As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("11,12")
        HId = Val(Request.QueryString("HId"))
        RId = Val(Request.QueryString("RId"))
        UId = Val(Request.QueryString("UId"))

        ' The delete needs permission 12 and does not redirect, so the same request goes on to
        ' list the remaining orders.
        If StringExt.FilterStr(Request.QueryString("act"), False).ToLower = "del" Then
            Admin.CheckPermissions("12")
            HotelOrder.Del(StringExt.FilterStr(Request.QueryString("ID"), False))
        End If

        Dim keyword As String = StringExt.FilterStr(Request.QueryString("key"), False)
        Dim searchType As Integer = Val(Request.QueryString("t"))
        If keyword.Length > 0 Then
            If searchType = 1 Then
                Where = " And O_Number='" & keyword.Replace("'", "''") & "'"
            ElseIf searchType = 2 Then
                ' A name search replaces any UId from the query string. An unknown name becomes
                ' -1, so the UId <> 0 test still adds a user filter rather than dropping it and
                ' listing every order.
                UId = Member.GetNameByID(keyword)
                If UId = 0 Then
                    UId = -1
                End If
            End If
        End If
        Me.T.SelectedValue = searchType
        Me.Key.Text = keyword

        If HId > 0 Then
            Where = Where & " And O_HotelId=" & HId
        End If
        If RId > 0 Then
            Where = Where & " And O_RoomId=" & RId
        End If

        If UId <> 0 Then
            Where = Where & " And O_UserId=" & UId
        End If

        ' Mid is 1-based, so this drops the leading " And" but keeps the space: " And O_HotelId=5"
        ' becomes " O_HotelId=5".
        If Where <> "" Then Where = Mid(Where, 5)

        Me.BrisaViaPage.RecordCount = HotelOrder.Count(Where)
    End Sub

    Public Sub BindData(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Repeater.DataSource = Procedure.CommonPage("O_ID,O_Number,O_HotelId,H_Name,O_RoomId,R_Name,U_Name,U_ID,O_StartDate,O_StopDate,O_Rooms,O_FeesCount,O_BonusCount,O_Arrivelatetime,O_Mark", "[" & StringExt.TablePrefix & "HotelOrder] INNER JOIN [" & StringExt.TablePrefix & "Hotel] On O_HotelId=H_Id INNER JOIN [" & StringExt.TablePrefix & "Room] ON O_RoomID=R_Id INNER JOIN [" & StringExt.TablePrefix & "User] ON O_UserID=U_Id", Where, " Order By O_ID Desc", Me.BrisaViaPage.PageSize, Me.BrisaViaPage.CurrentPageIndex, Me.BrisaViaPage.RecordCount)
        Me.Repeater.DataBind()
    End Sub

End Class
