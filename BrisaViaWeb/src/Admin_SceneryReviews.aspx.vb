Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports BrisaVia.BLL
Imports BrisaVia.DbHelpers

Partial Class Admin_SceneryReviews
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Order id from the "id" query string, re-read on every request so Submit1_Click has it.
    ''' </summary>
    Dim ThisID As Integer
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("48")

        ThisID = CInt(Val(Request.QueryString("id")))

        If Not IsPostBack Then
            Dim LoadTable As DataTable = SceneryOrder.GetData(ThisID, "O_Mark,S_Name,T_Name,O_R_Rating_0,O_R_Rating_1,O_R_Rating_2,O_R_Rating_3,O_R_Impression,O_R_Text")
            ' Only an existing order whose O_Mark is 4 may be reviewed. Any other order stops with
            ' an error text.
            If LoadTable.Rows.Count = 0 OrElse LoadTable.Rows(0)("O_Mark") <> 4 Then
                LoadTable.Clear()
                Response.Write("参数错误")
                Response.End()
            End If
            SceneryName.Text = LoadTable.Rows(0)("S_Name") & " - " & LoadTable.Rows(0)("T_Name")

            R_Rating_0.Value = LoadTable.Rows(0)("O_R_Rating_0")
            R_Rating_1.Value = LoadTable.Rows(0)("O_R_Rating_1")
            R_Rating_2.Value = LoadTable.Rows(0)("O_R_Rating_2")
            R_Rating_3.Value = LoadTable.Rows(0)("O_R_Rating_3")

            ' The impression checkboxes come from the cached "SceneryImpression" category, with
            ' T_Name as the label and T_id as the value.
            R_Impression.DataSource = WebCache.Category.Read("SceneryImpression")
            R_Impression.DataTextField = "T_Name"
            R_Impression.DataValueField = "T_id"
            R_Impression.DataBind()

            ' Commas wrap the stored list so that each match is exact. For example, stored "13,7"
            ' becomes ",13,7,"; item 13 finds ",13," but item 1's ",1," is not found.
            Dim StoredImpressions As String = "," & LoadTable.Rows(0)("O_R_Impression").ToString & ","
            For Each Li As ListItem In R_Impression.Items
                If StoredImpressions.IndexOf("," & Li.Value & ",") <> -1 Then Li.Selected = True
            Next

            R_Text.Text = LoadTable.Rows(0)("O_R_Text")

            LoadTable.Clear()

            ' Lists the photos attached to this order. The reader is closed once binding has
            ' consumed it.
            Repeater.DataSource = Procedure.DataList("Select P_ID,P_Title,P_Pic,P_Preview From [" & StringExt.TablePrefix & "SceneryPic] Where P_O_ID=" & ThisID, 0)
            Repeater.DataBind()
            CType(Repeater.DataSource, SqlClient.SqlDataReader).Close()
        End If
    End Sub

    Protected Sub Submit1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Submit1.Click
        ' The order is fetched again on submit and the O_Mark = 4 check is repeated, rather than
        ' trusting the first load.
        Dim OrderData As DataTable = SceneryOrder.GetData(ThisID, "O_Mark,S_Name,T_Name,O_R_Rating_0,O_R_Rating_1,O_R_Rating_2,O_R_Rating_3,O_R_Impression,O_R_Text")
        If OrderData.Rows.Count = 0 OrElse OrderData.Rows(0)("O_Mark") <> 4 Then
            OrderData.Clear()
            Response.Write("参数错误")
            Response.End()
        End If
        ' The stored impressions are kept before the table is cleared; the loop below needs them.
        Dim StoredImpressions As String = "," & OrderData.Rows(0)("O_R_Impression").ToString & ","
        OrderData.Clear()
        ' Val makes non-numeric ratings 0, and 0 then fails the 1–5 check below.
        Dim R_Rating_0 As UInt16 = CShort(Val(Me.R_Rating_0.Value)), R_Rating_1 As UInt16 = CShort(Val(Me.R_Rating_1.Value)), R_Rating_2 As UInt16 = CShort(Val(Me.R_Rating_2.Value)), R_Rating_3 As UInt16 = CShort(Val(Me.R_Rating_3.Value)), R_Impression As String, R_Text As String = StringExt.FilterStr(Me.R_Text.Text, False)
        R_Impression = ""
        ' An impression is kept only if it is selected and was among the reviewer's stored ones.
        ' The admin can drop impressions but not add new ones. The result has a leading comma,
        ' e.g. ",3,7".
        For Each Li As ListItem In Me.R_Impression.Items
            If Li.Selected AndAlso StoredImpressions.IndexOf("," & Li.Value & ",") > -1 Then
                R_Impression &= "," & Li.Value
            End If
        Next

        ' All four ratings must be from 1 to 5, the text must not be empty, and at least one
        ' impression must remain.
        If R_Rating_0 < 1 OrElse R_Rating_1 < 1 OrElse R_Rating_2 < 1 OrElse R_Rating_3 < 1 OrElse R_Rating_0 > 5 OrElse R_Rating_1 > 5 OrElse R_Rating_2 > 5 OrElse R_Rating_3 > 5 OrElse R_Text = "" OrElse R_Impression = "" Then
            Response.Write("非法提交")
            Response.End()
        End If
        ' Only photos that posted a P_Preview_<id> field are processed.
        Dim Reader As SqlDataReader = Procedure.DataList("Select P_ID,P_Pic From [" & StringExt.TablePrefix & "SceneryPic] Where P_O_ID=" & ThisID, 0), PicTitle As String
        While Reader.Read()
            If Request.Form.Item("P_Preview_" & Reader("P_ID")) Is Nothing = False Then
                PicTitle = StringExt.FilterStr(Request.Form.Item("P_Title_" & Reader("P_ID")), False)
                ' A preview value of 0 means the photo has not been cropped. Both this failure and
                ' an empty title close the reader, alert the user and reload the form.
                If Val(Request.Form.Item("P_Preview_" & Reader("P_ID"))) = 0 Then
                    Reader.Close()
                    Response.Write("<script language=""javascript"">alert('请先裁剪图片!');location.href='?id=" & ThisID & "';</script>")
                    Response.End()
                ElseIf PicTitle = "" Then
                    Reader.Close()
                    Response.Write("<script language=""javascript"">alert('请填写图片描述!');location.href='?id=" & ThisID & "';</script>")
                    Response.End()
                End If

                ' Sets P_Mark=1, which is the filter the picture list page shows. It also stores
                ' what AddShuiYin returns for the picture path as P_Preview, along with the title.
                DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "SceneryPic] Set P_Mark=1,P_Preview=" & SceneryPic.AddShuiYin(Reader("P_Pic").ToString) & ",P_Title='" & PicTitle & "' Where P_ID=" & Reader("P_ID"))
            End If
        End While
        Reader.Close()

        ' The review is marked only after every submitted photo has passed its checks and been
        ' updated.
        SceneryReviews.Mark(ThisID, R_Rating_0, R_Rating_1, R_Rating_2, R_Rating_3, R_Impression, R_Text)
        Response.Write("<script>alert('审核成功！');location='Admin_SceneryOrder.aspx';</script>")
        Response.End()
    End Sub
End Class
