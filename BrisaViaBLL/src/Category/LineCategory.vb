Imports System.Web
Imports System.Data.SqlClient
Imports System.Text
Imports BrisaVia.DbHelpers

Namespace Category
    ''' <summary>
    ''' Maintains a tree of line categories in which each row stores its parent in T_Pid and its
    ''' ancestry in T_Path, a comma-delimited list of IDs from the root down to itself. Add inserts
    ''' children under one parent, Edit renames rows, and Del removes whole subtrees together with
    ''' the lines under them through LineData.Del. Names need only be unique among siblings. Every
    ''' change checks against and patches the table from WebCache.Category.Read("LineCategory") and
    ''' ends with WebCache.Category.Update("LineCategory"). GetData reads one node's parent, path
    ''' and name from that table.
    ''' </summary>
    Public Class LineCategory
        Public Shared Sub Add(ByVal PID As Integer, ByVal Path As String)
            Dim CountRows As Integer = Val(HttpContext.Current.Request.Form("CountRows"))
            If CountRows < 0 Then
                Exit Sub
            End If
            ' A top-level category always gets the path prefix ","; for any other PID the given
            ' Path is used as the prefix.
            If PID = 0 Then
                Path = ","
            End If
            Dim CategoryTable As DataTable = WebCache.Category.Read("LineCategory")
            Dim NewCategoryRow As DataRow

            Dim i, ID, OrderID, Top As Integer, Name As String
            ' CountRows is the highest index, so a value of 0 still reads row 0.
            For i = 0 To CountRows
                Name = HttpContext.Current.Request.Form("Name_" & i).FilterStr(False).Replace("&nbsp;", "")
                OrderID = Val(HttpContext.Current.Request.Form("OrderID_" & i))
                Top = Val(HttpContext.Current.Request.Form("Top_" & i))
                If Name <> "" Then
                    ' Duplicates are checked only among rows with the same T_Pid. Rows added below
                    ' count too, so a name repeated in one post is inserted once.
                    If CategoryTable.Select("T_Pid=" & PID & " And T_Name='" & Name & "'").Length = 0 Then
                        DbHelper.ExecuteNonQuery(ID, "Insert Into [" & TablePrefix & "LineCategory] (T_Pid,T_Path,T_Name,T_OrderId,T_Top) values (" & PID & ",'" & Path & "','" & Name & "'," & OrderID & "," & Top & ")")
                        ' The full path needs the new ID, known only after the insert, so the row
                        ' is saved with the prefix and then updated; prefix ",7," and new ID 12
                        ' give ",7,12,".
                        DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "LineCategory] Set T_Path='" & Path & ID & ",' Where T_ID=" & ID)

                        NewCategoryRow = CategoryTable.NewRow
                        NewCategoryRow("T_ID") = ID
                        NewCategoryRow("T_Pid") = PID
                        ' Must match the path written to the database just above.
                        NewCategoryRow("T_Path") = Path & ID & ","
                        NewCategoryRow("T_Name") = Name
                        NewCategoryRow("T_OrderId") = OrderID
                        NewCategoryRow("T_Top") = Top
                        CategoryTable.Rows.Add(NewCategoryRow)
                    End If
                End If
            Next
            NewCategoryRow = Nothing
            CategoryTable = Nothing
            WebCache.Category.Update("LineCategory")
        End Sub
        Public Shared Function Del(ByVal [TID] As String) As Integer
            Dim ReadData As SqlDataReader
            Dim StrTemp As StringBuilder
            Dim I = 0
            Dim Del_IDList As String()
            Dim CategoryTable As DataTable
            Dim SearchRows As DataRow()
            Dim PID As Integer
            ' The ID list comes from the parameter, not the request; each entry goes through Val,
            ' so a non-numeric entry looks up t_id=0.
            Del_IDList = Split([TID].Replace(" ", ""), ",")
            CategoryTable = WebCache.Category.Read("LineCategory")
            StrTemp = New StringBuilder
            For I = 0 To UBound(Del_IDList)
                SearchRows = CategoryTable.Select("t_id=" & CInt(Val(Del_IDList(I))))
                If SearchRows.Length > 0 Then
                    PID = SearchRows(0)("t_pid")
                    ' The prefix match covers the category and all its descendants; the trailing
                    ' comma keeps ",7," from matching ",70,".
                    ReadData = DbHelper.ExecuteReader(CommandType.Text, "Select L_ID From [" & TablePrefix & "Line] Where L_CategoryPath Like '" & SearchRows(0)("t_path") & "%'")
                    While ReadData.Read
                        StrTemp.Append(",").Append(ReadData("L_ID"))
                    End While
                    ReadData.Close()
                    ' Deletes the whole subtree by the same prefix, not only the selected row.
                    DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "LineCategory] Where T_Path Like '" & SearchRows(0)("t_path") & "%'")
                End If
            Next
            Del_IDList = Nothing
            SearchRows = Nothing
            CategoryTable = Nothing
            If StrTemp.ToString <> "" Then
                ' Line IDs from all subtrees are gathered first and deleted in one LineData.Del
                ' call, after the leading comma is removed.
                LineData.Del(StrTemp.Remove(0, 1).ToString)
            End If
            WebCache.Category.Update("LineCategory")
            ' PID is the parent of the last listed ID found in the cache, or 0 when none was
            ' found.
            Return PID
        End Function
        Public Shared Sub Edit()
            Dim CategoryTable As DataTable
            Dim SearchRows As DataRow()
            Dim IDList As String()
            Dim i, ID, OrderID, Top As Integer, Name As String
            ' Each row's fields are suffixed with its ID: ID 12 reads T_Name_12, T_OrderID_12 and
            ' T_Top_12.
            IDList = Split(HttpContext.Current.Request.Form("T_ID").FilterStr(False).Replace(" ", ""), ",")
            CategoryTable = WebCache.Category.Read("LineCategory")
            For i = 0 To UBound(IDList)
                ID = Val(IDList(i))
                Name = HttpContext.Current.Request.Form("T_Name_" & ID).FilterStr(False).Replace("&nbsp;", "")
                OrderID = Val(HttpContext.Current.Request.Form("T_OrderID_" & ID))
                Top = Val(HttpContext.Current.Request.Form("T_Top_" & ID))
                If ID > 0 AndAlso Name <> "" Then
                    SearchRows = CategoryTable.Select("t_id=" & ID)
                    If SearchRows.Length > 0 Then
                        ' The sibling check uses the edited row's own T_Pid, so the same name may
                        ' exist under other parents; Edit never changes T_Pid or T_Path.
                        If CategoryTable.Select("T_ID<>" & ID & " And T_Pid=" & SearchRows(0)("t_pid") & " And T_Name='" & Name & "'").Length = 0 Then
                            DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "LineCategory] Set T_Name='" & Name & "',T_OrderId=" & OrderID & ",T_Top=" & Top & " Where T_ID=" & ID)
                            ' Only T_Name is refreshed in the cached row; T_OrderId and T_Top go
                            ' to the database only.
                            SearchRows(0)("T_Name") = Name
                        End If
                    End If
                End If
            Next
            SearchRows = Nothing
            IDList = Nothing
            SearchRows = Nothing
            CategoryTable = Nothing
            WebCache.Category.Update("LineCategory")
        End Sub
        ''' <summary>
        ''' An unknown ID resets ID and PID to 0 and Path and Name to "".
        ''' </summary>
        Public Shared Sub GetData(ByRef ID As Integer, Optional ByRef PID As Integer = 0, Optional ByRef Path As String = "", Optional ByRef Name As String = "")
            Dim SearchRows As DataRow()
            SearchRows = WebCache.Category.Read("LineCategory").Select("t_id=" & ID)
            If SearchRows.Length = 0 Then
                ID = 0 : PID = 0 : Path = "" : Name = ""
            Else
                PID = SearchRows(0)("t_pid")
                Path = SearchRows(0)("t_path")
                Name = SearchRows(0)("t_name")
            End If
            SearchRows = Nothing
        End Sub
    End Class
End Namespace
