Imports BrisaVia.DbHelpers

''' <summary>
''' Static data access for the Message table, whose name is built from TablePrefix. Each method
''' builds its SQL text by concatenation.
''' </summary>
Public Class Message
	Public Shared Sub Add(ByVal UserId As Integer, ByVal MTitle As String, ByVal MText As String, ByVal MOrderId As Integer)
		' A UserId below 2 (zero or negative) is stored as 1. GetData shows messages owned by 1 to
		' every user, so Add(0, ...) makes a message that all users can see.
		If UserId < 2 Then UserId = 1
		DbHelper.ExecuteNonQuery("Insert into [" & TablePrefix & "Message] (M_UserId,M_Title,M_Text,M_OrderId) values (" & UserId & ",'" & SqlText(MTitle) & "','" & SqlText(MText) & "'," & MOrderId & ")")
	End Sub

	''' <summary>
	''' Doubles each single quote so the value can sit inside a '...' SQL literal; for example,
	''' O'Neil becomes O''Neil. Nothing becomes an empty string.
	''' </summary>
	Private Shared Function SqlText(ByVal Value As String) As String
		If Value Is Nothing Then Return ""
		Return Value.Replace("'", "''")
	End Function

	Public Shared Sub Edit(ByVal Id As Integer, ByVal MTitle As String, ByVal MText As String, ByVal MOrderId As Integer)
		DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "Message] Set M_Title='" & SqlText(MTitle) & "', M_Text='" & SqlText(MText) & "',M_OrderId=" & MOrderId & " Where M_ID=" & Id)
	End Sub

	''' <summary>
	''' Returns the row whose M_ID is MId. When UserId is above 1, a row is returned only if it
	''' belongs to user 1 or to that user. Reading the row also records the reader in M_View.
	''' </summary>
	Public Shared Function GetData(ByVal MId As Integer, Optional ByVal UserId As Integer = 0) As DataTable
		Dim Str As String = "WHERE M_ID=" & MId
		If UserId > 1 Then Str &= " And (M_UserId=1 Or M_UserId=" & UserId & ")"
		Dim DtMessage As DataTable = DbHelper.ExecuteDataset("SELECT * FROM [" & TablePrefix & "Message] " & Str).Tables(0)
		' M_View is searched for the id with a comma on each side. If it is not found, the id and
		' a trailing comma are appended to the stored text, so ",3," becomes ",3,5," for UserId 5.
		' This also runs when UserId is left at 0.
		If DtMessage.Rows.Count > 0 AndAlso DtMessage.Rows(0)("M_View").ToString.IndexOf("," & UserId & ",") = -1 Then DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "Message] Set M_View='" & DtMessage.Rows(0)("M_View").ToString() & UserId & ",'WHERE M_ID=" & MId)
		Return DtMessage
	End Function

	Public Shared Sub UpDateNameOrder()
		' The posted M_ID field holds a comma-separated list of ids, with spaces removed. Each
		' id's new title and order are read from the form fields M_Title_<id> and M_OrderID_<id>.
		Dim MIdSplit() As String = Split(FilterStr(System.Web.HttpContext.Current.Request.Form("M_ID"), False).Replace(" ", ""), ",")
		For i As Integer = 0 To UBound(MIdSplit)
			Dim i_nid As Integer = Val(MIdSplit(i))
			Dim str_name As String = FilterStr(System.Web.HttpContext.Current.Request.Form("M_Title_" & i_nid), False).Replace("&nbsp;", "")
			Dim orderid As Integer = Val(System.Web.HttpContext.Current.Request.Form("M_OrderID_" & i_nid))
			' An id that Val turns into 0 (for example, non-numeric text) is skipped, and so is a
			' blank title.
			If i_nid > 0 AndAlso str_name <> "" Then
				DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "Message] Set M_Title='" & str_name & "',M_OrderId=" & orderid & " Where M_ID=" & i_nid)
			End If
		Next
		MIdSplit = Nothing
	End Sub

	''' <summary>
	''' Id is a comma-separated list. "3, x,7" becomes ",3,7" after Val drops the non-positive
	''' entries, and Mid then removes the leading comma. If no valid id remains, nothing is deleted.
	''' </summary>
	Public Shared Sub Del(ByVal Id As String)
		Dim Ids As String = ""
		Dim MIdSplit() As String = Split(Id.Replace(" ", ""), ",")
		For i As Integer = 0 To UBound(MIdSplit)
			Dim delId As Integer = Val(MIdSplit(i))
			If delId > 0 Then
				Ids &= "," & delId
			End If
		Next
		MIdSplit = Nothing
		If Ids <> "" Then
			Ids = Mid(Ids, 2)
			DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "Message] Where M_ID In (" & Ids & ")")
		End If
	End Sub

	''' <summary>
	''' WhereStr is a bare condition without the WHERE keyword. An empty WhereStr counts every row.
	''' </summary>
	Public Shared Function Count(Optional ByVal WhereStr As String = "") As Integer
		If WhereStr <> "" Then WhereStr = " Where " & WhereStr
		Return Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select Count(M_ID) From [" & TablePrefix & "Message]" & WhereStr))
	End Function
End Class
