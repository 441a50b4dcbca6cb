' Lists the pictures of one hotel page by page and handles the del, edit and default actions named
' in the act query value. When an action runs, the page reloads itself for the same hotel and
' stops. Otherwise the hotel name is loaded and the record count is set. BindData then fills the
' Repeater for the current page using that count and the same filter.
Imports System.Web
Imports System.Web.UI

Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports BrisaVia.BLL
Partial Class Admin_HotelPicList
    Inherits System.Web.UI.Page

    Dim Where As String = ""
    Public HId As Integer
    Public HotelName As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("13,14,15")

        HId = Val(Request.QueryString("HId"))
        ' Lower-cased, so act matches in any case. A non-empty act that matches no case runs
        ' nothing but still redirects.
        Dim Act As String = StringExt.FilterStr(Request.QueryString("act"), False).ToLower
        If Act <> "" Then
            Select Case Act
                Case "del"
                    Admin.CheckPermissions("15")
                    ' P_ID is passed on as filtered text and is not converted to a number.
                    HotelPic.Del(StringExt.FilterStr(Request.QueryString("P_ID"), False))
                Case "edit"
                    Admin.CheckPermissions("14")
                    HotelPic.Edit()
                Case "default"
                    HotelPic.SetDefault()
            End Select
            ' Reloads the list for the same hotel, so a refresh does not repeat the action.
            Response.Write("<script>location='Admin_HotelPicList.aspx?HID=" & HId & "';</script>")
            Response.End()
        End If

        Dim dt_data As DataTable
        dt_data = HotelData.GetData(HId, "H_Name")
        If dt_data.Rows.Count > 0 Then
            HotelName = dt_data.Rows(0)("H_Name")
        Else
            dt_data.Clear()
            Response.Write("参数错误！")
            Response.End()
        End If
        dt_data.Clear()

        ' Counts only pictures with P_Mark=1 for this hotel. BindData uses the same filter, so the
        ' pager total matches the rows it pages through.
        BrisaViaPage.RecordCount = HotelPic.Count("P_Mark=1 And P_H_Id=" & HId)
    End Sub

    Public Sub BindData(ByVal sender As Object, ByVal e As EventArgs)
        ' Sorts by P_OrderId ascending, then by newest P_ID first among equal order values.
        Repeater.DataSource = Procedure.CommonPage("P_ID,P_Title,P_Pic,P_OrderId,P_Default", "[" & StringExt.TablePrefix & "HotelPic]", "P_Mark=1 And P_H_Id=" & HId, " Order By P_OrderId,P_ID Desc", BrisaViaPage.PageSize, BrisaViaPage.CurrentPageIndex, BrisaViaPage.RecordCount)
        Repeater.DataBind()
    End Sub
End Class
