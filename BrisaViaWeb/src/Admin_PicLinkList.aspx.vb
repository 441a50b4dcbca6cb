' Lists links of type 1 for the admin area, with an optional name search, and can delete links or
' save edited names, URLs and sort orders from the posted grid before listing. Page_Load computes
' Where and the record count; BindData uses both to fill the Repeater one page at a time.
Imports BrisaVia.BLL
Imports BrisaVia.DbHelpers

Public Class Admin_PicLinkList
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>") : Response.End()
        End If
        Admin.CheckPermissions("36,37,38")
        If FilterStr(Request.QueryString("act"), False) = "del" Then
            Admin.CheckPermissions("38")
            LinkData.Del()
        ElseIf FilterStr(Request.QueryString("act"), False) = "edit" Then
            Admin.CheckPermissions("37")
            ' L_ID carries the comma-separated ids of the edited rows; each id names its own
            ' L_Name_, L_Url_ and L_OrderID_ form fields.
            Dim L_IDArray() As String = Split(FilterStr(Request.Form("L_ID"), False).Replace(" ", ""), ",")
            Dim L_ID As Integer, L_Name As String, L_Url As String, L_OrderID As Integer
            For n As Integer = 0 To UBound(L_IDArray)
                L_ID = CInt(Val(L_IDArray(n)))
                ' Removing "&nbsp;" makes a cell that holds only that entity count as empty.
                L_Name = FilterStr(Request.Form("L_Name_" & L_ID), False).Replace("&nbsp;", "")
                L_Url = FilterStr(Request.Form("L_Url_" & L_ID), False).Replace("&nbsp;", "")
                L_OrderID = CInt(Val(Request.Form("L_OrderID_" & L_ID)))
                ' Rows whose id parses to 0 or whose name or URL is empty are skipped rather than
                ' saved.
                If L_ID > 0 AndAlso L_Name <> "" AndAlso L_Url <> "" Then LinkData.UpDate(L_ID, L_Name, 1, L_Url, Nothing, L_OrderID)
            Next
            L_IDArray = Nothing
        End If
        KeyStr = FilterStr(Request.QueryString("Key"), False)
        Me.Key.Text = KeyStr
        ' Starting from a fixed condition lets the search clause be appended with " And " without
        ' any prefix stripping.
        Where = "L_Type=1"
        If KeyStr <> "" Then Where &= " And L_Name Like '%" & KeyStr.Replace("'", "''") & "%'"
        BrisaViaPage.RecordCount = LinkData.Count(Where)
    End Sub

    Private KeyStr As String, Where As String
    Public Sub BindData(ByVal sender As Object, ByVal e As EventArgs)
        ' Lowest L_OrderId comes first, with ties ordered by newest id.
        Repeater.DataSource = Procedure.CommonPage("L_ID,L_Name,L_OrderID,L_Url,L_Logo", "[" & TablePrefix & "Link]", Where, " Order By L_OrderId,L_ID Desc", BrisaViaPage.PageSize, BrisaViaPage.CurrentPageIndex, BrisaViaPage.RecordCount)
        Repeater.DataBind()
    End Sub
End Class
