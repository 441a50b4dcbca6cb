Imports System.Web

Public Class FeedBack

    ''' <summary>
    ''' 添加意见反馈
    ''' </summary>
    Public Shared Function Add() As String
        Dim Type As String = StringExt.FilterStr(HttpContext.Current.Request.Form("F_Type"), False)
        Dim Text As String = StringExt.FilterStr(HttpContext.Current.Request.Form("F_Text"), False)
        Dim Contact As String = StringExt.FilterStr(HttpContext.Current.Request.Form("F_Contact"), False)
        ' All three fields are required. A blank one returns the error text, while an empty return
        ' string means the feedback was stored.
        If Type = "" OrElse Text = "" OrElse Contact = "" Then Return "非法提交"
        ' Every value passes through SqlLiteral, which doubles single quotes, so it's is written
        ' as it''s inside the quoted literal.
        DbHelpers.DbHelper.ExecuteNonQuery("Insert into [" + StringExt.TablePrefix + "FeedBack] (F_Type,F_Text,F_Contact,F_IP) values ('" & SqlLiteral(Type) & "','" & SqlLiteral(Text) & "','" & SqlLiteral(Contact) & "','" & SqlLiteral(StringExt.GetIP) & "')")
        Return ""
    End Function

    ''' <summary>
    ''' 获取IP地址上次反馈日期
    ''' </summary>
    Public Shared Function IPGetLastDate() As String
        ' The newest row for this IP is the one with the highest F_ID. With no earlier feedback,
        ' the fixed date "2000-1-1" is returned instead of an empty string.
        Dim str As String = Convert.ToString(DbHelpers.DbHelper.ExecuteScalar(CommandType.Text, "Select Top 1 F_Date From [" & StringExt.TablePrefix & "FeedBack] Where F_Ip='" & SqlLiteral(StringExt.GetIP()) & "' Order By F_ID Desc"))
        If str = "" Then str = "2000-1-1"
        Return str
    End Function


    ''' <summary>
    ''' 删除意见反馈
    ''' </summary>
    Public Shared Sub Del()
        Dim IDs() As String = Split(StringExt.FilterStr(HttpContext.Current.Request.QueryString("F_ID"), False).Replace(" ", ""), ",")
        Dim ID As Integer
        Dim DataSql As New Text.StringBuilder
        Dim Sql As String
        For i As Integer = 0 To UBound(IDs)
            ID = Val(IDs(i))
            ' Only IDs above 0 are kept, so parts that Val turns into 0 are dropped. If none
            ' remain, no delete is run.
            If ID > 0 Then
                DataSql.Append(",").Append(ID)
            End If
        Next
        IDs = Nothing
        If DataSql.ToString <> "" Then
            ' Removes the leading comma added before the first ID.
            DataSql.Remove(0, 1)
            Sql = "Delete From [" & StringExt.TablePrefix & "FeedBack] Where F_ID In (" & DataSql.ToString & ")"
            DbHelpers.DbHelper.ExecuteNonQuery(Sql)
        End If
        DataSql = Nothing
    End Sub

    ''' <summary>
    ''' 获取留言总数
    ''' </summary>
    ''' <param name="WhereStr">SQL条件串(不含WHERE)</param>
    Public Shared Function Count(Optional ByVal WhereStr As String = "") As Integer
        ' WhereStr is appended unchanged after " Where ", so it must be a complete condition
        ' without the keyword. An empty WhereStr counts every row.
        If WhereStr <> "" Then WhereStr = " Where " & WhereStr
        Return Convert.ToInt32(DbHelpers.DbHelper.ExecuteScalar(Data.CommandType.Text, "Select Count(F_ID) From [" & StringExt.TablePrefix & "FeedBack]" & WhereStr))
    End Function

    Private Shared Function SqlLiteral(ByVal value As String) As String
        Return Convert.ToString(value).Replace("'", "''")
    End Function

End Class
