Imports LORVAVEX.EVRERA.BusinessLayer

''' <summary>
''' The plug-in CLS_AssemblyManager loads in the tests: it answers a few options and sends feedback.
''' </summary>
Public Class DemoPlugIn
    Private ReadOnly FeedBack As CLS_AssemblyManager.FeedBack

    Public Sub New(FeedBack As CLS_AssemblyManager.FeedBack)
        Me.FeedBack = FeedBack
    End Sub

    ' A requirement the host can take away: the environment variable PLUGIN_DEMO_MISSING.
    Public Sub VerifyRequirements()
        Dim missing = Environment.GetEnvironmentVariable("PLUGIN_DEMO_MISSING")
        If Not String.IsNullOrEmpty(missing) Then Throw New InvalidOperationException("Falta " & missing)
    End Sub

    Public Function ExecuteOption(Key As String, Params As String) As Object
        Select Case Key
            Case "echo"
                Return Params
            Case "domain"
                Return AppDomain.CurrentDomain.FriendlyName
            Case "response"
                Return "JSON:" & CLS_Json.SerializeObject(New CLS_ServerZeroClient.Response("R-1") With {.OK = True, .Description = Params})
            Case "progress"
                For i = 1 To 3
                    FeedBack.SendFeedBack(New CLS_AssemblyManager.FeedBackInfo With {.Caption = Params, .Progress = i * 100 \ 3, .Data = i.ToString()})
                Next
                Return "done"
        End Select
        Throw New ArgumentException("Opción desconocida: " & Key)
    End Function
End Class
