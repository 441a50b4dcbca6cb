' Serves the admin form that adds a ticket to a scenery or edits an existing one. Page_Load reads
' ID (ticket) and SID (scenery) from the query string on every request, and a zero ID selects add
' mode. On the first load it titles the page with the scenery name and, when editing, fills the
' fields. Button1_Click depends on ThisID and ThisSID, which ASP.NET sets in Page_Load before it
' runs the click handler.
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports BrisaVia.BLL


Partial Public Class Admin_Tickets
    Inherits System.Web.UI.Page

    Private ThisID As Integer
    Private ThisSID As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("24,25")
        ThisID = Val(Request.QueryString.Item("ID"))
        ThisSID = Val(Request.QueryString.Item("SID"))
        ' At least one ID must be non-zero; ID=0&SID=0, or values that Val turns into 0, end the
        ' response here.
        If ThisID = 0 And ThisSID = 0 Then
            Response.Write("参数错误")
            Response.End()
        End If
        
        If IsPostBack = False Then
            
            If ThisID = 0 Then
                Admin.CheckPermissions("24")
                Dim _Scenery As DataTable = SceneryData.GetData(ThisSID, "S_Name")
                If _Scenery.Rows.Count = 0 Then
                    _Scenery = Nothing
                    Response.Write("参数错误")
                    Response.End()
                End If
                navIgation.Text = "添加门票(" & _Scenery.Rows(0).Item("S_Name").ToString & ")"
                _Scenery = Nothing
                ListUrl.NavigateUrl = "Admin_TicketsList.aspx?id=" & ThisSID
                
            Else
                Admin.CheckPermissions("25")
                Dim _Tickets As DataTable = TicketsData.GetData(ThisID, "")
                If _Tickets.Rows.Count = 0 Then
                    _Tickets.Dispose()
                    Response.Write("参数错误")
                    Response.End()
                End If
                ' The scenery comes from the ticket's own T_SceneryID rather than from SID, so an
                ' edit link needs only ID.
                Dim _Scenery As DataTable = SceneryData.GetData(_Tickets.Rows(0).Item("T_SceneryID"), "S_ID,S_Name")
                If _Scenery.Rows.Count = 0 Then
                    _Scenery.Dispose()
                    _Tickets.Dispose()
                    Response.Write("参数错误")
                    Response.End()
                End If
                ' The list link points to the ticket's real scenery; this value lasts only for
                ' this request.
                ThisSID = _Scenery.Rows(0).Item("S_ID")
                navIgation.Text = "修改门票(" & _Scenery.Rows(0).Item("S_Name").ToString & ")"
                _Scenery.Dispose()
                ListUrl.NavigateUrl = "Admin_TicketsList.aspx?id=" & ThisSID
                
                T_Name.Text = _Tickets.Rows(0).Item("T_Name").ToString
                T_RackRate.Text = _Tickets.Rows(0).Item("T_RackRate")
                T_Price.Text = _Tickets.Rows(0).Item("T_Price")
                T_DiscountPrice.Text = _Tickets.Rows(0).Item("T_DiscountPrice")
                T_Bonus.Text = _Tickets.Rows(0).Item("T_Bonus")
                T_OrderId.Text = _Tickets.Rows(0).Item("T_OrderId")
                _Tickets.Dispose()
            End If
        End If
    End Sub


    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The mode is derived again from the query-string ID: ThisID=5 needs permission 25 (edit),
        ' and ThisID=0 needs 24 (add).
        Admin.CheckPermissions(If(ThisID > 0, "25", "24"))
        Dim strName As String = StringExt.FilterStr(T_Name.Text, False)
        ' Val reads the leading number, so "120abc" gives 120 and "abc" gives 0, which the check
        ' below rejects.
        Dim intRackRate As Integer = Val(T_RackRate.Text)
        Dim intPrice As Integer = Val(T_Price.Text)
        Dim intBonus As Integer = Val(T_Bonus.Text)
        Dim intDiscountPrice As Integer = Val(T_DiscountPrice.Text)
        ' Bonus and order number are not checked here, so they may be 0.
        If strName = "" OrElse intRackRate < 1 OrElse intPrice < 1 OrElse intDiscountPrice < 1 Then
            Response.Write("非法提交")
            Response.End()
        End If
        If ThisID > 0 Then
            TicketsData.UpDate(ThisID, strName, intRackRate, intPrice, intDiscountPrice, intBonus, Val(T_OrderId.Text))
            ' The scenery is read back so the browser returns to that scenery's ticket list.
            Response.Write("<script>location='Admin_TicketsList.aspx?ID=" & TicketsData.GetData(ThisID, "T_SceneryID").Rows(0).Item("T_SceneryID") & "';</script>")
        Else
            TicketsData.Add(ThisSID, strName, intRackRate, intPrice, intDiscountPrice, intBonus, Val(T_OrderId.Text))
            ' The form reloads for the same scenery so another ticket can be entered.
            Response.Write("<script>location='?SID=" & ThisSID & "';</script>")
        End If
        Response.End()
    End Sub
End Class
