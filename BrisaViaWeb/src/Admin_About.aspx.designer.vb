Option Strict On
Option Explicit On


Partial Public Class Admin_About
    
    '''<summary>
    '''navIgation 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改此文件需更改为设计器变量名。
    '''</remarks>
    Protected WithEvents navIgation As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''BrisaViaForm 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改此文件需更改为设计器变量名。
    '''</remarks>
    Protected WithEvents BrisaViaForm As Global.System.Web.UI.HtmlControls.HtmlForm
    
    '''<summary>
    '''RanNum 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改此文件需更改为设计器变量名。
    '''</remarks>
    Protected WithEvents RanNum As Global.System.Web.UI.WebControls.HiddenField
    
    '''<summary>
    '''A_Title 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改此文件需更改为设计器变量名。
    '''</remarks>
    Protected WithEvents A_Title As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''A_Url 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改此文件需更改为设计器变量名。
    '''</remarks>
    Protected WithEvents A_Url As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''A_Text 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改此文件需更改为设计器变量名。
    '''</remarks>
    Protected WithEvents A_Text As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''A_OrderId 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改此文件需更改为设计器变量名。
    '''</remarks>
    Protected WithEvents A_OrderId As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''Button1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改此文件需更改为设计器变量名。
    '''</remarks>
    Protected WithEvents Button1 As Global.System.Web.UI.WebControls.Button
End Class
