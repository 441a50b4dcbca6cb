' Caches site settings, category tables and recent order lists in the ASP.NET application cache,
' loading each from the database only when its key is absent. Every key starts with the
' "TECacheName" app setting, so separate deployments sharing a cache do not collide. WebSet pulls
' fields by position from the delimited arrays that Sys.Read builds, and Template.Folder is built
' on the cached "Template" table from Category.Read. Writers such as Sys.Write and Category.Update
' remove the key first, so the next read reloads fresh data.
Imports System.Configuration
Imports System.Web
Imports System.Data
Imports BrisaVia.DbHelpers
Imports System.Text

''' <summary>
''' Each property fetches the cached "WebSet" or "WebContact" array and returns one element by
''' position. For example, a stored value "A§B§C" gives Name "A" and Title "B". The positions must
''' match the order in which the fields are saved in the Sysset column.
''' </summary>
Public Class WebSet
    Public Shared ReadOnly Property Name() As String
        Get
            Dim x As Object = BLL.WebCache.Sys.Read("WebSet")
            Return x(0)
        End Get
    End Property
    Public Shared ReadOnly Property Title() As String
        Get
            Dim x As Object = BLL.WebCache.Sys.Read("WebSet")
            Return x(1)
        End Get
    End Property
    Public Shared ReadOnly Property Description() As String
        Get
            Dim x As Object = BLL.WebCache.Sys.Read("WebSet")
            Return x(2)
        End Get
    End Property
    Public Shared ReadOnly Property Keywords() As String
        Get
            Dim x As Object = BLL.WebCache.Sys.Read("WebSet")
            Return x(3)
        End Get
    End Property
    Public Shared ReadOnly Property LocalName() As String
        Get
            Dim x As Object = BLL.WebCache.Sys.Read("WebSet")
            Return x(4)
        End Get
    End Property
    Public Shared ReadOnly Property Logo() As String
        Get
            Dim x As Object = BLL.WebCache.Sys.Read("WebSet")
            Return x(6)
        End Get
    End Property
    Public Shared ReadOnly Property Url() As String
        Get
            Dim x As Object = BLL.WebCache.Sys.Read("WebSet")
            Return x(7)
        End Get
    End Property
    Public Shared ReadOnly Property ICP() As String
        Get
            Dim x As Object = BLL.WebCache.Sys.Read("WebSet")
            Return x(8)
        End Get
    End Property
    Public Shared ReadOnly Property BonusUnits() As String
        Get
            Dim x As Object = BLL.WebCache.Sys.Read("WebSet")
            Return x(14)
        End Get
    End Property
    Public Shared ReadOnly Property BonusName() As String
        Get
            Dim x As Object = BLL.WebCache.Sys.Read("WebSet")
            Return x(15)
        End Get
    End Property
    Public Shared ReadOnly Property BonusMinWithdraw() As Integer
        Get
            Dim x As Object = BLL.WebCache.Sys.Read("WebSet")
            ' Val parses only the leading numeric part, and a non-numeric value yields 0. The
            ' resulting Double is rounded to Integer on return, so "12.7" becomes 13.
            Return Val(x(16))
        End Get
    End Property
    Public Shared ReadOnly Property Email() As String
        Get
            ' Contact fields come from a separate "WebContact" setting, which has its own index
            ' order.
            Dim x As Object = BLL.WebCache.Sys.Read("WebContact")
            Return x(0)
        End Get
    End Property
    Public Shared ReadOnly Property Tel() As String
        Get
            Dim x As Object = BLL.WebCache.Sys.Read("WebContact")
            Return x(1)
        End Get
    End Property
    Public Shared ReadOnly Property QQ() As String
        Get
            Dim x As Object = BLL.WebCache.Sys.Read("WebContact")
            Return x(2)
        End Get
    End Property
    Public Shared ReadOnly Property Address() As String
        Get
            Dim x As Object = BLL.WebCache.Sys.Read("WebContact")
            Return x(3)
        End Get
    End Property
    Public Shared ReadOnly Property MapbarKey() As String
        Get
            Dim x As Object = BLL.WebCache.Sys.Read("WebSet")
            Return x(24)
        End Get
    End Property
End Class

Namespace WebCache
    Public Class Template
        ''' <summary>
        ''' Returns the folder of the template row marked t_default=1. The template table itself
        ''' comes from the category cache.
        ''' </summary>
        Public Shared Function Folder() As String
            Dim Key As String = ConfigurationManager.AppSettings("TECacheName") & "_template_folder"
            ' When no row is marked default, nothing is cached and Nothing is returned. The lookup
            ' then repeats on every call, but it only filters the already cached table.
            If HttpContext.Current.Cache(Key) Is Nothing Then
                Dim odata As DataTable = Category.Read("Template")
                Dim drs() As DataRow = odata.Select("t_default=1")
                If drs.Length > 0 Then
                    HttpContext.Current.Cache(Key) = drs(0)("t_folder")
                End If
                drs = Nothing
                odata = Nothing
            End If
            Return HttpContext.Current.Cache(Key)
        End Function
    End Class

    ''' <summary>
    ''' 处理分类缓存
    ''' </summary>
    Public Class Category
        ''' <summary>
        ''' 读取指定分类表
        ''' </summary>
        ''' <param name="CategoryName">分类名称</param>
        Public Shared Function Read(ByVal CategoryName As String) As DataTable
            ' Lowercasing makes the cache key and the Select Case match regardless of the caller's
            ' casing. Update lowercases the same way, so removal hits the same key.
            CategoryName = LCase(CategoryName)
            Dim Key As String = ConfigurationManager.AppSettings("TECacheName") & "_category_" & CategoryName
            If HttpContext.Current.Cache(Key) Is Nothing Then
                Dim _Sql As String
                Select Case CategoryName
                    Case "helpcategory"
                        ' Several categories share the othercategory table and differ only by
                        ' T_Type. Each name maps to one type number.
                        _Sql = "Select * From [" & TablePrefix & "othercategory] Where T_Type=1 Order By T_OrderId"
                    Case "linetopics"
                        _Sql = "Select * From [" & TablePrefix & "othercategory] Where T_Type=0 Order By T_OrderId"
                    Case "hotelimpression"
                        _Sql = "Select * From [" & TablePrefix & "othercategory] Where T_Type=2 Order By T_OrderId"
                    Case "scenerycategory"
                        _Sql = "Select * From [" & TablePrefix & "othercategory] Where T_Type=3 Order By T_OrderId"
                    Case "sceneryimpression"
                        _Sql = "Select * From [" & TablePrefix & "othercategory] Where T_Type=4 Order By T_OrderId"
                    Case "sceneryfitcrowd"
                        _Sql = "Select * From [" & TablePrefix & "othercategory] Where T_Type=5 Order By T_OrderId"
                    Case "scenerylevel"
                        _Sql = "Select * From [" & TablePrefix & "othercategory] Where T_Type=6 Order By T_OrderId"
                    Case "lineimpression"
                        _Sql = "Select * From [" & TablePrefix & "othercategory] Where T_Type=7 Order By T_OrderId"
                    Case "about"
                        ' The About columns are aliased to T_ names so callers can treat them like
                        ' other category rows.
                        _Sql = "Select A_id as T_ID,A_Pid As T_Pid,A_Title As T_Name,A_Url As T_Url From [" & TablePrefix & "About] Order By A_OrderId,A_ID"
                    Case "textlink"
                        _Sql = "Select L_ID,L_Name,L_Url From [" & TablePrefix & "Link] Where L_Type=0 Order By L_OrderId"
                    Case "piclink"
                        _Sql = "Select L_ID,L_Name,L_Url,L_Logo From [" & TablePrefix & "Link] Where L_Type=1 Order By L_OrderId"
                    Case "template"
                        _Sql = "Select * From [" & TablePrefix & "Template] "
                    Case "adtext"
                        _Sql = "Select A_ID,A_OrderId,A_Text,A_Url,A_Description From [" & TablePrefix & "AD] Where A_Type=0 Order By A_OrderId"
                    Case "adpic"
                        _Sql = "Select A_ID,A_OrderId,A_Text as A_Pic,A_Url,A_RanNum,A_Description From [" & TablePrefix & "AD] Where A_Type=1 Order By A_OrderId"
                    Case "adcode"
                        _Sql = "Select A_ID,A_OrderId,A_Text,A_Description From [" & TablePrefix & "AD] Where A_Type=2 Order By A_OrderId"
                    Case Else
                        ' Any other name is taken as a table name after the prefix, with "]"
                        ' doubled to stay inside the brackets. For example, "Area" reads
                        ' "[<prefix>area]" ordered by T_OrderId.
                        _Sql = "Select * From [" & TablePrefix & Replace(CategoryName, "]", "]]") & "] Order By T_OrderId"
                End Select
                ' Only the first result table is cached. It stays until removed, because the Cache
                ' indexer adds no expiration.
                HttpContext.Current.Cache(Key) = DbHelper.ExecuteDataset(_Sql).Tables(0)
            End If
            Return HttpContext.Current.Cache(Key)
        End Function
        ''' <summary>
        ''' 更新指定分类缓存
        ''' </summary>
        ''' <param name="CategoryName">分类名称</param>
        Public Shared Sub Update(ByVal CategoryName As String)
            ' The entry is removed first so that the following Read reloads from the database
            ' rather than returning stale rows.
            HttpContext.Current.Cache.Remove(ConfigurationManager.AppSettings("TECacheName") & "_category_" & CategoryName.ToLower)
            Dim odata As DataTable
            Dim Str As New StringBuilder
            Str.Append("<?xml version=""1.0"" encoding=""utf-8"" standalone=""yes""?><x>")
            odata = Read(CategoryName)
            ' Each row becomes one <t/> element whose attributes are the lowercased column names.
            ' For example, a row with T_ID=3 and T_Name="Sea" yields <t t_id="3" t_name="Sea" />.
            For i As Integer = 0 To odata.Rows.Count - 1
                Str.Append("<t ")
                For ii As Integer = 0 To odata.Columns.Count - 1
                    Str.Append(odata.Columns(ii).ColumnName.ToLower).Append("=""")
                    ' DBNull values report VarType Null. They produce an empty attribute instead
                    ' of being converted.
                    If VarType(odata.Rows(i)(ii)).ToString() <> "Null" Then
                        ' "&nbsp;" is turned into a plain space before XML escaping. Escaping
                        ' first would make it "&amp;nbsp;".
                        Str.Append(System.Security.SecurityElement.Escape(Replace(odata.Rows(i)(ii).ToString, "&nbsp;", " ")))
                    End If
                    Str.Append(""" ")
                Next
                Str.Append("/>")
            Next
            Str.Append("</x>")
            odata = Nothing
            ' The file name uses CategoryName as passed, not lowercased, so callers' casing
            ' decides the file written.
            WriteFile("Sys/Resource/Cache/" & CategoryName & ".xml", Str.ToString)
            Str = Nothing
        End Sub
    End Class


    Public Class Sys
        ''' <summary>
        ''' 读取系统设置
        ''' </summary>
        ''' <param name="Name">项目名称</param>
        ''' <returns>项目值</returns>
        Public Shared Function Read(ByVal Name As String) As Object
            ' Names are lowercased for the cache key and the list check. SQL column names in
            ' brackets are matched without regard to case.
            Name = LCase(Name)
            Dim Key As String = ConfigurationManager.AppSettings("TECacheName") & "_sys_" & Name
            ' Names in this list hold several fields joined by "§" and are cached as string
            ' arrays. All other names are cached as a single string.
            Dim StringList As String = ",webset,regset,webcontact,hotelreviews,sceneryreviews,linereviews,upset,"
            If HttpContext.Current.Cache(Key) Is Nothing Then
                Dim ItemValue As String
                ' The value is read from the column S_<name>, and ExecuteScalar takes the first
                ' row. Convert.ToString turns a null or DBNull result into an empty string, which
                ' still counts as a cached value.
                ItemValue = Convert.ToString(DbHelper.ExecuteScalar(CommandType.Text, "Select [S_" & Replace(Name, "]", "]]") & "] From [" & TablePrefix & "Sysset]"))
                ' Surrounding the name with commas forces a whole-entry match. For example, "set"
                ' does not match inside ",webset,".
                If InStr(StringList, "," & Name & ",") > 0 Then
                    HttpContext.Current.Cache(Key) = Split(ItemValue, "§")
                Else
                    HttpContext.Current.Cache(Key) = ItemValue
                End If
            End If
            Return HttpContext.Current.Cache(Key)
        End Function

        ''' <summary>
        ''' 修改系统设置
        ''' </summary>
        ''' <param name="Name">项目名称</param>
        ''' <param name="Str">项目值</param>
        Public Shared Sub Write(ByVal Name As String, ByVal Str As String)
            ' The update has no WHERE clause, so it sets the column in every Sysset row. Single
            ' quotes are doubled to keep the value inside the SQL literal.
            DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "Sysset] Set [S_" & Replace(Name, "]", "]]") & "]='" & Replace(Str, "'", "''") & "'")
            ' The key is lowercased to match the key that Read built. Removing it after the update
            ' makes the next Read fetch the new value.
            HttpContext.Current.Cache.Remove(ConfigurationManager.AppSettings("TECacheName") & "_sys_" & LCase(Name))
        End Sub

    End Class

    Public Class NewOrder
        ''' <summary>
        ''' 酒店订单
        ''' </summary>
        Public Shared Function Hotel() As DataTable
            Dim Key As String = ConfigurationManager.AppSettings("TECacheName") & "_hotelneworder"
            If HttpContext.Current.Cache(Key) Is Nothing Then
                ' Takes the ten newest hotel orders by O_Id with O_Mark other than 1. The inner
                ' joins drop any order whose user, hotel or room row is missing.
                Dim dtDs As DataTable = DbHelper.ExecuteDataset(CommandType.Text, "select Top 10 * From [" & TablePrefix & "HotelOrder] INNER JOIN [" & TablePrefix & "User] ON O_UserID=U_ID INNER JOIN [" & TablePrefix & "Hotel] ON O_HotelID=H_ID INNER JOIN [" & TablePrefix & "Room] ON O_RoomID=R_ID Where O_Mark<>1 Order By O_Id Desc").Tables(0)
                HttpContext.Current.Cache(Key) = dtDs
            End If
            Return HttpContext.Current.Cache(Key)
        End Function
        ''' <summary>
        ''' 线路订单
        ''' </summary>
        Public Shared Function Line() As DataTable
            Dim Key As String = ConfigurationManager.AppSettings("TECacheName") & "_lineneworder"
            If HttpContext.Current.Cache(Key) Is Nothing Then
                ' Same pattern for line orders, joined with their user and line.
                Dim dtDs As DataTable = DbHelper.ExecuteDataset(CommandType.Text, "select Top 10 * From [" & TablePrefix & "LineOrder] INNER JOIN [" & TablePrefix & "User] ON O_UserID=U_ID INNER JOIN [" & TablePrefix & "Line] ON O_LineID=L_ID Where O_Mark<>1 Order By O_Id Desc").Tables(0)
                HttpContext.Current.Cache(Key) = dtDs
            End If
            Return HttpContext.Current.Cache(Key)
        End Function
        ''' <summary>
        ''' 景点订单
        ''' </summary>
        Public Shared Function Scenery() As DataTable
            Dim Key As String = ConfigurationManager.AppSettings("TECacheName") & "_sceneryneworder"
            If HttpContext.Current.Cache(Key) Is Nothing Then
                ' Scenery orders are joined with both the scenery and the ticket rows. An order
                ' lacking either is left out of the ten.
                Dim dtDs As DataTable = DbHelper.ExecuteDataset(CommandType.Text, "select Top 10 * From [" & TablePrefix & "SceneryOrder] INNER JOIN [" & TablePrefix & "User] ON O_UserID=U_ID INNER JOIN [" & TablePrefix & "Scenery] ON O_SceneryID=S_ID INNER JOIN [" & TablePrefix & "Tickets] ON O_TicketsID=T_ID Where O_Mark<>1 Order By O_Id Desc").Tables(0)
                HttpContext.Current.Cache(Key) = dtDs
            End If
            Return HttpContext.Current.Cache(Key)
        End Function

    End Class

End Namespace
