Option Strict On
Option Explicit On


Partial Public Class Admin_NewsCategory

    '''<summary>
    '''navIgation 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它可能导致异常的行为。
    '''</remarks>
    Protected WithEvents navIgation As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Repeater 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它可能导致异常的行为。
    '''</remarks>
    Protected WithEvents Repeater As Global.System.Web.UI.WebControls.Repeater
End Class
