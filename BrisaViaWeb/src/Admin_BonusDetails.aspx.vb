Imports BrisaVia.BLL

Public Class Admin_BonusDetails
    Inherits System.Web.UI.Page

    Protected WithEvents Repeater As System.Web.UI.WebControls.Repeater
    Protected WithEvents BrisaViaPage As Wuqi.Webdiyer.AspNetPager
    ''' <summary>
    ''' Built in Page_Load and read later by BindData; it either stays empty or ends up as
    ''' conditions joined by "And" with no leading "And".
    ''' </summary>
    Public Where As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("66")
        ' The delete runs before the count, so RecordCount already leaves out the removed row.
        If StringExt.FilterStr(Request.QueryString("act"), False) = "del" Then BonusData.Del(StringExt.FilterStr(Request.QueryString("ID"), False))
        ' Val makes missing or non-numeric values 0, which skips that filter; a negative value
        ' makes CUInt throw an OverflowException.
        Dim TmpUserId As UInteger = CUInt(Val(Request.QueryString("UserId"))), TmpB_Type As UInteger = CUInt(Val(Request.QueryString("T")))
        If TmpUserId > 0 Then Where = Where & " And B_UserId=" & TmpUserId
        If TmpB_Type > 0 Then Where = Where & " And B_Type=" & TmpB_Type
        ' Mid from position 6 drops the leading " And " (5 characters): " And B_UserId=7 And
        ' B_Type=2" becomes "B_UserId=7 And B_Type=2".
        If Where <> "" Then Where = Mid(Where, 6)
        BrisaViaPage.RecordCount = BonusData.Count(Where)
    End Sub

    Public Sub BindData(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The paging procedure gets the joined tables, the filter, newest-first order and the
        ' pager's size, index and total.
        Repeater.DataSource = Procedure.CommonPage("B_ID,B_Type,B_Date,B_BonusCount,U_Id,U_Name", "[" & StringExt.TablePrefix & "BonusDetails] INNER JOIN [" & StringExt.TablePrefix & "User] On U_ID=B_UserId", Where, " Order By B_ID Desc", BrisaViaPage.PageSize, BrisaViaPage.CurrentPageIndex, BrisaViaPage.RecordCount)
        Repeater.DataBind()
    End Sub

End Class
