Imports System.Data.SqlClient
Imports System.Web
Imports System.IO
Imports BrisaVia.DbHelpers

Public Class SceneryData
    '取单行信息
    Public Shared Function GetData(ByVal ThisID As Integer, Optional ByVal ReturnFields As String = "") As DataTable
        ' An empty ReturnFields selects every column. Questions.Add relies on this method
        ' returning zero rows when the scenery id does not exist.
        If ReturnFields = "" Then ReturnFields = "*"
        Dim Str As String = "SELECT " & ReturnFields & " FROM [" & StringExt.TablePrefix & "Scenery] WHERE S_ID=" & ThisID
        GetData = DbHelper.ExecuteDataset(Str).Tables(0)
    End Function
    '添加
    Public Shared Function Add(ByVal S_Name As String, ByVal S_Level As Integer, ByVal S_Category As String, ByVal S_CityID As Integer, ByVal S_Add As String, ByVal S_NID As String, ByVal S_FitCrowd As String, ByVal S_Text As String, ByVal S_TakeWay As String, ByVal S_Traffic As String, ByVal S_BuyNotes As String, ByVal S_Shop As String, ByVal S_Gourmet As String, ByVal S_Tj As Integer, ByVal S_RanNum As String, ByVal S_Video As String, ByVal S_OrderId As Integer) As Integer
        Dim ReId As Integer
        ' Every text field is passed through Literal, numeric fields are concatenated as they are,
        ' and the value left in ReId after the call is returned.
        DbHelper.ExecuteNonQuery(ReId, "Insert into [" & StringExt.TablePrefix & "Scenery] (S_Name,S_Level,S_Category,S_CityID,S_Add,S_NID,S_FitCrowd,S_Text,S_TakeWay,S_Traffic,S_BuyNotes,S_Shop,S_Gourmet,S_Tj,S_RanNum,S_Video,S_OrderId) values ('" & Literal(S_Name) & "'," & S_Level & ",'" & Literal(S_Category) & "'," & S_CityID & ",'" & Literal(S_Add) & "','" & Literal(S_NID) & "','" & Literal(S_FitCrowd) & "','" & Literal(S_Text) & "','" & Literal(S_TakeWay) & "','" & Literal(S_Traffic) & "','" & Literal(S_BuyNotes) & "','" & Literal(S_Shop) & "','" & Literal(S_Gourmet) & "'," & S_Tj & ",'" & Literal(S_RanNum) & "','" & Literal(S_Video) & "'," & S_OrderId & ")")
        Return ReId
    End Function
    '更新
    Public Shared Function UpDate(ByVal ThisID As Integer, ByVal S_Name As String, ByVal S_Level As Integer, ByVal S_Category As String, ByVal S_CityID As Integer, ByVal S_Add As String, ByVal S_NID As String, ByVal S_FitCrowd As String, ByVal S_Text As String, ByVal S_TakeWay As String, ByVal S_Traffic As String, ByVal S_BuyNotes As String, ByVal S_Shop As String, ByVal S_Gourmet As String, ByVal S_Tj As Integer, ByVal S_RanNum As String, ByVal S_Video As String, ByVal S_OrderId As Integer) As Integer
        ' The method returns the ExecuteNonQuery result for an update of the row whose S_ID equals
        ' ThisID.
        Return DbHelper.ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Scenery] Set S_Name='" & Literal(S_Name) & "',S_Level=" & S_Level & ",S_Category='" & Literal(S_Category) & "',S_CityID=" & S_CityID & ",S_Add='" & Literal(S_Add) & "',S_NID='" & Literal(S_NID) & "',S_FitCrowd='" & Literal(S_FitCrowd) & "',S_Text='" & Literal(S_Text) & "',S_TakeWay='" & Literal(S_TakeWay) & "',S_Traffic='" & Literal(S_Traffic) & "',S_BuyNotes='" & Literal(S_BuyNotes) & "',S_Shop='" & Literal(S_Shop) & "',S_Gourmet='" & Literal(S_Gourmet) & "',S_Tj=" & S_Tj & ",S_RanNum='" & Literal(S_RanNum) & "',S_Video='" & Literal(S_Video) & "',S_OrderId=" & S_OrderId & " Where S_ID=" & ThisID)
    End Function
    Private Shared Function Literal(ByVal Value As String) As String
        ' Nothing becomes an empty string, and single quotes are doubled so the text stays inside
        ' its quoted SQL literal.
        If Value Is Nothing Then Return ""
        Return Value.Replace("'", "''")
    End Function
    '景点数
    Public Shared Function Count(Optional ByVal WhereStr As String = "") As Integer
        ' With no condition, every scenery row is counted. This differs from Questions.Count,
        ' which returns 0 for an empty condition.
        If WhereStr <> "" Then WhereStr = " Where " & WhereStr
        Count = Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select Count(S_ID) From [" & StringExt.TablePrefix & "Scenery]" & WhereStr))
    End Function
    '删除
    Public Shared Sub Del(ByVal SID As String)
        Dim Ids() As String = Split(SID.Replace(" ", ""), ",")
        SID = ""
        Dim i As Integer, SceId As Integer, j As Short
        For i = 0 To UBound(Ids)
            ' Non-positive or non-numeric ids are skipped rather than stopping the delete. For
            ' example, "2, x,9" builds ",2,9", and the leading comma is removed below.
            SceId = CInt(Val(Ids(i)))
            If SceId > 0 Then SID = SID & "," & SceId
        Next
        Erase Ids
        If SID = "" Then Exit Sub
        SID = SID.Substring(1)
        Dim rst As SqlDataReader
        Dim MyFile As String
        ' The picture rows are read before any delete, because their P_Pic paths are needed to
        ' find the files on disk.
        rst = DbHelper.ExecuteReader(CommandType.Text, "Select P_Pic From [" & StringExt.TablePrefix & "SceneryPic] Where P_S_Id in (" & SID & ")")
        Try
            While rst.Read
                ' Each path is mapped under the upload folder. The file itself is deleted if it
                ' exists, along with up to eleven variants.
                MyFile = HttpContext.Current.Server.MapPath(StringExt.UpFolder & rst("P_Pic").ToString)
                If File.Exists(MyFile) Then File.Delete(MyFile)
                ' j runs from 0 to 10, so Chr(97 + j) passes the letters a through k to FormatPic,
                ' and each resulting path is deleted if it exists.
                For j = 0 To 10
                    If File.Exists(StringExt.FormatPic(MyFile, Chr(97 + j))) Then File.Delete(StringExt.FormatPic(MyFile, Chr(97 + j)))
                Next
            End While
        Finally
            ' The Finally block closes the reader even if a file deletion throws.
            rst.Close()
        End Try
        ' The S_RanNum values are read from the scenery rows and passed to Upload.RanNumDel before
        ' those rows are deleted below.
        rst = DbHelper.ExecuteReader(CommandType.Text, "Select S_RanNum From [" & StringExt.TablePrefix & "Scenery] Where S_ID in (" & SID & ")")
        While rst.Read
            Upload.RanNumDel(CStr(rst("S_RanNum")))
        End While
        rst.Close()
        ' Rows are then removed in this order: pictures, type 1 favorites, orders, the scenery
        ' rows, type 1 questions and tickets. Q_Type 1 matches the scenery case in Questions.Add.
        DbHelper.ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "SceneryPic] Where P_S_Id in (" & SID & ")")
        DbHelper.ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "Favorites] Where F_Type=1 And F_Adid in (" & SID & ")")
        DbHelper.ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "SceneryOrder] Where O_SceneryID in (" & SID & ")")
        DbHelper.ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "Scenery] Where S_ID in (" & SID & ")")
        DbHelper.ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "Questions] Where Q_Type=1 And Q_Adid in (" & SID & ")")
        DbHelper.ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "Tickets] Where T_SceneryID in (" & SID & ")")
    End Sub
End Class
