' Serves the admin form for adding or editing one news item: the ID query value picks the mode,
' Page_Load fills the form from the stored row in edit mode, and Button1_Click validates the
' posted fields, settles the preview picture and saves. The RanNum hidden field carries a per-item
' key between the two requests, but for edits the click handler rereads the stored key instead of
' taking it from the form. AddShuiYin makes lettered, scaled copies of a preview picture, and the
' click handler deletes those same lettered copies when the picture is replaced.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO
Imports BrisaVia.BLL
Partial Public Class Admin_News
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set from the query string on every request in Page_Load, which runs before Button1_Click, so
    ''' the click handler sees the same add-or-edit mode.
    ''' </summary>
    Dim ThisID As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Writes a script sending the top frame to the login page and ends the response, so
        ' nothing below runs for a visitor who is not logged in.
        If Admin.CheckLogin = 0 Then Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>") : Response.End()
        Admin.CheckPermissions("4,5")

        ' Val yields 0 for a missing or non-numeric ID, and 0 selects add mode.
        ThisID = Val(Request.QueryString("ID"))
        If Not IsPostBack Then
            If ThisID = 0 Then
                Admin.CheckPermissions("4")
                navIgation.Text = "添加新闻"
                RanNum.Value = StringExt.GetRanNum
            Else
                Admin.CheckPermissions("5")
                Dim Dt As DataTable = NewsData.GetData(ThisID, "")
                If Dt.Rows.Count = 0 Then Dt.Dispose() : Response.Write("参数错误") : Response.End()
                navIgation.Text = "修改新闻"
                RanNum.Value = Dt.Rows(0)("N_RanNum")
                N_Title.Text = Dt.Rows(0)("N_Title")
                N_CategoryID.Value = Dt.Rows(0)("N_CategoryID")
                N_PreviewPic.Value = Dt.Rows(0)("N_PreviewPic").ToString
                N_Url.Text = Dt.Rows(0)("N_Url").ToString
                N_Text.Text = Dt.Rows(0)("N_Text").ToString
                N_Source.Text = Dt.Rows(0)("N_Source").ToString
                N_Author.Text = Dt.Rows(0)("N_Author").ToString
                N_OrderID.Text = Dt.Rows(0)("N_OrderID").ToString
                ' Any other stored value leaves the box as the markup sets it.
                If Dt.Rows(0)("N_Tj") = 1 Then N_Tj.Checked = True
                If Dt.Rows(0)("N_Top") = 1 Then N_Top.Checked = True
                Dt.Dispose()
            End If

        End If

    End Sub

    Protected Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Admin.CheckPermissions(If(ThisID > 0, "5", "4"))
        Dim ThisCategoryId As Integer
        Dim ThisRanNum, ThisOldPic, ThisPath, ThisFiles, ThisTitle, ThisPreviewPic, ThisUrl, ThisText As String
        ' In edit mode the old picture and the key come from the stored row, not from the posted
        ' form.
        If ThisID > 0 Then '判断是修改还是添加
            Dim Dt As DataTable = NewsData.GetData(ThisID, "")
            If Dt.Rows.Count = 0 Then Dt.Dispose() : Response.Write("参数错误") : Response.End()
            ThisOldPic = Dt.Rows(0)("N_PreviewPic").ToString
            ThisRanNum = Dt.Rows(0)("N_RanNum").ToString
            Dt.Dispose()
        Else
            ThisOldPic = ""
            ThisRanNum = StringExt.FilterStr(RanNum.Value, False)
        End If
        ThisPath = ""
        ThisTitle = StringExt.FilterStr(N_Title.Text, False)
        ThisCategoryId = Val(N_CategoryID.Value)
        ' ThisPath starts empty and is passed with the category id to GetData, and whatever it
        ' holds afterwards is saved with the item.
        Category.NewsCategory.GetData(ThisCategoryId, 0, ThisPath, "")
        ThisUrl = StringExt.FilterStr(N_Url.Text, False)
        ThisText = Ubb.ubb2html(N_Text.Text)
        ' A non-empty URL clears the body, so the item is saved as a link.
        If ThisUrl <> "" Then  ThisText = ""
        ' Rejects the post unless it has a title, a category id of at least 1, a key, and either a
        ' URL passing the url test or body text.
        If ThisTitle = "" OrElse ThisCategoryId < 1 OrElse ThisRanNum = "" OrElse (Not StringExt.ReTest(ThisUrl, "url") AndAlso ThisText = "") Then Response.Write("非法提交") : Response.End()
        ThisPreviewPic = StringExt.FilterStr(N_PreviewPic.Value, False)
        ' Collects the uploaded files referenced in the body and preview picture under this key
        ' and passes them to UpdateUp, whose result is searched on the next line.
        ThisFiles = Upload.UpdateUp(Upload.Extraction(ThisRanNum, ThisText + ThisPreviewPic), ThisRanNum)
        ' A preview picture not found in that result is dropped, and the check is a substring
        ' test.
        If InStr(ThisFiles, ThisPreviewPic) = 0 Then ThisPreviewPic = ""
        If ThisID > 0 Then
            ' Old files are removed only when the picture changed.
            If ThisOldPic <> ThisPreviewPic Then   '图片修改
                If ThisOldPic <> "" Then
                    Dim Imgs As String = Server.MapPath(StringExt.UpFolder & ThisOldPic)
                    If File.Exists(Imgs) Then  '原缩略图
                        File.Delete(Imgs)
                    End If
                    ' The letters a through k cover every copy AddShuiYin can make, since it uses
                    ' a through j.
                    For i As Int16 = 0 To 10  '原加工图
                        If File.Exists(StringExt.FormatPic(Imgs, Chr(97 + i))) Then
                            File.Delete(StringExt.FormatPic(Imgs, Chr(97 + i)))
                        End If
                    Next
                End If
                If ThisPreviewPic <> "" Then AddShuiYin(ThisPreviewPic) '开始生成图片
            End If
            NewsData.UpDate(ThisID, ThisTitle, ThisCategoryId, ThisPath, ThisPreviewPic, ThisUrl, ThisText, StringExt.FilterStr(N_Source.Text, False), StringExt.FilterStr(N_Author.Text, False), Val(N_OrderID.Text), IIf(N_Tj.Checked = True, 1, 0), IIf(N_Top.Checked = True, 1, 0))
            Response.Write("<script>location='Admin_NewsList.aspx';</script>")
        Else
            If ThisPreviewPic <> "" Then AddShuiYin(ThisPreviewPic)
            NewsData.Add(ThisTitle, ThisCategoryId, ThisPath, ThisPreviewPic, ThisUrl, ThisText, StringExt.FilterStr(N_Source.Text, False), StringExt.FilterStr(N_Author.Text, False), Val(N_OrderID.Text), IIf(N_Tj.Checked = True, 1, 0), IIf(N_Top.Checked = True, 1, 0), ThisRanNum)
        End If
        Response.Write("<script>location='Admin_NewsList.aspx';</script>") : Response.End()
    End Sub

    Public Sub AddShuiYin(Pic As String)
        ' Setting 29 lists scale percentages separated by "|", and settings 27 and 28 give the
        ' width and height those percentages apply to.
        Dim ThisScaleStr As String = WebCache.Sys.Read("WebSet")(29).ToString '加工处理的缩放比例（%），通过“|”符号分开
        Dim ScaleArr() As String = ThisScaleStr.Split("|")
        Dim ThisDefaultWidth As Int16 = Val(WebCache.Sys.Read("WebSet")(27))
        Dim ThisDefaultHight As Int16 = Val(WebCache.Sys.Read("WebSet")(28))
        Dim ThisFilePath As String = Server.MapPath(StringExt.UpFolder)
        Dim UseNO, i As Int16
        Dim NewPic As String
        ' UseNO starts at 1 so the first copy gets Chr(97), "a", matching the delete loop in
        ' Button1_Click. For "50|0|25" with 800 by 600: 50 makes copy a at 400x300, 0 is skipped,
        ' and 25 makes copy b at 200x150. Each "/" in Pic becomes "\" plus that letter.
        UseNO = 1
        For i = 0 To ScaleArr.Length - 1
            If Val(ScaleArr(i)) > 0 Then UseNO += 1 : NewPic = ThisFilePath & Pic.Replace("/", "\" + Chr(95 + UseNO)) : Upload.MakeThumbnail(ThisFilePath & Pic.Replace("/", "\"), NewPic, ThisDefaultWidth * Val(ScaleArr(i)) / 100, ThisDefaultHight * Val(ScaleArr(i)) / 100) : Upload.AddShuiYinPic(NewPic)
            ' Stops after the copy lettered j, so at most ten copies are made.
            If UseNO > 10 Then Exit For
        Next
        ' The original file is processed last, after the copies have been made from it.
        Upload.AddShuiYinPic(ThisFilePath & Pic)
    End Sub

End Class
