Partial Public Class Admin_TextLinkList

    '''<summary>
    '''BrisaViaForm 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents BrisaViaForm As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Key 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Key As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Repeater 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Repeater As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''BrisaViaPage 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents BrisaViaPage As Global.Wuqi.Webdiyer.AspNetPager
End Class
