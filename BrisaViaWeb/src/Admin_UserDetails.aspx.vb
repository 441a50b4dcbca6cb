' Admin page that lists one member's bonus records page by page, or deletes the chosen records
' when act=del. BindData reads UserID and the RecordCount that Page_Load sets.
Imports System
Imports System.Web
Imports System.Web.UI
Imports BrisaVia.BLL

Partial Class Admin_UserDetails
    Inherits System.Web.UI.Page
    Dim UserID As Integer
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        If FilterStr(Request.QueryString("act")) = "del" Then
            Admin.CheckPermissions("38")
            ' ToIdList limits the delete argument to integers joined by commas.
            BonusData.Del(ToIdList(FilterStr(Request.QueryString("B_ID")).Replace(" ", "")))
            Response.Write("<script>location='Admin_UserList.aspx';</script>")
            Response.End()
        End If
        UserID = Val(Request.QueryString("Uid"))
        BrisaViaPage.RecordCount = BonusData.Count("B_UserID=" & UserID)
    End Sub

    Private Shared Function ToIdList(ByVal Value As String) As String
        Dim Ids As New System.Collections.Generic.List(Of String)
        Dim Id As Integer
        For Each Part As String In Value.Split(","c)
            ' Parts that do not parse are dropped: "3,x, 7" yields "3,7", and input with no
            ' integers yields an empty string.
            If Integer.TryParse(Part.Trim(), Id) Then Ids.Add(Id.ToString())
        Next
        Return String.Join(",", Ids.ToArray())
    End Function

    Public Sub BindData(ByVal sender As Object, ByVal e As EventArgs)
        Repeater.DataSource = Procedure.CommonPage("B_ID,B_BonusCount,B_Type,B_Date", "[" & TablePrefix & "BonusDetails]", "B_UserID=" & UserID, "Order By B_Id Desc", BrisaViaPage.PageSize, BrisaViaPage.CurrentPageIndex, BrisaViaPage.RecordCount)
        Repeater.DataBind()
    End Sub
End Class
