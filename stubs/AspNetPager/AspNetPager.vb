' Stand-in for the third-party Web Forms pager control Wuqi.Webdiyer.AspNetPager, which no package
' registry serves. It holds only what the BrisaVia pages use: RecordCount, PageSize,
' CurrentPageIndex, the PageChanged event and URL paging (the page number travels in the query
' string, and PageChanged is raised on every request, GET or post back). It renders its own links.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class AspNetPager
    Inherits WebControl

    Public Event PageChanged As EventHandler

    Public Property RecordCount As Integer
    Public Property PageSize As Integer = 20
    Public Property UrlPaging As Boolean = True
    Public Property UrlPageIndexName As String = "page"

    Private _CurrentPageIndex As Integer = 1
    Public Property CurrentPageIndex As Integer
        Get
            If _CurrentPageIndex > PageCount Then Return PageCount
            Return Math.Max(_CurrentPageIndex, 1)
        End Get
        Set(value As Integer)
            _CurrentPageIndex = value
        End Set
    End Property

    Public ReadOnly Property PageCount As Integer
        Get
            If RecordCount <= 0 OrElse PageSize <= 0 Then Return 1
            Return (RecordCount + PageSize - 1) \ PageSize
        End Get
    End Property

    Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
        Get
            Return HtmlTextWriterTag.Div
        End Get
    End Property

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        Dim Index As Integer
        If Integer.TryParse(Page.Request.QueryString(UrlPageIndexName), Index) Then _CurrentPageIndex = Index
        RaiseEvent PageChanged(Me, EventArgs.Empty)
    End Sub

    Private Function PageUrl(Index As Integer) As String
        Dim Query = HttpUtility.ParseQueryString(Page.Request.QueryString.ToString())
        Query(UrlPageIndexName) = Index.ToString()
        Return Page.Request.Path & "?" & Query.ToString()
    End Function

    Private Sub RenderLink(writer As HtmlTextWriter, Index As Integer, Text As String)
        If Index = CurrentPageIndex OrElse Index < 1 OrElse Index > PageCount Then
            writer.Write("<span>" & Text & "</span> ")
        Else
            writer.Write("<a href=""" & HttpUtility.HtmlAttributeEncode(PageUrl(Index)) & """>" & Text & "</a> ")
        End If
    End Sub

    Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
        writer.Write("<span>共" & RecordCount & "条 " & CurrentPageIndex & "/" & PageCount & "页</span> ")
        RenderLink(writer, 1, "首页")
        RenderLink(writer, CurrentPageIndex - 1, "上一页")
        For i As Integer = Math.Max(1, CurrentPageIndex - 4) To Math.Min(PageCount, CurrentPageIndex + 4)
            RenderLink(writer, i, i.ToString())
        Next
        RenderLink(writer, CurrentPageIndex + 1, "下一页")
        RenderLink(writer, PageCount, "尾页")
    End Sub
End Class
