Imports LORVAVEX.EVRERA.BusinessLayer

Namespace EntityObjects.TcpSocket

    ''' <summary>
    ''' Messages exchanged by BusinessLayer.Sockets.SocketClient and SocketServer, one JSON line each.
    ''' Each carries the marker SocketClient looks for ("TcpSocketType":"Request") and the one
    ''' SocketServer looks for ({Request}), so each end understands the other.
    ''' </summary>
    Public Class Request

        Public Sub New()
            ' SendRequest waits for the Response whose RequestId equals this Id.
            Id = Guid.NewGuid().ToString()
        End Sub

        Public Property TcpSocketType As String = "Request"
        Public Property TcpSocketTag As String = "{Request}"

        Public Property Id As String

        Public Function GetJsonString() As String
            Return CLS_Json.SerializeObject(Me)
        End Function

    End Class

    Public Class Response

        Public Sub New()
            Id = Guid.NewGuid().ToString()
        End Sub

        Public Property TcpSocketType As String = "Response"
        Public Property TcpSocketTag As String = "{Response}"

        Public Property Id As String

        ''' <summary>
        ''' Id of the Request being answered.
        ''' </summary>
        Public Property RequestId As String

        Public Property Data As String

        Public Function GetJsonString() As String
            Return CLS_Json.SerializeObject(Me)
        End Function

    End Class

    ''' <summary>
    ''' Sent by SocketClient once connected; SocketServer copies it onto the CLS_ConnectedClient.
    ''' </summary>
    Public Class ClientInfo

        Public Property TcpSocketType As String = "ClientInfo"
        Public Property TcpSocketTag As String = "{ClientInfo}"

        Public Property Id As String
        Public Property [Module] As String
        Public Property Name As String
        Public Property Description As String
        Public Property [Alias] As String
        Public Property Data As String

        Public Function GetJsonString() As String
            Return CLS_Json.SerializeObject(Me)
        End Function

    End Class

    Public Class ConnectionStatus

        Public Enum eStatus
            DISCONNECTED
            CONNECTED
            CONNECTION_ERROR
        End Enum

        Public Property IsConnected As Boolean
        Public Property MessageResult As String

        Public Function GetJsonString() As String
            Return CLS_Json.SerializeObject(Me)
        End Function

    End Class

End Namespace
