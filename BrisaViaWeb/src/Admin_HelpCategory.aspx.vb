Imports BrisaVia.BLL

''' <summary>
''' Manages help categories on an admin page by using the shared category routines with the
''' HelpCategory kind. A visitor who is not logged in is sent to the login page. A non-empty act
''' query value runs the add, edit or delete routine, then a script sends the browser back to this
''' page. With no act, the page lists the cached categories in the Repeater instead.
''' </summary>
Public Class Admin_HelpCategory
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page Load
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin = 0 Then
            Response.Write("<script language=""javascript"">" & _
                                                    "top.location.href=""Admin_Login.aspx"";" & _
                                            "</script>")
            ' Response.End ends the request here, so a visitor who is not logged in never reaches
            ' the act handling below.
            Response.End()
        End If
        Admin.CheckPermissions("")
        ' LCase makes the act value case-insensitive.
        Dim act As String = LCase(StringExt.FilterStr(Request.QueryString("act"), False))
        If act <> "" Then
            Select Case act
                Case "add"
                    Category.OtherCategory.Add("HelpCategory")
                    Response.Write("<script>location='Admin_HelpCategory.aspx';</script>")
                Case "edit"
                    Category.OtherCategory.Edit("HelpCategory")
                    Response.Write("<script>alert('恭喜您！修改成功!');location='Admin_HelpCategory.aspx';</script>")
                Case "del"
                    Category.OtherCategory.Del("HelpCategory")
                    Response.Write("<script>alert('删除成功!');location='Admin_HelpCategory.aspx';</script>")
            End Select
            ' Every act value, including one that matches no case, ends the request here, so the
            ' list is not rendered.
            Response.End()
        End If
        ' This is reached only when act is empty, because every act path ends the request before
        ' binding.
        Repeater.DataSource = WebCache.Category.Read("helpcategory")
        Repeater.DataBind()
    End Sub

End Class
