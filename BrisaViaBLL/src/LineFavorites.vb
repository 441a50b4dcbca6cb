Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Text
Imports System.Web
Imports BrisaVia.DbHelpers

''' <summary>
''' Type 2 Favorites rows that point at Line rows, keeping each line's L_Favorites counter in step
''' as favorites are added and removed.
''' </summary>
Public Class LineFavorites

    '∏¸–¬œ‡¥”Œœ‡µ»–≈œ¢
    Public Shared Function Add(ByVal HId As Integer) As Integer
        ' The session UserID is read through Val; a value of zero or below skips all the work.
        Dim UserID As Integer = Val(GetSession("UserID"))
        If UserID > 0 Then
            ' Returns 1 when no line has the id HId, because a missing row reads as 0.
            If Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select L_ID From [" & TablePrefix & "Line] Where L_ID=" & HId)) = 0 Then
                Return 1
            End If
            ' Returns 2 when this user already has a type 2 favorite for the line.
            If Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select F_ID From [" & TablePrefix & "Favorites] Where F_UserId=" & UserID & " And F_Adid=" & HId & " And F_Type=2")) > 0 Then
                Return 2
            End If
            ' After the insert, the line's L_Favorites counter is raised by one.
            DbHelper.ExecuteNonQuery("Insert into [" & TablePrefix & "Favorites] (F_Adid,F_UserId,F_Type) values (" & HId & "," & UserID & ",2)")
            DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "Line] Set L_Favorites=L_Favorites+1 Where L_ID=" & HId)
        End If
    End Function

    '≤È—Ø
    Public Shared Sub Del(Optional ByVal UserId As Integer = 0)
        ' Ids come from the ID query string and are split and filtered with Val like in
        ' LineData.Del. They are F_ID values, not line ids.
        Dim SplitStr As String() = Split(FilterStr(HttpContext.Current.Request.QueryString("ID"), False).Replace(" ", ""), ",")
        Dim sb As New StringBuilder
        Dim SqlStr As String = ""
        For i As Integer = 0 To UBound(SplitStr)
            Dim thisid As Integer = Val(SplitStr(i))
            If (thisid > 0) Then
                sb.Append(",").Append(thisid)
            End If
        Next
        SplitStr = Nothing
        If sb.ToString <> "" Then
            sb = sb.Remove(0, 1)
            SqlStr = " Where F_Type=2 And F_ID in (" & sb.ToString & ")"
            ' A positive UserId limits the deletion to that user's favorites.
            If UserId > 0 Then
                SqlStr &= " And F_UserId=" & UserId
            End If
            DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "Line] Set L_Favorites=L_Favorites-(Select Count(F_ID) From [" & TablePrefix & "Favorites]" & SqlStr & " And F_Adid=L_ID) Where L_ID in (Select F_Adid From [" & TablePrefix & "Favorites]" & SqlStr & ")")

            DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "Favorites]" & SqlStr)
        End If
        sb = Nothing
    End Sub

    '∫œº∆
    Public Shared Function Count(Optional ByVal UserId As Integer = 0) As Integer
        Dim SqlStr As String
        ' Counts only type 2 favorites; a UserId of 0 counts them for all users.
        SqlStr = "Select Count(F_ID) From [" & TablePrefix & "Favorites] Where F_Type=2"
        If UserId > 0 Then
            SqlStr &= " And F_UserId=" & UserId
        End If
        Return Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, SqlStr))
    End Function

End Class
