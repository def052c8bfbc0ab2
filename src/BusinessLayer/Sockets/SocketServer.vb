' Wraps a TCP listener so that each accepted socket becomes a tracked client. Incoming text from a
' client is sorted into client information, a response, a request or plain data, and each kind is
' passed to an overridable hook that a subclass fills in. Accepted clients go into a shared
' registry with their receive and disconnect events wired back into this class, and they are
' removed again when they disconnect. Requests can be sent without waiting, or awaited: the
' awaited form stores the request, sends it, and polls until the receive path attaches a response
' with the same request id or the timeout passes. The event handlers, Start, Stop and
' SetClientInformation route caught exceptions to OnException instead of throwing.
Imports System.Net.Sockets
Imports LORVAVEX.EVRERA.EntityObjects.TcpSocket

Namespace BusinessLayer.Sockets
Public Class SocketServer

    ''' <summary>
    ''' Current listener. Each call to Start creates a new instance here, and Stop stops it but
    ''' leaves it assigned.
    ''' </summary>
    Public Server As LORVAVEX.EVRERA.TcpSocket.CLS_Server

    ''' <summary>
    ''' Holds the port passed to the latest Start call; it is assigned before the listener starts,
    ''' so it keeps that value even if starting then fails.
    ''' </summary>
    ReadOnly Property Port As Integer

    ''' <summary>
    ''' Registry of live clients; clients are removed by SocketId, and all lookup and disconnect
    ''' members at the end of the class delegate to it.
    ''' </summary>
    Private ConnectedClients As New ConnectedClients

    ''' <summary>
    ''' Requests whose awaited SendRequest call is still waiting; the receive path checks it to
    ''' decide whether a response goes to a waiting caller or to OnResponse.
    ''' </summary>
    Private StoredRequests As New StoredRequests

    ''' <summary>
    ''' Handlers are attached before the client is registered and before OnClientConnection runs; a
    ''' socket already closed when it is wrapped is dropped without being registered or announced.
    ''' </summary>
    Private Sub Client_Accepted(sender As Object, e As LORVAVEX.EVRERA.TcpSocket.CLS_Server.SocketAcceptedEventHandler)
        Try
            Dim connectedclient As New LORVAVEX.EVRERA.TcpSocket.CLS_ConnectedClient(e.AcceptedClient)
            If connectedclient.ClientSocket.Connected Then
                AddHandler connectedclient.OnReceive, AddressOf Client_DataReceived
                AddHandler connectedclient.OnDisconnected, AddressOf Client_DisconnectedAndDisposed
                ConnectedClients.AddClient(connectedclient)
                OnClientConnection(connectedclient)
            End If
        Catch ex As Exception
            OnException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removal happens before the hook, so OnClientDisconnection sees a registry that no longer
    ''' contains this client.
    ''' </summary>
    Private Sub Client_DisconnectedAndDisposed(client As LORVAVEX.EVRERA.TcpSocket.CLS_ConnectedClient)
        Try
            ConnectedClients.RemoveClient(client.SocketId)
            OnClientDisconnection(client)
        Catch ex As Exception
            OnException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Routes by marker substring, checked in order: text containing {ClientInfo} is treated as
    ''' client information even if it also contains {Response} or {Request}, and {Response} wins
    ''' over {Request}; text with no marker goes unchanged to OnReceive.
    ''' </summary>
    Private Sub Client_DataReceived(client As LORVAVEX.EVRERA.TcpSocket.CLS_ConnectedClient, data As String)
        Try
            If data.Contains("{ClientInfo}") Then
                SetClientInformation(client, data)
            ElseIf data.Contains("{Response}") Then
                Dim response = TryCast(LORVAVEX.EVRERA.BusinessLayer.CLS_Json.DeserializeObject(data, GetType(Response)), Response)
                ' A message that fails to deserialize into the expected type, so that TryCast
                ' yields Nothing, is dropped without any hook being called.
                If response IsNot Nothing Then
                    ' A matching stored entry means an awaited SendRequest is polling for it, so
                    ' setting Response releases that caller; with no match the response is treated
                    ' as unsolicited and goes to OnResponse.
                    Dim storedrequestinfo = StoredRequests.FindStoredRequestInfo(response.RequestId)
                    If storedrequestinfo Is Nothing Then
                        OnResponse(client, response)
                    Else
                        storedrequestinfo.Response = response
                    End If
                End If
            ElseIf data.Contains("{Request}") Then
                Dim request = TryCast(LORVAVEX.EVRERA.BusinessLayer.CLS_Json.DeserializeObject(data, GetType(Request)), Request)
                If request IsNot Nothing Then
                    OnRequest(client, request)
                End If
            Else
                OnReceive(client, data)
            End If
        Catch ex As Exception
            OnException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Errors from creating or starting the listener go to OnException and are not seen by the
    ''' caller.
    ''' </summary>
    Public Sub Start(port As Integer)
        Try
            _Port = port
            ' The handler is removed from the previous server and that server stopped before it is
            ' replaced, so calling Start again leaves neither the old handler nor its port behind.
            If Server IsNot Nothing Then
                RemoveHandler Server.SocketAccepted, AddressOf Client_Accepted
                Server.Stop()
            End If
            Server = New LORVAVEX.EVRERA.TcpSocket.CLS_Server
            AddHandler Server.SocketAccepted, AddressOf Client_Accepted
            Server.Start(port)
        Catch ex As Exception
            OnException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stops accepting new sockets before disconnecting the existing ones; Server stays assigned,
    ''' so a later Start stops it once more before replacing it.
    ''' </summary>
    Public Sub [Stop]()
        Try
            If Server IsNot Nothing Then
                RemoveHandler Server.SocketAccepted, AddressOf Client_Accepted
                Server.Stop()
            End If
            ConnectedClients.DisconnectAllClients()
        Catch ex As Exception
            OnException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the identity fields from the parsed message onto the live client object, overwriting
    ''' earlier values if the client sends its information again.
    ''' </summary>
    Private Sub SetClientInformation(client As LORVAVEX.EVRERA.TcpSocket.CLS_ConnectedClient, data As String)
        Try
            Dim clientinfo = TryCast(LORVAVEX.EVRERA.BusinessLayer.CLS_Json.DeserializeObject(data, GetType(ClientInfo)), ClientInfo)
            If client IsNot Nothing AndAlso clientinfo IsNot Nothing Then
                client.Id = clientinfo.Id
                client.Module = clientinfo.Module
                client.Name = clientinfo.Name
                client.Description = clientinfo.Description
                client.Alias = clientinfo.Alias
                client.Data = clientinfo.Data
                OnClientSetInformation(client)
            End If
        Catch ex As Exception
            OnException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Called after the client is registered and its handlers are attached.
    ''' </summary>
    Protected Overridable Sub OnClientConnection(client As LORVAVEX.EVRERA.TcpSocket.CLS_ConnectedClient)

    End Sub

    Protected Overridable Sub OnClientSetInformation(client As LORVAVEX.EVRERA.TcpSocket.CLS_ConnectedClient)

    End Sub

    Protected Overridable Sub OnClientDisconnection(client As LORVAVEX.EVRERA.TcpSocket.CLS_ConnectedClient)

    End Sub

    Protected Overridable Sub OnReceive(client As LORVAVEX.EVRERA.TcpSocket.CLS_ConnectedClient, data As String)

    End Sub

    Protected Overridable Sub OnRequest(client As LORVAVEX.EVRERA.TcpSocket.CLS_ConnectedClient, request As Request)

    End Sub

    Protected Overridable Sub OnResponse(client As LORVAVEX.EVRERA.TcpSocket.CLS_ConnectedClient, response As Response)

    End Sub

    ''' <summary>
    ''' Receives the exceptions caught throughout this class; the base version discards them.
    ''' </summary>
    Protected Overridable Sub OnException(ex As Exception)

    End Sub

    ''' <summary>
    ''' Has no null check or exception handling, so any failure from client.Send reaches the caller.
    ''' </summary>
    Public Sub SendData(client As LORVAVEX.EVRERA.TcpSocket.CLS_ConnectedClient, data As String)
        client.Send(data)
    End Sub

    ''' <summary>
    ''' Nothing is stored for this request, so a reply to it arrives through OnResponse rather than
    ''' being matched to a waiting caller.
    ''' </summary>
    Public Sub SendRequest(client As LORVAVEX.EVRERA.TcpSocket.CLS_ConnectedClient, request As Request)
        If request Is Nothing Then
            Throw New Exception("Sending an unspecified request.")
        End If

        client.Send(request.GetJsonString())
    End Sub

    ''' <summary>
    ''' The timeout is in seconds, because it is used with AddSeconds. Any failure inside the worker
    ''' becomes a Response whose Id is the per-call GUID; after the await, that marker is recognised
    ''' and rethrown with the original message. With a timeout of 5 and no reply, the caller gets an
    ''' exception reading Timeout detected after a little over 5 seconds.
    ''' </summary>
    Public Async Function SendRequest(client As LORVAVEX.EVRERA.TcpSocket.CLS_ConnectedClient, request As Request, timeout As Integer) As Task(Of Response)

        ' Unique per call, so a Response carrying this Id can only be the error result built in
        ' the Catch below.
        Dim errorresponseid As String = Guid.NewGuid().ToString()

        Dim sendtask As Task(Of Response) = Task.Run(
            Function()

                Dim response As LORVAVEX.EVRERA.EntityObjects.TcpSocket.Response
                Dim storedrequestinfo As StoredRequestInfo = Nothing

                Try
                    If request Is Nothing Then
                        Throw New Exception("Sending an unspecified request.")
                    End If

                    storedrequestinfo = New StoredRequestInfo With {
                        .Request = request
                    }

                    ' The entry is stored before sending, so a reply that arrives at once still
                    ' finds its entry in the receive path.
                    StoredRequests.StoredRequestAdd(storedrequestinfo)

                    SendRequest(client, request)

                    If WaitForStoredRequestResponse(storedrequestinfo, timeout) = False Then
                        Throw New Exception("Timeout detected.")
                    End If

                    If storedrequestinfo.Response Is Nothing Then
                        Throw New Exception("No data received.")
                    Else
                        response = storedrequestinfo.Response
                    End If
                Catch ex As Exception
                    response = New Response With {
                        .Id = errorresponseid,
                        .Data = ex.Message
                    }
                Finally
                    ' Runs on success, timeout and send failure alike, so finished calls leave no
                    ' entry behind; storedrequestinfo is still Nothing only when the request
                    ' itself was Nothing.
                    If storedrequestinfo IsNot Nothing AndAlso StoredRequests.StoredRequestExists(storedrequestinfo) Then
                        StoredRequests.StoredRequestRemove(storedrequestinfo)
                    End If
                End Try

                Return response

            End Function)

        Await sendtask

        If sendtask.Result.Id = errorresponseid Then
            Throw New Exception(sendtask.Result.Data)
        End If

        Return sendtask.Result

    End Function

    Public Sub SendResponse(client As LORVAVEX.EVRERA.TcpSocket.CLS_ConnectedClient, response As Response)
        If response Is Nothing Then
            Throw New Exception("Sending an unspecified response.")
        End If

        client.Send(response.GetJsonString())
    End Sub

    ''' <summary>
    ''' Polls every 10 ms on a pool thread until Response is set or the deadline passes, swallowing
    ''' any exception raised during a poll. The calling thread blocks on the event, which the
    ''' Finally sets on either outcome. With a timeout of 0 and no response yet, it returns False
    ''' after about one sleep.
    ''' </summary>
    Private Function WaitForStoredRequestResponse(storedrequestinfo As StoredRequestInfo, timeout As Integer) As Boolean

        Using manualresetevent As New System.Threading.ManualResetEvent(False)

            Dim task As System.Threading.Tasks.Task(Of Boolean) = System.Threading.Tasks.Task.Run(
                Function()

                    ' The deadline is fixed once, when polling begins, not when the request was
                    ' sent.
                    Dim dateTimeLimit As DateTime = DateTime.Now.AddSeconds(timeout)

                    Try
                        Do
                            Try
                                If storedrequestinfo.Response IsNot Nothing Then
                                    Return True
                                Else
                                    If DateTime.Now > dateTimeLimit Then
                                        Return False
                                    Else
                                        Threading.Thread.Sleep(10)
                                    End If
                                End If
                            Catch ex As Exception

                            End Try
                        Loop
                    Finally
                        manualresetevent.Set()
                    End Try

                End Function)

            manualresetevent.WaitOne()

            ' Result also waits for the task itself if the event was set just before the task
            ' finished.
            Return task.Result

        End Using

    End Function

    ''' <summary>
    ''' The members from here to the end of the class delegate straight to the client registry and
    ''' add no handling of their own.
    ''' </summary>
    Public Sub DisconnectClient(socket_id As String)
        ConnectedClients.DisconnectClient(socket_id)
    End Sub

    Public Sub DisconnectAllClients()
        ConnectedClients.DisconnectAllClients()
    End Sub

    Public Function GetConnectedClients() As LORVAVEX.EVRERA.TcpSocket.CLS_ConnectedClient()
        Return ConnectedClients.GetConnectedClients()
    End Function

    Public Function GetConnectedClientsCount() As Integer
        Return ConnectedClients.GetConnectedClientsCount()
    End Function

    Public Function FindClientByName(client_name As String) As LORVAVEX.EVRERA.TcpSocket.CLS_ConnectedClient
        Return ConnectedClients.FindClientByName(client_name)
    End Function

    Public Function FindClientByName(client_name As String, client_alias As String) As LORVAVEX.EVRERA.TcpSocket.CLS_ConnectedClient
        Return ConnectedClients.FindClientByName(client_name, client_alias)
    End Function

    Public Function FindClientById(client_id As String) As LORVAVEX.EVRERA.TcpSocket.CLS_ConnectedClient
        Return ConnectedClients.FindClientById(client_id)
    End Function

    Public Function ClientExists(client_name As String) As Boolean
        Return ConnectedClients.ClientExists(client_name)
    End Function

    Public Function ClientExists(client_name As String, client_alias As String) As Boolean
        Return ConnectedClients.ClientExists(client_name, client_alias)
    End Function

    Public Function ClientIdExists(client_id As String) As Boolean
        Return ConnectedClients.ClientIdExists(client_id)
    End Function

End Class
End Namespace
