Imports System.Data.SqlClient
Imports BrisaVia.DbHelpers

Public Class Questions
    '问答数
    Public Shared Function Count(ByVal Where As String) As Integer
        ' The query always appends " Where " before the clause, so an empty condition returns 0
        ' without running any SQL. A non-empty Where is inserted unchanged as the condition.
        If Where = "" Then Return 0
        Count = Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select Count(Q_ID) From [" & StringExt.TablePrefix & "Questions] Where " & Where))
    End Function
    '添加
    Public Shared Function Add(ByVal Type As Integer, ByVal AdId As Integer, ByVal UserID As Integer, ByVal Questions As String) As Integer
        ' If filtering leaves no question text, nothing is inserted and 0 is returned.
        Questions = StringExt.FilterStr(Questions, False)
        If Questions = "" Then Return 0
        ' Any UserID below 1, including 0 and negative values, is stored as 1.
        If UserID < 1 Then UserID = 1
        ' Type chooses the table that must contain AdId: 1 checks the scenery table, 2 checks the
        ' line table, and any other value is stored as 0 and checked against the hotel table. If
        ' the target row is missing, the method returns 0 without inserting. For example, Type 5
        ' with an existing hotel id is saved with Q_Type 0.
        Select Case Type
            Case 1
                If SceneryData.GetData(AdId, "S_ID").Rows.Count = 0 Then Return 0
            Case 2
                If LineData.GetData(AdId, "L_ID").Rows.Count = 0 Then Return 0
            Case Else
                Type = 0
                If HotelData.GetData(AdId, "H_ID").Rows.Count = 0 Then Return 0
        End Select
        ' ReId starts at 0 and is passed to ExecuteNonQuery, and the value it holds after that
        ' call is returned.
        Dim ReId As Integer = 0
        DbHelper.ExecuteNonQuery(ReId, "Insert into [" & StringExt.TablePrefix & "Questions] (Q_Adid,Q_UserID,Q_Questions,Q_Type) values (" & AdId & "," & UserID & ",'" & Questions & "'," & Type & ")")
        Add = ReId
    End Function
    '更新
    Public Shared Sub UpDate(ByVal AdId As Integer, ByVal Q As String, ByVal A As String)
        ' The update is skipped if either text is empty. When it runs, it replaces both texts and
        ' sets Q_ADate to the database server's current date.
        If Q = "" OrElse A = "" Then Exit Sub
        DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Questions] Set Q_Questions='" & Literal(Q) & "',Q_Answers='" & Literal(A) & "',Q_ADate=GetDate() Where Q_ID=" & AdId)
    End Sub
    Private Shared Function Literal(ByVal Value As String) As String
        ' Nothing becomes an empty string, and each single quote is doubled so the value stays
        ' inside its quoted SQL literal. For example, it's becomes it''s.
        If Value Is Nothing Then Return ""
        Return Value.Replace("'", "''")
    End Function
    Public Shared Sub Del(ByVal AdId As String)
        ' Spaces are removed before filtering and splitting on commas, so "3, 7" becomes the
        ' pieces 3 and 7.
        AdId = StringExt.FilterStr(Replace(AdId, " ", ""), False)
        Dim Ids() As String = Split(AdId, ",")
        Dim i As Integer
        For i = 0 To UBound(Ids)
            ' A single piece whose Val is 0 stops the whole delete, so nothing is removed. This
            ' covers non-numeric text, an explicit 0, or the empty piece left by a trailing comma.
            ' For example, "3,x" deletes nothing.
            If Val(Ids(i)) = 0 Then Erase Ids : Exit Sub
            ' CInt rounds fractional values, so "4.6" becomes 5 before it is joined back into the
            ' IN list.
            Ids(i) = CInt(Val(Ids(i)))
        Next
        AdId = Join(Ids, ",")
        Erase Ids
        DbHelper.ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "Questions] Where Q_ID in (" & AdId & ")")
    End Sub
End Class
