' Admin page that lists lines with a pager. It also takes two actions: delete one line, or save
' new sort orders for several lines from a posted form. On the first load it turns the category,
' topic, keyword and recommended filters from the query string into a SQL Where clause and stores
' the record count. BindData then reads that clause and the sort flag to fetch one page, so it
' depends on Page_Load having run first in the same request.
Imports System.Web.HttpContext
Imports BrisaVia.BLL
Imports BrisaVia.DbHelpers.DbHelper

Partial Public Class Admin_LineList
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' These fields are set only when IsPostBack is False; on a postback they keep their default
    ''' values.
    ''' </summary>
    Dim TID2, TID1, TPID1, L_TJ, L_Order As Integer, TPath1, KeyStr, Where As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("28,29,58,59,60")
        If IsPostBack = False Then
            Select Case StringExt.FilterStr(Request.QueryString("act"), False)
                Case "del"
                    ' Each action checks a narrower permission than the page-wide list.
                    Admin.CheckPermissions("29")
                    LineData.Del(StringExt.FilterStr(Request.QueryString("L_ID"), False))
                    Response.Write("<script>location='Admin_LineList.aspx';</script>")
                    Response.End()
                Case "edit"
                    Admin.CheckPermissions("28")
                    ' Ids come comma-separated, with spaces removed. Example: "3, 7" gives "3" and
                    ' "7", and each id's new order is read from the form field L_OrderID_3 or
                    ' L_OrderID_7.
                    Dim ArrID() As String = Split(StringExt.FilterStr(Request.Form("L_ID"), False).Replace(" ", ""), ",")
                    Dim I, Id, OrderId As Integer
                    For I = 0 To UBound(ArrID)
                        Id = Val(ArrID(I))
                        OrderId = Val(Request.Form("L_OrderID_" & Id))
                        ' Val turns blank or non-numeric entries into 0, and those are skipped.
                        If Id > 0 Then
                            ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Line] Set L_OrderID=" & OrderId & " Where L_ID=" & Id)
                        End If
                    Next
                    ArrID = Nothing
                    Response.Write("<script language=""javascript"">location.href=""Admin_LineList.aspx"";</script>")
                    Response.End()
            End Select
            TID1 = Val(Request.QueryString("TID1"))
            Category.LineCategory.GetData(TID1, TPID1, TPath1)
            CategoryId.Value = TID1

            TID2 = Val(Request.QueryString("TID2"))
            Category.OtherCategory.GetData("LineTopics", TID2)
            TopicsId.Value = TID2

            L_Order = Val(Request.QueryString("Order"))
            If L_Order = 1 Then Order.Checked = True
            With New System.Text.StringBuilder
                If TID2 > 0 Then
                    ' Topic ids are stored wrapped in commas, so ",4," matches topic 4 but not 14.
                    .Append(" And L_TopicsId Like '%,").Append(TID2).Append(",%'")
                End If
                If TID1 > 0 Then
                    ' Matching on the path prefix includes the category and all its descendants.
                    .Append(" And L_CategoryPath Like '").Append(TPath1).Append("%'")
                End If
                KeyStr = StringExt.FilterStr(Request.QueryString("Key"), False)
                Key.Text = KeyStr
                If KeyStr <> "" Then .Append(" And L_Name Like '%").Append(KeyStr.Replace("'", "''")).Append("%'")
                L_TJ = Val(Request.QueryString("TJ"))
                If L_TJ = 1 Then
                    TJ.Checked = True
                    .Append(" And L_TJ=").Append(L_TJ)
                End If
                ' Each clause starts with " And " (5 characters); removing the first one leaves a
                ' valid Where, e.g. "L_TJ=1".
                If .ToString <> "" Then .Remove(0, 5)
                Where = .ToString
            End With
            ' The pager reads RecordCount together with PageSize and CurrentPageIndex when
            ' BindData calls CommonPage.
            BrisaViaPage.RecordCount = LineData.Count(Where)
        End If
    End Sub

    Public Sub BindData(ByVal sender As Object, ByVal e As EventArgs)
        Dim Order As String = ""
        ' Order=1 sorts newest first; otherwise the manual order comes first and id breaks ties.
        If L_Order = 1 Then
            Order = " Order By L_ID Desc"
        Else
            Order = " Order By L_OrderID Desc,L_ID Desc"
        End If
        Repeater.DataSource = Procedure.CommonPage("L_ID,L_Name,L_TJ,L_OrderID", "[" & StringExt.TablePrefix & "Line]", Where, Order, BrisaViaPage.PageSize, BrisaViaPage.CurrentPageIndex, BrisaViaPage.RecordCount)
        Repeater.DataBind()
    End Sub

End Class
