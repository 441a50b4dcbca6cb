Imports System.Data.SqlClient
Imports System.Web
Imports BrisaVia.DbHelpers.DbHelper

Public Class HotelData
    ''' <summary>
    ''' An empty ReturnFields selects every column. The returned table has no rows when ThisID
    ''' matches no hotel.
    ''' </summary>
    Public Shared Function GetData(ByVal ThisID As Integer, Optional ByVal ReturnFields As String = "") As DataTable
        If ReturnFields = "" Then
            ReturnFields = "*"
        End If
        Return ExecuteDataset("SELECT " & ReturnFields & " FROM [" & StringExt.TablePrefix & "Hotel] WHERE H_ID=" & ThisID).Tables(0)
    End Function

    ''' <summary>
    ''' Inserts one Hotel row from the arguments in column order and returns what ThisID holds after
    ''' the ExecuteNonQuery overload that receives it. Only H_Text has its single quotes doubled.
    ''' H_RanNum is written only here, because UpDate never changes it. Unlike the Help add, no
    ''' Upload calls are made.
    ''' </summary>
    Public Shared Function Add(ByVal H_Name As String, ByVal H_CityId As Integer, ByVal H_CategoryId As Integer, ByVal H_BrandId As Integer, ByVal H_BrandName As String, ByVal H_Text As String, ByVal H_OpeningDate As String, ByVal H_Add As String, ByVal H_Nid As String, ByVal H_Traffic As String, ByVal H_Environment As String, ByVal H_Distance As String, ByVal H_ContactWay As String, ByVal H_Prompt As String, ByVal H_SupportCards As String, ByVal H_AdditionalServices As String, ByVal H_Restaurants As Integer, ByVal H_Swimming As Integer, ByVal H_Fitness As Integer, ByVal H_Airbus As Integer, ByVal H_Internet As Integer, ByVal H_Parking As Integer, ByVal H_ServicesProject As String, ByVal H_CateringServices As String, ByVal H_Entertainment As String, ByVal H_Facility As String, ByVal H_Tj As Integer, ByVal H_RanNum As String, ByVal H_Video As String, ByVal H_OrderId As Integer) As Integer
        Dim ThisID As Integer
        ExecuteNonQuery(ThisID, "Insert into [" & StringExt.TablePrefix & "Hotel] (H_Name,H_CityId,H_CategoryId,H_BrandId,H_BrandName,H_Text,H_OpeningDate,H_Add,H_Nid,H_Traffic,H_Environment,H_Distance,H_ContactWay,H_Prompt,H_SupportCards,H_AdditionalServices,H_Restaurants,H_Swimming,H_Fitness,H_Airbus,H_Internet,H_Parking,H_ServicesProject,H_CateringServices,H_Entertainment,H_Facility,H_Tj,H_RanNum,H_Video,H_OrderId) values ('" & H_Name & "'," & H_CityId & "," & H_CategoryId & "," & H_BrandId & ",'" & H_BrandName & "','" & Replace(H_Text, "'", "''") & "','" & H_OpeningDate & "','" & H_Add & "','" & H_Nid & "','" & H_Traffic & "','" & H_Environment & "','" & H_Distance & "','" & H_ContactWay & "','" & H_Prompt & "','" & H_SupportCards & "','" & H_AdditionalServices & "','" & H_Restaurants & "','" & H_Swimming & "','" & H_Fitness & "','" & H_Airbus & "','" & H_Internet & "','" & H_Parking & "','" & H_ServicesProject & "','" & H_CateringServices & "','" & H_Entertainment & "','" & H_Facility & "'," & H_Tj & ",'" & H_RanNum & "','" & H_Video & "'," & H_OrderId & ")")
        Return ThisID
    End Function

    ''' <summary>
    ''' Overwrites every column that Add writes except H_RanNum, matching the row by H_ID. It
    ''' returns the ExecuteNonQuery result.
    ''' </summary>
    Public Shared Function UpDate(ByVal ThisID As Integer, ByVal H_Name As String, ByVal H_CityId As Integer, ByVal H_CategoryId As Integer, ByVal H_BrandId As Integer, ByVal H_BrandName As String, ByVal H_Text As String, ByVal H_OpeningDate As String, ByVal H_Add As String, ByVal H_Nid As String, ByVal H_Traffic As String, ByVal H_Environment As String, ByVal H_Distance As String, ByVal H_ContactWay As String, ByVal H_Prompt As String, ByVal H_SupportCards As String, ByVal H_AdditionalServices As String, ByVal H_Restaurants As Integer, ByVal H_Swimming As Integer, ByVal H_Fitness As Integer, ByVal H_Airbus As Integer, ByVal H_Internet As Integer, ByVal H_Parking As Integer, ByVal H_ServicesProject As String, ByVal H_CateringServices As String, ByVal H_Entertainment As String, ByVal H_Facility As String, ByVal H_Tj As Integer, ByVal H_Video As String, ByVal H_OrderId As Integer) As Integer
        Return ExecuteNonQuery("UpDate [" & StringExt.TablePrefix & "Hotel] Set H_Name='" & H_Name & "',H_CityId=" & H_CityId & ",H_CategoryId=" & H_CategoryId & ",H_BrandId=" & H_BrandId & ",H_BrandName='" & H_BrandName & "',H_Text='" & Replace(H_Text, "'", "''") & "',H_OpeningDate='" & H_OpeningDate & "',H_Add='" & H_Add & "',H_Nid='" & H_Nid & "',H_Traffic='" & H_Traffic & "',H_Environment='" & H_Environment & "',H_Distance='" & H_Distance & "',H_ContactWay='" & H_ContactWay & "',H_Prompt='" & H_Prompt & "',H_SupportCards='" & H_SupportCards & "',H_AdditionalServices='" & H_AdditionalServices & "',H_Restaurants=" & H_Restaurants & ",H_Swimming=" & H_Swimming & ",H_Fitness=" & H_Fitness & ",H_Airbus=" & H_Airbus & ", H_Internet=" & H_Internet & ", H_Parking=" & H_Parking & ",H_ServicesProject='" & H_ServicesProject & "',H_CateringServices='" & H_CateringServices & "',H_Entertainment='" & H_Entertainment & "',H_Facility='" & H_Facility & "',H_Tj=" & H_Tj & ",H_Video='" & H_Video & "',H_OrderId=" & H_OrderId & " Where H_ID=" & ThisID)
    End Function

    ''' <summary>
    ''' WhereStr is a raw SQL condition appended after Where. An empty string counts all hotels.
    ''' </summary>
    Public Shared Function Count(Optional ByVal WhereStr As String = "") As Integer
        If WhereStr <> "" Then
            WhereStr = " Where " & WhereStr
        End If
        Return Convert.ToInt32(ExecuteScalar(CommandType.Text, "Select Count(H_ID) From [" & StringExt.TablePrefix & "Hotel]" & WhereStr))
    End Function

    Public Shared Sub Del(ByVal HID As String)
        ' HID is rebuilt as a list of positive IDs only: " 3, a,12" gives ",3,12", and
        ' Substring(1) leaves "3,12". Entries that Val reads as 0 are dropped, so input with no
        ' valid entry deletes nothing.
        Dim ArrId As String() = Split(HID.Replace(" ", ""), ",")
        HID = ""
        Dim ThisID As Integer
        For i As Integer = 0 To UBound(ArrId)
            ThisID = Val(ArrId(i))
            If ThisID > 0 Then
                HID &= "," & ThisID
            End If
        Next
        ArrId = Nothing
        If HID <> "" Then
            HID = HID.Substring(1)
            Dim Pic As String
            Dim dr As SqlDataReader
            ' Picture names must be read before the HotelPic rows are removed below, since those
            ' rows are the only record of which files to delete from disk.
            dr = ExecuteReader(CommandType.Text, "Select P_Pic From [" & StringExt.TablePrefix & "HotelPic] Where P_H_Id in (" & HID & ")")
            While dr.Read()
                ' Each stored P_Pic is mapped to a physical path under StringExt.UpFolder. The
                ' base file is deleted only when it exists, so a file already gone is passed over.
                Pic = HttpContext.Current.Server.MapPath(StringExt.UpFolder & dr("P_Pic").ToString())
                If System.IO.File.Exists(Pic) Then
                    System.IO.File.Delete(Pic)
                End If
                ' Chr(97 + i) for i from 0 to 10 gives the letters a through k. Each letter is
                ' passed with the path to StringExt.FormatPic, and any existing file at the
                ' resulting path is deleted too.
                For i As Int16 = 0 To 10
                    If System.IO.File.Exists(StringExt.FormatPic(Pic, Chr(97 + i))) Then
                        System.IO.File.Delete(StringExt.FormatPic(Pic, Chr(97 + i)))
                    End If
                Next
            End While
            dr.Close()
            Dim RanNumArr As String
            ' Each hotel's H_RanNum goes to Upload.RanNumDel while the Hotel rows still exist. The
            ' first reader is closed before this one opens.
            dr = ExecuteReader(CommandType.Text, "Select H_RanNum From [" & StringExt.TablePrefix & "Hotel] Where H_ID in (" & HID & ")")
            While dr.Read
                RanNumArr = CType(dr("H_RanNum"), String)
                Upload.RanNumDel(RanNumArr)
            End While
            dr.Close()
            ' Rows for the same ID list are removed from HotelPic, hotel favorites (F_Type=0),
            ' HotelOrder, Hotel, hotel questions (Q_Type=0) and Room. Each table gets its own
            ' separate statement.
            ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "HotelPic] Where P_H_Id in (" & HID & ")")
            ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "Favorites] Where F_Type=0 And F_Adid in (" & HID & ")") '删除收藏
            ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "HotelOrder] Where O_HotelID in (" & HID & ")")
            ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "Hotel] Where H_ID in (" & HID & ")")
            ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "Questions] Where Q_Type=0 And Q_Adid in (" & HID & ")")
            ExecuteNonQuery("Delete From [" & StringExt.TablePrefix & "Room] Where R_HotelID in (" & HID & ")")
        End If
    End Sub
End Class
