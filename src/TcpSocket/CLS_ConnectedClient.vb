Imports System.Net, System.Net.Sockets
Imports LORVAVEX.EVRERA.EntityObjects.TcpSocket

Namespace TcpSocket

    ''' <summary>
    ''' Server-side wrapper for one accepted socket. Receiving starts in the constructor. Id,
    ''' Module, Name, Description, Alias and Data are caller-assigned and are not used here.
    ''' </summary>
    Public Class CLS_ConnectedClient

        Public Delegate Sub ClientReceiveHandler(ByVal sender As CLS_ConnectedClient, ByVal ReceivedMessage As String)
        Public Event OnReceive As ClientReceiveHandler

        Public Delegate Sub ClientDisconnectHandler(ByVal sender As CLS_ConnectedClient)
        Public Event OnDisconnected As ClientDisconnectHandler

        Public Class StateObject
            Public workSocket As Socket = Nothing
            Public Const BufferSize As Integer = 1024
            Public buffer(BufferSize) As Byte
            Public MessageBuilder As New Text.StringBuilder()
            ' Keeps the bytes of a character split between two reads until the rest arrives.
            Public Decoder As Text.Decoder = Text.Encoding.UTF8.GetDecoder()
        End Class

        Private Context As Threading.SynchronizationContext
        Private m_ClientSocket As Socket
        Private m_ClientSocketId As String
        Public m_EndPoint As IPEndPoint
        Private m_Id As String
        Private m_Module As String
        Private m_Name As String
        Private m_Description As String
        Private m_Alias As String
        Private m_Data As String

        Public Sub New(ByVal AcceptedClient As Socket)
            m_ClientSocket = AcceptedClient
            ' A new GUID per connection, independent of the caller-set Id.
            m_ClientSocketId = Guid.NewGuid.ToString
            m_EndPoint = CType(ClientSocket.RemoteEndPoint, IPEndPoint)

            ' Events go to the context current when this is constructed. With none current, a
            ' default context is used: OnReceive handlers then run on the receiving thread, and
            ' OnDisconnected is posted to the thread pool.
            Context = System.ComponentModel.AsyncOperationManager.SynchronizationContext
            Dim State As New StateObject
            State.workSocket = ClientSocket

            Try
                ' If BeginReceive fails, the socket is
                ' closed, but OnDisconnected is not raised because no handler can be attached yet.
                ClientSocket.BeginReceive(State.buffer, 0, StateObject.BufferSize, SocketFlags.None, AddressOf ReceiveCallback, State)
            Catch ex As Exception
                Console.WriteLine(ex.Message)
                Close()
            End Try

        End Sub

        Public ReadOnly Property ClientSocket As Socket
            Get
                Return m_ClientSocket
            End Get
        End Property

        Public ReadOnly Property SocketId As String
            Get
                Return m_ClientSocketId
            End Get
        End Property

        Public ReadOnly Property EndPoint As IPEndPoint
            Get
                Return m_EndPoint
            End Get
        End Property

        Public Property Id As String
            Get
                Return m_Id
            End Get
            Set(value As String)
                m_Id = value
            End Set
        End Property

        Public Property [Module] As String
            Get
                Return m_Module
            End Get
            Set(value As String)
                m_Module = value
            End Set
        End Property

        Public Property Name As String
            Get
                Return m_Name
            End Get
            Set(value As String)
                m_Name = value
            End Set
        End Property

        Public Property Description As String
            Get
                Return m_Description
            End Get
            Set(value As String)
                m_Description = value
            End Set
        End Property

        Public Property [Alias] As String
            Get
                Return m_Alias
            End Get
            Set(value As String)
                m_Alias = value
            End Set
        End Property

        Public Property Data As String
            Get
                Return m_Data
            End Get
            Set(value As String)
                m_Data = value
            End Set
        End Property

        Private Sub ReceiveCallback(ByVal ar As IAsyncResult)

            Try
                'Obtiene los objetos de la llamada asincrónica
                Dim State As StateObject = CType(ar.AsyncState, StateObject)
                Dim handler As Socket = State.workSocket
                'Finaliza la recepción asincrónica y graba la cantidad de bytes obtenidos
                Dim bytesRead As Integer = handler.EndReceive(ar)

                Dim chars(State.Decoder.GetCharCount(State.buffer, 0, bytesRead)) As Char
                State.MessageBuilder.Append(chars, 0, State.Decoder.GetChars(State.buffer, 0, bytesRead, chars, 0))

                ' The piece after the last CRLF is a line not yet complete: it stays in the builder
                ' until the rest of it arrives.
                If handler.Available <= 0 Then
                    Dim arrMessages() As String = State.MessageBuilder.ToString().Split(New String() {vbCrLf}, StringSplitOptions.None)
                    'Muestra el mensaje leído
                    For Each ReceivedMessage In arrMessages.Take(arrMessages.Length - 1)
                        ' The default context would post each message to the thread pool, in any
                        ' order, so there Send runs the handler here; a UI context runs its posts in
                        ' order. Either way messages arrive in order and distinct.
                        If ReceivedMessage = "" OrElse OnReceiveEvent Is Nothing Then Continue For
                        If Context.GetType() Is GetType(Threading.SynchronizationContext) Then Context.Send(Sub() RaiseEvent OnReceive(Me, ReceivedMessage), Me) Else Context.Post(Sub() RaiseEvent OnReceive(Me, ReceivedMessage), Me)
                    Next
                    State.MessageBuilder.Clear().Append(arrMessages.Last())
                End If

                ' Readable with zero bytes available means the peer closed. Checked once the bytes
                ' read are handled, so a last line sent just before closing is raised. Throwing
                ' routes this into the disconnect handling below.
                If (Not isConnected(handler)) Then Throw New Exception("Peer ended conversation")

                'Graba el inicio de la siguente comunicación
                handler.BeginReceive(State.buffer, 0, StateObject.BufferSize, SocketFlags.None, AddressOf ReceiveCallback, State)

            Catch ex As Exception
                Console.WriteLine(ex.Message)
                ' Any receive error closes the socket and raises OnDisconnected once. The receive
                ' chain is not restarted after that.
                Close()
                If OnDisconnectedEvent IsNot Nothing Then
                    Context.Post(Sub()
                                     RaiseEvent OnDisconnected(Me)
                                 End Sub, Me)
                End If
            End Try

        End Sub

        Private Function isConnected(ByVal socket As Socket) As Boolean
            Try
                ' Polls for 1 microsecond. A SocketException counts as disconnected.
                Return (Not (socket.Poll(1, SelectMode.SelectRead) AndAlso socket.Available = 0))
            Catch ex As SocketException
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Close and Dispose errors are only logged. This can be reached from both the constructor
        ''' and the receive callback.
        ''' </summary>
        Public Sub Close()
            'Finaliza el cliente
            Try
                ClientSocket.Close()
                ClientSocket.Dispose()
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
        End Sub

        Public Sub Send(ByVal Message As String)

            If (ClientSocket IsNot Nothing) AndAlso (ClientSocket.Connected) AndAlso (Not String.IsNullOrWhiteSpace(Message)) Then
                Dim DataMessage() As Byte = Text.Encoding.UTF8.GetBytes($"{Message.Trim}{vbCrLf}")
                ClientSocket.BeginSend(DataMessage, 0, DataMessage.Length, SocketFlags.None, AddressOf SendCallback, ClientSocket)
            End If

        End Sub

        ''' <summary>
        ''' Nothing is ignored. The JSON goes out as one CRLF-terminated line, so it must not itself
        ''' contain CRLF or the receiver will split it.
        ''' </summary>
        Public Sub SendResponse(ByVal response As Response)
            If Not response Is Nothing Then
                Send(response.GetJsonString)
            End If
        End Sub

        Public Sub SendRequest(ByVal request As Request)
            If Not request Is Nothing Then
                Send(request.GetJsonString)
            End If
        End Sub

        Private Shared Sub SendCallback(ByVal ar As IAsyncResult)

            Try
                'Obtiene el socket del cliente y finaliza la llamada asincrónica
                Dim bytesSent As Integer = TryCast(ar.AsyncState, Socket).EndSend(ar)
                Console.WriteLine("Sent {0} bytes to server.", bytesSent)
            Catch ex As Exception
                Console.WriteLine(ex.ToString())
            End Try

        End Sub

    End Class

End Namespace
