Partial Public Class Admin_Help

    '''<summary>
    '''navIgation 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它需要更改文件声明。
    '''</remarks>
    Protected WithEvents navIgation As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''BrisaViaForm 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它需要更改文件声明。
    '''</remarks>
    Protected WithEvents BrisaViaForm As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''RanNum 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它需要更改文件声明。
    '''</remarks>
    Protected WithEvents RanNum As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''H_Title 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它需要更改文件声明。
    '''</remarks>
    Protected WithEvents H_Title As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''H_CategoryId 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它需要更改文件声明。
    '''</remarks>
    Protected WithEvents H_CategoryId As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''H_Url 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它需要更改文件声明。
    '''</remarks>
    Protected WithEvents H_Url As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''H_Text 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它需要更改文件声明。
    '''</remarks>
    Protected WithEvents H_Text As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''H_OrderId 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它需要更改文件声明。
    '''</remarks>
    Protected WithEvents H_OrderId As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Button1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它需要更改文件声明。
    '''</remarks>
    Protected WithEvents Button1 As Global.System.Web.UI.WebControls.Button
End Class
