Namespace Components
''' <summary>
''' A DataGrid text column whose editor raises EnterDown when Enter is pressed in it.
''' </summary>
Public Class txtEnterEvent
    Inherits DataGridTextBoxColumn

    Public Event EnterDown As EventHandler

    Public Sub New()
        MyBase.New()
        AddHandler Me.TextBox.KeyDown, AddressOf TextBox_KeyDown
    End Sub

    Private Sub TextBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then RaiseEvent EnterDown(Me, EventArgs.Empty)
    End Sub
End Class
End Namespace
