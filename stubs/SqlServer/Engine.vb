' The SQLite side of the SQL Server stand-in: the database file, the declared SQL Server type of
' every column (kept in __bv_columns), the stored procedures (kept in __bv_procs), and a small
' interpreter for T-SQL batches and procedure bodies (DECLARE, SET, IF/ELSE, BEGIN/END, EXEC,
' RETURN, CREATE TABLE/PROCEDURE); every other statement is rewritten and handed to SQLite.
Imports System.Data
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

''' <summary>
''' Stands in for SQL Server by keeping each table's declared T-SQL types and each procedure's text
''' in SQLite side tables, interpreting control statements itself and rewriting the rest for SQLite.
''' Unlike SQL Server, it has no transactions, WHILE loops, table variables or output parameter
''' values, and it drops foreign keys and identity seeds when a table is created.
''' </summary>
Public Class Scope
    Public ReadOnly Vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Public ReadOnly Types As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Public InProc As Boolean
    Public NoCount As Boolean
    Public Returned As Boolean

    Public Function VarType(name As String) As String
        Dim t As String = Nothing
        Types.TryGetValue(name, t)
        Return t
    End Function

    Public Sub Declare_(name As String, type As String, value As Object)
        Types(name) = type
        Vars(name) = Coerce(value, type)
    End Sub
End Class

Public Class ProcParam
    Public Name As String, Type As String, DefaultText As String
End Class

Public Class ProcDef
    Public Name As String
    Public Params As New List(Of ProcParam)
    Public Body As String
End Class

Public Class ResultCol
    Public Name As String
    Public Type As String
End Class

Public Module Engine
    Public Db As SqliteConnection
    Public ReadOnly Gate As New Object       ' all SQLite work is done holding this lock
    Public Current As Session                ' the session whose request is running (under Gate)
    Public SqliteVersion As String = ""
    Private ReadOnly Cols As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)    ' "table|column" -> type
    Private ReadOnly ByName As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)  ' "column" -> type
    Private ReadOnly IdentTables As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly Procs As New Dictionary(Of String, ProcDef)(StringComparer.OrdinalIgnoreCase)

    Public Sub Open(path As String, fresh As Boolean)
        If fresh Then
            For Each suffix In {"", "-journal", "-wal", "-shm"}
                If File.Exists(path & suffix) Then File.Delete(path & suffix)
            Next
        ElseIf Not File.Exists(path) Then
            Throw New FileNotFoundException("database file not found (use --init to create it): " & path)
        End If
        Db = New SqliteConnection(New SqliteConnectionStringBuilder With {.DataSource = path, .Pooling = False}.ToString())
        Db.Open()
        SqliteVersion = Db.ServerVersion
        Exec("PRAGMA synchronous=OFF")
        Exec("CREATE TABLE IF NOT EXISTS __bv_columns (tbl TEXT COLLATE NOCASE, col TEXT COLLATE NOCASE, type TEXT, ident INTEGER, pos INTEGER)")
        Exec("CREATE TABLE IF NOT EXISTS __bv_procs (name TEXT PRIMARY KEY COLLATE NOCASE, params TEXT, body TEXT)")
        ' SQL Server's SCOPE_IDENTITY only sees inserts made in the current scope. This one
        ' returns the session's last identity from any insert, including one made inside a
        ' procedure the batch called.
        Db.CreateFunction(Of Object)("scope_identity", Function() If(Current Is Nothing, Nothing, Current.LastIdentity), False)
        Db.CreateFunction(Of String, Object)("ident_current", AddressOf IdentCurrent, False)
        For Each r In Query("SELECT tbl, col, type, ident FROM __bv_columns ORDER BY tbl, pos")
            AddColumn(CStr(r(0)), CStr(r(1)), CStr(r(2)), Convert.ToInt64(r(3)) <> 0)
        Next
    End Sub

    ' ---- small helpers on the one connection ----

    Private Function Cmd(sql As String, args As Object()) As SqliteCommand
        Dim c = Db.CreateCommand()
        c.CommandText = sql
        For i = 0 To args.Length - 1
            c.Parameters.AddWithValue("$p" & i, If(args(i), DBNull.Value))
        Next
        Return c
    End Function

    Public Sub Exec(sql As String, ParamArray args As Object())
        Using c = Cmd(sql, args)
            c.ExecuteNonQuery()
        End Using
    End Sub

    Public Function Scalar(sql As String, ParamArray args As Object()) As Object
        Using c = Cmd(sql, args)
            Dim v = c.ExecuteScalar()
            Return If(TypeOf v Is DBNull, Nothing, v)
        End Using
    End Function

    Public Function Query(sql As String, ParamArray args As Object()) As List(Of Object())
        Dim r As New List(Of Object())
        Using c = Cmd(sql, args), rd = c.ExecuteReader()
            While rd.Read()
                Dim a(rd.FieldCount - 1) As Object
                rd.GetValues(a)
                r.Add(a)
            End While
        End Using
        Return r
    End Function

    Private Function BareName(n As String) As String
        If n Is Nothing Then Return Nothing
        Dim t = Tokenize(n)
        Return If(t.Count = 0, n, t(t.Count - 1).Text)
    End Function

    Public Function TableExists(name As String) As Boolean
        Return Scalar("SELECT 1 FROM sqlite_master WHERE type IN ('table','view') AND name = $p0 COLLATE NOCASE", name) IsNot Nothing
    End Function

    ''' <summary>SQL Server's IDENT_CURRENT: the last identity value handed out for the table (rows
    ''' deleted or not); the seed (1) when the table never had a row; NULL for no such table.</summary>
    Private Function IdentCurrent(name As String) As Object
        name = BareName(name)
        If name Is Nothing OrElse Not TableExists(name) Then Return Nothing
        Dim v As Object = Nothing
        If Scalar("SELECT 1 FROM sqlite_master WHERE name = 'sqlite_sequence'") IsNot Nothing Then
            v = Scalar("SELECT seq FROM sqlite_sequence WHERE name = $p0 COLLATE NOCASE", name)
        End If
        ' A table declared with IDENTITY(seed, increment) still reports 1 here, because the seed
        ' is dropped at creation; SQL Server reports the declared seed.
        Return If(v, CObj(1L))
    End Function

    ' ---- declared column types ----

    Private Sub AddColumn(tbl As String, col As String, type As String, ident As Boolean)
        Cols(tbl & "|" & col) = type
        If Not ByName.ContainsKey(col) Then ByName(col) = type
        If ident Then IdentTables.Add(tbl)
    End Sub

    Public Function TypeOfColumn(tbl As String, col As String) As String
        Dim t As String = Nothing
        If tbl IsNot Nothing AndAlso Cols.TryGetValue(tbl & "|" & col, t) Then Return t
        Return Nothing
    End Function

    Public Function TypeOfColumnName(col As String) As String
        Dim t As String = Nothing
        ByName.TryGetValue(If(col, ""), t)
        Return t
    End Function

    Public Function HasIdentity(tbl As String) As Boolean
        Return IdentTables.Contains(tbl)
    End Function

    Public Sub SaveColumns(tbl As String, list As List(Of (Col As String, Type As String, Ident As Boolean)))
        DropColumns(tbl)
        For i = 0 To list.Count - 1
            Exec("INSERT INTO __bv_columns VALUES ($p0,$p1,$p2,$p3,$p4)", tbl, list(i).Col, list(i).Type, If(list(i).Ident, 1L, 0L), CLng(i))
            AddColumn(tbl, list(i).Col, list(i).Type, list(i).Ident)
        Next
    End Sub

    Public Sub DropColumns(tbl As String)
        Exec("DELETE FROM __bv_columns WHERE tbl = $p0", tbl)
        For Each k In Cols.Keys.Where(Function(x) x.StartsWith(tbl & "|", StringComparison.OrdinalIgnoreCase)).ToList()
            Cols.Remove(k)
        Next
        IdentTables.Remove(tbl)
        ByName.Clear()
        For Each kv In Cols
            Dim c = kv.Key.Substring(kv.Key.IndexOf("|"c) + 1)
            If Not ByName.ContainsKey(c) Then ByName(c) = kv.Value
        Next
    End Sub

    ' ---- stored procedures ----

    Public Sub SaveProc(p As ProcDef)
        Dim ps = String.Join(ChrW(10), p.Params.Select(Function(x) x.Name & ChrW(9) & x.Type & ChrW(9) & If(x.DefaultText Is Nothing, "0", "1" & x.DefaultText)))
        Exec("INSERT OR REPLACE INTO __bv_procs VALUES ($p0,$p1,$p2)", p.Name, ps, p.Body)
        Procs.Clear()
    End Sub

    Public Sub DropProc(name As String)
        Exec("DELETE FROM __bv_procs WHERE name = $p0", name)
        Procs.Clear()
    End Sub

    Public Function GetProc(name As String) As ProcDef
        Dim p As ProcDef = Nothing
        If Procs.TryGetValue(name, p) Then Return p
        Dim rows = Query("SELECT name, params, body FROM __bv_procs WHERE name = $p0", name)
        If rows.Count = 0 Then Return Nothing
        p = New ProcDef With {.Name = CStr(rows(0)(0)), .Body = CStr(rows(0)(2))}
        For Each line In CStr(rows(0)(1)).Split(ChrW(10))
            If line = "" Then Continue For
            Dim f = line.Split(ChrW(9))
            p.Params.Add(New ProcParam With {.Name = f(0), .Type = f(1), .DefaultText = If(f(2).StartsWith("1"), f(2).Substring(1), Nothing)})
        Next
        Procs(name) = p
        Return p
    End Function

    ''' <summary>Runs a T-SQL script split at lines that are just GO (used by --init).</summary>
    Public Sub RunScript(text As String)
        Dim batches = Regex.Split(text, "^[ \t]*GO[ \t]*;?[ \t]*\r?$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
        SyncLock Gate
            Dim sess As New Session(Nothing, 0)
            Current = sess
            ' The whole script runs in one SQLite transaction, so a failing batch also undoes
            ' every batch before it, whereas SQL Server would keep the earlier batches committed.
            Exec("BEGIN")
            For n = 0 To batches.Length - 1
                If batches(n).Trim() = "" Then Continue For
                Try
                    Call New Runner(sess, New TokenWriter()).RunText(batches(n), New Scope())
                Catch ex As Exception
                    Exec("ROLLBACK")
                    Dim head = batches(n).Trim()
                    Throw New SqlError("batch " & (n + 1) & " failed: " & ex.Message & ControlChars.Lf & "  in: " & If(head.Length > 300, head.Substring(0, 300) & " ...", head))
                End Try
            Next
            Exec("COMMIT")
            Current = Nothing
        End SyncLock
    End Sub
End Module

''' <summary>Runs T-SQL batches and procedure bodies for one session, writing reply tokens.</summary>
Public Class Runner
    Private ReadOnly sess As Session
    Private ReadOnly w As TokenWriter
    Public Const CmdSelect As UShort = &HC1, CmdInsert As UShort = &HC3, CmdDelete As UShort = &HC4, CmdUpdate As UShort = &HC5

    Public Sub New(session As Session, writer As TokenWriter)
        sess = session : w = writer
    End Sub

    Public Sub RunText(sql As String, sc As Scope)
        Dim t = Tokenize(sql)
        RunBlock(t, 0, t.Count, sc)
    End Sub

    Private Sub RunBlock(t As List(Of Tok), s As Integer, e As Integer, sc As Scope)
        Dim i = s
        While i < e AndAlso Not sc.Returned
            If t(i).IsOp(";") Then
                i += 1 : Continue While
            End If
            Dim en = StmtEnd(t, i, e)
            RunStmt(t, i, en, sc)
            i = en
        End While
    End Sub

    Private Sub StmtDone(sc As Scope, cmd As UShort, count As Long)
        Dim st As UShort = &H1US
        If count >= 0 AndAlso Not sc.NoCount Then st = st Or &H10US
        w.Done(If(sc.InProc, CByte(&HFF), CByte(&HFD)), st, cmd, Math.Max(count, 0))
    End Sub

    Private Sub RunStmt(t As List(Of Tok), s As Integer, e As Integer, sc As Scope)
        While e > s AndAlso t(e - 1).IsOp(";")
            e -= 1
        End While
        If s >= e Then Return
        Dim u = t(s).U, u1 = If(s + 1 < e, t(s + 1).U, "")
        Select Case u
            Case "BEGIN"
                ' BEGIN TRAN here, and COMMIT or ROLLBACK below, do nothing, so every statement
                ' takes effect at once and a ROLLBACK undoes nothing, unlike SQL Server.
                If u1 = "TRAN" OrElse u1 = "TRANSACTION" Then Return
                RunBlock(t, s + 1, e - 1, sc)
            Case "IF"
                Dim c = CondEnd(t, s + 1, e)
                Dim ok = Convert.ToInt64(Eval(t, s + 1, c, sc, True)) <> 0
                Dim te = StmtEnd(t, c, e), k = SkipWhile(t, te, e, Function(x) x.IsOp(";"))
                If ok Then
                    RunStmt(t, c, te, sc)
                ElseIf k < e AndAlso t(k).U = "ELSE" Then
                    RunStmt(t, k + 1, StmtEnd(t, k + 1, e), sc)
                End If
            Case "DECLARE"
                For Each it In SplitCommas(t, s + 1, e)
                    If t(it.S).Kind <> TK.Var Then Throw New SqlError("Incorrect syntax near '" & t(it.S).Text & "'.")
                    Dim j = it.S + 1
                    If j < it.E AndAlso t(j).U = "AS" Then j += 1
                    If j < it.E AndAlso t(j).U = "TABLE" Then Throw New SqlError("Table variables are not supported by this stand-in.")
                    Dim eq = SkipWhile(t, j, it.E, Function(x) Not x.IsOp("="))
                    sc.Declare_(t(it.S).Text, TypeText(t, j, eq), If(eq < it.E, Eval(t, eq + 1, it.E, sc), Nothing))
                Next
            Case "SET"
                If s + 1 < e AndAlso t(s + 1).Kind = TK.Var Then
                    Dim name = t(s + 1).Text
                    If Not sc.Vars.ContainsKey(name) Then Throw New SqlError("Must declare the scalar variable """ & name & """.")
                    If s + 2 >= e OrElse Not t(s + 2).IsOp("=") Then Throw New SqlError("Incorrect syntax near '" & name & "'.")
                    sc.Vars(name) = Coerce(Eval(t, s + 3, e, sc), sc.VarType(name))
                ElseIf u1 = "NOCOUNT" Then
                    sc.NoCount = s + 2 < e AndAlso t(s + 2).U = "ON"
                End If                      ' other SET options (ANSI_NULLS, IDENTITY_INSERT, ...) change nothing here
            Case "EXEC", "EXECUTE"
                Exec_(t, s, e, sc)
            Case "RETURN"
                sc.Returned = True
            ' PRINT sends no message to the client, USE does not switch databases and GRANT or
            ' DENY change no permissions, where SQL Server does each of these.
            Case "PRINT", "USE", "GO", "COMMIT", "ROLLBACK", "GRANT", "DENY", "SAVE", "CHECKPOINT"
            Case "WHILE"
                Throw New SqlError("WHILE is not supported by this stand-in.")
            Case "CREATE", "ALTER"
                ' CREATE and ALTER both store the text with INSERT OR REPLACE. As a result, ALTER
                ' on a missing procedure creates it and CREATE on an existing one replaces it,
                ' while SQL Server raises an error in both cases.
                If u1 = "PROC" OrElse u1 = "PROCEDURE" OrElse u1 = "OR" Then
                    StoreProc(t, s, e)
                ElseIf u = "CREATE" AndAlso u1 = "TABLE" Then
                    CreateTable(t, s, e, sc)
                ElseIf u1 = "DATABASE" Then
                Else
                    Dim x = t.GetRange(s, e - s).Where(Function(k) k.U <> "CLUSTERED" AndAlso k.U <> "NONCLUSTERED").ToList()
                    ExecSql(x, 0, x.Count, sc)
                End If
            Case "DROP"
                Dim j = s + 2
                If j + 1 < e AndAlso t(j).U = "IF" AndAlso t(j + 1).U = "EXISTS" Then j += 2
                Dim names = SplitCommas(t, j, e).Select(Function(r) t(r.E - 1).Text).ToList()
                ' Dropping a procedure that does not exist succeeds silently even without IF
                ' EXISTS; SQL Server raises an error.
                If u1 = "PROC" OrElse u1 = "PROCEDURE" Then
                    For Each n In names
                        DropProc(n)
                    Next
                Else
                    ExecSql(t, s, e, sc)
                    If u1 = "TABLE" Then names.ForEach(AddressOf DropColumns)
                End If
            Case Else
                If u = "SELECT" AndAlso s + 2 < e AndAlso t(s + 1).Kind = TK.Var AndAlso t(s + 2).IsOp("=") Then
                    Throw New SqlError("SELECT @variable = ... is not supported by this stand-in.")
                End If
                ExecSql(t, s, e, sc)
        End Select
    End Sub

    Private Shared Function TypeText(t As List(Of Tok), s As Integer, e As Integer) As String
        Dim sb As New StringBuilder
        For j = s To e - 1
            If j > s AndAlso (t(j).Kind = TK.Word OrElse t(j).Kind = TK.Num) AndAlso (t(j - 1).Kind = TK.Word OrElse t(j - 1).Kind = TK.Num) Then sb.Append(" "c)
            sb.Append(t(j).Text)
        Next
        Return sb.ToString().ToLowerInvariant()
    End Function

    ' ---- expressions: asked of SQLite as SELECT <expr>, variables bound as parameters ----

    Public Function Eval(t As List(Of Tok), s As Integer, e As Integer, sc As Scope, Optional cond As Boolean = False) As Object
        If s >= e Then Throw New SqlError("Incorrect syntax: expression expected.")
        Dim rw As New Rewriter(sc, sess)
        Dim body = rw.Run(t, s, e)
        Using c = Db.CreateCommand()
            c.CommandText = If(cond, "SELECT CASE WHEN " & body & " THEN 1 ELSE 0 END", "SELECT " & body)
            Bind(c, rw.Params, sc)
            Dim v = c.ExecuteScalar()
            Return If(TypeOf v Is DBNull, Nothing, v)
        End Using
    End Function

    Private Shared Sub Bind(c As SqliteCommand, names As List(Of String), sc As Scope)
        For Each p In names
            If sc Is Nothing OrElse Not sc.Vars.ContainsKey(p) Then Throw New SqlError("Must declare the scalar variable """ & p & """.")
            c.Parameters.AddWithValue(p, If(sc.Vars(p), DBNull.Value))
        Next
    End Sub

    ' ---- EXEC ----

    Private Sub Exec_(t As List(Of Tok), s As Integer, e As Integer, sc As Scope)
        Dim j = s + 1
        If j < e AndAlso t(j).IsOp("(") Then
            Dim m = MatchParen(t, j, e)
            RunText(Convert.ToString(Eval(t, j + 1, m, sc), CultureInfo.InvariantCulture), New Scope With {.InProc = sc.InProc, .NoCount = sc.NoCount})
            Return
        End If
        If j + 1 < e AndAlso t(j).Kind = TK.Var AndAlso t(j + 1).IsOp("=") Then j += 2   ' EXEC @ret = proc: the status is not kept
        If j >= e Then Throw New SqlError("Incorrect syntax near 'EXEC'.")
        Dim name = ReadName(t, j, e)
        Dim named As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Dim positional As New List(Of Object)
        Dim namedTypes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each a In SplitCommas(t, j, e)
            Dim b = a.E
            ' OUTPUT is stripped and nothing is written back, so a caller's variable passed as
            ' OUTPUT keeps its old value, unlike SQL Server.
            If b - 1 > a.S AndAlso (t(b - 1).U = "OUTPUT" OrElse t(b - 1).U = "OUT") Then b -= 1
            If b - a.S >= 3 AndAlso t(a.S).Kind = TK.Var AndAlso t(a.S + 1).IsOp("=") Then
                named(t(a.S).Text) = Eval(t, a.S + 2, b, sc)
                If b - a.S = 3 AndAlso t(a.S + 2).Kind = TK.Var Then namedTypes(t(a.S).Text) = sc.VarType(t(a.S + 2).Text)
            Else
                positional.Add(Eval(t, a.S, b, sc))
            End If
        Next
        If String.Equals(name, "sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            Dim stmt = If(positional.Count > 0, positional(0), If(named.ContainsKey("@stmt"), named("@stmt"), Nothing))
            Dim defs = If(positional.Count > 1, positional(1), If(named.ContainsKey("@params"), named("@params"), Nothing))
            ExecuteSql(Convert.ToString(stmt, CultureInfo.InvariantCulture), Convert.ToString(defs, CultureInfo.InvariantCulture), named, namedTypes, positional.Skip(2).ToList(), sc.InProc, sc.NoCount)
        Else
            CallProc(name, named, positional, sc.NoCount)
        End If
    End Sub

    ''' <summary>sp_executesql: runs stmt with the variables its parameter list declares.</summary>
    Public Sub ExecuteSql(stmt As String, defs As String, named As Dictionary(Of String, Object), namedTypes As Dictionary(Of String, String), positional As List(Of Object), inProc As Boolean, noCount As Boolean)
        Dim sc As New Scope With {.InProc = inProc, .NoCount = noCount}
        Dim k = 0
        If Not String.IsNullOrWhiteSpace(defs) Then
            Dim dt = Tokenize(defs)
            For Each it In SplitCommas(dt, 0, dt.Count)
                Dim nm = dt(it.S).Text, b = it.E
                If b - 1 > it.S AndAlso (dt(b - 1).U = "OUTPUT" OrElse dt(b - 1).U = "OUT") Then b -= 1
                Dim ts = it.S + 1
                If ts < b AndAlso dt(ts).U = "AS" Then ts += 1
                Dim v As Object = Nothing
                If named.ContainsKey(nm) Then
                    v = named(nm)
                ElseIf k < positional.Count Then
                    v = positional(k)
                End If
                k += 1
                sc.Declare_(nm, TypeText(dt, ts, b), v)
            Next
        End If
        For Each kv In named                         ' parameters sent without a declaration list
            If Not sc.Vars.ContainsKey(kv.Key) AndAlso kv.Key <> "@stmt" AndAlso kv.Key <> "@params" Then
                Dim ty As String = Nothing
                namedTypes.TryGetValue(kv.Key, ty)
                sc.Declare_(kv.Key, ty, kv.Value)
            End If
        Next
        RunText(If(stmt, ""), sc)
    End Sub

    Public Sub CallProc(name As String, named As Dictionary(Of String, Object), positional As List(Of Object), noCount As Boolean)
        Dim p = GetProc(name)
        If p Is Nothing Then Throw New SqlError("Could not find stored procedure '" & name & "'.")
        Dim sc As New Scope With {.InProc = True, .NoCount = noCount}
        For k = 0 To p.Params.Count - 1
            Dim pr = p.Params(k)
            Dim v As Object
            ' Named arguments that match no declared parameter are ignored, whereas SQL Server
            ' rejects the call with an error.
            If named.ContainsKey(pr.Name) Then
                v = named(pr.Name)
            ElseIf k < positional.Count Then
                v = positional(k)
            ElseIf pr.DefaultText IsNot Nothing Then
                Dim dt = Tokenize(pr.DefaultText)
                v = Eval(dt, 0, dt.Count, New Scope())
            Else
                Throw New SqlError("Procedure or function '" & p.Name & "' expects parameter '" & pr.Name & "', which was not supplied.")
            End If
            sc.Declare_(pr.Name, pr.Type, v)
        Next
        RunText(p.Body, sc)
    End Sub

    ' ---- CREATE PROCEDURE: stored as name, parameters and body text ----

    Private Sub StoreProc(t As List(Of Tok), s As Integer, e As Integer)
        Dim j = s + 1
        If t(j).U = "OR" Then j += 2
        j += 1
        Dim p As New ProcDef With {.Name = ReadName(t, j, e)}
        If j + 1 < e AndAlso t(j).IsOp(";") AndAlso t(j + 1).Kind = TK.Num Then j += 2
        Dim asAt = -1, depth = 0
        For k = j To e - 1
            If t(k).IsOp("(") Then depth += 1
            If t(k).IsOp(")") Then depth -= 1
            If depth = 0 AndAlso t(k).U = "AS" AndAlso t(k - 1).Kind <> TK.Var Then asAt = k : Exit For
        Next
        If asAt < 0 Then Throw New SqlError("Incorrect syntax near '" & p.Name & "': AS expected.")
        Dim ps = j, pe = asAt
        For k = ps To pe - 1
            If t(k).U = "WITH" Then pe = k : Exit For
        Next
        If pe > ps AndAlso t(ps).IsOp("(") AndAlso MatchParen(t, ps, pe) = pe - 1 Then
            ps += 1 : pe -= 1
        End If
        For Each it In SplitCommas(t, ps, pe)
            Dim b = it.E
            If b - 1 > it.S AndAlso {"OUTPUT", "OUT", "READONLY"}.Contains(t(b - 1).U) Then b -= 1
            Dim ts = it.S + 1
            If ts < b AndAlso t(ts).U = "AS" Then ts += 1
            Dim eq = SkipWhile(t, ts, b, Function(x) Not x.IsOp("="))
            p.Params.Add(New ProcParam With {.Name = t(it.S).Text, .Type = TypeText(t, ts, eq), .DefaultText = If(eq < b, Join(t, eq + 1, b), Nothing)})
        Next
        ' The body is kept as raw text and only parsed when the procedure is called, so a syntax
        ' error surfaces at EXEC time, not at CREATE time as in SQL Server.
        p.Body = t(asAt).Src.Substring(t(asAt).EndPos)
        SaveProc(p)
    End Sub

    ' ---- CREATE TABLE: SQL Server types kept aside, SQLite gets affinities ----

    Private Shared ReadOnly ColKw As New HashSet(Of String) From {
        "IDENTITY", "NOT", "NULL", "DEFAULT", "PRIMARY", "UNIQUE", "CONSTRAINT", "CHECK", "REFERENCES", "COLLATE", "ROWGUIDCOL", "SPARSE", "FOREIGN"}

    Private Shared Function Affinity(type As String) As String
        If IsIntType(type) Then Return "INTEGER"
        Dim b = type.ToLowerInvariant()
        If b.Contains("date") OrElse b.Contains("time") OrElse IsCharType(b) Then Return "TEXT"
        If b.StartsWith("float") OrElse b.StartsWith("real") Then Return "REAL"
        If b.Contains("binary") OrElse b = "image" Then Return "BLOB"
        Return "NUMERIC"
    End Function

    Private Sub CreateTable(t As List(Of Tok), s As Integer, e As Integer, sc As Scope)
        Dim j = s + 2
        Dim name = ReadName(t, j, e)
        If j >= e OrElse Not t(j).IsOp("(") Then Throw New SqlError("Incorrect syntax near '" & name & "'.")
        Dim m = MatchParen(t, j, e)
        Dim defs As New List(Of String), tcons As New List(Of (S As Integer, E As Integer))
        Dim list As New List(Of (Col As String, Type As String, Ident As Boolean))
        Dim identCol As String = Nothing
        Dim rw As New Rewriter(sc, sess)
        For Each it In SplitCommas(t, j + 1, m)
            Dim a = it.S, b = it.E
            If ColKw.Contains(t(a).U) OrElse t(a).U = "INDEX" Then tcons.Add(it) : Continue For
            Dim col = t(a).Text
            Dim k = SkipWhile(t, a + 1, b, Function(x) Not ColKw.Contains(x.U))
            Dim type = TypeText(t, a + 1, k)
            Dim parts As New List(Of String)
            Dim ident = False, pk = False
            While k < b
                Select Case t(k).U
                    Case "IDENTITY"
                        ident = True : k += 1
                        ' The IDENTITY(seed, increment) arguments are skipped. The column becomes
                        ' SQLite AUTOINCREMENT, which starts at 1 and steps by 1 whatever was
                        ' declared.
                        If k < b AndAlso t(k).IsOp("(") Then k = MatchParen(t, k, b) + 1
                    Case "PRIMARY"
                        pk = True
                        k = SkipWhile(t, k + 2, b, Function(x) {"CLUSTERED", "NONCLUSTERED", "ASC", "DESC"}.Contains(x.U))
                    Case "CONSTRAINT", "COLLATE" : k += 2
                    Case "NOT" : parts.Add("NOT NULL") : k += 2
                    Case "NULL" : parts.Add("NULL") : k += 1
                    Case "UNIQUE"
                        parts.Add("UNIQUE")
                        k = SkipWhile(t, k + 1, b, Function(x) x.U = "CLUSTERED" OrElse x.U = "NONCLUSTERED")
                    Case "DEFAULT", "CHECK"
                        Dim kw = t(k).U, x = k + 1, y As Integer
                        If x < b AndAlso t(x).IsOp("(") Then
                            y = MatchParen(t, x, b) + 1
                        ElseIf x + 1 < b AndAlso t(x).Kind = TK.Op Then
                            y = x + 2                                       ' -1
                        ElseIf x + 1 < b AndAlso t(x + 1).IsOp("(") Then
                            y = MatchParen(t, x + 1, b) + 1                 ' getdate()
                        Else
                            y = x + 1
                        End If
                        parts.Add(kw & " (" & rw.Run(t, x, y) & ")")
                        k = y
                    Case "REFERENCES", "FOREIGN"
                        ' REFERENCES clauses are dropped here, and table-level FOREIGN KEY
                        ' constraints are dropped below, so no foreign key is enforced, unlike SQL
                        ' Server.
                        k = SkipWhile(t, k + 1, b, Function(x) Not ColKw.Contains(x.U) OrElse x.U = "REFERENCES" OrElse x.U = "FOREIGN")
                    Case Else : k += 1
                End Select
            End While
            Dim aff = Affinity(type)
            Dim def = "[" & col & "] " & If(ident, "INTEGER PRIMARY KEY AUTOINCREMENT", aff & If(pk, " PRIMARY KEY", ""))
            If parts.Count > 0 Then def &= " " & String.Join(" ", parts)
            If aff = "TEXT" AndAlso IsCharType(type) Then def &= " COLLATE NOCASE"
            defs.Add(def)
            If ident Then identCol = col
            list.Add((col, type, ident))
        Next
        For Each it In tcons
            Dim x = t.GetRange(it.S, it.E - it.S)
            If x(0).U = "CONSTRAINT" Then x.RemoveRange(0, 2)
            If x.Count = 0 OrElse x(0).U = "FOREIGN" OrElse x(0).U = "INDEX" Then Continue For
            Dim w1 = x.FindIndex(Function(k) k.U = "WITH")
            If w1 > 0 Then x.RemoveRange(w1, x.Count - w1)
            Dim o1 = x.FindIndex(Function(k) k.U = "ON")
            If o1 > 0 AndAlso x(0).U <> "CHECK" Then x.RemoveRange(o1, x.Count - o1)
            x = x.Where(Function(k) Not {"CLUSTERED", "NONCLUSTERED", "ASC", "DESC"}.Contains(k.U)).ToList()
            If x(0).U = "PRIMARY" AndAlso identCol IsNot Nothing Then
                Dim keyCols = x.Where(Function(k) k.IsName() AndAlso k.U <> "PRIMARY" AndAlso k.U <> "KEY").ToList()
                If keyCols.Count = 1 AndAlso String.Equals(keyCols(0).Text, identCol, StringComparison.OrdinalIgnoreCase) Then Continue For
                x.RemoveAt(1) : x(0) = New Tok With {.Kind = TK.Word, .Text = "UNIQUE"}
            End If
            defs.Add(rw.Run(x, 0, x.Count))
        Next
        Engine.Exec("CREATE TABLE [" & name & "] (" & String.Join(", ", defs) & ")")
        SaveColumns(name, list)
        StmtDone(sc, 0, -1)
    End Sub

    ' ---- plain statements go to SQLite ----

    Private Sub ExecSql(t As List(Of Tok), s As Integer, e As Integer, sc As Scope)
        Dim rw As New Rewriter(sc, sess)
        Dim sql = rw.Run(t, s, e)
        Dim lead = t(s).U
        Dim count As Long = -1, cmdKind As UShort = 0
        Using c = Db.CreateCommand()
            c.CommandText = sql
            Bind(c, rw.Params, sc)
            Using rd = c.ExecuteReader()
                If rd.FieldCount > 0 Then
                    Dim n = rd.FieldCount
                    Dim schema = rd.GetSchemaTable()
                    Dim rows As New List(Of Object())
                    While rd.Read()
                        Dim a(n - 1) As Object
                        rd.GetValues(a)
                        rows.Add(a)
                    End While
                    Dim exprs As String() = Nothing
                    Dim names = SelectNames(t, s, e, n, exprs)
                    Dim cols As New List(Of ResultCol)
                    For i = 0 To n - 1
                        Dim sn = rd.GetName(i)
                        Dim nm = sn
                        If names IsNot Nothing AndAlso names(i) IsNot Nothing Then
                            nm = If(names(i) = "" OrElse String.Equals(names(i), sn, StringComparison.OrdinalIgnoreCase), names(i), sn)
                        End If
                        Dim ex = If(exprs IsNot Nothing AndAlso exprs(i) IsNot Nothing, exprs(i), sn)
                        cols.Add(New ResultCol With {.Name = nm, .Type = ColumnType(schema.Rows(i), ex, rows, i)})
                    Next
                    w.ResultSet(cols, rows)
                    count = rows.Count : cmdKind = CmdSelect
                ElseIf lead = "INSERT" OrElse lead = "UPDATE" OrElse lead = "DELETE" Then
                    count = rd.RecordsAffected
                    cmdKind = If(lead = "INSERT", CmdInsert, If(lead = "UPDATE", CmdUpdate, CmdDelete))
                End If
            End Using
        End Using
        If count >= 0 Then sess.RowCount = count
        If lead = "INSERT" AndAlso count > 0 Then
            Dim j = If(t(s + 1).U = "INTO", s + 2, s + 1)
            If j < e AndAlso HasIdentity(ReadName(t, j, e)) Then sess.LastIdentity = Scalar("SELECT last_insert_rowid()")
        End If
        StmtDone(sc, cmdKind, count)
    End Sub

    Private Shared ReadOnly AggRe As New Regex("^\s*(count|count_big|max|min|sum|avg)\s*\(\s*(?:distinct\s+)?(?:[\w\[\]""]+\s*\.\s*)?[\[""]?(\*|\w+)[\]""]?\s*\)\s*$", RegexOptions.IgnoreCase)

    ''' <summary>The SQL Server type to report: the declared type of the underlying column, else the
    ''' type an aggregate or function gives, else one inferred from the values.</summary>
    Private Shared Function ColumnType(info As DataRow, expr As String, rows As List(Of Object()), i As Integer) As String
        Dim bt = TryCast(info("BaseTableName"), String), bc = TryCast(info("BaseColumnName"), String)
        If bc IsNot Nothing Then
            Dim ty = If(TypeOfColumn(bt, bc), TypeOfColumnName(bc))
            If ty IsNot Nothing Then Return ty
        End If
        Dim m = AggRe.Match(expr)
        If m.Success Then
            Dim f = m.Groups(1).Value.ToLowerInvariant()
            If f = "count" Then Return "int"
            If f = "count_big" Then Return "bigint"
            Dim ty = TypeOfColumnName(m.Groups(2).Value)
            If ty IsNot Nothing AndAlso Not (f = "avg" AndAlso Not IsIntType(ty)) Then Return ty
        End If
        Dim low = Regex.Replace(expr, "\s+", "").ToLowerInvariant()
        If low.Contains("scope_identity(") OrElse low.Contains("ident_current(") OrElse low.Contains("@@identity") Then Return "numeric(38,0)"
        If low.Contains("getdate(") OrElse low.Contains("getutcdate(") OrElse low.Contains("strftime('%y-%m-%d%h:%m:%f'") Then Return "datetime"
        Dim anyStr = False, anyDbl = False, anyBig = False, maxLen = 0
        For Each r In rows
            Dim v = r(i)
            If TypeOf v Is String Then
                anyStr = True : maxLen = Math.Max(maxLen, CStr(v).Length)
            ElseIf TypeOf v Is Byte() Then
                anyStr = True : maxLen = Math.Max(maxLen, CType(v, Byte()).Length * 2)
            ElseIf TypeOf v Is Double Then
                anyDbl = True
            ElseIf TypeOf v Is Long AndAlso (CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue) Then
                anyBig = True
            End If
        Next
        ' Computed strings are reported as nvarchar(4000) or nvarchar(max), and fractional numbers
        ' as float. So a literal such as 1.5, which SQL Server types as numeric(2,1), comes back
        ' typed as float here.
        If anyStr Then Return If(maxLen > 4000, "nvarchar(max)", "nvarchar(4000)")
        If anyDbl Then Return "float"
        Return If(anyBig, "bigint", "int")
    End Function

    ''' <summary>Names the outer select list gives its columns: the alias, the column as written,
    ''' "" for an expression without alias, Nothing where SQLite's own name is kept (for *);
    ''' exprs gets each column's T-SQL expression (without the alias).</summary>
    Private Shared Function SelectNames(t As List(Of Tok), s As Integer, e As Integer, n As Integer, ByRef exprs As String()) As String()
        If t(s).U <> "SELECT" Then Return Nothing
        Dim j = s + 1
        If j < e AndAlso (t(j).U = "DISTINCT" OrElse t(j).U = "ALL") Then j += 1
        If j + 1 < e AndAlso t(j).U = "TOP" Then
            j = If(t(j + 1).IsOp("("), MatchParen(t, j + 1, e) + 1, j + 2)
            If j < e AndAlso t(j).U = "PERCENT" Then j += 1
            If j + 1 < e AndAlso t(j).U = "WITH" AndAlso t(j + 1).U = "TIES" Then j += 2
        End If
        Dim k = j, depth = 0
        Dim stops = {"FROM", "INTO", "WHERE", "GROUP", "ORDER", "HAVING", "UNION", "EXCEPT", "INTERSECT", "OPTION"}
        While k < e
            If t(k).IsOp("(") Then depth += 1
            If t(k).IsOp(")") Then depth -= 1
            If depth = 0 AndAlso (stops.Contains(t(k).U) OrElse t(k).IsOp(";")) Then Exit While
            k += 1
        End While
        Dim items = SplitCommas(t, j, k)
        Dim res(items.Count - 1) As String, ex(items.Count - 1) As String, star = -1
        For x = 0 To items.Count - 1
            Dim a = items(x).S, b = items(x).E
            ex(x) = Join(t, a, b)
            If (b - a = 1 AndAlso t(a).IsOp("*")) OrElse (b - a = 3 AndAlso t(b - 1).IsOp("*") AndAlso t(b - 2).IsOp(".")) Then
                If star >= 0 Then Return Nothing
                star = x
            ElseIf b - a >= 2 AndAlso (t(b - 1).IsName() OrElse (t(b - 1).Kind = TK.Str AndAlso t(b - 2).U = "AS")) AndAlso t(b - 1).U <> "END" AndAlso
                    (t(b - 2).U = "AS" OrElse t(b - 2).IsOp(")") OrElse (t(b - 2).Kind <> TK.Op AndAlso t(b - 2).U <> "CASE")) Then
                res(x) = t(b - 1).Text
                ex(x) = Join(t, a, If(t(b - 2).U = "AS", b - 2, b - 1))
            Else
                Dim plain = True
                For p = a To b - 1
                    If Not (If((p - a) Mod 2 = 0, t(p).IsName(), t(p).IsOp("."))) Then plain = False
                Next
                res(x) = If(plain AndAlso (b - a) Mod 2 = 1, t(b - 1).Text, "")
            End If
        Next
        If star < 0 Then
            If items.Count <> n Then Return Nothing
            exprs = ex
            Return res
        End If
        Dim before = star, after = items.Count - star - 1
        If before + after > n Then Return Nothing
        Dim outp(n - 1) As String
        exprs = New String(n - 1) {}
        For p = 0 To before - 1
            outp(p) = res(p) : exprs(p) = ex(p)
        Next
        For q = 0 To after - 1
            outp(n - after + q) = res(star + 1 + q) : exprs(n - after + q) = ex(star + 1 + q)
        Next
        Return outp
    End Function
End Class
