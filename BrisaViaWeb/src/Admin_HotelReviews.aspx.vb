Imports System
Imports System.Linq
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BrisaVia.DbHelpers
Imports BrisaVia.BLL
Partial Public Class Admin_HotelReviews
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Order ID read from the "id" query string on every request, postbacks included, so the click
    ''' handler has it too; Val turns a missing or non-numeric value into 0.
    ''' </summary>
    Dim ThisID As Int32
    ''' <summary>
    ''' Sends the top frame to the login page when CheckLogin returns 0, checks permission "11",
    ''' then fills the form from the order only on the first request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>") : Response.End()
        Admin.CheckPermissions("11")

        'id
        ThisID = Val(Request.QueryString("id"))

        ' On a postback the form keeps the posted values, so Submit1_Click reads what the admin
        ' edited rather than the stored values.
        If IsPostBack = False Then

            Dim dt As DataTable = HotelOrder.GetData(ThisID, "O_Mark,H_Name,R_Name,O_R_Rating_0,O_R_Rating_1,O_R_Rating_2,O_R_Rating_3,O_R_Impression,O_R_Text")
            ' Only orders whose O_Mark is 4 are handled; Response.End stops the request here, so
            ' Rows(0) is never read from an empty table.
            If dt.Rows.Count = 0 OrElse dt.Rows(0)("O_Mark") <> 4 Then
                dt.Clear()
                Response.Write("参数错误")
                Response.End()
            End If

            Me.HotelName.Text = dt.Rows(0)("H_Name") & " - " & dt.Rows(0)("R_Name")

            Me.R_Rating_0.Value = dt.Rows(0)("O_R_Rating_0")
            Me.R_Rating_1.Value = dt.Rows(0)("O_R_Rating_1")
            Me.R_Rating_2.Value = dt.Rows(0)("O_R_Rating_2")
            Me.R_Rating_3.Value = dt.Rows(0)("O_R_Rating_3")

            ' The impression checklist comes from the cached "HotelImpression" category, showing
            ' T_Name and using T_id as each item's value.
            Me.R_Impression.DataSource = WebCache.Category.Read("HotelImpression")
            Me.R_Impression.DataTextField = "T_Name"
            Me.R_Impression.DataValueField = "T_id"
            Me.R_Impression.DataBind()

            ' Commas are wrapped around the stored list so each ID matches whole: stored "3,12"
            ' becomes ",3,12,", which finds ",12," but not ",2,".
            Dim StoredImpressions As String = "," & dt.Rows(0)("O_R_Impression").ToString() & ","
            For Each item As ListItem In R_Impression.Items
                If StoredImpressions.IndexOf("," & item.Value & ",") <> -1 Then item.Selected = True
            Next

            Me.R_Text.Text = dt.Rows(0)("O_R_Text")

            dt.Clear()

            ' Binds the order's pictures through a data reader, which is closed right after
            ' DataBind has read every row.
            Me.Repeater.DataSource = Procedure.DataList("Select P_ID,P_Title,P_Pic,P_Preview From [" & StringExt.TablePrefix & "HotelPic] Where P_O_ID=" & ThisID, 0)
            Me.Repeater.DataBind()
            CType(Me.Repeater.DataSource, SqlClient.SqlDataReader).Close()
        End If
    End Sub

    ''' <summary>
    ''' Reloads the order and checks O_Mark = 4 again, because ThisID comes from the query string
    ''' and not from saved state.
    ''' </summary>
    Protected Sub Submit1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Submit1.Click


        Dim dt As DataTable = HotelOrder.GetData(ThisID, "O_Mark,H_Name,R_Name,O_R_Rating_0,O_R_Rating_1,O_R_Rating_2,O_R_Rating_3,O_R_Impression,O_R_Text")
        If dt.Rows.Count = 0 OrElse dt.Rows(0)("O_Mark") <> 4 Then
            dt.Clear()
            Response.Write("参数错误")
            Response.End()
        End If

        ' Kept so that only impressions already stored on the order can stay selected: with
        ' ",3,12," stored and items 3 and 5 ticked, R_Impression becomes ",3".
        Dim StoredImpressions As String = "," & dt.Rows(0)("O_R_Impression").ToString & ","
        dt.Clear()

        'Rating
        Dim rating0 As UInt16 = Val(Me.R_Rating_0.Value)
        ' Val gives 0 for empty or non-numeric input, which fails the range check below; a
        ' negative value throws on conversion to UInt16 before that check is reached.
        Dim rating1 As UInt16 = Val(Me.R_Rating_1.Value)
        Dim rating2 As UInt16 = Val(Me.R_Rating_2.Value)
        Dim rating3 As UInt16 = Val(Me.R_Rating_3.Value)
        'Text
        Dim R_Text As String : R_Text = StringExt.FilterStr(Me.R_Text.Text)
        'Impression
        Dim R_Impression As String : R_Impression = ""
        For Each item As ListItem In Me.R_Impression.Items
            ' The result starts with a comma, e.g. ",3,12", and stays empty when no ticked item is
            ' in the stored list.
            If item.Selected AndAlso StoredImpressions.IndexOf("," & item.Value & ",") > -1 Then R_Impression += "," & item.Value
        Next

        ' Every rating must be 1 to 5, and both the text and at least one impression must be
        ' present, or the request ends.
        If rating0 < 1 OrElse rating1 < 1 OrElse rating2 < 1 OrElse rating3 < 1 OrElse rating0 > 5 OrElse rating1 > 5 OrElse rating2 > 5 OrElse rating3 > 5 OrElse R_Text = "" OrElse R_Impression = "" Then
            Response.Write("非法提交")
            Response.End()
        End If

        '对图片进行审核      
        Dim reader As SqlClient.SqlDataReader = Procedure.DataList("Select P_ID,P_Pic From [" & StringExt.TablePrefix & "HotelPic] Where P_O_ID=" & ThisID, 0)
        ' Only pictures whose P_Preview_<P_ID> field was posted are handled. A value of 0 or an
        ' empty title closes the reader, alerts and reloads the page. Pictures updated earlier in
        ' the loop keep their update.
        Do While reader.Read
            If Not Request.Form("P_Preview_" & reader.Item("P_ID")) Is Nothing Then
                Dim Text As String = StringExt.FilterStr(Request.Form("P_Title_" & reader.Item("P_ID")))
                If Val(Request.Form("P_Preview_" & reader.Item("P_ID"))) = 0 Then
                    reader.Close()
                    Response.Write("<script language=""javascript"">alert('请先裁剪图片!');location.href='?id=" & ThisID & "';</script>")
                    Response.End()
                ElseIf Text = "" Then
                    reader.Close()
                    Response.Write("<script language=""javascript"">alert('请填写图片描述!');location.href='?id=" & ThisID & "';</script>")
                    Response.End()
                End If

                'Sql
                DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "HotelPic] Set P_Mark=1,P_Preview=" & HotelPic.AddShuiYin(reader.Item("P_Pic").ToString) & ",P_Title='" & Text & "' Where P_ID=" & reader.Item("P_ID"))
            End If
        Loop
        ' The reader is closed before Mark runs, so the reader is never left open during the
        ' following call.
        reader.Close()
        ' Passes the checked ratings, filtered impressions and filtered text to HotelReviews.Mark,
        ' then sends the admin to the order list.
        HotelReviews.Mark(ThisID, rating0, rating1, rating2, rating3, R_Impression, R_Text)

        Response.Write("<script>alert('审核成功！');location='Admin_HotelOrder.aspx';</script>")
        Response.End()
    End Sub
End Class
