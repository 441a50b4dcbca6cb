Imports System.Data
Imports System.Web
Imports System.Text
Imports BrisaVia.DbHelpers

Public Class NewsReviews
    ''' <summary>
    ''' Returns an empty string on success, otherwise a message saying why the review was refused,
    ''' so callers test for "".
    ''' </summary>
    Public Shared Function Add(ByVal NewsID As Integer, ByVal R_Text As String) As String
        Dim UserID As Integer = Member.CheckLogin()
        ' Anonymous users are stored as user 1, and the throttle below then keys on IP instead of
        ' user.
        If UserID < 1 Then UserID = 1
        ' A NewsID with no news row makes ExecuteScalar return Nothing, which converts to 0 and
        ' rejects the request.
        If CType(DbHelper.ExecuteScalar(CommandType.Text, "Select N_ID From [" & TablePrefix & "News] Where N_ID=" & NewsID), Integer) = 0 Then Return "参数错误"
        If R_Text = "" Then Return "非法提交"
        Dim IP As String = GetIP()
        Dim LTime As String
        ' Setting 13 of the cached WebSet is a minimum number of seconds between reviews; zero or
        ' non-numeric turns the check off.
        If Val(WebCache.Sys.Read("WebSet")(13)) > 0 Then
            If UserID > 1 Then
                ' Ordering by R_ID descending makes ExecuteScalar return the date of the latest
                ' review on this item.
                LTime = Convert.ToString(DbHelper.ExecuteScalar(CommandType.Text, "Select R_AddDate From [" & TablePrefix & "NewsReviews] Where R_NewsID=" & NewsID & " And R_UserID=" & UserID & " Order By R_ID Desc"))
            Else
                LTime = Convert.ToString(DbHelper.ExecuteScalar(CommandType.Text, "Select R_AddDate From [" & TablePrefix & "NewsReviews] Where R_NewsID=" & NewsID & " And R_IP='" & IP.Replace("'", "''") & "' Order By R_ID Desc"))
            End If
            If LTime <> "" Then
                ' With an interval of 30 and a last review 12 seconds ago, 12 < 30, so the review
                ' is refused.
                Dim Seconds As Double = DateDiff(DateInterval.Second, CDate(LTime), Now())
                If Seconds < Val(WebCache.Sys.Read("WebSet")(13)) Then Return "请" & WebCache.Sys.Read("WebSet")(13) & "秒后再点评。"
            End If
        End If
        DbHelper.ExecuteNonQuery("Insert Into [" & TablePrefix & "NewsReviews] (R_UserID,R_NewsID,R_Text,R_Ip) Values (" & UserID & "," & NewsID & ",'" & R_Text.Replace("'", "''") & "','" & IP.Replace("'", "''") & "')")
        Return ""
    End Function

    ''' <summary>
    ''' Where is a raw condition; an empty string counts every review.
    ''' </summary>
    Public Shared Function Count(Optional ByVal Where As String = "") As Integer
        If Where <> "" Then Where = " Where " & Where
        Return CType(DbHelper.ExecuteScalar(CommandType.Text, "Select Count(R_ID) From [" & TablePrefix & "NewsReviews]" & Where), Integer)
    End Function

    Public Shared Sub Del()
        Dim arrReviewID() As String = Split(FilterStr(HttpContext.Current.Request.QueryString("ID"), False).Replace(" ", ""), ",")
        Dim ReviewID As Integer
        Dim ReviewStrID As New StringBuilder
        For i As Integer = 0 To UBound(arrReviewID)
            ' Val turns non-numeric entries into 0, which are skipped, so "3,x,7" builds ",3,7".
            ReviewID = CInt(Val(arrReviewID(i)))
            If ReviewID > 0 Then ReviewStrID.Append(",").Append(ReviewID)
        Next
        arrReviewID = Nothing
        If ReviewStrID.ToString <> "" Then
            ' Dropping the leading comma gives "3,7" for IN (...); if no ID is positive, nothing
            ' is deleted.
            ReviewStrID.Remove(0, 1)
            DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "NewsReviews] Where R_ID in (" & ReviewStrID.ToString & ")")
        End If
        ReviewStrID = Nothing
    End Sub
End Class
