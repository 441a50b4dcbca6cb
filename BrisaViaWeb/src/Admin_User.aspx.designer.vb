Option Strict On
Option Explicit On

Partial Public Class Admin_User

    '''<summary>
    '''BrisaViaForm 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents BrisaViaForm As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''U_RanNum 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents U_RanNum As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''U_Name 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents U_Name As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''U_Pass 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents U_Pass As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''oPass 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents oPass As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''U_Face 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents U_Face As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''U_CardId 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents U_CardId As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''U_RealName 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents U_RealName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''U_Sex 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents U_Sex As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''U_Phone 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents U_Phone As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''U_Mobile 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents U_Mobile As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''U_Email 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents U_Email As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''U_Address 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents U_Address As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''U_Zip 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents U_Zip As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''U_Working 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents U_Working As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''U_EDU 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents U_EDU As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''U_ShouRu 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents U_ShouRu As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''U_Marry 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents U_Marry As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''U_YuanYin 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents U_YuanYin As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''U_TuJing 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents U_TuJing As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''U_Mark 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents U_Mark As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Button2 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Button2 As Global.System.Web.UI.WebControls.Button
End Class
