Option Strict On
Option Explicit On

Partial Public Class Admin_Room

    '''<summary>
    '''ListUrl control.
    '''</summary>
    Protected WithEvents ListUrl As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''navIgation control.
    '''</summary>
    Protected WithEvents navIgation As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''BrisaViaForm control.
    '''</summary>
    Protected WithEvents BrisaViaForm As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''R_Name control.
    '''</summary>
    Protected WithEvents R_Name As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''R_BedCategory control.
    '''</summary>
    Protected WithEvents R_BedCategory As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''R_RackRate control.
    '''</summary>
    Protected WithEvents R_RackRate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''R_Price control.
    '''</summary>
    Protected WithEvents R_Price As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''R_Friday control.
    '''</summary>
    Protected WithEvents R_Friday As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''R_Saturday control.
    '''</summary>
    Protected WithEvents R_Saturday As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''R_Weekend control.
    '''</summary>
    Protected WithEvents R_Weekend As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''R_SpecialPrice control.
    '''</summary>
    Protected WithEvents R_SpecialPrice As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''R_Area control.
    '''</summary>
    Protected WithEvents R_Area As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''R_Bonus control.
    '''</summary>
    Protected WithEvents R_Bonus As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''R_Breakfast control.
    '''</summary>
    Protected WithEvents R_Breakfast As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''R_Internet control.
    '''</summary>
    Protected WithEvents R_Internet As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''R_Floor control.
    '''</summary>
    Protected WithEvents R_Floor As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''R_Windows control.
    '''</summary>
    Protected WithEvents R_Windows As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''R_Bathroom control.
    '''</summary>
    Protected WithEvents R_Bathroom As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''R_AddBed control.
    '''</summary>
    Protected WithEvents R_AddBed As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''R_OrderID control.
    '''</summary>
    Protected WithEvents R_OrderID As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Button1 control.
    '''</summary>
    Protected WithEvents Button1 As Global.System.Web.UI.WebControls.Button

End Class
