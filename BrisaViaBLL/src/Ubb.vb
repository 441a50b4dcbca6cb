Imports System.Text.RegularExpressions

''' <summary>
''' Converts UBB markup to HTML by running a fixed sequence of regex rewrites over HTML-escaped
''' text.
''' </summary>
Public Class Ubb

    ''' <summary>
    ''' Case-insensitive option passed to most rewrites; the [img=...], [emot=...] and [/list]
    ''' rewrites omit it and so match case-sensitively.
    ''' </summary>
    Protected Shared NC As RegexOptions = RegexOptions.IgnoreCase
    ''' <summary>
    ''' ThreadStatic gives each thread its own counter and array, so concurrent ubb2html calls keep
    ''' separate code-block slots. cnum counts the blocks stored so far.
    ''' </summary>
    <ThreadStatic> Protected Shared cnum As Integer
    ''' <summary>
    ''' Slot 0 is never filled; blocks occupy slots 1 to cnum.
    ''' </summary>
    <ThreadStatic> Protected Shared TempArray() As String
    Protected Shared emotPath As String = "../xheditor_emot/"
    Public Shared Function ubb2html(ByVal sUbb As String)
        ' Nothing, DBNull or empty input returns "" before the shared state is touched.
        If IsNothing(sUbb) OrElse IsDBNull(sUbb) OrElse sUbb = "" Then
            Return ""
        End If
        Dim c As String = sUbb
        ' Code blocks are cut out first and swapped for numbered placeholders, so the tag rewrites
        ' below never reach their content. The restore loop puts them back.
        c = Regex.Replace(c, "\[code\s*(?:=\s*([^\]]+?))?\]([\s\S]*?)\[\/code\]", New MatchEvaluator(AddressOf ReplaceCode))
        ' Ampersands go first, so the &lt; and &gt; added next aren't escaped a second time.
        c = c.Replace("&", "&amp;")
        c = c.Replace("<", "&lt;").Replace(">", "&gt;")
        ' Puts a space inside the pairs {# #} {@ @} {$ $}, so none of them survives into the
        ' output.
        c = c.Replace("{#", "{ #").Replace("#}", "# }")
        c = c.Replace("{@", "{ @").Replace("@}", "@ }")
        c = c.Replace("{$", "{ $").Replace("$}", "$ }")
        c = c.Replace("‖", "｜｜")
        ' Both the double bar and the ASCII bar become full-width bars, so no ASCII "|" is left.
        c = c.Replace("|", "｜")
        c = Regex.Replace(c, "\r?\n", "<br />", NC)
        c = Regex.Replace(c, "\[hr\/\]", "<hr />", NC)
        ' Opening and closing tags are rewritten independently, so an unbalanced [b] stays
        ' unbalanced in the HTML.
        c = Regex.Replace(c, "\[(\/?)(b|u|i|s|sup|sub)\]", "<$1$2>", NC)
        ' The value stops at "]" or a double quote, and anything from a quote on is dropped, so no
        ' quote reaches the attribute.
        c = Regex.Replace(c, "\[color\s*=\s*([^\]""]+?)(?:""[^\]]*?)?\s*\]", "<font color=""$1"">", NC)
        c = Regex.Replace(c, "\[size\s*=\s*(\d+?)\s*\]", "<font size=""$1"">", NC)
        c = Regex.Replace(c, "\[font\s*=\s*([^\]""]+?)(?:""[^\]]*?)?\s*\]", "<font face=""$1"">", NC)
        ' All three closers map to </font>, whichever opener they end.
        c = Regex.Replace(c, "\[\/(color|size|font)\]", "</font>", NC)
        c = Regex.Replace(c, "\[back\s*=\s*([^\]""]+?)(?:""[^\]]*?)?\s*\]", "<span style=""background-color:$1;"">", NC)
        c = Regex.Replace(c, "\[\/back\]", "</span>", NC)
        Dim k As Integer = 0
        Dim j As Integer = 2
        ' Runs the align rewrite three times, for k = 0, 1, 2. Align pairs that one pass leaves,
        ' such as nested ones, get further passes; any still left after the third stay as text.
        While k <= j
            c = Regex.Replace(c, "\[align\s*=\s*([^\]""]+?)(?:""[^\]]*?)?\s*\](((?!\[align(?:\s+[^\]]+)?\])[\s\S])*?)\[\/align\]", "<p align=""$1"">$2</p>", NC)
            k = k + 1
        End While
        ' The address ends at the first double quote. FilterUrl blanks javascript: and vbscript:
        ' addresses.
        c = Regex.Replace(c, "\[img\]\s*(((?!"")[\s\S])+?)(?:""[\s\S]*?)?\s*\[\/img\]", New MatchEvaluator(Function(m As Match) "<img src=""" + FilterUrl(m.Groups(1).Value) + """ alt="""" />"), NC)
        ' Groups are 1 alt text, 2 width, 3 height, 4 align word and 5 address.
        c = Regex.Replace(c, "\[img\s*=([^,\]]*)(?:\s*,\s*(\d*%?)\s*,\s*(\d*%?)\s*)?(?:,?\s*(\w+))?\s*\]\s*(((?!"")[\s\S])+?)(?:""[\s\S]*)?\s*\[\/img\]", New MatchEvaluator(AddressOf ReplaceImg))
        c = Regex.Replace(c, "\[emot\s*=\s*([^\]""]+?)(?:""[^\]]*?)?\s*\/\]", New MatchEvaluator(AddressOf ReplaceEmot))
        ' The href is filtered, but the visible link text is the address as written.
        c = Regex.Replace(c, "\[url\]\s*(((?!"")[\s\S])*?)(?:""[\s\S]*?)?\s*\[\/url\]", New MatchEvaluator(Function(m As Match) "<a href=""" + FilterUrl(m.Groups(1).Value) + """>" + m.Groups(1).Value + "</a>"), NC)
        c = Regex.Replace(c, "\[url\s*=\s*([^\]""]+?)(?:""[^\]]*?)?\s*\]\s*([\s\S]*?)\s*\[\/url\]", New MatchEvaluator(Function(m As Match) "<a href=""" + FilterUrl(m.Groups(1).Value) + """>" + m.Groups(2).Value + "</a>"), NC)
        c = Regex.Replace(c, "\[email\]\s*(((?!"")[\s\S])+?)(?:""[\s\S]*?)?\s*\[\/email\]", "<a href=""mailto:$1"">$1</a>", NC)
        c = Regex.Replace(c, "\[email\s*=\s*([^\]""]+?)(?:""[^\]]*?)?\s*\]\s*([\s\S]+?)\s*\[\/email\]", "<a href=""mailto:$1"">$2</a>", NC)
        c = Regex.Replace(c, "\[quote\]([\s\S]*?)\[\/quote\]", "<blockquote>$1</blockquote>", NC)
        c = Regex.Replace(c, "\[flash\s*(?:=\s*(\d+)\s*,\s*(\d+)\s*)?\]\s*(((?!"")[\s\S])+?)(?:""[\s\S]*?)?\s*\[\/flash\]", New MatchEvaluator(AddressOf ReplaceFlash), NC)
        c = Regex.Replace(c, "\[media\s*(?:=\s*(\d+)\s*,\s*(\d+)\s*,\s*(\d+)\s*)?\]\s*(((?!"")[\s\S])+?)(?:""[\s\S]*?)?\s*\[\/media\]", New MatchEvaluator(AddressOf ReplaceMedia), NC)
        c = Regex.Replace(c, "\[table\s*(?:=\s*(\d{1,4}%?)\s*(?:,\s*([^\]""]+)(?:""[^\]]*?)?)?)?\s*\]", New MatchEvaluator(AddressOf ReplaceTable), NC)
        c = Regex.Replace(c, "\[tr\s*(?:=\s*([^\]""]+?)(?:""[^\]]*?)?)?\s*\]", New MatchEvaluator(AddressOf ReplaceTr), NC)
        c = Regex.Replace(c, "\[td\s*(?:=\s*(\d{1,2})\s*,\s*(\d{1,2})\s*(?:,\s*(\d{1,4}%?))?)?\s*\]", New MatchEvaluator(AddressOf ReplaceTd), NC)
        c = Regex.Replace(c, "\[\/(table|tr|td)\]", "</$1>", NC)
        ' Each [*] item runs until the next [*], [/list] or [list] opening and becomes one <li>,
        ' so items need no closing tag in the source.
        c = Regex.Replace(c, "\[\*\]((?:(?!\[\*\]|\[\/list\]|\[list\s*(?:=[^\]]+)?\])[\s\S])+)", "<li>$1</li>", NC)
        c = Regex.Replace(c, "\[list\s*(?:=\s*([^\]""]+?)(?:""[^\]]*?)?)?\s*\]", New MatchEvaluator(AddressOf ReplaceList), NC)
        c = Regex.Replace(c, "\[\/list\]", "</ul>")
        ' Placeholders are restored only after every tag rewrite, so brackets in code blocks stay
        ' literal text.
        Dim i As Integer = 1
        While i <= cnum
            c = c.Replace("[\tubbcodeplace_" & i & "\t]", TempArray(i))
            i = i + 1
        End While
        ' Takes each text run after the start or after a tag, up to the next "<" or "$", and has
        ' ReplaceTag turn its tabs and spaces into &nbsp;. Spaces inside tags are kept, and
        ' because code blocks are already restored, their indentation is converted too.
        c = Regex.Replace(c, "(^|<\/?\w+(?:\s+[^>]*?)?>)([^<$]+)", New MatchEvaluator(AddressOf ReplaceTag), NC)
        ' Resets the per-thread state so the next call on this thread numbers placeholders from 1
        ' again.
        TempArray = Nothing
        cnum = 0
        Return c
    End Function
    Protected Shared Function ReplaceCode(ByVal m As Match) As String
        cnum = cnum + 1
        ' ReDim Preserve grows the array by one slot per block and creates it while it is still
        ' Nothing. The second block lands in TempArray(2) and becomes the placeholder
        ' "[\tubbcodeplace_2\t]", where \t is a literal backslash and t.
        ReDim Preserve TempArray(cnum)
        ' The whole match, [code] tags included, is escaped here, because it was removed before
        ' the general escaping ran.
        TempArray(cnum) = m.Value.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;")
        Return "[\tubbcodeplace_" & cnum & "\t]"
    End Function
    Private Shared Function FilterUrl(ByVal url As String) As String
        ' Characters 0x00 to 0x20 are removed only for this test, so "java script:" or a leading
        ' tab still counts as a script scheme, in any case. A URL that passes is returned
        ' unchanged.
        If Regex.IsMatch(Regex.Replace(url, "[\x00-\x20]", ""), "^(?:javascript|vbscript):", NC) Then
            Return ""
        End If
        Return url
    End Function

    Protected Shared Function ReplaceImg(ByVal m As Match) As String
        Dim a As String
        Dim c As String = "<img src=""" + FilterUrl(m.Groups(5).Value) + """ alt=""" + m.Groups(1).Value.Replace("""", "&quot;") + """"
        ' An align word in group 4 wins; otherwise a non-numeric group 2 is used as the alignment.
        a = If(m.Groups(4).Value <> "", m.Groups(4).Value, If(Not IsNumeric(m.Groups(2).Value), m.Groups(2).Value, ""))
        ' Width and height are written only when their text is numeric.
        If IsNumeric(m.Groups(2).Value) Then
            c = c + " width=""" + m.Groups(2).Value + """"
        End If
        If IsNumeric(m.Groups(3).Value) Then
            c = c + " height=""" + m.Groups(3).Value + """"
        End If
        If a <> "" Then
            c = c + " align=""" + a + """"
        End If
        c = c + " />"
        Return c
    End Function
    Protected Shared Function ReplaceEmot(ByVal m As Match) As String
        Dim strArray() As String = m.Groups(1).ToString().Split(",".ToCharArray())
        ' With no comma there is one element, so the array is grown to two. Element 1 is then
        ' Nothing, which VB compares equal to "".
        If UBound(strArray) = 0 Then ReDim Preserve strArray(1)
        ' A lone name uses the default set: [emot=smile/] gives
        ' ../xheditor_emot/default/smile.gif, while [emot=pack,smile/] gives
        ' ../xheditor_emot/pack/smile.gif.
        If strArray(1) = "" Then
            strArray(1) = strArray(0)
            strArray(0) = "default"
        End If
        Dim c As String = "<img src=""" + emotPath + strArray(0) + "/" + strArray(1) + ".gif"" alt=""" + strArray(1) + """ />"
        strArray = Nothing
        Return c
    End Function
    Protected Shared Function ReplaceFlash(ByVal m As Match) As String
        ' Without a size, the embed is 480 by 400.
        Return "<embed type=""application/x-shockwave-flash"" src=""" + FilterUrl(m.Groups(3).Value) + """ wmode=""opaque"" quality=""high"" bgcolor=""#ffffff"" menu=""false"" play=""true"" loop=""true"" width=""" + If(m.Groups(1).Value = "", "480", m.Groups(1).Value) + """ height=""" + If(m.Groups(2).Value = "", "400", m.Groups(2).Value) + """/>"
    End Function
    Protected Shared Function ReplaceMedia(ByVal m As Match) As String
        ' The address is group 4; width and height come from groups 1 and 2 and default to 480 and
        ' 400.
        Return "<embed type=""application/x-mplayer2"" src=""" + FilterUrl(m.Groups(4).Value) + """ autostart=""False"" enablecontextmenu=""false""_xhe_src=""" + FilterUrl(m.Groups(4).Value) + """ width=""" + If(m.Groups(1).Value = "", "480", m.Groups(1).Value) + """ height=""" + If(m.Groups(2).Value = "", "400", m.Groups(2).Value) + """/>"
    End Function
    Protected Shared Function ReplaceTable(ByVal m As Match) As String
        Dim c As String = "<table"
        ' Width allows up to four digits and an optional %, so [table=80%,#fff] gives <table
        ' width="80%" bgcolor="#fff">.
        If m.Groups(1).Value <> "" Then
            c = c + " width=""" + m.Groups(1).Value + """"
        End If
        If m.Groups(2).Value <> "" Then
            c = c + " bgcolor=""" + m.Groups(2).Value + """"
        End If
        Return c + ">"
    End Function
    Protected Shared Function ReplaceTr(ByVal m As Match) As String
        Return "<tr" + If(m.Groups(1).Value <> "", " bgcolor=""" + m.Groups(1).Value + """", "") + ">"
    End Function
    Protected Shared Function ReplaceTd(ByVal m As Match) As String
        ' colspan and rowspan are written only when above 1, so [td=1,3] gives <td rowspan="3">.
        Return "<td" + If(Val(m.Groups(1).Value) > 1, " colspan=""" + m.Groups(1).Value + """", "") + If(Val(m.Groups(2).Value) > 1, " rowspan=""" + m.Groups(2).Value + """", "") + If(m.Groups(3).Value <> "", " width=""" + m.Groups(3).Value + """", "") + ">"
    End Function
    Protected Shared Function ReplaceList(ByVal m As Match) As String
        Dim c As String = "<ul"
        If m.Groups(1).Value <> "" Then
            c = c + " type=""" + m.Groups(1).Value + """"
        End If
        Return c + ">"
    End Function
    Protected Shared Function ReplaceTag(ByVal m As Match) As String
        Return m.Groups(1).Value + Regex.Replace(m.Groups(2).Value, "[\t ]", New MatchEvaluator(AddressOf ReplaceT), NC)
    End Function
    Protected Shared Function ReplaceT(ByVal m As Match) As String
        ' A tab becomes eight &nbsp; and a space one, so runs of whitespace stay visible in HTML.
        If m.Groups(0).Value = vbTab Then
            Return "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;"
        ElseIf m.Groups(0).Value = " " Then
            Return "&nbsp;"
        End If
        Return ""
    End Function
    Protected Shared Function ReplaceFont(ByVal m As Match) As String
        Dim c As String = m.Groups(3).Value
        ' Maps CSS keyword and point sizes to HTML font sizes 1 to 7; "14pt" and "medium" both
        ' give 4.
        Dim htmlFontSize As Hashtable = New Hashtable()
        htmlFontSize.Add("xx-small", "1")
        htmlFontSize.Add("8pt", "1")
        htmlFontSize.Add("x-small", "2")
        htmlFontSize.Add("10pt", "2")
        htmlFontSize.Add("small", "3")
        htmlFontSize.Add("12pt", "3")
        htmlFontSize.Add("medium", "4")
        htmlFontSize.Add("14pt", "4")
        htmlFontSize.Add("large", "5")
        htmlFontSize.Add("18pt", "5")
        htmlFontSize.Add("x-large", "6")
        htmlFontSize.Add("24pt", "6")
        htmlFontSize.Add("xx-large", "7")
        htmlFontSize.Add("36pt", "7")
        Dim font As MatchCollection = Regex.Matches(m.Groups(2).Value, "(?:^|;)\s*font-family\s*:\s*([^;]+)", NC)
        Dim size As MatchCollection = Regex.Matches(m.Groups(2).Value, "(?:^|;)\s*font-size\s*:\s*([^;]+)/i),color=style.match(/(?:^|;)\s*color\s*:\s*([^;]+)", NC)
        Dim color As MatchCollection = Regex.Matches(m.Groups(2).Value, "(?:^|;)\s*color\s*:\s*([^;]+)", NC)
        Dim backcolor As MatchCollection = Regex.Matches(m.Groups(2).Value, "(?:^|;)\s*(?:background|background-color)\s*:\s*([^;]+)", NC)
        If font.Count > 0 Then
            c = "[font=" + font(1).Value + "]" + c + "[/font]"
        End If
        If size.Count > 0 Then
            Dim _size As String = CType(htmlFontSize(size(1).Value.ToLower()), String)
            ' A size not in the table yields Nothing, which equals "" in VB, so no size tag is
            ' added.
            If _size <> "" Then
                c = "[size=" + _size + "]" + c + "[/size]"
            End If
        End If
        If color.Count > 0 Then
            c = "[color=" & formatColor(color(1).Value) & "]" & c & "[/color]"
        End If
        If backcolor.Count > 0 Then
            c = "[back=" & formatColor(backcolor(1).Value) & "]" & c & "[/back]"
        End If
        font = Nothing
        size = Nothing
        color = Nothing
        backcolor = Nothing
        Return c
    End Function
    Protected Shared Function formatColor(ByVal c) As Object
        Dim color As MatchCollection = Regex.Matches(c, "\s*rgb\s*\(\s*(\d+)\s*,\s*(\d+)\s*,\s*(\d+)\s*\)", NC)
        If color.Count > 0 Then
            c = (CType(color(1).Value, Integer) * 65536 + CType(color(2).Value, Integer) * 256 + CType(color(3).Value, Integer)).ToString(16)
            While c.ToString().Length < 6
                c = "0" & c
            End While
            c = "#" & c
        End If
        ' Expands three-digit hex such as #abc to #aabbcc. Without the case-insensitive option,
        ' only lowercase hex letters match.
        c = Regex.Replace(c, "^#([0-9a-f])([0-9a-f])([0-9a-f])$", "#$1$1$2$2$3$3")
        Return c
    End Function
End Class
