Imports System.ServiceModel
Imports LORVAVEX.EVRERA.BusinessLayer

''' <summary>
''' A minimal WCF contract served over HTTP, so the factory has a real service to call.
''' </summary>
<ServiceContract>
Public Interface IEchoService
    <OperationContract>
    Function Echo(Text As String) As String
End Interface

Public Class EchoService
    Implements IEchoService

    Public Function Echo(Text As String) As String Implements IEchoService.Echo
        Return "echo: " & Text
    End Function
End Class

Public Class ChannelFactoryTests

    ''' <summary>
    ''' Port 0 lets the system assign a free port, which is read back from LocalEndpoint before the
    ''' listener stops; the service host binds it next.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Dim port = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    <Fact>
    Public Sub FactoryFromAClientConfigFileCallsTheService()
        Dim address = $"http://127.0.0.1:{FreePort()}/echo"
        Dim host As New ServiceHost(GetType(EchoService))
        host.AddServiceEndpoint(GetType(IEchoService), New BasicHttpBinding(), address)
        host.Open()
        Try
            Dim config = Path.Combine(Path.GetTempPath(), $"echo-client-{Guid.NewGuid():N}.config")
            ' The client endpoint names the "plain" binding. Had "tiny" been applied, its 1-byte
            ' MaxReceivedMessageSize would reject any reply, so the 70000 check shows that the
            ' named configuration was used.
            File.WriteAllText(config,
                "<configuration><system.serviceModel>" &
                "<bindings><basicHttpBinding><binding name=""tiny"" maxReceivedMessageSize=""1"" /><binding name=""plain"" maxReceivedMessageSize=""70000"" /></basicHttpBinding></bindings>" &
                "<client><endpoint name=""echo"" address=""" & address & """ binding=""basicHttpBinding"" bindingConfiguration=""plain"" contract=""" & GetType(IEchoService).FullName & """ /></client>" &
                "</system.serviceModel></configuration>")
            ' The inner Finally deletes the temporary file even when the factory or the call
            ' fails; the outer one closes the host last.
            Try
                Using factory As New CLS_CustomChannelFactory(Of IEchoService)(config)
                    Assert.Equal(70000L, CType(factory.Endpoint.Binding, BasicHttpBinding).MaxReceivedMessageSize)
                    Dim channel = factory.CreateChannel()
                    Assert.Equal("echo: hola", channel.Echo("hola"))
                    ' The channel is closed before End Using disposes the factory.
                    CType(channel, IClientChannel).Close()
                End Using
            Finally
                File.Delete(config)
            End Try
        Finally
            host.Close()
        End Try
    End Sub

    <Fact>
    Public Sub MissingConfigFilesAreRefused()
        Dim missing = Path.Combine(Path.GetTempPath(), $"no-such-{Guid.NewGuid():N}.config")
        ' A missing file is refused at construction, with its path in the message.
        Dim ex = Assert.Throws(Of FileNotFoundException)(Function() New CLS_CustomChannelFactory(Of IEchoService)(missing))
        Assert.Contains(missing, ex.Message)
        ' The default constructor reads the calling assembly's own X.dll.config (the build may
        ' write one for binding redirects): it opens it, or names it when it is missing.
        Dim own = GetType(ChannelFactoryTests).Assembly.Location & ".config"
        ' Either outcome is accepted, depending on whether the build wrote that file.
        Try
            Dim factory As New CLS_CustomChannelFactory(Of IEchoService)()
            ' That file holds no client endpoint for the contract.
            Assert.True(File.Exists(own))
            ' With no matching client endpoint, the factory ends up with no address.
            Assert.Null(factory.Endpoint.Address)
        Catch notFound As FileNotFoundException
            Assert.Contains(own & " not found", notFound.Message)
        End Try
    End Sub

End Class
