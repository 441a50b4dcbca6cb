Imports System.Data
Imports BrisaVia.BLL

Partial Class Admin_SceneryPic
    Inherits System.Web.UI.Page
    Dim ThisID As Integer
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Only a logged-in admin gets past here; anyone else has the top-level frame sent to the
        ' login page and the response ends.
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("50")

        ' Val then CInt turns a missing or non-numeric Id into 0 instead of throwing. ThisID is
        ' set on every request, postbacks included, so Button1_Click can use it.
        ThisID = CInt(Val(Request.QueryString("Id")))
        Dim LoadTable As DataTable = SceneryData.GetData(ThisID, "S_Name")
        If LoadTable.Rows.Count = 0 Then
            LoadTable.Dispose()
            Response.Write("参数错误！")
            Response.End()
        End If

        ' The scenery name and the random number are filled only on first load.
        If Not IsPostBack Then
            SceneryName.Text = LoadTable.Rows(0)("S_Name")
            P_RanNum.Value = StringExt.GetRanNum()
        End If

        LoadTable.Clear()
    End Sub

    ''' <summary>
    ''' Runs after Page_Load has set ThisID. It adds a picture for this scenery, then moves to that
    ''' scenery's picture list.
    ''' </summary>
    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        SceneryPic.Add(ThisID)
        Response.Write("<script language=""javascript"">location.href='Admin_SceneryPicList.aspx?SID=" & ThisID & "';</script>")
        Response.End()
    End Sub
End Class
