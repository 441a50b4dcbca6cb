Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BrisaVia.BLL
Partial Public Class Admin_LabelEdit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Label ID from the "ID" query string, read on every request so the click handler can use it.
    ''' </summary>
    Dim ThisID As Int32
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>") : Response.End()
        Admin.CheckPermissions("")

        '标签ID
        ThisID = Val(Me.Request.QueryString("ID"))

        If IsPostBack = False Then
            LabelData.GetData(ThisID, Me.L_Name.Text, Me.L_Title.Text, Me.L_Text.Text)
            ' ID 0 is rejected only after GetData has already been called with it.
            If ThisID = 0 Then Response.Write("参数错误！") : Response.End()
        End If
    End Sub

    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        LabelData.Edit(ThisID, L_Name.Text, L_Title.Text, L_Text.Text)
        Response.Write("<script>location='?id=" & ThisID & "';</script>")
        ' After saving, every template in the current template folder is regenerated; the script
        ' written above then reloads this page with the same id.
        TemplateData.GenerateAll(Server.MapPath(StringExt.WebPath & "Sys/Resource/Template/" & WebCache.Template.Folder & "/"))
        Response.End()
    End Sub
End Class
