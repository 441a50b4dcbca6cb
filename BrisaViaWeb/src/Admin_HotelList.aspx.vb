' Admin hotel list with filtering, paging and bulk editing of the sort order. On a first GET,
' Page_Load either deletes a hotel or saves posted order values and redirects. Otherwise it reads
' the city, category, keyword, recommended and sort-mode filters into fields shared with BindData.
' BindData then pages the Hotel table through Procedure.CommonPage, using that Where clause and
' the RecordCount set by Page_Load, so it depends on Page_Load having filled them in the same
' request.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text
Imports BrisaVia.BLL
Imports BrisaVia.DbHelpers
Partial Class Admin_HotelList
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' These filter fields are filled only in Page_Load's first-request branch; on a postback they
    ''' keep their defaults of 0 and Nothing.
    ''' </summary>
    Dim CID, TID, H_Tj, H_Top, H_Order As Integer
    Dim KeyStr, Where As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Admin.CheckLogin() = 0 Then
            Response.Write("<script language=""javascript"">top.location.href=""Admin_Login.aspx"";</script>")
            Response.End()
        End If

        Admin.CheckPermissions("9,10,13,14,15,18,19,20")

        If Page.IsPostBack = False Then

            If StringExt.FilterStr(Request.QueryString("act"), False).ToLower = "del" Then
                Admin.CheckPermissions("10")
                HotelData.Del(StringExt.FilterStr(Request.QueryString("H_ID"), False))

                Response.Write("<script language=""javascript"">location.href=""Admin_HotelList.aspx"";</script>")
                Response.End()
            ElseIf StringExt.FilterStr(Request.QueryString("act"), False) = "edit" Then
                Admin.CheckPermissions("9")
                Dim HotelIds() As String, i As Integer
                Dim EditOrderId As Integer
                Dim HotelId As Integer
                ' H_ID is a comma-separated list with its spaces stripped. For "3, 7" the loop
                ' reads H_OrderID_3 and H_OrderID_7 and updates hotels 3 and 7. Val turns a blank
                ' or non-numeric entry into 0, which the check below skips.
                HotelIds = Split(StringExt.FilterStr(Request.Form("H_ID"), False).Replace(" ", ""), ",")
                For i = 0 To UBound(HotelIds)
                    HotelId = Val(HotelIds(i))
                    EditOrderId = Val(Request.Form("H_OrderID_" & HotelId))
                    If HotelId > 0 Then
                        DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Hotel] Set H_OrderID=" & EditOrderId & " Where H_ID=" & HotelId)
                    End If
                Next
                HotelIds = Nothing

                Response.Write("<script language=""javascript"">location.href=""Admin_HotelList.aspx"";</script>")
                Response.End()
            End If

            TID = Val(Request.QueryString("TID"))
            Category.HotelCategory.GetData(TID, "", "")
            CID = Val(Request.QueryString("CID"))
            Category.City.GetData(CID, "")
            CategoryId.Value = TID
            CityId.Value = CID
            H_Order = Val(Request.QueryString("Order"))
            If H_Order = 1 Then
                Order.Checked = True
            End If

            Dim SqlWhere As New StringBuilder
            If CID > 0 Then
                SqlWhere.Append(" And H_CityID=").Append(CID.ToString)
            End If

            If TID > 0 Then
                SqlWhere.Append(" And H_CategoryId=").Append(TID.ToString)
            End If

            KeyStr = StringExt.FilterStr(Request.QueryString("Key"), False)
            Key.Text = KeyStr
            If KeyStr <> "" Then
                SqlWhere.Append(" And H_Name Like '%").Append(KeyStr.Replace("'", "''")).Append("%'")
            End If

            H_Tj = Val(Request.QueryString("TJ"))
            If H_Tj = 1 Then
                TJ.Checked = True
                SqlWhere.Append(" And H_Tj=").Append(H_Tj.ToString)
            End If

            ' Every clause starts with " And ", so removing the first five characters leaves a
            ' valid expression: CID=4 and TID=2 give "H_CityID=4 And H_CategoryId=2".
            If SqlWhere.ToString <> "" Then
                SqlWhere.Remove(0, 5)
            End If
            Where = SqlWhere.ToString
            SqlWhere = Nothing

            BrisaViaPage.RecordCount = HotelData.Count(Where)
        End If
    End Sub

    Public Sub BindData(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim OrderStr As String = ""
        ' Order=1 sorts newest first by Id; otherwise the manual H_OrderID comes first, with Id
        ' breaking ties.
        If H_Order = 1 Then
            OrderStr = " Order By H_ID Desc"
        Else
            OrderStr = " Order By H_OrderID Desc,H_ID Desc"
        End If

        Me.Repeater.DataSource = Procedure.CommonPage("H_ID,H_Name,H_Tj,H_OrderID", "[" & StringExt.TablePrefix & "Hotel]", Where, OrderStr, BrisaViaPage.PageSize, BrisaViaPage.CurrentPageIndex, BrisaViaPage.RecordCount)
        Me.Repeater.DataBind()
    End Sub

End Class
