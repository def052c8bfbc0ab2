Namespace Components
''' <summary>
''' A DataGrid that reports Enter: it sets RowSelected to the current row and raises
''' GridEnterPressed_. It also tells whether its vertical scroll bar shows.
''' </summary>
Public Class customGrid_
    Inherits DataGrid

    Public Property RowSelected As DataRow

    Public Event GridEnterPressed_(ByVal sender As Object, ByVal e As EventArgs)

    Public ReadOnly Property VerticalScrollBarVisible As Boolean
        Get
            Return Me.VertScrollBar.Visible
        End Get
    End Property

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        If keyData = Keys.Enter Then
            Dim fila As DataRowView = Nothing
            If Me.DataSource IsNot Nothing AndAlso Me.BindingContext IsNot Nothing Then
                Dim cm As CurrencyManager = CType(Me.BindingContext(Me.DataSource, Me.DataMember), CurrencyManager)
                If cm.Position >= 0 Then fila = TryCast(cm.Current, DataRowView)
            End If
            Me.RowSelected = If(fila Is Nothing, Nothing, fila.Row)
            RaiseEvent GridEnterPressed_(Me, EventArgs.Empty)
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
End Class
End Namespace
