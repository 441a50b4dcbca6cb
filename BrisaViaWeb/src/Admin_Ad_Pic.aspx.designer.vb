Option Strict On
Option Explicit On


Partial Public Class Admin_Ad_Pic
    
    '''<summary>
    '''Repeater 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改此文件需更改为设计器变量名。
    '''</remarks>
    Protected WithEvents Repeater As Global.System.Web.UI.WebControls.Repeater
    
    '''<summary>
    '''BrisaViaPage 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改此文件需更改为设计器变量名。
    '''</remarks>
    Protected WithEvents BrisaViaPage As Global.Wuqi.Webdiyer.AspNetPager
End Class
