' Adds a picture to one line. Page_Load checks login, permission "58" and that the line Id exists.
' On first load it shows the line name and puts a random number in the hidden P_RanNum field.
' Button1_Click then calls LinePic.Add for that line and redirects to the line's picture list.
Imports BrisaVia.BLL
Imports BrisaVia.DbHelpers.StringExt

Partial Class Admin_LinePic
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set in Page_Load. Button1_Click reads it, which works because Load runs before postback
    ''' click events.
    ''' </summary>
    Dim ThisID As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("58")

        ThisID = Val(Request.QueryString("Id"))
        Dim Dt As DataTable = LineData.GetData(ThisID, "L_Name")
        If Dt.Rows.Count = 0 Then
            Dt.Dispose() : Response.Write("参数错误！") : Response.End()
        End If
        If IsPostBack = False Then
            LineName.Text = Dt.Rows(0).Item("L_Name")
            P_RanNum.Value = GetRanNum()
        End If
        Dt.Clear()
    End Sub

    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        LinePic.Add(ThisID)
        Response.Write("<script language=""javascript"">location.href='Admin_LinePicList.aspx?LID=" & ThisID & "';</script>")
        Response.End()
    End Sub
End Class
