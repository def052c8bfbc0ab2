Imports System.Net, System.Net.Sockets

Namespace TcpSocket

    ''' <summary>
    ''' TCP client that connects on a background thread and retries until Disconnect. Connection and
    ''' receive events are posted to the SynchronizationContext captured in the constructor.
    ''' </summary>
    Public Class CLS_Client

        Public Delegate Sub ClientReceive(ByVal sender As CLS_Client, ByVal ReceivedMessage As String)
        Public Event OnReceive As ClientReceive

        Public Class ServerConnectionEventArgs
            Inherits EventArgs

            Public Property IsConnected As Boolean
            Public Property Message As String

        End Class

        Public Delegate Sub ServerConnection(ByVal sender As CLS_Client, ByVal e As ServerConnectionEventArgs)
        Public Event OnServerConnection As ServerConnection

        Private Class StateObject
            Public workSocket As Socket = Nothing
            Public Const BufferSize As Integer = 1024
            ''' <summary>
            ''' A VB array bound is the upper index, so this holds BufferSize + 1 bytes. Reads fill
            ''' at most BufferSize.
            ''' </summary>
            Public buffer(BufferSize) As Byte
            Public MessageBuilder As New Text.StringBuilder()
            ' Keeps the bytes of a character split between two reads until the rest arrives.
            Public Decoder As Text.Decoder = Text.Encoding.UTF8.GetDecoder()
        End Class

        'Declara las instancias de funciones a utilizar
        Private Context As Threading.SynchronizationContext
        Private m_Client As Socket
        Private m_ClientThread As Threading.Thread
        Private KeepTrying As Boolean = True
        Private isDisconnected As Boolean
        Private m_NewState As Integer

        'Declara las variables de las instancias
        Private m_CurrentState As Integer = -1
        Private m_ConnectedDone As New Threading.ManualResetEvent(False)
        Private m_Connecting As Boolean

        Public Sub New()
            ' Captured here, so create the client on the UI thread to get events raised there.
            Context = System.ComponentModel.AsyncOperationManager.SynchronizationContext
        End Sub

        Public ReadOnly Property Connecting As Boolean
            Get
                Return m_Connecting
            End Get
        End Property

        Public ReadOnly Property IsConnected As Boolean
            Get
                ' Socket.Connected reflects the last I/O operation, not a live check of the peer.
                Return (If(m_Client Is Nothing, False, m_Client.Connected))
            End Get
        End Property

        Public Sub Connect(ByVal HostName As String, ByVal Port As Integer, Optional ByVal ReconnectionTime As Integer = 0)
            'Rutina para conectar el servidor
            If (Not m_Connecting) Then
                m_Client = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                m_ClientThread = New Threading.Thread(Sub() ConnectToServer(HostName, Port, ReconnectionTime)) With {.IsBackground = True}
                m_ClientThread.Start()
                m_Connecting = True
            End If
        End Sub

        Private Sub ConnectToServer(ByVal HostName As String, ByVal Port As Integer, ByVal ReconnectionTime As Integer)
            Dim State As New StateObject
            State.workSocket = m_Client
            ' Starts as True, so the first pass does not replace a socket that never connected.
            isDisconnected = True

            While True

                Try

                    If (Not m_ClientThread.IsAlive) Then Exit While

                    If (Not m_Client.Connected) Then
                        'Desconecta si no está conectado
                        If (Not isDisconnected) Then
                            ' A socket whose connection dropped cannot connect to the same endpoint
                            ' again, so it is closed and a new one, with new state, takes its place.
                            m_Client.Close()
                            m_Client = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                            State = New StateObject
                            State.workSocket = m_Client
                            isDisconnected = True
                        End If

                        'Conecta
                        m_ConnectedDone.Reset()
                        m_Client.BeginConnect(HostName, Port, New AsyncCallback(AddressOf ConnectCallback), State)
                        m_ConnectedDone.WaitOne()

                        If (Not m_Client.Connected) Then
                            ' Math.Abs turns a negative delay into a valid one. With 0 the retry
                            ' is immediate apart from the 1 ms pause below.
                            Threading.Thread.Sleep(Math.Abs(ReconnectionTime))
                        End If
                    End If

                Catch ex As Exception
                    Console.WriteLine(ex.Message)
                Finally
                    ' Keeps the loop from spinning at full CPU while connected.
                    Threading.Thread.Sleep(1)
                End Try

            End While

        End Sub

        Private Sub ConnectCallback(ByVal ar As IAsyncResult)

            Try
                'Obtiene los datos de las llamadas asincrónicas
                Dim State As StateObject = CType(ar.AsyncState, StateObject)
                Dim handler As Socket = State.workSocket
                'Finaliza el proceso de conexión
                handler.EndConnect(ar)

                'Inicia la recepción de datos 
                handler.BeginReceive(State.buffer, 0, StateObject.BufferSize, SocketFlags.None, AddressOf ReceiveCallback, State)

                ' Posted only when a handler is attached. ChangeState drops repeats, so retries do
                ' not raise the same status again.
                If OnServerConnectionEvent IsNot Nothing Then Context.Post(Sub() ChangeState(True, "Conectado exitosamente..."), Me)
                isDisconnected = False

            Catch ex As Exception
                ' Failures are reported only while m_Connecting, so an attempt ending after
                ' Disconnect stays silent.
                If m_Connecting AndAlso OnServerConnectionEvent IsNot Nothing Then
                    Context.Post(Sub() ChangeState(False, ex.Message), Me)
                End If
            Finally
                m_ConnectedDone.Set()
            End Try

        End Sub

        Public Sub Disconnect()
            If (m_Connecting) Then
                'Aborta el thread de conexión
                m_ClientThread.Abort()
                m_Client.Close()
                m_Client.Dispose()
                ' Resetting to -1 makes the first status of the next Connect always be raised.
                KeepTrying = True
                m_CurrentState = -1
                m_Connecting = False
            End If
        End Sub

        Private Sub ReceiveCallback(ByVal ar As IAsyncResult)

            Try
                'Obtiene los objetos de la llamada asincrónica
                Dim State As StateObject = CType(ar.AsyncState, StateObject)
                Dim handler As Socket = State.workSocket
                'Finaliza la recepción asincrónica y graba la cantidad de bytes obtenidos
                Dim bytesRead As Integer = handler.EndReceive(ar)
                ' Zero bytes means the server closed the connection. Closing the socket ends this
                ' receive chain and lets the connection thread connect again.
                If bytesRead = 0 Then
                    handler.Close()
                    Return
                End If
                Dim chars(State.Decoder.GetCharCount(State.buffer, 0, bytesRead)) As Char
                State.MessageBuilder.Append(chars, 0, State.Decoder.GetChars(State.buffer, 0, bytesRead, chars, 0))

                ' Buffered lines are flushed whenever nothing more is pending. The text is split on
                ' CRLF and empty lines are dropped; the piece after the last CRLF is a line not yet
                ' complete, so it stays in the builder until the rest of it arrives.
                If handler.Available <= 0 Then
                    Dim arrMessages() As String = State.MessageBuilder.ToString().Split(New String() {vbCrLf}, StringSplitOptions.None)
                    'Muestra el mensaje leído
                    For Each ReceivedMessage In arrMessages.Take(arrMessages.Length - 1)
                        ' The For Each variable is fresh each pass, so each posted lambda raises
                        ' its own message.
                        If ReceivedMessage <> "" AndAlso OnReceiveEvent IsNot Nothing Then Context.Post(Sub() RaiseEvent OnReceive(Me, ReceivedMessage), Me)
                    Next
                    State.MessageBuilder.Clear().Append(arrMessages.Last())
                End If

                'Graba el inicio de la siguente comunicación
                handler.BeginReceive(State.buffer, 0, StateObject.BufferSize, SocketFlags.None, AddressOf ReceiveCallback, State)

            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try

        End Sub

        Public Sub Send(ByVal Message As String)

            If (m_Client IsNot Nothing) AndAlso (m_Client.Connected) AndAlso (Not String.IsNullOrWhiteSpace(Message)) Then
                ' Trimmed, then terminated with CRLF, which is what the receiver splits on. Null
                ' or whitespace-only messages are not sent.
                Dim DataMessage() As Byte = Text.Encoding.UTF8.GetBytes($"{Message.Trim}{vbCrLf}")
                ' The socket travels as state so the shared callback can call EndSend.
                m_Client.BeginSend(DataMessage, 0, DataMessage.Length, SocketFlags.None, AddressOf SendCallback, m_Client)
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

        Private Sub ChangeState(ByVal IsConnected As Boolean, ByVal Message As String)
            m_NewState = If(IsConnected, 1, 0)
            ' Raised only on a change between connected (1) and not (0). The initial -1 guarantees
            ' the first report is raised.
            If (m_NewState <> m_CurrentState) Then
                m_CurrentState = If(m_NewState = 0, 0, 1)
                Dim e As New ServerConnectionEventArgs With {.IsConnected = IsConnected, .Message = Message}
                RaiseEvent OnServerConnection(Me, e)
            End If
        End Sub

    End Class

End Namespace
