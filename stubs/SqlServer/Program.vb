' Stand-in for a Microsoft SQL Server instance, which cannot run on these machines.
' A small working server for System.Data.SqlClient as Mono ships it (its managed TDS client):
' it listens on 127.0.0.1 at the port given on the command line (clients use
' "Data Source=127.0.0.1,<port>"), refuses encryption at pre-login so the session stays plain
' TDS, accepts any login, and keeps each database as a SQLite file (Mono.Data.Sqlite over
' Debian's libsqlite3) in the folder given on the command line; the login's database
' (Initial Catalog) picks the file, and master always exists. Every result comes from SQLite.
'
' Usage: mono SqlServer.exe <port|0> <folder>
' With port 0 a free port is taken. The first line written is "listening on 127.0.0.1,<port>".
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program
    Function Main(args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: SqlServer.exe <port|0> <folder>")
            Return 2
        End If
        Dim port = Integer.Parse(args(0))
        Dim folder = Path.GetFullPath(args(1))
        Directory.CreateDirectory(folder)
        Session.OpenFile(Path.Combine(folder, "master.db")).Close()

        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1," & CType(listener.LocalEndpoint, IPEndPoint).Port)
        Console.Out.Flush()
        Do
            Dim client = listener.AcceptTcpClient()
            client.NoDelay = True
            Dim worker As New Thread(Sub() Call New Session(client, folder).Run()) With {.IsBackground = True}
            worker.Start()
        Loop
    End Function
End Module
