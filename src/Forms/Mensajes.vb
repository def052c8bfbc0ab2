' Implements a messaging form that starts as a 216-pixel strip of buttons. It widens to 440 to
' show one of two side panels, and to 664 when a list control (CTRL_MENSAJES, CTRL_BANDERAS or
' CTRL_LISTA) is placed at (8, 136). Handlers are wired crosswise, so a handler's name often
' differs from the button in its Handles clause; go by the Handles clause. Each list raises
' RegresarClick, handled by Regresar_Click, and CTRL_LISTA also raises SelectedClicked, handled by
' Eliminar_Click. A mode string given to the constructor lets Load replay clicks to open a view
' directly, and Escape steps back one level or closes the form.
Option Strict Off
Option Explicit On 
Imports LORVAVEX.EVRERA.Controls
Imports LORVAVEX.EVRERA.Classes

Namespace Forms
Public Class Mensajes
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Event FormClosed()


    Public Sub New()
        MyBase.New()

        'Llamada necesaria para el Diseñador Windows Forms.
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()
        Me.Mstr_USUARIO = New CLS_USUARIO
        ' Centering uses the ClientSize left by InitializeComponent, before Height and Width
        ' change below, so the form is centered for its designer size and not for 216 by 180. For
        ' example, a working width of 1920 and a client width of 440 give X = (1920 - 440) \ 2 =
        ' 740.
        Dim Localizacion As New System.Drawing.Point
        Localizacion.X = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - Me.ClientSize.Width) \ 2
        Localizacion.Y = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - Me.ClientSize.Height) \ 2
        Me.Location = Localizacion
        Me.Height = 180
        Me.Width = 216
    End Sub
    ''' <summary>
    ''' Same layout as the default constructor, but it keeps the caller's user object, which every
    ''' list control opened later receives.
    ''' </summary>
    Public Sub New(ByVal mUSR As CLS_USUARIO)
        MyBase.New()

        'Llamada necesaria para el Diseñador Windows Forms.
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()
        Me.Mstr_USUARIO = mUSR
        Dim Localizacion As New System.Drawing.Point
        Localizacion.X = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - Me.ClientSize.Width) \ 2
        Localizacion.Y = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - Me.ClientSize.Height) \ 2
        Me.Location = Localizacion
        Me.Height = 180
        Me.Width = 216
    End Sub
    ''' <summary>
    ''' Tipo sets ModoSistema, which Load reads. "BUSCAR" or "BANDERA" opens a view at once; any
    ''' other value leaves the bare strip.
    ''' </summary>
    Public Sub New(ByVal mUSR As CLS_USUARIO, ByVal Tipo As String)
        MyBase.New()

        'Llamada necesaria para el Diseñador Windows Forms.
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()
        Me.Mstr_USUARIO = mUSR
        Me.ModoSistema = Tipo
        Dim Localizacion As New System.Drawing.Point
        Localizacion.X = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - Me.ClientSize.Width) \ 2
        Localizacion.Y = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - Me.ClientSize.Height) \ 2
        Me.Location = Localizacion
        Me.Height = 180
        Me.Width = 216
    End Sub
    ''' <summary>
    ''' IdBandera matters only with Tipo "BANDERA", where the btnLista handler passes it to
    ''' CTRL_BANDERAS.
    ''' </summary>
    Public Sub New(ByVal mUSR As CLS_USUARIO, ByVal Tipo As String, ByVal IdBandera As Integer)
        MyBase.New()

        'Llamada necesaria para el Diseñador Windows Forms.
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()
        Me.Mstr_USUARIO = mUSR
        Me.ModoSistema = Tipo
        Me.IdBandera = IdBandera
        Dim Localizacion As New System.Drawing.Point
        Localizacion.X = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - Me.ClientSize.Width) \ 2
        Localizacion.Y = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - Me.ClientSize.Height) \ 2
        Me.Location = Localizacion
        Me.Height = 180
        Me.Width = 216
    End Sub

    Private Mstr_USUARIO As CLS_USUARIO
    Private Modo As Boolean = True
    ''' <summary>
    ''' Cleared by Regresar_Click and Click_Resize_Btn, so a mode replayed by Load applies only
    ''' until the user steps back.
    ''' </summary>
    Private ModoSistema As String = String.Empty
    Private IdBandera As Integer = 0
    ''' <summary>
    ''' Incremented when the non-empty message list, a flag list or a flag detail opens, and
    ''' decremented in Regresar_Click.
    ''' </summary>
    Private Contador As Integer = 0
#End Region
    Private Structure cw
        Public ctrl As String
        Public TX As String
    End Structure
#Region " Metodos "
    Private Sub Mensajes_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The clicks are replayed in order: the first reveals a panel, and the second opens a
            ' list from it. BUSCAR shows Panel2, then opens the received-messages list; BANDERA
            ' shows Panel3, then opens CTRL_BANDERAS for IdBandera.
            Select Case Me.ModoSistema
                Case "BUSCAR"
                    Me.btnBuscarMensaje.PerformClick()
                    Me.btnArchivo.PerformClick()
                Case "BANDERA"
                    Me.btnNuevoMensaje.PerformClick()
                    Me.btnLista.PerformClick()
            End Select
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try


    End Sub
#End Region
#Region " Validaciones "
    Private Sub Mensajes_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Passes only Escape on to the ByRef overload below, which does the stepping back.
        If e.KeyCode = Keys.Escape Then Me.Mensajes_KeyDown(e)
    End Sub
#End Region
#Region " Controles "
    ''' <summary>
    ''' Runs for btnBuscarMensaje. It disables the four strip buttons so only the panel is usable,
    ''' shows Panel2 at x 232 and widens the form to 440 so the panel fits beside the strip.
    ''' </summary>
    Private Sub btnCapturarMensaje_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBuscarMensaje.Click
        Dim Ctrl As Button = CType(sender, Button)
        Dim Location As New System.Drawing.Point(232, 8)

        Me.btnBuscarMensaje.Enabled = False
        Me.btnNuevoMensaje.Enabled = False
        Me.btnCapturarMensaje.Enabled = False
        Me.btnRecibidos.Enabled = False
        Me.Panel2.Visible = True
        Me.Panel3.Visible = False
        Me.Panel2.Location = Location
        Me.Width = 440
    End Sub
    ''' <summary>
    ''' Runs for btnNuevoMensaje and does the same as the handler above, with Panel3 in place of
    ''' Panel2.
    ''' </summary>
    Private Sub btnBuscarMensaje_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNuevoMensaje.Click
        Dim Ctrl As Button = CType(sender, Button)
        Dim Location As New System.Drawing.Point(232, 8)

        Me.btnBuscarMensaje.Enabled = False
        Me.btnNuevoMensaje.Enabled = False
        Me.btnCapturarMensaje.Enabled = False
        Me.btnRecibidos.Enabled = False
        Me.Panel2.Visible = False
        Me.Panel3.Visible = True
        Me.Panel3.Location = Location
        Me.Width = 440
    End Sub
    Private Sub btnCancelarPanel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.btnBuscarMensaje.Enabled = True
        Me.btnRecibidos.Enabled = True
        Me.Width = 216
    End Sub
    ''' <summary>
    ''' Runs for btnEnviar and btnBuscarBuscar, so both close their panel and restore the strip.
    ''' </summary>
    Private Sub btnArchivo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEnviar.Click, btnBuscarBuscar.Click
        Me.Click_Resize_Btn()
    End Sub

    ''' <summary>
    ''' Runs for btnCancelarPanel. It opens CTRL_MENSAJES with True and no emptiness check, and
    ''' disables the three buttons so a second list cannot be opened over the first.
    ''' </summary>
    Private Sub btnLista_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelarPanel.Click
        Dim Locacion As New System.Drawing.Point(8, 136)

        Me.btnCancelarPanel.Enabled = False
        Me.btnArchivo.Enabled = False
        Me.btnEnviar.Enabled = False

        Dim Lista As New CTRL_MENSAJES(Me.Mstr_USUARIO, True)
        Lista.Location = Locacion
        AddHandler Lista.RegresarClick, AddressOf Me.Regresar_Click
        Me.Controls.Add(Lista)
        Lista.BringToFront()
        Me.Height = 470
        Me.Width = 664
    End Sub
    ''' <summary>
    ''' Runs for btnArchivo. It queries the user's messages first and opens CTRL_MENSAJES with False
    ''' only when at least one row comes back; otherwise it shows a notice and the panel stays as it
    ''' is.
    ''' </summary>
    Private Sub btnRecibidos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnArchivo.Click
        Dim Locacion As New System.Drawing.Point(8, 136)

        If CLS_MENSAJE.GetAllMessageByUser_(Me.Mstr_USUARIO.ID).Rows.Count > 0 Then
            Me.Contador += 1
            Me.btnCancelarPanel.Enabled = False
            Me.btnArchivo.Enabled = False
            Me.btnEnviar.Enabled = False

            Dim Lista As New CTRL_MENSAJES(Me.Mstr_USUARIO, False)
            Lista.Location = Locacion
            AddHandler Lista.RegresarClick, AddressOf Me.Regresar_Click
            Me.Controls.Add(Lista)
            Lista.BringToFront()
            Me.Height = 448
            Me.Width = 664
        Else
            MessageBox.Show("No hay mensajes", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
    ''' <summary>
    ''' Runs for btnLista. With an empty mode it opens every flag for the user; in BANDERA mode it
    ''' opens only IdBandera, with True.
    ''' </summary>
    Private Sub btnBandera_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLista.Click
        Dim Lista As CTRL_BANDERAS = Nothing
        Dim Locacion As New System.Drawing.Point(8, 136)

        Me.Contador += 1
        Me.btnLista.Enabled = False
        Me.btnBandera.Enabled = False
        Me.btnBuscarBuscar.Enabled = False
        Me.btnCancelarBuscar.Enabled = False
        If Me.ModoSistema = String.Empty Then
            Lista = New CTRL_BANDERAS(Me.Mstr_USUARIO)
        ElseIf Me.ModoSistema = "BANDERA" Then
            Lista = New CTRL_BANDERAS(Me.Mstr_USUARIO, Me.IdBandera, True)
        End If
            Lista.Location = Locacion
            AddHandler Lista.RegresarClick, AddressOf Me.Regresar_Click
            Me.Controls.Add(Lista)
            Lista.BringToFront()
            Me.Height = 448
            Me.Width = 664
    End Sub
    ''' <summary>
    ''' Runs for btnBandera and opens CTRL_LISTA in mode 0. Picking a row raises SelectedClicked,
    ''' and Eliminar_Click then stacks a flag detail on top.
    ''' </summary>
    Private Sub Lista_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBandera.Click
        Dim Locacion As New System.Drawing.Point(8, 136)

        Me.btnLista.Enabled = False
        Me.btnBandera.Enabled = False
        Me.btnBuscarBuscar.Enabled = False
        Me.btnCancelarBuscar.Enabled = False

        Dim Lista As New CTRL_LISTA(Me.Mstr_USUARIO, 0)
        Lista.Location = Locacion
        AddHandler Lista.RegresarClick, AddressOf Me.Regresar_Click
        AddHandler Lista.SelectedClicked, AddressOf Me.Eliminar_Click
        Me.Controls.Add(Lista)
        Lista.BringToFront()
        Me.Height = 448
        Me.Width = 664
    End Sub
    ''' <summary>
    ''' This is the common return from every list. It re-enables the seven panel buttons, stops
    ''' Timer1, clears the mode and sizes the form to 440 by 168 so the panel shows again. The strip
    ''' buttons stay disabled until Click_Resize_Btn runs, and the list control is not removed here.
    ''' Any exception is swallowed.
    ''' </summary>
    Private Sub Regresar_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.btnCancelarPanel.Enabled = True
            Me.btnArchivo.Enabled = True
            Me.btnEnviar.Enabled = True
            Me.btnLista.Enabled = True
            Me.btnBandera.Enabled = True
            Me.btnBuscarBuscar.Enabled = True
            Me.btnCancelarBuscar.Enabled = True
            Me.Timer1.Enabled = False
            Me.ModoSistema = String.Empty
            Me.Contador -= 1
            Me.Height = 168
            Me.Width = 440
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Runs for btnRecibidos and closes the form by disposing it.
    ''' </summary>
    Private Sub btnCancelarBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRecibidos.Click
        Me.Dispose(True)
    End Sub
    ''' <summary>
    ''' Handles SelectedClicked from either CTRL_LISTA. It opens CTRL_BANDERAS with False for the
    ''' chosen ID, above the list that raised the event.
    ''' </summary>
    Private Sub Eliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Lista As CTRL_BANDERAS
        Dim ID As Integer
        Dim Locacion As New System.Drawing.Point(8, 136)

        Try
            ' Late-bound read of the sender's SelectedValue, allowed by Option Strict Off. If it
            ' cannot become an Integer, the catch below reports it and no list opens.
            ID = CType(sender.SelectedValue, Integer)
            Me.Contador += 1
            Me.btnLista.Enabled = False
            Me.btnBandera.Enabled = False
            Me.btnBuscarBuscar.Enabled = False
            Me.btnCancelarBuscar.Enabled = False


            Lista = New CTRL_BANDERAS(Me.Mstr_USUARIO, ID, False)
            Lista.Location = Locacion
            AddHandler Lista.RegresarClick, AddressOf Me.Regresar_Click
            Me.Controls.Add(Lista)
            Lista.BringToFront()
            Me.Height = 448
            Me.Width = 664
        Catch ex As Exception
            MessageBox.Show("No se puede encontrar la fila que seleccionó para eliminar. " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Runs for btnCancelarBuscar. It behaves like the btnBandera handler, but opens CTRL_LISTA in
    ''' mode 1.
    ''' </summary>
    Private Sub btnBuscarBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelarBuscar.Click
        Dim Lista As CTRL_LISTA
        Dim Locacion As New System.Drawing.Point(8, 136)

        Me.btnLista.Enabled = False
        Me.btnBandera.Enabled = False
        Me.btnBuscarBuscar.Enabled = False
        Me.btnCancelarBuscar.Enabled = False

        Lista = New CTRL_LISTA(Me.Mstr_USUARIO, 1)
        Lista.Location = Locacion
        AddHandler Lista.RegresarClick, AddressOf Me.Regresar_Click
        AddHandler Lista.SelectedClicked, AddressOf Me.Eliminar_Click
        Me.Controls.Add(Lista)
        Lista.BringToFront()
        Me.Height = 448
        Me.Width = 664
    End Sub
#End Region
#Region " Métodos "
    ''' <summary>
    ''' Re-enables three of the four strip buttons that the panel handlers disabled;
    ''' btnCapturarMensaje stays disabled. The panels keep Visible set, but at width 216 they start
    ''' past the client area at x 232, so clipping hides them.
    ''' </summary>
    Private Sub Click_Resize_Btn()
        Me.btnBuscarMensaje.Enabled = True
        Me.btnNuevoMensaje.Enabled = True
        Me.btnRecibidos.Enabled = True

        Me.ModoSistema = String.Empty
        Me.Width = 216
    End Sub
    ''' <summary>
    ''' An enabled btnRecibidos means no panel is open, so Escape disposes the form. When a panel is
    ''' visible, the newest list is disposed and Regresar_Click restores the panel; with no list
    ''' open, Click_Resize_Btn closes the panel instead.
    ''' </summary>
    Private Sub Mensajes_KeyDown(ByRef e As KeyEventArgs)
        Dim strTypeName As String
        Dim i As Integer

        If Me.btnRecibidos.Enabled Then MyBase.Dispose()
        If Me.Panel2.Visible Or Me.Panel3.Visible Then
            ' Controls is zero-based, so i runs from 1 to Count and indexes i - 1. BringToFront
            ' moves each new list to index 0, so the newest list is found first and each Escape
            ' closes only that one.
            For i = 1 To Me.Controls.Count

                strTypeName = Me.Controls(i - 1).GetType().ToString
                ' The match uses full type names, so renaming or moving one of these control
                ' classes stops Escape from closing it.
                If strTypeName = "LORVAVEX.EVRERA.Controls.CTRL_LISTA" Or strTypeName = "LORVAVEX.EVRERA.Controls.CTRL_MENSAJES" Or strTypeName = "LORVAVEX.EVRERA.Controls.CTRL_BANDERAS" Then
                    e.Handled = False
                    Me.Controls(i - 1).Dispose()
                    Me.Regresar_Click(Me, e)
                    Exit Sub
                End If

            Next
            Me.Click_Resize_Btn()
        End If
    End Sub
#End Region
#Region " Eventos "
    ''' <summary>
    ''' Handles Panel2's Paint, not the form's, and does nothing, so Panel2 paints with the default
    ''' behaviour.
    ''' </summary>
    Private Sub Mensajes_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel2.Paint

    End Sub
#End Region
End Class
End Namespace
