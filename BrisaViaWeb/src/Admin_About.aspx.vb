' Admin page for adding or editing one About entry. Page_Load checks login and permissions and
' reads ID and PID from the query string. On first load it either prepares an empty form (ID 0) or
' fills the form from the stored record, and in both cases builds a breadcrumb by walking the
' cached About category table. Button1_Click cleans the input and, depending on ThisID, updates or
' adds the entry, then sends the browser back to the list.
Imports System.Data.SqlClient
Imports Wuqi.Webdiyer
Imports BrisaVia.BLL
Public Class Admin_About
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Both are re-read from the query string on every request, postbacks included, so
    ''' Button1_Click sees them; the breadcrumb loops shrink PId to 0 only on first load.
    ''' </summary>
    Dim ThisID, PId As Integer
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Context.Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Context.Response.End()
        End If
        ' Checked once with both codes here, then with 30 alone for adding and 31 alone for
        ' editing.
        Admin.CheckPermissions("30,31")
        ' Val gives 0 for a missing or non-numeric value, so no ID means add mode.
        ThisID = Val(Request.QueryString("ID"))
        PId = Val(Request.QueryString("PID"))
        If Page.IsPostBack = False Then
            Dim tab As DataTable
            Dim row As DataRow()
            If ThisID = 0 Then
                Admin.CheckPermissions("30")
                RanNum.Value = StringExt.GetRanNum()
                Dim thisNav As String = ""
                If PId > 0 Then
                    tab = WebCache.Category.Read("About")
                    ' Walks up the T_PID links and puts each ancestor's link in front, so PId 5
                    ' (T_PID 2) under 2 (T_PID 0) gives " > 2's link > 5's link"; a PId missing
                    ' from the table fails at row(0).
                    While PId > 0
                        row = tab.Select("t_id=" & PId)
                        thisNav = " > <a href=""Admin_AboutList.aspx?id=" & PId & """>" & row(0)("T_Name") & "</a>" & thisNav
                        PId = row(0)("T_PID")
                        row = Nothing
                    End While
                    tab = Nothing
                End If
                thisNav = "添加关于我们" & thisNav
                navIgation.Text = thisNav
            Else
                Admin.CheckPermissions("31")
                tab = AboutData.GetData(ThisID, "")
                ' No row for the ID ends the response with an error text.
                If tab.Rows.Count = 0 Then
                    tab.Dispose()
                    Context.Response.Write("参数错误")
                    Context.Response.End()
                Else
                    RanNum.Value = tab.Rows(0).Item("A_RanNum")
                    A_Title.Text = tab.Rows(0).Item("A_Title")
                    ' ToString turns a DBNull column into an empty string; A_RanNum and A_Title
                    ' are assigned without it.
                    A_Url.Text = tab.Rows(0).Item("A_Url").ToString()
                    A_Text.Text = tab.Rows(0).Item("A_Text").ToString()
                    A_OrderId.Text = tab.Rows(0).Item("A_OrderID").ToString()
                    PId = tab.Rows(0).Item("A_PID")
                    tab.Dispose()
                    tab = WebCache.Category.Read("About")
                    Dim thisNav As String = ""
                    While PId > 0
                        row = tab.Select("t_id=" & PId)
                        thisNav = " > <a href=""Admin_AboutList.aspx?id=" & PId & """>" & row(0)("T_Name") & "</a>" & thisNav
                        PId = row(0)("T_PID")
                        row = Nothing
                    End While
                    tab = Nothing
                    ' The entry's own title becomes the last crumb, after its ancestors.
                    thisNav = "修改关于我们" & thisNav & " > <a href=""Admin_AboutList.aspx?id=" & ThisID & """>" & A_Title.Text & "</a>"
                    navIgation.Text = thisNav
                End If
            End If
        End If
    End Sub
    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim m_Name = StringExt.FilterStr(A_Title.Text, False)
        Dim m_Url = StringExt.FilterStr(A_Url.Text, False)
        Dim m_Text As String
        m_Text = Ubb.ubb2html(A_Text.Text)
        ' A non-empty URL discards the text, so an entry keeps either a link or a body.
        If m_Url <> "" Then
            m_Text = ""
        End If
        ' An empty title, or an empty URL together with empty text, is rejected.
        If m_Name = "" OrElse (m_Url = "" AndAlso m_Text = "") Then
            Context.Response.Write("非法提交")
            Context.Response.End()
        End If
        If ThisID > 0 Then
            Admin.CheckPermissions("31")
            AboutData.UpDate(ThisID, m_Name, m_Url, m_Text, Val(A_OrderId.Text))
            Context.Response.Write("<script>location='Admin_AboutList.aspx';</script>")
        Else
            Admin.CheckPermissions("30")
            ' PId here is the query string PID, since on postback the breadcrumb loop does not
            ' run.
            AboutData.Add(PId, m_Name, m_Url, m_Text, Val(A_OrderId.Text), StringExt.FilterStr(RanNum.Value, False))
        End If
        Context.Response.Write("<script>location='Admin_AboutList.aspx';</script>")
        Context.Response.End()
    End Sub
End Class
