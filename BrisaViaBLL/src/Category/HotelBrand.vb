Imports System.Data.SqlClient
Imports System.Web
Imports System.Text
Imports BrisaVia.DbHelpers

Namespace Category
    ''' <summary>
    ''' Maintains hotel brands from posted admin forms, each brand holding a name, a logo and a
    ''' RanNum value used with the Upload helpers. Add and Edit pass the posted logo through
    ''' Upload.UpdateUp together with the brand's RanNum, and they accept a change only when the
    ''' name is unique across brands. Edit also copies a changed name into H_BrandName of that
    ''' brand's hotels. Del calls Upload.RanNumDel for each brand, deletes the brand rows, then
    ''' passes hotels whose H_BrandId is in the list to HotelData.Del. Each change ends with
    ''' WebCache.Category.Update("HotelBrand"), and GetData reads one brand back from the cached
    ''' table.
    ''' </summary>
    Public Class HotelBrand
        Public Shared Sub Add()
            Dim Name, Logo, RanNum As String
            Dim OrderID As Integer, ID As Integer
            Name = HttpContext.Current.Request.Form("T_Name").FilterStr(False).Replace("&nbsp;", "")
            RanNum = HttpContext.Current.Request.Form("T_RanNum").FilterStr(False)
            OrderID = Val(HttpContext.Current.Request.Form("T_OrderID"))
            ' Logo is the result of Upload.UpdateUp, not the raw field, and must be non-empty
            ' along with Name and RanNum for anything to be saved.
            Logo = Upload.UpdateUp(HttpContext.Current.Request.Form("T_Logo").FilterStr(False), RanNum)
            If Name <> "" AndAlso Logo <> "" AndAlso RanNum <> "" Then
                ' A duplicate name is skipped without notice, but the cache Update below still
                ' runs.
                If WebCache.Category.Read("HotelBrand").Select("t_name='" & Name & "'").Length = 0 Then
                    DbHelper.ExecuteNonQuery(ID, "Insert Into [" & TablePrefix & "HotelBrand] (T_Name,T_OrderId,T_Logo,T_RanNum) values ('" & Name & "'," & OrderID & ",'" & Logo & "','" & RanNum & "')")
                End If
                WebCache.Category.Update("HotelBrand")
            End If
        End Sub
        Public Shared Sub Del()
            Dim IDList As String()
            Dim StrTemp As StringBuilder
            Dim ID As Integer
            Dim i As Integer
            Dim CategoryTable As DataTable
            Dim Rows As DataRow()
            Dim Rows1 As DataTable
            ' The query-string list is reduced to positive integers before use; "3, x,5" becomes
            ' "3,5" because x parses to 0.
            IDList = Split(HttpContext.Current.Request.QueryString("T_ID").FilterStr(False).Replace(" ", ""), ",")
            StrTemp = New StringBuilder
            For i = 0 To UBound(IDList)
                ID = Val(IDList(i))
                If ID > 0 Then
                    StrTemp.Append(",").Append(ID)
                End If
            Next
            IDList = Nothing
            If StrTemp.ToString <> "" Then
                StrTemp.Remove(0, 1)
                CategoryTable = WebCache.Category.Read("HotelBrand")
                ' Cached rows are read before the database delete so that each brand's RanNum is
                ' still at hand for Upload.RanNumDel.
                Rows = CategoryTable.Select("T_ID in(" & StrTemp.ToString & ")")
                For i = 0 To Rows.Length - 1
                    Upload.RanNumDel(Rows(i)("t_rannum"))
                Next
                CategoryTable = Nothing
                DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "HotelBrand] Where T_ID in(" & StrTemp.ToString & ")")
                ' The same ID list selects the deleted brands' hotels; the buffer is then emptied
                ' and refilled with their H_ID values for HotelData.Del.
                Rows1 = DbHelper.ExecuteDataset("Select H_ID From [" & TablePrefix & "Hotel] Where H_BrandId in(" & StrTemp.ToString & ")").Tables(0)
                StrTemp.Remove(0, StrTemp.Length)
                For i = 0 To Rows1.Rows.Count - 1
                    StrTemp.Append(",").Append(Rows1.Rows(i)("h_id"))
                Next
                Rows1.Clear()
                If StrTemp.ToString <> "" Then
                    StrTemp.Remove(0, 1)
                    HotelData.Del(StrTemp.ToString)
                End If

            End If
            StrTemp = Nothing

            ' Runs even when the list held no valid ID.
            WebCache.Category.Update("HotelBrand")
        End Sub
        Public Shared Sub Edit()
            Dim IDList As String()
            Dim ID As Integer
            Dim i As Integer
            Dim OrderID As Integer
            Dim CategoryTable As DataTable
            Dim Rows As DataRow()
            Dim Name, NewLogo As String
            ' Posted fields are keyed by brand ID: ID 8 reads T_Name_8, T_OrderID_8 and T_Logo_8.
            ' IDs not found in the cache are ignored.
            IDList = Split(HttpContext.Current.Request.Form("T_ID").FilterStr(False).Replace(" ", ""), ",")
            CategoryTable = WebCache.Category.Read("HotelBrand")
            For i = 0 To UBound(IDList)
                ID = Val(IDList(i))
                Rows = CategoryTable.Select("t_id=" & ID)
                If Rows.Length > 0 Then
                    Name = HttpContext.Current.Request.Form("T_Name_" & ID).FilterStr(False).Replace("&nbsp;", "")
                    OrderID = Val(HttpContext.Current.Request.Form("T_OrderID_" & ID))
                    ' The brand's stored RanNum is reused, so an edit never changes it.
                    NewLogo = Upload.UpdateUp(HttpContext.Current.Request.Form("T_Logo_" & ID).FilterStr(False), Rows(0)("t_rannum"))
                    If Name <> "" AndAlso NewLogo <> "" Then
                        If CategoryTable.Select("t_id<>" & ID & " and t_name='" & Name & "'").Length = 0 Then
                            DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "HotelBrand] Set T_Name='" & Name & "',T_Logo='" & NewLogo & "',T_OrderId=" & OrderID & " Where T_ID=" & ID)
                            ' The comparison uses the cached name before it is overwritten below,
                            ' so hotels' H_BrandName is rewritten only when the name really
                            ' changes.
                            If Name <> Rows(0)("t_name") Then
                                DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "Hotel] Set H_BrandName='" & Name & "' Where H_BrandId=" & ID)
                                ' Only T_Name is refreshed in the cached row; T_Logo and T_OrderId
                                ' change in the database only.
                                Rows(0)("T_Name") = Name
                            End If
                        Else
                            ' When the name clashes with another brand, the stored logo is passed
                            ' back to Upload.UpdateUp with the same RanNum instead of the posted
                            ' one.
                            Upload.UpdateUp(Rows(0)("t_logo"), Rows(0)("t_rannum"))
                        End If
                    Else
                        ' The same happens when the name is empty or UpdateUp returned an empty
                        ' logo.
                        Upload.UpdateUp(Rows(0)("t_logo"), Rows(0)("t_rannum"))
                    End If
                End If
            Next
            Rows = Nothing
            CategoryTable = Nothing
            IDList = Nothing
            WebCache.Category.Update("HotelBrand")
        End Sub
        ''' <summary>
        ''' An unknown ID resets ID to 0 and Name, Logo and RanNum to "".
        ''' </summary>
        Public Shared Sub GetData(ByRef ID As Integer, Optional ByRef Name As String = "", Optional ByRef Logo As String = "", Optional ByRef RanNum As String = "")
            Dim Rows As DataRow()
            Rows = WebCache.Category.Read("HotelBrand").Select("t_id=" & ID)
            If Rows.Length = 0 Then
                ID = 0 : Name = "" : Logo = "" : RanNum = ""
            Else
                Name = Rows(0)("t_name")
                Logo = Rows(0)("t_logo")
                RanNum = Rows(0)("t_rannum")
            End If
            Rows = Nothing
        End Sub
    End Class
End Namespace
