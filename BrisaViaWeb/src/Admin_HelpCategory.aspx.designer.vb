Partial Public Class Admin_HelpCategory

    '''<summary>
    '''Repeater 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它需要更改文件声明。
    '''</remarks>
    Protected WithEvents Repeater As Global.System.Web.UI.WebControls.Repeater
End Class
