' Backs an admin form for adding or editing a travel line. Page_Load checks login and permissions
' and fills the topic list. In edit mode, when the ID query value is above 0, it loads the stored
' row into the controls and unpacks its packed text formats. Button1_Click validates the posted
' fields and the per-day itinerary inputs, packs them into the same formats Page_Load reads, then
' calls LineData.UpDate or LineData.Add and redirects to the line list. ThisID, parsed on every
' load, decides add versus edit in both handlers.
Imports BrisaVia.DbHelpers
Imports System.Data
Imports System.Web.HttpContext
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.Page
Imports BrisaVia.BLL
Imports System.Web.Mail
Imports System.Text
Partial Public Class Admin_Line
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Zero means add mode; Val turns a missing or non-numeric ID into 0.
    ''' </summary>
    Dim ThisID As Integer
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin = 0 Then
            ' Sets the top frame's location so the whole window, not just this frame, goes to the
            ' login page; Response.End stops the rest of the page.
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        ThisID = Val(Request.QueryString("ID"))
        Admin.CheckPermissions("27,28")
        If Not IsPostBack Then


            ' The topic list is bound only on first load, so postbacks keep the admin's
            ' selections.
            L_TopicsId.DataSource = WebCache.Category.Read("LineTopics")
            L_TopicsId.DataTextField = "t_name"
            L_TopicsId.DataValueField = "t_id"
            L_TopicsId.DataBind()
            If ThisID = 0 Then
                ' Adding needs permission 27. A fresh random number goes into the hidden field and
                ' is later stored as the line's L_RanNum.
                Admin.CheckPermissions("27")
                RanNum.Value = StringExt.GetRanNum
                navIgation.Text = "添加线路"
            Else
                Admin.CheckPermissions("28")
                Dim dt As DataTable = LineData.GetData(ThisID, "")
                ' An ID with no matching row ends the response with an error message before any
                ' row value is read.
                If dt.Rows.Count = 0 Then
                    dt = Nothing
                    Response.Write("参数错误")
                    Response.End()
                End If
                navIgation.Text = "修改线路"
                RanNum.Value = dt.Rows(0).Item("L_RanNum")
                L_Name.Text = dt.Rows(0).Item("L_Name")
                L_CategoryId.Value = dt.Rows(0).Item("L_CategoryId")
                For i As Integer = 0 To L_TopicsId.Items.Count - 1
                    ' L_TopicsId is stored wrapped in commas, e.g. ",3,12,", so searching for
                    ' ",3," cannot match inside 12 or 13.
                    If InStr(dt.Rows(0).Item("L_TopicsId"), "," & L_TopicsId.Items(i).Value & ",") > 0 Then
                        L_TopicsId.Items(i).Selected = True
                    End If
                Next
                L_Price.Text = dt.Rows(0).Item("L_Price")
                L_ChildrenPrice.Text = dt.Rows(0).Item("L_ChildrenPrice")
                L_StartDate.Text = dt.Rows(0).Item("L_StartDate").ToString
                L_EarlyBird.Text = dt.Rows(0).Item("L_EarlyBird").ToString
                L_Traffic.Text = dt.Rows(0).Item("L_Traffic").ToString
                L_TravelDays.SelectedValue = dt.Rows(0).Item("L_TravelDays")
                ' L_Text holds all day titles, then a double bar, then all day bodies, e.g.
                ' "A|B||a|b". Splitting on "||" puts the titles in ItemTemp(0) and the bodies in
                ' ItemTemp(1).
                Dim ItemTemp() As String = Split(dt.Rows(0).Item("L_Text").ToString, "||")
                L_Title.Text = ItemTemp(0)
                L_Text.Text = ItemTemp(1)
                ItemTemp = Nothing
                ' Stored <br /> and &nbsp; are turned back into line breaks and spaces for editing
                ' in the textbox.
                L_SpecialServices.Text = dt.Rows(0).Item("L_SpecialServices").ToString.Replace("<br />", vbCrLf).Replace("&nbsp;", " ")
                L_BookNotes.Text = dt.Rows(0).Item("L_BookNotes").ToString.Replace("<br />", vbCrLf).Replace("&nbsp;", " ")
                L_Reminder.Text = dt.Rows(0).Item("L_Reminder").ToString.Replace("<br />", vbCrLf).Replace("&nbsp;", " ")
                L_FeeIncludes.Text = dt.Rows(0).Item("L_FeeIncludes").ToString.Replace("<br />", vbCrLf).Replace("&nbsp;", " ")
                L_FeeNoIncludes.Text = dt.Rows(0).Item("L_FeeNoIncludes").ToString.Replace("<br />", vbCrLf).Replace("&nbsp;", " ")
                L_OptionalActivities.Text = dt.Rows(0).Item("L_OptionalActivities").ToString.Replace("<br />", vbCrLf).Replace("&nbsp;", " ")
                L_Shop.Text = dt.Rows(0).Item("L_Shop").ToString.Replace("<br />", vbCrLf).Replace("&nbsp;", " ")
                ' Special prices are stored separated by bars, and each one is shown on its own
                ' textbox line, reversing the packing in Button1_Click.
                L_SpecialPrice.Text = dt.Rows(0).Item("L_SpecialPrice").ToString.Replace("|", vbCrLf)
                L_OrderId.Text = dt.Rows(0).Item("L_OrderId")
                If dt.Rows(0).Item("L_TJ") = 1 Then
                    L_TJ.Checked = True
                End If
                L_Bonus.Text = dt.Rows(0).Item("L_Bonus")
                L_ChildrenBonus.Text = dt.Rows(0).Item("L_ChildrenBonus")
                L_RackRate.Text = dt.Rows(0).Item("L_RackRate")
                dt = Nothing
            End If
        End If
    End Sub

    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Checks the permission for the current mode, 28 for edit and 27 for add, because
        ' Page_Load checks these only inside its first-load branch.
        Admin.CheckPermissions(If(ThisID > 0, "28", "27"))
        Dim L_RanNum As String
        ' In edit mode the random number comes from the stored row, not the hidden field, so the
        ' value tied to the line stays the same.
        If ThisID > 0 Then
            Dim dt1 As DataTable = LineData.GetData(ThisID, "")
            If dt1.Rows.Count = 0 Then
                dt1.Dispose()
                Response.Write("参数错误")
                Response.End()
            End If
            L_RanNum = dt1.Rows(0).Item("L_RanNum").ToString
            dt1.Dispose()
        Else
            L_RanNum = StringExt.FilterStr(RanNum.Value, False)
        End If
        Dim L_Name As String = StringExt.FilterStr(Me.L_Name.Text, False)
        Dim L_CategoryId As Integer = Val(Me.L_CategoryId.Value)
        Dim L_ParentId As Integer
        Dim L_Tree As String = ""
        Dim TreePath As String = ""
        Category.LineCategory.GetData(L_CategoryId, L_ParentId, L_Tree, TreePath)
        Dim L_Price As Integer = Val(Me.L_Price.Text)
        Dim L_ChildrenPrice As Integer = Val(Me.L_ChildrenPrice.Text)
        Dim L_TravelDays As Integer = Val(Me.L_TravelDays.SelectedValue)
        Dim StartDate As String = Trim(L_StartDate.Text)
        Dim OrderId As Integer = Val(L_OrderId.Text)

        ' StartDate is kept only if it is the fixed literal or a comma list of one kind: month-day
        ' dates like "5-1,5-15", weekday characters, or days of the month like "1,15". A comma is
        ' appended so the last item also ends with one, as each pattern needs. Anything else
        ' becomes empty and fails the check below.
        If StartDate <> "天天发团" AndAlso Not StringExt.ReTest(StartDate & ",", "^(((0?[1-9])|(1[0-2]))-((0?[1-9])|([0-2][0-9])|(3[0-1])),)+$") AndAlso Not StringExt.ReTest(StartDate & ",", "^([一二三四五六日],)+$") AndAlso Not StringExt.ReTest(StartDate & ",", "^(((0?[1-9])|([0-2][0-9])|(3[01])),)+$") Then
            StartDate = ""
        End If

        ' Any missing or non-positive required value ends the response with an error. Val yields 0
        ' for non-numeric prices or days, so these also fail here.
        If L_Name = "" OrElse StartDate = "" OrElse L_CategoryId < 1 OrElse L_RanNum = "" OrElse L_Price < 1 OrElse L_ChildrenPrice < 1 OrElse L_TravelDays < 1 Then
            Response.Write("非法提交")
            Response.End()
        End If

        Dim L_Text As New StringBuilder()
        Dim L_TextData As New StringBuilder()
        Dim L_TopicsId As New StringBuilder()

        ' Selected topics are built as ",3,12," to match the lookup in Page_Load; with none
        ' selected the result is just ",".
        For i As Integer = 0 To Me.L_TopicsId.Items.Count - 1
            If Me.L_TopicsId.Items(i).Selected Then
                L_TopicsId.Append(",").Append(Me.L_TopicsId.Items(i).Value)
            End If
        Next
        L_TopicsId.Append(",")
        ' One title and one body are read per travel day, from fields named L_Title_1, L_Text_1
        ' and so on. A missing title, or a body that is empty after UBB conversion, rejects the
        ' whole submit.
        For i As Integer = 1 To L_TravelDays
            If Request.Form("L_Title_" & i) Is Nothing OrElse StringExt.FilterStr(Request.Form("L_Title_" & i), False) = "" OrElse Ubb.ubb2html(Request.Form("L_Text_" & i)) = "" Then
                Response.Write("非法提交")
                Response.End()
            End If
            L_Text.Append("|").Append(StringExt.FilterStr(Request.Form("L_Title_" & i), False))
            L_TextData.Append("|").Append(Ubb.ubb2html(Request.Form("L_Text_" & i)))
        Next
        Upload.UpdateUp(Upload.Extraction(L_RanNum, L_TextData.ToString), L_RanNum)
        ' Builds the layout Page_Load splits: "|A|B" plus "|" plus "|a|b" gives "|A|B||a|b", and
        ' removing the first character leaves "A|B||a|b".
        L_Text.Append("|").Append(L_TextData.ToString).Remove(0, 1)
        L_TextData = Nothing
        Dim L_SpecialPrice As String = Trim(Me.L_SpecialPrice.Text)
        ' Each special price line must be month-day:price:price with positive integers. Appending
        ' a line break lets the last line match. An invalid block is dropped entirely rather than
        ' rejecting the submit.
        If Not StringExt.ReTest(L_SpecialPrice & vbCrLf, "^(((0?[1-9])|(1[0-2]))-((0?[1-9])|([0-2][0-9])|(3[01])):([1-9][0-9]*):([1-9][0-9]*)([\r\n]{1,2}))+$") Then
            L_SpecialPrice = ""
        Else
            ' Line breaks become bars and doubled bars collapse, so "3-5:100:80", CRLF,
            ' "3-6:120:90" becomes "3-5:100:80|3-6:120:90".
            L_SpecialPrice = L_SpecialPrice.Replace(vbLf, "|").Replace(vbCr, "|").Replace("||", "|").Replace("||", "|")
        End If



        If ThisID > 0 Then
            ' Multi-line fields pass True to FilterStr and single-line ones pass False. Bonus and
            ' rack rate are parsed with Val, so non-numeric input is saved as 0.
            LineData.UpDate(ThisID, L_Name, L_CategoryId, L_Tree, L_TopicsId.ToString, L_Price, L_ChildrenPrice, StartDate, L_SpecialPrice, StringExt.FilterStr(L_Traffic.Text, False), StringExt.FilterStr(L_EarlyBird.Text, False), L_TravelDays, L_Text.ToString, StringExt.FilterStr(Me.L_SpecialServices.Text, True), StringExt.FilterStr(Me.L_BookNotes.Text, True), StringExt.FilterStr(Me.L_Reminder.Text, True), StringExt.FilterStr(Me.L_FeeIncludes.Text, True), StringExt.FilterStr(Me.L_FeeNoIncludes.Text, True), StringExt.FilterStr(Me.L_OptionalActivities.Text, True), StringExt.FilterStr(Me.L_Shop.Text, True), IIf(Me.L_TJ.Checked = True, 1, 0), Val(L_Bonus.Text), Val(L_ChildrenBonus.Text), Val(L_RackRate.Text), OrderId)
            Response.Write("<script>location='Admin_LineList.aspx';</script>")
        Else
            ' Only Add receives L_RanNum; in edit mode the value already stored with the row is
            ' left as it is.
            LineData.Add(L_Name, L_CategoryId, L_Tree, L_TopicsId.ToString, L_Price, L_ChildrenPrice, StartDate, L_SpecialPrice, StringExt.FilterStr(L_Traffic.Text, False), StringExt.FilterStr(L_EarlyBird.Text, False), L_TravelDays, L_Text.ToString, StringExt.FilterStr(Me.L_SpecialServices.Text, True), StringExt.FilterStr(Me.L_BookNotes.Text, True), StringExt.FilterStr(Me.L_Reminder.Text, True), StringExt.FilterStr(Me.L_FeeIncludes.Text, True), StringExt.FilterStr(Me.L_FeeNoIncludes.Text, True), StringExt.FilterStr(Me.L_OptionalActivities.Text, True), StringExt.FilterStr(Me.L_Shop.Text, True), IIf(Me.L_TJ.Checked = True, 1, 0), L_RanNum, Val(L_Bonus.Text), Val(L_ChildrenBonus.Text), Val(L_RackRate.Text), OrderId)
        End If
        L_Text = Nothing
        L_TopicsId = Nothing
        ' Both modes end by sending the browser to the line list, and Response.End stops any
        ' further page output.
        Response.Write("<script>location='Admin_LineList.aspx';</script>")
        Response.End()
    End Sub
End Class
