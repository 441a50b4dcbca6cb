Imports BrisaVia.DbHelpers
Imports System.Web

Public Class SceneryFavorites
    ''' <summary>
    ''' 添加收藏
    ''' </summary>
    ''' <param name="SId">景点ID</param>
    Public Shared Function Add(ByVal SId As Integer) As Integer
        ' A missing or non-numeric UserID session value becomes 0 through Val, so nothing is
        ' written and 0 is returned.
        Dim UId As Integer = Val(StringExt.GetSession("UserID")), Re As Integer

        If UId > 0 Then
            ' Returns 1 when no scenery row has this ID.
            If Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select S_ID From [" & StringExt.TablePrefix & "Scenery] Where S_ID=" & SId)) = 0 Then Return 1

            ' F_Type=1 marks scenery entries in the shared Favorites table; an existing entry for
            ' this user and scenery returns 2, so no duplicate is added.
            If Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select F_ID From [" & StringExt.TablePrefix & "Favorites] Where F_UserId=" & UId & " And F_Adid=" & SId & " And F_Type=1")) > 0 Then Return 2

            DbHelper.ExecuteNonQuery("Insert into [" & StringExt.TablePrefix & "Favorites] (F_Adid,F_UserId,F_Type) values (" & SId & "," & UId & ",1)")

            ' Raised only after the insert, so S_Favorites follows the number of type 1 favorites
            ' for the scenery.
            DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Scenery] Set S_Favorites=S_Favorites+1 Where S_ID=" & SId)
        End If

        ' Re is never assigned, so a successful insert also returns 0.
        Return Re
    End Function

    ''' <summary>
    ''' 批量删除收藏
    ''' </summary>
    Public Shared Sub Del(Optional ByVal UserId As Integer = 0)
        ' IDs come from the ID query string; spaces are stripped and each piece passes through
        ' Val, so "3, x,5" keeps 3 and 5 and drops x.
        Dim Arr() As String = Split(StringExt.FilterStr(HttpContext.Current.Request.QueryString("ID"), False).Replace(" ", ""), ",")
        Dim RStr As New Text.StringBuilder(), Sql As String = "", i As Integer, ThisID As Integer
        For i = 0 To UBound(Arr)
            ThisID = Val(Arr(i))
            If ThisID > 0 Then RStr.Append(",").Append(ThisID)
        Next
        Arr = Nothing

        If RStr.ToString <> "" Then
            RStr = RStr.Remove(0, 1)

            Sql = " From [" & StringExt.TablePrefix & "Favorites] Where F_Type=1 And F_ID in (" & RStr.ToString & ")"
            If UserId > 0 Then
                Sql &= " And F_UserId=" & UserId
            End If

            ' The counters are lowered by the count of matching favorites before the delete runs,
            ' because the subquery counts the very rows the delete removes; swapping the two
            ' statements would subtract 0.
            DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Scenery] Set S_Favorites=S_Favorites-(Select Count(F_ID)" & Sql & " And F_Adid=S_ID) Where S_ID in (Select F_Adid" & Sql & ")")
            DbHelper.ExecuteNonQuery("Delete" & Sql)
        End If

        RStr = Nothing
    End Sub

    ''' <summary>
    ''' 收藏数量
    ''' </summary>
    ''' <param name="UserId">用户ID</param>
    Public Shared Function Count(Optional ByVal UserId As Integer = 0) As Integer
        Dim Sql As String = "Select Count(F_ID) From [" & StringExt.TablePrefix & "Favorites] Where F_Type=1"

        If UserId > 0 Then Sql &= " And F_UserId=" & UserId

        Return Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, Sql))
    End Function
End Class
