Imports System.Net.Sockets
Imports System.Net
Imports System.Threading

Namespace TcpSocket
Public Class CLS_Server
    Private Listener As Socket
    ''' <summary>
    ''' Captured when the server is constructed, so SocketAccepted is raised on the creating thread
    ''' (the UI thread for a form) rather than on a socket thread.
    ''' </summary>
    Private _SyncContext As System.Threading.SynchronizationContext = System.ComponentModel.AsyncOperationManager.SynchronizationContext
    Public Event SocketAccepted As EventHandler(Of SocketAcceptedEventHandler)

    ''' <summary>
    ''' Retorna si el servidor esta escuchando.
    ''' </summary>
    Public ReadOnly Property Listening As Boolean
        Get
            Return _Listening
        End Get
    End Property
    Private _Listening As Boolean

    ''' <summary>
    ''' Retorna el puerto que el servidor esta escuchando.
    ''' </summary>
    Public ReadOnly Property Port As Integer
        Get
            Return _Port
        End Get
    End Property
    Private _Port As Integer

    ''' <summary>
    ''' Starts listening the port.
    ''' </summary>
    ''' <param name="Port">Port to Listen</param>
    Public Sub Start(Port As Integer)

        ' If the server is already listening, this call does nothing and the new port is ignored.
        If Not Listening Then
            _Port = Port
            Listener = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)


            Listener.Bind(New IPEndPoint(IPAddress.Any, _Port))
            Listener.Listen(0)
            Listener.BeginAccept(AddressOf _AcceptCallBack, Nothing)

            _Listening = True

        End If


    End Sub

    ''' <summary>
    ''' Detiene la escucha del servidor.
    ''' </summary>
    Public Sub [Stop]()
        If _Listening Then
            If Listener IsNot Nothing Then
                Listener.Close()
                Listener.Dispose()
            End If
            _Listening = False
        End If
    End Sub

    Private Sub _AcceptCallBack(ByVal e As IAsyncResult)
        Try
            ' After Stop closes the listener, the pending accept completes here and throws, which
            ' ends the accept loop.
            Dim _SocketAccepted As Socket = Listener.EndAccept(e)
            If SocketAcceptedEvent IsNot Nothing Then
                ' The handler runs later on the captured context, not inside this callback.
                _SyncContext.Post(Sub() RaiseEvent SocketAccepted(Me, New SocketAcceptedEventHandler(_SocketAccepted)), Me)
            End If
            ' The next accept is started after this one succeeds, or after a connection reset or
            ' aborted before it was accepted; any other exception (Stop closing the listener)
            ' stops accepting.
            Listener.BeginAccept(AddressOf _AcceptCallBack, Nothing)
        Catch ex As SocketException When _Listening AndAlso (ex.SocketErrorCode = SocketError.ConnectionReset OrElse ex.SocketErrorCode = SocketError.ConnectionAborted)
            Console.WriteLine(ex.Message)
            Listener.BeginAccept(AddressOf _AcceptCallBack, Nothing)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
    End Sub
    Public Class SocketAcceptedEventHandler
        Inherits EventArgs

        Public Property AcceptedClient As Socket

        Public Sub New(ClientSocket As Socket)
            AcceptedClient = ClientSocket
        End Sub
    End Class
End Class
End Namespace
