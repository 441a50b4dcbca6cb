' T-SQL text handling for the SQL Server stand-in: a tokenizer, the statement boundaries of T-SQL
' (statements need not end with ';'), and the rewrites that turn one T-SQL statement into SQLite.
' Only the constructs the BrisaVia code and its schema script use are rewritten.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Public Class SqlError
    Inherits Exception
    Public Sub New(msg As String)
        MyBase.New(msg)
    End Sub
End Class

Public Enum TK
    Word      ' bare identifier or keyword
    QName     ' [name] or "name"
    Str       ' 'text' or N'text' (Text holds the unescaped value)
    Num
    Var       ' @name
    SysVar    ' @@name
    Op        ' punctuation and operators
End Enum

Public Class Tok
    Public Kind As TK
    Public Text As String
    Public Pos As Integer      ' offset of the token in its source text
    Public EndPos As Integer
    Public Src As String       ' the source text itself

    Public Function U() As String
        Return If(Kind = TK.Word, Text.ToUpperInvariant(), "")
    End Function

    Public Function IsOp(s As String) As Boolean
        Return Kind = TK.Op AndAlso Text = s
    End Function

    Public Function IsName() As Boolean
        Return Kind = TK.Word OrElse Kind = TK.QName
    End Function

    Public Function Sql() As String
        Select Case Kind
            Case TK.Str : Return "'" & Text.Replace("'", "''") & "'"
            Case TK.QName : Return If(Text.Contains("]"c), """" & Text.Replace("""", """""") & """", "[" & Text & "]")
            Case Else : Return Text
        End Select
    End Function
End Class

Public Module TSql
    Private ReadOnly TwoCharOps As String() = {"<>", "!=", "<=", ">=", "||", "!<", "!>"}

    Public Function Tokenize(s As String) As List(Of Tok)
        Dim r As New List(Of Tok)
        Dim i = 0, n = s.Length
        Dim scan = Sub(test As Func(Of Char, Boolean))
                       While i < n AndAlso test(s(i))
                           i += 1
                       End While
                   End Sub
        Dim wordChar = Function(ch As Char) Char.IsLetterOrDigit(ch) OrElse "_#$@".Contains(ch)
        While i < n
            Dim c = s(i), st = i
            If Char.IsWhiteSpace(c) Then
                i += 1 : Continue While
            End If
            If c = "-"c AndAlso i + 1 < n AndAlso s(i + 1) = "-"c Then
                scan(Function(ch) ch <> ControlChars.Lf)
                Continue While
            End If
            If c = "/"c AndAlso i + 1 < n AndAlso s(i + 1) = "*"c Then
                Dim d = 0
                Do
                    If i + 1 < n AndAlso s(i) = "/"c AndAlso s(i + 1) = "*"c Then
                        d += 1 : i += 2
                    ElseIf i + 1 < n AndAlso s(i) = "*"c AndAlso s(i + 1) = "/"c Then
                        d -= 1 : i += 2
                    Else
                        i += 1
                    End If
                Loop While d > 0 AndAlso i < n
                Continue While
            End If
            Dim k As TK, text As String
            If c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso s(i + 1) = "'"c) Then
                If c <> "'"c Then i += 1
                i += 1
                Dim sb As New StringBuilder
                Do
                    If i >= n Then Throw New SqlError("Unclosed quotation mark after the character string '" & sb.ToString() & "'.")
                    If s(i) = "'"c Then
                        If i + 1 < n AndAlso s(i + 1) = "'"c Then
                            sb.Append("'"c) : i += 2
                        Else
                            i += 1 : Exit Do
                        End If
                    Else
                        sb.Append(s(i)) : i += 1
                    End If
                Loop
                k = TK.Str : text = sb.ToString()
            ElseIf c = "["c OrElse c = """"c Then
                Dim close = If(c = "["c, "]"c, """"c)
                i += 1
                Dim sb As New StringBuilder
                Do
                    If i >= n Then Throw New SqlError("Unclosed quoted identifier.")
                    If s(i) = close Then
                        If i + 1 < n AndAlso s(i + 1) = close Then
                            sb.Append(close) : i += 2
                        Else
                            i += 1 : Exit Do
                        End If
                    Else
                        sb.Append(s(i)) : i += 1
                    End If
                Loop
                k = TK.QName : text = sb.ToString()
            ElseIf c = "@"c Then
                i += 1
                k = TK.Var
                If i < n AndAlso s(i) = "@"c Then
                    i += 1 : k = TK.SysVar
                End If
                scan(Function(ch) wordChar(ch) AndAlso ch <> "@"c)
                text = s.Substring(st, i - st)
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(s(i + 1))) Then
                If c = "0"c AndAlso i + 1 < n AndAlso (s(i + 1) = "x"c OrElse s(i + 1) = "X"c) Then
                    i += 2
                    scan(AddressOf Uri.IsHexDigit)
                Else
                    scan(Function(ch) Char.IsDigit(ch) OrElse ch = "."c)
                    If i < n AndAlso (s(i) = "e"c OrElse s(i) = "E"c) AndAlso i + 1 < n AndAlso (Char.IsDigit(s(i + 1)) OrElse ((s(i + 1) = "+"c OrElse s(i + 1) = "-"c) AndAlso i + 2 < n AndAlso Char.IsDigit(s(i + 2)))) Then
                        i += 2
                        scan(AddressOf Char.IsDigit)
                    End If
                End If
                k = TK.Num : text = s.Substring(st, i - st)
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                scan(wordChar)
                k = TK.Word : text = s.Substring(st, i - st)
            Else
                k = TK.Op
                If i + 1 < n AndAlso Array.IndexOf(TwoCharOps, s.Substring(i, 2)) >= 0 Then
                    text = s.Substring(i, 2) : i += 2
                Else
                    text = c.ToString() : i += 1
                End If
            End If
            r.Add(New Tok With {.Kind = k, .Text = text, .Pos = st, .EndPos = i, .Src = s})
        End While
        Return r
    End Function

    ' ---- statement boundaries ----------------------------------------------------------------

    Private ReadOnly StmtStarts As New HashSet(Of String) From {
        "SELECT", "INSERT", "UPDATE", "DELETE", "SET", "DECLARE", "IF", "ELSE", "BEGIN", "END", "EXEC", "EXECUTE",
        "RETURN", "PRINT", "WHILE", "CREATE", "DROP", "ALTER", "TRUNCATE", "USE", "GO", "COMMIT", "ROLLBACK", "GRANT"}

    ''' <summary>Index of the ")" matching the "(" at p (or e when unbalanced).</summary>
    Public Function MatchParen(t As List(Of Tok), p As Integer, e As Integer) As Integer
        Dim d = 0
        For j = p To e - 1
            If t(j).IsOp("(") Then d += 1
            If t(j).IsOp(")") Then
                d -= 1
                If d = 0 Then Return j
            End If
        Next
        Return e
    End Function

    ''' <summary>End (exclusive) of the statement starting at s, trailing ';' included.</summary>
    Public Function StmtEnd(t As List(Of Tok), s As Integer, e As Integer) As Integer
        If s >= e Then Return e
        Select Case t(s).U
            Case "BEGIN"
                If s + 1 < e AndAlso (t(s + 1).U = "TRAN" OrElse t(s + 1).U = "TRANSACTION") Then Exit Select
                Dim depth = 1, caseD = 0
                For j = s + 1 To e - 1
                    Select Case t(j).U
                        Case "CASE" : caseD += 1
                        Case "BEGIN"
                            If Not (j + 1 < e AndAlso (t(j + 1).U = "TRAN" OrElse t(j + 1).U = "TRANSACTION")) Then depth += 1
                        Case "END"
                            If caseD > 0 Then
                                caseD -= 1
                            Else
                                depth -= 1
                                If depth = 0 Then Return j + 1
                            End If
                    End Select
                Next
                Return e
            Case "IF"
                Dim c = CondEnd(t, s + 1, e)
                Dim j = StmtEnd(t, c, e)
                Dim k = SkipWhile(t, j, e, Function(x) x.IsOp(";"))
                If k < e AndAlso t(k).U = "ELSE" Then Return StmtEnd(t, k + 1, e)
                Return j
            Case "CREATE", "ALTER"
                If s + 1 < e AndAlso (t(s + 1).U = "PROC" OrElse t(s + 1).U = "PROCEDURE" OrElse t(s + 1).U = "OR") Then Return e
        End Select
        Return GenericEnd(t, s, e)
    End Function

    ''' <summary>The IF condition runs up to the first statement keyword outside parentheses.</summary>
    Public Function CondEnd(t As List(Of Tok), s As Integer, e As Integer) As Integer
        Dim depth = 0, caseD = 0
        For j = s To e - 1
            If t(j).IsOp("(") Then depth += 1
            If t(j).IsOp(")") Then depth -= 1
            If depth = 0 Then
                Dim u = t(j).U
                If u = "CASE" Then
                    caseD += 1
                ElseIf u = "END" AndAlso caseD > 0 Then
                    caseD -= 1
                ElseIf caseD = 0 AndAlso StmtStarts.Contains(u) AndAlso u <> "END" Then
                    Return j
                End If
            End If
        Next
        Return e
    End Function

    Private Function GenericEnd(t As List(Of Tok), s As Integer, e As Integer) As Integer
        Dim lead = t(s).U, depth = 0, caseD = 0, seenSet = False, seenValues = False
        For j = s + 1 To e - 1
            Dim k = t(j)
            If k.IsOp("(") Then depth += 1
            If k.IsOp(")") Then depth -= 1
            If depth <> 0 Then Continue For
            If k.IsOp(";") Then Return j + 1
            Dim u = k.U
            If u = "CASE" Then caseD += 1 : Continue For
            If u = "END" AndAlso caseD > 0 Then caseD -= 1 : Continue For
            If u = "VALUES" Then seenValues = True
            If caseD > 0 OrElse Not StmtStarts.Contains(u) Then Continue For
            If t(j - 1).IsOp(".") Then Continue For
            If lead = "UPDATE" AndAlso u = "SET" AndAlso Not seenSet Then seenSet = True : Continue For
            If lead = "INSERT" AndAlso u = "SELECT" AndAlso Not seenValues Then Continue For
            If u = "SELECT" AndAlso (t(j - 1).U = "UNION" OrElse t(j - 1).U = "ALL" OrElse t(j - 1).U = "EXCEPT" OrElse t(j - 1).U = "INTERSECT") Then Continue For
            Return j
        Next
        Return e
    End Function

    ''' <summary>First index from i (up to e) whose token fails the test.</summary>
    Public Function SkipWhile(t As List(Of Tok), i As Integer, e As Integer, test As Func(Of Tok, Boolean)) As Integer
        While i < e AndAlso test(t(i))
            i += 1
        End While
        Return i
    End Function

    ''' <summary>Reads a name that may be qualified (dbo.[x]); returns its last part.</summary>
    Public Function ReadName(t As List(Of Tok), ByRef j As Integer, e As Integer) As String
        Dim name = t(j).Text
        j += 1
        While j + 1 < e AndAlso t(j).IsOp(".")
            name = t(j + 1).Text : j += 2
        End While
        Return name
    End Function

    ''' <summary>Splits t[s,e) at commas outside parentheses.</summary>
    Public Function SplitCommas(t As List(Of Tok), s As Integer, e As Integer) As List(Of (S As Integer, E As Integer))
        Dim r As New List(Of (S As Integer, E As Integer))
        Dim depth = 0, st = s
        For j = s To e - 1
            If t(j).IsOp("(") Then depth += 1
            If t(j).IsOp(")") Then depth -= 1
            If depth = 0 AndAlso t(j).IsOp(",") Then
                r.Add((st, j)) : st = j + 1
            End If
        Next
        If st < e Then r.Add((st, e))
        Return r
    End Function

    Public Function Join(t As List(Of Tok), s As Integer, e As Integer) As String
        Dim sb As New StringBuilder
        For j = s To e - 1
            If j > s Then sb.Append(" "c)
            sb.Append(t(j).Sql())
        Next
        Return sb.ToString()
    End Function

    ' ---- values --------------------------------------------------------------------------------

    Private ReadOnly DateLike As New Regex("^(\d{4})[-/](\d{1,2})[-/](\d{1,2})(?:[ T](\d{1,2}):(\d{1,2})(?::(\d{1,2})(?:\.(\d+))?)?)?$")

    ''' <summary>A string that looks like a date becomes the one sortable form the database keeps.</summary>
    Public Function NormDate(s As String) As String
        Dim m = DateLike.Match(s.Trim())
        If Not m.Success Then Return s
        Dim g = Function(i As Integer) If(m.Groups(i).Success, Integer.Parse(m.Groups(i).Value, CultureInfo.InvariantCulture), 0)
        Dim ms = 0
        If m.Groups(7).Success Then ms = Integer.Parse((m.Groups(7).Value & "00").Substring(0, 3), CultureInfo.InvariantCulture)
        If g(2) < 1 OrElse g(2) > 12 OrElse g(3) < 1 OrElse g(3) > DateTime.DaysInMonth(g(1), g(2)) OrElse g(4) > 23 OrElse g(5) > 59 OrElse g(6) > 59 Then Return s
        Return New DateTime(g(1), g(2), g(3), g(4), g(5), g(6), ms).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
    End Function

    Public Function IsCharType(type As String) As Boolean
        If type Is Nothing Then Return False
        Dim b = type.ToLowerInvariant()
        Return b.Contains("char") OrElse b.Contains("text") OrElse b = "sysname" OrElse b = "xml" OrElse b.StartsWith("uniqueidentifier")
    End Function

    Public Function IsIntType(type As String) As Boolean
        Dim b = If(type, "").ToLowerInvariant()
        Return b = "int" OrElse b = "bigint" OrElse b = "smallint" OrElse b = "tinyint" OrElse b = "bit" OrElse b = "integer"
    End Function

    ''' <summary>Converts a value to what a variable or parameter of the declared type holds.</summary>
    Public Function Coerce(v As Object, type As String) As Object
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return Nothing
        Dim b = If(type, "").ToLowerInvariant()
        Dim p = b.IndexOf("("c)
        If p >= 0 Then b = b.Substring(0, p).Trim()
        If IsIntType(b) Then
            If TypeOf v Is String Then
                Dim s = CStr(v).Trim()
                If s = "" Then Return 0L
                Dim l As Long
                If Long.TryParse(s, NumberStyles.Integer, CultureInfo.InvariantCulture, l) Then Return l
                Throw New SqlError("Conversion failed when converting the nvarchar value '" & s & "' to data type " & b & ".")
            End If
            ' Integer types get no range check, and bit keeps the number as it is, so 5 stays 5 in
            ' a bit and 300 fits a tinyint here. SQL Server stores 1 for any nonzero bit and
            ' raises an arithmetic overflow error for an integer out of its type's range.
            Return Convert.ToInt64(Math.Truncate(Convert.ToDouble(v, CultureInfo.InvariantCulture)))
        End If
        Select Case b
            Case "float", "real", "money", "smallmoney", "decimal", "numeric"
                ' Decimal, numeric, money and smallmoney values become Double here, so they carry
                ' binary floating-point rounding. SQL Server instead keeps them as exact scaled
                ' decimals.
                Return Convert.ToDouble(v, CultureInfo.InvariantCulture)
            Case "datetime", "smalldatetime", "date", "datetime2"
                ' Every date type becomes text with a time part to the millisecond, so a date
                ' variable keeps its hours here. In SQL Server, date drops the time, and datetime
                ' rounds milliseconds to steps of .000, .003 and .007.
                If TypeOf v Is DateTime Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
                Return NormDate(Convert.ToString(v, CultureInfo.InvariantCulture))
        End Select
        If IsCharType(b) Then
            Dim s As String
            If TypeOf v Is Double Then
                s = CDbl(v).ToString("R", CultureInfo.InvariantCulture)
            Else
                s = Convert.ToString(v, CultureInfo.InvariantCulture)
            End If
            Dim m = Regex.Match(If(type, ""), "\(\s*(\d+)\s*\)")
            ' Only a length written in parentheses shortens the value, and char and nchar are not
            ' padded with spaces. SQL Server pads fixed-length types to their full length, and a
            ' variable declared as varchar without a length holds only one character there.
            If m.Success AndAlso s.Length > CInt(m.Groups(1).Value) Then s = s.Substring(0, CInt(m.Groups(1).Value))
            Return s
        End If
        Return v
    End Function
End Module

''' <summary>Turns one T-SQL statement (a token range) into SQLite text; collects the @variables it uses.</summary>
Public Class Rewriter
    Public ReadOnly Params As New List(Of String)
    Private ReadOnly sc As Scope
    Private ReadOnly sess As Session
    Public Const NowLocal As String = "strftime('%Y-%m-%d %H:%M:%f','now','localtime')"
    Public Const NowUtc As String = "strftime('%Y-%m-%d %H:%M:%f','now')"

    Public Sub New(scope As Scope, session As Session)
        sc = scope : sess = session
    End Sub

    Public Function Run(t As List(Of Tok), s As Integer, e As Integer) As String
        Dim out As New List(Of String)
        insertCols.Clear()
        MapInsertValues(t, s, e)
        Emit(t, s, e, out)
        Return String.Join(" ", out)
    End Function

    Private Sub Emit(t As List(Of Tok), s As Integer, e As Integer, out As List(Of String))
        Dim depth = 0
        Dim pend As New Dictionary(Of Integer, String)
        Dim i = s
        While i < e
            Dim k = t(i)
            Dim nx = If(i + 1 < e, t(i + 1), Nothing)
            Select Case k.Kind
                Case TK.Str
                    out.Add("'" & Literal(t, i, s).Replace("'", "''") & "'")
                Case TK.Var
                    If Not Params.Contains(k.Text, StringComparer.OrdinalIgnoreCase) Then Params.Add(k.Text)
                    out.Add(k.Text)
                Case TK.SysVar
                    out.Add(SysVar(k.Text))
                Case TK.Num
                    out.Add(k.Text)
                Case TK.Op
                    Select Case k.Text
                        Case "("
                            depth += 1 : out.Add("(")
                        Case ")"
                            If pend.ContainsKey(depth) Then
                                out.Add("LIMIT " & pend(depth)) : pend.Remove(depth)
                            End If
                            depth -= 1 : out.Add(")")
                        Case "+"
                            ' The plus sign becomes '||' as soon as either operand looks like
                            ' text, so '1' + 1 gives '11' here. SQL Server converts the string to
                            ' a number by data type precedence and gives 2.
                            out.Add(If(TextOperand(t, i, s, e), "||", "+"))
                        Case Else
                            out.Add(k.Text)
                    End Select
                Case TK.QName, TK.Word
                    ' schema prefix dbo. goes
                    If String.Equals(k.Text, "dbo", StringComparison.OrdinalIgnoreCase) AndAlso nx IsNot Nothing AndAlso nx.IsOp(".") AndAlso i + 2 < e Then
                        i += 2 : Continue While
                    End If
                    If k.Kind = TK.QName Then
                        out.Add(k.Sql())
                        Exit Select
                    End If
                    Dim u = k.U
                    Dim call_ = nx IsNot Nothing AndAlso nx.IsOp("(")
                    Dim prev = If(out.Count > 0, out(out.Count - 1).ToUpperInvariant(), "")
                    If u = "TOP" AndAlso (prev = "SELECT" OrElse prev = "DISTINCT" OrElse prev = "ALL") AndAlso nx IsNot Nothing Then
                        Dim lim As String
                        If call_ Then
                            Dim m = MatchParen(t, i + 1, e)
                            Dim inner As New List(Of String)
                            Emit(t, i + 2, m, inner)
                            lim = "(" & String.Join(" ", inner) & ")"
                            i = m + 1
                        Else
                            lim = nx.Text : i += 2
                        End If
                        If i < e AndAlso t(i).U = "PERCENT" Then Throw New SqlError("TOP ... PERCENT is not supported by this stand-in.")
                        ' WITH TIES is dropped, so exactly n rows come back here. SQL Server also
                        ' returns the rows that tie with the last one on the ORDER BY values.
                        If i + 1 < e AndAlso t(i).U = "WITH" AndAlso t(i + 1).U = "TIES" Then i += 2
                        pend(depth) = lim
                        Continue While
                    End If
                    ' strftime with %f keeps only milliseconds, so SYSDATETIME here has the same
                    ' precision as GETDATE. In SQL Server, SYSDATETIME is precise to 100
                    ' nanoseconds.
                    If (u = "GETDATE" OrElse u = "SYSDATETIME" OrElse u = "GETUTCDATE") AndAlso call_ AndAlso i + 2 < e AndAlso t(i + 2).IsOp(")") Then
                        out.Add(If(u = "GETUTCDATE", NowUtc, NowLocal)) : i += 3 : Continue While
                    End If
                    If u = "CURRENT_TIMESTAMP" Then
                        out.Add(NowLocal) : Exit Select
                    End If
                    If u = "ISNULL" AndAlso call_ Then
                        out.Add("ifnull") : Exit Select
                    End If
                    If u = "LEN" AndAlso call_ Then
                        ' SQLite's length counts trailing spaces, but SQL Server's LEN leaves them
                        ' out, so LEN('ab  ') gives 4 here and 2 in SQL Server.
                        out.Add("length") : Exit Select
                    End If
                    If (u = "NVARCHAR" OrElse u = "VARCHAR" OrElse u = "VARBINARY" OrElse u = "NCHAR" OrElse u = "CHAR") AndAlso call_ AndAlso i + 3 < e AndAlso t(i + 2).U = "MAX" AndAlso t(i + 3).IsOp(")") Then
                        out.Add(k.Text) : i += 4 : Continue While
                    End If
                    If u = "COLLATE" AndAlso nx IsNot Nothing Then
                        ' Whatever collation is named, a case-sensitive one included, becomes
                        ' case-insensitive NOCASE here. SQL Server compares by the collation
                        ' actually named.
                        out.Add("COLLATE NOCASE") : i += 2 : Continue While
                    End If
                    If u = "WITH" AndAlso call_ AndAlso i + 2 < e AndAlso t(i + 2).U = "NOLOCK" Then
                        i = MatchParen(t, i + 1, e) + 1 : Continue While
                    End If
                    out.Add(k.Text)
                    If u = "INSERT" AndAlso nx IsNot Nothing AndAlso nx.U <> "INTO" Then out.Add("INTO")
                    If u = "DELETE" AndAlso nx IsNot Nothing AndAlso nx.U <> "FROM" Then out.Add("FROM")
            End Select
            i += 1
        End While
        If pend.ContainsKey(0) Then out.Add("LIMIT " & pend(0))
    End Sub

    ' ---- a date-like literal is normalized unless it goes to a known column that is no date ----

    Private ReadOnly insertCols As New Dictionary(Of Integer, String)

    Private Sub MapInsertValues(t As List(Of Tok), s As Integer, e As Integer)
        If t(s).U <> "INSERT" Then Return
        Dim j = SkipWhile(t, s + 1, e, Function(x) Not x.IsOp("(") AndAlso x.U <> "VALUES" AndAlso x.U <> "SELECT")
        If j >= e OrElse Not t(j).IsOp("(") Then Return
        Dim m = MatchParen(t, j, e)
        Dim names = SplitCommas(t, j + 1, m).Select(Function(r) t(r.E - 1).Text).ToList()
        j = m + 1
        If j >= e OrElse t(j).U <> "VALUES" Then Return
        j += 1
        While j < e AndAlso t(j).IsOp("(")
            m = MatchParen(t, j, e)
            Dim vals = SplitCommas(t, j + 1, m)
            For x = 0 To Math.Min(vals.Count, names.Count) - 1
                If vals(x).E - vals(x).S = 1 Then insertCols(vals(x).S) = names(x)
            Next
            j = m + 1
            If j < e AndAlso t(j).IsOp(",") Then j += 1
        End While
    End Sub

    Private Function Literal(t As List(Of Tok), i As Integer, s As Integer) As String
        Dim col As String = Nothing, v = t(i).Text
        If Not insertCols.TryGetValue(i, col) AndAlso i - 2 >= s AndAlso t(i - 2).IsName() AndAlso
                {"=", "<>", "!=", "<", ">", "<=", ">="}.Contains(t(i - 1).Text) AndAlso t(i - 1).Kind = TK.Op Then col = t(i - 2).Text
        Dim ty = If(col Is Nothing, Nothing, Engine.TypeOfColumnName(col))
        If ty Is Nothing Then Return NormDate(v)
        If Not (ty.Contains("date") OrElse ty.Contains("time")) Then Return v
        If v.Trim() = "" Then Return "1900-01-01 00:00:00.000"           ' as SQL Server converts ''
        Dim n = NormDate(v), d As DateTime
        If n <> v Then Return n
        If DateTime.TryParse(v, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        Throw New SqlError("Conversion failed when converting date and/or time from character string.")
    End Function

    Private Function SysVar(name As String) As String
        Select Case name.ToUpperInvariant()
            Case "@@IDENTITY" : Return "scope_identity()"
            Case "@@ROWCOUNT" : Return If(sess Is Nothing, 0L, sess.RowCount).ToString(CultureInfo.InvariantCulture)
            Case "@@VERSION" : Return "'Microsoft SQL Server stand-in (SQLite " & Engine.SqliteVersion & ")'"
            Case "@@SPID" : Return If(sess Is Nothing, 0, sess.Spid).ToString(CultureInfo.InvariantCulture)
            ' Fixed value here; SQL Server returns the name of the server instance.
            Case "@@SERVERNAME" : Return "'localhost'"
            Case "@@LANGUAGE" : Return "'us_english'"
            ' @@TRANCOUNT and @@ERROR always give 0 here, even inside an open transaction or after
            ' a failed statement. SQL Server reports the transaction nesting level and the number
            ' of the last error.
            Case "@@TRANCOUNT", "@@ERROR", "@@OPTIONS" : Return "0"
            Case "@@MAX_PRECISION" : Return "38"
            ' An unknown @@ name quietly becomes NULL here. SQL Server rejects it with a "Must
            ' declare the scalar variable" error.
            Case Else : Return "NULL"
        End Select
    End Function

    ' ---- '+' on strings becomes '||' ---------------------------------------------------------

    Private Function TextOperand(t As List(Of Tok), i As Integer, s As Integer, e As Integer) As Boolean
        Dim j = i - 1
        If j >= s Then
            Dim st = j
            If t(j).IsOp(")") Then
                Dim d = 0
                For p = j To s Step -1
                    If t(p).IsOp(")") Then d += 1
                    If t(p).IsOp("(") Then
                        d -= 1
                        If d = 0 Then st = p : Exit For
                    End If
                Next
                If st > s AndAlso t(st - 1).Kind = TK.Word Then st -= 1
            ElseIf t(j).U = "END" Then
                Dim d = 0
                For p = j To s Step -1
                    If t(p).U = "END" Then d += 1
                    If t(p).U = "CASE" Then
                        d -= 1
                        If d = 0 Then st = p : Exit For
                    End If
                Next
            ElseIf j - 2 >= s AndAlso t(j - 1).IsOp(".") Then
                st = j
            End If
            If IsText(t, st, e) Then Return True
        End If
        Return IsText(t, i + 1, e)
    End Function

    Private Function IsText(t As List(Of Tok), p As Integer, e As Integer) As Boolean
        If p >= e Then Return False
        Dim k = t(p)
        Select Case k.Kind
            Case TK.Str : Return True
            Case TK.Num, TK.SysVar : Return False
            Case TK.Var
                Return sc IsNot Nothing AndAlso IsCharType(sc.VarType(k.Text))
            Case TK.Op
                Return k.IsOp("(") AndAlso IsText(t, p + 1, e)
        End Select
        Dim u = k.U
        If u = "CASE" Then
            Dim d = 0
            For j = p + 1 To e - 1
                If t(j).U = "CASE" Then d += 1
                If t(j).U = "END" Then d -= 1
                If d = 0 AndAlso (t(j).U = "THEN" OrElse t(j).U = "ELSE") Then Return IsText(t, j + 1, e)
            Next
            Return False
        End If
        If k.Kind = TK.Word AndAlso p + 1 < e AndAlso t(p + 1).IsOp("(") Then
            Select Case u
                Case "CAST"
                    Dim m = MatchParen(t, p + 1, e), d = 0
                    For j = p + 2 To m - 1
                        If t(j).IsOp("(") Then d += 1
                        If t(j).IsOp(")") Then d -= 1
                        If d = 0 AndAlso t(j).U = "AS" AndAlso j + 1 < m Then Return IsCharType(t(j + 1).Text)
                    Next
                    Return False
                Case "CONVERT" : Return p + 2 < e AndAlso IsCharType(t(p + 2).Text)
                Case "LTRIM", "RTRIM", "UPPER", "LOWER", "SUBSTRING", "REPLACE", "LEFT", "RIGHT", "STR", "CHAR", "NCHAR", "REPLICATE", "SPACE", "STUFF"
                    Return True
                Case "ISNULL", "COALESCE", "IFNULL", "NULLIF"
                    Return IsText(t, p + 2, e)
            End Select
            Return False
        End If
        If p + 2 < e AndAlso t(p + 1).IsOp(".") Then Return IsText(t, p + 2, e)
        Return IsCharType(Engine.TypeOfColumnName(k.Text))
    End Function
End Class
