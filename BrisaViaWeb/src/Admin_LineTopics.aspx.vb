Imports BrisaVia.BLL
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class Admin_LineTopics
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Admin.CheckLogin = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If
        ' Only login and this permission call guard the actions below; unlike other pages, no
        ' permission code is passed.
        Admin.CheckPermissions("")
        ' The action is lowercased, so "ADD" acts like "add"; any non-empty value ends the
        ' response, and one outside the three cases writes nothing.
        Dim T_Act As String = LCase(StringExt.FilterStr(Request.QueryString("act"), False))
        If T_Act <> "" Then
            Select Case T_Act
                Case "add"
                    Category.OtherCategory.Add("LineTopics")
                    Response.Write("<script>location='Admin_LineTopics.aspx';</script>")
                Case "edit"
                    Category.OtherCategory.Edit("LineTopics")
                    Response.Write("<script>alert('恭喜您！修改成功!');location='Admin_LineTopics.aspx';</script>")
                Case "del"
                    Category.OtherCategory.Del("LineTopics")
                    Response.Write("<script>alert('删除成功!');location='Admin_LineTopics.aspx';</script>")
            End Select
            Response.End()
        End If
        ' Without an action, the topic list is read through WebCache under the "LineTopics" key.
        Repeater.DataSource = WebCache.Category.Read("LineTopics")
        Repeater.DataBind()
    End Sub

End Class
