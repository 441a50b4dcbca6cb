Imports System.Data.Common
Imports System.Data.SqlClient
Imports BrisaVia.DbHelpers

''' <summary>
''' Both methods return an open SqlDataReader and never close it, so closing it is left to the
''' caller.
''' </summary>
Public Class Procedure
    '公共分页
    Public Shared Function CommonPage(ByVal Fieldstr As String, ByVal tblName As String, ByVal Where As String, ByVal Orderby As String, ByVal pageSize As Integer, ByVal CurrentPageIndex As Integer, ByVal RecordCount As Integer) As SqlDataReader
        Dim cmdType As CommandType = CommandType.StoredProcedure
        ' The stored procedure name is the shared table prefix followed by CommonPage. The seven
        ' parameters are bound by name, so each name below must match a parameter that procedure
        ' declares.
        Dim cmdText As String = StringExt.TablePrefix & "CommonPage"
        ' Params(6) sets the upper bound, not the length, so the array has seven slots, 0 through
        ' 6, one for each parameter assigned below.
        Dim Params(6) As DbParameter
        Params(0) = New SqlParameter("@Fieldstr", Fieldstr)
        Params(1) = New SqlParameter("@tblName", tblName)
        Params(2) = New SqlParameter("@Where", Where)
        Params(3) = New SqlParameter("@Orderby", Orderby)
        Params(4) = New SqlParameter("@pageSize", pageSize)
        Params(5) = New SqlParameter("@page", CurrentPageIndex)
        Params(6) = New SqlParameter("@Counts", RecordCount)
        CommonPage = DbHelper.ExecuteReader(cmdType, cmdText, Params)
    End Function
    '普通列表
    Public Shared Function DataList(ByVal SqlStr As String, Optional ByVal Starts As Integer = 0) As SqlDataReader
        DataList = DbHelper.ExecuteReader(CommandType.Text, SqlStr)
        ' When Starts is above 1, the loop consumes Starts minus 1 rows, so the caller's next Read
        ' returns row number Starts. For Starts = 3, rows 1 and 2 are read and i reaches 3, so the
        ' next Read yields row 3. A Starts of 0 or 1 skips nothing, and the loop stops early if
        ' the rows run out.
        If Starts > 1 Then
            Dim i As UInteger = 1
            While i < Starts AndAlso DataList.Read()
                i += 1UI
            End While
        End If
    End Function
End Class
