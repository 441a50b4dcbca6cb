Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports BrisaVia.DbHelpers

''' <summary>
''' Shared data access for the prefixed BonusDetails table, keyed by B_ID.
''' </summary>
Public Class BonusData


    ''' <summary>
    ''' 获取一条奖金明细的数据
    ''' </summary>
    ''' <param name="ThisID"></param>
    ''' <param name="ReturnFields"></param>
    ''' <returns></returns>
    Public Shared Function GetData(ByVal ThisID As Integer, Optional ByVal ReturnFields As String = "") As DataTable
        If ReturnFields = "" Then ReturnFields = "*"
        Return DbHelper.ExecuteDataset("SELECT " & ReturnFields & " FROM [" & StringExt.TablePrefix & "BonusDetails] WHERE B_ID=" & ThisID).Tables(0)
    End Function

	''' <summary>
	''' 获取奖金明细总数
	''' </summary>
	''' <returns>奖金明细的总数</returns>
	Public Shared Function Count(Optional ByVal WhereStr As String = "") As Integer
		' WhereStr is a raw SQL condition; an empty string counts every detail row.
		If WhereStr <> "" Then WhereStr = " Where " & WhereStr
		Return Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select Count(B_ID) From [" & StringExt.TablePrefix & "BonusDetails]" & WhereStr))
    End Function

    ''' <summary>
    ''' 删除奖金明细
    ''' </summary>
    ''' <param name="BID">奖金明细ID组[1,2,3]</param>
    Public Shared Sub Del(ByVal BID As String)
        ' The input is normalised into an IN list. For example, "1, x,3" loses its spaces, "x"
        ' gives Val 0 and is dropped, and ",1,3" becomes "1,3" after the leading comma is cut. If
        ' no positive ID remains, no query runs.
        Dim BIDArr As String() = Split(BID.Replace(" ", ""), ",")
        Dim DelBID As Integer
        BID = ""
        For i As Integer = 0 To UBound(BIDArr)
            DelBID = CInt(Val(BIDArr(i)))
            If DelBID > 0 Then BID &= "," & DelBID
        Next
        BIDArr = Nothing
        If BID <> "" Then
            BID = BID.Substring(1)
            DbHelper.ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "BonusDetails] Where B_ID in (" & BID & ")")

        End If
    End Sub
End Class
