' SqlServer: a stand-in for Microsoft SQL Server, for local runs and tests of BrisaVia.
' It listens on 127.0.0.1, speaks TDS 7.4 (no TLS) to System.Data.SqlClient, and hands the
' statements on to SQLite (Microsoft.Data.Sqlite), rewriting the few T-SQL constructs the project
' uses and reporting every column with the SQL Server type its CREATE TABLE declares. Stored
' procedures run their own T-SQL body. It is not SQL Server: only what BrisaVia needs is there.
'
'   dotnet SqlServer.dll --port 14330 --db /path/to/file.db [--init /path/to/BrisaVia.sql]
'
' --init deletes the database file, creates it anew and runs the script (batches split at GO
' lines) before listening. Prints a line with "listening" when ready; stops on SIGTERM or Ctrl+C.
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Threading

Module Program
    Function Main(args As String()) As Integer
        Dim port = 14330, db As String = Nothing, init As String = Nothing
        For i = 0 To args.Length - 1
            Dim a = args(i)
            If i + 1 >= args.Length Then
                Console.Error.WriteLine("missing value after " & a) : Return 2
            End If
            Select Case a
                Case "--port" : port = Integer.Parse(args(i + 1))
                Case "--db" : db = args(i + 1)
                Case "--init" : init = args(i + 1)
                Case Else
                    Console.Error.WriteLine("unknown option " & a) : Return 2
            End Select
            i += 1
        Next
        If db Is Nothing Then
            Console.Error.WriteLine("usage: SqlServer --port N --db FILE [--init SCRIPT.sql]") : Return 2
        End If
        Try
            Engine.Open(db, init IsNot Nothing)
            If init IsNot Nothing Then Engine.RunScript(IO.File.ReadAllText(init))
        Catch ex As Exception
            Console.Error.WriteLine("SqlServer stand-in: " & ex.Message)
            Return 1
        End Try

        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Dim stopping As New ManualResetEventSlim(False)
        Dim onSignal = Sub(c As PosixSignalContext)
                           c.Cancel = True
                           stopping.Set()
                       End Sub
        Using term = PosixSignalRegistration.Create(PosixSignal.SIGTERM, onSignal), int_ = PosixSignalRegistration.Create(PosixSignal.SIGINT, onSignal)
            Dim acceptor As New Thread(Sub() AcceptLoop(listener)) With {.IsBackground = True}
            acceptor.Start()
            Console.WriteLine("SqlServer stand-in (SQLite " & Engine.SqliteVersion & ", " & db & ") listening on 127.0.0.1:" & port)
            stopping.Wait()
        End Using
        listener.Stop()
        SyncLock Engine.Gate
            Engine.Db.Close()
        End SyncLock
        Console.WriteLine("SqlServer stand-in stopped")
        Return 0
    End Function

    Private Sub AcceptLoop(listener As TcpListener)
        Dim spid = 50
        Try
            Do
                Dim client = listener.AcceptTcpClient()
                spid = If(spid >= 32000, 51, spid + 1)
                Dim s As New Session(client, spid)
                Dim th As New Thread(AddressOf s.Run) With {.IsBackground = True}
                th.Start()
            Loop
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        End Try
    End Sub
End Module
