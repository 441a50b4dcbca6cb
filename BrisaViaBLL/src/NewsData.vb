Imports BrisaVia.DbHelpers

Public Class NewsData
	''' <summary>
	''' An empty ReturnFields selects every column. The first table always exists, because
	''' ExecuteDataset adds an empty one when the query yields none, so an unknown ID gives zero
	''' rows rather than an error.
	''' </summary>
	Public Shared Function GetData(ByVal ThisID As Integer, Optional ByVal ReturnFields As String = "") As DataTable
		If ReturnFields = "" Then ReturnFields = "*"
		Return DbHelper.ExecuteDataset("SELECT " & ReturnFields & " FROM [" & TablePrefix & "News] WHERE N_ID=" & ThisID).Tables(0)
	End Function

	Public Shared Function Add(ByVal N_Title As String, ByVal N_CategoryID As Integer, ByVal N_CategoryPath As String, ByVal N_PreviewPic As String, ByVal N_Url As String, ByVal N_Text As String, ByVal N_Source As String, ByVal N_Author As String, ByVal N_OrderID As Integer, ByVal N_Tj As Integer, ByVal N_Top As Integer, ByVal N_RanNum As String) As Integer
		Dim ThisID As Integer
		' The ByRef overload fills ThisID from SCOPE_IDENTITY; if no identity comes back it stays
		' 0, which is what Add then returns.
		DbHelper.ExecuteNonQuery(ThisID, "Insert into [" & TablePrefix & "News] (N_Title,N_CategoryID,N_CategoryPath,N_PreviewPic,N_Url,N_Text,N_Source,N_Author,N_OrderID,N_Tj,N_Top,N_RanNum) values ('" & SqlText(N_Title) & "'," & N_CategoryID & ",'" & SqlText(N_CategoryPath) & "','" & SqlText(N_PreviewPic) & "','" & SqlText(N_Url) & "','" & SqlText(N_Text) & "','" & SqlText(N_Source) & "','" & SqlText(N_Author) & "'," & N_OrderID & "," & N_Tj & "," & N_Top & ",'" & SqlText(N_RanNum) & "')")
		Return ThisID
	End Function

	''' <summary>
	''' Doubles single quotes so the value fits inside a quoted SQL literal, e.g. it's becomes
	''' it''s; Nothing is written as an empty string, not NULL.
	''' </summary>
	Private Shared Function SqlText(ByVal Value As String) As String
		If Value Is Nothing Then Return ""
		Return Value.Replace("'", "''")
	End Function

	Public Shared Function UpDate(ByVal ThisID As Integer, ByVal N_Title As String, ByVal N_CategoryID As Integer, ByVal N_CategoryPath As String, ByVal N_PreviewPic As String, ByVal N_Url As String, ByVal N_Text As String, ByVal N_Source As String, ByVal N_Author As String, ByVal N_OrderID As Integer, ByVal N_Tj As Integer, ByVal N_Top As Integer) As Integer
		' Returns the affected-row count, 0 when no N_ID matches; N_RanNum and N_Popularity are
		' not touched.
		Return DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "News] Set N_Title='" & SqlText(N_Title) & "',N_CategoryID=" & N_CategoryID & ",N_CategoryPath='" & SqlText(N_CategoryPath) & "',N_PreviewPic='" & SqlText(N_PreviewPic) & "',N_Url='" & SqlText(N_Url) & "',N_Text='" & SqlText(N_Text) & "',N_Source='" & SqlText(N_Source) & "',N_Author='" & SqlText(N_Author) & "',N_OrderID=" & N_OrderID & ",N_Tj=" & N_Tj & ",N_Top=" & N_Top & " Where N_ID=" & ThisID)
	End Function

	Public Shared Sub UpDatePopularity(ByVal Nid As Integer)
		DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "News] Set N_Popularity=N_Popularity+1 Where N_ID=" & Nid)
	End Sub

	Public Shared Function Count(Optional ByVal WhereStr As String = "") As Integer
		' WhereStr is a bare condition such as N_CategoryID=3; an empty one counts every row.
		If WhereStr <> "" Then WhereStr = " Where " & WhereStr
		Return Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select Count(N_ID) From [" & TablePrefix & "News]" & WhereStr))
	End Function

	Public Shared Sub Del(ByVal NID As String)
		Dim SqlStr As New Text.StringBuilder
		' Spaces are removed and Val reads each item's leading number, so " 3, x,7abc,-2" keeps 3
		' and 7 and drops the items that give 0 or less.
		Dim NIDSplit() As String = Split(NID.Replace(" ", ""), ",")
		For i As Integer = 0 To UBound(NIDSplit)
			Dim DelId As Integer = Val(NIDSplit(i))
			If DelId > 0 Then
				SqlStr.Append(",").Append(DelId)
			End If
		Next
		NIDSplit = Nothing
		If SqlStr.ToString <> "" Then
			' SqlStr holds a comma before each ID, e.g. ",3,7"; dropping the first character
			' leaves the IN list "3,7". With no valid ID nothing is read or deleted.
			SqlStr.Remove(0, 1)
			Dim SqlStr_Table As String = "Select N_RanNum,N_PreviewPic From [" & TablePrefix & "News] Where N_ID in (" & SqlStr.ToString & ")"
			Dim dr As SqlClient.SqlDataReader = DbHelper.ExecuteReader(CommandType.Text, SqlStr_Table)
			Dim FilePath As String
			Dim FolderStr As Short
			Try
				Do While dr.Read()
					Upload.RanNumDel(dr.Item("N_RanNum"))
					If dr.Item("N_PreviewPic").ToString <> "" Then
						FilePath = System.Web.HttpContext.Current.Server.MapPath(UpFolder & dr.Item("N_PreviewPic"))
						' Tries eleven names, FormatPic of the mapped path with each letter from
						' Chr(97) upward, and deletes those that exist.
						For FolderStr = 0 To 10
							If IO.File.Exists(FormatPic(FilePath, Chr(97 + FolderStr))) Then
								IO.File.Delete(FormatPic(FilePath, Chr(97 + FolderStr)))
							End If
						Next
					End If
				Loop
			Finally
				dr.Close()
			End Try
			' Rows are deleted only after the reader is closed, since the file paths came from
			' these rows; the NewsReviews rows are matched by R_NewsId.
			DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "News] Where N_ID in (" & SqlStr.ToString & ")")
			DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "NewsReviews] Where R_NewsId in (" & SqlStr.ToString & ")")
		End If
		SqlStr = Nothing
	End Sub
End Class
