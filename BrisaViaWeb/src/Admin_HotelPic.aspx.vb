' Adds a picture to one hotel. The hotel named by the Id query value is loaded to show its name.
' The button click then calls HotelPic.Add with that id and returns to that hotel's picture list.
Imports System.Web
Imports System.Web.UI

Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports BrisaVia.BLL
Partial Class Admin_HotelPic
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set in Page_Load on every request, including the postback that runs Button1_Click, because
    ''' Page_Load runs before the click handler.
    ''' </summary>
    Dim ThisID As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("13")

        ThisID = Val(Request.QueryString("Id"))

        Dim dt_data As DataTable = HotelData.GetData(ThisID, "H_Name")

        If dt_data.Rows.Count = 0 Then
            dt_data.Dispose()
            Response.Write("参数错误！")
            Response.End()
        End If

        If Not IsPostBack Then
            HotelName.Text = dt_data.Rows(0)("H_Name")
            ' P_RanNum gets a fresh value only on first display, so the postback carries that same
            ' value.
            P_RanNum.Value = StringExt.GetRanNum
        End If
        dt_data.Clear()
    End Sub

    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        HotelPic.Add(ThisID)
        Response.Write("<script language=""javascript"">location.href='Admin_HotelPicList.aspx?HID=" & ThisID & "';</script>")
        Response.End()
    End Sub
End Class
