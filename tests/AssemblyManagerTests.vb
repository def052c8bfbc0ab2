Imports System.Threading
Imports LORVAVEX.EVRERA.BusinessLayer

''' <summary>
''' The demo plug-in built beside the tests is loaded once into the current application domain and
''' once into a new one, then driven through ExecuteOption.
''' </summary>
Public Class AssemblyManagerTests

    ' Built by tests/PlugIn (the caller's part) into plugins/ of the tests' output folder.
    Private Shared ReadOnly PlugInPath As String =
        Path.Combine(Path.GetDirectoryName(GetType(AssemblyManagerTests).Assembly.Location), "plugins", "Plug-In.Demo.dll")

    ' Keeps what is posted, to run it when the test says, as a UI thread's queue would.
    Private Class QueuedContext
        Inherits SynchronizationContext
        ''' <summary>
        ''' Each posted callback is kept together with its state, in posting order, so the test
        ''' decides when it runs.
        ''' </summary>
        Public ReadOnly Posted As New List(Of Action)
        ''' <summary>
        ''' The base class would hand the callback to the thread pool. Here nothing runs until the
        ''' test calls the stored actions.
        ''' </summary>
        Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
            Posted.Add(Sub() d(state))
        End Sub
    End Class

    <Fact>
    Public Sub LoadsAPlugInInTheCurrentDomainAndRunsItsOptions()
        Using manager As New CLS_AssemblyManager()
            Dim feedback As New List(Of CLS_AssemblyManager.FeedBackInfo)
            AddHandler manager.OnReceiveFeedBack, Sub(s, e) feedback.Add(e)
            ' The one-argument overload loads into the current domain, as the "domain" option's
            ' answer confirms.
            manager.LoadAssembly(PlugInPath)
            Assert.True(manager.AssemblyIsLoaded)
            Assert.Equal("Plug-In.Demo.dll", manager.AssemblyFileInfo.Name)

            ' Passes while PLUGIN_DEMO_MISSING is unset; the end of this test sets it to make the
            ' check fail.
            manager.VerifyRequirements()
            Assert.Equal("hola", manager.ExecuteOption("echo", "hola"))
            Assert.Equal(AppDomain.CurrentDomain.FriendlyName, manager.ExecuteOption("domain", ""))

            ' A "JSON:" reply comes back as a ServerZero response.
            Dim response = Assert.IsType(Of CLS_ServerZeroClient.Response)(manager.ExecuteOption("response", "listo"))
            Assert.True(response.OK)
            Assert.Equal("R-1", response.RequestId)
            Assert.Equal("listo", response.Description)

            Assert.Equal("done", manager.ExecuteOption("progress", "Copiando"))
            ' With no SyncContext set, the three feedback events were raised before ExecuteOption
            ' returned, so they are already in the list.
            Assert.Equal({33, 66, 100}, feedback.Select(Function(f) f.Progress).ToArray())
            Assert.All(feedback, Sub(f) Assert.Equal("Copiando", f.Caption))

            ' The plug-in's own errors reach the caller inside the manager's message.
            Dim ex = Assert.ThrowsAny(Of Exception)(Function() manager.ExecuteOption("nada", ""))
            Assert.Contains("Opción desconocida: nada", ex.Message)
            Environment.SetEnvironmentVariable("PLUGIN_DEMO_MISSING", "la impresora")
            Try
                ex = Assert.ThrowsAny(Of Exception)(Sub() manager.VerifyRequirements())
                Assert.Contains("Falta la impresora", ex.Message)
            Finally
                ' Assigning Nothing removes the variable from the process, so later
                ' VerifyRequirements calls in other tests pass again.
                Environment.SetEnvironmentVariable("PLUGIN_DEMO_MISSING", Nothing)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub LoadsAPlugInInANewDomainAndUnloadsIt()
        Using manager As New CLS_AssemblyManager()
            Dim context As New QueuedContext()
            ' Feedback raised inside the other domain is posted to this context rather than raised
            ' directly.
            manager.SyncContext = context
            Dim feedback As New List(Of CLS_AssemblyManager.FeedBackInfo)
            AddHandler manager.OnReceiveFeedBack, Sub(s, e) feedback.Add(e)

            ' No domain name given: the file's name without its special characters.
            manager.LoadAssembly("", PlugInPath)
            ' The derived name drops the extension, the hyphen and the dot: "Plug-In.Demo.dll"
            ' becomes "PlugInDemo".
            Assert.Equal("PlugInDemo", manager.ExecuteOption("domain", ""))
            manager.VerifyRequirements()
            Assert.Equal("hola", manager.ExecuteOption("echo", "hola"))
            Assert.IsType(Of CLS_ServerZeroClient.Response)(manager.ExecuteOption("response", "listo"))

            ' Feedback crosses back through the receptor and waits for the context's thread.
            Assert.Equal("done", manager.ExecuteOption("progress", "Copiando"))
            ' The progress option has finished, yet nothing has reached the handler, because
            ' delivery waits on the queued callbacks.
            Assert.Empty(feedback)
            Assert.Equal(3, context.Posted.Count)
            ' Running the callbacks in posting order delivers the feedback, each carrying its step
            ' number in Data.
            context.Posted.ForEach(Sub(run) run())
            Assert.Equal({"1", "2", "3"}, feedback.Select(Function(f) f.Data).ToArray())

            manager.UnloadAssembly()
            Assert.False(manager.AssemblyIsLoaded)
            Assert.Null(manager.AssemblyFileInfo)
            ' After unloading, the manager holds no reference to the plug-in, and calls fail with
            ' that message.
            Dim ex = Assert.ThrowsAny(Of Exception)(Function() manager.ExecuteOption("echo", "hola"))
            Assert.Contains("No existe una referencia", ex.Message)
        End Using
    End Sub

    <Fact>
    Public Sub MissingPlugInFilesAreRefused()
        Dim missing = Path.Combine(Path.GetTempPath(), $"no-such-{Guid.NewGuid():N}.dll")
        Using manager As New CLS_AssemblyManager()
            ' Loading into the current domain lets FileNotFoundException through. The named-domain
            ' overload may raise another type, so for it only the message, which names the path,
            ' is checked.
            Assert.Throws(Of FileNotFoundException)(Sub() manager.LoadAssembly(missing))
            Dim ex = Assert.ThrowsAny(Of Exception)(Sub() manager.LoadAssembly("Otro", missing))
            Assert.Contains(missing, ex.Message)
            ' A failed load leaves nothing loaded, so later calls fail as if no plug-in had been
            ' given.
            Assert.False(manager.AssemblyIsLoaded)
            ex = Assert.ThrowsAny(Of Exception)(Sub() manager.VerifyRequirements())
            Assert.Contains("No existe una referencia", ex.Message)
        End Using
    End Sub

End Class
