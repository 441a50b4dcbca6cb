Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BrisaVia.BLL

Partial Class Admin_LineReviews
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Order id taken from the "id" query string on every request, postbacks included, so
    ''' Submit1_Click relies on Page_Load having set it first; Val turns a missing or non-numeric id
    ''' into 0.
    ''' </summary>
    Dim ThisID As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' When CheckLogin returns 0, a script sends the top frame to the login page and
        ' Response.End stops the request, so nothing below runs.
        If Admin.CheckLogin = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        Admin.CheckPermissions("56")

        ThisID = Val(Request.QueryString("id"))

        If Not IsPostBack Then
            Dim TempData As DataTable = LineOrder.GetData(ThisID, "O_Mark,L_Name,O_R_Rating_0,O_R_Rating_1,O_R_Rating_2,O_R_Rating_3,O_R_Impression,O_R_Text")
            ' Only an order whose O_Mark equals 4 can be reviewed; OrElse short-circuits, so
            ' Rows(0) is never read when no row came back.
            If TempData.Rows.Count = 0 OrElse TempData.Rows(0)("O_Mark") <> 4 Then
                TempData.Clear()
                Response.Write("参数错误")
                Response.End()
            End If
            LineName.Text = TempData.Rows(0)("L_Name")
            R_Rating_0.Value = TempData.Rows(0)("O_R_Rating_0")
            R_Rating_1.Value = TempData.Rows(0)("O_R_Rating_1")
            R_Rating_2.Value = TempData.Rows(0)("O_R_Rating_2")
            R_Rating_3.Value = TempData.Rows(0)("O_R_Rating_3")

            R_Impression.DataSource = WebCache.Category.Read("LineImpression")
            R_Impression.DataTextField = "T_Name"
            R_Impression.DataValueField = "T_id"
            R_Impression.DataBind()

            ' Wrapping the stored list in commas lets each id be matched whole, e.g. stored "3,12"
            ' becomes ",3,12,", so item 2 looks for ",2," and stays unselected while item 12 is
            ' selected.
            Dim StoredImpressions As String = "," & TempData.Rows(0)("O_R_Impression").ToString & ","
            Dim TempItem As System.Web.UI.WebControls.ListItem
            For Each TempItem In R_Impression.Items
                If StoredImpressions.IndexOf("," & TempItem.Value & ",") <> -1 Then
                    TempItem.Selected = True
                End If
            Next

            R_Text.Text = TempData.Rows(0)("O_R_Text")

            TempData.Clear()

            ' The repeater is bound to a data reader of this order's pictures, which is closed
            ' right after DataBind has consumed it.
            Repeater.DataSource = Procedure.DataList("Select P_ID,P_Title,P_Pic,P_Preview From [" & StringExt.TablePrefix & "LinePic] Where P_O_ID=" & ThisID, 0)
            Repeater.DataBind()
            CType(Repeater.DataSource, SqlClient.SqlDataReader).Close()

        End If

    End Sub

    ''' <summary>
    ''' The order is read again and its mark checked again on submit, since the data may have
    ''' changed after the form was rendered.
    ''' </summary>
    Protected Sub Submit1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Submit1.Click
        Dim TempData As DataTable = LineOrder.GetData(ThisID, "O_Mark,O_R_Impression")
        If TempData.Rows.Count = 0 OrElse TempData.Rows(0)("O_Mark") <> 4 Then
            TempData.Clear()
            Response.Write("参数错误")
            Response.End()
        End If
        ' The stored impression list works as an allow-list: a checked item is kept only if
        ' already stored, e.g. stored "3,12" with 3 and 5 checked gives ",3".
        Dim RS_O_R_Impression As String = "," & TempData.Rows(0)("O_R_Impression").ToString & ","
        TempData.Clear()

        ' Val's result is converted to UInt16, so a negative value or one above 65535 throws
        ' before the 1 to 5 range check runs.
        Dim R_Rating_0 As UInt16 = Val(Me.R_Rating_0.Value)
        Dim R_Rating_1 As UInt16 = Val(Me.R_Rating_1.Value)
        Dim R_Rating_2 As UInt16 = Val(Me.R_Rating_2.Value)
        Dim R_Rating_3 As UInt16 = Val(Me.R_Rating_3.Value)
        Dim R_Text As String = StringExt.FilterStr(Me.R_Text.Text, False)

        Dim R_Impression As String = ""
        Dim TempItem As System.Web.UI.WebControls.ListItem
        For Each TempItem In Me.R_Impression.Items
            If TempItem.Selected AndAlso (RS_O_R_Impression.IndexOf("," & TempItem.Value & ",") > -1) Then
                R_Impression += "," & TempItem.Value
            End If
        Next

        Dim IsError As Boolean = False
        If R_Rating_0 < 1 OrElse R_Rating_1 < 1 OrElse R_Rating_2 < 1 OrElse R_Rating_3 < 1 Then
            IsError = True
        Else
            If R_Rating_0 > 5 OrElse R_Rating_1 > 5 OrElse R_Rating_2 > 5 OrElse R_Rating_3 > 5 Then
                IsError = True
            End If
        End If
        ' An empty review text or no impression left after filtering rejects the whole submission.
        If R_Text = "" OrElse R_Impression = "" Then IsError = True
        If IsError Then
            Response.Write("非法提交")
            Response.End()
        End If

        ' For each picture of the order, only those whose "P_Preview_" plus id field was posted
        ' are handled; a posted preview of 0 or an empty title closes the reader before
        ' Response.End and sends the page back, leaving pictures updated earlier in the loop as
        ' they are.
        Dim MyData As System.Data.SqlClient.SqlDataReader = Procedure.DataList("Select P_ID,P_Pic From [" & StringExt.TablePrefix & "LinePic] Where P_O_ID=" & ThisID, 0)
        Do While MyData.Read
            If Request.Form("P_Preview_" & MyData("P_ID")) IsNot Nothing Then
                Dim P_Title As String = StringExt.FilterStr(Request.Form("P_Title_" & MyData("P_ID")), False)
                If Val(Request.Form("P_Preview_" & MyData("P_ID"))) = 0 Then
                    MyData.Close()
                    Response.Write("<script language=""javascript"">alert('请先裁剪图片!');location.href='?id=" & ThisID & "';</script>")
                    Response.End()
                ElseIf P_Title = "" Then
                    MyData.Close()
                    Response.Write("<script language=""javascript"">alert('请填写图片描述!');location.href='?id=" & ThisID & "';</script>")
                    Response.End()
                End If
                ' Each accepted picture gets P_Mark=1, a preview built by LinePic.AddShuiYin from
                ' its stored P_Pic, and the filtered title.
                DbHelpers.DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "LinePic] Set P_Mark=1,P_Preview=" & LinePic.AddShuiYin(MyData("P_Pic").ToString) & ",P_Title='" & P_Title & "' Where P_ID=" & MyData("P_ID"))
            End If
        Loop
        MyData.Close()

        ' The review fields are saved only after every posted picture has passed its checks and
        ' been updated.
        LineReviews.Mark(ThisID, R_Rating_0, R_Rating_1, R_Rating_2, R_Rating_3, R_Impression, R_Text)
        Response.Write("<script>alert('审核成功！');location='Admin_LineOrder.aspx';</script>")

        Response.End()
    End Sub

End Class
