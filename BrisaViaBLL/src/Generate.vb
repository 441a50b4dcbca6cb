' Turns an HTML template containing brisavia tags into an ASP.NET .aspx page whose Page_Load
' builds the whole output in a StringBuilder. HtmlToAspx drives the process: it expands label
' includes and page-code tags, turns <% %> into code tags, lowercases tag names and moves import
' tags into page directives. It then walks the text, emitting literal text as Append calls and
' copying code blocks verbatim. Any other tag goes through ExeTag to Category, Pager, DataList, Ad
' or NewOrder, and the text they return is put back in front of the remaining template and parsed
' again. Each handler bumps the shared Variable counter so its generated locals get a unique
' suffix, and the counter keeps running across calls on the same instance until Dispose resets it.
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Public Class Generate

#Region "生成方法"

    ''' <summary>
    ''' 页面代码标签
    ''' </summary>
    ''' <param name="m"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function ReplacePageCode(ByVal m As Match) As String
        ' The tag name is lower-cased first, so every case label below is lower case and any
        ' parameter reaches PageCode in lower case too.
        Dim TagName As String = m.Groups(1).Value.ToLower
        Dim Param As String = ""
        Dim FuncName As String = ""
        Dim i As Integer
        ' Tags without a parameter are matched on the whole name. The returned code is wrapped in
        ' <% %> so that HtmlToAspx later turns it into a code block.
        Select Case TagName
            Case "userviewmessage"
                Return "<%" & PageCode.UserViewMessage() & "%>"
            Case "forgetpwd"
                Return "<%" & PageCode.ForgetPwd() & "%>"
            Case "reg"
                Return "<%" & PageCode.Reg() & "%>"
            Case "newsshow"
                Return "<%" & PageCode.NewsShow() & "%>"
            Case "hotelshow"
                Return "<%" & PageCode.HotelShow() & "%>"
            Case "hotelfavorites"
                Return "<%" & PageCode.HotelFavorites() & "%>"
            Case "hotelbooking"
                Return "<%" & PageCode.HotelBooking() & "%>"
            Case "hotelorderview"
                Return "<%" & PageCode.HotelOrderView() & "%>"
            Case "sceneryshow"
                Return "<%" & PageCode.SceneryShow() & "%>"
            Case "sceneryfavorites"
                Return "<%" & PageCode.SceneryFavorites() & "%>"
            Case "scenerybooking"
                Return "<%" & PageCode.SceneryBooking() & "%>"
            Case "sceneryorderview"
                Return "<%" & PageCode.SceneryOrderView() & "%>"
            Case "linefavorites"
                Return "<%" & PageCode.LineFavorites() & "%>"
            Case "linebooking"
                Return "<%" & PageCode.LineBooking() & "%>"
            Case "lineorderview"
                Return "<%" & PageCode.LineOrderView() & "%>"
        End Select

        '带参数的标签
        i = TagName.IndexOf("(")
        ' A name such as "newslist(20)" is split at the first "(". The parameter is everything
        ' after it minus the final character, which is taken to be ")": with length 12 and i = 8,
        ' Substring(9, 2) gives "20" and FuncName "newslist". Without "(", Param stays empty.
        If i <> -1 Then
            Param = TagName.Substring(i + 1, TagName.Length - 2 - i)
            FuncName = TagName.Substring(0, i)
        Else
            FuncName = TagName
        End If
        Select Case FuncName
            Case "usermessagelist"
                ' Val returns 0 for an empty or non-numeric parameter, so a tag written without a
                ' number still calls its method, with 0.
                Return "<%" & PageCode.UserMessageList(CInt(Val(Param))) & "%>"
            Case "newslist"
                Return "<%" & PageCode.NewsList(CInt(Val(Param))) & "%>"
            Case "newsreviews"
                Return "<%" & PageCode.NewsReviews(CInt(Val(Param))) & "%>"
            Case "userwithdrawlist"
                Return "<%" & PageCode.UserWithdrawList(CInt(Val(Param))) & "%>"
            Case "hotellist"
                Return "<%" & PageCode.HotelList(CInt(Val(Param))) & "%>"
            Case "hotelpic"
                Return "<%" & PageCode.HotelPic(CInt(Val(Param))) & "%>"
            Case "hotelreviews"
                Return "<%" & PageCode.HotelReviews(CInt(Val(Param))) & "%>"
            Case "userhotelorderlist"
                Return "<%" & PageCode.UserHotelOrderList(CInt(Val(Param))) & "%>"
            Case "userhotelreviewslist"
                Return "<%" & PageCode.UserHotelReviewsList(CInt(Val(Param))) & "%>"
            Case "userhotelreviews"
                ' The three user review tags pass the raw text parameter instead of a number.
                Return "<%" & PageCode.UserHotelReviews(Param) & "%>"
            Case "hotelquestions"
                Return "<%" & PageCode.HotelQuestions(CInt(Val(Param))) & "%>"
            Case "userhotelquestions"
                Return "<%" & PageCode.UserHotelQuestions(CInt(Val(Param))) & "%>"
            Case "userhotelfavorites"
                Return "<%" & PageCode.UserHotelFavorites(CInt(Val(Param))) & "%>"
            Case "scenerylist"
                Return "<%" & PageCode.SceneryList(CInt(Val(Param))) & "%>"
            Case "scenerypic"
                Return "<%" & PageCode.SceneryPic(CInt(Val(Param))) & "%>"
            Case "sceneryreviews"
                Return "<%" & PageCode.SceneryReviews(CInt(Val(Param))) & "%>"
            Case "usersceneryorderlist"
                Return "<%" & PageCode.UserSceneryOrderList(CInt(Val(Param))) & "%>"
            Case "usersceneryreviewslist"
                Return "<%" & PageCode.UserSceneryReviewsList(CInt(Val(Param))) & "%>"
            Case "usersceneryreviews"
                Return "<%" & PageCode.UserSceneryReviews(Param) & "%>"
            Case "sceneryquestions"
                Return "<%" & PageCode.SceneryQuestions(CInt(Val(Param))) & "%>"
            Case "usersceneryquestions"
                Return "<%" & PageCode.UserSceneryQuestions(CInt(Val(Param))) & "%>"
            Case "usersceneryfavorites"
                Return "<%" & PageCode.UserSceneryFavorites(CInt(Val(Param))) & "%>"
            Case "linelist"
                Return "<%" & PageCode.LineList(CInt(Val(Param))) & "%>"
            Case "linepic"
                Return "<%" & PageCode.LinePic(CInt(Val(Param))) & "%>"
            Case "linereviews"
                Return "<%" & PageCode.LineReviews(CInt(Val(Param))) & "%>"
            Case "userlineorderlist"
                Return "<%" & PageCode.UserLineOrderList(CInt(Val(Param))) & "%>"
            Case "userlinereviewslist"
                Return "<%" & PageCode.UserLineReviewsList(CInt(Val(Param))) & "%>"
            Case "userlinereviews"
                Return "<%" & PageCode.UserLineReviews(Param) & "%>"
            Case "linequestions"
                Return "<%" & PageCode.LineQuestions(CInt(Val(Param))) & "%>"
            Case "userlinequestions"
                Return "<%" & PageCode.UserLineQuestions(CInt(Val(Param))) & "%>"
            Case "userlinefavorites"
                Return "<%" & PageCode.UserLineFavorites(CInt(Val(Param))) & "%>"
            Case "bonusdetails"
                Return "<%" & PageCode.BonusDetails(CInt(Val(Param))) & "%>"
        End Select
        ' A name matched by neither switch yields an empty string, so the tag simply disappears
        ' from the generated page.
        Return ""
    End Function

    ''' <summary>
    ''' 生成.aspx
    ''' </summary>
    ''' <param name="FileName"></param>
    ''' <remarks></remarks>
    Public Sub HtmlToAspx(ByVal FileName As String)
        ' The template is read from Sys/Resource/Template with .html added. FileName may contain
        ' "/" segments, and these also decide the output folder below.
        Dim TagText As String = StringExt.ReadFile("Sys/Resource/Template/" & FileName & ".html")

        Dim n As Integer = 0
        ' Label includes may contain further mytag includes, so the replacement runs repeatedly.
        ' There is no early exit when nothing is left to replace: the loop always makes 11 passes.
        ' If a mytag still matches after the 11th pass, the labels are taken to include each other
        ' and the response is ended with an error message.
        Do While True
            TagText = Regex.Replace(TagText, "\<brisavia:mytag name\=""([^""]+)""\/\>", AddressOf ReplaceLabel, RegexOptions.IgnoreCase)
            n += 1
            If n > 10 Then
                If Regex.IsMatch(TagText, "\<brisavia:mytag name\=""([^""]+)""\/\>", RegexOptions.IgnoreCase) Then
                    HttpContext.Current.Response.Write(FileName & ".html 页自定义标签无限循环")
                    HttpContext.Current.Response.End()
                End If
                Exit Do
            End If
        Loop

        ' Page-code tags are replaced once, after label expansion, so a page-code tag written
        ' inside a label is picked up as well.
        TagText = Regex.Replace(TagText, "\<brisavia:pagecode name\=""([^""]+)""\/\>", AddressOf ReplacePageCode, RegexOptions.IgnoreCase)

        '防止代码冲突
        TagText = TagText.Replace(Chr(-24144), "{$chr(-24144)$}").Replace(Chr(-24143), "{$chr(-24143)$}")

        ' From here on, inline <% %> blocks from the template and the output of the page-code tags
        ' are both handled as brisavia code tags by the walk below.
        TagText = TagText.Replace("<%", "<brisavia:code>").Replace("%>", "</brisavia:code>")
        '检测目录是否存在
        Dim CreateFolder As String = HttpContext.Current.Server.MapPath(StringExt.WebPath)
        ' The first path segment is skipped and the last one is the file name, so only the middle
        ' segments become folders under the web root. For "a/b/c/page", UBound is 3 and the loop
        ' creates ...\b and then ...\b\c, while "a/page" creates none. This matches the write at
        ' the end, which also drops the first segment.
        Dim Strs() As String = Split(FileName, "/")
        Dim i As Integer = UBound(Strs)
        If i > 1 Then
            For n = 1 To i - 1
                CreateFolder &= "\" & Strs(n)
                If Not IO.Directory.Exists(CreateFolder) Then IO.Directory.CreateDirectory(CreateFolder)
            Next
        End If
        Erase Strs

        Dim AspxCode As New StringBuilder

        ' Every generated page imports the BLL namespace and the ADO.NET namespaces that the
        ' handlers' generated code uses for DataRow, DataTable and SqlDataReader.
        AspxCode.AppendLine("<%@ Page Language=""vb"" AutoEventWireup=""true"" %>")
        AspxCode.AppendLine("<%@ Import Namespace=""BrisaVia.BLL"" %>")
        AspxCode.AppendLine("<%@ Import Namespace=""System.data"" %>")
        AspxCode.AppendLine("<%@ Import Namespace=""System.data.SqlClient"" %>")

        '格式化
        TagText = Regex.Replace(TagText, "\<(\/?)brisavia:(\w+)([\s\>]?)", AddressOf FormatTag, RegexOptions.IgnoreCase)

        ' Each import tag becomes an @ Import directive ahead of the script block, and every copy
        ' of its exact text is removed from the body, so imports may sit anywhere in the template.
        For Each m As Match In Regex.Matches(TagText, "\<brisavia:import namespace\=""([^""]+)""\/\>", RegexOptions.IgnoreCase)
            AspxCode.AppendLine(Regex.Replace(m.Value, "\<brisavia:import namespace\=""([^""]+)""\/\>", "<%@ Import Namespace=""$1"" %>", RegexOptions.IgnoreCase))
            TagText = Replace(TagText, m.Value, "")
        Next
        ' The generated Page_Load calls CloseWeb first and then collects all output in
        ' BrisaViaStr, which is written once at the end.
        AspxCode.AppendLine("<script runat=""server"">")
        AspxCode.AppendLine("    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)")
        AspxCode.AppendLine("        CloseWeb()")
        AspxCode.AppendLine("        Dim BrisaViaStr As New StringBuilder")

        Dim startP As Integer = 0
        Dim endP As Integer = 0
        Dim endLine As Integer = 0
        Dim TagName As String = ""
        Dim Str1 As String = ""
        ' Each pass handles the text before the first remaining brisavia tag and then that tag.
        ' ExeTag's replacement text is put back in front of TagText, so the loop ends only when no
        ' tag is left or a tag has no ">".
        Do While True
            startP = 0
            startP = InStr(TagText, "<brisavia:")

            If startP > 0 Then
                ' The tag name ends at whichever comes first, the first space or the first ">".
                ' For "<brisavia:code>" at position 1, ">" is at 15, Left gives "<brisavia:code",
                ' and Mid from 11, just past the ten characters of "<brisavia:", gives "code".
                i = InStr(startP, TagText, " ")
                endLine = InStr(startP, TagText, ">")
                If endLine < i OrElse i = 0 Then
                    i = endLine
                End If
                TagName = Mid(Left(TagText, i - 1), startP + 10)
                Str1 = Left(TagText, startP - 1)
                ' TagText now starts at the tag itself, so every position found later in this pass
                ' counts from the tag's "<" at 1.
                TagText = Mid(TagText, startP)
                If Str1 <> "" Then
                    ' The literal text is emitted line by line, and blank or whitespace-only lines
                    ' are dropped. Every line except the last gets AppendLine; the last gets
                    ' Append because it runs on into the tag on the same output line.
                    Strs = Split(Str1, vbCrLf)
                    endLine = UBound(Strs)
                    For n = 0 To endLine
                        If Strs(n).Trim <> "" Then
                            If endLine = n Then
                                Str1 = "Append"
                            Else
                                Str1 = "AppendLine"
                            End If
                            ' A line that is exactly one {$expr$} is emitted as the expression
                            ' itself, with no literal around it, so "{$Title$}" becomes
                            ' BrisaViaStr.Append(Title). The search for "{$" starts at position 2,
                            ' so it finds only a second opener, and a second opener forces the
                            ' literal path.
                            If Strs(n).StartsWith("{$") AndAlso Strs(n).EndsWith("$}") AndAlso InStr(2, Strs(n), "{$") = 0 Then
                                AspxCode.AppendLine("        BrisaViaStr." & Str1 & "(" & Mid(Strs(n), 3, Len(Strs(n)) - 4) & ")")
                            Else
                                ' Quotes are doubled to fit inside a VB string literal.
                                ' "</script>" is split into two concatenated pieces so it cannot
                                ' close the generated server script block early.
                                Strs(n) = Strs(n).Replace("""", """""").Replace("</script>", "</"" & ""script>")
                                ' Each {$expr$} closes the literal, splices in the expression and
                                ' reopens it. For example, <a href="{$Url$}"> becomes
                                ' BrisaViaStr.AppendLine("<a href=""" & Url & """>").
                                Strs(n) = Regex.Replace(Strs(n), "\{\$([^$]+)\$\}", AddressOf SpliceVariable)
                                AspxCode.AppendLine("        BrisaViaStr." & Str1 & "(""" & Strs(n) & """)")
                            End If
                        End If
                    Next
                    Erase Strs
                End If
                ' If the tag has no ">" at all, the walk stops here, and the unterminated tag and
                ' everything after it are not emitted.
                endP = InStr(TagText, ">")
                If endP = 0 Then Exit Do '结束
                ' A tag that does not end in "/>" is paired, so its matching close tag must be
                ' found while skipping closes that belong to nested tags of the same name.
                If Mid(TagText, endP - 1, 1) <> "/" Then
                    endP = 0
                    i = 1
                    ' endP steps through each close tag, and i steps through each opener after the
                    ' outer one, whose search starts at position 2. While the next opener lies
                    ' before the current close, that close belongs to an inner tag and the search
                    ' moves on. For <x><x>..</x>..</x>, the inner opener precedes the first close,
                    ' so the second close is taken.
                    Do While True
                        endP = InStr(endP + 1, TagText, "</brisavia:" & TagName & ">")
                        If endP <> 0 Then
                            ' Openers written with attributes ("name ") are searched whenever one
                            ' exists after i. Otherwise the bare "name>" form is used.
                            If InStr(i + 1, TagText, "<brisavia:" & TagName & " ") = 0 Then
                                i = InStr(i + 1, TagText, "<brisavia:" & TagName & ">")
                            Else
                                i = InStr(i + 1, TagText, "<brisavia:" & TagName & " ")
                            End If
                            If i <> 0 AndAlso i <= endP Then
                                Continue Do
                            End If
                        End If
                        Exit Do
                    Loop
                    ' endP pointed at the start of the close tag. Adding the 11 characters of
                    ' "</brisavia:" plus the name lands on its ">", so Left(TagText, endP) is the
                    ' whole element. For a self-closing tag, endP already sits on the ">" of "/>".
                    endP = endP + 11 + Len(TagName)
                End If
                '解析标签
                If TagName = "code" Then
                    Str1 = Left(TagText, endP)
                    ' "<brisavia:code>" is 15 characters and "</brisavia:code>" is 16, so Mid from
                    ' 16 with length Len - 31 is exactly the body. Each of its lines is copied
                    ' into Page_Load unchanged.
                    Strs = Split(Mid(Str1, 16, Len(Str1) - 31), vbCrLf)
                    For n = 0 To UBound(Strs)
                        AspxCode.AppendLine("        " & Strs(n))
                    Next
                    Erase Strs
                    TagText = Mid(TagText, endP + 1)
                Else
                    ' The handler's output is not emitted directly. It is put back in front of the
                    ' rest, so its code blocks, its literal text and any nested tags restored from
                    ' placeholders are handled by later passes.
                    TagText = ExeTag(TagName, Left(TagText, endP)) & Mid(TagText, endP + 1)
                End If
            Else

                ' No brisavia tags remain, so what is left is plain text and is emitted the same
                ' way.
                If TagText = "" Then Exit Do
                Strs = Split(TagText, vbCrLf)

                endLine = UBound(Strs)
                For n = 0 To endLine
                    If Strs(n).Trim <> "" Then
                        If endLine = n Then
                            Str1 = "Append"
                        Else
                            Str1 = "AppendLine"
                        End If
                        If Strs(n).StartsWith("{$") AndAlso Strs(n).EndsWith("$}") AndAlso InStr(2, Strs(n), "{$") = 0 Then
                            AspxCode.AppendLine("        BrisaViaStr." & Str1 & "(" & Mid(Strs(n), 3, Len(Strs(n)) - 4) & ")")
                        Else
                            Strs(n) = Strs(n).Replace("""", """""").Replace("</script>", "</"" & ""script>")
                            Strs(n) = Regex.Replace(Strs(n), "\{\$([^$]+)\$\}", AddressOf SpliceVariable)
                            AspxCode.AppendLine("        BrisaViaStr." & Str1 & "(""" & Strs(n) & """)")
                        End If
                    End If
                Next
                Erase Strs
                Exit Do
            End If
        Loop

        ' Closes Page_Load, which writes the collected text to the response in one call and then
        ' releases the builder.
        AspxCode.AppendLine("        Response.Write(BrisaViaStr.ToString)")
        AspxCode.AppendLine("        BrisaViaStr = NoThing")
        AspxCode.AppendLine("   End Sub")
        AspxCode.AppendLine("</script>")

        Dim Str As String = AspxCode.ToString()
        AspxCode = Nothing
        ' SpliceVariable turns {$WebPath$} inside a literal into '" & WebPath & "'. This line
        ' swaps that exact text for the current StringExt.WebPath value, fixing the path into the
        ' page at generation time. A line that is only {$WebPath$} takes the direct-expression
        ' path and is not rewritten here; UpFolder is handled the same way.
        Str = Regex.Replace(Str, "\"" \& WebPath \& \""", StringExt.WebPath)
        Str = Regex.Replace(Str, "\"" \& UpFolder \& \""", StringExt.UpFolder)

        SyncLock New Object
            ' The output file name drops the first "/" segment of FileName and adds .aspx. A name
            ' without "/" is used whole, since InStr returns 0 and Mid then starts at 1.
            Call StringExt.WriteFile(Mid(FileName, InStr(FileName, "/") + 1) & ".aspx", Str)
        End SyncLock
        AspxCode = Nothing
    End Sub
#End Region
#Region "处理标签"
    Private TagArray() As String
    ''' <summary>
    ''' Counter shared by all tag handlers. Each handler increments it once and uses the value as a
    ''' suffix (Dr_3, S_3, PageID_3...), so several tags on one page declare distinct locals in the
    ''' same Page_Load.
    ''' </summary>
    Private Variable As Integer    '变量

    ''' <summary>
    ''' 处理TagText
    ''' </summary>
    ''' <param name="TagName"></param>
    ''' <param name="TagText"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function ExeTag(ByVal TagName As String, ByVal TagText As String)
        Dim startP As Integer, midP As Integer, endP As Integer, Tag1 As String, OpenTag As String
        Dim Tags As New ArrayList
        Dim i As Integer
        ' Only paired tags carry a body. A self-closing tag goes straight to its handler.
        If TagText.EndsWith("/>") = False Then
            '自定义标签
            startP = InStr(TagText, ">")
            If startP < 1 Then
                System.Web.HttpContext.Current.Response.Write(TagText & "错误")
                System.Web.HttpContext.Current.Response.End()
            End If
            OpenTag = Left(TagText, startP)
            ' The body lies between the opening tag's ">" and the close tag, which is 12
            ' characters plus the name long ("</brisavia:" is 11 and ">" is 1). For "<brisavia:ad
            ' x>BODY</brisavia:ad>", length 33 and startP 15, Mid(…, 16, 33 − 15 − 2 − 12 = 4)
            ' gives "BODY".
            TagText = Mid(TagText, startP + 1, Len(TagText) - startP - Len(TagName) - 12)
            startP = 0
            ' Each nested brisavia tag body is hidden behind a {TagArray(n)} placeholder. This
            ' keeps GetTagAttr on the outer tag from picking up the <item>, <header> or similar
            ' elements of an inner tag.
            Do While True
                startP = InStr(startP + 1, TagText, "<brisavia:")
                If startP = 0 Then Exit Do
                ' The inner tag's name is taken up to the first space after its "<brisavia:".
                midP = InStr(startP, TagText, " ")
                Tag1 = Mid(Left(TagText, midP - 1), startP + 10)
                startP = InStr(startP, TagText, ">")
                If startP = 0 Then Exit Do
                ' Self-closing inner tags stay in place because they have no body to hide. For a
                ' paired one, endP tracks later openers of the same name, and the first close with
                ' no opener before it is the match. Everything between the inner opener's ">" and
                ' that close is stored and replaced by {TagArray(n)}.
                If Mid(TagText, startP - 1, 1) <> "/" Then
                    '非单标签
                    endP = startP
                    Do While True
                        midP = InStr(midP + 1, TagText, "</brisavia:" & Tag1 & ">")
                        If midP = 0 Then Exit Do
                        endP = InStr(endP + 1, TagText, "<brisavia:" & Tag1 & " ")
                        If (endP = 0) OrElse (endP > midP) Then
                            Tags.Add(Mid(TagText, startP + 1, midP - startP - 1))
                            TagText = Left(TagText, startP) & "{TagArray(" & Tags.Count - 1 & ")}" & Mid(TagText, midP)
                            ' startP jumps to the inner close tag so the scan resumes after the
                            ' hidden body.
                            startP = InStr(startP, TagText, "</brisavia:" & Tag1 & ">")
                            Exit Do
                        End If
                    Loop
                End If
            Loop
            TagText = OpenTag & TagText & "</brisavia:" & TagName & ">"
        End If
        ' An unknown tag name is replaced by the literal text 错误标签, which then appears in the
        ' page.
        Select Case TagName
            Case "category"
                TagText = Category(TagText)
            Case "pager"
                TagText = Pager(TagText)
            Case "datalist"
                TagText = DataList(TagText)
            Case "ad"
                TagText = Ad(TagText)
            Case "neworder"
                TagText = NewOrder(TagText)
            Case Else
                TagText = "错误标签"
        End Select

        ' The hidden bodies are put back into the handler's output by index. The nested tags
        ' therefore come back intact and are processed when HtmlToAspx re-parses this text.
        If Tags.Count > 0 Then
            For i = 0 To Tags.Count - 1
                TagText = TagText.Replace("{TagArray(" & i & ")}", CStr(Tags(i)))
            Next
            Tags.Clear()
        End If
        Return TagText
    End Function

    ''' <summary>
    ''' 获取标签属性
    ''' </summary>
    ''' <param name="TagText"></param>
    ''' <param name="AttributeName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetTagAttr(ByVal TagText As String, ByVal AttributeName As String) As String
        Dim Strs As String
        Dim startP, endP As Integer
        Dim Match As Match
        AttributeName = AttributeName.ToLower
        ' Child element names such as <Item> or </ITEM> are rewritten in the lower case
        ' AttributeName was converted to, so the case-sensitive InStr searches below find them.
        TagText = Regex.Replace(TagText, "\<" & AttributeName & "\>", "<" & AttributeName & ">", RegexOptions.IgnoreCase)
        TagText = Regex.Replace(TagText, "\<\/" & AttributeName & "\>", "</" & AttributeName & ">", RegexOptions.IgnoreCase)
        Strs = ""
        '------解析带<item></item>标签----------
        startP = InStr(TagText, "<" & AttributeName & ">")
        ' A child element wins over an attribute of the same name. Its content runs from just
        ' after the first <name> to the last </name>, so the value may hold markup. If no close
        ' exists, the value becomes the name followed by 嵌套错误.
        If startP > 0 Then
            TagText = Mid(TagText, startP + 2 + Len(AttributeName))
            endP = InStrRev(TagText, "</" & AttributeName & ">")
            If endP = 0 Then
                Strs = AttributeName & "嵌套错误"
            Else
                Strs = Left(TagText, endP - 1)
            End If
        Else
            '-------不带<item></item>标签
            Dim OpenTag As String = Left(TagText, InStr(TagText, ">"))
            '替换{$chr(34)$}
            OpenTag = Regex.Replace(OpenTag, "\{\$([^$\n\r]+)\$\}", AddressOf PackVariable)
            ' Only the opening tag, up to its first ">", is searched, so a ">" in a value must be
            ' written as &gt;. Quotes inside {$ $} were swapped for a marker first, so they do not
            ' end the value early. The leading space keeps the match from hitting the end of a
            ' longer attribute name. An empty value does not match and yields "".
            Match = Regex.Match(OpenTag, " " & AttributeName & "\=""([^""]+)""", RegexOptions.IgnoreCase)
            If Match.Success Then
                Strs = Match.Groups(1).Value
                ' The &lt;, &gt; and &quot; entities are decoded, and the quote markers that
                ' PackVariable put inside {$ $} become quotes again.
                Strs = Strs.Replace("&lt;", "<").Replace("&gt;", ">").Replace("&quot;", """").Replace("<brisavia:Symbol/>", """")
            Else
                ' Only for item, a paired tag with neither form uses its whole inner content as
                ' the template, from the opening tag's ">" to the last "<", which starts the close
                ' tag. So "<brisavia:datalist sql=...>ROW</brisavia:datalist>" gives "ROW". Any
                ' other missing attribute returns "".
                If AttributeName = "item" Then
                    TagText = Mid(TagText, InStr(TagText, ">") + 1)
                    Strs = Left(TagText, InStrRev(TagText, "<") - 1)
                End If
            End If
        End If
        Return Strs
    End Function

    ''' <summary>
    ''' 字符串被解析
    ''' </summary>
    ''' <param name="Str"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GStr(ByVal Str As String) As String
        ' Builds a VB string expression from template text for use in generated code. Quotes are
        ' doubled first. Each {$expr$} is then wrapped in Variable markers with its own quotes
        ' restored, and CR and LF become chr(13) and chr(10) joins so the result stays on one
        ' line.
        Dim Str1 As String = Str.Replace("""", """""")
        Str1 = Regex.Replace(Str1, "\{\$([^$\n\r]+)\$\}", AddressOf MarkVariable)
        Str1 = Str1.Replace(vbCr, "<brisavia:Variable> & chr(13) & </brisavia:Variable>").Replace(vbLf, "<brisavia:Variable> & chr(10) & </brisavia:Variable>")
        ' A leading marker is cut, its 22 characters "<brisavia:Variable> & ", instead of opening
        ' a literal, and a trailing one of 23 characters is cut instead of closing it.
        ' Back-to-back markers merge into one "&" and the rest turn into quotes. So "Hi {$Name$}!"
        ' becomes "Hi " & Name & "!", "{$Name$}" alone becomes Name, and an empty value becomes
        ' "".
        If Str1.StartsWith("<brisavia:Variable> & ") = True Then
            Str1 = Mid(Str1, 23)
        Else
            Str1 = """" & Str1
        End If
        If Str1.EndsWith(" & </brisavia:Variable>") = True Then
            Str1 = Left(Str1, Len(Str1) - 23)
        Else
            Str1 = Str1 & """"
        End If
        Str1 = Str1.Replace("& </brisavia:Variable><brisavia:Variable> &", "&")
        Str1 = Str1.Replace("<brisavia:Variable>", """")
        Str1 = Str1.Replace("</brisavia:Variable>", """")
        Return Str1
    End Function

    ''' <summary>
    ''' 数字被解析
    ''' </summary>
    ''' <param name="Str"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GInt(ByVal Str As String) As String
        ' A value that is wholly {$expr$} becomes Val(expr), evaluated when the page runs.
        ' Anything else is converted now, so an empty value gives "0" and "12px" gives "12".
        If Str.StartsWith("{$") AndAlso Str.EndsWith("$}") Then
            Return "Val(" & Mid(Str, 3, Len(Str) - 4) & ")"
        Else
            Return CStr(Val(Str))
        End If
    End Function

#End Region

    Protected Function Category(ByVal TagText As String)
        Dim CategoryType, AttributeName, ContentHead, ContentItem, ContentFooter, ContentNotFound, Separated As String
        Dim Regular As String
        Dim Regular_List As Boolean
        Dim StartID, EndID As String
        Dim TempStr As New StringBuilder
        Regular_List = False
        CategoryType = GetTagAttr(TagText, "type").Replace(vbCr, "").Replace(vbLf, "").Trim
        ' The category name is lower-cased before the checks below. The More list holds the names
        ' that get id filtering in 下级 and may use 路径.
        AttributeName = LCase(GetTagAttr(TagText, "Name").Replace(vbCr, "").Replace(vbLf, "").Trim)
        ContentItem = GetTagAttr(TagText, "Item")
        Dim More As String = ",newscategory,linecategory,about,"
        Variable = Variable + 1

        ' 热门 is supported only for linecategory, where it becomes 下级 with an extra t_top=1 filter.
        If CategoryType = "热门" AndAlso AttributeName = "linecategory" Then
            CategoryType = "下级"
            Regular_List = True
        ElseIf CategoryType = "" Then
            '如果不存在则默认为下级
            CategoryType = "下级"
        End If

        StartID = "S_" & Variable
        EndID = "E_" & Variable
        Regular = "Dt_" & Variable
        Dim TagObj As String = "Dr_" & Variable
        Dim LoopID As String = "ID_" & Variable
        Dim loopi As String = "i_" & Variable
        Dim PathA As String = "T_PathA_" & Variable

        ' 路径 applies only to names found in More. Any other name falls back to showing the single
        ' row, as in 本级.
        If CategoryType = "路径" AndAlso InStr(More, AttributeName) = 0 Then
            '自定义标签改变功能
            CategoryType = "本级"
        End If

        TempStr.Append("<brisavia:code>")
        TempStr.Append("Dim ").Append(TagObj).AppendLine(" As DataRow()")
        ' 批量 takes id as a string expression holding a comma list. Every other mode needs a
        ' number, either fixed or a {$ $} expression passed through Val at run time.
        If CategoryType = "批量" Then
            TempStr.Append("Dim ").Append(LoopID).Append(" As String = ").AppendLine(GStr(GetTagAttr(TagText, "id")))
        Else
            TempStr.Append("Dim ").Append(LoopID).Append(" As Integer = ").AppendLine(GInt(GetTagAttr(TagText, "id")))
        End If
        ' 本级 uses no range. For the other modes, a start below 1 is raised to 1 in the generated
        ' code, and end is clamped later against the row count.
        If CategoryType <> "本级" Then
            TempStr.Append("Dim ").Append(StartID).Append(" As Integer = ").AppendLine(GInt(GetTagAttr(TagText, "Start")))
            TempStr.Append("Dim ").Append(EndID).Append(" As Integer = ").AppendLine(GInt(GetTagAttr(TagText, "end")))
            TempStr.Append("If ").Append(StartID).AppendLine(" < 1 Then")
            TempStr.Append("  ").Append(StartID).AppendLine(" = 1")
            TempStr.AppendLine("End If")
        End If
        ContentHead = GetTagAttr(TagText, "Header")
        ContentFooter = GetTagAttr(TagText, "Footer")
        ContentNotFound = GetTagAttr(TagText, "NotFound")
        Separated = GetTagAttr(TagText, "Separated")
        Select Case CategoryType
            Case "本级"
                ' Header, footer, separator and NotFound are not used in this mode. The item is
                ' emitted only when a row with t_id equal to id exists.
                TempStr.Append(TagObj).Append(" = WebCache.Category.Read(""").Append(AttributeName).Append(""").Select(""t_id="" & ").Append(LoopID).AppendLine(")")
                TempStr.Append("If ").Append(TagObj).AppendLine(".Length > 0 Then")
                TempStr.Append("</brisavia:code>")
                TempStr.Append(Regex.Replace(ContentItem, "\{\@(\w+)\@\}", Function(m As Match) TagObj & "(0)(""" & m.Groups(1).Value & """)", RegexOptions.IgnoreCase))
                TempStr.Append("<brisavia:code>")
                TempStr.AppendLine("End If")
            Case "下级"
                ' Names outside the list read every row of the category. For listed names, a
                ' negative id reads every row and any other id reads the rows whose t_pid equals
                ' it.
                If InStr(More, AttributeName) = 0 AndAlso AttributeName <> "City" Then
                    TempStr.Append(TagObj).Append(" = WebCache.Category.Read(""").Append(AttributeName).AppendLine(""").Select()")
                ElseIf Regular_List Then
                    TempStr.Append("If ").Append(LoopID).Append(" < 0 ").AppendLine(" Then")
                    TempStr.Append(TagObj).Append(" = WebCache.Category.Read(""").Append(AttributeName).AppendLine(""").Select(""t_top=1"")")
                    TempStr.AppendLine("Else")
                    TempStr.Append(TagObj).Append(" = WebCache.Category.Read(""").Append(AttributeName).Append(""").Select(""t_top=1 And t_pid="" & ").Append(LoopID).AppendLine(")")
                    TempStr.AppendLine("End IF")
                Else
                    TempStr.Append("If ").Append(LoopID).Append(" < 0 ").AppendLine(" Then")
                    TempStr.Append(TagObj).Append(" = WebCache.Category.Read(""").Append(AttributeName).AppendLine(""").Select()")
                    TempStr.AppendLine("Else")
                    TempStr.Append(TagObj).Append(" = WebCache.Category.Read(""").Append(AttributeName).Append(""").Select(""t_pid="" & ").Append(LoopID).AppendLine(")")
                    TempStr.AppendLine("End IF")
                End If
                ' Only NotFound is emitted when there are no rows or start lies past the last row.
                ' end is set to the row count when it is beyond it or below start, so end 0 means
                ' the last row. With 5 rows, start 2 and end 0, the loop runs 2..5 and reads rows
                ' 1..4 of the zero-based array.
                TempStr.Append("If ").Append(TagObj).Append(".Length > 0 AndAlso ").Append(StartID).Append(" <= ").Append(TagObj).AppendLine(".Length Then")
                If ContentHead <> "" Then
                    TempStr.Append("</brisavia:code>").Append(ContentHead).Append("<brisavia:code>")
                End If
                TempStr.Append("  If ").Append(EndID).Append(" > ").Append(TagObj).Append(".Length OrElse ").Append(EndID).Append(" < ").Append(StartID).AppendLine(" Then")
                TempStr.Append("    ").Append(EndID).Append(" = ").Append(TagObj).AppendLine(".Length")
                TempStr.AppendLine("  End If")
                TempStr.Append("  For ").Append(loopi).Append(" As Int16 = ").Append(StartID).Append(" To ").Append(EndID)
                TempStr.Append("</brisavia:code>")
                TempStr.Append(Regex.Replace(ContentItem, "\{\@(\w+)\@\}", Function(m As Match) TagObj & "(" & loopi & " - 1)(""" & m.Groups(1).Value & """)", RegexOptions.IgnoreCase))
                TempStr.Append("<brisavia:code>")
                ' The separator is emitted after every item except the one whose counter equals
                ' end, so it appears only between items.
                If Separated <> "" Then
                    TempStr.Append("    If ").Append(loopi).Append(" <> ").Append(EndID).Append(" Then")
                    TempStr.Append("</brisavia:code>").Append(Separated).Append("<brisavia:code>")
                    TempStr.AppendLine("    End If")
                End If
                TempStr.AppendLine("  Next")
                If ContentFooter <> "" Then
                    TempStr.Append("</brisavia:code>").Append(ContentFooter).Append("<brisavia:code>")
                End If
                If ContentNotFound <> "" Then
                    TempStr.AppendLine("Else")
                    TempStr.Append("</brisavia:code>").Append(ContentNotFound).Append("<brisavia:code>")
                End If
                TempStr.AppendLine("End If")
            Case "路径"
                TempStr.Append("Dim ").Append(Regular).AppendLine(" As DataTable = WebCache.Category.Read(""" & AttributeName & """)")
                ' The row with t_id equal to id is looked up and its t_path split on commas. end
                ' is capped at Length - 2, so with five parts it is at most 3. Each loop step
                ' reselects the row whose t_id is that path entry before emitting the item.
                TempStr.Append(TagObj).Append(" = ").Append(Regular).Append(".Select(""t_id="" & ").Append(LoopID).AppendLine(")")
                TempStr.Append("If ").Append(TagObj).AppendLine(".Length > 0 Then")
                If ContentHead <> "" Then
                    TempStr.Append("</brisavia:code>").Append(ContentHead).Append("<brisavia:code>")
                End If
                TempStr.Append("Dim ").Append(PathA).Append("() As String = Split(").Append(TagObj).AppendLine("(0)(""t_path""), "","")")
                TempStr.Append("  If ").Append(EndID).Append(" > ").Append(PathA).Append(".Length-2 OrElse ").Append(EndID).Append(" < ").Append(StartID).AppendLine(" Then")
                TempStr.Append("    ").Append(EndID).Append(" = ").Append(PathA).AppendLine(".Length - 2")
                TempStr.AppendLine("  End If")
                TempStr.Append("  For ").Append(loopi).Append(" As Int16 = ").Append(StartID).Append(" To ").AppendLine(EndID)
                TempStr.Append("    ").Append(TagObj).Append(" = ").Append(Regular).Append(".Select(""t_id="" & ").Append(PathA).Append("(").Append(loopi).AppendLine("))")
                TempStr.Append("</brisavia:code>")
                TempStr.Append(Regex.Replace(ContentItem, "\{\@(\w+)\@\}", Function(m As Match) TagObj & "(0)(""" & m.Groups(1).Value & """)", RegexOptions.IgnoreCase))
                TempStr.Append("<brisavia:code>")
                If Separated <> "" Then
                    TempStr.Append("    If ").Append(loopi).Append(" <> ").Append(EndID).Append(" Then")
                    TempStr.Append("</brisavia:code>").Append(Separated).Append("<brisavia:code>")
                    TempStr.AppendLine("    End If")
                End If
                TempStr.AppendLine("  Next")
                If ContentFooter <> "" Then
                    TempStr.Append("</brisavia:code>").Append(ContentFooter).Append("<brisavia:code>")
                End If

                If ContentNotFound <> "" Then
                    TempStr.AppendLine("Else")
                    TempStr.Append("</brisavia:code>").Append(ContentNotFound).Append("<brisavia:code>")
                End If
                TempStr.AppendLine("End If")
                TempStr.Append(Regular).AppendLine(" = Nothing")
            Case "批量"
                ' Entries of the id list whose Val is not positive are dropped, and the rest are
                ' joined as ",a,b". Substring(1) drops the leading comma for the in clause, so
                ' "3,x,7" selects t_id in (3,7). If nothing is left, the row array stays Nothing,
                ' which the next check covers.
                TempStr.Append("Dim ").Append(PathA).Append("() As String = Split(").Append(LoopID).AppendLine(", "","")")
                TempStr.Append(LoopID).AppendLine(" = """"")
                TempStr.Append("For ").Append(loopi).Append(" As Int16 = 0 To ").Append(PathA).AppendLine(".Length - 1")
                TempStr.Append("    If Val(").Append(PathA).Append("(").Append(loopi).AppendLine(")) > 0 Then")
                TempStr.Append("        ").Append(LoopID).Append(" &= "","" & Val(").Append(PathA).Append("(").Append(loopi).AppendLine("))")
                TempStr.AppendLine("    End If")
                TempStr.AppendLine("Next")
                TempStr.Append("Erase ").AppendLine(PathA)
                TempStr.Append("If ").Append(LoopID).AppendLine(" <> """" Then")
                TempStr.Append("    ").Append(TagObj).Append(" = WebCache.Category.Read(""").Append(AttributeName).Append(""").Select(""t_id in ("" & ").Append(LoopID).AppendLine(".Substring(1) & "")"")")
                TempStr.AppendLine("End If")
                TempStr.Append("If Not ").Append(TagObj).Append(" Is NoThing AndAlso ").Append(TagObj).AppendLine(".Length>0 Then")
                If ContentHead <> "" Then
                    TempStr.Append("</brisavia:code>").Append(ContentHead).Append("<brisavia:code>")
                End If
                ' Here end 0 also means all rows. The loop counts from start - 1 to end - 1, so
                ' the counter indexes the row array directly.
                TempStr.Append("  If ").Append(EndID).Append(" = 0 OrElse ").Append(EndID).Append(" >").Append(TagObj).Append(".Length OrElse ").Append(EndID).Append(" < ").Append(StartID).AppendLine(" Then")
                TempStr.Append("    ").Append(EndID).Append(" = ").Append(TagObj).AppendLine(".Length")
                TempStr.AppendLine("  End If")
                TempStr.Append("  For ").Append(loopi).Append(" As Int16 = ").Append(StartID).Append(" - 1 To ").Append(EndID).AppendLine(" - 1")
                TempStr.Append("</brisavia:code>")
                TempStr.Append(Regex.Replace(ContentItem, "\{\@(\w+)\@\}", Function(m As Match) TagObj & "(" & loopi & ")(""" & m.Groups(1).Value & """)", RegexOptions.IgnoreCase))
                TempStr.Append("<brisavia:code>")
                If Separated <> "" Then
                    TempStr.Append("    If ").Append(loopi).Append(" <> ").Append(EndID).Append(" Then")
                    TempStr.Append("</brisavia:code>").Append(Separated).Append("<brisavia:code>")
                    TempStr.AppendLine("    End If")
                End If
                TempStr.AppendLine("  Next")
                If ContentFooter <> "" Then
                    TempStr.Append("</brisavia:code>").Append(ContentFooter).Append("<brisavia:code>")
                End If

                If ContentNotFound <> "" Then
                    TempStr.AppendLine("Else")
                    TempStr.Append("</brisavia:code>").Append(ContentNotFound).Append("<brisavia:code>")
                End If
                TempStr.AppendLine("End If")
            ' A type other than the four handled above returns "", so the tag produces no output.
            Case Else
                Return ""
        End Select
        ' The row array is released at the end of every generated block.
        TempStr.Append(TagObj).AppendLine(" = Nothing")
        TempStr.Append("</brisavia:code>")

        Return TempStr.ToString()
    End Function

    ''' <summary>
    ''' Generates a loop over the ad rows of one of three WebCache.Category tables chosen by type:
    ''' 图片 gives adpic, 文字 gives adtext and anything else adcode.
    ''' </summary>
    Protected Function Ad(ByVal TagText As String)
        Dim AdType As String
        Dim StartID, EndID As Integer
        Dim TempStr As New StringBuilder
        Dim listdr, loopi, Separated As String
        Dim AttributeName As String = GetTagAttr(TagText, "Item")
        AdType = GetTagAttr(TagText, "type").Replace(vbCr, "").Replace(vbLf, "").Trim
        ' start and end are read as fixed numbers now rather than through GInt, so {$ $}
        ' expressions give 0 here. A start below 1 becomes 1.
        EndID = Val(GetTagAttr(TagText, "end").Replace(vbCr, "").Replace(vbLf, ""))
        StartID = Val(GetTagAttr(TagText, "start").Replace(vbCr, "").Replace(vbLf, ""))
        If StartID < 1 Then
            StartID = 1
        End If
        Variable = Variable + 1
        Separated = "Sp_" & Variable
        listdr = "Dr_" & Variable
        loopi = "i_" & Variable
        TempStr.Append("<brisavia:code>")
        ' Separated is held in a generated string variable so its emptiness can be tested at run
        ' time.
        TempStr.Append("Dim ").Append(Separated).Append(" As String = ").AppendLine(GStr(GetTagAttr(TagText, "Separated")))
        If AdType = "图片" Then
            AdType = "adpic"
        ElseIf AdType = "文字" Then
            AdType = "adtext"
        Else
            AdType = "adcode"
        End If
        TempStr.Append("Dim ").Append(listdr).Append(" As DataRow() = WebCache.Category.Read(""").Append(AdType).Append("")
        ' When end is not greater than start, only the ad with A_OrderId equal to start is read.
        ' Otherwise the range is inclusive, so start 2 and end 5 give "A_OrderId>=2 And
        ' A_OrderId<=5".
        If (EndID <= StartID) Then
            TempStr.Append(""").Select(""A_OrderId=").Append(StartID).AppendLine(""")")
        Else
            TempStr.Append(""").Select(""A_OrderId>=").Append(StartID).Append(" And A_OrderId<=").Append(EndID).AppendLine(""")")
        End If
        TempStr.Append("If ").Append(listdr).Append(".Length > 0 Then")
        TempStr.Append("</brisavia:code>")
        ' Header, separator, footer and NotFound go out as {$expr$} text, where expr is the GStr
        ' expression. HtmlToAspx then emits each as a direct Append of that expression, so an
        ' empty header gives Append("").
        TempStr.Append("{$").Append(GStr(GetTagAttr(TagText, "Header"))).Append("$}")
        TempStr.Append("<brisavia:code>")
        TempStr.Append("  For ").Append(loopi).Append(" As Int16 = 0  To ").Append(listdr).Append(".Length - 1")
        TempStr.Append("</brisavia:code>")
        ' Each {@field@} becomes that column of the current ad row, converted to a string.
        TempStr.Append(Regex.Replace(AttributeName, "\{\@(\w+)\@\}", Function(m As Match) listdr & "(" & loopi & ")(""" & m.Groups(1).Value & """).ToString()", RegexOptions.IgnoreCase))
        TempStr.Append("<brisavia:code>")
        TempStr.Append("    If ").Append(Separated).Append(" <> """" AndAlso ").Append(loopi).Append(" <> ").Append(listdr).Append(".Length Then")
        TempStr.Append("</brisavia:code>")
        TempStr.Append("{$").Append(Separated).Append("$}")
        TempStr.Append("<brisavia:code>")
        TempStr.AppendLine("    End If")
        TempStr.AppendLine("  Next")
        TempStr.Append("</brisavia:code>")
        TempStr.Append("{$").Append(GStr(GetTagAttr(TagText, "Footer"))).Append("$}")
        TempStr.Append("<brisavia:code>")
        TempStr.AppendLine("Else")
        TempStr.Append("</brisavia:code>")
        TempStr.Append("{$").Append(GStr(GetTagAttr(TagText, "NotFound"))).Append("$}")
        TempStr.Append("<brisavia:code>")
        TempStr.AppendLine("End If")
        TempStr.Append(listdr).AppendLine(" = Nothing")
        TempStr.Append("</brisavia:code>")

        Return TempStr.ToString()
    End Function

    ''' <summary>
    ''' Generates code that runs the Sql attribute through Procedure.DataList with the Start value
    ''' and writes the item template once per record of the returned reader.
    ''' </summary>
    Protected Function DataList(ByVal TagText As String)
        Dim AttributeName As String = GetTagAttr(TagText, "Item")
        Dim ContentHead, ContentFoot, ContentNotFound, Separated As String
        Dim TempStr As New StringBuilder
        Variable = Variable + 1
        ContentHead = GetTagAttr(TagText, "Header")
        ContentFoot = GetTagAttr(TagText, "Footer")
        ContentNotFound = GetTagAttr(TagText, "NotFound")
        Separated = GetTagAttr(TagText, "Separated")
        Dim ReaderName As String = "Dr_" & Variable
        Dim Sql As String = "SqlStr_" & Variable
        TempStr.Append("<brisavia:code>")
        TempStr.Append("Dim ").Append(Sql).Append(" As String = ").AppendLine(GStr(GetTagAttr(TagText, "Sql")))
        ' Sql goes through GStr, so it may mix literal text with {$ $} expressions, while Start
        ' goes through GInt.
        TempStr.Append("Dim ").Append(ReaderName).Append(" As SqlDataReader = Procedure.DataList(").Append(Sql).Append(",").Append(GInt(GetTagAttr(TagText, "Start"))).AppendLine(")")
        ' The first Read decides between the list and NotFound. Inside the loop, the next Read
        ' comes after the item and before the separator, so the separator falls only between
        ' records and the loop stops after the last one.
        TempStr.Append("If ").Append(ReaderName).AppendLine(".Read Then")
        If ContentHead <> "" Then
            TempStr.Append("</brisavia:code>").Append(ContentHead).Append("<brisavia:code>")
        End If
        TempStr.Append("  Do")
        TempStr.Append("</brisavia:code>")
        TempStr.Append(Regex.Replace(AttributeName, "\{\@(\w+)\@\}", Function(m As Match) ReaderName & "(""" & m.Groups(1).Value & """).ToString()", RegexOptions.IgnoreCase))
        TempStr.Append("<brisavia:code>")
        TempStr.Append("    If ").Append(ReaderName).AppendLine(".Read = false Then")
        TempStr.AppendLine("    Exit Do")
        TempStr.AppendLine("    End If")
        If Separated <> "" Then
            TempStr.Append("</brisavia:code>").Append(Separated).Append("<brisavia:code>")
        End If
        TempStr.AppendLine("  Loop")
        If ContentFoot <> "" Then
            TempStr.Append("</brisavia:code>").Append(ContentFoot).Append("<brisavia:code>")
        End If
        If ContentNotFound <> "" Then
            TempStr.AppendLine("Else")
            TempStr.Append("</brisavia:code>").Append(ContentNotFound).Append("<brisavia:code>")
        End If
        TempStr.AppendLine("End If")
        ' The reader is closed after the block, whichever branch ran.
        TempStr.Append(ReaderName).AppendLine(".Close()")
        TempStr.Append("</brisavia:code>")

        Return TempStr.ToString()
    End Function

    '参数
    Protected Function Pager(ByVal TagText As String)
        '获取变量
        Variable = Variable + 1
        ' Every generated local carries the current Variable as its suffix, so two pagers on one
        ' page do not collide.
        Dim PageID, PageCount, NumericButtonCount As String
        PageID = "PageID_" & Variable
        PageCount = "PageCount_" & Variable
        NumericButtonCount = "NumericButtonCount_" & Variable
        Dim StartPage, EndPage As String
        StartPage = "StartPage_" & Variable
        EndPage = "EndPage_" & Variable
        Dim AlwaysShow, AlwaysShowFirstLastPgaeNumber As String
        AlwaysShow = "AlwaysShow_" & Variable
        AlwaysShowFirstLastPgaeNumber = "AlwaysShowFirstLastPgaeNumber_" & Variable
        Dim ContentHead, FirstPage, PrevPage, CurrentPage, Item, NextPage, LastPage, ContentFoot As String
        ContentHead = "Header_" & Variable
        FirstPage = "FirstPage_" & Variable
        PrevPage = "PrevPage_" & Variable
        CurrentPage = "CurrentPage_" & Variable
        Item = "Item_" & Variable
        NextPage = "NextPage_" & Variable
        LastPage = "LastPage_" & Variable
        ContentFoot = "Footer_" & Variable
        Dim PageUrl, PageStr, QueryStringName, FileName As String
        PageUrl = "Url_" & Variable
        PageStr = "PageStr_" & Variable
        QueryStringName = "QueryStringName_" & Variable
        FileName = "FileName_" & Variable
        Dim loopi As String = "i_" & Variable
        Dim TemplateStr As New StringBuilder
        TemplateStr.Append("<brisavia:code>")
        '定义各个变量
        TemplateStr.Append("Dim ").Append(PageCount).Append(" As Integer = ").AppendLine(GInt(GetTagAttr(TagText, "PageCount")))
        TemplateStr.Append("Dim ").Append(AlwaysShow).Append(" As String = ").AppendLine(GStr(GetTagAttr(TagText, "AlwaysShow")))
        TemplateStr.Append("Dim ").Append(FileName).AppendLine(" As String = Request.FilePath")
        ' AlwaysShow is "false" only when written that way, in any case; every other value, the
        ' empty one included, becomes "true". The pager is emitted when there are at least two
        ' pages, or with fewer pages when AlwaysShow is true.
        TemplateStr.Append(AlwaysShow).Append(" = IIF(").Append(AlwaysShow).AppendLine(".ToLower=""false"",""false"",""true"")")
        TemplateStr.Append("If (").Append(PageCount).Append(" < 2 AndAlso ").Append(AlwaysShow).Append(" = ""true"") OrElse ").Append(PageCount).AppendLine(" > 1 Then")
        TemplateStr.Append("Dim ").Append(PageID).Append(" As Integer = ").AppendLine(GInt(GetTagAttr(TagText, "PageID")))
        ' At least three numbered buttons are shown. The window is centred on the current page and
        ' cut at both ends: PageID 7 with 5 buttons and 20 pages gives 5..9, and PageID 2 gives
        ' 1..5. PageID 19 gives 17..20, because the start is not moved back when the end is cut.
        TemplateStr.Append("Dim ").Append(NumericButtonCount).Append(" As Integer = Math.Max(").Append(GInt(GetTagAttr(TagText, "NumericButtonCount"))).AppendLine(",3)")
        TemplateStr.Append("Dim ").Append(StartPage).Append(" As Integer = Math.Max(").Append(PageID).Append(" - (").Append(NumericButtonCount).AppendLine(" - 1)\2, 1)")
        TemplateStr.Append("Dim ").Append(EndPage).Append(" As Integer = Math.Min(").Append(PageCount).Append(",").Append(StartPage).Append("+").Append(NumericButtonCount).AppendLine(" - 1)")
        TemplateStr.Append("Dim ").Append(AlwaysShowFirstLastPgaeNumber).Append(" As String = ").AppendLine(GStr(GetTagAttr(TagText, "AlwaysShowFirstLastPgaeNumber")))
        TemplateStr.Append(AlwaysShowFirstLastPgaeNumber).Append(" = IIF(").Append(AlwaysShowFirstLastPgaeNumber).AppendLine(".ToLower=""false"",""false"",""true"")")
        TemplateStr.Append("Dim ").Append(ContentHead).Append(" As String = ").AppendLine(GStr(GetTagAttr(TagText, "Header")))
        TemplateStr.Append("Dim ").Append(FirstPage).Append(" As String = ").AppendLine(GStr(GetTagAttr(TagText, "FirstPage")))
        TemplateStr.Append("Dim ").Append(PrevPage).Append(" As String = ").AppendLine(GStr(GetTagAttr(TagText, "PrevPage")))
        TemplateStr.Append("Dim ").Append(CurrentPage).Append(" As String = ").AppendLine(GStr(GetTagAttr(TagText, "CurrentPage")))
        TemplateStr.Append("Dim ").Append(Item).Append(" As String = ").AppendLine(GStr(GetTagAttr(TagText, "Item")))
        TemplateStr.Append("Dim ").Append(NextPage).Append(" As String = ").AppendLine(GStr(GetTagAttr(TagText, "NextPage")))
        TemplateStr.Append("Dim ").Append(LastPage).Append(" As String = ").AppendLine(GStr(GetTagAttr(TagText, "LastPage")))
        TemplateStr.Append("Dim ").Append(ContentFoot).Append(" As String = ").AppendLine(GStr(GetTagAttr(TagText, "Footer")))
        TemplateStr.Append("Dim ").Append(PageUrl).AppendLine(" As String = """"")
        TemplateStr.Append("Dim ").Append(PageStr).AppendLine(" As String = """"")
        ' The link base is the current path plus every query string pair except page (any case),
        ' URL-encoded. PageStr then adds Page= after "&" or "?" as needed. For
        ' /list.aspx?type=2&page=3, the base is /list.aspx?type=2 and PageStr is "&Page=".
        TemplateStr.Append("For Each ").Append(QueryStringName).AppendLine(" As String In Request.QueryString")
        TemplateStr.Append("  If ").Append(QueryStringName).Append(" IsNot Nothing AndAlso ").Append(QueryStringName).AppendLine(".ToLower <> ""page"" Then")
        TemplateStr.Append("    ").Append(PageUrl).Append(" &= ""&"" & HttpUtility.UrlEncode(").Append(QueryStringName).Append(") & ""="" & HttpUtility.UrlEncode(Request.QueryString(").Append(QueryStringName).AppendLine("))")
        TemplateStr.AppendLine("  End If")
        TemplateStr.AppendLine("Next")
        TemplateStr.Append("If ").Append(PageUrl).AppendLine(" <> """" Then")
        TemplateStr.Append("  ").Append(PageUrl).Append(" = ").Append(FileName).Append(" & ""?"" & Mid(").Append(PageUrl).AppendLine(", 2)")
        TemplateStr.Append("  ").Append(PageStr).AppendLine(" = ""&Page=""")
        TemplateStr.AppendLine("Else")
        TemplateStr.Append("  ").Append(PageUrl).Append(" = ").AppendLine(FileName)
        TemplateStr.Append("  ").Append(PageStr).AppendLine(" = ""?Page=""")
        TemplateStr.AppendLine("  End If")

        ' {@url@} in FirstPage is the base with no page number. PrevPage points at PageID - 1, or
        ' at the base on page 1, and NextPage points at PageID + 1, or at the last page when
        ' already there. LastPage always points at PageCount, and the header and footer get
        ' {@currentpage@} and {@pagecount@}.
        TemplateStr.Append(FirstPage).Append(" = ").Append(FirstPage).Append(".Replace(""{@url@}"",").Append(PageUrl).AppendLine(")")
        TemplateStr.Append(PrevPage).Append(" = ").Append(PrevPage).Append(".Replace(""{@url@}"",IIf(").Append(PageID).Append(">1,").Append(PageUrl).Append(" & ").Append(PageStr).Append(" & (").Append(PageID).Append(" - 1),").Append(PageUrl).AppendLine("))")
        TemplateStr.Append(CurrentPage).Append(" = ").Append(CurrentPage).Append(".Replace(""{@url@}"",").Append(PageUrl).Append(" & ").Append(PageStr).Append(" & ").Append(PageID).AppendLine(")")
        TemplateStr.Append(CurrentPage).Append(" = ").Append(CurrentPage).Append(".Replace(""{@page@}"",").Append(PageID).AppendLine(")")
        TemplateStr.Append(NextPage).Append(" = ").Append(NextPage).Append(".Replace(""{@url@}"",IIf(").Append(PageID).Append("<").Append(PageCount).Append(",").Append(PageUrl).Append(" & ").Append(PageStr).Append(" & (").Append(PageID).Append(" + 1),").Append(PageUrl).Append(" & ").Append(PageStr).Append(" & ").Append(PageCount).AppendLine("))")
        TemplateStr.Append(LastPage).Append(" = ").Append(LastPage).Append(".Replace(""{@url@}"",").Append(PageUrl).Append(" & ").Append(PageStr).Append(" & ").Append(PageCount).AppendLine(")")
        TemplateStr.Append(ContentHead).Append(" = ").Append(ContentHead).Append(".Replace(""{@currentpage@}"",").Append(PageID).AppendLine(")")
        TemplateStr.Append(ContentFoot).Append(" = ").Append(ContentFoot).Append(".Replace(""{@currentpage@}"",").Append(PageID).AppendLine(")")
        TemplateStr.Append(ContentHead).Append(" = ").Append(ContentHead).Append(".Replace(""{@pagecount@}"",").Append(PageCount).AppendLine(")")
        TemplateStr.Append(ContentFoot).Append(" = ").Append(ContentFoot).Append(".Replace(""{@pagecount@}"",").Append(PageCount).AppendLine(")")
        TemplateStr.Append("</brisavia:code>")
        '首页、头部
        TemplateStr.Append("{$").Append(ContentHead).AppendLine("$}")
        ' These {$var$} segments end with a line break, so each forms a whole line that HtmlToAspx
        ' emits as a direct Append of the variable.
        TemplateStr.Append("{$").Append(FirstPage).AppendLine("$}")
        TemplateStr.Append("{$").Append(PrevPage).AppendLine("$}")

        TemplateStr.Append("<brisavia:code>")

        '循环
        TemplateStr.Append("If ").Append(StartPage).Append(" > 1 AndAlso ").Append(AlwaysShowFirstLastPgaeNumber).Append(" = ""true"" Then")
        TemplateStr.Append("</brisavia:code>")
        ' When the window starts after page 1 and AlwaysShowFirstLastPgaeNumber is true, a link to
        ' page 1 is shown. A literal "..." follows if page 2 is also outside the window.
        TemplateStr.Append("{$").Append(Item).Append(".Replace(""{@url@}"",").Append(PageUrl).Append(").Replace(""{@page@}"",""1"")$}")
        TemplateStr.Append("<brisavia:code>")
        TemplateStr.Append("  If ").Append(StartPage).AppendLine(" > 2  Then")
        TemplateStr.Append("</brisavia:code>")
        TemplateStr.Append("...")
        TemplateStr.Append("<brisavia:code>")
        TemplateStr.AppendLine("End If"). _
            AppendLine("  End If")
        ' Inside the window, the current page uses the CurrentPage template and every other page
        ' uses Item. Both get {@url@} and {@page@} filled at run time.
        TemplateStr.Append("For ").Append(loopi).Append(" As Integer = ").Append(StartPage).Append(" To ").AppendLine(EndPage)
        TemplateStr.Append("  If " + loopi + " <> ").Append(PageID).AppendLine(" Then")
        TemplateStr.Append("</brisavia:code>")
        TemplateStr.Append("{$").Append(Item).Append(".Replace(""{@url@}"",").Append(PageUrl).Append(" & ").Append(PageStr).Append(" & ").Append(loopi).Append(").Replace(""{@page@}"",").Append(loopi).Append(")$}")
        TemplateStr.Append("<brisavia:code>")
        TemplateStr.Append("  Else")
        TemplateStr.Append("</brisavia:code>")
        TemplateStr.Append("{$").Append(CurrentPage).Append(".Replace(""{@url@}"",").Append(PageUrl).Append(" & ").Append(PageStr).Append(" & ").Append(loopi).Append(").Replace(""{@page@}"",").Append(loopi).Append(")$}")
        TemplateStr.Append("<brisavia:code>")
        TemplateStr.AppendLine("  End If")
        TemplateStr.AppendLine("Next")
        TemplateStr.Append("If ").Append(AlwaysShowFirstLastPgaeNumber).AppendLine(" = ""true"" Then")
        ' The tail mirrors the head: "..." appears when at least one page lies between the window
        ' and the last page, followed by a link to the last page when it is outside the window.
        TemplateStr.Append("  If ").Append(PageCount).Append(" > ").Append(EndPage).AppendLine(" + 1 Then")
        TemplateStr.Append("</brisavia:code>")
        TemplateStr.Append("...")
        TemplateStr.Append("<brisavia:code>")
        TemplateStr.AppendLine("  End If")
        TemplateStr.Append("  If ").Append(PageCount).Append(" > ").Append(EndPage).AppendLine(" Then")
        TemplateStr.Append("</brisavia:code>")
        TemplateStr.Append("{$").Append(Item).Append(".Replace(""{@url@}"",").Append(PageUrl).Append(" & ").Append(PageStr).Append(" & ").Append(PageCount).Append(").Replace(""{@page@}"",").Append(PageCount).Append(")$}")
        TemplateStr.Append("<brisavia:code>")
        TemplateStr.AppendLine("  End If")
        TemplateStr.AppendLine("End If")

        TemplateStr.Append("</brisavia:code>")
        TemplateStr.Append("{$").Append(NextPage).AppendLine("$}")
        TemplateStr.Append("{$").Append(LastPage).AppendLine("$}")

        TemplateStr.Append("{$").Append(ContentFoot).AppendLine("$}")
        TemplateStr.Append("<brisavia:code>")
        TemplateStr.AppendLine("End If")
        TemplateStr.Append("</brisavia:code>")

        Return TemplateStr.ToString()
    End Function

    ''' <summary>
    ''' Generates a loop over WebCache.NewOrder.Hotel, Scenery or Line, chosen by a type given in
    ''' Chinese or English, in any case. Any other type makes the tag produce nothing.
    ''' </summary>
    Protected Function NewOrder(ByVal TagText As String)
        Dim CategoryType, ContentHead, ContentItem, ContentFooter, ContentNotFound, Separated As String
        Dim Regular As String
        Dim StartID, EndID As String
        Dim TempStr As New StringBuilder
        CategoryType = GetTagAttr(TagText, "type").Replace(vbCr, "").Replace(vbLf, "").Trim.ToLower
        ContentItem = GetTagAttr(TagText, "Item")
        Variable = Variable + 1

        If CategoryType = "酒店" OrElse CategoryType = "hotel" Then
            CategoryType = "Hotel"
        ElseIf CategoryType = "景区" OrElse CategoryType = "scenery" Then
            CategoryType = "Scenery"
        ElseIf CategoryType = "线路" OrElse CategoryType = "line" Then
            CategoryType = "Line"
        Else
            Return ""
        End If
        StartID = "S_" & Variable
        EndID = "E_" & Variable
        Regular = "Dt_" & Variable
        Dim loopid As String = "i_" & Variable
        TempStr.Append("<brisavia:code>")
        TempStr.Append("Dim ").Append(StartID).Append(" As Integer = ").AppendLine(GInt(GetTagAttr(TagText, "Start")))
        TempStr.Append("Dim ").Append(EndID).Append(" As Integer = ").AppendLine(GInt(GetTagAttr(TagText, "end")))
        TempStr.Append("If ").Append(StartID).AppendLine(" < 1 Then")
        TempStr.Append("  ").Append(StartID).AppendLine(" = 1")
        TempStr.AppendLine("End If")
        ContentHead = GetTagAttr(TagText, "Header")
        ContentFooter = GetTagAttr(TagText, "Footer")
        ContentNotFound = GetTagAttr(TagText, "NotFound")
        Separated = GetTagAttr(TagText, "Separated")
        TempStr.Append("Dim ").Append(Regular).Append(" As DataTable = WebCache.NewOrder.").Append(CategoryType).AppendLine("()")
        ' The range rules are the same as in the 下级 mode of Category: start is at least 1, end is
        ' set to the row count when beyond it or below start, and each {@field@} is read from row
        ' counter - 1.
        TempStr.Append("If ").Append(Regular).Append(".Rows.Count > 0 AndAlso ").Append(StartID).Append(" <= ").Append(Regular).AppendLine(".Rows.Count Then")
        If ContentHead <> "" Then
            TempStr.Append("</brisavia:code>").Append(ContentHead).Append("<brisavia:code>")
        End If
        TempStr.Append("  If ").Append(EndID).Append(" > ").Append(Regular).Append(".Rows.Count OrElse ").Append(EndID).Append(" < ").Append(StartID).AppendLine(" Then")
        TempStr.Append("    ").Append(EndID).Append(" = ").Append(Regular).AppendLine(".Rows.Count")
        TempStr.AppendLine("  End If")
        TempStr.Append("  For ").Append(loopid).Append(" As Int16 = ").Append(StartID).Append(" To ").Append(EndID)
        TempStr.Append("</brisavia:code>")
        TempStr.Append(Regex.Replace(ContentItem, "\{\@(\w+)\@\}", Function(m As Match) Regular & ".Rows(" & loopid & " - 1)(""" & m.Groups(1).Value & """)", RegexOptions.IgnoreCase))
        TempStr.Append("<brisavia:code>")
        If Separated <> "" Then
            TempStr.Append("    If ").Append(loopid).Append(" <> ").Append(EndID).Append(" Then")
            TempStr.Append("</brisavia:code>").Append(Separated).Append("<brisavia:code>")
            TempStr.AppendLine("    End If")
        End If
        TempStr.AppendLine("  Next")
        If ContentFooter <> "" Then
            TempStr.Append("</brisavia:code>").Append(ContentFooter).Append("<brisavia:code>")
        End If
        If ContentNotFound <> "" Then
            TempStr.AppendLine("Else")
            TempStr.Append("</brisavia:code>").Append(ContentNotFound).Append("<brisavia:code>")
        End If

        TempStr.AppendLine("End If")


        TempStr.Append("</brisavia:code>")

        Return TempStr.ToString()
    End Function

    ''' <summary>
    ''' Clears the instance state. Setting Variable to Nothing makes it 0, so suffixes restart from
    ''' 1 on the next tag.
    ''' </summary>
    Public Sub Dispose()
        TagArray = Nothing
        Variable = Nothing
    End Sub

#Region "正则替换"
    Private Shared Function ReplaceLabel(ByVal m As Match) As String
        ' The name from the mytag becomes a file name under Sys/Resource/Label, with .html added.
        Return StringExt.ReadFile("Sys/Resource/Label/" & m.Groups(1).Value & ".html")
    End Function

    ''' <summary>
    ''' 格式化标签
    ''' </summary>
    ''' <param name="m"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function FormatTag(ByVal m As Match) As String
        ' Tag names are lower-cased, so the case-sensitive searches for "<brisavia:" plus the name
        ' match however the template wrote them.
        Return "<" & m.Groups(1).Value & "brisavia:" & m.Groups(2).Value.ToLower & m.Groups(3).Value.ToLower
    End Function

    ''' <summary>
    ''' Quotes in the expression were doubled along with the rest of the line. They are undone here
    ''' so the code spliced between the literal's pieces keeps its own quotes.
    ''' </summary>
    Private Shared Function SpliceVariable(ByVal m As Match) As String
        Return """ & " & m.Groups(1).Value.Replace("""""", """") & " & """
    End Function

    ''' <summary>
    ''' 打包标签中的{$}
    ''' </summary>
    ''' <param name="m1"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function PackVariable(ByVal m1 As Match) As String
        ' The whole {$...$} match is kept and only its quotes become a marker, so a value such as
        ' x="{$f("a")$}" still ends at its real closing quote.
        Return m1.Groups(0).Value.Replace("""", "<brisavia:Symbol/>")
    End Function

    ''' <summary>
    ''' 替换{$}
    ''' </summary>
    ''' <param name="m"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function MarkVariable(ByVal m As Match) As String
        ' Works like SpliceVariable, but the markers let GStr trim a splice at either end of the
        ' value and merge two adjacent ones before turning them into quotes.
        Return "<brisavia:Variable> & " & m.Groups(1).Value.Replace("""""", """") & " & </brisavia:Variable>"
    End Function

#End Region

End Class
