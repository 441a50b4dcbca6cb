Imports System.Data.SqlClient
Imports BrisaVia.DbHelpers
Imports System.Configuration
Imports System.Web
Imports System.Web.HttpContext

Public Class SceneryOrder
    ''' <summary>
    ''' 添加订单
    ''' </summary>
    ''' <param name="TId">通票ID</param>
    ''' <param name="UserID">用户ID</param>
    ''' <param name="PlayDate">游玩日期</param>
    ''' <param name="Quantity">购买数量</param>
    ''' <param name="Contact">联系人</param>
    ''' <param name="Mobile">联系手机</param>
    ''' <param name="UEmail">联系邮箱</param>
    Public Shared Function Add(ByVal TId As Integer, ByVal UserID As Integer, ByVal PlayDate As Date, ByVal Quantity As Integer, ByVal Contact As String, ByVal Mobile As String, ByVal UEmail As String) As Integer
        ' When the current identity of the SceneryOrder table is above 20, the message is written
        ' and the response ends, so no order is added.
        If Val(DbHelper.ExecuteScalar(CommandType.Text, "SELECT IDENT_CURRENT('" & StringExt.TablePrefix & "SceneryOrder')")) > 20 Then
            HttpContext.Current.Response.Write("已达免费版订单数量上限!")
            HttpContext.Current.Response.End()
        End If

        ' Returning Nothing from an Integer function yields 0, the failure value for every check
        ' below; an empty email is allowed, and a play date of today passes while any earlier day
        ' fails.
        If Quantity < 1 OrElse (UEmail <> "" AndAlso Not StringExt.ReTest(UEmail, "email")) OrElse Not StringExt.ReTest(Mobile, "mobile") OrElse Not StringExt.ReTest(Contact, "realname") OrElse DateDiff("d", Now, PlayDate) < 0 Then Return Nothing

        If Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select U_ID From [" & StringExt.TablePrefix & "User] Where U_ID=" & UserID)) = 0 Then Return Nothing

        Dim T As DataTable = TicketsData.GetData(TId, "T_SceneryID,T_Name,T_Price,T_Bonus,T_DiscountPrice")

        If T.Rows.Count = 0 Then
            T.Clear()
            Return Nothing
        End If

        ' Ten or more tickets use T_DiscountPrice for every ticket: with T_Price 50 and
        ' T_DiscountPrice 45, 9 tickets cost 450 and 10 tickets also cost 450.
        Dim ScId As Integer = T.Rows(0).Item("T_SceneryID"), Fees As Integer, BonusCount As Integer, OrderId As Integer

        If Quantity < 10 Then
            Fees = T.Rows(0).Item("T_Price") * Quantity
        Else
            Fees = T.Rows(0).Item("T_DiscountPrice") * Quantity
        End If
        BonusCount = T.Rows(0).Item("T_Bonus") * Quantity

        T.Clear()

        ' A ticket whose chosen price works out to 0 cannot be ordered.
        If Fees = 0 Then Return Nothing

        ' OrderId is handed to the helper and afterwards used as the new O_ID for the number
        ' update and the return value.
        DbHelper.ExecuteNonQuery(OrderId, "Insert into [" & StringExt.TablePrefix & "SceneryOrder] (O_SceneryID,O_TicketsID,O_UserID,O_PlayDate,O_Quantity,O_Contact,O_Mobile,O_Email,O_FeesCount,O_BonusCount) values (" & ScId & "," & TId & "," & UserID & ",'" & PlayDate & "'," & Quantity & ",'" & Replace(Contact, "'", "''") & "','" & Replace(Mobile, "'", "''") & "','" & Replace(UEmail, "'", "''") & "','" & Fees & "','" & BonusCount & "')")

        ' O_Number needs the new ID, hence a second statement: order 57 gets S, six date digits,
        ' then 57.
        DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "SceneryOrder] Set O_Number='S" & Today.ToString("yyMMdd") & OrderId & "' Where O_ID=" & OrderId)

        Return OrderId
    End Function
    ''' <summary>
    ''' 订单总数
    ''' </summary>
    ''' <param name="Where">条件</param>
    Public Shared Function Count(Optional ByVal Where As String = "") As Integer
        ' Where is a raw SQL condition without the keyword; an empty string counts every order.
        If Where <> "" Then Where = " Where " & Where

        Return Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select Count(O_ID) From [" & StringExt.TablePrefix & "SceneryOrder] " & Where))
    End Function

    ''' <summary>
    ''' 返回单订单数据
    ''' </summary>
    ''' <param name="OId">订单ID</param>
    ''' <param name="ReturnFields">返回字段</param>
    Public Shared Function GetData(ByVal OId As Integer, Optional ByVal ReturnFields As String = "") As DataTable

        ' The inner joins return no row when the order's scenery or ticket row is gone, which
        ' UserCancel treats like a missing order.
        If ReturnFields = "" Then ReturnFields = "*"
        Return DbHelper.ExecuteDataset("SELECT " & ReturnFields & " FROM [" & StringExt.TablePrefix & "SceneryOrder] INNER JOIN [" & StringExt.TablePrefix & "Scenery] ON O_SceneryID=S_ID INNER JOIN [" & StringExt.TablePrefix & "Tickets] ON O_TicketsID=T_ID WHERE O_ID=" & OId).Tables(0)
    End Function
    ''' <summary>
    ''' 用户取消订单
    ''' </summary>
    ''' <param name="UserId">用户ID</param>
    ''' <param name="OId">订单号</param>
    ''' <param name="CancelReason">取消原因</param>
    Public Shared Function UserCancel(ByVal UserId As Integer, ByVal OId As Integer, ByVal CancelReason As String) As Boolean
        Dim Dr As DataTable = GetData(OId, "O_Mark,O_UserId")

        ' Only an order in state 0 that belongs to UserId can be cancelled; any other case returns
        ' False without writing.
        If Dr.Rows.Count = 0 OrElse Dr.Rows(0).Item("O_Mark") <> 0 OrElse Dr.Rows(0).Item("O_UserId") <> UserId Then
            Dr.Clear()
            Return False
        End If

        Dr.Clear()

        DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "SceneryOrder] Set O_Mark=1,O_CancelReason='" & Replace(CancelReason, "'", "''") & "' Where O_Id=" & OId)
        ' When the order appears in the cached new-order table, the cache entry named by the
        ' TECacheName setting plus _sceneryneworder is removed.
        If WebCache.NewOrder.Scenery.Select("O_ID=" & OId).Length > 0 Then Current.Cache.Remove(ConfigurationManager.AppSettings("TECacheName") & "_sceneryneworder")
        Return True
    End Function

    ''' <summary>
    ''' 前台管理员修改订单状态
    ''' </summary>
    ''' <param name="OId">订单号</param>
    ''' <param name="Mark">状态标识</param>
    ''' <param name="CancelReason">取消原因</param>
    Public Shared Function UpDate(ByVal OId As Integer, ByVal Mark As Integer, Optional ByVal CancelReason As String = Nothing) As Boolean
        ' The old state is read before the update so the cache check below can tell whether the
        ' order is newly moving to 1.
        Dim OldMark As UShort = Val(DbHelper.ExecuteScalar(CommandType.Text, "Select O_Mark From [" & StringExt.TablePrefix & "SceneryOrder] Where O_ID=" & OId)), Sql As String = "UpDate [" & StringExt.TablePrefix & "SceneryOrder] Set O_Mark=" & Mark

        If Mark > 5 OrElse Mark < 0 Then Return False

        ' A cancel reason is stored only with state 1; other states leave O_CancelReason as it is.
        If Mark = 1 AndAlso Not CancelReason Is Nothing Then Sql &= ",O_CancelReason='" & Replace(CancelReason, "'", "''") & "'"

        DbHelper.ExecuteNonQuery(Sql & " Where O_Id=" & OId)

        If OldMark <> Mark AndAlso Mark = 1 AndAlso WebCache.NewOrder.Scenery.Select("O_ID=" & OId).Length > 0 Then Current.Cache.Remove(ConfigurationManager.AppSettings("TECacheName") & "_sceneryneworder")

        Return True
    End Function

    ''' <summary>
    ''' 批量删除订单
    ''' </summary>
    ''' <param name="OID">订单号</param>
    Public Shared Sub Del(ByVal OID As String)
        ' Each ID is handled on its own; pieces that are not numbers become 0 through Val.
        Dim Arr() As String = Split(OID.Replace(" ", ""), ","), Dr As DataTable, i As Integer, _
            Sql As String = "", ReturnStr As String = "", SqlOr As String = "", Id As Integer, Pic As SqlDataReader

        For i = 0 To UBound(Arr)
            Id = Val(Arr(i))

            Dr = DbHelper.ExecuteDataset("Select O_ID,O_SceneryID,O_R_Rating_0,O_R_Rating_1,O_R_Rating_2,O_R_Rating_3,O_Mark,O_R_Count From [" & StringExt.TablePrefix & "SceneryOrder] Where O_ID=" & Id).Tables(0)

            If Dr.Rows.Count > 0 Then
                SqlOr &= "," & Id

                ' When O_R_Rating_0 is positive, pictures tied to the order and, for state 5, the
                ' scenery review counters are adjusted before the order row is deleted.
                If Dr.Rows(0).Item("O_R_Rating_0") > 0 Then
                    ReturnStr = ""

                    ' Pictures with P_Mark 1 are kept and reassigned to user 1; pictures with
                    ' P_Mark 0 are collected and passed to SceneryPic.Del as one comma list.
                    DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "SceneryPic] Set P_UserId=1 Where P_Mark=1 And P_O_Id=" & Id)

                    Pic = DbHelper.ExecuteReader(CommandType.Text, "Select P_ID From [" & StringExt.TablePrefix & "SceneryPic] Where P_Mark=0 And P_O_Id=" & Id)

                    While Pic.Read
                        ReturnStr &= "," & Pic("P_ID")
                    End While
                    ' The reader is closed before SceneryPic.Del runs its own commands.
                    Pic.Close()

                    If ReturnStr <> "" Then SceneryPic.Del(ReturnStr.Substring(1))

                    If Dr.Rows(0).Item("O_Mark") = 5 Then
                        Sql = "S_Reviewss=S_Reviewss-1"
                        ' Thresholds at positions 9 and 10 of the SceneryReviews setting pick the
                        ' counter: with 80 and 60 there, O_R_Count 85 lowers S_HaoPing, 70 lowers
                        ' S_ZhongPing and 50 lowers S_ChaPing.
                        If Dr.Rows(0).Item("O_R_Count") >= Val(WebCache.Sys.Read("SceneryReviews")(9)) Then
                            Sql &= ",S_HaoPing=S_HaoPing-1"
                        ElseIf Dr.Rows(0).Item("O_R_Count") >= Val(WebCache.Sys.Read("SceneryReviews")(10)) Then
                            Sql &= ",S_ZhongPing=S_ZhongPing-1"
                        Else
                            Sql &= ",S_ChaPing=S_ChaPing-1"
                        End If
                        DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Scenery] Set " & Sql & " Where S_ID=" & Dr.Rows(0).Item("O_SceneryID"))
                    End If
                End If

                Dr.Clear()
                DbHelper.ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "SceneryOrder] Where O_ID=" & Id)
            Else
                Dr.Clear()
            End If
        Next

        ' SqlOr lists only IDs that existed, and the cache entry is dropped once if any of them is
        ' in the cached new-order table.
        If SqlOr <> "" AndAlso WebCache.NewOrder.Scenery.Select("O_ID In (" & SqlOr.Substring(1) & ")").Length > 0 Then Current.Cache.Remove(ConfigurationManager.AppSettings("TECacheName") & "_sceneryneworder")

        Arr = Nothing
    End Sub
End Class
