Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Configuration
Imports System.Web
Imports BrisaVia.DbHelpers

''' <summary>
''' 线路订单管理类
''' </summary>
Public Class LineOrder
    Public Shared Function Add(ByVal ThisId As Integer) As Integer
        If Member.CheckLogin() = 0 Then Return 0
        ' IDENT_CURRENT gives the last identity value issued for the LineOrder table, even if rows
        ' were deleted. Once it passes 20, a message is written and the response is ended, so
        ' nothing below runs for this request.
        If Val(DbHelper.ExecuteScalar(CommandType.Text, "SELECT IDENT_CURRENT('" & TablePrefix & "LineOrder')")) > 20 Then
            HttpContext.Current.Response.Write("已达免费版订单数量上限!")
            HttpContext.Current.Response.End()
        End If
        Dim StartDate As Date, m_Contact, m_SpecialPrice As String
        Dim m_bonusCount, m_feesCount As Integer, GroupCount As UShort
        Dim m_childrenbonus, m_bonus, m_childrenprice, m_price, m_adult, m_children As UShort
        Dim tmpST, tmpSD, m_Visitor As String
        Dim PriceMatch As MatchCollection

        ' Every text field goes through FilterStr before it is used. Only o_text passes True, so
        ' it is the one field filtered differently.
        tmpSD = FilterStr(HttpContext.Current.Request.Form("o_date"), False)
        m_Contact = FilterStr(HttpContext.Current.Request.Form("o_contact"), False)
        Dim contactMobile As String = FilterStr(HttpContext.Current.Request.Form("o_mobile"), False)
        Dim contactEmail As String = FilterStr(HttpContext.Current.Request.Form("o_email"), False)
        Dim m_Text As String = FilterStr(HttpContext.Current.Request.Form("o_text"), True)
        ' A missing o_children or o_adult field gives 0 from Val, so a form without o_adult fails
        ' the adult check below.
        m_children = Val(HttpContext.Current.Request.Form("o_children"))
        m_adult = Val(HttpContext.Current.Request.Form("o_adult"))

        ' The date must parse and be at least one whole day after today. Tomorrow gives a DateDiff
        ' of 1 and passes; today gives 0 and is rejected. The contact, mobile, optional email and
        ' at least one adult are checked only when the date passes.
        If IsDate(tmpSD) Then
            If DateDiff(DateInterval.Day, Today, CType(tmpSD, Date)) >= 1 Then
                '以下分别为联系人、手机、邮箱、出游人数
                If ReTest(m_Contact, "realname") AndAlso ReTest(contactMobile, "mobile") AndAlso (contactEmail = "" OrElse ReTest(contactEmail, "email")) AndAlso m_adult >= 1 Then GoTo StartAddOrder
            End If
        End If
        ' Six True/False flags, pipe-separated, in the same order as the checks above. A same-day
        ' date with valid contacts gives "False|True|False|False|False|False". The method still
        ' returns 0.
        Dim ErrStr As String = (Not IsDate(tmpSD)) & "|" & (IsDate(tmpSD) AndAlso DateDiff(DateInterval.Day, Today, CType(tmpSD, Date)) < 1) & "|" & (Not ReTest(m_Contact, "realname")) & "|" & (Not ReTest(contactMobile, "mobile")) & "|" & ((contactEmail <> "") AndAlso (Not ReTest(contactEmail, "email"))) & "|" & (m_adult < 1)
        Return 0

StartAddOrder:
        m_Visitor = "" '临时出游人信息
        ' Travellers are read as fields suffixed 1 to children+adult. Each one adds
        ' "|name,sex,idcard" to m_Visitor; the leading pipe is cut by Mid at insert time. Example:
        ' "|A,男,123|B,女," is stored as "A,男,123|B,女,".
        For i As Integer = 1 To m_children + m_adult
            '依次为名字、性别、证件类型、证件号码
            tmpST = FilterStr(HttpContext.Current.Request.Form("o_realname_" & i), False)
            ' Exit Function here, and at the ID card check, returns the Integer default 0, the
            ' same result as the other rejections.
            If ReTest(tmpST, "realname") = False Then Exit Function
            m_Visitor &= "|" & tmpST
            tmpST = FilterStr(HttpContext.Current.Request.Form("o_sex_" & i), False)
            ' Any value other than 男 is stored as 女.
            If tmpST <> "男" Then tmpST = "女"
            m_Visitor &= "," & tmpST
            tmpST = Val(HttpContext.Current.Request.Form("o_ischildren_" & i)).ToString
            ' o_ischildren of 0 marks an adult, whose ID card must pass CheckIDCard. Any other
            ' value stores an empty ID.
            If tmpST = "0" Then
                tmpST = FilterStr(HttpContext.Current.Request.Form("o_idcard_" & i), False)
                If CheckIDCard(tmpST) = False Then Exit Function
            Else
                tmpST = ""
            End If
            m_Visitor &= "," & tmpST
        Next

        StartDate = CDate(tmpSD)
        Dim ldt As DataTable = LineData.GetData(ThisId, "L_SpecialPrice,L_StartDate,L_Price,L_ChildrenPrice,L_Bonus,L_ChildrenBonus")
        ' An unknown line id rejects the order before any price is read.
        If ldt.Rows.Count = 0 Then
            ldt.Clear()
            Return 0
        End If
        m_SpecialPrice = ldt.Rows(0)("L_SpecialPrice")
        Dim m_Schedule As String = ldt.Rows(0)("L_StartDate")
        m_price = CType(ldt.Rows(0)("L_Price"), UShort)
        m_childrenprice = CType(ldt.Rows(0)("L_ChildrenPrice"), UShort)
        m_bonus = CType(ldt.Rows(0)("L_Bonus"), UShort)
        m_childrenbonus = CType(ldt.Rows(0)("L_ChildrenBonus"), UShort)
        ldt.Clear()

        ' Any schedule other than this literal must match one of three formats, and GroupCount
        ' records which one matched. A schedule matching none of them puts no limit on the date.
        If m_Schedule <> "天天发团" Then
            If ReTest(m_Schedule & ",", "^(((0?[1-9])|(1[0-2]))-((0?[1-9])|([0-2][0-9])|(3[0-1])),)+$") Then
                ' Leading zeros are stripped so the text matches the unpadded Month-Day built
                ' below. For example, ",05-01," becomes ",5-01," and then ",5-1,".
                tmpST = Replace(Replace("," & m_Schedule & ",", ",0", ","), "-0", "-")
                If InStr(tmpST, "," & StartDate.Month & "-" & StartDate.Day & ",") = 0 Then Return 0
                GroupCount = 1
            ElseIf ReTest(m_Schedule & ",", "^([一二三四五六日],)+$") Then
                Dim DayArr() As String = {"日", "一", "二", "三", "四", "五", "六"}
                ' DayOfWeek is 0 for Sunday, so the array starts with 日. A Wednesday (3) must find
                ' 三 in the schedule.
                If InStr(m_Schedule, DayArr(StartDate.DayOfWeek)) = 0 Then Return 0
                GroupCount = 2
            ElseIf ReTest(m_Schedule & ",", "^(((0?[1-9])|([0-2][0-9])|(3[01])),)+$") Then
                ' Day-of-month lists are compared as comma-delimited day numbers without removing
                ' zeros.
                If InStr("," & m_Schedule & ",", "," & StartDate.Day & ",") = 0 Then Return 0
                GroupCount = 3
            End If
        End If

        ' Special prices are pipe-separated "M-D:adult:child" entries, with optional leading
        ' zeros. Group 4 is the adult price and group 5 is the child price. With "5-1:300:150", an
        ' order for 1 May gets prices 300 and 150. The surrounding pipes stop "1-" from matching
        ' inside "11-".
        PriceMatch = Regex.Matches("|" & m_SpecialPrice & "|", "(\|)(0?)" & StartDate.Month & "-(0?)" & StartDate.Day & "\:([0-9]+)\:([0-9]+)(\|)", RegexOptions.IgnoreCase)
        If PriceMatch.Count > 0 Then
            m_price = Val(PriceMatch(0).Groups(4).Value)
            m_childrenprice = Val(PriceMatch(0).Groups(5).Value)
        End If
        ' A zero adult price, whether from the line or a special entry, rejects the order.
        If m_price = 0 Then Return 0

        ' CInt makes the multiplication run in Integer rather than UShort. Example: 2 adults at
        ' 300 plus 1 child at 150 gives 750. Bonuses add up the same way.
        m_feesCount = CInt(m_price) * m_adult
        m_bonusCount = CInt(m_bonus) * m_adult
        If m_children > 0 Then
            m_feesCount += CInt(m_childrenprice) * m_children
            m_bonusCount += CInt(m_childrenbonus) * m_children
        End If
        '检查通过,开始执行数据库操作
        GetSession("UserID")

        DbHelper.ExecuteNonQuery(ThisId, "Insert into [" & TablePrefix & "LineOrder] (O_LineID,O_UserId,O_StartDate,o_adult,o_children,o_contact,O_Mobile,O_Email,o_text,o_visitor,O_FeesCount,O_BonusCount) values (" & ThisId & "," & GetSession("UserID") & ",'" & tmpSD & "'," & m_adult & "," & m_children & ",'" & m_Contact & "','" & contactMobile & "','" & contactEmail & "','" & m_Text & "','" & Mid(m_Visitor, 2) & "'," & m_feesCount & "," & m_bonusCount & ")")
        ' The order number is "L", then today's date as yyMMdd, then ThisId.
        DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "LineOrder] Set O_Number='L" & Today.ToString("yyMMdd") & ThisId & "' Where O_ID=" & ThisId)
        Return ThisId
    End Function

    ''' <summary>
    ''' Where is raw SQL condition text without the keyword. An empty Where counts every order.
    ''' </summary>
    Public Shared Function Count(Optional ByVal Where As String = "") As Integer
        If Where <> "" Then Where = " Where " & Where
        Return Convert.ToInt32(DbHelper.ExecuteScalar(CommandType.Text, "Select Count(O_ID) From [" & TablePrefix & "LineOrder] " & Where))
    End Function
    ''' <summary>
    ''' The join to Line lets ReturnFields mix O_ and L_ columns. An empty list selects every column
    ''' of both tables.
    ''' </summary>
    Public Shared Function GetData(ByVal OId As Integer, Optional ByVal ReturnFields As String = "") As DataTable
        If ReturnFields = "" Then ReturnFields = "*"
        Return DbHelper.ExecuteDataset("SELECT " & ReturnFields & " FROM [" & TablePrefix & "LineOrder] INNER JOIN [" & TablePrefix & "Line] ON O_LineID=L_ID WHERE O_ID=" & OId).Tables(0)
    End Function

    ''' <summary>
    ''' Only an existing order with O_Mark 0 that belongs to UserId can be cancelled; it is then set
    ''' to mark 1. Single quotes in the reason are doubled before it is embedded in the SQL.
    ''' </summary>
    Public Shared Function UserCancel(ByVal UserId As Integer, ByVal OId As Integer, ByVal CancelReason As String) As Boolean
        Dim O_dt As DataTable = GetData(OId, "O_Mark,O_UserId")
        If O_dt.Rows.Count = 0 OrElse O_dt.Rows(0)("O_Mark") <> 0 OrElse O_dt.Rows(0)("O_UserId") <> UserId Then
            O_dt.Clear()
            Return False
        End If
        O_dt.Clear()
        DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "LineOrder] Set O_Mark=1,O_CancelReason='" & Replace(CancelReason, "'", "''") & "' Where O_Id=" & OId)
        ' If the cancelled order is in the cached new-order list, that cache entry is dropped.
        If WebCache.NewOrder.Line.Select("O_ID=" & OId).Length > 0 Then HttpContext.Current.Cache.Remove(ConfigurationManager.AppSettings("TECacheName") & "_lineneworder")
        Return True
    End Function

    ''' <summary>
    ''' The old mark is read before the write so the cache step can tell whether the mark changed. A
    ''' Mark outside 0 to 5 returns False without writing.
    ''' </summary>
    Public Shared Function UpDate(ByVal OId As Integer, ByVal Mark As Integer, Optional ByVal CancelReason As String = Nothing) As Boolean
        Dim OldMark As UShort = Val(DbHelper.ExecuteScalar(CommandType.Text, "Select O_Mark From [" & TablePrefix & "LineOrder] Where O_ID=" & OId))
        Dim Sql As String = "UpDate [" & TablePrefix & "LineOrder] Set O_Mark=" & Mark
        If Mark > 5 OrElse Mark < 0 Then Return False
        ' A cancel reason is stored only together with Mark 1, and only when one is given.
        If Mark = 1 AndAlso CancelReason IsNot Nothing Then Sql &= ",O_CancelReason='" & Replace(CancelReason, "'", "''") & "'"
        DbHelper.ExecuteNonQuery(Sql & " Where O_Id=" & OId)
        If OldMark <> Mark Then
            If Mark = 1 Then
                If WebCache.NewOrder.Line.Select("O_ID=" & OId).Length > 0 Then HttpContext.Current.Cache.Remove(ConfigurationManager.AppSettings("TECacheName") & "_lineneworder")
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' OID is a comma-separated id list with spaces removed; each id is parsed with Val. Ids with
    ''' no order row are skipped.
    ''' </summary>
    Public Shared Sub Del(ByVal OID As String)
        Dim Reader As SqlDataReader
        Dim O_dt As DataTable
        Dim DelIds As String
        Dim IdArr() As String = Split(OID.Replace(" ", ""), ",")
        Dim PicIds As String = ""
        Dim UpdateSql As String = ""
        DelIds = ""
        Dim ThisOId As Integer
        For i As Integer = 0 To UBound(IdArr)
            ThisOId = Val(IdArr(i))
            O_dt = DbHelper.ExecuteDataset("Select O_ID,O_LineID,O_R_Count,O_Mark From [" & TablePrefix & "LineOrder] Where O_ID=" & ThisOId).Tables(0)
            If O_dt.Rows.Count > 0 Then
                DelIds &= "," & ThisOId
                ' For orders with O_R_Count above 0, pictures with P_Mark 1 are reassigned to user
                ' 1. Those with P_Mark 0 are gathered and removed through LinePic.Del.
                If O_dt.Rows(0)("O_R_Count") > 0 Then
                    PicIds = ""
                    DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "LinePic] Set P_UserId=1 Where P_Mark=1 And P_O_Id=" & ThisOId)
                    Reader = DbHelper.ExecuteReader(CommandType.Text, "Select P_ID From [" & TablePrefix & "LinePic] Where P_Mark=0 And P_O_Id=" & ThisOId)
                    While Reader.Read()
                        PicIds &= "," & Reader("P_ID")
                    End While
                    Reader.Close()
                    If PicIds <> "" Then LinePic.Del(PicIds.Substring(1))
                    ' For orders with mark 5, the line's review total is decremented, plus one
                    ' bucket. O_R_Count at or above position 9 of the LineReviews setting lowers
                    ' L_HaoPing; otherwise at or above position 10 lowers L_ZhongPing; anything
                    ' lower lowers L_ChaPing.
                    If O_dt.Rows(0)("O_Mark") = 5 Then
                        UpdateSql = "L_Reviewss=L_Reviewss-1"
                        If O_dt.Rows(0)("O_R_Count") >= Val(WebCache.Sys.Read("LineReviews")(9)) Then
                            UpdateSql &= ",L_HaoPing=L_HaoPing-1"
                        ElseIf O_dt.Rows(0)("O_R_Count") >= Val(WebCache.Sys.Read("LineReviews")(10)) Then
                            UpdateSql &= ",L_ZhongPing=L_ZhongPing-1"
                        Else
                            UpdateSql &= ",L_ChaPing=L_ChaPing-1"
                        End If
                        DbHelper.ExecuteNonQuery("UpDate [" & TablePrefix & "Line] Set " & UpdateSql & " Where L_ID=" & O_dt.Rows(0)("O_LineID"))
                    End If
                End If
                O_dt.Clear()
                DbHelper.ExecuteNonQuery("Delete From [" & TablePrefix & "LineOrder] Where O_ID=" & ThisOId)
            Else
                O_dt.Clear()
            End If
        Next
        ' The new-order cache is cleared once, after the loop, if any deleted id appears in it.
        If DelIds <> "" AndAlso WebCache.NewOrder.Line.Select("O_ID In (" & DelIds.Substring(1) & ")").Length > 0 Then
            HttpContext.Current.Cache.Remove(ConfigurationManager.AppSettings("TECacheName") & "_lineneworder")
        End If
        IdArr = Nothing
    End Sub

End Class
