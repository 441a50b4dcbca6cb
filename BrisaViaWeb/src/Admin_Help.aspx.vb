' Admin form for adding or editing one help entry. On first load it binds help categories to the
' dropdown and, for a nonzero ID, fills the fields from that record. On submit it validates the
' input and then updates or inserts. ThisID chooses add or edit mode and which permission code is
' checked. RanNum is generated for new entries and read back from the record when editing.
Imports BrisaVia.BLL

Public Class Admin_Help
    Inherits System.Web.UI.Page
    Private ThisID As Integer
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
        Admin.CheckPermissions("33,34")
        ' Val yields 0 for a missing or non-numeric ID, which selects add mode; this runs on
        ' postbacks too, so Button1_Click sees the same ID.
        ThisID = Val(Request.QueryString("ID"))
        If IsPostBack = False Then
            ' The dropdown is bound before the edit branch so the record's category value can be
            ' selected among its items.
            H_CategoryId.DataSource = WebCache.Category.Read("HelpCategory")
            H_CategoryId.DataTextField = "t_name"
            H_CategoryId.DataValueField = "t_id"
            H_CategoryId.DataBind()
            If ThisID = 0 Then
                Admin.CheckPermissions("33")
                RanNum.Value = StringExt.GetRanNum()
                navIgation.Text = "添加帮助"
            Else
                Admin.CheckPermissions("34")
                Dim myDataTable = HelpData.GetData(ThisID, "")
                ' An ID with no matching record ends the response with an error text instead of
                ' filling the form.
                If myDataTable.Rows.Count = 0 Then
                    myDataTable.Dispose()
                    Response.Write("参数错误")
                    Response.End()
                End If
                navIgation.Text = "修改帮助"
                RanNum.Value = myDataTable.Rows(0).Item("H_RanNum")
                H_Title.Text = myDataTable.Rows(0).Item("H_Title")
                H_CategoryId.SelectedValue = myDataTable.Rows(0).Item("H_CategoryId")
                H_Url.Text = myDataTable.Rows(0).Item("H_Url").ToString()
                H_Text.Text = myDataTable.Rows(0).Item("H_Text").ToString()
                H_OrderId.Text = myDataTable.Rows(0).Item("H_OrderId").ToString()
                myDataTable.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Button1 Click
    ''' </summary>
    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Admin.CheckPermissions(If(ThisID > 0, "34", "33"))
        Dim U_Title As String, U_CategoryId As Integer, U_Url As String, U_Text As String

        U_Title = StringExt.FilterStr(H_Title.Text, False)
        U_CategoryId = Val(H_CategoryId.SelectedValue)
        Category.OtherCategory.GetData("HelpCategory", U_CategoryId, "")
        U_Url = StringExt.FilterStr(H_Url.Text, False)
        U_Text = Ubb.ubb2html(H_Text.Text)
        '有URL则置TEXT为空
        If U_Url <> "" Then
            ' A nonempty URL discards the body text, so an entry keeps either a link or text.
            U_Text = ""
        End If
        '检查
        If U_Title = "" OrElse U_CategoryId < 1 OrElse (Not StringExt.ReTest(U_Url, "url") AndAlso U_Text = "") Then
            ' Reached when the title is empty, the category is below 1, or the URL fails the "url"
            ' pattern with no text; e.g. URL "abc" clears the text above, then fails the pattern,
            ' so it is rejected.
            Response.Write("非法提交")
            Response.End()
        End If

        If ThisID > 0 Then
            HelpData.UpDate(ThisID, U_Title, U_CategoryId, U_Url, U_Text, Val(H_OrderId.Text))
            Response.Write("<script>location='Admin_HelpList.aspx';</script>")
        Else
            HelpData.Add(U_Title, U_CategoryId, U_Url, U_Text, Val(H_OrderId.Text), RanNum.Value)
        End If
        Response.Write("<script>location='Admin_HelpList.aspx';</script>")
        Response.End()
    End Sub
End Class
