' Wraps a TCP client so the application can exchange JSON messages with a server. Outgoing
' requests and responses are serialized, and the JSON text is stored in the Data field of a
' MessageType envelope, which is then serialized again before sending. Once connected, the client
' registers itself by sending its Client_Info. Incoming envelopes are decoded according to their
' Type and raised again as typed events. Every status change passes through one private helper
' that raises OnStatusChange.
Imports LORVAVEX.EVRERA.Library
Imports LORVAVEX.EVRERA.TcpSocket

Namespace BusinessLayer
Public Class CLS_ServerZeroClient

    ''' <summary>
    ''' Created when the instance is initialized, before the constructor body runs, so the
    ''' AddHandler calls there already find an object.
    ''' </summary>
    Private Property _tcpClient As New CLS_Client

#Region "Export Events"
    Public Event OnResquest As ServerZeroRequestHandler
    Public Event OnResponse As ServerZeroResponseHandler
    Public Event OnServerZeroConnection As ServerConnectionHandler
    Public Event OnMonitoring As ServerMonitoringHandler
    Public Event OnStatusChange As StatusChangeHandler
#End Region

    Public ReadOnly Property ClientInfo As Client_Info
        Get
            Return _clientInfo
        End Get
    End Property

    Public ReadOnly Property Connecting As Boolean
        Get
            Return _tcpClient.Connecting
        End Get
    End Property

    Public Sub New(ClientInfo As Client_Info)

        ' Checks run in order, and the first failure throws before anything is stored or wired.
        ' Empty strings count as missing, the same as Nothing.
        If ClientInfo Is Nothing Then Throw New Exception("El parametro ClientInfo es inválido")
        If String.IsNullOrEmpty(ClientInfo.Id) Then Throw New Exception("El Identificador único (ID) no puede estar vacío")
        If String.IsNullOrEmpty(ClientInfo.Module) Then Throw New Exception("El Nombre del Módulo no puede estar vacío")
        If String.IsNullOrEmpty(ClientInfo.Name) Then Throw New Exception("El Nombre de la aplicación no puede estar vacío")


        _clientInfo = ClientInfo

        ' Handlers are attached only here, once per instance, so later calls to Connect reuse them
        ' instead of adding duplicate subscriptions.
        AddHandler _tcpClient.OnServerConnection, AddressOf _tcpClient_OnServerConnection
        AddHandler _tcpClient.OnReceive, AddressOf _tcpClient_OnReceive

    End Sub

    Private Property _clientInfo As Client_Info

#Region "Enums"

    ''' <summary>
    ''' Because MONITOREANDO is set to 3, the numeric values are 0, 1, 3 and 4, and 2 goes unused.
    ''' </summary>
    Public Enum eStatus
        DESCONECTADO
        CONECTADO
        MONITOREANDO = 3
        ERROR_DE_CONEXION
    End Enum

    ''' <summary>
    ''' The receive handler decodes REQUEST, RESPONSE and MONITORING_STATUS. REGISTER_APPLICATION is
    ''' only sent, never handled on receipt.
    ''' </summary>
    Public Enum eMessageType
        REQUEST
        RESPONSE
        REGISTER_APPLICATION
        MONITORING_STATUS
    End Enum

    Public Enum eRequestType
        ESTATUS
        INICIAR_PROCESO
        DETENER_PROCESO
        CERRARSE
        GUARDAR_EN_BITACORA
        PROCESAR_VARIABLE
    End Enum
#End Region

#Region "Structures"

    ''' <summary>
    ''' Envelope for every message on the wire. Type tells the receiver which class the JSON text in
    ''' Data decodes into. Key is never set or read in this class.
    ''' </summary>
    Public Class MessageType
        Public Property Type As eMessageType

        Public Property Key As String

        Public Property Data As String

    End Class

    Public Class ConnectionInfo
        Public Property Enabled As Boolean = False

        Public Property HostName As String = "localhost"
        Public Property Port As Integer = 3578
    End Class

    Public Class Client_Info

        Public Property Id As String
        Public Property [Module] As String
        Public Property Name As String
        Public Property Description As String
        Public Property [Alias] As String
        Public Property Monitorable As Boolean = True

    End Class

    Public Class Request

        ''' <summary>
        ''' Each new request gets fresh GUID text as its Id and the current UTC time.
        ''' </summary>
        Public Sub New()
            Id = Guid.NewGuid().ToString()
            _RequestDate = Date.UtcNow
        End Sub

        Public Property Id As String

        Public Property ResquestType As eRequestType

        Public Property Description As String

        Public Property Data As String

        Private _RequestDate As Date
        ''' <summary>
        ''' Both the getter and the setter only relabel the kind as UTC and never convert the clock
        ''' value. A local 10:00 set here is still read back as 10:00, now marked UTC.
        ''' </summary>
        Public Property RequestDate As Date
            Get
                Return Date.SpecifyKind(_RequestDate, DateTimeKind.Utc)
            End Get
            Set(ByVal value As Date)
                _RequestDate = Date.SpecifyKind(value, DateTimeKind.Utc)
            End Set
        End Property

    End Class

    Public Class Response

        Public Sub New()
            Id = Guid.NewGuid().ToString()
            _ResponseDate = Date.UtcNow
        End Sub

        ''' <summary>
        ''' RequestId links this response to the Id of the Request it answers.
        ''' </summary>
        Public Sub New(RequestId As String)
            Id = Guid.NewGuid().ToString()
            _ResponseDate = Date.UtcNow

            Me.RequestId = RequestId
        End Sub

        Public Property Id As String

        Public Property RequestId As String

        Public Property OK As Boolean

        Public Property Description As String

        Public Property Data As String

        Private _ResponseDate As Date
        Public Property ResponseDate As Date
            Get
                Return Date.SpecifyKind(_ResponseDate, DateTimeKind.Utc)
            End Get
            Set(ByVal value As Date)
                _ResponseDate = Date.SpecifyKind(value, DateTimeKind.Utc)
            End Set
        End Property

    End Class

    Public Class ConnectionStatus
        Public Property IsConnected As Boolean
        Public Property MessageResult As String
    End Class

    Public Class MonitoringStatus
        Public Property IsMonitoring As Boolean
    End Class

#End Region

#Region "Delegates"

    Public Delegate Sub ServerZeroRequestHandler(sender As CLS_ServerZeroClient, e As Request)
    Public Delegate Sub ServerZeroResponseHandler(sender As CLS_ServerZeroClient, e As Response)
    Public Delegate Sub ServerConnectionHandler(e As ConnectionStatus)
    Public Delegate Sub ServerMonitoringHandler(e As MonitoringStatus)

    Public Delegate Sub StatusChangeHandler(Status As eStatus)
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' The status is reported as DESCONECTADO before the attempt starts. The real outcome arrives
    ''' later through _tcpClient_OnServerConnection, as CONECTADO or ERROR_DE_CONEXION.
    ''' </summary>
    Public Sub Connect(HostName As String, Port As Integer, Optional ReconnectionTime As Integer = 1000)

        _StatusChange(eStatus.DESCONECTADO)

        If _tcpClient IsNot Nothing Then _tcpClient.Connect(HostName, Port, ReconnectionTime)

    End Sub

    Public Sub Disconnect()
        If _tcpClient IsNot Nothing Then _tcpClient.Disconnect()

        _StatusChange(eStatus.DESCONECTADO)

    End Sub


    Public Sub SendRequest(request As Request)

        If request Is Nothing Then Throw New Exception("El parametro request es inválido")

        ' The request is serialized twice. Its JSON becomes the string in Data, so inside the sent
        ' envelope it appears as escaped text rather than as a nested object.
        _tcpClient.Send(CLS_Json.SerializeObject(New MessageType() With {.Type = eMessageType.REQUEST, .Data = CLS_Json.SerializeObject(request)}))

    End Sub

    Public Sub SendResponse(response As Response)

        If response Is Nothing Then Throw New Exception("El parametro response es inválido")

        _tcpClient.Send(CLS_Json.SerializeObject(New MessageType() With {.Type = eMessageType.RESPONSE, .Data = CLS_Json.SerializeObject(response)}))

    End Sub
#End Region

#Region "Private Methods"
    Private Sub _StatusChange(Status As eStatus)
        RaiseEvent OnStatusChange(Status)
    End Sub

    ''' <summary>
    ''' On success, the status becomes CONECTADO and the registration envelope is sent. On failure,
    ''' it becomes ERROR_DE_CONEXION. In both cases OnServerZeroConnection is raised afterwards. Any
    ''' exception, including one thrown by a subscriber's handler, is written to the console and not
    ''' passed on.
    ''' </summary>
    Private Sub _tcpClient_OnServerConnection(sender As CLS_Client, e As CLS_Client.ServerConnectionEventArgs)

        Try
            If e.IsConnected Then

                _StatusChange(eStatus.CONECTADO)

                Dim RegisterApp As New MessageType
                RegisterApp.Type = eMessageType.REGISTER_APPLICATION
                RegisterApp.Data = CLS_Json.SerializeObject(Me.ClientInfo)
                _tcpClient.Send(CLS_Json.SerializeObject(RegisterApp))

            Else

                _StatusChange(eStatus.ERROR_DE_CONEXION)

            End If

            RaiseEvent OnServerZeroConnection(New ConnectionStatus() With {.IsConnected = e.IsConnected, .MessageResult = e.Message})

        Catch ex As Exception

            Console.WriteLine($"Error conectando con ServerZero: {ex.Message}")

        End Try

    End Sub

    Private Sub _tcpClient_OnReceive(sender As CLS_Client, message As String)

        Try
            ' If the text is not a MessageType, MSG can be Nothing. Reading its Type then throws,
            ' and the catch below logs the error and drops the message.
            Dim MSG = TryCast(CLS_Json.DeserializeObject(message, GetType(MessageType)), MessageType)

            ' Envelope types not listed here, such as REGISTER_APPLICATION, are ignored without
            ' any event.
            Select Case MSG.Type
                Case eMessageType.REQUEST
                    Dim Resquest = TryCast(CLS_Json.DeserializeObject(MSG.Data, GetType(Request)), Request)
                    ' Data that does not decode into the expected class raises no event.
                    If Resquest IsNot Nothing Then
                        RaiseEvent OnResquest(Me, Resquest)
                    End If

                Case eMessageType.RESPONSE
                    Dim ReceivedResponse = TryCast(CLS_Json.DeserializeObject(MSG.Data, GetType(Response)), Response)
                    If ReceivedResponse IsNot Nothing Then
                        RaiseEvent OnResponse(Me, ReceivedResponse)
                    End If

                Case eMessageType.MONITORING_STATUS
                    Dim MonitorStatus = TryCast(CLS_Json.DeserializeObject(MSG.Data, GetType(MonitoringStatus)), MonitoringStatus)
                    If MonitorStatus IsNot Nothing Then
                        ' A true IsMonitoring maps to MONITOREANDO, and false maps back to
                        ' CONECTADO. The status event fires before OnMonitoring.
                        _StatusChange(If(MonitorStatus.IsMonitoring, eStatus.MONITOREANDO, eStatus.CONECTADO))
                        RaiseEvent OnMonitoring(MonitorStatus)
                    End If
            End Select
        Catch ex As Exception
            Console.WriteLine($"Error procesando mensaje de ServerZero: {ex.Message}")
        End Try
    End Sub
#End Region


End Class
End Namespace
