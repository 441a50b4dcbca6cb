' Admin editor for one scenery record, adding when the query string has no nonzero ID and editing
' otherwise. On first load it checks the login and binds the category, city, fit-crowd and level
' lists from WebCache. In edit mode it then copies the SceneryData row onto the controls.
' Button1_Click reads the controls back, rebuilds the comma-wrapped multi-select strings and
' validates the required fields. It then calls Upload with the record's RanNum and saves through
' SceneryData.UpDate or SceneryData.Add.
Imports BrisaVia.BLL, BrisaVia.DbHelpers.StringExt, BrisaVia.BLL.Category
Imports System.Web.UI, System.Web.UI.WebControls
Imports System.Text
Partial Public Class Admin_Scenery
    Inherits Page
    ''' <summary>
    ''' Set on every request, postbacks included, so Button1_Click, which runs after Page_Load, sees
    ''' the same add-or-edit mode.
    ''' </summary>
    Dim ThisID As Integer
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A visitor who is not logged in gets a script that sends the top frame to the login page,
        ' and Response.End stops the rest of the page from running.
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        ' Val gives 0 for a missing or non-numeric ID, which selects add mode; "12abc" reads as
        ' 12.
        ThisID = Val(Request.QueryString("ID"))
        If IsPostBack = False Then
            Dim i As Integer = 0
            Dim   Ct As String
            Dim CtArr() As String
            ' The lists are bound before the record is loaded, because the selections made further
            ' down need the items to exist.
            S_Category.DataSource = WebCache.Category.Read("SceneryCategory") : S_Category.DataTextField = "t_name" : S_Category.DataValueField = "t_id" : S_Category.DataBind()
            S_CityID.DataSource = WebCache.Category.Read("City") : S_CityID.DataTextField = "t_name" : S_CityID.DataValueField = "t_id" : S_CityID.DataBind()
            S_FitCrowd.DataSource = WebCache.Category.Read("SceneryFitCrowd") : S_FitCrowd.DataTextField = "t_name" : S_FitCrowd.DataValueField = "t_id" : S_FitCrowd.DataBind()
            S_Level.DataSource = WebCache.Category.Read("SceneryLevel") : S_Level.DataTextField = "t_name" : S_Level.DataValueField = "t_id" : S_Level.DataBind()

            If ThisID = 0 Then
                ' Code "21" guards adding and "22" guards editing; Button1_Click checks them again
                ' because this block is skipped on postback.
                Admin.CheckPermissions("21")
                navIgation.Text = "添加景区"
            Else
                Admin.CheckPermissions("22")
                Dim dTable As DataTable = SceneryData.GetData(ThisID, "")
                If dTable.Rows.Count = 0 Then
                    dTable.Dispose()
                    Response.Write("参数错误")
                    Response.End()
                End If
                navIgation.Text = "修改景区"
                S_Name.Text = dTable.Rows(0)("S_Name").ToString()
                ' The stored level, and the city further down, must match a bound list value, or
                ' setting SelectedValue fails.
                S_Level.SelectedValue = dTable.Rows(0)("S_Level")
                ' Wrapping the stored string and each item value in commas gives whole-ID matches
                ' only: stored ",11," becomes ",,11,," and does not contain ",1,", so item 1 stays
                ' unselected.
                Ct = "," & dTable.Rows(0)("S_Category").ToString & ","
                For i = 0 To S_Category.Items.Count - 1
                    If InStr(Ct, "," & S_Category.Items(i).Value & ",") > 0 Then
                        S_Category.Items(i).Selected = True
                    End If
                Next
                Ct = "," & dTable.Rows(0)("S_FitCrowd").ToString & ","
                For i = 0 To S_FitCrowd.Items.Count - 1
                    If InStr(Ct, "," & S_FitCrowd.Items(i).Value & ",") > 0 Then
                        S_FitCrowd.Items(i).Selected = True
                    End If
                Next
                S_CityID.SelectedValue = dTable.Rows(0)("S_CityID")
                S_Add.Text = dTable.Rows(0)("S_Add").ToString()
                S_Nid.Value = dTable.Rows(0)("S_Nid").ToString()
                S_Text.Text = dTable.Rows(0)("S_Text").ToString()

                S_TakeWay.Text = dTable.Rows(0)("S_TakeWay").ToString()
                ' Stored "<br />" and "&nbsp;" are turned back into line breaks and spaces for the
                ' text box.
                S_Traffic.Text = dTable.Rows(0)("S_Traffic").ToString.Replace("<br />", ControlChars.CrLf).Replace("&nbsp;", " ")
                S_BuyNotes.Text = dTable.Rows(0)("S_BuyNotes").ToString.Replace("<br />", ControlChars.CrLf).Replace("&nbsp;", " ")
                S_Shop.Text = dTable.Rows(0)("S_Shop").ToString.Replace("<br />", ControlChars.CrLf).Replace("&nbsp;", " ")
                S_Gourmet.Text = dTable.Rows(0)("S_Gourmet").ToString.Replace("<br />", ControlChars.CrLf).Replace("&nbsp;", " ")
                S_Video.Text = dTable.Rows(0)("S_Video").ToString()
                S_OrderId.Text = dTable.Rows(0)("S_OrderId")
                ' S_Tj is ticked only when the stored value is 1, which matches the 1 or 0 written
                ' on save.
                If dTable.Rows(0)("S_Tj") = 1 Then
                    S_Tj.Checked = True
                End If
                dTable.Dispose()
            End If
            CtArr = Nothing
        End If
    End Sub

    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Admin.CheckPermissions(If(ThisID > 0, "22", "21"))
        Dim i As Integer
        Dim Name As String = FilterStr(S_Name.Text, False)
        Dim CityID As Integer = Val(S_CityID.SelectedValue), ItemName As String = ""
        Dim CateID As New StringBuilder, FitCrowdID As New StringBuilder
        City.GetData(CityID, ItemName)
        Dim Video As String = FilterStr(S_Video.Text, False)
        Dim OrderID As Integer = Val(S_OrderId.Text)
        ' Each selected item appends ",value", so choosing 1 and 3 gives ",1,3"; the closing comma
        ' is added only after validation.
        For i = 0 To S_Category.Items.Count - 1
            If S_Category.Items(i).Selected = True Then
                CateID.Append(",").Append(S_Category.Items(i).Value)
            End If
        Next
        For i = 0 To S_FitCrowd.Items.Count - 1
            If S_FitCrowd.Items(i).Selected = True Then
                FitCrowdID.Append(",").Append(S_FitCrowd.Items(i).Value)
            End If
        Next
        Dim Text As String = Ubb.ubb2html(S_Text.Text), LevelId As Integer = Val(S_Level.SelectedValue)
        Dim CategoryName As String = "scenerylevel" : ItemName = ""
        OtherCategory.GetData(CategoryName, LevelId, ItemName)
        ' The category test relies on CateID still being empty when nothing is selected, which is
        ' why the trailing comma comes later; on failure a rejection message is written and the
        ' response ends.
        If Name = "" OrElse CityID = 0 OrElse CateID.ToString = "" OrElse Text = "" OrElse LevelId < 1 Then
            CateID = Nothing : FitCrowdID = Nothing : Response.Write("非法提交") : Response.End()
        End If
        Dim Dt As DataTable, RanNum As String
        ' When editing, RanNum is taken from the stored row, so the record keeps its value; when
        ' adding, it comes from the RanNum control on the page.
        If ThisID > 0 Then
            Dt = SceneryData.GetData(ThisID, "")
            If Dt.Rows.Count = 0 Then
                Dt.Dispose() : Response.Write("参数错误") : Response.End()
            End If
            RanNum = Dt.Rows(0)("S_RanNum").ToString()
            Dt.Dispose()
        Else
            RanNum = FilterStr(Me.RanNum.Value, False)
        End If
        ' Runs before the save, with Text already passed through Ubb.ubb2html, so Upload sees the
        ' same text that is stored.
        Upload.UpdateUp(Upload.Extraction(RanNum, Text), RanNum)
        ' This turns ",1,3" into ",1,3,", the comma-wrapped form that Page_Load matches against;
        ' an empty fit-crowd selection is stored as ",".
        CateID.Append(",") : FitCrowdID.Append(",")
        If ThisID > 0 Then
            ' The four multi-line fields pass True to FilterStr, and they are the same four that
            ' Page_Load turns back from "<br />" and "&nbsp;".
            SceneryData.UpDate(ThisID, Name, LevelId, CateID.ToString(), CityID, FilterStr(S_Add.Text, False), FilterStr(S_Nid.Value, False), FitCrowdID.ToString(), Text, FilterStr(S_TakeWay.Text, False), FilterStr(S_Traffic.Text, True), FilterStr(S_BuyNotes.Text, True), FilterStr(S_Shop.Text, True), FilterStr(S_Gourmet.Text, True), IIf(S_Tj.Checked, 1, 0), RanNum, Video, OrderID)
        Else
            SceneryData.Add(Name, LevelId, CateID.ToString(), CityID, FilterStr(S_Add.Text, False), FilterStr(S_Nid.Value, False), FitCrowdID.ToString(), Text, FilterStr(S_TakeWay.Text, False), FilterStr(S_Traffic.Text, True), FilterStr(S_BuyNotes.Text, True), FilterStr(S_Shop.Text, True), FilterStr(S_Gourmet.Text, True), IIf(S_Tj.Checked, 1, 0), RanNum, Video, OrderID)
        End If
        CateID = Nothing
        Response.Write("<script>location='Admin_SceneryList.aspx';</script>")
        Response.End()
    End Sub
End Class
