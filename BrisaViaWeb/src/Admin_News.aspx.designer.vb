Option Strict On
Option Explicit On


Partial Public Class Admin_News

    '''<summary>
    '''navIgation 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它可能导致异常的行为。
    '''</remarks>
    Protected WithEvents navIgation As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''BrisaViaForm 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它可能导致异常的行为。
    '''</remarks>
    Protected WithEvents BrisaViaForm As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''RanNum 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它可能导致异常的行为。
    '''</remarks>
    Protected WithEvents RanNum As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''N_Title 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它可能导致异常的行为。
    '''</remarks>
    Protected WithEvents N_Title As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''N_CategoryID 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它可能导致异常的行为。
    '''</remarks>
    Protected WithEvents N_CategoryID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''N_PreviewPic 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它可能导致异常的行为。
    '''</remarks>
    Protected WithEvents N_PreviewPic As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''CropZoom 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它可能导致异常的行为。
    '''</remarks>
    Protected WithEvents CropZoom As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''N_Url 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它可能导致异常的行为。
    '''</remarks>
    Protected WithEvents N_Url As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''N_Text 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它可能导致异常的行为。
    '''</remarks>
    Protected WithEvents N_Text As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''N_Source 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它可能导致异常的行为。
    '''</remarks>
    Protected WithEvents N_Source As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''N_Author 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它可能导致异常的行为。
    '''</remarks>
    Protected WithEvents N_Author As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''N_Tj 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它可能导致异常的行为。
    '''</remarks>
    Protected WithEvents N_Tj As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''N_Top 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它可能导致异常的行为。
    '''</remarks>
    Protected WithEvents N_Top As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''N_OrderID 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它可能导致异常的行为。
    '''</remarks>
    Protected WithEvents N_OrderID As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Button1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它可能导致异常的行为。
    '''</remarks>
    Protected WithEvents Button1 As Global.System.Web.UI.WebControls.Button
End Class
