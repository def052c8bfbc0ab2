' Hosts a CTRL_BANDERAS control built for a given user and IdBandera, and turns its return, next
' and previous buttons into a result the caller reads once the form has been disposed. Each
' button, and Escape, sets ReturnRequested; next and previous also set action, and then the form
' is disposed. firstRecord and lastRecord must be set before the form loads, because CtrlLoad
' copies them into the control only once.
Imports LORVAVEX.EVRERA.Classes
Imports LORVAVEX.EVRERA.Controls

Namespace Forms
Public Class mensajes_visor

    ''' <summary>
    ''' True when the user chose to return, either with the return button or with Escape. False
    ''' after next or previous.
    ''' </summary>
    Public ReturnRequested As Boolean = False
    Private Usuario As CLS_USUARIO
    Private IdBandera As Integer
    ''' <summary>
    ''' 1 means next and 2 means previous. Escape and return leave it unchanged, so it stays at 1
    ''' unless previous was pressed.
    ''' </summary>
    Public action As Integer = 1
    Public firstRecord As Boolean = False
    Public lastRecord As Boolean = False

    Public Sub New()
        MyBase.New()

        'Llamada necesaria para el diseñador.
        InitializeComponent()
        'Inserte cualquier inicialización después de la llamada a InitializeComponent()
    End Sub

    Public Sub New(ByVal Usuario As CLS_USUARIO, ByVal IdBandera As Integer)
        MyBase.New()

        'Llamada necesaria para el diseñador.
        InitializeComponent()

        'Inserte cualquier inicialización después de la llamada a InitializeComponent()
        Me.Usuario = Usuario
        Me.IdBandera = IdBandera
    End Sub

    Private Sub CtrlLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim ctrlBandera As CTRL_BANDERAS
        Dim locationBandera As New System.Drawing.Point(8, 8)

        Try

            ctrlBandera = New CTRL_BANDERAS(Me.Usuario, Me.IdBandera, True)
            ctrlBandera.Location = locationBandera
            ctrlBandera.lastRecord = lastRecord
            ctrlBandera.firstRecord = firstRecord
            ' The control raises these events, and each handler ends the form, so only one choice
            ' is ever recorded.
            AddHandler ctrlBandera.RegresarClick, AddressOf OnRegresarClick
            AddHandler ctrlBandera.NextClick, AddressOf OnNextClick
            AddHandler ctrlBandera.PrevClick, AddressOf OnPrevClick
            Me.Controls.Add(ctrlBandera)
            ctrlBandera.BringToFront()
        Catch ex As Exception
            MessageBox.Show("Error en Método (CtrlLoad) -> " + ex.Message)
        End Try


    End Sub

    Private Sub ShortCuts(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Marks the result as a return without touching action, the same way the return button
        ' does.
        If e.KeyCode = Keys.Escape Then ReturnRequested = True : Me.Dispose()
    End Sub

    Private Sub CloseWindow(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

    End Sub

    Private Sub OnRegresarClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.ReturnRequested = True
        Me.Dispose(True)
    End Sub

    Private Sub OnNextClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.ReturnRequested = False
        Me.action = 1
        Me.Dispose(True)
    End Sub
    Private Sub OnPrevClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.ReturnRequested = False
        Me.action = 2
        Me.Dispose(True)
    End Sub

End Class
End Namespace
