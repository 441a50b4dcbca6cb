Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web
Imports System.Web.UI.WebControls
Imports BrisaVia.DbHelpers

''' <summary>
''' Shared data-access helpers for rows of the prefixed Line table and the rows tied to them. Each
''' method builds its SQL text by concatenation and runs it through DbHelper, and the class holds no
''' state between calls.
''' </summary>
Public Class LineData

    '≤ÈøÁ∆Û“µœÍœ∏
    Public Shared Function GetData(ByVal ThisID As Int32, Optional ByVal ReturnFields As String = "") As DataTable
        ' An empty ReturnFields selects every column; any other value is used as the column list
        ' exactly as given. The first table of the result is returned, and it has no rows when no
        ' line has ThisID.
        If ReturnFields = "" Then
            ReturnFields = "*"
        End If
        Return DbHelper.ExecuteDataset("SELECT " & ReturnFields & " FROM [" & TablePrefix & "Line] WHERE L_ID=" & ThisID).Tables(0)
    End Function
    '¼”»Î–¬¬√”Œœ‡µ»–≈œ¢
    Public Shared Function Add(ByVal L_Name As String, ByVal L_CategoryId As Int32, ByVal L_CategoryPath As String, ByVal L_TopicsId As String, ByVal L_Price As Integer, ByVal L_ChildrenPrice As Integer, ByVal L_StartDate As String, ByVal L_SpecialPrice As String, ByVal L_Traffic As String, ByVal L_EarlyBird As String, ByVal L_TravelDays As Integer, ByVal L_Text As String, ByVal L_SpecialServices As String, ByVal L_BookNotes As String, ByVal L_Reminder As String, ByVal L_FeeIncludes As String, ByVal L_FeeNoIncludes As String, ByVal L_OptionalActivities As String, ByVal L_Shop As String, ByVal L_TJ As Integer, ByVal L_RanNum As String, ByVal L_Bonus As Short, ByVal L_ChildrenBonus As Short, ByVal L_RackRate As UShort, ByVal L_OrderID As Integer) As Integer
        ' Num is handed to DbHelper.ExecuteNonQuery and returned unchanged, so its value is
        ' whatever that helper sets.
        Dim Num As Integer
        ' Text arguments are quoted and passed through SqlText, while numeric arguments are placed
        ' unquoted. The column list and the values list must stay in the same order. L_RanNum is
        ' written only here, and Del later reads it back to clean up uploads.
        DbHelper.ExecuteNonQuery(Num, "Insert into [" & TablePrefix & "Line] (L_Name,L_CategoryId,L_CategoryPath,L_TopicsId,L_Price,L_ChildrenPrice,L_StartDate,L_SpecialPrice,L_Traffic,L_EarlyBird,L_TravelDays,L_Text,L_SpecialServices,L_BookNotes,L_Reminder,L_FeeIncludes,L_FeeNoIncludes,L_OptionalActivities,L_Shop,L_TJ,L_RanNum,L_Bonus,L_ChildrenBonus,L_RackRate,L_OrderID) values ('" & SqlText(L_Name) & "'," & L_CategoryId & ",'" & SqlText(L_CategoryPath) & "','" & SqlText(L_TopicsId) & "'," & L_Price & "," & L_ChildrenPrice & ",'" & SqlText(L_StartDate) & "','" & SqlText(L_SpecialPrice) & "','" & SqlText(L_Traffic) & "','" & SqlText(L_EarlyBird) & "'," & L_TravelDays & ",'" & SqlText(L_Text) & "','" & SqlText(L_SpecialServices) & "','" & SqlText(L_BookNotes) & "','" & SqlText(L_Reminder) & "','" & SqlText(L_FeeIncludes) & "','" & SqlText(L_FeeNoIncludes) & "','" & SqlText(L_OptionalActivities) & "','" & SqlText(L_Shop) & "'," & L_TJ & ",'" & SqlText(L_RanNum) & "'," & L_Bonus & "," & L_ChildrenBonus & "," & L_RackRate & "," & L_OrderID & ")")
        Return Num
    End Function

    ''' <summary>
    ''' Doubles each single quote so a value stays inside its SQL literal; for example O'Neil
    ''' becomes O''Neil. Nothing becomes an empty string, which is stored as ''.
    ''' </summary>
    Private Shared Function SqlText(ByVal Value As String) As String
        If Value Is Nothing Then
            Return ""
        End If
        Return Value.Replace("'", "''")
    End Function
    '∏¸–¬œ‡¥”Œœ‡µ»–≈œ¢
    Public Shared Function UpDate(ByVal ThisID As Int32, ByVal L_Name As String, ByVal L_CategoryId As Int32, ByVal L_CategoryPath As String, ByVal L_TopicsId As String, ByVal L_Price As Integer, ByVal L_ChildrenPrice As Integer, ByVal L_StartDate As String, ByVal L_SpecialPrice As String, ByVal L_Traffic As String, ByVal L_EarlyBird As String, ByVal L_TravelDays As Integer, ByVal L_Text As String, ByVal L_SpecialServices As String, ByVal L_BookNotes As String, ByVal L_Reminder As String, ByVal L_FeeIncludes As String, ByVal L_FeeNoIncludes As String, ByVal L_OptionalActivities As String, ByVal L_Shop As String, ByVal L_TJ As Integer, ByVal L_Bonus As Short, ByVal L_ChildrenBonus As Short, ByVal L_RackRate As UShort, ByVal L_OrderID As Integer) As Integer
        ' Sets the same columns as Add except L_RanNum, which keeps its stored value. The result
        ' of ExecuteNonQuery is returned as is.
        Return DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "Line] Set L_Name='" & SqlText(L_Name) & "',L_CategoryId=" & L_CategoryId & ",L_CategoryPath='" & SqlText(L_CategoryPath) & "',L_TopicsId='" & SqlText(L_TopicsId) & "',L_Price=" & L_Price & ",L_ChildrenPrice=" & L_ChildrenPrice & ",L_StartDate='" & SqlText(L_StartDate) & "',L_SpecialPrice='" & SqlText(L_SpecialPrice) & "',L_Traffic='" & SqlText(L_Traffic) & "',L_EarlyBird='" & SqlText(L_EarlyBird) & "',L_TravelDays=" & L_TravelDays & ",L_Text='" & SqlText(L_Text) & "',L_SpecialServices='" & SqlText(L_SpecialServices) & "',L_BookNotes='" & SqlText(L_BookNotes) & "',L_Reminder='" & SqlText(L_Reminder) & "',L_FeeIncludes='" & SqlText(L_FeeIncludes) & "',L_FeeNoIncludes='" & SqlText(L_FeeNoIncludes) & "',L_OptionalActivities='" & SqlText(L_OptionalActivities) & "',L_Shop='" & SqlText(L_Shop) & "',L_TJ=" & L_TJ & ",L_Bonus=" & L_Bonus & ",L_ChildrenBonus=" & L_ChildrenBonus & ",L_RackRate=" & L_RackRate & ",L_OrderId=" & L_OrderID & " Where L_ID=" & ThisID)
    End Function

    'ø’º‰ç÷»æ
    Public Shared Sub Del(ByVal LID As String)
        Dim Reader As SqlDataReader
        Dim SplitStr As String()
        ' Spaces are removed, the text is split on commas, and each piece goes through Val, which
        ' reads leading digits. Only ids above zero are kept and joined back with commas. For
        ' example, "3, x,7" yields ",3,7".
        SplitStr = Split(LID.Replace(" ", ""), ",")
        LID = ""
        For i As Integer = 0 To UBound(SplitStr)
            Dim thisid As Integer = Val(SplitStr(i))
            If (thisid > 0) Then
                LID &= "," & thisid
            End If
        Next
        SplitStr = Nothing
        ' No valid id means nothing is read or deleted.
        If LID = "" Then
            Exit Sub
        End If
        ' Drops the leading comma, so ",3,7" becomes "3,7" for the IN lists below.
        LID = Mid(LID, 2)

        'µ•–ﬁ∏ƒ °œ¬µƒœÍœ∏º∞œÍœ∏—˘∫ÕœÍœ∏Õº∆¨
        Reader = DbHelper.ExecuteReader(CommandType.Text, "Select L_RanNum From [" & TablePrefix & "Line] Where L_ID In (" & LID & ")")
        Do While Reader.Read
            Upload.RanNumDel(Reader("L_RanNum").ToString)
        Loop
        Reader.Close()

            '…æ≥˝…œ¥¡œÍœ∏Õº∆¨ÕºÕ¨ ±…æ≥˝…œ¥¡øÚ ”∆µŒƒº˛
            Dim P_Pic As String
            ' Each stored picture path is mapped under UpFolder to a disk path and deleted if
            ' present. J from 0 to 10 gives Chr(97) through Chr(107), the letters a to k, so
            ' FormatPic is asked for eleven variant names per picture.
            Reader = DbHelper.ExecuteReader(CommandType.Text, "Select P_Pic From [" & TablePrefix & "LinePic] Where P_L_ID In (" & LID & ")")
            Do While Reader.Read
                P_Pic = HttpContext.Current.Server.MapPath(UpFolder & Reader("P_Pic").ToString)
                If System.IO.File.Exists(P_Pic) Then
                    System.IO.File.Delete(P_Pic)
                End If
                For J As Short = 0 To 10
                    If System.IO.File.Exists(FormatPic(P_Pic, Chr(97 + J))) Then
                        System.IO.File.Delete(FormatPic(P_Pic, Chr(97 + J)))
                    End If
                Next
            Loop
            Reader.Close()
            ' The LinePic rows are removed only after the reader has listed their files. Favorites
            ' and Questions are limited to type 2 rows that point at these line ids.
            DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "LinePic] Where P_L_ID In (" & LID & ")") 'Õº∆¨
            DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "Favorites] Where F_Type=2 And F_Adid in (" & LID & ")") '“ÚºÒ
            DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "LineOrder] Where O_LineID in (" & LID & ")") '∂©µ•
            DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "Line] Where L_ID in (" & LID & ")") '‘≠ ºªÿ“µœÍœ∏
            DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "Questions] Where Q_Type=2 And Q_Adid in (" & LID & ")") '¥Û¥Ø¥Ó≤‚ ‘”Œªπ”–a¥Û∂¨≥ˆ
        End Sub
        'ª∆Γ“≤Ω” ’ÕÍ PHP«¶  ’ÕÍ Ω” Œ™
        ' ¥ËÁ  Ω” ,»Á(Live) ’ÕÍ  ™⁄Ê °¢ Δ°¢¶°¢∑—¶°¢±¶¶°,(Folk) ’ÕÍ  ÿ§µ◊®,
        ' Δ¿ ’ÕÍ Ω” Œ™
        Public Shared Function Count(Optional ByVal WhereStr As String = "") As Integer
            ' WhereStr is appended after " Where " exactly as given; when it is empty, every line
            ' is counted.
            If WhereStr <> "" Then
                WhereStr = " Where " & WhereStr
            End If
            Return Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select Count(L_ID) From [" & TablePrefix & "Line]" & WhereStr))
        End Function

End Class
