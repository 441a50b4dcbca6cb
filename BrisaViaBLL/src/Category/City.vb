Imports System.Web
Imports System.Text
Imports System.Data.SqlClient
Imports BrisaVia.DbHelpers

Namespace Category
    ''' <summary>
    ''' Maintains the City category list from posted admin form data, keeping the City database
    ''' table and the table returned by WebCache.Category.Read("City") in step. Add, Del and Edit
    ''' each read that cached table and use it to reject duplicate names or unknown IDs. They then
    ''' write SQL through DbHelper, patch the in-memory rows and finish with
    ''' WebCache.Category.Update("City"). Del also cascades: for each removed city it gathers the
    ''' IDs of its hotels and sceneries and hands them as comma-separated lists to HotelData.Del and
    ''' SceneryData.Del. GetData resolves one ID to its name from the cache.
    ''' </summary>
    Public Class City
        Public Shared Sub Add()
            ' Val yields 0 for a missing or non-numeric field, so an absent CountRows still
            ' processes row 0; only a negative value exits early.
            Dim CountRows As Integer = Val(HttpContext.Current.Request.Form("CountRows"))
            If CountRows < 0 Then
                Exit Sub
            End If

            Dim CategoryTable As DataTable = WebCache.Category.Read("City")
            Dim NewCategoryRow As DataRow

            Dim i, ID, OrderID As Integer, Name, Py As String
            ' CountRows is the highest row index, not a count: CountRows=2 reads Name_0, Name_1
            ' and Name_2.
            For i = 0 To CountRows
                Name = HttpContext.Current.Request.Form("Name_" & i).FilterStr(False).Replace("&nbsp;", "")
                Py = HttpContext.Current.Request.Form("Py_" & i).FilterStr(False).Replace("&nbsp;", "")
                OrderID = Val(HttpContext.Current.Request.Form("OrderID_" & i))
                If Name <> "" Then
                    ' The duplicate check runs against the cached table, and because each inserted
                    ' city is appended to that table below, a name repeated within the same post
                    ' is inserted only once.
                    If CategoryTable.Select("T_Name='" & Name & "'").Length = 0 Then
                        ' The value left in ID by this call is stored as the cached row's T_ID, so
                        ' the cached row carries the same key as the new database row.
                        DbHelper.ExecuteNonQuery(ID, "Insert Into [" & TablePrefix & "City] (T_Name,T_OrderId,T_Py) values ('" & Name & "'," & OrderID & ",'" & Py & "')")
                        NewCategoryRow = CategoryTable.NewRow
                        NewCategoryRow("T_ID") = ID
                        NewCategoryRow("T_Name") = Name
                        NewCategoryRow("T_OrderId") = OrderID
                        NewCategoryRow("T_Py") = Py
                        CategoryTable.Rows.Add(NewCategoryRow)
                    End If
                End If
            Next
            NewCategoryRow = Nothing
            CategoryTable = Nothing

            ' Runs even when no row was inserted.
            WebCache.Category.Update("City")
        End Sub
        Public Shared Sub Del()
            Dim CategoryTable As DataTable
            Dim TempTable As DataTable
            Dim IDList As String()
            Dim TempSB As StringBuilder
            Dim ReadData As SqlDataReader
            Dim i, j, ID As Integer
            ' IDs arrive as a comma list in the query string; "4, 9" becomes {"4","9"} once spaces
            ' are removed.
            IDList = Split(HttpContext.Current.Request.QueryString("ID").FilterStr(False).Replace(" ", ""), ",")
            TempSB = New StringBuilder
            CategoryTable = WebCache.Category.Read("City")
            For i = 0 To UBound(IDList)
                ID = Val(IDList(i))
                ' Zero, negative or non-numeric entries are skipped, as are IDs absent from the
                ' cached table below, so nothing is deleted for them.
                If ID <= 0 Then
                    Continue For
                End If
                If CategoryTable.Select("T_ID=" & ID).Length = 0 Then
                    Continue For
                End If
                DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "City] Where T_ID=" & ID)
                ' Each hotel ID is appended with a leading comma; hotels 11 and 15 give ",11,15",
                ' and the first character is stripped before the list is passed on.
                ReadData = DbHelper.ExecuteReader(CommandType.Text, "Select H_ID From [" & TablePrefix & "Hotel] Where H_CityID=" & ID)
                While ReadData.Read
                    TempSB.Append(",").Append(ReadData("H_ID"))
                End While
                ReadData.Close()

                If TempSB.ToString <> "" Then
                    TempSB.Remove(0, 1)
                    HotelData.Del(TempSB.ToString)
                    ' Emptying the buffer after each hand-off lets the same StringBuilder collect
                    ' the scenery list next, and then the next city's hotels, without mixing IDs.
                    TempSB.Remove(0, TempSB.Length)
                End If

                '删除栏目里景点
                TempTable = DbHelper.ExecuteDataset("Select S_ID From [" & TablePrefix & "Scenery] Where S_CityID=" & ID).Tables(0)
                For j = 0 To TempTable.Rows.Count - 1
                    TempSB.Append(",").Append(TempTable.Rows(j)("S_ID"))
                Next
                TempTable.Clear()

                If TempSB.ToString <> "" Then
                    TempSB.Remove(0, 1)
                    SceneryData.Del(TempSB.ToString)
                    TempSB.Remove(0, TempSB.Length)
                End If
            Next
            IDList = Nothing
            CategoryTable = Nothing
            ' Deleted cities are not removed from CategoryTable inside the loop; Update is called
            ' once after all IDs.
            WebCache.Category.Update("City")
        End Sub
        Public Shared Sub Edit()
            Dim CategoryTable As DataTable
            Dim SearchRows As DataRow()
            Dim IDList As String()
            Dim i, ID, OrderID As Integer, Name, Py As String
            ' Each edited row's values come from fields suffixed with its ID, so ID 5 reads
            ' T_Name_5, T_Py_5 and T_OrderID_5.
            IDList = Split(HttpContext.Current.Request.Form("ID").FilterStr(False).Replace(" ", ""), ",")
            CategoryTable = WebCache.Category.Read("City")
            For i = 0 To UBound(IDList)
                ID = Val(IDList(i))
                Name = HttpContext.Current.Request.Form("T_Name_" & ID).FilterStr(False).Replace("&nbsp;", "")
                Py = HttpContext.Current.Request.Form("T_Py_" & ID).FilterStr(False).Replace("&nbsp;", "")
                OrderID = Val(HttpContext.Current.Request.Form("T_OrderID_" & ID))
                If ID > 0 AndAlso Name <> "" Then
                    SearchRows = CategoryTable.Select("t_id=" & ID)
                    If SearchRows.Length > 0 Then
                        ' The new name must not belong to any other city; keeping the row's own
                        ' name passes.
                        If CategoryTable.Select("T_ID<>" & ID & " And T_Name='" & Name & "'").Length = 0 Then
                            DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "City] Set T_Name='" & Name & "',T_OrderId=" & OrderID & ",T_Py='" & Py & "' Where T_ID=" & ID)
                            ' Only T_Name is copied into the cached row; T_OrderId and T_Py are
                            ' written to the database only.
                            SearchRows(0)("T_Name") = Name
                        End If
                    End If
                End If
            Next
            SearchRows = Nothing
            CategoryTable = Nothing
            IDList = Nothing
            WebCache.Category.Update("City")
        End Sub
        ''' <summary>
        ''' ID is ByRef: an unknown ID is reset to 0 and Name to "", so callers can test ID after
        ''' the call to see whether the city exists.
        ''' </summary>
        Public Shared Sub GetData(ByRef ID As Integer, Optional ByRef Name As String = "")
            Dim SearchRows As DataRow()
            SearchRows = WebCache.Category.Read("City").Select("t_id=" & ID)
            If SearchRows.Length = 0 Then
                ID = 0 : Name = ""
            Else
                Name = SearchRows(0)("t_name")
            End If
            SearchRows = Nothing
        End Sub
    End Class
End Namespace
