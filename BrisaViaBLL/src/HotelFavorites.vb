Imports System.Data.SqlClient
Imports System.Text
Imports System.Web
Imports BrisaVia.DbHelpers.DbHelper

Public Class HotelFavorites
    ''' <summary>
    ''' Adds hotel HId to the favorites of the user in session and raises that hotel's H_Favorites
    ''' by one. Besides codes 1 and 2, it returns 0, since ThisID is never assigned. That 0 also
    ''' comes back when no user is in session and nothing is written.
    ''' </summary>
    Public Shared Function Add(ByVal HId As Integer) As Integer
        Dim ThisID As Integer
        Dim UserId As Integer = Val(StringExt.GetSession("UserID"))
        If UserId > 0 Then
            If Convert.ToInt32(ExecuteScalar(CommandType.Text, "Select H_ID From [" & StringExt.TablePrefix & "Hotel] Where H_ID=" & HId)) = 0 Then
                Return 1 '被收藏的酒店不存在
            End If
            If Convert.ToInt32(ExecuteScalar(CommandType.Text, "Select F_ID From [" & StringExt.TablePrefix & "Favorites] Where F_UserId=" & UserId & " And F_Adid=" & HId & " And F_Type=0")) > 0 Then
                Return 2 '已经被收藏
            End If
            ExecuteNonQuery("Insert into [" & StringExt.TablePrefix & "Favorites] (F_Adid,F_UserId) values (" & HId & "," & UserId & ")")
            ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Hotel] Set H_Favorites=H_Favorites+1 Where H_ID=" & HId)
        End If
        Return ThisID
    End Function

    Public Shared Sub Del(Optional ByVal UserId As Integer = 0)
        ' The IDs come from the ID query-string value, not from a parameter. Entries that are
        ' non-numeric or not positive are dropped.
        Dim ArrID As String() = Split(StringExt.FilterStr(HttpContext.Current.Request.QueryString("ID"), False).Replace(" ", ""), ",")
        Dim strID As New StringBuilder
        Dim SqlStr As String = ""
        Dim ThisID As Integer
        For i As Integer = 0 To UBound(ArrID)
            ThisID = Val(ArrID(i))
            If ThisID > 0 Then
                strID.Append(",").Append(ThisID)
            End If
        Next
        ArrID = Nothing
        If strID.ToString <> "" Then
            strID = strID.Remove(0, 1)
            SqlStr = " Where F_Type=0 And F_ID in (" & strID.ToString & ")"
            ' A positive UserId limits both statements below to that user's own favorites.
            If UserId > 0 Then SqlStr &= " And F_UserId=" & UserId
            ' The counter update must run before the delete, because its subquery counts the rows
            ' about to be removed. For example, two matching favorite rows for hotel 5 lower hotel
            ' 5's H_Favorites by 2.
            ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Hotel] Set H_Favorites=H_Favorites-(Select Count(F_ID) From [" & StringExt.TablePrefix & "Favorites]" & SqlStr & " And F_Adid=H_ID) Where H_ID in (Select F_Adid From [" & StringExt.TablePrefix & "Favorites]" & SqlStr & ")")
            ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "Favorites]" & SqlStr)
        End If
        strID = Nothing
    End Sub

    Public Shared Function Count(Optional ByVal UserId As Integer = 0) As Integer
        Dim SqlStr As String = "Select Count(F_ID) From [" & StringExt.TablePrefix & "Favorites] Where F_Type=0"
        If UserId > 0 Then
            SqlStr &= " And F_UserId=" & UserId
        End If
        Return Convert.ToInt32(ExecuteScalar(CommandType.Text, SqlStr))
    End Function
End Class
