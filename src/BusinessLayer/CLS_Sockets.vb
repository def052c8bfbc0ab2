Imports System.Net.Sockets
Imports System.Text


Namespace BusinessLayer
Public Class CLS_Sockets


    ''' <summary>
    ''' Sends Message once and returns the first chunk read. No receive timeout is set, so Read
    ''' waits until the host sends data or closes the connection.
    ''' </summary>
    Public Shared Function SimpleMessage(server As String, Port As Integer, Message As String) As String
        Dim data As [Byte]()
        Dim stream As NetworkStream
        Dim Response As String
        Dim tResponse As String = String.Empty

        Try
            'Enviamos el mensaje a la PC remota
            Using client As New TcpClient(server, Port)
                ' ASCII encoding turns any character outside 0–127 into '?', both when sending and
                ' when decoding the reply.
                data = Encoding.ASCII.GetBytes(Message)
                'Enviamos el mensaje al servidor
                stream = client.GetStream()
                stream.Write(data, 0, data.Length)
                Console.WriteLine("Sent: {0}", Message)

                'Recibimos la respuesta del servidor TCP
                data = New [Byte](256) {}
                Response = [String].Empty

                ' The buffer holds 257 bytes (upper bound 256), so a single Read returns at most
                ' 257 bytes and any longer reply is cut off.
                Dim bytes As Int32 = stream.Read(data, 0, data.Length)
                Response = Encoding.ASCII.GetString(data, 0, bytes)
                Console.WriteLine("Received: {0}", Response)

                'Cerramos las conexiones
                stream.Close()
                client.Close()
                tResponse = Response
            End Using
        Catch ex As ArgumentNullException
            ' Raised when server or Message is Nothing.
            Throw New Exception("Argument Null Exception", ex)
        Catch ex As SocketException
            Console.WriteLine("SocketException: {0}", ex)
            ' Only the message text is passed on; the socket error code and the inner exception
            ' are not kept.
            Throw New Exception(ex.Message)
        End Try
        Return tResponse

    End Function

    ''' <summary>
    ''' Same exchange as the overload above, with TimeOut applied as ReceiveTimeout in milliseconds;
    ''' 0 or -1 waits indefinitely.
    ''' </summary>
    Public Shared Function SimpleMessage(server As String, Port As Integer, TimeOut As Integer, Message As String) As String
        Dim data As [Byte]()
        Dim stream As NetworkStream
        Dim Response As String
        Dim tResponse As String = String.Empty

        Try
            'Enviamos el mensaje a la PC remota
            Using client As New TcpClient(server, Port)
                data = Encoding.ASCII.GetBytes(Message)
                'Enviamos el mensaje al servidor
                stream = client.GetStream()
                stream.Write(data, 0, data.Length)
                Console.WriteLine("Sent: {0}", Message)

                'Recibimos la respuesta del servidor TCP
                data = New [Byte](256) {}
                Response = [String].Empty

                ' This must be set before Read to apply. A timeout comes out of Read as
                ' IOException, which neither catch handles, so it reaches the caller unchanged.
                client.ReceiveTimeout = TimeOut
                Dim bytes As Int32 = stream.Read(data, 0, data.Length)
                Response = Encoding.ASCII.GetString(data, 0, bytes)
                Console.WriteLine("Received: {0}", Response)

                'Cerramos las conexiones
                stream.Close()
                client.Close()
                tResponse = Response
            End Using
        Catch ex As ArgumentNullException
            Throw New Exception("Argument Null Exception", ex)
        Catch ex As SocketException
            Console.WriteLine("SocketException: {0}", ex)
            Throw New Exception(ex.Message)
        End Try
        Return tResponse
    End Function

    ''' <summary>
    ''' Keeps reading until a chunk holds a NUL character or the host closes. For example, chunks
    ''' "abc" and "de" followed by Chr(0) return "abcde" plus the terminator.
    ''' </summary>
    Public Shared Function MultipleMessage(server As String, Port As Integer, TimeOut As Integer, Message As String) As String
        Dim data As [Byte]()
        Dim stream As NetworkStream
        Dim Response As String
        Dim AllResponse As String
        Dim tResponse As String = String.Empty

        Try
            'Enviamos el mensaje a la PC remota
            Using client As New TcpClient(server, Port)
                data = Encoding.ASCII.GetBytes(Message)
                'Enviamos el mensaje al servidor
                stream = client.GetStream()
                stream.Write(data, 0, data.Length)
                Console.WriteLine("Sent: {0}", Message)

                'Recibimos la respuesta del servidor TCP
                data = New [Byte](256) {}
                Response = [String].Empty

                client.ReceiveTimeout = TimeOut
                AllResponse = [String].Empty
                Dim bytes As Int32
                ' Reading ends at the chunk holding the terminator, or when the host closes the
                ' connection (a Read of zero bytes).
                Do
                    bytes = stream.Read(data, 0, data.Length)
                    Response = Encoding.ASCII.GetString(data, 0, bytes)
                    AllResponse = AllResponse + Response
                Loop Until bytes = 0 OrElse Response.Contains(Chr(0))
                Console.WriteLine("Received: {0}", AllResponse)

                'Cerramos las conexiones
                stream.Close()
                client.Close()

                ' The returned text still holds Chr(0), unless the host closed before sending it.
                tResponse = AllResponse
            End Using
        Catch ex As ArgumentNullException
            Throw New Exception("Argument Null Exception", ex)
        Catch ex As SocketException
            Console.WriteLine("SocketException: {0}", ex)
            Throw New Exception(ex.Message)
        End Try
        Return tResponse
    End Function

End Class
End Namespace
