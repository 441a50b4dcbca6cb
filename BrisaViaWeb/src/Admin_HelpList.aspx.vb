' Paged admin list of help entries, filtered by category and title keyword, with query-string
' actions to delete an entry or apply an order update. Page_Load handles actions first, and each
' one redirects back and ends the response. Otherwise it builds a SQL filter into Where and passes
' its record count to the pager. BindData then loads one page of joined help and category rows
' into the Repeater using that filter.
Imports BrisaVia.BLL

Public Class Admin_HelpList
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Where is filled only on a non-postback load, and an empty value means no filter.
    ''' </summary>
    Dim TID As Integer, KeyStr As String, Where As String

    ''' <summary>
    ''' Page Load
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin = 0 Then
            Response.Write("<script language=""javascript"">" & _
                                                    "top.location.href=""Admin_Login.aspx"";" & _
                                            "</script>")
            Response.End()
        End If
        Admin.CheckPermissions("33,34,35")
        If IsPostBack = False Then
            ' Each action ends the response, so the listing below runs only when act is neither
            ' del nor edit.
            If StringExt.FilterStr(Request.QueryString("act"), False) = "del" Then
                Admin.CheckPermissions("35")
                HelpData.Del(StringExt.FilterStr(Request.QueryString.Item("H_ID"), False))
                Response.Write("<script>location='Admin_HelpList.aspx';</script>")
                Response.End()
            ElseIf StringExt.FilterStr(Request.QueryString("act"), False) = "edit" Then
                Admin.CheckPermissions("34")
                HelpData.UpDateNameOrder()
                Response.Write("<script>location='Admin_HelpList.aspx';</script>")
                Response.End()
            End If

            TID = Val(Request.QueryString("TID"))
            Category.OtherCategory.GetData("HelpCategory", TID, "")
            CategoryId.Value = TID

            'String Of Where
            Dim WhereSql As New System.Text.StringBuilder

            'Make Where Sql
            If TID > 0 Then
                WhereSql.Append(" And H_CategoryId=").Append(TID)
            End If
            KeyStr = StringExt.FilterStr(Request.QueryString("Key"), False)
            Key.Text = KeyStr
            If KeyStr <> "" Then
                ' Single quotes are doubled to stay inside the SQL literal, e.g. O'Neil becomes
                ' O''Neil.
                WhereSql.Append(" And H_Title Like '%").Append(KeyStr.Replace("'", "''")).Append("%'")
            End If

            'Make Return Where
            If WhereSql.ToString <> "" Then WhereSql.Remove(0, 5)
            ' Each clause starts with " And ", whose 5 characters were removed just above; e.g.
            ' TID 3 and key ab give "H_CategoryId=3 And H_Title Like '%ab%'".
            Where = WhereSql.ToString
            WhereSql = Nothing

            'RecordCount
            BrisaViaPage.RecordCount = HelpData.Count(Where)
        End If
    End Sub

    ''' <summary>
    ''' Bind Data
    ''' </summary>
    Sub BindData(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Rows are ordered by H_OrderId ascending, then newest H_ID first, and T_Name comes from
        ' the category joined on T_ID=H_CategoryId.
        Repeater.DataSource = Procedure.CommonPage("H_ID,H_Title,H_OrderId,H_CategoryId,T_Name", _
                                                    "[" & StringExt.TablePrefix & "Help] INNER JOIN [" & StringExt.TablePrefix & "OtherCategory] ON T_ID=H_CategoryId", _
                                                    Where, _
                                                    " Order By H_OrderId,H_ID Desc", _
                                                    BrisaViaPage.PageSize, BrisaViaPage.CurrentPageIndex, BrisaViaPage.RecordCount)
        Repeater.DataBind()
    End Sub
End Class
