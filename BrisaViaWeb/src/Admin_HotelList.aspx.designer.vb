Option Strict On
Option Explicit On


Partial Public Class Admin_HotelList

    '''<summary>
    '''BrisaViaForm 控件
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents BrisaViaForm As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''CityId 控件
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents CityId As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''CategoryId 控件
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents CategoryId As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Key 控件
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Key As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TJ 控件
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents TJ As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Order 控件
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Order As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''navIgation 控件
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents navIgation As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Repeater 控件
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Repeater As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''BrisaViaPage 控件
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents BrisaViaPage As Global.Wuqi.Webdiyer.AspNetPager
End Class
