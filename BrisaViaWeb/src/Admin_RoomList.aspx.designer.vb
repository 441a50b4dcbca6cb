Option Strict On
Option Explicit On

Partial Public Class Admin_RoomList

    '''<summary>
    '''BrisaViaForm control.
    '''</summary>
    Protected WithEvents BrisaViaForm As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''AddRoom control.
    '''</summary>
    Protected WithEvents AddRoom As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''navIgation control.
    '''</summary>
    Protected WithEvents navIgation As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Repeater control.
    '''</summary>
    Protected WithEvents Repeater As Global.System.Web.UI.WebControls.Repeater

End Class
