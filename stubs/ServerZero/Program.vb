' Stand-in for the ServerZero relay that BusinessLayer.CLS_ServerZeroClient talks to (the relay itself
' is not in this tree). It speaks the client's protocol: one UTF-8 JSON line (CRLF) per message, each
' a MessageType envelope {Type, Key, Data} whose Data is the inner JSON; Type is the client's
' eMessageType (0 REQUEST, 1 RESPONSE, 2 REGISTER_APPLICATION, 3 MONITORING_STATUS).
' Start: mono ServerZero.exe PORT   (listens on 127.0.0.1:PORT, prints "listening PORT" when ready)
Imports System.Net
Imports System.Net.Sockets
Imports System.Web.Script.Serialization

Module Program

    Private Const REQUEST As Integer = 0
    Private Const RESPONSE As Integer = 1
    Private Const REGISTER_APPLICATION As Integer = 2
    Private Const MONITORING_STATUS As Integer = 3

    ''' <summary>One connection; Id is set by REGISTER_APPLICATION (the client's Client_Info).</summary>
    Private Class Client
        Public Writer As IO.StreamWriter
        Public Id As String
        Public Monitorable As Boolean
        Public Monitoring As Boolean
    End Class

    Private ReadOnly Registered As New List(Of Client)
    ' Request Id -> client that sent it, so its RESPONSE goes back there.
    Private ReadOnly Requests As New Dictionary(Of String, Client)
    Private ReadOnly Json As New JavaScriptSerializer()

    Sub Main(args As String())
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Start()
        Console.WriteLine($"listening {CType(listener.LocalEndpoint, IPEndPoint).Port}")
        Do
            Dim tcp As TcpClient = listener.AcceptTcpClient()
            Dim t As New Threading.Thread(Sub() Serve(tcp)) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

    Private Sub Serve(tcp As TcpClient)
        Dim c As New Client
        Dim stream As NetworkStream = tcp.GetStream()
        c.Writer = New IO.StreamWriter(stream, New Text.UTF8Encoding(False)) With {.NewLine = vbCrLf, .AutoFlush = True}
        Try
            Using reader As New IO.StreamReader(stream, Text.Encoding.UTF8)
                Dim line As String = reader.ReadLine()
                While line IsNot Nothing
                    If line.Trim() <> "" Then Handle(c, line)
                    line = reader.ReadLine()
                End While
            End Using
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        Finally
            SyncLock Registered
                Registered.Remove(c)
                UpdateMonitoring()
            End SyncLock
            tcp.Close()
        End Try
    End Sub

    Private Sub Handle(c As Client, line As String)
        Try
            Dim msg = Json.Deserialize(Of Dictionary(Of String, Object))(line)
            Dim data = Json.Deserialize(Of Dictionary(Of String, Object))(CStr(msg("Data")))
            SyncLock Registered
                Select Case CInt(msg("Type"))
                    Case REGISTER_APPLICATION
                        ' A Client_Info without Id is refused: the relay tells clients apart by it.
                        If String.IsNullOrEmpty(Field(data, "Id")) Then Return
                        c.Id = Field(data, "Id")
                        c.Monitorable = Not data.ContainsKey("Monitorable") OrElse CBool(data("Monitorable"))
                        If Not Registered.Contains(c) Then Registered.Add(c)
                        UpdateMonitoring()
                    Case REQUEST
                        Requests(Field(data, "Id")) = c
                        For Each other In Registered
                            If other IsNot c Then Send(other, line)
                        Next
                    Case RESPONSE
                        Dim requester As Client = Nothing
                        If Requests.TryGetValue(Field(data, "RequestId"), requester) Then
                            Requests.Remove(Field(data, "RequestId"))
                            Send(requester, line)
                        End If
                End Select
            End SyncLock
        Catch ex As Exception
            Console.WriteLine($"ignored: {ex.Message}")
        End Try
    End Sub

    ''' <summary>A Monitorable client is being monitored while another client is registered.</summary>
    Private Sub UpdateMonitoring()
        For Each c In Registered
            Dim monitoring As Boolean = Registered.Count > 1
            If c.Monitorable AndAlso c.Monitoring <> monitoring Then
                c.Monitoring = monitoring
                Dim status = Json.Serialize(New Dictionary(Of String, Object) From {{"IsMonitoring", monitoring}})
                Send(c, Json.Serialize(New Dictionary(Of String, Object) From {{"Type", MONITORING_STATUS}, {"Key", Nothing}, {"Data", status}}))
            End If
        Next
    End Sub

    Private Function Field(data As Dictionary(Of String, Object), name As String) As String
        Return If(data.ContainsKey(name) AndAlso data(name) IsNot Nothing, data(name).ToString(), "")
    End Function

    Private Sub Send(c As Client, line As String)
        Try
            c.Writer.WriteLine(line)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
    End Sub

End Module
