Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BrisaVia.BLL
Imports BrisaVia.DbHelpers
Partial Class Admin_Link
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Link id from the "ID" query string: 0 means adding a new link, a positive value means
    ''' editing that link.
    ''' </summary>
    Dim ThisID As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Admin.CheckLogin = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        ' Both permissions are checked first; each mode then checks its own one, 36 for add and 37
        ' for edit.
        Admin.CheckPermissions("36,37")

        ThisID = Val(Request.QueryString("ID"))
        If Not IsPostBack Then
            If ThisID = 0 Then
                Admin.CheckPermissions("36")
                ' The random number ties uploads made on this form to the link; on edit it is read
                ' back from L_RanNum.
                RanNum.Value = StringExt.GetRanNum
                L_Type.SelectedValue = Val(Request.QueryString("T"))
                ' Suggested order is the highest L_OrderId of the chosen type plus one, e.g. 7
                ' becomes 8; if the lookup yields Nothing, Convert.ToInt32 gives 0 and the first
                ' link gets 1.
                L_OrderId.Text = Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select Top 1 L_OrderId From [" & StringExt.TablePrefix & "Link] Where L_Type=" & Val(L_Type.SelectedValue) & " Order By L_OrderId Desc,L_ID")) + 1
                navIgation.Text = "添加友情链接"
            Else
                Admin.CheckPermissions("37")
                Dim MyData As DataTable = LinkData.GetData(ThisID, "")
                If MyData.Rows.Count = 0 Then
                    MyData.Dispose()
                    Response.Write("参数错误")
                    Response.End()
                End If
                navIgation.Text = "修改友情链接"
                RanNum.Value = MyData.Rows(0)("L_RanNum").ToString
                L_Name.Text = MyData.Rows(0)("L_Name").ToString
                L_Type.SelectedValue = MyData.Rows(0)("L_Type")
                L_Url.Text = MyData.Rows(0)("L_Url").ToString
                L_Logo.Value = MyData.Rows(0)("L_Logo").ToString
                L_OrderId.Text = MyData.Rows(0)("L_OrderId").ToString
                MyData.Dispose()
            End If
        End If
    End Sub

    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Permission is checked again on submit, by the same id rule as the first load.
        Admin.CheckPermissions(If(ThisID > 0, "37", "36"))
        ' Any non-zero type becomes 1, a picture link; zero stays 0, a text link.
        Dim L_Type As Integer = IIf(Val(Me.L_Type.SelectedValue) = 0, 0, 1)
        Dim L_Name As String = StringExt.FilterStr(Me.L_Name.Text, False)
        Dim L_Url As String = StringExt.FilterStr(Me.L_Url.Text, False)
        If L_Name = "" OrElse Not StringExt.ReTest(L_Url, "url") OrElse RanNum.Value = "" Then
            Response.Write("非法提交")
            Response.End()
        End If

        Dim L_Logo As String
        ' A picture link needs a logo accepted by Upload.UpdateUp for this RanNum, while a text
        ' link clears the logo and releases the RanNum's uploads.
        If L_Type = 1 Then
            L_Logo = Upload.UpdateUp(StringExt.FilterStr(Me.L_Logo.Value, False), RanNum.Value)
            If L_Logo = "" Then
                Response.Write("非法提交")
                Response.End()
            End If
        Else
            L_Logo = ""
            Upload.RanNumDel(RanNum.Value)
        End If

        If ThisID > 0 Then
            LinkData.UpDate(ThisID, L_Name, L_Type, L_Url, L_Logo, Val(L_OrderId.Text))
        Else
            LinkData.Add(L_Name, L_Type, L_Url, L_Logo, Val(L_OrderId.Text), RanNum.Value)
        End If
        ' The admin returns to the list that matches the saved link's type.
        If L_Type = 1 Then
            Response.Write("<script>location='Admin_PicLinkList.aspx';</script>")
        Else
            Response.Write("<script>location='Admin_TextLinkList.aspx';</script>")
        End If
        Response.End()
    End Sub

End Class
