Option Strict On
Option Explicit On
Option Infer On

Imports System.Reflection

Namespace BusinessLayer
Partial Public Class CLS_AssemblyManager

    Partial Private Class ProxyAppDomain

#Region "Var"
        Private PlugIn As Object = Nothing
        Private PlugInVerifyRequirements As MethodInfo = Nothing
        Private PlugInExecuteOption As MethodInfo = Nothing
        Private PlugInFeedBack As FeedBack = Nothing
#End Region

#Region "Methods & Functions"
        ''' <summary>
        ''' Objects reached from another domain live as long as the host holds them (no lease).
        ''' </summary>
        Public Overrides Function InitializeLifetimeService() As Object
            Return Nothing
        End Function

        ''' <summary>
        ''' The plug-in file's FileInfo; an empty path or a missing file is refused.
        ''' </summary>
        Public Shared Function VerificarDll(AssemblyPath As String) As IO.FileInfo
            If String.IsNullOrWhiteSpace(AssemblyPath) Then Throw New IO.FileNotFoundException("No se indicó el archivo de la aplicación externa.")
            Dim AssemblyFileInfo As New IO.FileInfo(AssemblyPath)
            If Not AssemblyFileInfo.Exists Then Throw New IO.FileNotFoundException(String.Format("No existe el archivo de la aplicación externa {0}", AssemblyFileInfo.FullName), AssemblyFileInfo.FullName)
            Return AssemblyFileInfo
        End Function

        ''' <summary>
        ''' Loads the plug-in assembly in this proxy's domain and creates its first public class that
        ''' offers VerifyRequirements() and ExecuteOption(Key, Params), handing it a FeedBack when it
        ''' has a constructor that takes one. Each feedback it sends is raised as OnReceiveFeedBack.
        ''' </summary>
        Public Sub LoadAssembly(AssemblyPath As String)
            AssemblyReference = Assembly.LoadFrom(AssemblyPath)
            For Each PlugInType As Type In AssemblyReference.GetExportedTypes()
                If Not PlugInType.IsClass OrElse PlugInType.IsAbstract Then Continue For
                Dim Verify As MethodInfo = PlugInType.GetMethod("VerifyRequirements", Type.EmptyTypes)
                Dim Execute As MethodInfo = PlugInType.GetMethod("ExecuteOption", {GetType(String), GetType(String)})
                If Verify Is Nothing OrElse Execute Is Nothing Then Continue For

                PlugInFeedBack = New FeedBack()
                AddHandler PlugInFeedBack.OnSendFeedBack, AddressOf SendFeedBack
                If PlugInType.GetConstructor({GetType(FeedBack)}) IsNot Nothing Then
                    PlugIn = Activator.CreateInstance(PlugInType, PlugInFeedBack)
                Else
                    PlugIn = Activator.CreateInstance(PlugInType)
                End If
                PlugInVerifyRequirements = Verify
                PlugInExecuteOption = Execute
                Return
            Next
            Throw New EntryPointNotFoundException(String.Format("{0} no tiene una clase pública con VerifyRequirements y ExecuteOption(Key, Params).", AssemblyReference.GetName().Name))
        End Sub

        Public Sub VerifyRequirements()
            CallPlugIn(PlugInVerifyRequirements)
        End Sub

        Public Function ExecuteOption(Key As String, Params As String) As Object
            Return CallPlugIn(PlugInExecuteOption, Key, Params)
        End Function

        Private Function CallPlugIn(Method As MethodInfo, ParamArray Args As Object()) As Object
            If PlugIn Is Nothing Then Throw New InvalidOperationException("La aplicación externa no está cargada.")
            Try
                Return Method.Invoke(PlugIn, Args)
            Catch ex As TargetInvocationException When ex.InnerException IsNot Nothing
                ' The plug-in's own exception goes on, not the reflection wrapper.
                Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                Throw
            End Try
        End Function

        ''' <summary>
        ''' The plug-in's feedback arrives as JSON (sender Nothing) and leaves as a FeedBackInfo.
        ''' </summary>
        Private Sub SendFeedBack(sender As Object, FeedBackJson As String)
            RaiseReceiveFeedBack(sender, DirectCast(CLS_Json.DeserializeObject(FeedBackJson, GetType(FeedBackInfo)), FeedBackInfo))
        End Sub

        Protected Sub RaiseReceiveFeedBack(sender As Object, e As FeedBackInfo)
            RaiseEvent OnReceiveFeedBack(sender, e)
        End Sub
#End Region

    End Class

    Partial Private NotInheritable Class ReceptorAppDomain

#Region "Methods & Functions"
        ''' <summary>
        ''' Called by the proxy from its domain (remoting calls only public methods) and raised again
        ''' here, in the host's domain.
        ''' </summary>
        Public Sub ReceiveFeedBack(sender As Object, e As FeedBackInfo)
            RaiseReceiveFeedBack(sender, e)
        End Sub
#End Region

    End Class

End Class
End Namespace
