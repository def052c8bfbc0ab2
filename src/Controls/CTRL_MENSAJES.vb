' A Windows Forms user control that either writes an internal message to one or more users or
' steps through the current user's stored messages, depending on the Escribir flag given at
' construction. In writing mode, destination initials typed in txtmensaje (or names in txtdestino)
' are resolved through CLS_USUARIO lookups into three parallel arrays. bteditar then saves one
' CLS_MENSAJE per resolved user, emailing it when asked. In reading mode, StatusMensajes loads a
' DataTable and binds the fields to it, and navigation moves the binding position and re-arms a
' one-shot timer whose tick offers a reply and marks the shown message LEIDO. A single CLS_MENSAJE
' instance is shared by every save, delete and status update, so each caller sets the properties
' it needs just before acting.
Imports LORVAVEX.EVRERA.Classes

Namespace Controls
Public Class CTRL_MENSAJES
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Raised by Cerrar just before the control disposes itself, so the host learns the control is
    ''' going away while it still exists.
    ''' </summary>
    Public Event RegresarClick(ByVal sender As Object, ByVal e As System.EventArgs)
    '**************** INFORMACION PRIVADO DE LA CLASE ***************************
    Private m_User As CLS_USUARIO  'usuario
    ''' <summary>
    ''' One instance reused for every save, reply, delete and status update; only the properties set
    ''' just before each call are meant to matter.
    ''' </summary>
    Private m_Mensaje As CLS_MENSAJE 'mensaje para enviar
    ''' <summary>
    ''' Filled only in reading mode by StatusMensajes; in writing mode it stays Nothing.
    ''' </summary>
    Private Mensajes As DataTable
    ''' <summary>
    ''' Defaults to True, so the constructors without the flag open in writing mode.
    ''' </summary>
    Private Escribir As Boolean = True
    Private _bindingManagerOn As Boolean = True
    '*************** TEMPORIZADOR PARA SALUDO *******************

    Dim Temporizador As System.Windows.Forms.Timer
    Dim Contador As Integer
    ''' <summary>
    ''' Parallel arrays indexed alike, holding the ID, email address and email flag of each resolved
    ''' destination. They are rewritten by whichever validation function ran last, so they match
    ''' only the most recently validated text.
    ''' </summary>
    Private Usuarios_envio_id() As Integer
    Private Usuarios_envio_correo() As String
    Private Usuarios_envio_emailactivo() As String

    '****************** FORMULARIO PRINCIPAL ******************************
    Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

    End Sub

    Sub New(ByVal User As CLS_USUARIO)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        'Inicializar valores
        m_User = User
        m_Mensaje = New CLS_MENSAJE

    End Sub

    ''' <summary>
    ''' Passing False opens the control in reading mode; the Load handler branches on this flag.
    ''' </summary>
    Sub New(ByVal User As CLS_USUARIO, ByVal Escribir As Boolean)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        'Inicializar valores
        m_User = User
        m_Mensaje = New CLS_MENSAJE
        Me.Escribir = Escribir

    End Sub

    ''' <summary>
    ''' Writing mode fills the sender with the current user and disables navigation. Reading mode
    ''' starts the timer, binds the stored messages and makes every field read-only.
    ''' </summary>
    Private Sub Mensajes_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            'Inicializar en area de datos
            If Escribir = True Then
                txtsender.Text = m_User.Nombre
                txtorigen.Text = m_User.Nombre
                txtorigen.Tag = m_User.ID
                txtorigen.ReadOnly = True

                'Ocultar los botones
                btnsiguiente.Enabled = False
                btnanterior.Enabled = False
                btnprimero.Enabled = False
                Panel2.Visible = False

                ' In writing mode the date label shows today, because no stored row is bound.
                lblfecha.Text = Now.ToLongDateString

                'Dar foco
                txtmensaje.Focus()
            Else

                ' Read mode only; this timer marks the current message as read. It is disposed
                ' with the control, so no tick comes after the control is closed.
                Temporizador = New System.Windows.Forms.Timer
                AddHandler Temporizador.Tick, AddressOf Temporizador_Tick
                AddHandler Me.Disposed, Sub() Temporizador.Dispose()
                ' Fires one second after a message is shown; the tick handler disables the timer
                ' each time, so it acts as a one-shot that navigation re-arms.
                Temporizador.Interval = 1000
                Temporizador.Enabled = True

                'Ocultar los botones
                bteditar.Enabled = False
                btnultimo.Enabled = False
                btnanterior.Enabled = False
                btnprimero.Enabled = False

                'Inicializar en area de datos
                txtmensaje.Text = m_User.Iniciales
                txtdestino.Text = m_User.Nombre

                ' Must run before the read-only settings below, because it binds txtsender,
                ' txtorigen, chkcontestado and txtdestinoInicial to the loaded table.
                StatusMensajes()

                'Establecer el foco
                txtmensaje.ReadOnly = True
                txtdestino.ReadOnly = True
                txtsender.ReadOnly = True
                txtorigen.ReadOnly = True

                'Botones
                chkcontestado.Enabled = False
                chkmail.Enabled = False
                txtdestinoInicial.ReadOnly = True
                'Dar foco
                adelante.Focus()

            End If
        Catch ex As Exception
            MessageBox.Show("Error al cargar la forma : " & ex.Message)
        End Try
    End Sub

    '****************** ENVIAR ******************************
    Private Sub bteditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bteditar.Click
        ' Sends the message. Destinations are re-resolved from txtmensaje right before saving, so
        ' the parallel arrays match the text as it is now and not an earlier validation of
        ' txtdestino.
        Dim iUsuarios As Integer
        Dim nDestinos As Integer = 0
        Try

            If txtmensaje.Text.Trim.Length = 0 Then
                MessageBox.Show("Debe teclear el mensaje a enviar.", "Envio de mensajes")
                txtmensaje.Focus()
                Exit Sub
            Else
                ' Returns only the number of users found; unknown initials are skipped, so "AB;ZZ"
                ' with ZZ unknown still sends to one user.
                nDestinos = Validar_destinos_mensaje(txtmensaje.Text.Trim)
                If nDestinos = 0 Then
                    MessageBox.Show("Error en la información de los destinos, no puede enviarse el mensaje porque no existen los destinos", "Envio de mensajes")
                    txtmensaje.Focus()
                    Exit Sub
                End If
            End If

            ' Inicializar valores
            m_Mensaje.NombreOrigen = txtorigen.Text
            ' The Tag holds the user ID set in the Load handler, while Text holds the display
            ' name.
            m_Mensaje.Origen = txtorigen.Tag
            m_Mensaje.Sender = txtsender.Text
            m_Mensaje.Hora = Now.ToShortTimeString
            m_Mensaje.TipoMsg = "INTERNO"
            m_Mensaje.Status = "ENVIADO"
            m_Mensaje.Confirmacion = chkcontestado.Checked 'checkbox de confirmacion de mensaje
            m_Mensaje.Linea1 = txtdestinoInicial.Text


            ' The same message object is saved once per destination, with only Destino changing
            ' between saves.
            For iUsuarios = 1 To nDestinos
                ' Establecer destino 
                m_Mensaje.Destino = Usuarios_envio_id(iUsuarios - 1)
                ' Guardar mensaje 
                m_Mensaje.Save()

                'Enviar mensaje al email

                If (chkmail.Checked = True) Or (Usuarios_envio_emailactivo(iUsuarios - 1) = 1) Then
                    ' Email goes out when chkmail is checked or the recipient's stored email flag
                    ' equals 1, so a recipient can receive email even with the box unchecked.
                    Call Enviar_Mensaje_Email(m_Mensaje, Usuarios_envio_correo(iUsuarios - 1))
                End If
            Next
            ' Terminar 
            MessageBox.Show("El envio del mensaje se completo con exito.", "Envio de mensajes", MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' Closes the control through the same path as the return button once every save has
            ' finished.
            tbenviar.PerformClick()

        Catch ex As Exception
            MessageBox.Show("Error al intentar guardar la información : " & ex.Message)
        End Try
    End Sub

    Private Sub btnultimo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnultimo.Click
        'muestra la ayuda 
        _bindingManagerOn = False
        ' Opens the sender lookup, which fills txtsender with the chosen user's initials.
        ayudamensajenombre()
        _bindingManagerOn = True
    End Sub

    ''' <summary>
    ''' Deletes the message currently shown in reading mode, both in storage and in the bound table.
    ''' </summary>
    Private Sub DeleteMessage(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnsiguiente.Click
        Dim row As DataRow

        Try
            ' Obtener registro 
            If Mensajes.Rows.Count > 0 Then
                ' The binding position of the shown message is used as the index into Rows.
                row = Mensajes.Rows(Me.BindingContext(Mensajes).Position)
                m_Mensaje.ID = row("men_id")
                m_Mensaje.Delete()
                ' Removing the row from the bound table drops it from the navigation as well.
                Mensajes.Rows.Remove(row)
            End If
        Catch ex As Exception
            MessageBox.Show("Error al borrar el mensaje : " & ex.Message)
        End Try

    End Sub

    Private Sub Cancelar(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnanterior.Click
    End Sub



    Private Sub btnprimero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnprimero.Click
    End Sub

    '****************** REGRESAR ******************************
    Private Sub tbenviar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbenviar.Click
        ' Passes the clicked button as sender to RegresarClick.
        Cerrar(sender)
    End Sub

    Private Sub atras_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles atras.Click
        'Regresar al registro anterior
        If Me.BindingContext(Mensajes).Position > 0 Then
            ' Moving the position refreshes every bound control, including lblfecha, so the date
            ' is reformatted into long form after each move.
            Me.BindingContext(Mensajes).Position -= 1

            If Me.BindingContext(Mensajes).Position >= 0 Then
                ' Obtener la fecha del registro 
                lblfecha.Text = CDate(Mensajes.Rows(Me.BindingContext(Mensajes).Position)("men_Hora_forma")).ToLongDateString
                ' Re-arms the one-shot timer so the newly shown message is checked and marked
                ' read.
                Temporizador.Enabled = True
            End If
        End If

    End Sub

    Private Sub adelante_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles adelante.Click
        'avanza al registro siguiente
        If Me.BindingContext(Mensajes).Position < Mensajes.Rows.Count - 1 Then
            ' The upper bound keeps the position on the last row, whose index is Rows.Count minus
            ' 1.
            Me.BindingContext(Mensajes).Position += 1

            If Me.BindingContext(Mensajes).Position >= 0 Then
                ' Obtener la fecha del registro 
                lblfecha.Text = CDate(Mensajes.Rows(Me.BindingContext(Mensajes).Position)("men_Hora_forma")).ToLongDateString
                ' Re-arms the read-marking timer for the newly shown message.
                Temporizador.Enabled = True
            End If
        End If

    End Sub


#Region "Captura de ayudas"
    '*********************************CONTROLES DE AYUDA ***********************************
    Private Sub DoKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtmensaje.KeyDown
        ' F4 and double-click both open the lookup for the field they happen in.
        If e.KeyCode = Keys.F4 Then
            _bindingManagerOn = False

            ' bteditar is disabled only in reading mode, so the lookups work only while writing a
            ' message.
            If bteditar.Enabled = True Then
                ayudamensaje()
            End If

            _bindingManagerOn = True
        End If
    End Sub


    Private Sub DoDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtmensaje.DoubleClick
        _bindingManagerOn = False

        If bteditar.Enabled = True Then
            ayudamensaje()
        End If

        _bindingManagerOn = True
    End Sub

    '--------------
    Private Sub DoKeyDownainiciales(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtdestino.KeyDown
        If e.KeyCode = Keys.F4 Then
            _bindingManagerOn = False

            If bteditar.Enabled = True Then
                ' Lookup by name for txtdestino, which holds destination names.
                ayudamensajeorigen()
            End If

            _bindingManagerOn = True
        End If
    End Sub

    Private Sub DoDoubleClickainiciales(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtdestino.DoubleClick
        _bindingManagerOn = False

        If bteditar.Enabled = True Then
            ayudamensajeorigen()
        End If

        _bindingManagerOn = True
    End Sub

    '---------------------
    Private Sub DoKeyDownenombre(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtsender.KeyDown
        If e.KeyCode = Keys.F4 Then
            _bindingManagerOn = False

            If bteditar.Enabled = True Then
                ' Lookup for the sender field, same condition as the other lookups.
                ayudamensajenombre()
            End If

            _bindingManagerOn = True
        End If
    End Sub

    Private Sub DoDoubleClickenombre(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtsender.DoubleClick
        _bindingManagerOn = False

        If bteditar.Enabled = True Then
            ayudamensajenombre()
        End If

        _bindingManagerOn = True
    End Sub


    ' Abrir ayuda 
    Private Sub ayudamensaje()
        ' Lookup over all users, seeded with the current text of txtmensaje. A non-empty result
        ' replaces the text and is validated at once, which refills txtdestino and the destination
        ' arrays.
        Try
            Dim sResult As String

            ' Mostrar ventana ayuda 
            sResult = Funciones.ayudaMultiplex_(CLS_USUARIO.GetAllUsuario_, txtmensaje.Text.Trim, "CAPTURE EL NOMBRE DEL USUARIO:", "NOMBRE", "CORP_USERS_NAME", "INICIALES", "CORP_USERS_INITIALS", String.Empty, String.Empty, String.Empty, String.Empty)

            ' Obtener valor 
            If sResult.Length > 0 Then
                txtmensaje.Text = sResult
                Validar_destinos_mensaje(txtmensaje.Text.Trim)
            Else
                ' An empty result clears both destination fields, so the initials and names never
                ' disagree after a cancelled lookup.
                txtmensaje.Text = String.Empty
                txtdestino.Text = String.Empty
            End If

        Catch ex As Exception
            MessageBox.Show("Error al leer la ayuda : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of ayudamensaje for txtdestino; the result is validated by name, which rewrites
    ''' txtmensaje with the matching initials.
    ''' </summary>
    Private Sub ayudamensajeorigen()
        Try
            Dim sResult As String
            ' Mostrar ventana ayuda
            sResult = Funciones.ayudaMultiplex_(CLS_USUARIO.GetAllUsuario_, txtdestino.Text.Trim, "CAPTURE EL NOMBRE DEL USUARIO:", "INICIALES", "CORP_USERS_INITIALS", "NOMBRE", "CORP_USERS_NAME", String.Empty, String.Empty, String.Empty, String.Empty)
            ' Obtener valor 
            If sResult.Length > 0 Then
                txtdestino.Text = sResult
                validar_usuarioporniombre(txtdestino.Text.Trim)
            Else
                txtmensaje.Text = String.Empty
                txtdestino.Text = String.Empty
            End If
        Catch ex As Exception
            MessageBox.Show("Error al leer la ayuda : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' This lookup returns a whole row instead of a string; only its INICIALES column is copied,
    ''' and a Nothing result leaves txtsender unchanged.
    ''' </summary>
    Private Sub ayudamensajenombre()
        Try
            Dim drResult As System.Data.DataRow
            ' Mostrar ventana ayuda 
            drResult = Funciones.ayudaF4x_(CLS_USUARIO.GetAllUsuario_, txtsender.Text.Trim, "CAPTURE EL NOMBRE DEL USUARIO:", "INICIALES", "CORP_USERS_INITIALS", "NOMBRE", "CORP_USERS_NAME", String.Empty, String.Empty, String.Empty, String.Empty)
            ' Obtener valor 
            If drResult IsNot Nothing Then
                ' The column is read by its display caption, which is the same one passed to the
                ' lookup above.
                txtsender.Text = drResult("INICIALES")
            End If
        Catch ex As Exception
            MessageBox.Show("Error al leer la ayuda : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "Funciones Envio de Mensajes eMail"
    '**************************FUNCIONES DE ENVIO DE MENSAJES POR EMAIL
    ' Preguntar si se desea contestar 
    Private Sub opcion_contestar()

        ' Builds a reply on the shared message object: the destination is the original sender's ID
        ' bound to txtorigen.Tag from NOrigen, and the current user becomes the origin.
        Try
            ' Mostrar mensaje 
            If MessageBox.Show("Desea contestar este mensaje ?", "Respuesta mensajes", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' Crear mensaje 
                m_Mensaje.Destino = txtorigen.Tag
                m_Mensaje.NombreOrigen = m_User.Nombre
                m_Mensaje.Origen = m_User.ID
                m_Mensaje.Sender = m_User.Nombre
                m_Mensaje.Hora = Now.ToShortTimeString
                m_Mensaje.TipoMsg = "INTERNO"
                m_Mensaje.Status = "ENVIADO"
                ' Replies never ask for confirmation, so reading a reply does not prompt for
                ' another reply. The reply text is generated from the user's name and today's date
                ' rather than typed.
                m_Mensaje.Confirmacion = False ' checkbox falso 
                ' Tomar recado 
                m_Mensaje.Linea1 = "Mensaje hecho por : " & m_User.Nombre & " el dia : " & Date.Now.ToShortDateString

                ' Guardar mensaje 
                m_Mensaje.Save()
            End If

        Catch ex As Exception
            MessageBox.Show("Error al intentar guardar la información : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the current user's messages and binds the reading fields to them; with no rows it only
    ''' informs the user, leaving the fields unbound.
    ''' </summary>
    Private Sub StatusMensajes()

        ' Obntener mensajes 
        Mensajes = CLS_MENSAJE.GetAllMessageByUser_(m_User.ID)

        If Mensajes.Rows.Count > 0 Then
            ' Realizar Bind
            txtsender.DataBindings.Add("Text", Mensajes, "Sender")
            ' txtsender and txtorigen show the same Sender column; the Tag gets the sender's ID,
            ' which opcion_contestar uses as the reply destination.
            txtorigen.DataBindings.Add("Text", Mensajes, "Sender")
            txtorigen.DataBindings.Add("Tag", Mensajes, "NOrigen")
            chkcontestado.DataBindings.Add("Checked", Mensajes, "Conf")
            ' The bound date is then overwritten with the long date format of the same column.
            lblfecha.DataBindings.Add("Text", Mensajes, "men_Hora_forma")
            txtdestinoInicial.DataBindings.Add("Text", Mensajes, "sLinea1")

            ' Obtener la fecha del registro 
            lblfecha.Text = CDate(Mensajes.Rows(Me.BindingContext(Mensajes).Position)("men_Hora_forma")).ToLongDateString
        Else
            MessageBox.Show("Este usuario no tiene ningun mensaje pendiente.", "Envio de mensajes", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    ''' <summary>
    ''' Marks the shown message as read once it has been displayed for a second.
    ''' </summary>
    Private Sub Temporizador_Tick(ByVal sender As System.Object, ByVal e As EventArgs)
        Dim Status As String
        Dim Confirmacion As Boolean
        Dim i As Integer

        ' Deshabilitar timer
        Temporizador.Enabled = False

        ' Obtener estado actual del mensaje 
        i = Me.BindingContext(Mensajes).Position

        ' With an empty table the position is -1, so a tick in that case does nothing.
        If i >= 0 Then
            Status = Mensajes.Rows(i)("Status")
            ' Conf is the confirmation flag set by the sender through chkcontestado.
            Confirmacion = Mensajes.Rows(i)("Conf")

            ' Si el mensaje esta pendiente. 
            If Status = "ENVIADO" Then
                ' Hacer confirmacion de mensaje
                If Confirmacion = True Then Call opcion_contestar()

                ' Confirmar dialogo 
                m_Mensaje.ID = Mensajes.Rows(i)("men_id")
                ' The reply, if any, is saved before ID and Status are set here, so the status
                ' update targets the row's men_id and not the reply.
                m_Mensaje.Status = "LEIDO"
                m_Mensaje.UpdateStatus()

                ' Actualizar datagrid
                Mensajes.Rows(i)("Status") = "LEIDO"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns whatever SendMail returns, or -1 when an exception is caught after showing it to the
    ''' user.
    ''' </summary>
    Private Function Enviar_Mensaje_Email(ByVal Info As CLS_MENSAJE, ByVal eml As String) As Integer
        Try
            Dim cuerpo As String
            ' Carriage returns become '#' and every '%' is removed before the body is handed to
            ' SendMail.
            cuerpo = Info.Linea1.Replace(ControlChars.Cr, "#"c)
            cuerpo = cuerpo.Replace("%", String.Empty)
            ' The subject combines the sender with the message's Fecha value.
            Enviar_Mensaje_Email = Funciones.SendMail(("Creador del mensaje: " & Info.Sender & " " & "Fecha/Hora" & " " & Info.Fecha.ToString), eml, cuerpo)
        Catch ex As Exception
            MessageBox.Show("Error al enviar correo: " & ex.Message)
            Enviar_Mensaje_Email = -1
        End Try

    End Function

#End Region

#Region "Extraer Información iniciales"
    ''' <summary>
    ''' Resolves a semicolon-separated list of initials, writes the matching names into txtdestino
    ''' and returns how many users were found.
    ''' </summary>
    Private Function Validar_destinos_mensaje(ByVal inicialesMSj As String) As Integer
        'extraer de un string con punto y coma las iniciales de USUARIO destinos(MULTIPLES)
        Dim listitem As String
        Dim Usuario As CLS_USUARIO
        Dim i As Integer
        Dim v_destino As Integer
        ' Each part is trimmed before lookup, so "AB; CD" resolves "AB" and "CD".
        Dim iniciales() As String = inicialesMSj.Split(";"c)
        listitem = String.Empty

        v_destino = 0
        ' Starts each array with one slot. After every found user the arrays grow by one, so they
        ' always hold one spare trailing slot, and callers read only up to the returned count.
        ReDim Usuarios_envio_id(0)
        ReDim Usuarios_envio_correo(0)
        ReDim Usuarios_envio_emailactivo(0)

        Try
            Me.Cursor = Cursors.WaitCursor
            For i = 1 To iniciales.Length
                Usuario = CLS_USUARIO.GetUsuaurioByIniciales_(iniciales(i - 1).Trim)
                If Usuario Is Nothing Then
                    ' An unknown entry adds a marker to the displayed list but no array slot, so
                    ' the count and arrays skip it.
                    listitem = listitem + "#::ERROR::#"
                Else
                    listitem = listitem + Usuario.Nombre.Trim + " " + " ;"

                    v_destino = v_destino + 1

                    ' Example: "AB;ZZ;CD" with ZZ unknown fills slots 0 and 1 with AB and CD,
                    ' returns 2, and leaves arrays of length 3.
                    Usuarios_envio_id(v_destino - 1) = Usuario.ID
                    Usuarios_envio_correo(v_destino - 1) = Usuario.Correo
                    Usuarios_envio_emailactivo(v_destino - 1) = Usuario.UseEmail

                    ReDim Preserve Usuarios_envio_id(v_destino)
                    ReDim Preserve Usuarios_envio_correo(v_destino)
                    ReDim Preserve Usuarios_envio_emailactivo(v_destino)

                End If
            Next i
            ' Each name is followed by two spaces and a semicolon, keeping the list in the same
            ' separator form as the input.
            txtdestino.Text = listitem
            Validar_destinos_mensaje = v_destino

        Catch ex As Exception
            MessageBox.Show("Problemas al tratar de cargar el mensaje:" + ex.Message, "Envio de mensajes")
            ' Any exception yields 0, which bteditar treats as "no valid destinations".
            Validar_destinos_mensaje = 0
        Finally
            Cursor = Cursors.Default
        End Try


    End Function

    ''' <summary>
    ''' Mirror of Validar_destinos_mensaje, but it looks users up by name and writes their initials
    ''' back into txtmensaje.
    ''' </summary>
    Private Function validar_usuarioporniombre(ByVal nombresMsj As String) As Integer

        'extraer de un string con punto y coma los nombres de USUARIO destinos(MULTIPLES)
        Dim listitem As String
        Dim Usuario As CLS_USUARIO
        Dim i As Integer
        Dim v_destino As Integer
        Dim nombres() As String = nombresMsj.Split(";"c)
        listitem = String.Empty

        v_destino = 0
        ReDim Usuarios_envio_id(0)
        ReDim Usuarios_envio_correo(0)
        ReDim Usuarios_envio_emailactivo(0)

        Try
            Me.Cursor = Cursors.WaitCursor
            For i = 1 To nombres.Length
                Usuario = CLS_USUARIO.GetUserByName_(nombres(i - 1).Trim)
                If Usuario Is Nothing Then
                    listitem = listitem + "#::ERROR::#"
                Else
                    listitem = listitem + Usuario.Iniciales.Trim + " " + " ;"

                    v_destino = v_destino + 1

                    Usuarios_envio_id(v_destino - 1) = Usuario.ID
                    Usuarios_envio_correo(v_destino - 1) = Usuario.Correo
                    Usuarios_envio_emailactivo(v_destino - 1) = Usuario.UseEmail

                    ReDim Preserve Usuarios_envio_id(v_destino)
                    ReDim Preserve Usuarios_envio_correo(v_destino)
                    ReDim Preserve Usuarios_envio_emailactivo(v_destino)
                End If
            Next i
            ' Writing the initials here keeps txtmensaje, which bteditar re-validates before
            ' sending, in step with the names typed in txtdestino.
            txtmensaje.Text = listitem
            validar_usuarioporniombre = v_destino

        Catch ex As Exception
            MessageBox.Show("Problemas al tratar de cargar el mensaje:" + ex.Message, "Envio de mensajes")
            validar_usuarioporniombre = 0
        Finally
            Cursor = Cursors.Default
        End Try
    End Function

#End Region

#Region "introducir texto En los Inicio"
    'funcion para que cuando llegue a un control acepten textos
    Private Sub llega_origen(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtmensaje.GotFocus
        'Mostrar descripcion si el control se encuentra habilitado...
        If bteditar.Enabled = True Then
            ' The hint appears only in writing mode, since bteditar is disabled for reading.
            lblTest.Text = "...Presione 'Enter' para validar"
        End If

    End Sub

    Private Sub llega_inicial(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtdestino.GotFocus
        'Mostrar descripcion si el control se encuentra habilitado...
        If bteditar.Enabled = True Then
            lblTest.Text = "...Presione 'Enter' para validar"
        End If

    End Sub

    Private Sub llega_nombre(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtsender.GotFocus
        'Mostrar descripcion si el control se encuentra habilitado...
        If bteditar.Enabled = True Then
            lblTest.Text = "...Presione 'Enter' para validar"
        End If

    End Sub

    Private Sub sale_origen(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtmensaje.LostFocus
        'Validar los destinos si el control se encuentra habilitado...
        If bteditar.Enabled = True Then
            lblTest.Text = String.Empty
            Try
                ' Leaving the initials field validates it immediately, so txtdestino shows the
                ' resolved names before sending.
                If txtmensaje.Text.Trim <> String.Empty Then
                    Validar_destinos_mensaje(txtmensaje.Text.Trim)
                End If
            Catch ex As Exception
                MessageBox.Show("Error al validar los destinos : " & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Leaving the names field rewrites txtmensaje with initials, which is what bteditar later
    ''' resolves.
    ''' </summary>
    Private Sub sale_inicial(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtdestino.LostFocus
        'Validar los usuarios si el control se encuentra habilitado...
        If bteditar.Enabled = True Then
            lblTest.Text = String.Empty
            Try
                If txtdestino.Text.Trim <> String.Empty Then
                    validar_usuarioporniombre(txtdestino.Text.Trim)
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format("Error al validar los usuarios : {0}", ex.Message))
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Only clears the hint; the sender field is never validated on leave.
    ''' </summary>
    Private Sub sale_nombre(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtsender.LostFocus
        lblTest.Text = String.Empty
    End Sub


#End Region

    'Eventos KeyPreview
    Private Sub Mensajes_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        ' Funcionalidad de la tecla escape 
        If e.KeyCode = Keys.Escape Then
            ' Escape closes the control the same way as the return button.
            Cerrar(sender)
        End If
    End Sub

    ''' <summary>
    ''' Common exit path: the host is notified first, then the control disposes itself, which also
    ''' disposes the timer hooked to Disposed in reading mode.
    ''' </summary>
    Private Sub Cerrar(ByVal sender As Object)
        RaiseEvent RegresarClick(sender, New System.EventArgs)
        Me.Dispose(True)
    End Sub

End Class
End Namespace
