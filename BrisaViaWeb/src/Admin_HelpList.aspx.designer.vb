Partial Public Class Admin_HelpList

    '''<summary>
    '''BrisaViaForm 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它需要更改文件声明。
    '''</remarks>
    Protected WithEvents BrisaViaForm As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''CategoryId 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它需要更改文件声明。
    '''</remarks>
    Protected WithEvents CategoryId As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Key 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它需要更改文件声明。
    '''</remarks>
    Protected WithEvents Key As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''navIgation 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它需要更改文件声明。
    '''</remarks>
    Protected WithEvents navIgation As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Repeater 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它需要更改文件声明。
    '''</remarks>
    Protected WithEvents Repeater As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''BrisaViaPage 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它需要更改文件声明。
    '''</remarks>
    Protected WithEvents BrisaViaPage As Global.Wuqi.Webdiyer.AspNetPager
End Class
