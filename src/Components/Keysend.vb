Namespace Components
''' <summary>
''' Sends keystrokes to the control that has the focus, written the way SendKeys takes them
''' ("{TAB}", "{UP}", "abc"). A non-zero Wait waits until the keys have been handled.
''' </summary>
Public Class Keysend

    Public Shared Sub Sendkey(ByVal Keys As String, ByVal Wait As Short)
        If Wait <> 0 Then
            SendKeys.SendWait(Keys)
        Else
            SendKeys.Send(Keys)
        End If
    End Sub

End Class
End Namespace
