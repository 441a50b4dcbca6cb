' The TDS 7.4 side of the SQL Server stand-in: packets, PRELOGIN, LOGIN7, SQL batch, RPC and
' ATTENTION requests from one client connection, and the reply tokens (COLMETADATA, ROW, DONE...).
Imports System.Globalization
Imports System.IO
Imports System.Net.Sockets
Imports System.Text

''' <summary>Builds the token stream of one reply.</summary>
Public Class TokenWriter
    Public ReadOnly Ms As New MemoryStream()
    Public ReadOnly W As BinaryWriter
    Private lastDone As Long = -1
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}   ' SQL_Latin1_General_CP1_CI_AS
    Private Shared ReadOnly Epoch As New DateTime(1900, 1, 1)

    Public Sub New()
        W = New BinaryWriter(Ms, Encoding.Unicode)
    End Sub

    Public Function ToArray() As Byte()
        W.Flush()
        Return Ms.ToArray()
    End Function

    Private Sub BVarChar(s As String)
        W.Write(CByte(s.Length))
        W.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Private Sub UsVarChar(s As String)
        W.Write(CUShort(s.Length))
        W.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub Done(token As Byte, status As UShort, curCmd As UShort, count As Long)
        W.Write(token)
        W.Flush()
        lastDone = Ms.Position
        W.Write(status)
        W.Write(curCmd)
        W.Write(CULng(count))
    End Sub

    ''' <summary>A batch reply ends with a DONE without the MORE bit.</summary>
    Public Sub FinishBatch()
        If lastDone < 0 Then
            Done(&HFD, 0, 0, 0)
            Return
        End If
        W.Flush()
        Dim b = Ms.GetBuffer()
        b(CInt(lastDone)) = CByte(b(CInt(lastDone)) And &HFE)
    End Sub

    ''' <summary>
    ''' State is fixed at 1, the server name at localhost, the procedure name at empty and the line
    ''' number at 1. SQL Server instead reports the real state, its own server name, the failing
    ''' procedure and the line in the batch.
    ''' </summary>
    Public Sub ErrorToken(msg As String, Optional number As Integer = 50000, Optional cls As Byte = 16)
        If msg.Length > 4000 Then msg = msg.Substring(0, 4000)
        Dim len = 4 + 1 + 1 + 2 + msg.Length * 2 + 1 + 2 * "localhost".Length + 1 + 4
        W.Write(CByte(&HAA))
        W.Write(CUShort(len))
        W.Write(number)
        W.Write(CByte(1))
        W.Write(cls)
        UsVarChar(msg)
        BVarChar("localhost")
        BVarChar("")
        W.Write(1)
    End Sub

    Public Sub ReturnStatus(v As Integer)
        W.Write(CByte(&H79))
        W.Write(v)
    End Sub

    Public Sub EnvChange(type As Byte, newValue As String, oldValue As String)
        W.Write(CByte(&HE3))
        W.Write(CUShort(1 + 1 + newValue.Length * 2 + 1 + oldValue.Length * 2))
        W.Write(type)
        BVarChar(newValue)
        BVarChar(oldValue)
    End Sub

    Public Sub CollationChange()
        W.Write(CByte(&HE3))
        W.Write(CUShort(1 + 1 + Collation.Length + 1))
        W.Write(CByte(7))
        W.Write(CByte(Collation.Length))
        W.Write(Collation)
        W.Write(CByte(0))
    End Sub

    Public Sub LoginAck()
        Dim prog = "Microsoft SQL Server"
        W.Write(CByte(&HAD))
        W.Write(CUShort(1 + 4 + 1 + prog.Length * 2 + 4))
        W.Write(CByte(1))
        W.Write(New Byte() {&H74, 0, 0, 4})        ' TDS 7.4
        BVarChar(prog)
        W.Write(New Byte() {15, 0, &H7, &HD0})      ' 15.0.2000
    End Sub

    ' ---- result sets ----

    Private Enum WK
        Int
        Bit
        Flt
        Money
        Dec
        Time
        NVar
        Plp
    End Enum

    Private Class Wire
        Public Kind As WK, Size As Integer, Prec As Byte, Scale As Byte
    End Class

    Private Shared Function WireFor(type As String, rows As List(Of Object()), i As Integer) As Wire
        Dim b = If(type, "nvarchar").ToLowerInvariant().Trim()
        Dim args = ""
        Dim p = b.IndexOf("("c)
        If p >= 0 Then
            args = b.Substring(p + 1).TrimEnd(")"c).Replace(" ", "")
            b = b.Substring(0, p).Trim()
        End If
        Select Case b
            Case "int", "integer", "bigint", "smallint", "tinyint"
                Dim size = If(b = "bigint", 8, If(b = "smallint", 2, If(b = "tinyint", 1, 4)))
                If size = 4 AndAlso rows.Any(Function(r) TypeOf r(i) Is Long AndAlso (CLng(r(i)) > Integer.MaxValue OrElse CLng(r(i)) < Integer.MinValue)) Then size = 8
                Return New Wire With {.Kind = WK.Int, .Size = size}
            Case "bit" : Return New Wire With {.Kind = WK.Bit, .Size = 1}
            Case "float", "double precision" : Return New Wire With {.Kind = WK.Flt, .Size = 8}
            Case "real" : Return New Wire With {.Kind = WK.Flt, .Size = 4}
            ' smallmoney goes out as 8-byte money here. SQL Server sends it as a 4-byte MONEYN.
            Case "money", "smallmoney" : Return New Wire With {.Kind = WK.Money, .Size = 8}
            Case "decimal", "numeric"
                Dim a = args.Split(","c)
                Dim pr As Byte = 18, sc As Byte = 0
                If a(0) <> "" Then pr = Byte.Parse(a(0), CultureInfo.InvariantCulture)
                If a.Length > 1 Then sc = Byte.Parse(a(1), CultureInfo.InvariantCulture)
                Return New Wire With {.Kind = WK.Dec, .Size = 17, .Prec = pr, .Scale = sc}
            ' date, datetime2 and smalldatetime columns all go out as 8-byte datetime in this
            ' stub. SQL Server sends date and datetime2 with their own wire types and sends
            ' smalldatetime in 4 bytes.
            Case "datetime", "smalldatetime", "date", "datetime2" : Return New Wire With {.Kind = WK.Time, .Size = 8}
            ' ntext, text, xml and image are all sent as nvarchar(max) here, so clients see
            ' nvarchar columns and image bytes arrive as hex text. SQL Server sends each of these
            ' with its own TDS type.
            Case "ntext", "text", "xml", "image" : Return New Wire With {.Kind = WK.Plp}
        End Select
        If args = "max" OrElse rows.Any(Function(r) TypeOf r(i) Is String AndAlso CStr(r(i)).Length > 4000) Then Return New Wire With {.Kind = WK.Plp}
        Return New Wire With {.Kind = WK.NVar}
    End Function

    Public Sub ResultSet(cols As List(Of ResultCol), rows As List(Of Object()))
        Dim wires = cols.Select(Function(c, i) WireFor(c.Type, rows, i)).ToList()
        W.Write(CByte(&H81))
        W.Write(CUShort(cols.Count))
        For i = 0 To cols.Count - 1
            Dim x = wires(i)
            W.Write(0UI)                    ' user type
            ' Every column is declared nullable with user type 0, whatever its source. SQL Server
            ' reports each column's real nullability.
            W.Write(CUShort(&H1))           ' nullable
            Select Case x.Kind
                Case WK.Int : W.Write(CByte(&H26)) : W.Write(CByte(x.Size))
                Case WK.Bit : W.Write(CByte(&H68)) : W.Write(CByte(1))
                Case WK.Flt : W.Write(CByte(&H6D)) : W.Write(CByte(x.Size))
                Case WK.Money : W.Write(CByte(&H6E)) : W.Write(CByte(8))
                Case WK.Dec : W.Write(CByte(&H6A)) : W.Write(CByte(17)) : W.Write(x.Prec) : W.Write(x.Scale)
                Case WK.Time : W.Write(CByte(&H6F)) : W.Write(CByte(8))
                Case WK.NVar : W.Write(CByte(&HE7)) : W.Write(CUShort(8000)) : W.Write(Collation)
                Case WK.Plp : W.Write(CByte(&HE7)) : W.Write(CUShort(&HFFFF)) : W.Write(Collation)
            End Select
            BVarChar(If(cols(i).Name.Length > 128, cols(i).Name.Substring(0, 128), cols(i).Name))
        Next
        For Each r In rows
            W.Write(CByte(&HD1))
            For i = 0 To cols.Count - 1
                WriteValue(wires(i), r(i))
            Next
        Next
    End Sub

    Private Shared Function ToDbl(v As Object) As Double?
        If TypeOf v Is String Then
            Dim d As Double
            If CStr(v).Trim() = "" Then Return 0
            If Double.TryParse(CStr(v), NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
            Return Nothing
        End If
        If TypeOf v Is Byte() Then Return Nothing
        Return Convert.ToDouble(v, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ToStr(v As Object) As String
        If TypeOf v Is Double Then Return CDbl(v).ToString("R", CultureInfo.InvariantCulture)
        If TypeOf v Is Byte() Then Return Convert.ToHexString(CType(v, Byte()))
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function

    Private Sub WriteValue(x As Wire, v As Object)
        Dim isNull = v Is Nothing OrElse TypeOf v Is DBNull
        Select Case x.Kind
            Case WK.Int, WK.Bit
                Dim d = If(isNull, Nothing, ToDbl(v))
                If Not d.HasValue Then W.Write(CByte(0)) : Return
                Dim l = CLng(Math.Truncate(d.Value))
                W.Write(CByte(x.Size))
                Select Case x.Size
                    Case 1 : W.Write(CByte(If(x.Kind = WK.Bit, If(l <> 0, 1, 0), l And &HFF)))
                    Case 2 : W.Write(CShort(l))
                    Case 4 : W.Write(CInt(l))
                    Case Else : W.Write(l)
                End Select
            Case WK.Flt
                Dim d = If(isNull, Nothing, ToDbl(v))
                If Not d.HasValue Then W.Write(CByte(0)) : Return
                W.Write(CByte(x.Size))
                If x.Size = 4 Then W.Write(CSng(d.Value)) Else W.Write(d.Value)
            Case WK.Money
                Dim d = If(isNull, Nothing, ToDbl(v))
                If Not d.HasValue Then W.Write(CByte(0)) : Return
                Dim m = CLng(Math.Round(CDec(d.Value) * 10000D))
                W.Write(CByte(8))
                W.Write(CInt(m >> 32))
                W.Write(CUInt(m And &HFFFFFFFFL))
            Case WK.Dec
                Dim d = If(isNull, Nothing, ToDbl(v))
                If Not d.HasValue Then W.Write(CByte(0)) : Return
                Dim scaled = Decimal.Round(CDec(d.Value) * CDec(Math.Pow(10, x.Scale)))
                Dim bits = Decimal.GetBits(Math.Abs(scaled))
                W.Write(CByte(17))
                W.Write(CByte(If(scaled < 0, 0, 1)))
                W.Write(bits(0)) : W.Write(bits(1)) : W.Write(bits(2)) : W.Write(0)
            Case WK.Time
                Dim dt As DateTime
                ' Values before the 1900 epoch, and text that does not parse, are sent as NULL
                ' here. SQL Server's datetime also holds earlier years as negative day counts.
                If isNull OrElse Not DateTime.TryParse(ToStr(v), CultureInfo.InvariantCulture, DateTimeStyles.None, dt) OrElse dt < Epoch Then
                    W.Write(CByte(0)) : Return
                End If
                Dim ticks = CLng(Math.Round(dt.TimeOfDay.Ticks / (TimeSpan.TicksPerSecond / 300.0)))
                Dim days = (dt.Date - Epoch).Days
                If ticks >= 300L * 86400 Then days += 1 : ticks = 0
                W.Write(CByte(8))
                W.Write(days)
                W.Write(CUInt(ticks))
            Case WK.NVar
                If isNull Then W.Write(CUShort(&HFFFF)) : Return
                Dim bytes = Encoding.Unicode.GetBytes(ToStr(v))
                W.Write(CUShort(bytes.Length))
                W.Write(bytes)
            Case WK.Plp
                If isNull Then W.Write(ULong.MaxValue) : Return
                Dim bytes = Encoding.Unicode.GetBytes(ToStr(v))
                W.Write(CULng(bytes.Length))
                If bytes.Length > 0 Then
                    W.Write(CUInt(bytes.Length))
                    W.Write(bytes)
                End If
                W.Write(0UI)
        End Select
    End Sub
End Class

''' <summary>One client connection.</summary>
Public Class Session
    Private ReadOnly client As TcpClient
    Private st As Stream
    Public ReadOnly Spid As Integer
    Public PacketSize As Integer = 4096
    Public LastIdentity As Object                 ' SCOPE_IDENTITY() / @@IDENTITY
    Public RowCount As Long                       ' @@ROWCOUNT
    Public NoCount As Boolean
    Private packetId As Byte

    Public Sub New(c As TcpClient, spid_ As Integer)
        client = c : Spid = spid_
    End Sub

    Public Sub Run()
        Try
            client.NoDelay = True
            st = client.GetStream()
            Do
                Dim type As Byte
                Dim msg = ReadMessage(type)
                If msg Is Nothing Then Exit Do
                Select Case type
                    Case &H12 : Send(PreloginReply())
                    Case &H10 : Login(msg)
                    Case &H1 : Batch(msg)
                    Case &H3 : Rpc(msg)
                    Case &H6
                        Dim w As New TokenWriter()
                        w.Done(&HFD, &H20, 0, 0)
                        Send(w.ToArray())
                    Case Else
                        Dim w As New TokenWriter()
                        w.ErrorToken("Request type " & type & " is not supported by this stand-in.")
                        w.Done(&HFD, &H2, 0, 0)
                        Send(w.ToArray())
                End Select
            Loop
        Catch ex As IOException
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        Catch ex As Exception
            Console.Error.WriteLine("session " & Spid & ": " & ex.ToString())
        Finally
            client.Close()
        End Try
    End Sub

    ' ---- packets ----

    Private Function ReadExact(buf As Byte(), off As Integer, n As Integer) As Boolean
        While n > 0
            Dim r = st.Read(buf, off, n)
            If r <= 0 Then Return False
            off += r : n -= r
        End While
        Return True
    End Function

    ''' <summary>Reads one message (possibly several packets, up to the EOM bit).</summary>
    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim body As New MemoryStream()
        Dim hdr(7) As Byte
        Do
            If Not ReadExact(hdr, 0, 8) Then Return Nothing
            type = hdr(0)
            Dim len = (CInt(hdr(2)) << 8) Or hdr(3)
            If len < 8 Then Return Nothing
            Dim data(len - 9) As Byte
            If Not ReadExact(data, 0, len - 8) Then Return Nothing
            body.Write(data, 0, data.Length)
            ' Only NOCOUNT and the last identity are reset here. A SQL Server connection reset
            ' also drops temporary tables and restores the other session settings.
            If (hdr(1) And &H18) <> 0 Then               ' RESETCONNECTION(SKIPTRAN): a pooled connection reused
                NoCount = False : LastIdentity = Nothing
            End If
            If (hdr(1) And 1) <> 0 Then Exit Do
        Loop
        Return body.ToArray()
    End Function

    ''' <summary>Writes a reply (type 4, tabular result) in packets of the negotiated size.</summary>
    Private Sub Send(payload As Byte())
        Dim chunk = PacketSize - 8, off = 0
        Using out As New MemoryStream()
            Do
                Dim n = Math.Min(chunk, payload.Length - off)
                Dim last = off + n >= payload.Length
                out.WriteByte(4)
                out.WriteByte(CByte(If(last, 1, 0)))
                out.WriteByte(CByte((n + 8) >> 8)) : out.WriteByte(CByte((n + 8) And &HFF))
                out.WriteByte(CByte(Spid >> 8)) : out.WriteByte(CByte(Spid And &HFF))
                packetId = CByte((packetId + 1) And &HFF)
                out.WriteByte(packetId) : out.WriteByte(0)
                out.Write(payload, off, n)
                off += n
                If last Then Exit Do
            Loop
            st.Write(out.GetBuffer(), 0, CInt(out.Length))
        End Using
        st.Flush()
    End Sub

    ' ---- PRELOGIN and LOGIN7 ----

    Private Shared Function PreloginReply() As Byte()
        ' options: VERSION, ENCRYPTION (2 = not supported: nothing is TLS-wrapped), INSTOPT, THREADID, MARS
        Dim opts = {(0, New Byte() {15, 0, &H7, &HD0, 0, 0}), (1, New Byte() {2}), (2, New Byte() {0}), (3, New Byte() {0, 0, 0, 0}), (4, New Byte() {0})}
        Dim head As New MemoryStream(), data As New MemoryStream()
        Dim off = opts.Length * 5 + 1
        For Each o In opts
            head.WriteByte(CByte(o.Item1))
            head.WriteByte(CByte((off + data.Length) >> 8)) : head.WriteByte(CByte((off + data.Length) And &HFF))
            head.WriteByte(0) : head.WriteByte(CByte(o.Item2.Length))
            data.Write(o.Item2, 0, o.Item2.Length)
        Next
        head.WriteByte(&HFF)
        data.WriteTo(head)
        Return head.ToArray()
    End Function

    ''' <summary>
    ''' Any login is accepted here: credentials are never checked, and the requested database is
    ''' echoed in the ENVCHANGE without being looked up. SQL Server rejects bad credentials or an
    ''' unknown database.
    ''' </summary>
    Private Sub Login(msg As Byte())
        Dim size = BitConverter.ToInt32(msg, 8)
        Dim ib = BitConverter.ToUInt16(msg, 68), cch = BitConverter.ToUInt16(msg, 70)
        Dim db = If(cch > 0 AndAlso ib + cch * 2 <= msg.Length, Encoding.Unicode.GetString(msg, ib, cch * 2), "master")
        If size < 512 OrElse size > 32767 Then size = 4096
        Dim w As New TokenWriter()
        w.EnvChange(1, db, "master")
        w.CollationChange()
        w.EnvChange(2, "us_english", "")
        w.LoginAck()
        w.EnvChange(4, size.ToString(CultureInfo.InvariantCulture), PacketSize.ToString(CultureInfo.InvariantCulture))
        w.Done(&HFD, 0, 0, 0)
        Send(w.ToArray())
        PacketSize = size
    End Sub

    ' ---- requests ----

    Private Shared Function SkipAllHeaders(msg As Byte()) As Integer
        If msg.Length < 4 Then Return 0
        Dim total = BitConverter.ToInt32(msg, 0)
        Return If(total >= 4 AndAlso total <= msg.Length, total, 0)
    End Function

    Private Sub Batch(msg As Byte())
        Dim p = SkipAllHeaders(msg)
        Dim sql = Encoding.Unicode.GetString(msg, p, msg.Length - p)
        Dim w As New TokenWriter()
        ' The shared Gate lock lets only one session run statements at a time, so a slow batch
        ' blocks every other connection. SQL Server runs sessions concurrently.
        SyncLock Gate
            Current = Me
            Try
                Dim sc As New Scope With {.NoCount = NoCount}
                Call New Runner(Me, w).RunText(sql, sc)
                NoCount = sc.NoCount
            Catch ex As Exception
                w.ErrorToken(Message(ex))
                w.Done(&HFD, &H2, 0, 0)
                LogError(ex, sql)
            Finally
                Current = Nothing
            End Try
        End SyncLock
        w.FinishBatch()
        Send(w.ToArray())
    End Sub

    ''' <summary>Failed statements go to stderr too, to help find what the stand-in lacks.</summary>
    Private Shared Sub LogError(ex As Exception, sql As String)
        sql = sql.Replace(ControlChars.Lf, " ").Replace(ControlChars.Cr, " ")
        Console.Error.WriteLine("error: " & Message(ex) & " | " & If(sql.Length > 500, sql.Substring(0, 500) & "...", sql))
    End Sub

    Private Shared Function Message(ex As Exception) As String
        If TypeOf ex Is SqlError OrElse TypeOf ex Is Microsoft.Data.Sqlite.SqliteException Then Return ex.Message
        Return ex.GetType().Name & ": " & ex.Message
    End Function

    Private Class RpcParam
        Public Name As String, Value As Object, Type As String
    End Class

    Private Sub Rpc(msg As Byte())
        Dim w As New TokenWriter()
        Dim what = "RPC"
        Try
            Dim r As New BinaryReader(New MemoryStream(msg), Encoding.Unicode)
            r.BaseStream.Position = SkipAllHeaders(msg)
            Dim nameLen = r.ReadUInt16()
            Dim name As String
            If nameLen = &HFFFF Then
                Dim id = r.ReadUInt16()
                If id <> 10 Then Throw New SqlError("Procedure id " & id & " is not supported by this stand-in (only sp_executesql).")
                name = "sp_executesql"
            Else
                name = Encoding.Unicode.GetString(r.ReadBytes(nameLen * 2))
            End If
            r.ReadUInt16()                                  ' option flags
            Dim ps As New List(Of RpcParam)
            While r.BaseStream.Position < r.BaseStream.Length
                Dim b = r.ReadByte()
                If b = &H80 OrElse b = &HFF Then Exit While   ' a second RPC in the batch is not handled
                Dim pname = Encoding.Unicode.GetString(r.ReadBytes(b * 2))
                r.ReadByte()                                  ' status flags
                Dim type As String = Nothing
                Dim v = ReadTypedValue(r, type)
                ps.Add(New RpcParam With {.Name = pname, .Value = v, .Type = type})
            End While
            what = "RPC " & name & " " & String.Join(", ", ps.Select(Function(p) p.Name & "=" & Convert.ToString(p.Value, CultureInfo.InvariantCulture)))
            Dim bare = name
            Dim tk = Tokenize(name)
            If tk.Count > 0 Then bare = tk(tk.Count - 1).Text
            SyncLock Gate
                Current = Me
                Try
                    Dim runner As New Runner(Me, w)
                    Dim named As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                    Dim types As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    Dim positional As New List(Of Object)
                    Dim k = 0
                    For Each p In ps
                        If String.IsNullOrEmpty(p.Name) Then
                            positional.Add(p.Value)
                        Else
                            named(p.Name) = p.Value : types(p.Name) = p.Type
                        End If
                    Next
                    If String.Equals(bare, "sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                        ' @stmt and @params come first (named or not), the values after them
                        Dim stmt = If(ps.Count > 0, ps(0).Value, Nothing), defs = If(ps.Count > 1, ps(1).Value, Nothing)
                        Dim rest As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                        Dim restPos As New List(Of Object)
                        For Each p In ps.Skip(2)
                            If String.IsNullOrEmpty(p.Name) Then restPos.Add(p.Value) Else rest(p.Name) = p.Value
                        Next
                        runner.ExecuteSql(Convert.ToString(stmt, CultureInfo.InvariantCulture), Convert.ToString(defs, CultureInfo.InvariantCulture), rest, types, restPos, True, NoCount)
                    Else
                        runner.CallProc(bare, named, positional, NoCount)
                    End If
                    ' The return status is always 0 here. SQL Server sends the value given by the
                    ' procedure's RETURN.
                    w.ReturnStatus(0)
                    w.Done(&HFE, 0, &HE0, 0)
                Finally
                    Current = Nothing
                End Try
            End SyncLock
        Catch ex As Exception
            w.ErrorToken(Message(ex))
            w.Done(&HFE, &H2, &HE0, 0)
            LogError(ex, what)
        End Try
        Send(w.ToArray())
    End Sub

    ''' <summary>Reads TYPE_INFO and the value of one RPC parameter.</summary>
    Private Shared Function ReadTypedValue(r As BinaryReader, ByRef sqlType As String) As Object
        Dim t = r.ReadByte()
        Select Case t
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24
                r.ReadByte()
                Dim len = r.ReadByte()
                sqlType = If(t = &H26, If(len = 8, "bigint", "int"), If(t = &H68, "bit", If(t = &H6D, "float", If(t = &H6E, "money", If(t = &H6F, "datetime", "uniqueidentifier")))))
                If len = 0 Then Return Nothing
                Select Case t
                    Case &H26
                        Return If(len = 1, CLng(r.ReadByte()), If(len = 2, CLng(r.ReadInt16()), If(len = 4, CLng(r.ReadInt32()), r.ReadInt64())))
                    Case &H68 : Return CLng(r.ReadByte())
                    Case &H6D : Return If(len = 4, CDbl(r.ReadSingle()), r.ReadDouble())
                    Case &H6E : Return MoneyValue(r, len)
                    Case &H6F : Return DateValue(r, len)
                    Case Else : Return New Guid(r.ReadBytes(16)).ToString()
                End Select
            Case &H6A, &H6C
                r.ReadByte()
                Dim prec = r.ReadByte(), scale = r.ReadByte()
                sqlType = "decimal(" & prec & "," & scale & ")"
                Dim len = r.ReadByte()
                If len = 0 Then Return Nothing
                Dim sign = r.ReadByte()
                Dim mag = r.ReadBytes(len - 1)
                Dim v As Decimal = 0
                For i = mag.Length - 1 To 0 Step -1
                    v = v * 256D + mag(i)
                Next
                v /= CDec(Math.Pow(10, scale))
                ' Decimal parameters become Double here, so digits beyond roughly 15 to 17
                ' significant places are lost. SQL Server keeps the exact decimal value.
                Return CDbl(If(sign = 0, -v, v))
            Case &HE7, &HA7, &HEF, &HAF, &HA5, &HAD
                Dim maxLen = r.ReadUInt16()
                Dim isText = t <> &HA5 AndAlso t <> &HAD
                If isText Then r.ReadBytes(5)
                sqlType = If(isText, If(maxLen = &HFFFF, "nvarchar(max)", "nvarchar(4000)"), "varbinary(max)")
                Dim bytes As Byte()
                If maxLen = &HFFFF Then
                    bytes = ReadPlp(r)
                Else
                    Dim len = r.ReadUInt16()
                    bytes = If(len = &HFFFF, Nothing, r.ReadBytes(len))
                End If
                If bytes Is Nothing Then Return Nothing
                If Not isText Then Return bytes
                ' varchar and char parameters are decoded as Latin-1 here, and the collation bytes
                ' skipped earlier are ignored. SQL Server decodes them with the code page of that
                ' collation.
                Return If(t = &HE7 OrElse t = &HEF, Encoding.Unicode.GetString(bytes), Encoding.Latin1.GetString(bytes))
        End Select
        Throw New SqlError("Parameter type 0x" & t.ToString("X2") & " is not supported by this stand-in.")
    End Function

    Private Shared Function ReadPlp(r As BinaryReader) As Byte()
        Dim total = r.ReadUInt64()
        If total = ULong.MaxValue Then Return Nothing
        Dim ms As New MemoryStream()
        Do
            Dim n = r.ReadUInt32()
            If n = 0 Then Exit Do
            Dim b = r.ReadBytes(CInt(n))
            ms.Write(b, 0, b.Length)
        Loop
        Return ms.ToArray()
    End Function

    Private Shared Function DateValue(r As BinaryReader, len As Integer) As Object
        Dim dt As DateTime
        If len = 4 Then
            dt = New DateTime(1900, 1, 1).AddDays(r.ReadUInt16()).AddMinutes(r.ReadUInt16())
        Else
            Dim days = r.ReadInt32(), ticks = r.ReadUInt32()
            dt = New DateTime(1900, 1, 1).AddDays(days).AddTicks(CLng(Math.Round(ticks * (TimeSpan.TicksPerSecond / 300.0))))
        End If
        Return dt.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
    End Function

    Private Shared Function MoneyValue(r As BinaryReader, len As Integer) As Object
        If len = 4 Then Return r.ReadInt32() / 10000.0
        Dim hi = r.ReadInt32(), lo = r.ReadUInt32()
        Return ((CLng(hi) << 32) Or lo) / 10000.0
    End Function
End Class
