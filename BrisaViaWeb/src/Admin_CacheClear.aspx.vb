Imports System.Configuration

Public Class Admin_CacheClear
    Inherits System.Web.UI.Page
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim Entry As DictionaryEntry
        ' Walks every entry of the application cache.
        Dim enu As IDictionaryEnumerator = Cache.GetEnumerator()
        While enu.MoveNext
            Entry = enu.Current
            ' Only entries whose key starts with the appSettings TECacheName prefix are removed,
            ' and each removed key is written out, one per line.
            If Entry.Key.ToString.StartsWith(ConfigurationManager.AppSettings("TECacheName")) Then
                Cache.Remove(Entry.Key)
                Response.Write(Entry.Key & "<br>")
            End If
        End While
    End Sub

End Class
