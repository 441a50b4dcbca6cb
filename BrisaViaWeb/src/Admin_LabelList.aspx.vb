Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BrisaVia.BLL
Partial Public Class Admin_LabelList
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Filter shared by Page_Load and BindData; left empty, all labels are listed.
    ''' </summary>
    Dim Where As String
    Public Key As String
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>") : Response.End()
        Admin.CheckPermissions("")

        '---------------  ActionLink
        Dim Act As String : Act = LCase(StringExt.FilterStr(Request.QueryString("act")))
        Dim strTmp As String
        ' Any non-empty act, even an unknown one, regenerates all templates and redirects to the
        ' list. For "add" a non-empty message from Add aborts first with an alert and a step back,
        ' skipping regeneration.
        If Act <> "" Then
            Select Case Act
                Case "edit" : LabelData.Edit()
                Case "del" : LabelData.Del()
                Case "add"
                    strTmp = LabelData.Add(StringExt.FilterStr(Request.Form("L_Name")), StringExt.FilterStr(Request.Form("L_Title")), Request.Form("L_Text"))
                    If strTmp <> "" Then Response.Write("<script>alert('" & strTmp & "');history.go(-1);</script>") : Response.End()
            End Select
            TemplateData.GenerateAll(Server.MapPath(StringExt.WebPath & "Sys/Resource/Template/" & WebCache.Template.Folder & "/"))
            Response.Write("<script>location.href=""Admin_LabelList.aspx"";</script>")
            Response.End()
        End If

        Key = StringExt.FilterStr(Request.QueryString("Key"))

        '-------------- Page
        Where = ""
        ' A Key of "top" gives the filter l_name Like '%top%'.
        If Key <> "" Then
            Where += "l_name Like '%" & Key & "%'"
        End If

        ' The count uses the same Where as BindData, so the pager's total matches the rows paged.
        Me.BrisaViaPage.RecordCount = LabelData.Count(Where)
    End Sub

    ''' <summary>
    ''' Loads one page of labels, newest L_ID first, using the Where from Page_Load and the pager's
    ''' page size, current index and record count.
    ''' </summary>
    Sub BindData(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Repeater.DataSource = Procedure.CommonPage("L_ID,L_Name,L_Title", "[" & StringExt.TablePrefix & "Label]", Where, " Order By L_ID Desc", Me.BrisaViaPage.PageSize, Me.BrisaViaPage.CurrentPageIndex, Me.BrisaViaPage.RecordCount)
        Me.Repeater.DataBind()
    End Sub

End Class
