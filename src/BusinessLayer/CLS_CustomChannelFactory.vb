' Builds a WCF client channel factory for contract T whose endpoint settings come from a
' separately named configuration file rather than from the application's own config. Both
' constructors set the path and the m_PathSet flag, then hand the result of CreateDescription to
' the base InitializeEndpoint. The override opens that file, finds a client endpoint for the
' contract, and fills in only the binding, address and behaviors that the base description left
' empty. GetBinding, GetBindingInstance, GetIdentity and the private InitializeEndpoint overload
' turn the configuration elements into runtime objects.
Namespace BusinessLayer
Public Class CLS_CustomChannelFactory(Of T)
    Inherits System.ServiceModel.ChannelFactory(Of T)

    ''' <summary>
    ''' Set once in each constructor. CreateDescription reads it only after m_PathSet is True.
    ''' </summary>
    Private ReadOnly m_ConfigurationPath As String
    ' Mono's ChannelFactory(Of T)(Type) constructor already calls CreateDescription, before the path
    ' is set; that early call gets the plain contract description.
    Private m_PathSet As Boolean

    ''' <summary>
    ''' The path is not checked here. CreateDescription throws if it is blank or the file is
    ''' missing, so the constructor fails instead of returning an unconfigured factory.
    ''' </summary>
    Public Sub New(ByVal configurationPath As String)
        MyBase.New(GetType(T))

        Me.m_ConfigurationPath = configurationPath
        ' Set after the path, so the CreateDescription call below reads the file rather than
        ' falling back to the base description.
        Me.m_PathSet = True
        ' Mono's InitializeEndpoint(String, EndpointAddress) overwrites the address with the one
        ' given, even Nothing; this overload keeps the description as CreateDescription made it.
        MyBase.InitializeEndpoint(Me.CreateDescription())
    End Sub

    ''' <summary>
    ''' For example, when the constructor is called from code in C:\app\Client.dll, the file read is
    ''' C:\app\Client.dll.config.
    ''' </summary>
    Public Sub New()
        MyBase.New(GetType(T))

        ' The calling assembly's file location with ".config" appended (X.dll.config).
        Me.m_ConfigurationPath = (System.Reflection.Assembly.GetCallingAssembly.Location + ".config")
        Me.m_PathSet = True
        MyBase.InitializeEndpoint(Me.CreateDescription())
    End Sub

    Protected Overrides Function CreateDescription() As System.ServiceModel.Description.ServiceEndpoint
        If Not Me.m_PathSet Then Return MyBase.CreateDescription
        ' A path that is Nothing, empty or whitespace is reported as FileNotFoundException, the
        ' same exception used for a missing file.
        If String.IsNullOrWhiteSpace(Me.m_ConfigurationPath) Then
            Throw New System.IO.FileNotFoundException("Configuration file path is empty.")
        End If

        If System.IO.File.Exists(Me.m_ConfigurationPath) = False Then
            Throw New System.IO.FileNotFoundException(String.Format("Configuration file {0} not found!", Me.m_ConfigurationPath))
        End If

        ' The base description comes first. The configuration only supplies the parts it lacks, so
        ' values already set are never overwritten.
        Dim ep As System.ServiceModel.Description.ServiceEndpoint = MyBase.CreateDescription
        Dim map As New System.Configuration.ExeConfigurationFileMap
        map.ExeConfigFilename = Me.m_ConfigurationPath
        ' The map points the configuration system at this one file. GetSectionGroup yields its
        ' system.serviceModel group, whose client endpoints, bindings and behaviors are read
        ' below.
        Dim Config As System.ServiceModel.Configuration.ServiceModelSectionGroup = System.ServiceModel.Configuration.ServiceModelSectionGroup.GetSectionGroup(System.Configuration.ConfigurationManager.OpenMappedExeConfiguration(map, System.Configuration.ConfigurationUserLevel.None))
        Dim ce As System.ServiceModel.Configuration.ChannelEndpointElement = Nothing
        Dim Item As Object
        ' The first endpoint whose contract attribute equals the contract's ConfigurationName
        ' wins. Later endpoints for the same contract are ignored, and the endpoint's name
        ' attribute is not consulted.
        For Each Item In Config.Client.Endpoints
            Dim element As System.ServiceModel.Configuration.ChannelEndpointElement = DirectCast(Item, System.ServiceModel.Configuration.ChannelEndpointElement)
            If (element.Contract = ep.Contract.ConfigurationName) Then
                ce = element
                Exit For
            End If
        Next

        ' When no endpoint matches, the base description is returned unchanged.
        If (Not ce Is Nothing) Then
            If (ep.Binding Is Nothing) Then
                ep.Binding = Me.GetBinding(ce.Binding, ce.BindingConfiguration, Config)
            End If

            If (ep.Address Is Nothing) Then
                ' The address combines the configured URI, the identity from GetIdentity (Nothing
                ' when no identity attribute is set) and the configured headers.
                ep.Address = New System.ServiceModel.EndpointAddress(ce.Address, Me.GetIdentity(ce.Identity), ce.Headers.Headers)
            End If

            ' Behaviors are loaded only when the description has none and the endpoint names a
            ' behavior configuration.
            If (ep.Behaviors.Count = 0) AndAlso (Not String.IsNullOrWhiteSpace(ce.BehaviorConfiguration)) Then
                Me.InitializeEndpoint(ce.BehaviorConfiguration, ep, Config)
            End If

            ' The endpoint takes the contract name from the configuration, not the endpoint
            ' element's name attribute.
            ep.Name = ce.Contract
        End If

        Return ep
    End Function

    Private Function GetBinding(ByVal bindingName As String, ByVal bindingConfigurationName As String, ByVal Config As System.ServiceModel.Configuration.ServiceModelSectionGroup) As System.ServiceModel.Channels.Binding
        ' The binding name selects a binding type section, and the configured binding there named
        ' as the endpoint's binding configuration is used; with none of that name, the first one.
        ' An empty section yields Nothing.
        Dim bindingCollection As System.ServiceModel.Configuration.BindingCollectionElement = Config.Bindings(bindingName)
        If (bindingCollection.ConfiguredBindings.Count > 0) Then
            ' For example, with configured bindings "Default" and "Secure", a binding
            ' configuration of "Secure" picks that entry. "Other", or an empty name, falls back to
            ' "Default".
            Dim bindingConfiguration As System.ServiceModel.Configuration.IBindingConfigurationElement = If(bindingCollection.ConfiguredBindings.FirstOrDefault(Function(b) b.Name = bindingConfigurationName), bindingCollection.ConfiguredBindings(0))
            ' The element's type decides the binding class. ApplyConfiguration then copies the
            ' element's settings onto that fresh default binding.
            Dim binding As System.ServiceModel.Channels.Binding = Me.GetBindingInstance(bindingConfiguration)
            If (Not bindingConfiguration Is Nothing) Then
                bindingConfiguration.ApplyConfiguration(binding)
            End If

            Return binding
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Looks up the named endpoint behavior element and creates one runtime behavior per extension
    ''' it holds.
    ''' </summary>
    Private Overloads Sub InitializeEndpoint(ByVal behaviorConfiguration As String, ByVal Endpoint As System.ServiceModel.Description.ServiceEndpoint, ByVal Config As System.ServiceModel.Configuration.ServiceModelSectionGroup)
        Dim behaviorElement As System.ServiceModel.Configuration.EndpointBehaviorElement = Config.Behaviors.EndpointBehaviors(CObj(behaviorConfiguration))
        Dim index As Integer = 0
        Do While (index <= (behaviorElement.Count - 1))
            Dim behaviorExtension As System.ServiceModel.Configuration.BehaviorExtensionElement = behaviorElement(index)
            ' CreateBehavior is not public on BehaviorExtensionElement, so it is invoked through
            ' reflection with NonPublic and Instance flags.
            Dim extension As Object = behaviorExtension.GetType.InvokeMember("CreateBehavior", (Reflection.BindingFlags.InvokeMethod Or (Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)), Nothing, behaviorExtension, Nothing)
            ' Extensions that produce Nothing add no behavior.
            If (Not extension Is Nothing) Then
                Endpoint.Behaviors.Add(TryCast(extension, System.ServiceModel.Description.IEndpointBehavior))
            End If
            index += 1
        Loop
    End Sub

    ''' <summary>
    ''' Attributes are checked in a fixed order: userPrincipalName, servicePrincipalName, dns, rsa,
    ''' certificate. The first one whose value came from the file, not from its default, decides the
    ''' identity, and with none set the result is Nothing. For example, an element with both dns and
    ''' certificate set yields a DNS identity.
    ''' </summary>
    Private Function GetIdentity(ByVal identityElement As System.ServiceModel.Configuration.IdentityElement) As System.ServiceModel.EndpointIdentity
        Dim identity As System.ServiceModel.EndpointIdentity = Nothing
        Dim properties As System.Configuration.PropertyInformationCollection = identityElement.ElementInformation.Properties
        If (properties("userPrincipalName").ValueOrigin <> System.Configuration.PropertyValueOrigin.Default) Then
            identity = System.ServiceModel.EndpointIdentity.CreateUpnIdentity(identityElement.UserPrincipalName.Value)
        ElseIf (properties("servicePrincipalName").ValueOrigin <> System.Configuration.PropertyValueOrigin.Default) Then
            identity = System.ServiceModel.EndpointIdentity.CreateSpnIdentity(identityElement.ServicePrincipalName.Value)
        ElseIf (properties("dns").ValueOrigin <> System.Configuration.PropertyValueOrigin.Default) Then
            identity = System.ServiceModel.EndpointIdentity.CreateDnsIdentity(identityElement.Dns.Value)
        ElseIf (properties("rsa").ValueOrigin <> System.Configuration.PropertyValueOrigin.Default) Then
            identity = System.ServiceModel.EndpointIdentity.CreateRsaIdentity(identityElement.Rsa.Value)
        ElseIf (properties("certificate").ValueOrigin <> System.Configuration.PropertyValueOrigin.Default) Then
            Dim identities As New System.Security.Cryptography.X509Certificates.X509Certificate2Collection
            ' The certificate's encoded value is base64 text that may hold several certificates.
            identities.Import(System.Convert.FromBase64String(identityElement.Certificate.EncodedValue))
            ' An encoded value that imports no certificate stops here, before identities(0) is
            ' read.
            If (identities.Count = 0) Then
                Throw New System.InvalidOperationException("No certificate defined.")
            End If

            ' With three imported certificates, the first becomes the primary and the remaining
            ' two are passed as supporting certificates.
            Dim primary As System.Security.Cryptography.X509Certificates.X509Certificate2 = identities(0)
            identities.RemoveAt(0)
            identity = System.ServiceModel.EndpointIdentity.CreateX509CertificateIdentity(primary, identities)
        End If

        Return identity
    End Function

    ''' <summary>
    ''' Returns a new default binding whose class matches the configuration element's type, or
    ''' Nothing for element types not listed here.
    ''' </summary>
    Private Function GetBindingInstance(ByVal bindingConfiguration As System.ServiceModel.Configuration.IBindingConfigurationElement) As System.ServiceModel.Channels.Binding
        If TypeOf bindingConfiguration Is System.ServiceModel.Configuration.CustomBindingElement Then
            Return New System.ServiceModel.Channels.CustomBinding
        End If

        If TypeOf bindingConfiguration Is System.ServiceModel.Configuration.BasicHttpBindingElement Then
            Return New System.ServiceModel.BasicHttpBinding
        End If

        If TypeOf bindingConfiguration Is System.ServiceModel.Configuration.NetMsmqBindingElement Then
            Return New System.ServiceModel.NetMsmqBinding
        End If

        If TypeOf bindingConfiguration Is System.ServiceModel.Configuration.NetNamedPipeBindingElement Then
            Return New System.ServiceModel.NetNamedPipeBinding
        End If

        If TypeOf bindingConfiguration Is System.ServiceModel.Configuration.NetPeerTcpBindingElement Then
            Return New System.ServiceModel.NetPeerTcpBinding
        End If

        If TypeOf bindingConfiguration Is System.ServiceModel.Configuration.NetTcpBindingElement Then
            Return New System.ServiceModel.NetTcpBinding
        End If

        If TypeOf bindingConfiguration Is System.ServiceModel.Configuration.WSDualHttpBindingElement Then
            Return New System.ServiceModel.WSDualHttpBinding
        End If

        If TypeOf bindingConfiguration Is System.ServiceModel.Configuration.WSHttpBindingElement Then
            Return New System.ServiceModel.WSHttpBinding
        End If

        If TypeOf bindingConfiguration Is System.ServiceModel.Configuration.WSFederationHttpBindingElement Then
            Return New System.ServiceModel.WSFederationHttpBinding
        End If

        Return Nothing
    End Function

End Class
End Namespace
