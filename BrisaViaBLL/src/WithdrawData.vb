Imports BrisaVia.DbHelpers

''' <summary>
''' Static data access for the Withdraw table: counting, deleting with refunds, setting status, and
''' letting a user edit a request.
''' </summary>
Public Class WithdrawData
	Public Shared Function Count(ByVal WhereStr As String) As Integer
		If WhereStr <> "" Then WhereStr = " Where " & WhereStr
		Return Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select Count(W_ID) From [" & TablePrefix & "Withdraw]" & WhereStr))
	End Function

	''' <summary>
	''' Ids are parsed as in Message.Del. Each selected request whose W_Mark is 0 has its W_Money
	''' added back to the owner's U_Bonus. Then all selected rows are deleted, and rows with any
	''' other mark are deleted without a refund.
	''' </summary>
	Public Shared Sub Del(ByVal WID As String)
		Dim WIdSplit() As String = Split(WID.Replace(" ", ""), ",")
		WID = ""
		For i As Integer = 0 To UBound(WIdSplit)
			Dim DelId As Integer = Val(WIdSplit(i))
			If DelId > 0 Then
				WID &= "," & DelId
			End If
		Next
		WIdSplit = Nothing
		If WID <> "" Then
			WID = WID.Substring(1)
			Dim dr As SqlClient.SqlDataReader = DbHelper.ExecuteReader(CommandType.Text, "Select W_Money,W_UserId From [" & TablePrefix & "Withdraw] Where W_Mark=0 And W_Id in (" & WID & ")")
			Do While dr.Read()
				DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "User] Set U_Bonus=U_Bonus+" & dr.Item("W_Money") & " Where U_ID=" & dr.Item("W_UserId"))
			Loop
			' The reader is closed before the Delete runs, after the refunds have been read from
			' it.
			dr.Close()
			DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "Withdraw] Where W_Id in (" & WID & ")")
		End If
	End Sub

	Public Shared Function GetData(ByVal WId As Integer, Optional ByVal ReturnFields As String = "") As DataTable
		If ReturnFields = "" Then ReturnFields = "*"
		Return DbHelper.ExecuteDataset("SELECT " & ReturnFields & " FROM [" & TablePrefix & "Withdraw] WHERE W_ID=" & WId).Tables(0)
	End Function

	''' <summary>
	''' Mark must be 0, 1 or 2; otherwise the method returns False and writes nothing. A reject
	''' reason is stored only with Mark 1. An empty reason leaves the stored one unchanged.
	''' </summary>
	Public Shared Function UpDate(ByVal WId As Integer, ByVal Mark As Integer, ByVal RejectReason As String) As Boolean
		Dim sqlstr As String = "UpDate [" & TablePrefix & "Withdraw] Set W_Mark=" & Mark
		If Mark > 2 OrElse Mark < 0 Then
			Return False
		ElseIf Mark = 1 AndAlso RejectReason <> "" Then
			sqlstr &= ",W_RejectReason='" & SqlText(RejectReason) & "'"
		End If
		DbHelper.ExecuteNonQuery(sqlstr & " Where W_Id=" & WId)
		Return True
	End Function

	Private Shared Function SqlText(ByVal Value As String) As String
		If Value Is Nothing Then Return ""
		Return Value.Replace("'", "''")
	End Function

	''' <summary>
	''' Reads the request id from the query string and the new details from the posted form. Returns
	''' an empty string on success, or the message for the first check that fails.
	''' </summary>
	Public Shared Function Edit() As String
		Dim W_Id As UInteger = Val(System.Web.HttpContext.Current.Request.QueryString("id"))
		Dim W_Money As UInteger = Val(System.Web.HttpContext.Current.Request.Form("Money"))
		Dim W_BankName As String = FilterStr(System.Web.HttpContext.Current.Request.Form("BankName"), False)
		Dim W_KardName As String = FilterStr(System.Web.HttpContext.Current.Request.Form("KardName"), False)
		Dim W_KardID As String = FilterStr(System.Web.HttpContext.Current.Request.Form("KardID"), False)
		Dim W_CardId As String = FilterStr(System.Web.HttpContext.Current.Request.Form("CardId"), False)
		Dim W_Mobile As String = FilterStr(System.Web.HttpContext.Current.Request.Form("Mobile"), False)
		Dim W_Bak As String = FilterStr(System.Web.HttpContext.Current.Request.Form("Bak"), True)
		Dim UsersChar As String = ","

		' The bank name must equal one entry of the comma-separated list in WebSet item 18.
		' Wrapping both sides in commas forces a whole-entry match rather than a partial one.
		If InStr(UsersChar & WebCache.Sys.Read("WebSet")(18) & ",", "," & W_BankName & ",") = 0 Then
			Return "银行名称错误"
		ElseIf Not ReTest(W_KardName, "realname") Then
			Return "开户名错误"
		ElseIf Not ReTest(W_KardID, ("^[1-9][0-9]{15,18}$")) Then
			Return "账号错误"
		ElseIf Not CheckIDCard(W_CardId) Then
			Return "身份证号错误"
		ElseIf W_Mobile = "" OrElse Not ReTest(W_Mobile, "mobile") Then
			Return "手机号错误"
		ElseIf WebSet.BonusMinWithdraw > W_Money OrElse (Val(WebCache.Sys.Read("WebSet")(17)) = 1 AndAlso W_Money Mod 100 <> 0) Then
			Return "提现金额错误"
		End If

		Dim DtWithdraw As DataTable = GetData(W_Id, "W_UserId,W_Money,W_Mark")
		' Only a request with W_Mark 1 can be edited, and its owner must be the logged-in user, as
		' checked below.
		If DtWithdraw.Rows.Count = 0 OrElse DtWithdraw.Rows(0).Item("W_Mark") <> 1 Then
			DtWithdraw.Clear()
			Return "参数错误"
		End If
		Dim LoginId As Integer, OldMoney As Object
		LoginId = DtWithdraw.Rows(0).Item("W_UserId") : OldMoney = DtWithdraw.Rows(0)("W_Money")
		DtWithdraw.Clear()
		If LoginId <> Member.CheckLogin() Then Return "参数错误"

		Dim DtMember As DataRow = Member.GetData("U_Bonus", LoginId)
		Dim MemberBonus As UInteger = DtMember.Item("U_Bonus")
		DtMember = Nothing

		' The balance changes by the difference between the old and new amounts. With an old
		' amount of 200 and a bonus of 50: a new amount of 300 is rejected because it exceeds 250,
		' 230 takes 30 from the bonus, 150 returns 50, and 200 changes nothing.
		If W_Money > MemberBonus + OldMoney Then
			Return "余额不足"
		ElseIf W_Money > OldMoney Then
			DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "User] Set U_Bonus=U_Bonus-" & (W_Money - OldMoney) & " Where U_ID=" & LoginId)
		ElseIf OldMoney > W_Money Then
			DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "User] Set U_Bonus=U_Bonus+" & (OldMoney - W_Money) & " Where U_ID=" & LoginId)
		End If

		' Saving resets W_Mark to 0, which returns the request to the pending state that Del
		' refunds.
		DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "Withdraw] Set W_Money=" & W_Money & ",W_BankName='" & W_BankName & "',W_KardName='" & W_KardName & "',W_KardID='" & W_KardID & "',W_CardId='" & W_CardId & "',W_Mobile='" & W_Mobile & "',W_Bak='" & W_Bak & "',W_Mark=0 Where W_Id=" & W_Id)

		Return ""
	End Function
End Class
