Imports System.Data.SqlClient
Imports System.Web
Imports BrisaVia.DbHelpers

Public Class RoomData
    '取单行信息
    Public Shared Function GetData(ByVal ThisID As Integer, Optional ByVal ReturnFields As String = "") As DataTable
        ' An empty ReturnFields selects every column. An id that does not exist returns a table
        ' with zero rows, not an error.
        If ReturnFields = "" Then ReturnFields = "*"
        Dim Str As String = "SELECT " & ReturnFields & " FROM [" & StringExt.TablePrefix & "Room] WHERE R_ID=" & ThisID
        GetData = DbHelper.ExecuteDataset(Str).Tables(0)
    End Function
    '添加
    Public Shared Function Add(ByVal HID As Integer, ByVal R_Name As String, ByVal R_BedCategory As String, ByVal R_RackRate As Integer, ByVal R_Price As Integer, ByVal R_Friday As Integer, ByVal R_Saturday As Integer, ByVal R_Weekend As Integer, ByVal R_SpecialPrice As String, ByVal R_Area As Integer, ByVal R_Bonus As Integer, ByVal R_Breakfast As Integer, ByVal R_Internet As Integer, ByVal R_Floor As String, ByVal R_Windows As String, ByVal R_Bathroom As String, ByVal R_AddBed As Integer, ByVal R_OrderID As Integer) As Integer
        Dim ReId As Integer
        ' String fields go through Literal and numeric fields are concatenated directly. HID is
        ' written to R_HotelID, and the value left in ReId is returned.
        DbHelper.ExecuteNonQuery(ReId, "Insert into [" & StringExt.TablePrefix & "Room] (R_HotelID,R_Name,R_BedCategory,R_RackRate,R_Price,R_Friday,R_Saturday,R_Weekend,R_SpecialPrice,R_Area,R_Bonus,R_Breakfast,R_Internet,R_Floor,R_Windows,R_Bathroom,R_AddBed,R_OrderID) values (" & HID & ",'" & Literal(R_Name) & "','" & Literal(R_BedCategory) & "'," & R_RackRate & "," & R_Price & "," & R_Friday & "," & R_Saturday & "," & R_Weekend & ",'" & Literal(R_SpecialPrice) & "'," & R_Area & "," & R_Bonus & "," & R_Breakfast & "," & R_Internet & ",'" & Literal(R_Floor) & "','" & Literal(R_Windows) & "','" & Literal(R_Bathroom) & "'," & R_AddBed & "," & R_OrderID & ")")
        ' The hotel's price ranges are recomputed after the insert, so the new room's price, bonus
        ' and rack rate are included in the hotel's min and max columns.
        UpDateHotelPrice(HID)
        Add = ReId
    End Function
    '更新酒店房价范围
    Public Shared Sub UpDateHotelPrice(ByVal HId As Integer)
        ' Each of the six subqueries takes the Min or Max of one room column (R_Price, R_Bonus or
        ' R_RackRate) over the hotel's rooms. For example, rooms priced 300 and 450 set H_MinPrice
        ' to 300 and H_MaxPrice to 450. If the hotel has no rooms, SQL Min and Max return NULL,
        ' and that is what gets written.
        DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Hotel] Set H_MinPrice=(Select Min(R_Price) From [" & StringExt.TablePrefix & "Room] Where R_HotelID=" & HId & "),H_MaxPrice=(Select Max(R_Price) From [" & StringExt.TablePrefix & "Room] Where R_HotelID=" & HId & "),H_MinBonus=(Select Min(R_Bonus) From [" & StringExt.TablePrefix & "Room] Where R_HotelID=" & HId & "),H_MaxBonus=(Select Max(R_Bonus) From [" & StringExt.TablePrefix & "Room] Where R_HotelID=" & HId & "),H_MinRackRate=(Select Min(R_RackRate) From [" & StringExt.TablePrefix & "Room] Where R_HotelID=" & HId & "),H_MaxRackRate=(Select Max(R_RackRate) From [" & StringExt.TablePrefix & "Room] Where R_HotelID=" & HId & ") Where H_ID=" & HId)
    End Sub
    '更新
    Public Shared Function UpDate(ByVal ThisID As Integer, ByVal R_Name As String, ByVal R_BedCategory As String, ByVal R_RackRate As Integer, ByVal R_Price As Integer, ByVal R_Friday As Integer, ByVal R_Saturday As Integer, ByVal R_Weekend As Integer, ByVal R_SpecialPrice As String, ByVal R_Area As Integer, ByVal R_Bonus As Integer, ByVal R_Breakfast As Integer, ByVal R_Internet As Integer, ByVal R_Floor As String, ByVal R_Windows As String, ByVal R_Bathroom As String, ByVal R_AddBed As Integer, ByVal R_OrderID As Integer) As Integer
        ' The room's hotel id is read from its row so the range recalculation targets the right
        ' hotel. That hotel id, not a row count, is what UpDate returns.
        Dim HotelId As Integer = Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "SELECT R_HotelID FROM [" & StringExt.TablePrefix & "Room] WHERE R_ID=" & ThisID))
        DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Room] Set R_Name='" & Literal(R_Name) & "',R_BedCategory='" & Literal(R_BedCategory) & "',R_RackRate=" & R_RackRate & ",R_Price=" & R_Price & ",R_Friday=" & R_Friday & ",R_Saturday=" & R_Saturday & ",R_Weekend=" & R_Weekend & ",R_SpecialPrice='" & Literal(R_SpecialPrice) & "',R_Area=" & R_Area & ",R_Bonus=" & R_Bonus & ",R_Breakfast=" & R_Breakfast & ",R_Internet=" & R_Internet & ",R_Floor='" & Literal(R_Floor) & "',R_Windows='" & Literal(R_Windows) & "',R_Bathroom='" & Literal(R_Bathroom) & "',R_AddBed=" & R_AddBed & ",R_OrderID=" & R_OrderID & " Where R_ID=" & ThisID)
        ' The recalculation runs after the room update, so the hotel's ranges reflect the new
        ' price, bonus and rack rate.
        UpDateHotelPrice(HotelId)
        UpDate = HotelId
    End Function
    Public Shared Function UpDateNameOrder(ByVal ThisID As Integer, ByVal R_Name As String, ByVal R_OrderID As Integer) As Integer
        ' Only the name and sort order change here. Price fields are not touched, so the hotel
        ' ranges are not recomputed, and the ExecuteNonQuery result is returned.
        UpDateNameOrder = DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Room] Set R_Name='" & Literal(R_Name) & "',R_OrderID=" & R_OrderID & " Where R_ID=" & ThisID)
    End Function
    Private Shared Function Literal(ByVal Value As String) As String
        If Value Is Nothing Then Return ""
        Return Value.Replace("'", "''")
    End Function
    '房间数
    Public Shared Function Count(ByVal HID As Integer) As Integer
        Count = Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select Count(R_ID) From [" & StringExt.TablePrefix & "Room] Where R_HotelID=" & HID))
    End Function
    '删除
    Public Shared Sub Del()
        ' The ids come from the R_ID query string of the current web request, so this needs an
        ' active HttpContext. They are filtered, stripped of spaces and split on commas.
        Dim Ids() As String = Split(StringExt.FilterStr(HttpContext.Current.Request.QueryString("R_ID"), False).Replace(" ", ""), ",")
        Dim RIDs As New System.Text.StringBuilder
        Dim i As Integer, RID As Integer
        For i = 0 To UBound(Ids)
            RID = CInt(Val(Ids(i)))
            ' Ids that are non-positive or non-numeric are dropped one by one and the rest are
            ' still deleted. For example, "5,abc,-2,8" builds ",5,8".
            If RID > 0 Then
                RIDs.Append(",").Append(RID)
            End If
        Next
        Erase Ids
        ' If no valid id remains, the method exits. Otherwise the leading comma is removed, so
        ' ",5,8" becomes "5,8".
        If RIDs.ToString = "" Then Exit Sub
        RIDs.Remove(0, 1)
        ' The distinct hotel ids are collected before the delete, because the room rows that link
        ' rooms to hotels are gone afterwards.
        Dim Hotels As DataTable = DbHelper.ExecuteDataset("Select Distinct R_HotelID From [" & StringExt.TablePrefix & "Room] Where R_Id in (" & RIDs.ToString & ")").Tables(0)
        DbHelper.ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "Room] Where R_Id in (" & RIDs.ToString & ")")
        ' The price ranges of each affected hotel are recomputed from the rooms that remain.
        For Each Hotel As DataRow In Hotels.Rows
            UpDateHotelPrice(Hotel("R_HotelID"))
        Next
        ' For every order on the deleted rooms, the linked HotelPic rows are reassigned to
        ' P_UserId 1 and P_O_ID 0. This has to happen before the orders are deleted, because their
        ' O_ID values are read from those order rows.
        Dim rst As SqlDataReader = DbHelper.ExecuteReader(CommandType.Text, "Select O_ID From [" & StringExt.TablePrefix & "HotelOrder] Where O_RoomID In (" & RIDs.ToString & ")")
        While rst.Read
            DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "HotelPic] Set P_UserId=1,P_O_ID=0 Where P_O_ID=" & rst("O_ID"))
        End While
        rst.Close()
        ' The orders for the deleted rooms are removed last, after their pictures have been
        ' detached.
        DbHelper.ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "HotelOrder] Where O_RoomID in (" & RIDs.ToString & ")")
        RIDs = Nothing
    End Sub
End Class
