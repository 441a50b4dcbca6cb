Imports System.Data.SqlClient
Imports BrisaVia.DbHelpers.DbHelper


Public Class HelpData
    ''' <summary>
    ''' The returned table is empty when no Help row has this H_ID. ReturnFields goes into the
    ''' SELECT list as given, for example "H_Title,H_Url".
    ''' </summary>
    Public Shared Function GetData(ByVal ThisID As Integer, Optional ByVal ReturnFields As String = "") As DataTable
        If ReturnFields = "" Then
            ReturnFields = "*"
        End If
        Return ExecuteDataset("SELECT " & ReturnFields & " FROM [" & StringExt.TablePrefix & "Help] WHERE H_ID=" & ThisID).Tables(0)
    End Function

    Public Shared Function Add(ByVal H_Title As String, ByVal H_CategoryId As Integer, ByVal H_Url As String, ByVal H_Text As String, ByVal H_OrderId As Integer, ByVal H_RanNum As String) As Integer
        ' The Upload calls on H_Text and H_RanNum run before the insert, so they take effect
        ' whatever the insert then does.
        Upload.UpdateUp(Upload.Extraction(H_RanNum, H_Text), H_RanNum)
        ' This starts at 0 and is handed to the ExecuteNonQuery overload below. Whatever it holds
        ' afterwards is the return value.
        Dim ThisID As Integer
        ExecuteNonQuery(ThisID, "Insert into [" & StringExt.TablePrefix & "Help] (H_Title,H_CategoryId,H_Url,H_Text,H_OrderId,H_RanNum) values ('" & H_Title & "'," & H_CategoryId & ",'" & H_Url & "','" & H_Text.Replace("'", "''") & "'," & H_OrderId & ",'" & H_RanNum & "')")
        Return ThisID
    End Function

    Public Shared Sub UpDate(ByVal ThisID As Integer, ByVal H_Title As String, ByVal H_CategoryId As Integer, ByVal H_Url As String, ByVal H_Text As String, ByVal H_OrderId As Integer)
        ' Convert.ToString turns both a missing row (Nothing) and a database null into an empty
        ' string.
        Dim RanNum As String = Convert.ToString(ExecuteScalar(CommandType.Text, "Select H_RanNum From [" & StringExt.TablePrefix & "Help] Where H_ID=" & ThisID))
        ' With no stored H_RanNum the whole update is skipped, and the caller gets no signal of
        ' it.
        If RanNum = "" Then
            Exit Sub
        Else
            Upload.UpdateUp(Upload.Extraction(RanNum, H_Text), RanNum)
        End If
        ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Help] Set H_Title='" & H_Title & "',H_CategoryId=" & H_CategoryId & ",H_Url='" & H_Url & "',H_Text='" & H_Text.Replace("'", "''") & "',H_OrderId=" & H_OrderId & " Where H_ID=" & ThisID)
    End Sub

    Public Shared Sub UpDateNameOrder()
        ' This takes the comma list in the posted H_ID field, with spaces removed. Each ID names
        ' its own posted fields: H_ID "4,9" reads H_Title_4, H_OrderID_4, H_Title_9 and
        ' H_OrderID_9.
        Dim ArrID As String() = Split(StringExt.FilterStr(System.Web.HttpContext.Current.Request.Form("H_ID"), False).Replace(" ", ""), ",")
        Dim Title As String
        Dim OrderId As Integer
        Dim ThisID As Integer
        For i As Integer = 0 To UBound(ArrID)
            ThisID = Val(ArrID(i))
            Title = StringExt.FilterStr(System.Web.HttpContext.Current.Request.Form("H_Title_" & ThisID), False).Replace("&nbsp;", "")
            OrderId = Val(System.Web.HttpContext.Current.Request.Form("H_OrderID_" & ThisID))
            ' IDs that Val reads as 0 or less are skipped, and so are titles left empty once
            ' &nbsp; is removed. A missing order value becomes 0.
            If ThisID > 0 AndAlso Title <> "" Then
                ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Help] Set H_Title='" & Title & "',H_OrderId=" & OrderId & " Where H_ID=" & ThisID)
            End If
        Next
        ArrID = Nothing
    End Sub

    Public Shared Sub Del(ByVal HID As String)
        ' This builds a list of positive IDs only: " 5, x,8" gives ",5,8", and Mid then drops the
        ' leading comma to leave "5,8".
        Dim ArrID As String() = Split(HID.Replace(" ", ""), ",")
        Dim DID As String = ""
        Dim ThisID As Integer
        For i As Integer = 0 To UBound(ArrID)
            ThisID = Val(ArrID(i))
            If ThisID > 0 Then
                DID &= "," & ThisID
            End If
        Next
        ArrID = Nothing
        If DID <> "" Then
            DID = Mid(DID, 2)
            Dim dr As SqlDataReader
            ' The H_RanNum values go to Upload.RanNumDel before the rows are deleted, because they
            ' cannot be read afterwards.
            dr = ExecuteReader(CommandType.Text, "Select H_RanNum From [" & StringExt.TablePrefix & "Help] Where H_ID In (" & DID & ")")
            While dr.Read()
                Upload.RanNumDel(dr("H_RanNum").ToString())
            End While
            dr.Close()
            ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "Help] Where H_ID In (" & DID & ")")
        End If
    End Sub

    ''' <summary>
    ''' WhereStr is a raw SQL condition without the Where keyword. An empty string counts every Help
    ''' row.
    ''' </summary>
    Public Shared Function Count(Optional ByVal WhereStr As String = "") As Integer
        If WhereStr <> "" Then
            WhereStr = " Where " & WhereStr
        End If
        Return Convert.ToInt32(ExecuteScalar(CommandType.Text, "Select Count(H_ID) From [" & StringExt.TablePrefix & "Help]" & WhereStr))
    End Function
End Class
