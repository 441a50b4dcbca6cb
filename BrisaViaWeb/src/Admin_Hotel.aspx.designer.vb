Option Strict On
Option Explicit On

Partial Public Class Admin_Hotel

    '''<summary>
    '''navIgation 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents navIgation As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''BrisaViaForm 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents BrisaViaForm As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''RanNum 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents RanNum As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''H_Name 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_Name As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''H_BrandId 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_BrandId As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''H_CategoryId 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_CategoryId As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''H_CityId 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_CityId As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''H_Text 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_Text As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''H_OpeningDate 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_OpeningDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''H_Video 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_Video As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''H_Add 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_Add As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''H_Nid 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_Nid As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''H_Distance 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_Distance As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''H_Traffic 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_Traffic As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''H_Environment 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_Environment As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''H_AdditionalServices 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_AdditionalServices As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''H_Prompt 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_Prompt As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''H_ContactWay 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_ContactWay As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''H_SupportCards 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_SupportCards As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''H_Internet 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_Internet As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''H_Airbus 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_Airbus As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''H_Restaurants 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_Restaurants As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''H_Swimming 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_Swimming As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''H_Parking 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_Parking As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''H_Fitness 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_Fitness As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''H_ServicesProject 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_ServicesProject As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''H_CateringServices 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_CateringServices As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''H_Entertainment 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_Entertainment As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''H_Facility 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_Facility As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''H_OrderId 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_OrderId As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''H_TJ 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents H_TJ As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Button1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Button1 As Global.System.Web.UI.WebControls.Button
End Class
