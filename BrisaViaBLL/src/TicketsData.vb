Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports BrisaVia.DbHelpers
Imports System.Text
Imports System.Web
''' <summary>
''' Shared helpers over the prefixed Tickets table. Add, UpDate and Del all end in UpDatePrice, so
''' the parent Scenery row's min and max columns follow its tickets.
''' </summary>
Public Class TicketsData
    Public Shared Function GetData(ByVal ThisID As Integer, Optional ByVal ReturnFields As String = "") As DataTable
        ' An empty field list selects every column. The result is the first table, which is empty
        ' when no ticket has ThisID.
        If ReturnFields = "" Then ReturnFields = "*"
        Return DbHelper.ExecuteDataset("SELECT " & ReturnFields & " FROM [" & StringExt.TablePrefix & "Tickets] WHERE T_ID=" & ThisID).Tables(0)
    End Function
    Public Shared Function Add(ByVal SID As Integer, ByVal T_Name As String, ByVal T_RackRate As Integer, ByVal T_Price As Integer, ByVal T_DiscountPrice As Integer, ByVal T_Bonus As Integer, ByVal T_OrderId As Integer) As Integer
        Dim InsertId As Integer
        ' Single quotes in the name are doubled for the SQL literal, and the numbers are
        ' concatenated as they are.
        DbHelper.ExecuteNonQuery(InsertId, "Insert into [" & StringExt.TablePrefix & "Tickets] (T_SceneryID,T_Name,T_RackRate,T_Price,T_DiscountPrice,T_Bonus,T_OrderId) values (" & SID & ",'" & Replace(T_Name, "'", "''") & "'," & T_RackRate & "," & T_Price & "," & T_DiscountPrice & "," & T_Bonus & "," & T_OrderId & ")")
        ' Runs after the insert so the new ticket's values are part of the recomputed ranges.
        UpDatePrice(SID)
        Return InsertId
    End Function
    ''' <summary>
    ''' Recomputes eight Scenery columns: the min and max of price, bonus, discount price and rack
    ''' rate over the scenery's tickets. Prices 80 and 120 give S_MinPrice 80 and S_MaxPrice 120.
    ''' With no tickets left, each subquery yields NULL.
    ''' </summary>
    Public Shared Sub UpDatePrice(ByVal SID As Integer)
        DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Scenery] Set S_MinPrice=(Select Min(T_Price) From [" & StringExt.TablePrefix & "Tickets] Where T_SceneryID=" & SID & "),S_MaxPrice=(Select Max(T_Price) From [" & StringExt.TablePrefix & "Tickets] Where T_SceneryID=" & SID & "),S_MinBonus=(Select Min(T_Bonus) From [" & StringExt.TablePrefix & "Tickets] Where T_SceneryID=" & SID & "),S_MaxBonus=(Select Max(T_Bonus) From [" & StringExt.TablePrefix & "Tickets] Where T_SceneryID=" & SID & "),S_MinDiscountPrice=(Select Min(T_DiscountPrice) From [" & StringExt.TablePrefix & "Tickets] Where T_SceneryID=" & SID & "),S_MaxDiscountPrice=(Select Max(T_DiscountPrice) From [" & StringExt.TablePrefix & "Tickets] Where T_SceneryID=" & SID & "),S_MinRackRate=(Select Min(T_RackRate) From [" & StringExt.TablePrefix & "Tickets] Where T_SceneryID=" & SID & "),S_MaxRackRate=(Select Max(T_RackRate) From [" & StringExt.TablePrefix & "Tickets] Where T_SceneryID=" & SID & ") Where S_ID=" & SID)
    End Sub
    Public Shared Sub UpDate(ByVal ThisID As Integer, ByVal T_Name As String, ByVal T_RackRate As Integer, ByVal T_Price As Integer, ByVal T_DiscountPrice As Integer, ByVal T_Bonus As Integer, ByVal T_OrderId As Integer)
        DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Tickets] Set T_Name='" & Replace(T_Name, "'", "''") & "',T_RackRate=" & T_RackRate & ",T_Price=" & T_Price & ",T_DiscountPrice=" & T_DiscountPrice & ",T_Bonus=" & T_Bonus & ",T_OrderId=" & T_OrderId & " Where T_ID=" & ThisID)
        ' The scenery ID is read back from the ticket because the method isn't given it. Rows(0)
        ' throws when no ticket has ThisID.
        UpDatePrice(GetData(ThisID, "T_SceneryID").Rows(0)(0))
    End Sub
    Public Shared Function UpDateNameOrder(ByVal ThisID As Integer, ByVal T_Name As String, ByVal T_OrderId As Integer) As Integer
        ' Only the name and order change, so the Scenery ranges are left as they are.
        Return DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Tickets] Set T_Name='" & Replace(T_Name, "'", "''") & "',T_OrderId=" & T_OrderId & " Where T_ID=" & ThisID)
    End Function
    Public Shared Function Count(ByVal SID As Integer) As Integer
        Return Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select Count(T_ID) From [" & StringExt.TablePrefix & "Tickets] Where T_SceneryID=" & SID))
    End Function
    Public Shared Function Del() As Integer
        Dim SID As Integer
        ' The IDs come comma-separated from the request's ID query string, with spaces removed
        ' after StringExt.FilterStr.
        Dim tIDArr() As String = Split(StringExt.FilterStr(HttpContext.Current.Request.QueryString("ID"), False).Replace(" ", ""), ",")
        Dim TicketIds As StringBuilder = New StringBuilder()
        Dim i As Integer
        For i = 0 To UBound(tIDArr)
            Dim ThisID As Integer = Val(tIDArr(i))
            ' Val turns non-numeric parts into 0, so only positive IDs are kept, each behind a
            ' leading comma: "3, 7,x,0" builds ",3,7".
            If ThisID > 0 Then TicketIds.Append(",").Append(ThisID)
        Next
        tIDArr = Nothing
        If TicketIds.ToString() <> "" Then
            ' Drops the first comma, leaving "3,7" for the IN lists.
            TicketIds = TicketIds.Remove(0, 1)
            ' Read before the delete, while the rows still exist. A single scalar gives one row's
            ' scenery, and that scenery is the one refreshed and returned.
            SID = Val(DbHelper.ExecuteScalarToStr(CommandType.Text, "Select T_SceneryID From [" & StringExt.TablePrefix & "Tickets] Where T_ID in (" & TicketIds.ToString() & ")"))
            DbHelper.ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "Tickets] Where T_ID in (" & TicketIds.ToString() & ")")
            ' Orders of the deleted tickets are looked up before those orders are deleted, because
            ' their IDs are needed to detach pictures.
            Dim sqlData As SqlDataReader = DbHelper.ExecuteReader(CommandType.Text, "Select O_ID,O_SceneryID From [" & StringExt.TablePrefix & "SceneryOrder] Where O_TicketsID In (" & TicketIds.ToString() & ")")
            Do While sqlData.Read
                ' The pictures of each such order are set to P_UserId 1 and P_O_ID 0 rather than
                ' deleted.
                DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "SceneryPic] Set P_UserId=1,P_O_ID=0 Where P_O_ID=" & sqlData("O_ID"))
            Loop
            sqlData.Close()
            ' Runs only after the reader is closed and every picture of these orders has been
            ' detached.
            DbHelper.ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "SceneryOrder] Where O_TicketsID in (" & TicketIds.ToString() & ")")
            UpDatePrice(SID)
        End If
        TicketIds = Nothing
        ' Stays 0 when no positive ID was given, since nothing is deleted then.
        Return SID
    End Function
End Class
