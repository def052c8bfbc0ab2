Imports System.Collections.Concurrent
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports LORVAVEX.EVRERA.BusinessLayer
Imports LORVAVEX.EVRERA.BusinessLayer.Sockets
Imports LORVAVEX.EVRERA.EntityObjects.TcpSocket
Imports LORVAVEX.EVRERA.TcpSocket
Imports SZ = LORVAVEX.EVRERA.BusinessLayer.CLS_ServerZeroClient

Public Class SocketsTests

    Private Shared Function FreePort() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        FreePort = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
    End Function

    Private Shared Async Function WaitFor(condition As Func(Of Boolean)) As Task(Of Boolean)
        Dim limit = Date.Now.AddSeconds(10)
        While Not condition()
            If Date.Now > limit Then Return False
            Await Task.Delay(20)
        End While
        Return True
    End Function

    <Fact>
    Public Async Function ClientAndServerSendLinesBothWaysAndDisconnect() As Task
        ' Every step below runs over loopback against a real CLS_Server and CLS_Client. It covers
        ' line-framed messages both ways, their order under a slow handler, a UTF-8 character
        ' split across writes, reconnection after a server-side close, and data that arrives
        ' together with the close.
        Dim port = FreePort()
        Dim server As New CLS_Server
        ' Replaced by each newly accepted socket, so later steps compare it with a saved reference
        ' to tell that a new connection came in.
        Dim accepted As CLS_ConnectedClient = Nothing
        ' Concurrent queues, because the handlers run on socket threads while the test reads the
        ' queues from its own thread.
        Dim atServer As New ConcurrentQueue(Of String), atClient As New ConcurrentQueue(Of String)
        Dim connected, disconnected As Boolean
        ' Each accepted socket gets its own CLS_ConnectedClient with fresh handlers, including
        ' sockets accepted after a reconnect.
        AddHandler server.SocketAccepted, Sub(s, e)
                                              Dim c As New CLS_ConnectedClient(e.AcceptedClient)
                                              AddHandler c.OnReceive, Sub(sender, m)
                                                                          ' A slow handler: the next message waits for it.
                                                                          If m = "uno" Then Threading.Thread.Sleep(200)
                                                                          atServer.Enqueue(m)
                                                                      End Sub
                                              AddHandler c.OnDisconnected, Sub(sender) disconnected = True
                                              accepted = c
                                          End Sub
        server.Start(port)
        Dim client As New CLS_Client
        AddHandler client.OnServerConnection, Sub(s, e) connected = e.IsConnected
        AddHandler client.OnReceive, Sub(s, m) atClient.Enqueue(m)
        Try
            client.Connect("127.0.0.1", port)
            Assert.True(Await WaitFor(Function() connected AndAlso accepted IsNot Nothing))
            ' The spaces are deliberate: the test later expects exactly "uno" at the server, so
            ' received lines arrive trimmed.
            client.Send(" uno ")
            client.Send("dos")
            Assert.True(Await WaitFor(Function() atServer.Count = 2))
            ' The sorted check proves both texts arrived whatever their order; the next line then
            ' pins the order to the order they were sent.
            Assert.Equal({"dos", "uno"}, atServer.OrderBy(Function(m) m))
            Assert.Equal({"uno", "dos"}, atServer)
            ' A line in two writes, the ñ's two bytes split between them, arrives whole.
            Dim line = Encoding.UTF8.GetBytes("año" & vbCrLf)
            ' The first 2 bytes are "a" and only the first byte of ñ.
            accepted.ClientSocket.Send(line, 2, SocketFlags.None)
            ' The pause makes the halves arrive as separate reads, so the receiver has to hold the
            ' incomplete byte until the rest comes.
            Await Task.Delay(200)
            ' The remaining 4 bytes: the second byte of ñ, then "o", CR and LF.
            accepted.ClientSocket.Send(line, 2, line.Length - 2, SocketFlags.None)
            accepted.Send("tres")
            Assert.True(Await WaitFor(Function() atClient.Contains("tres") AndAlso atClient.Contains("año")))
            ' Exactly 2 messages shows the split line came through as one message, not as
            ' fragments or an extra empty line.
            Assert.Equal(2, atClient.Count)
            ' The server ends the connection: the client connects again.
            Dim first = accepted
            first.Close()
            ' The client is expected to reconnect on its own: success needs both a new accepted
            ' instance and IsConnected true again.
            Assert.True(Await WaitFor(Function() accepted IsNot first AndAlso client.IsConnected))
            ' Cleared so the wait below can only pass on a disconnect reported after this point.
            disconnected = False
            client.Send("cuatro")
            Assert.True(Await WaitFor(Function() atServer.Contains("cuatro")))
            client.Disconnect()
            Assert.True(Await WaitFor(Function() disconnected))
            ' The same split line from a raw client; then, while the slow handler holds "uno", a
            ' last line and the close arrive together.
            Dim last = accepted
            ' A plain TcpClient writes raw bytes with no client-side framing, so the server alone
            ' must rebuild the lines.
            Using raw As New TcpClient("127.0.0.1", port)
                Assert.True(Await WaitFor(Function() accepted IsNot last))
                raw.GetStream().Write(line, 0, 2)
                Await Task.Delay(200)
                ' The rest of "año" (4 bytes) and "uno" plus CRLF go in one write; "uno" puts the
                ' server's handler into its 200 ms sleep.
                Dim rest = line.Skip(2).Concat(Encoding.UTF8.GetBytes("uno" & vbCrLf)).ToArray()
                raw.GetStream().Write(rest, 0, rest.Length)
                Await Task.Delay(50)
                ' "fin" plus CRLF is 5 bytes, sent while the handler still sleeps; leaving the
                ' Using closes the socket straight after, yet "fin" must still be delivered.
                raw.GetStream().Write(Encoding.UTF8.GetBytes("fin" & vbCrLf), 0, 5)
            End Using
            Assert.True(Await WaitFor(Function() atServer.Contains("año") AndAlso atServer.Contains("fin")))
        Finally
            ' Runs even when an assertion fails, so a failing test does not leave the port bound
            ' or the client running.
            client.Disconnect()
            server.Stop()
        End Try
    End Function

    ''' <summary>
    ''' Records every client whose information was set and answers each request with Data "server";
    ''' setting Answer to False lets a request go unanswered until it times out.
    ''' </summary>
    Private Class TestServer
        Inherits SocketServer
        Public Informed As New ConcurrentQueue(Of CLS_ConnectedClient)
        Public Answer As Boolean = True

        Protected Overrides Sub OnClientSetInformation(client As CLS_ConnectedClient)
            Informed.Enqueue(client)
        End Sub

        Protected Overrides Sub OnRequest(client As CLS_ConnectedClient, request As Request)
            ' RequestId carries the request's Id, which is how the requester matches this response
            ' to its pending call.
            If Answer Then SendResponse(client, New Response With {.RequestId = request.Id, .Data = "server"})
        End Sub
    End Class

    <Fact>
    Public Async Function SocketClientAndServerAnswerEachOthersRequests() As Task
        Dim port = FreePort()
        ' The test server that records which clients identified themselves and controls whether
        ' requests are answered.
        Dim server As New TestServer
        server.Start(port)
        server.Start(port) ' a restart on the same port replaces the running server
        ' Connected first and never sends its ClientInfo, so it has no Name.
        Dim bare As New TcpClient("127.0.0.1", port)
        ' The Id, Module and Name sent here are what the server's lookups match against further
        ' down.
        Dim client As New SocketClient(New ClientInfo With {.Id = "caja-1", .Module = "Ventas", .Name = "Caja"})
        ' Answers any request from the server with Data "client", echoing the request's Id.
        AddHandler client.OnResquest, Sub(s, r) s.SendResponse(New Response With {.RequestId = r.Id, .Data = "client"})
        Try
            ' The connected-client count includes the bare socket, even though it never identified
            ' itself.
            Assert.True(Await WaitFor(Function() server.GetConnectedClientsCount() = 1))
            client.Connect("127.0.0.1", port)
            ' Connecting is already true when Connect returns, so the connection carries on in the
            ' background.
            Assert.True(client.Connecting)
            ' Only clients that sent their information are queued, so the bare socket is left out
            ' and this single entry is the SocketClient.
            Assert.True(Await WaitFor(Function() server.Informed.Count = 1))
            Dim connected As CLS_ConnectedClient = server.Informed.First()
            Assert.Equal("Ventas", connected.Module)
            ' Lookups ignore case and surrounding spaces: " caja " finds "Caja" and "CAJA-1" finds
            ' "caja-1".
            Assert.Same(connected, server.FindClientByName(" caja "))
            Assert.Same(connected, server.FindClientById("CAJA-1"))
            Assert.Null(server.FindClientByName("otro"))

            Dim request As New Request
            ' The second argument is the time limit; the same value with 1 is used below to force
            ' the time-limit failure.
            Dim answer = Await client.SendRequest(request, 5)
            Assert.Equal(request.Id, answer.RequestId)
            Assert.Equal("server", answer.Data)
            answer = Await server.SendRequest(connected, New Request, 5)
            Assert.Equal("client", answer.Data)

            server.Answer = False
            ' xUnit's ThrowsAsync matches the exact type, so the failure must be a plain
            ' Exception, not a subclass.
            Dim ex = Await Assert.ThrowsAsync(Of Exception)(Function() client.SendRequest(New Request, 1))
            Assert.Contains("tiempo límite", ex.Message)
        Finally
            client.Disconnect()
            bare.Close()
            server.Stop()
        End Try
    End Function

    ''' <summary>Accepts one connection, returns what it received and answers with the replies, 200 ms apart; a Nothing reply closes it.</summary>
    Private Shared Function Serve(listener As TcpListener, ParamArray replies() As String) As Task(Of String)
        ' Runs on the thread pool because AcceptTcpClient blocks, leaving the caller free to run
        ' the code under test at the same time.
        Return Task.Run(Function()
                            Using c = listener.AcceptTcpClient()
                                Dim s = c.GetStream()
                                Dim buffer(255) As Byte
                                ' Only one Read is taken, so the returned request is whatever the
                                ' first read delivers, up to 256 bytes.
                                Dim received = Encoding.ASCII.GetString(buffer, 0, s.Read(buffer, 0, buffer.Length))
                                For Each reply In replies
                                    ' The 200 ms gap makes each reply reach the caller as a
                                    ' separate read.
                                    Threading.Thread.Sleep(200)
                                    ' Returning leaves the Using, which closes the connection
                                    ' without sending the remaining replies.
                                    If reply Is Nothing Then Return received
                                    ' reply.Length works as the byte count because ASCII encodes
                                    ' one byte per character.
                                    s.Write(Encoding.ASCII.GetBytes(reply), 0, reply.Length)
                                Next
                                Try
                                    ' Blocks until the peer closes; a reset from the peer is
                                    ' swallowed so the task still returns what it received.
                                    s.Read(buffer, 0, buffer.Length) ' until the caller closes
                                Catch
                                End Try
                                Return received
                            End Using
                        End Function)
    End Function

    <Fact>
    Public Async Function SocketsMessagesGetTheListenersReply() As Task
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        Try
            ' Serve is started before the call so the listener is already accepting when the
            ' message is sent.
            Dim served = Serve(listener, "PONG")
            Assert.Equal("PONG", CLS_Sockets.SimpleMessage("127.0.0.1", port, "PING"))
            Assert.Equal("PING", Await served)

            ' The expected "abcde" plus Chr(0) shows MultipleMessage keeps reading across the two
            ' writes until the zero character, and keeps that character.
            served = Serve(listener, "abc", "de" & Chr(0))
            Assert.Equal("abcde" & Chr(0), CLS_Sockets.MultipleMessage("127.0.0.1", port, 5000, "LIST"))
            Assert.Equal("LIST", Await served)

            ' The connection closes after "abc" with no zero character, and the result is "abc",
            ' so a close also ends the read.
            served = Serve(listener, "abc", Nothing)
            Assert.Equal("abc", CLS_Sockets.MultipleMessage("127.0.0.1", port, 5000, "LIST"))
            Await served

            ' With no replies the listener reads and then waits, so the call with limit 300 is
            ' expected to fail with IOException.
            served = Serve(listener)
            Assert.Throws(Of IOException)(Function() CLS_Sockets.SimpleMessage("127.0.0.1", port, 300, "WAIT"))
            Await served
        Finally
            listener.Stop()
        End Try
        ' The listener is stopped, so the connection is refused; this too must surface as a plain
        ' Exception.
        Assert.Throws(Of Exception)(Function() CLS_Sockets.SimpleMessage("127.0.0.1", port, "NADIE"))
    End Function

    <Fact>
    Public Async Function ServerZeroClientsTradeRequestsThroughTheRelay() As Task
        ' Client information without an Id is rejected when the object is built.
        Assert.Throws(Of Exception)(Function() New SZ(New SZ.Client_Info With {.Module = "Ventas", .Name = "Sin Id"}))

        Dim port = FreePort()
        ' The relay executable is looked for next to the test assembly.
        Dim exe = Path.Combine(Path.GetDirectoryName(GetType(SocketsTests).Assembly.Location), "ServerZero.exe")
        ' The port is passed as the relay's argument; standard output is redirected so the test
        ' can wait for its first line.
        Dim relay = Process.Start(New ProcessStartInfo("mono", $"""{exe}"" {port}") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim uno As New SZ(New SZ.Client_Info With {.Id = "1", .Module = "Ventas", .Name = "Uno"})
        Dim dos As New SZ(New SZ.Client_Info With {.Id = "2", .Module = "Ventas", .Name = "Dos"})
        Dim status As New ConcurrentQueue(Of SZ.eStatus), monitoring As New ConcurrentQueue(Of Boolean)
        Dim received As SZ.Request = Nothing, answer As SZ.Response = Nothing
        ' The original TZ is kept so the Finally block can restore it.
        Dim zone = Environment.GetEnvironmentVariable("TZ")
        AddHandler uno.OnStatusChange, Sub(s) status.Enqueue(s)
        AddHandler uno.OnMonitoring, Sub(m) monitoring.Enqueue(m.IsMonitoring)
        AddHandler uno.OnResponse, Sub(s, r) answer = r
        AddHandler dos.OnResquest, Sub(s, r)
                                       received = r
                                       s.SendResponse(New SZ.Response(r.Id) With {.OK = True, .Data = "pong " & r.Data})
                                   End Sub
        Try
            ' ReadLine blocks until the relay prints, so uno only connects once the relay reports
            ' it is listening.
            Assert.StartsWith("listening", relay.StandardOutput.ReadLine())
            uno.Connect("127.0.0.1", port)
            Assert.True(uno.Connecting)
            Assert.True(Await WaitFor(Function() status.Contains(SZ.eStatus.CONECTADO)))
            dos.Connect("127.0.0.1", port)
            ' uno reaches MONITOREANDO only after dos connects.
            Assert.True(Await WaitFor(Function() status.Contains(SZ.eStatus.MONITOREANDO)))

            ' Made under UTC-6, the request and its answer still carry UTC times.
            Environment.SetEnvironmentVariable("TZ", "America/Mexico_City")
            ' Drops the cached local zone so later date conversions in this process use the new
            ' TZ.
            TimeZoneInfo.ClearCachedData()
            Dim request As New SZ.Request With {.ResquestType = SZ.eRequestType.ESTATUS, .Data = "ping"}
            uno.SendRequest(request)
            Assert.True(Await WaitFor(Function() answer IsNot Nothing))
            Assert.Equal(request.Id, received.Id)
            Assert.Equal(request.Id, answer.RequestId)
            Assert.Equal("pong ping", answer.Data)
            ' The bounds are the last minute in UTC; a local UTC-6 time would be six hours off and
            ' fall outside them.
            Assert.InRange(received.RequestDate, Date.UtcNow.AddMinutes(-1), Date.UtcNow)
            Assert.InRange(answer.ResponseDate, Date.UtcNow.AddMinutes(-1), Date.UtcNow)

            dos.Disconnect()
            Assert.True(Await WaitFor(Function() monitoring.Count = 2))
            ' uno's monitoring turned on when dos joined and off when dos disconnected.
            Assert.Equal({True, False}, monitoring.ToArray())
            ' The full status history: DESCONECTADO at the start, CONECTADO, MONITOREANDO while
            ' dos is connected, then CONECTADO again after dos leaves.
            Assert.Equal({SZ.eStatus.DESCONECTADO, SZ.eStatus.CONECTADO, SZ.eStatus.MONITOREANDO, SZ.eStatus.CONECTADO}, status.ToArray())
        Finally
            Environment.SetEnvironmentVariable("TZ", zone)
            TimeZoneInfo.ClearCachedData()
            uno.Disconnect()
            dos.Disconnect()
            ' The relay is killed only if it is still running.
            If Not relay.HasExited Then relay.Kill()
        End Try
    End Function

End Class
