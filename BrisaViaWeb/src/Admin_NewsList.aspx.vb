' Lists news items for the admin area, optionally deleting one item or saving new sort orders
' first, but only on a non-postback request. Page_Load turns the query string into a SQL filter
' held in Where and stores the matching count in BrisaViaPage.RecordCount; BindData reuses both to
' load one page into the Repeater, so it depends on Page_Load having set them in the same request.
Imports System.Data
Imports System.Text
Imports BrisaVia.BLL
Imports BrisaVia.DbHelpers

Public Class Admin_NewsList
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A zero from CheckLogin redirects the top window, not just this frame, to the login page
        ' and stops the response.
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>") : Response.End()
        End If
        Admin.CheckPermissions("5,6,7")
        If Not Page.IsPostBack Then
            Select Case FilterStr(Request.QueryString("act"), False)
                Case "del"
                    Admin.CheckPermissions("6")
                    NewsData.Del(FilterStr(Request.QueryString("N_ID"), False))
                Case "edit"
                    Admin.CheckPermissions("9")

                    ' Spaces are removed so a posted list like "3, 7" splits into "3" and "7"; Val
                    ' later turns blank entries into 0, which the N_ID > 0 test skips.
                    Dim N_IDArray() As String = Split(FilterStr(Request.Form("N_ID"), False).Replace(" ", ""), ",")
                    Dim N_ID As Integer, N_OrderID As Integer
                    For n As Integer = 0 To UBound(N_IDArray)
                        N_ID = CInt(Val(N_IDArray(n)))
                        N_OrderID = CInt(Val(Request.Form("N_OrderID_" & N_ID)))
                        If N_ID > 0 Then DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "News] Set N_OrderID=" & N_OrderID & " Where N_ID=" & N_ID)
                    Next
                    N_IDArray = Nothing
            End Select
            TID = CInt(Val(Request.QueryString("TID")))
            Category.NewsCategory.GetData(TID, TPID, TPath, "")
            Dim Sqlstr As New StringBuilder
            ' The trailing % also matches categories whose path is nested under TPath.
            If TID > 0 Then Sqlstr.Append(" And N_CategoryPath Like '").Append(TPath).Append("%'")

            KeyStr = FilterStr(Request.QueryString("Key"), False)
            Me.Key.Text = KeyStr
            If KeyStr <> "" Then Sqlstr.Append(" And N_Title Like '%").Append(KeyStr.Replace("'", "''")).Append("%'")

            N_Tj = CInt(Val(Request.QueryString("TJ")))
            N_Top = CInt(Val(Request.QueryString("Top")))
            If N_Tj = 1 Then
                Me.TJ.Checked = True
                Sqlstr.Append(" And N_Tj=").Append(N_Tj)
            End If
            If N_Top = 1 Then
                Me.Top.Checked = True
                Sqlstr.Append(" And N_Top=").Append(N_Top)
            End If
            ' Every clause starts with " And ", so removing five characters turns " And N_Tj=1 And
            ' N_Top=1" into "N_Tj=1 And N_Top=1".
            If Sqlstr.ToString <> "" Then Sqlstr.Remove(0, 5)
            Where = Sqlstr.ToString : Sqlstr = Nothing
            BrisaViaPage.RecordCount = NewsData.Count(Where)
        End If
    End Sub

    Private TID As Integer, TPID As Integer, N_Tj As Integer, N_Top As Integer, TPath As String, KeyStr As String, Where As String
    Public Sub BindData(ByVal sender As Object, ByVal e As EventArgs)
        Repeater.DataSource = Procedure.CommonPage("N_ID,N_Title,N_Tj,N_OrderID", "[" & TablePrefix & "News]", Where, " Order By N_OrderID Desc,N_ID Desc", BrisaViaPage.PageSize, BrisaViaPage.CurrentPageIndex, BrisaViaPage.RecordCount)
        Repeater.DataBind()
    End Sub
End Class
