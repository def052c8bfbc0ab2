' Loads an external assembly either into the current AppDomain or into a new AppDomain, always
' through a ProxyAppDomain object. It then forwards requirement checks and option calls to that
' proxy. The proxy's feedback events are relayed to OnReceiveFeedBack subscribers. LoadAssembly
' must run before VerifyRequirements or ExecuteOption, which throw while no proxy exists.
' UnloadAssembly, also reached through Dispose, acts only when a separate domain was created.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Threading

Namespace BusinessLayer
Partial Public Class CLS_AssemblyManager
    Implements IDisposable

#Region "Variables"
    ''' <summary>
    ''' Set only by the two-argument LoadAssembly; it stays Nothing for in-domain loads, so
    ''' UnloadAssembly then does nothing.
    ''' </summary>
    Private AssemblyDomain As AppDomain = Nothing
    ''' <summary>
    ''' Being non-Nothing is what AssemblyIsLoaded reports and what VerifyRequirements and
    ''' ExecuteOption require.
    ''' </summary>
    Private AssemblyReference As ProxyAppDomain = Nothing
    Private _AssemblyFileInfo As IO.FileInfo = Nothing
#End Region

#Region "Serializables Classes"

    ''' <summary>
    ''' Serializable so instances can be copied across the AppDomain boundary as event arguments.
    ''' </summary>
    <Serializable>
    Public Class FeedBackInfo
        Inherits EventArgs

        Public Property Caption As String
        Public Property Description As String
        Public Property Progress As Integer
        Public Property Data As String
    End Class

    <Serializable>
    Public Class FeedBack
        Public Event OnSendFeedBack As EventHandler(Of String)

        ''' <summary>
        ''' A Nothing argument is ignored; otherwise subscribers receive the object as a JSON
        ''' string, with a Nothing sender.
        ''' </summary>
        Public Sub SendFeedBack(FeedBackInfo As FeedBackInfo)
            If FeedBackInfo IsNot Nothing Then
                Dim FeedBackJson As String = CLS_Json.SerializeObject(FeedBackInfo)
                RaiseEvent OnSendFeedBack(Nothing, FeedBackJson)
            End If
        End Sub
    End Class
#End Region

#Region "Events"
    Public Event OnReceiveFeedBack As EventHandler(Of FeedBackInfo)
#End Region

#Region "Methods & Functions"

    ''' <summary>
    ''' UnloadAssembly clears the reference only on the separate-domain path, so after an in-domain
    ''' load this stays True.
    ''' </summary>
    Public ReadOnly Property AssemblyIsLoaded As Boolean
        Get
            Return AssemblyReference IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property AssemblyFileInfo As IO.FileInfo
        Get
            Return _AssemblyFileInfo
        End Get
    End Property

    ''' <summary>
    ''' When set, feedback events are posted asynchronously to this context, for example a UI
    ''' thread; when Nothing, they are raised on the thread that delivered them.
    ''' </summary>
    Public Property SyncContext As SynchronizationContext

    ''' <summary>
    ''' Cargar dll y sus dependencias al AppDomain actual
    ''' </summary>
    ''' <param name="AssemblyPath">Ruta al archivo ensamblado de la aplicacion</param>
    Public Sub LoadAssembly(AssemblyPath As String)
        Dim AssemblyFileInfo As IO.FileInfo = ProxyAppDomain.VerificarDll(AssemblyPath)
        AssemblyReference = New ProxyAppDomain()
        ' The handler is attached before loading so feedback raised during the load is relayed
        ' too.
        AddHandler AssemblyReference.OnReceiveFeedBack, AddressOf RelayFeedBack
        AssemblyReference.LoadAssembly(AssemblyFileInfo.FullName)
        ' Unlike the overload below, failures here propagate unwrapped, and the file info is
        ' recorded only after the load returns.
        Me._AssemblyFileInfo = AssemblyFileInfo
    End Sub

    ''' <summary>
    ''' Cargar dll y sus dependencias en un AppDomain nuevo
    ''' </summary>
    ''' <param name="AssemblyPath">Ruta al archivo ensamblado de la aplicacion</param>
    Public Sub LoadAssembly(NewDomainName As String, AssemblyPath As String)
        Try
            Dim AssemblyFileInfo As IO.FileInfo = ProxyAppDomain.VerificarDll(AssemblyPath)

            Dim DomainName As String = NewDomainName
            ' A blank or whitespace name falls back to the assembly file name without its
            ' extension, passed through RemoveSpecialCharacters.
            If String.IsNullOrWhiteSpace(DomainName) Then DomainName = Funciones.RemoveSpecialCharacters(IO.Path.GetFileNameWithoutExtension(AssemblyFileInfo.Name))

            Dim AssemblySetup As New AppDomainSetup()
            AssemblySetup.ApplicationName = DomainName
            ' The new domain uses the host's base directory and configuration file, so this
            ' executing assembly, which defines ProxyAppDomain, can be found there.
            AssemblySetup.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory
            AssemblySetup.DisallowBindingRedirects = False
            AssemblySetup.DisallowCodeDownload = True
            AssemblySetup.ConfigurationFile = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile

            Dim AssemblyEvidence As New Security.Policy.Evidence(AppDomain.CurrentDomain.Evidence)
            AssemblyDomain = AppDomain.CreateDomain(DomainName, AssemblyEvidence, AssemblySetup)
            ' Creates the proxy inside the new domain; the returned object is a remote reference
            ' to it, and calls on it run in that domain.
            AssemblyReference = TryCast(AssemblyDomain.CreateInstanceAndUnwrap(Reflection.Assembly.GetExecutingAssembly().FullName, GetType(ProxyAppDomain).FullName), ProxyAppDomain)
            ' The receptor lives in this domain and listens to the remote proxy, so feedback
            ' crosses the boundary before RelayFeedBack handles it.
            Dim AssemblyReceptor As New ReceptorAppDomain(AssemblyReference)
            AddHandler AssemblyReceptor.OnReceiveFeedBack, AddressOf RelayFeedBack
            AssemblyReference.LoadAssembly(AssemblyFileInfo.FullName)
            Me._AssemblyFileInfo = AssemblyFileInfo
        Catch ex As Exception
            ' Every failure while loading is rethrown as a new exception whose message includes
            ' the original message.
            Throw New Exception(String.Format("Error al cargar la aplicación externa {0}", ex.Message))
        End Try
    End Sub

    Public Sub UnloadAssembly()
        Try
            If AssemblyDomain IsNot Nothing Then
                ' The remote proxy stops working once its domain is unloaded, so both references
                ' are cleared with it; any exception is swallowed, so this never throws.
                AppDomain.Unload(AssemblyDomain)
                AssemblyDomain = Nothing
                AssemblyReference = Nothing
                _AssemblyFileInfo = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub VerifyRequirements()
        Try
            If AssemblyReference Is Nothing Then Throw New Exception("No existe una referencia a la aplicación externa para comunicarse.")
            AssemblyReference.VerifyRequirements()
        Catch ex As Exception
            Throw New Exception(String.Format("Error al verificar los requisitos de la aplicación externa [{0}]", ex.Message))
        End Try
    End Sub

    Public Function ExecuteOption(Key As String, Params As String) As Object
        Try
            If AssemblyReference Is Nothing Then Throw New Exception("No existe una referencia a la aplicación externa para comunicarse.")
            Dim Response As Object = AssemblyReference.ExecuteOption(Key, Params)
            If Response.GetType() = GetType(String) Then
                Dim RJson As String = Response.ToString
                Dim JsonIdentifier As String = $"JSON:"
                ' For example "JSON:{...}" loses its five-character prefix and is deserialized as
                ' CLS_ServerZeroClient.Response; other strings and non-string results are returned
                ' unchanged.
                If RJson.StartsWith(JsonIdentifier) Then
                    RJson = RJson.Remove(0, JsonIdentifier.Length)
                    Response = CLS_Json.DeserializeObject(RJson, GetType(CLS_ServerZeroClient.Response))
                End If
            End If
            Return Response
        Catch ex As Exception
            Throw New Exception(String.Format("Error al ejecutar una opción en la aplicación externa [{0}]", ex.Message))
        End Try
    End Function

    Private Sub RelayFeedBack(sender As Object, e As FeedBackInfo)
        If Me.SyncContext Is Nothing Then
            RaiseEvent OnReceiveFeedBack(sender, e)
        Else
            Me.SyncContext.Post(Sub() RaiseEvent OnReceiveFeedBack(sender, e), Nothing)
        End If
    End Sub
#End Region

#Region "IDisposable Support"
    Private _Disposed As Boolean

    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Repeated calls are no-ops because _Disposed is set on the first call.
        If Not _Disposed Then
            If disposing Then
                Me.UnloadAssembly()
            End If
        End If
        _Disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Partial Private Class ProxyAppDomain
        Inherits MarshalByRefObject

#Region "Var"
        Private AssemblyReference As Reflection.Assembly = Nothing
#End Region

#Region "Events"
        ''' <summary>
        ''' Raised inside the proxy's own domain; ReceptorAppDomain subscribes to it from the host
        ''' side.
        ''' </summary>
        Public Event OnReceiveFeedBack As EventHandler(Of FeedBackInfo)
#End Region

    End Class

    Partial Private NotInheritable Class ReceptorAppDomain
        Inherits ProxyAppDomain

#Region "Var"
        Public ReadOnly ProxyReference As ProxyAppDomain
#End Region

#Region "Methods & Functions"
        Public Sub New(ProxyReference As ProxyAppDomain)
            Me.ProxyReference = ProxyReference
            ' Subscribes this receptor to the proxy's feedback, so the receptor's ReceiveFeedBack
            ' runs for each event the proxy raises.
            AddHandler Me.ProxyReference.OnReceiveFeedBack, AddressOf ReceiveFeedBack
        End Sub
#End Region

    End Class
#End Region

End Class
End Namespace
