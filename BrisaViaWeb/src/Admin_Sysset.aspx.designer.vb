Option Strict On
Option Explicit On

Partial Public Class Admin_Sysset

    '''<summary>
    '''form1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''WebSet_0 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebSet_0 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''WebSet_1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebSet_1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''WebSet_2 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebSet_2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''WebSet_3 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebSet_3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''WebSet_4 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebSet_4 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''WebSet_5 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebSet_5 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''WebSet_6 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebSet_6 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''WebSet_7 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebSet_7 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''WebSet_8 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebSet_8 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''WebSet_9 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebSet_9 As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''WebSet_10 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebSet_10 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''WebSet_11 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebSet_11 As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''WebSet_12 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebSet_12 As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''WebSet_13 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebSet_13 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''WebSet_27 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebSet_27 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''WebSet_28 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebSet_28 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''WebSet_29 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebSet_29 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''WebSet_14 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebSet_14 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''WebSet_15 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebSet_15 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''WebSet_16 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebSet_16 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''WebSet_17 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebSet_17 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''WebSet_19 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebSet_19 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''WebSet_20 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebSet_20 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''WebSet_18 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebSet_18 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''WebSet_25 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebSet_25 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''WebSet_24 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebSet_24 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''WebContact_0 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebContact_0 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''WebContact_1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebContact_1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''WebContact_2 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebContact_2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''WebContact_3 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents WebContact_3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RegSwitch 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents RegSwitch As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''RegCode 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents RegCode As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''RegClose 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents RegClose As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''UpSet_0 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents UpSet_0 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''UpSet_1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents UpSet_1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''UpSet_6 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents UpSet_6 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''UpSet_2 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents UpSet_2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''UpSet_3 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents UpSet_3 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''UpSet_4 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents UpSet_4 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''UpSet_5 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents UpSet_5 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''UpSet_7 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents UpSet_7 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''HotelReviews_0 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents HotelReviews_0 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''HotelReviews_1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents HotelReviews_1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''HotelReviews_2 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents HotelReviews_2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''HotelReviews_3 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents HotelReviews_3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''HotelReviews_4 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents HotelReviews_4 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''HotelReviews_5 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents HotelReviews_5 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''HotelReviews_6 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents HotelReviews_6 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''HotelReviews_7 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents HotelReviews_7 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''HotelReviews_8 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents HotelReviews_8 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''HotelReviews_10 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents HotelReviews_10 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''HotelReviews_9 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents HotelReviews_9 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''HotelAdvance 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents HotelAdvance As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''HotelMaxBooking 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents HotelMaxBooking As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''HotelSupportCards 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents HotelSupportCards As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''HotelServicesProject 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents HotelServicesProject As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''HotelCateringServices 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents HotelCateringServices As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''HotelEntertainment 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents HotelEntertainment As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''HotelFacility 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents HotelFacility As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''BedCategory 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents BedCategory As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RoomCategory 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents RoomCategory As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SceneryReviews_0 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SceneryReviews_0 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SceneryReviews_1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SceneryReviews_1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SceneryReviews_2 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SceneryReviews_2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SceneryReviews_3 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SceneryReviews_3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SceneryReviews_4 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SceneryReviews_4 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SceneryReviews_5 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SceneryReviews_5 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SceneryReviews_6 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SceneryReviews_6 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SceneryReviews_7 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SceneryReviews_7 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SceneryReviews_8 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SceneryReviews_8 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SceneryReviews_10 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SceneryReviews_10 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SceneryReviews_9 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents SceneryReviews_9 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''LineReviews_0 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents LineReviews_0 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''LineReviews_1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents LineReviews_1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''LineReviews_2 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents LineReviews_2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''LineReviews_3 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents LineReviews_3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''LineReviews_4 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents LineReviews_4 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''LineReviews_5 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents LineReviews_5 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''LineReviews_6 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents LineReviews_6 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''LineReviews_7 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents LineReviews_7 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''LineReviews_8 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents LineReviews_8 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''LineReviews_10 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents LineReviews_10 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''LineReviews_9 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents LineReviews_9 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Button1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents Button1 As Global.System.Web.UI.WebControls.Button
End Class
