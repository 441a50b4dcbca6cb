Imports System.Web
Imports System.Text
Imports System.Data
Imports System.Data.SqlClient
Imports BrisaVia.DbHelpers.DbHelper
Imports BrisaVia.BLL.WebCache

Namespace Category
''' <summary>
''' Form handlers for hotel city categories that keep the cached table from WebCache.Category in
''' step with the database.
''' </summary>
Public Class HotelCategory
	''' <summary>
	''' 添加酒店城市分类
	''' </summary>
	Public Shared Sub Add()
		Dim T_Name As String = StringExt.FilterStr(HttpContext.Current.Request.Form("T_Name"))
		Dim T_OrderId As Integer = Val(HttpContext.Current.Request.Form("T_OrderId"))
		Dim T_Pic As String = StringExt.FilterStr(HttpContext.Current.Request.Form("T_Pic"))
		Dim ThisID As Integer
		' Both the name and the picture are required; otherwise nothing is changed and the cache
		' is not updated.
		If T_Name <> "" AndAlso T_Pic <> "" Then
			' Duplicate names are checked against the cached table, not the database.
			Dim DB As DataTable = WebCache.Category.Read("HotelCategory")
			If DB.Select("t_name='" & T_Name & "'").Length = 0 Then
				ExecuteNonQuery(ThisID, "Insert Into [" & StringExt.TablePrefix & "HotelCategory] (T_Name,T_OrderId,T_Pic) values ('" & T_Name & "'," & T_OrderId & ",'" & T_Pic & "')")
				' The new row is added to the cached table, taking ThisID from the ExecuteNonQuery
				' overload as its T_ID, so the cache matches without reloading.
				Dim T As DataRow = DB.NewRow()
				T("T_ID") = ThisID
				T("T_Name") = T_Name
				T("T_OrderId") = T_OrderId
				T("T_Pic") = T_Pic
				DB.Rows.Add(T)
				T = Nothing
			End If
			DB = Nothing
			' Update runs even when the name was a duplicate and nothing was inserted.
			WebCache.Category.Update("HotelCategory")
		End If
	End Sub


	''' <summary>
	''' 删除酒店城市分类
	''' </summary>
	Public Shared Sub Del()
		Dim T_IDArr As String() = Split(StringExt.FilterStr(HttpContext.Current.Request.QueryString("T_ID")).Replace(" ", ""), ",")
		Dim DelID, i As Integer
		Dim DelIDStr As New StringBuilder
		For i = 0 To UBound(T_IDArr)
			DelID = CInt(Val(T_IDArr(i)))
			If DelID > 0 Then
				DelIDStr.Append("," & DelID)
			End If
		Next
		T_IDArr = Nothing
		If DelIDStr.ToString <> "" Then
			DelIDStr.Remove(0, 1)
			ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "HotelCategory] Where T_ID in(" & DelIDStr.ToString & ")")
			' After the categories are deleted, the hotels in them are collected into a comma list
			' and passed to HotelData.Del. The reader is closed before that call.
			Dim Dr As SqlDataReader = ExecuteReader(CommandType.Text, "Select H_ID From [" & StringExt.TablePrefix & "Hotel] Where H_CategoryId in(" & DelIDStr.ToString & ")")
			' The builder is emptied so it can be reused for the hotel IDs.
			DelIDStr.Remove(0, DelIDStr.Length)
			While Dr.Read
				DelIDStr.Append("," & Dr("h_id"))
			End While
			Dr.Close()
			If DelIDStr.ToString <> "" Then
				DelIDStr.Remove(0, 1)
				HotelData.Del(DelIDStr.ToString)
			End If
			WebCache.Category.Update("HotelCategory")
		End If
		DelIDStr = Nothing
	End Sub


    ''' <summary>
    ''' 修改酒店城市分类
    ''' </summary>
	Public Shared Sub Edit()
		' T_ID lists the category IDs. Each category's values come from the fields T_Name_<id>,
		' T_OrderID_<id> and T_Pic_<id>.
		Dim T_IDArr As String() = Split(StringExt.FilterStr(HttpContext.Current.Request.Form("T_ID")).Replace(" ", ""), ",")
		Dim DataArr As DataRow()
		Dim TID As Integer
		Dim DB As DataTable = WebCache.Category.Read("HotelCategory")
		Dim i As Integer
		Dim T_Name As String
		Dim T_OrderId As Integer
		Dim T_Pic As String
		For i = 0 To UBound(T_IDArr)
			TID = Val(T_IDArr(i))
			DataArr = DB.Select("t_id=" & TID)
			If DataArr.Length > 0 Then
				T_Name = StringExt.FilterStr(HttpContext.Current.Request.Form("T_Name_" & TID)).Replace("&nbsp;", "")
				T_OrderId = Val(HttpContext.Current.Request.Form("T_OrderID_" & TID))
				T_Pic = StringExt.FilterStr(HttpContext.Current.Request.Form("T_Pic_" & TID))
				If T_Name <> "" AndAlso T_Pic <> "" Then
					' A rename that would collide with another category's name is skipped without
					' notice.
					If DB.Select("t_id<>" & TID & " And t_name='" & T_Name & "'").Length = 0 Then
						ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "HotelCategory] Set T_Name='" & T_Name & "',T_OrderId=" & T_OrderId & ",T_Pic='" & T_Pic & "' Where T_ID=" & TID)
						' The cached row is edited in place so the cache matches the update.
						DataArr(0)("T_Name") = T_Name
						DataArr(0)("T_OrderId") = T_OrderId
						DataArr(0)("T_Pic") = T_Pic
					End If
				End If
			End If
		Next
        DataArr = Nothing
        DB = Nothing
        T_IDArr = Nothing
		WebCache.Category.Update("HotelCategory")
	End Sub

	''' <summary>
	''' 获取一个酒店分类的数据
	''' </summary>
	''' <param name="ID"></param>
	''' <param name="Name"></param>
	''' <param name="Pic"></param>
	''' <remarks></remarks>
	Public Shared Sub GetData(ByRef ID As Integer, Optional ByRef Name As String = "", Optional ByRef Pic As String = "")
		' Results come back through the ByRef parameters. An unknown ID resets ID to 0 and Name
		' and Pic to empty strings.
		Dim DataArr As DataRow() = WebCache.Category.Read("HotelCategory").Select("t_id=" & ID)
		If DataArr.Length = 0 Then
			ID = 0
			Name = ""
			Pic = ""
		Else
			Name = DataArr(0)("t_name")
            Pic = DataArr(0)("t_pic")
		End If
		DataArr = Nothing
	End Sub


End Class
End Namespace
