' Admin page listing line orders, joined with line names and user names, newest first. Page_Load
' may delete one order, then builds a Where clause from the line id, user id and a search key and
' sets the pager's record count. BindData reads that clause to fetch the current page.
Imports BrisaVia.BLL

Partial Public Class Admin_LineOrder
    Inherits System.Web.UI.Page
    Dim LineId, UId As Integer, Where As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("56,57")
        ' SId restricts the list to one line, and UId to one user.
        LineId = Val(Request.QueryString("SId"))
        UId = Val(Request.QueryString("UId"))
        If StringExt.FilterStr(Request.QueryString("act"), False).ToLower = "del" Then
            Admin.CheckPermissions("57")
            LineOrder.Del(StringExt.FilterStr(Request.QueryString("ID"), False))
        End If

        Dim Key As String = StringExt.FilterStr(Request.QueryString("key"), False)
        Dim T As Integer = Val(Request.QueryString("t"))
        ' A "t" value of 1 searches for an exact order number; 2 looks up a user from the key.
        If Key.Length > 0 Then
            If T = 1 Then
                Where = " And O_Number='" & Key.Replace("'", "''") & "'"
            ElseIf T = 2 Then
                UId = Member.GetNameByID(Key)
                ' -1 keeps the user filter in place, so an unknown name lists no orders instead of
                ' all of them.
                If UId = 0 Then UId = -1
            End If
        End If
        Me.T.SelectedValue = T
        Me.Key.Text = Key
        If LineId > 0 Then Where &= " And O_LineId=" & LineId
        If UId <> 0 Then Where &= " And O_UserId=" & UId
        ' Mid from position 5 drops the leading " And"; e.g. " And O_LineId=3" becomes "
        ' O_LineId=3".
        If Where <> "" Then Where = Mid(Where, 5)

        BrisaViaPage.RecordCount = LineOrder.Count(Where)
    End Sub

    Public Sub BindData(ByVal sender As Object, ByVal e As EventArgs)
        Repeater.DataSource = Procedure.CommonPage("U_ID,U_Name,O_ID,O_Number,O_LineId,L_Name,O_StartDate,o_children,o_adult,O_FeesCount,O_BonusCount,O_Mark", _
            "[" & StringExt.TablePrefix & "LineOrder] INNER JOIN [" & StringExt.TablePrefix & "Line]" & " On O_LineId=L_Id INNER JOIN [" _
            & StringExt.TablePrefix & "User] ON O_UserID=U_Id", Where, " Order By O_ID Desc", BrisaViaPage.PageSize, _
            BrisaViaPage.CurrentPageIndex, BrisaViaPage.RecordCount)
        Repeater.DataBind()
    End Sub

End Class
