Namespace Components
Public Class DataGridEnterEvent
    Inherits DataGrid

    ' Intercepta la tecla Enter
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        ' Enter is handed to Keysend.Sendkey and reported as handled; every other key goes to the
        ' grid's default processing.
        If msg.WParam.ToInt32 = CInt(Keys.Enter) Then
            Keysend.Sendkey(am.gs(1897499567), 0)
            Return True
        Else
            Return MyBase.ProcessCmdKey(msg, keyData)
        End If
    End Function
End Class
End Namespace
