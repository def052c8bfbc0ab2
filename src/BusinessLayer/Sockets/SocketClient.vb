' Wraps a TCP client object, checking the client identity at construction and turning the client's
' connection and receive callbacks into its own status, connection, request, response and raw-data
' events. Incoming text is sorted by searching for a TcpSocketType marker. A response whose
' RequestId matches a pending stored request is attached to that entry instead of being raised as
' an event. The timed SendRequest stores the request, sends it, then polls until a response is
' attached or the timeout passes, and removes the entry afterwards. When a connection succeeds,
' the client information is sent as JSON before OnServerConnection listeners are called.
Namespace BusinessLayer.Sockets
Public Class SocketClient

#Region "Constructor"
    ''' <summary>
    ''' Rejects null information or an empty Id, Module or Name with a plain Exception; the handlers
    ''' are attached only after these checks pass.
    ''' </summary>
    Public Sub New(ClientInformation As LORVAVEX.EVRERA.EntityObjects.TcpSocket.ClientInfo)
        If ClientInformation Is Nothing Then
            Throw New Exception("Debe establecer la información del cliente de socket")
        End If
        If String.IsNullOrEmpty(ClientInformation.Id) Then
            Throw New Exception("Debe establecer el identificador de instancia")
        End If
        If String.IsNullOrEmpty(ClientInformation.Module) Then
            Throw New Exception("Debe establecer el módulo del usuario")
        End If
        If String.IsNullOrEmpty(ClientInformation.Name) Then
            Throw New Exception("Debe establecer el nombre del usuario")
        End If

        Me.m_ClientInformation = ClientInformation
        ' m_Client is created by its field initializer before this body runs, so it already exists
        ' here.
        AddHandler Me.m_Client.OnServerConnection, AddressOf Client_ServerConnection
        AddHandler Me.m_Client.OnReceive, AddressOf Client_Receive
    End Sub
#End Region

#Region "Private Member Vars"
    ''' <summary>
    ''' Created with the instance and used by every send method and by both event handlers.
    ''' </summary>
    Private m_Client As New LORVAVEX.EVRERA.TcpSocket.CLS_Client
    ''' <summary>
    ''' Holds requests that are waiting for a reply; the timed SendRequest adds and removes entries
    ''' on a worker task, while Client_Receive reads them from the client's receive callback.
    ''' </summary>
    Private m_StoredRequests As New StoredRequests
    Private m_ClientInformation As LORVAVEX.EVRERA.EntityObjects.TcpSocket.ClientInfo
#End Region

#Region "Public Events"
    Public Delegate Sub ReceiveHandler(sender As SocketClient, data As String)
    Public Delegate Sub RequestHandler(sender As SocketClient, request As LORVAVEX.EVRERA.EntityObjects.TcpSocket.Request)
    Public Delegate Sub ResponseHandler(sender As SocketClient, response As LORVAVEX.EVRERA.EntityObjects.TcpSocket.Response)
    Public Delegate Sub ServerConnectionHandler(e As LORVAVEX.EVRERA.EntityObjects.TcpSocket.ConnectionStatus)
    Public Delegate Sub StatusChangeHandler(Status As LORVAVEX.EVRERA.EntityObjects.TcpSocket.ConnectionStatus.eStatus)

    Public Event OnReceive As ReceiveHandler
    Public Event OnResquest As RequestHandler
    Public Event OnResponse As ResponseHandler
    Public Event OnServerConnection As ServerConnectionHandler
    Public Event OnStatusChange As StatusChangeHandler
#End Region

#Region "Public Methods"

    Public ReadOnly Property ClientInformation As LORVAVEX.EVRERA.EntityObjects.TcpSocket.ClientInfo
        Get
            Return Me.m_ClientInformation
        End Get
    End Property

    Public ReadOnly Property Connecting As Boolean
        Get
            Return Me.m_Client.Connecting
        End Get
    End Property

    Public ReadOnly Property IsConnected As Boolean
        Get
            Return If(Me.m_Client IsNot Nothing, Me.m_Client.IsConnected, False)
        End Get
    End Property

    Public Sub Connect(HostName As String, Port As Integer)
        Me.Connect(HostName, Port, 1000)
    End Sub

    Public Sub Connect(HostName As String, Port As Integer, ReconnectionTime As Integer)
        ' DISCONNECTED is raised before connecting; CONNECTED or CONNECTION_ERROR follow later
        ' from Client_ServerConnection.
        Me.RaiseStatusChange(LORVAVEX.EVRERA.EntityObjects.TcpSocket.ConnectionStatus.eStatus.DISCONNECTED)
        If Me.m_Client IsNot Nothing Then
            Me.m_Client.Connect(HostName, Port, ReconnectionTime)
        End If
    End Sub

    Public Sub Disconnect()
        If Me.m_Client IsNot Nothing Then
            Me.m_Client.Disconnect()
        End If
        ' Raised after the disconnect call, whether or not a connection existed.
        Me.RaiseStatusChange(LORVAVEX.EVRERA.EntityObjects.TcpSocket.ConnectionStatus.eStatus.DISCONNECTED)
    End Sub

    Private Sub RaiseStatusChange(Status As LORVAVEX.EVRERA.EntityObjects.TcpSocket.ConnectionStatus.eStatus)
        RaiseEvent OnStatusChange(Status)
    End Sub

    Public Sub SendData(data As String)
        ' Sends the text unchanged, with no JSON serialization and no null check.
        Me.m_Client.Send(data)
    End Sub

    Public Sub SendRequest(request As LORVAVEX.EVRERA.EntityObjects.TcpSocket.Request)
        If request Is Nothing Then
            Throw New Exception("Debe especificar la solicitud a enviar")
        End If
        ' Nothing is stored, so a matching reply reaches listeners through OnResponse rather than
        ' being awaited.
        Me.m_Client.Send(request.GetJsonString)
    End Sub

    ''' <summary>
    ''' The timeout is in seconds, because CheckResponse uses AddSeconds. Any failure inside the
    ''' worker becomes a Response whose Id is a fresh GUID. After the await, that Id marks the
    ''' failure and its Data, the error message, is rethrown. Example: with a timeout of 5 and no
    ''' reply after 5 seconds, the caller gets an exception with the time-limit message.
    ''' </summary>
    Public Async Function SendRequest(request As LORVAVEX.EVRERA.EntityObjects.TcpSocket.Request, timeout As Integer) As Task(Of LORVAVEX.EVRERA.EntityObjects.TcpSocket.Response)
        ' Used only as a failure marker; it is never sent.
        Dim strRequestId As String = System.Guid.NewGuid.ToString()
        Dim taskResponse As Task(Of LORVAVEX.EVRERA.EntityObjects.TcpSocket.Response) =
            Task.Run(Of LORVAVEX.EVRERA.EntityObjects.TcpSocket.Response)(Function()
                                                                            Dim blnResult As Boolean = False
                                                                            Dim objStoredRequestInfo As StoredRequestInfo = Nothing
                                                                            Try
                                                                                If request Is Nothing Then
                                                                                    Throw New Exception("Debe especificar la solicitud a enviar")
                                                                                End If
                                                                                ' The stored entry links this call to
                                                                                ' Client_Receive, which sets its Response when a
                                                                                ' reply with a matching RequestId arrives. It is
                                                                                ' added before sending so that a fast reply is
                                                                                ' attached here instead of being raised as
                                                                                ' OnResponse.
                                                                                objStoredRequestInfo = New StoredRequestInfo With {.Request = request}
                                                                                Me.m_StoredRequests.StoredRequestAdd(objStoredRequestInfo)
                                                                                Me.SendRequest(request)
                                                                                ' CBool is needed because CheckResponse declares no
                                                                                ' return type.
                                                                                blnResult = CBool(Me.CheckResponse(objStoredRequestInfo, timeout))
                                                                                If blnResult = False Then
                                                                                    Throw New Exception("Ha pasado el tiempo límite de espera. No se ha obtenido respuesta a la solicitud enviada")
                                                                                End If
                                                                                If objStoredRequestInfo.Response Is Nothing Then
                                                                                    Throw New Exception("Error comprobando la respuesta obtenida")
                                                                                End If
                                                                                Return objStoredRequestInfo.Response
                                                                            Catch ex As Exception
                                                                                ' A null request, a timeout or a send error all end
                                                                                ' here and become a marker response instead of a
                                                                                ' faulted task.
                                                                                Return New LORVAVEX.EVRERA.EntityObjects.TcpSocket.Response With {.Id = strRequestId, .Data = ex.Message}
                                                                            Finally
                                                                                ' Runs on every path, so a late reply to this
                                                                                ' request afterwards goes to OnResponse.
                                                                                If objStoredRequestInfo IsNot Nothing AndAlso Me.m_StoredRequests.StoredRequestExists(objStoredRequestInfo) Then
                                                                                    Me.m_StoredRequests.StoredRequestRemove(objStoredRequestInfo)
                                                                                End If
                                                                            End Try
                                                                        End Function)
        Await taskResponse
        ' A real response does not carry the local GUID as its Id, so a match means the worker
        ' failed.
        If taskResponse.Result.Id = strRequestId Then
            Throw New Exception(taskResponse.Result.Data)
        End If
        Return taskResponse.Result
    End Function

    Public Sub SendResponse(response As LORVAVEX.EVRERA.EntityObjects.TcpSocket.Response)
        If response Is Nothing Then
            Throw New Exception("Debe especificar la solicitud a enviar")
        End If
        Me.m_Client.Send(response.GetJsonString)
    End Sub
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Blocks the calling thread until the stored entry gets a Response (True) or timeout seconds
    ''' pass (False). It polls every 10 ms on a separate task, and the event set in Finally releases
    ''' the wait on every exit. Example: with a timeout of 0 and no response yet, the first check
    ''' returns False.
    ''' </summary>
    Private Function CheckResponse(StoredRequestInfo As StoredRequestInfo,
                                   timeout As Integer)
        Using timeoutEvent As New Threading.ManualResetEvent(False)
            Dim taskCheck = Task.Run(Of Boolean)(Function()
                                         ' The deadline is computed when the task starts running,
                                         ' not when CheckResponse is called.
                                         Dim DateTimeout As Date = Date.Now.AddSeconds(timeout)
                                         Try
                                             Do
                                                 Try
                                                     ' An exception during a check is swallowed, and the
                                                     ' loop simply retries.
                                                     If StoredRequestInfo.Response IsNot Nothing Then
                                                         Return True
                                                     Else
                                                         If Date.Now > DateTimeout Then
                                                             Return False
                                                         Else
                                                             Threading.Thread.Sleep(10)
                                                         End If
                                                     End If
                                                 Catch
                                                 End Try
                                             Loop
                                         Finally
                                             timeoutEvent.Set()
                                         End Try
                                     End Function)
            timeoutEvent.WaitOne()
            Return taskCheck.Result
        End Using
    End Function

    Private Sub Client_ServerConnection(sender As EVRERA.TcpSocket.CLS_Client,
                                        e As EVRERA.TcpSocket.CLS_Client.ServerConnectionEventArgs)
        Try
            If e.IsConnected Then
                Me.RaiseStatusChange(LORVAVEX.EVRERA.EntityObjects.TcpSocket.ConnectionStatus.eStatus.CONNECTED)
                ' The client information is the first message sent after connecting, and it goes
                ' out before OnServerConnection listeners run.
                Me.m_Client.Send(Me.ClientInformation.GetJsonString)
            Else
                Me.RaiseStatusChange(LORVAVEX.EVRERA.EntityObjects.TcpSocket.ConnectionStatus.eStatus.CONNECTION_ERROR)
            End If

            RaiseEvent OnServerConnection(New LORVAVEX.EVRERA.EntityObjects.TcpSocket.ConnectionStatus With {.IsConnected = e.IsConnected,
                                          .MessageResult = e.Message})
        Catch ex As Exception
            ' Errors, including those thrown by listeners, are written to the console and not
            ' passed back to m_Client.
            Console.WriteLine($"Error conectando con el servidor. [{ex.Message}]")
        End Try
    End Sub

    Private Sub Client_Receive(sender As EVRERA.TcpSocket.CLS_Client, data As String)
        Try
            ' Sorting is done by substring on the raw text, so the marker must appear exactly,
            ' with no spaces around the colon. Requests are checked first, so text containing both
            ' markers is treated as a request.
            If data.Contains("""TcpSocketType"":""Request""") Then
                'Solicitud
                Dim request As EntityObjects.TcpSocket.Request = TryCast(CLS_Json.DeserializeObject(data, GetType(LORVAVEX.EVRERA.EntityObjects.TcpSocket.Request)), LORVAVEX.EVRERA.EntityObjects.TcpSocket.Request)
                ' If deserialization yields something other than a Request, TryCast gives Nothing
                ' and the message is dropped without an event.
                If request IsNot Nothing Then
                    RaiseEvent OnResquest(Me, request)
                End If
            ElseIf data.Contains("""TcpSocketType"":""Response""") Then
                'Respuesta
                Dim response As EntityObjects.TcpSocket.Response = TryCast(CLS_Json.DeserializeObject(data, GetType(LORVAVEX.EVRERA.EntityObjects.TcpSocket.Response)), LORVAVEX.EVRERA.EntityObjects.TcpSocket.Response)
                If response IsNot Nothing Then
                    'Identificamos la petición enviada
                    Dim StoredRequestInfo As StoredRequestInfo = m_StoredRequests.FindStoredRequestInfo(response.RequestId)
                    ' No pending entry, for example after a fire-and-forget send or a timed-out
                    ' wait, so the reply is raised to listeners.
                    If StoredRequestInfo Is Nothing Then
                        RaiseEvent OnResponse(Me, response)
                    Else
                        ' This assignment is what the polling loop in CheckResponse waits for.
                        StoredRequestInfo.Response = response
                    End If
                End If
            Else
                ' Text with neither marker is passed to listeners unparsed.
                RaiseEvent OnReceive(Me, data)
            End If
        Catch ex As Exception
            Console.WriteLine($"Error recibiendo mensajes del servidor. [{ex.Message}]")
        End Try
    End Sub

#End Region


End Class
End Namespace
