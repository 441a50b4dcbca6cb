' Lists the tickets of one scenery and handles two query-string actions. act=del deletes, and the
' value returned by TicketsData.Del becomes the scenery ID for the list. act=edit saves the names
' and sort orders posted from the list; Edit writes a redirect, and the response ends before any
' listing.
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports BrisaVia.BLL


Partial Public Class Admin_TicketsList
    Inherits System.Web.UI.Page

    Private ThisID As Integer


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("24,25,26")
        ' Lowercasing lets "DEL" or "Edit" match as well.
        Dim ThisAct As String = LCase(StringExt.FilterStr(Request.QueryString.Item("act"), False))
        ThisID = Val(Request.QueryString.Item("ID"))

        If ThisAct = "del" Then
            Admin.CheckPermissions("26")
            ThisID = TicketsData.Del()

        ElseIf ThisAct = "edit" Then
            Admin.CheckPermissions("25")
            Edit()
            Response.End()
        End If

        Dim _Scenery As DataTable = SceneryData.GetData(ThisID, "S_Name")
        If _Scenery.Rows.Count = 0 Then
            _Scenery.Dispose()
            Response.Write("参数错误")
            Response.End()
        End If
        navIgation.Text = "(" & _Scenery.Rows(0).Item("S_Name").ToString & ")"
        _Scenery.Dispose()
        AddTickets.NavigateUrl = "Admin_Tickets.aspx?sid=" & ThisID

        ' Only tickets of this scenery, ordered by T_OrderId and then by T_ID.
        Repeater.DataSource = Procedure.CommonPage("T_ID,T_Name,T_OrderId", "[" & StringExt.TablePrefix & "Tickets]", "T_SceneryID=" & ThisID, " Order By T_OrderId,T_ID", 1000, 1, 1000)
        Repeater.DataBind()
    End Sub

    Sub Edit()
        ' A posted value of "3, 7" becomes {"3","7"}, and each ID names its own T_Name_ and
        ' T_OrderID_ fields.
        Dim T_ID As String() = Split(StringExt.FilterStr(Request.Form.Item("T_ID"), False).Replace(" ", ""), ",")
        Dim Name As String
        Dim OID As Integer, TID As Integer

        Dim I As Integer
        For I = 0 To UBound(T_ID)
            TID = Val(T_ID(I))
            ' Stripping "&nbsp;" makes a blank name count as empty, so that row is skipped.
            Name = StringExt.FilterStr(Request.Form.Item("T_Name_" & TID), False).Replace("&nbsp;", "")
            OID = Val(Request.Form.Item("T_OrderID_" & TID))
            If TID > 0 AndAlso Not Name = "" Then
                TicketsData.UpDateNameOrder(TID, Name, OID)
            End If
        Next
        T_ID = Nothing
        ' TID holds the last parsed ID; if the final entry is 0, an error is shown even when
        ' earlier rows were saved.
        If TID > 0 Then
            '只要TID大于0 肯定有数据
            TID = TicketsData.GetData(TID, "T_SceneryID").Rows(0).Item("T_SceneryID")
            Response.Write("<script>location='?ID=" & TID & "';</script>")
        Else
            Response.Write("参数错误")
        End If
    End Sub

End Class
