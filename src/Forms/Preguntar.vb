' Shows a form for entering, viewing, answering and deleting comment entries stored in the ALL_
' table, such as suggestions, requests, questions and problems. The caller sets the public fields
' before showing it. Editar True loads all of ALL_ into a DataSet and saves a new row through a
' SqlCommandBuilder. Otherwise the caller's Fila is displayed, either locked or with only the
' reporter, email and answer fields open, and saved by a parameterized UPDATE. Numeric codes typed
' in the alias and reporter boxes are resolved against the Alias table when the box loses focus,
' or picked from a lookup dialog with F4 or a double-click.
#Region "Imports"

Imports System.Data.SqlClient
Imports LORVAVEX.EVRERA.Classes
Imports LORVAVEX.EVRERA.Components
Imports LORVAVEX.EVRERA.DataAccess

#End Region

Namespace Forms
Partial Public Class Preguntar

#Region " Member Variables "

    ''' <summary>
    ''' Row displayed in the viewing modes. The caller must supply it together with a matching
    ''' Columnas, because MostrarFila walks both by the same index and writes defaults into the
    ''' row's null columns. In new-entry mode RegistrarComentario replaces it with each new row.
    ''' </summary>
    Public Fila As DataRow
    ''' <summary>
    ''' Last row returned by an alias lookup, written by both LostFocus handlers.
    ''' </summary>
    Private filaAlias As DataRow
    ''' <summary>
    ''' Column collection indexed in parallel with Fila; its count sets how many of Fila's columns
    ''' get null defaults.
    ''' </summary>
    Public Columnas As DataColumnCollection
    ''' <summary>
    ''' True selects new-entry mode in Preguntar_Load; False shows Fila.
    ''' </summary>
    Public Editar As Boolean
    ''' <summary>
    ''' Opened only in new-entry mode; the adapter builds its own connection from the connection
    ''' string and does not use this one.
    ''' </summary>
    Public oConn2 As SqlConnection
    ''' <summary>
    ''' Created and filled only in new-entry mode, then reused by RegistrarComentario to push the
    ''' new row.
    ''' </summary>
    Private adaptador As SqlDataAdapter
    Private comando As New SqlCommand
    ''' <summary>
    ''' Attached to adaptador at save time so that Update can generate the INSERT from the SELECT.
    ''' </summary>
    Private constructorComandos As New SqlCommandBuilder
    ''' <summary>
    ''' Local copy of ALL_; only Tables(0) is used, by ObtenerFolio and RegistrarComentario.
    ''' </summary>
    Private dsComentarios As DataSet
    Private dtComentarios As DataTable
    ''' <summary>
    ''' Maps an index to a type radio button. The array has six slots, and slots 2 and 5 hold no
    ''' button, so every loop over it must skip Nothing.
    ''' </summary>
    Private opciones(5) As RadioButton
    ''' <summary>
    ''' Index into opciones of the checked type button; it starts at 0, which is rbSugerencia.
    ''' </summary>
    Private opcionSeleccionada As Integer = 0
    ''' <summary>
    ''' In viewing mode, True opens the answer fields and False locks everything. The save button
    ''' also uses it to pick between insert and update.
    ''' </summary>
    Public AllowAnswerEdit As Boolean
    Public userInitials As String
    Public userName As String
    Public userLevel As String
    ''' <summary>
    ''' Lets Preguntar_Activated run its focus logic only on the first activation.
    ''' </summary>
    Private primeraVez As Boolean = True
    ''' <summary>
    ''' Filled from the Etapa column in MostrarFila and compared with "Administrador" when deleting
    ''' a problem.
    ''' </summary>
    Private Usuario_Asignado As String
    ''' <summary>
    ''' Filled from Iniciales_Asignado; btnBorrar_Click compares it with the current user's
    ''' initials.
    ''' </summary>
    Private Inciales_Asignado As String
#End Region

#Region " Constructor "

    Public Sub New()

        ' The index of each button becomes its opcionSeleccionada value: 0 Sugerencia, 1
        ' Solicitud, 3 Pregunta, 4 Problema.
        MyBase.New()

        'Required for Windows Form Designer support

        InitializeComponent()

        'Add any initialization after InitializeComponent()

        opciones(0) = Me.rbSugerencia
        opciones(1) = Me.rbSolicitud
        opciones(2) = Nothing
        opciones(3) = Me.rbPregunta
        opciones(4) = Me.rbProblema

    End Sub

#End Region

#Region " Custom Events "

    ''' <summary>
    ''' Chooses one of three layouts: new entry (Editar), locked view, or answer editing. The labels
    ''' are cleared first so any text from the designer never shows.
    ''' </summary>
    Private Sub Preguntar_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        lblAliasDescripcion.Text = String.Empty
        lblNombreCapturo.Text = String.Empty
        lblNombreReporta.Text = String.Empty

        If Editar Then

            oConn2 = New SqlConnection()
            oConn2.ConnectionString = [GLOBAL].CONFIG.CONN_STRING_PASS
            oConn2.Open()

            comando.CommandText = "Select * From ALL_"

            ' Fill opens and closes its own connection built from this connection string.
            adaptador = New SqlDataAdapter(comando.CommandText, [GLOBAL].CONFIG.CONN_STRING_PASS)

            Try

                dsComentarios = New DataSet()

                ' AddWithKey copies the primary key and identity information into the schema.
                ' RegistrarComentario's AutoIncrement check and the command builder both depend on
                ' it.
                adaptador.MissingSchemaAction = MissingSchemaAction.AddWithKey
                adaptador.Fill(dsComentarios)
            Catch ex As Exception

                ' On failure the error is shown and loading continues, leaving the DataSet without
                ' a filled table.
                MessageBox.Show(ex.Message)

            End Try

            ' The folio label and comment group are hidden below, so the problem group moves up by
            ' the label height and the buttons move up by both heights.
            Me.grpProblema.Top -= Me.lblFolio.Height
            Me.grpBotones.Top = Me.grpBotones.Top - Me.grpComentario.Height - Me.lblFolio.Height
            Me.lblMensaje.Top = Me.grpBotones.Top

            Dim oldHeight As Integer = Me.Height
            ' Shrinks the form to fit the two remaining groups plus 45 pixels of chrome. Top then
            ' moves down by half the reduction so the form stays centred where it was.
            Me.Height = Me.grpProblema.Height + Me.grpBotones.Height + 45
            ' The division gives a Double that is rounded to Integer on assignment. A reduction of
            ' 201 gives 100.5, which rounds to 100 under banker's rounding.
            Me.Top += (oldHeight - Me.Height) / 2

            Me.grpComentario.Visible = False
            Me.txtFolio.Visible = False
            Me.lblFolio.Visible = False
            Me.rbSugerencia.Select()
            Me.txtAlias.Select()

            Me.txtFecha.Visible = False
            Me.txtHora.Visible = False
            Me.lblFecha.Visible = False
            Me.lblHora.Visible = False
            Me.lblEstado.Visible = False
            Me.lblEstadoValor.Visible = False

            ' A new entry has no stored row yet, so Delete stays off.
            Me.btnBorrar.Enabled = False

        Else

            ' Both viewing paths set control states before MostrarFila, so MostrarFila's own
            ' disabling of the buttons for problems wins over HabilitarRespuesta's enabling.
            If Not AllowAnswerEdit Then
                BloquearControles()
                MostrarFila()
            Else
                HabilitarRespuesta()
                MostrarFila()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Branches on AllowAnswerEdit, not Editar, so new-entry mode saves through RegistrarComentario
    ''' only while AllowAnswerEdit is False.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles btnEditar.Click

        If Not AllowAnswerEdit Then
            RegistrarComentario()
        Else

            ' The form is disposed only when the update reports True, so a failed validation keeps
            ' the typed answer on screen.
            If ActualizarComentario() Then
                MyBase.Dispose()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Reads the Folio of the last row in the loaded table order, not the largest folio. With rows
    ''' holding 5, 9 and 7 it returns 7. An empty table or a missing DataSet gives 0, and an
    ''' exception shows a message and also returns 0.
    ''' </summary>
    Private Function ObtenerFolio() As Integer

        Dim valor As Integer
        Dim Folio As Integer

        Try
            ' Definir folio

            If Not dsComentarios Is Nothing Then
                If dsComentarios.Tables(0).Rows.Count > 0 Then
                    Folio = CInt(dsComentarios.Tables(0).Rows((dsComentarios.Tables(0).Rows.Count - 1))("Folio"))
                End If
            Else
                Folio = 0
            End If

            valor = Folio
        Catch ex As Exception
            MessageBox.Show("BG0003" + ex.Message)
        End Try

        Return valor

    End Function

    ''' <summary>
    ''' Any of the four buttons changing, whether checked or unchecked, triggers a scan of opciones
    ''' for the first checked button. Checking rbPregunta, for example, passes slots 0 and 1, skips
    ''' the empty slot 2 and stores 3. If no button is checked, the previous index stays.
    ''' </summary>
    Private Sub RadioButton_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles rbSugerencia.CheckedChanged, rbSolicitud.CheckedChanged, rbPregunta.CheckedChanged, rbProblema.CheckedChanged

        Dim i As Integer = 0
        Dim finBusqueda As Boolean = False

        While Not finBusqueda AndAlso i < opciones.GetLength(0)
            If Not opciones(i) Is Nothing Then
                If opciones(i).Checked Then 'es éste
                    finBusqueda = True
                    opcionSeleccionada = i
                End If
            End If
            i += 1
        End While

    End Sub

    Private Sub txtAlias_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) _
        Handles txtAlias.DoubleClick

        ' Text properties passed ByRef are written back by Visual Basic after the call, so a pick
        ' in the dialog updates both the box and the label.
        AyudaF4(txtAlias.Text, lblAliasDescripcion.Text)

    End Sub

    Private Sub txtAlias_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) _
        Handles txtAlias.KeyDown

        If e.KeyCode = Keys.F4 Then
            AyudaF4(txtAlias.Text, lblAliasDescripcion.Text)
        End If

    End Sub

    Private Sub Preguntar_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) _
        Handles MyBase.KeyDown

        ' Enter is turned into a Tab keystroke so that it advances to the next control.
        If e.KeyCode = Keys.Enter Then
            Keysend.Sendkey("{Tab}", 0)
        End If

    End Sub

    ''' <summary>
    ''' Non-numeric text, including blank, clears the description. A numeric value in an editable
    ''' box is looked up, and the text is replaced with the stored Alias_ value. When no row
    ''' matches, Rows(0) throws and the label shows "(Registro Nulo)", which RegistrarComentario
    ''' rejects.
    ''' </summary>
    Private Sub txtAlias_LostFocus(ByVal sender As Object, ByVal e As EventArgs) _
        Handles txtAlias.LostFocus

        lblMensaje.Text = String.Empty

        If Not IsNumeric(txtAlias.Text.Trim) Then
            lblAliasDescripcion.Text = String.Empty
            Return
        Else
            If Not txtAlias.ReadOnly Then
                If Trim(txtAlias.Text) <> String.Empty Then

                    Dim tabla As DataTable = ConsultarAlias(Trim(txtAlias.Text.Trim))

                    Try
                        filaAlias = tabla.Rows(0)
                        txtAlias.Text = filaAlias.Item("Alias_")
                        lblAliasDescripcion.Text = filaAlias.Item("Descripcion")
                    Catch
                        lblAliasDescripcion.Text = "(Registro Nulo)"
                    End Try
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows the email hint whenever the alias or reporter box gains focus.
    ''' </summary>
    Private Sub TextBox_GotFocus(ByVal sender As Object, ByVal e As EventArgs) _
        Handles txtAlias.GotFocus, txtFolio.GotFocus, txtInicialesCapturo.GotFocus, txtUsuarioReporta.GotFocus, _
        txtFecha.GotFocus, txtHora.GotFocus, txtAsunto.GotFocus, txtComentario.GotFocus, _
        txtRespuesta.GotFocus, txtEmail.GotFocus

        If TypeOf sender Is TextBox Then
            Dim nombreControl As String = CType(sender, TextBox).Name
            If nombreControl = "txtAlias" Or nombreControl = "txtUsuarioReporta" Then
                lblMensaje.Text = "Se requiere de su correo electrónico"
            End If
        End If

        ' txtFolio is read-only in both viewing modes, so the AllowAnswerEdit check is what limits
        ' moving focus to Close to the locked view.
        If Not AllowAnswerEdit Then
            If Me.txtFolio.ReadOnly Then
                Me.btnCerrar.Focus()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Opens the shared lookup over the subject list from CLS_TEMA.GetAllSubjects_, starting from
    ''' the current code. When the dialog returns a row, both ByRef arguments take its Alias_ and
    ''' Descripcion. Otherwise they stay unchanged. The alias box and the reporter box both use this
    ''' same list.
    ''' </summary>
    Private Sub AyudaF4(ByRef aliasTema As String, ByRef descripcion As String)

        Dim resultado As DataRow

        Try

            resultado = Funciones.ayudaF4x_(CLS_TEMA.GetAllSubjects_(), aliasTema, "Títulos de Solicitudes de Apoyo y Alias para Seguimiento", _
            "Alias_", "Solicitud", "Descripcion", "Descripción", String.Empty, String.Empty, String.Empty, String.Empty)

            If Not resultado Is Nothing Then
                aliasTema = resultado.Item("Alias_")
                descripcion = resultado.Item("Descripcion")
            End If

        Catch ex As Exception
            MessageBox.Show("Error en Preguntar.ayudaF4: Tema" + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Clears the form after a successful save so another entry can be typed without reopening it.
    ''' Only controls whose runtime type name is exactly TextBox, and that sit directly in the two
    ''' groups, are cleared.
    ''' </summary>
    Private Sub Cleanup()

        Dim i As Integer

        For i = 0 To (Me.grpProblema.Controls.Count - 1)

            If (Me.grpProblema.Controls(i).GetType.ToString = "System.Windows.Forms.TextBox") Then
                Me.grpProblema.Controls(i).Text = String.Empty

            End If

        Next

        For i = 0 To (Me.grpComentario.Controls.Count - 1)

            If (Me.grpComentario.Controls(i).GetType.ToString = "System.Windows.Forms.TextBox") Then
                Me.grpComentario.Controls(i).Text = String.Empty

            End If

        Next

        Me.lblAliasDescripcion.Text = String.Empty
        Me.lblNombreCapturo.Text = String.Empty
        Me.lblNombreReporta.Text = String.Empty

        Me.rbSugerencia.Select()
        Me.txtAlias.Select()

    End Sub

    ''' <summary>
    ''' First fills each null column of Fila with a default for its type. Columns of other types,
    ''' such as Decimal or Double, stay DBNull. The stored Tipo then selects the radio button, and
    ''' the fields are copied into the controls. Any exception ends the method at the message box
    ''' and leaves the later fields unfilled. The defaults change the caller's row in place.
    ''' </summary>
    Private Sub MostrarFila()

        Try

            Dim ultimaColumna As Integer = Columnas.Count - 1
            Dim i As Integer
            Dim nombreTipo As String

            For i = 0 To ultimaColumna

                If Fila.IsNull(i) Then

                    nombreTipo = Columnas(i).DataType.ToString

                    Select Case nombreTipo

                        Case "System.Boolean"
                            Fila(i) = False

                        Case "System.Byte", "System.SByte"
                            Fila(i) = CByte(0)

                        Case "System.Char"
                            Fila(i) = " "c

                        Case "System.DateTime", "System.TimeSpan"
                            ' Hora_Captura gets today's date at midnight, Hora_Inicio gets the
                            ' time of day as a TimeSpan, and other date columns get the full
                            ' current moment.
                            If (Columnas(i).ColumnName = "Hora_Captura") Then
                                Fila(i) = Now.Date
                            ElseIf (Columnas(i).ColumnName = "Hora_Inicio") Then
                                Fila(i) = Now.TimeOfDay
                            Else
                                Fila(i) = Now
                            End If

                        Case "System.Int16", "System.Int32", "System.Int64"
                            Fila(i) = 0

                        Case "System.String"
                            ' Null text columns show blank, so the blank checks below can fire.
                            Fila(i) = String.Empty

                    End Select

                End If

            Next

            ' "Nueva Solicitud" has no button, so it selects nothing, and any unknown type falls
            ' back to Sugerencia.
            Select Case Fila.Item("Tipo")

                Case "Sugerencia"
                    Me.rbSugerencia.Select()

                Case "Solicitud"
                    rbSolicitud.Select()

                Case "Nueva Solicitud"

                Case "Pregunta"
                    Me.rbPregunta.Select()

                Case "Problema"
                    rbProblema.Select()

                Case Else
                    Me.rbSugerencia.Select()

            End Select

            txtFolio.Text = Fila.Item("Folio")
            txtAsunto.Text = Fila.Item("Asunto")
            txtAlias.Text = Fila.Item("Alias")
            lblAliasDescripcion.Text = Fila.Item("Descripcion_Alias")
            txtAsunto.Text = Fila.Item("Asunto")
            txtComentario.Text = Fila.Item("Comentario")
            txtFecha.Text = Fila.Item("Hora_Captura")
            txtHora.Text = Fila.Item("Hora_Inicio")
            txtInicialesCapturo.Text = Fila.Item("Iniciales_Captura") 'Iniciales Usuario capturó
            lblNombreCapturo.Text = Fila.Item("Usuario_Captura") 'Usuario capturó
            lblEstadoValor.Text = Fila.Item("Nombre_Asignado")

            ' In answer mode a blank recorder is filled with the current user, and
            ' ActualizarComentario later saves that name as Nombre_Envio.
            If txtInicialesCapturo.Text.Trim.Length = 0 AndAlso AllowAnswerEdit Then
                txtInicialesCapturo.Text = userInitials
            End If

            If lblNombreCapturo.Text.Trim.Length = 0 AndAlso AllowAnswerEdit Then
                lblNombreCapturo.Text = userName
            End If

            txtUsuarioReporta.Text = Fila.Item("Iniciales_Reporta") 'Iniciales Usuario Reporta
            lblNombreReporta.Text = Fila.Item("Nombre_Reporta") 'Nombre Usuario Reporta

            ' "0" is also what a null integer Iniciales_Reporta becomes after the defaults above.
            ' In answer mode that case, like a blank, copies the alias and its description in as
            ' the reporter.
            If (txtUsuarioReporta.Text.Trim = "0" Or txtUsuarioReporta.Text.Trim.Length = 0) AndAlso AllowAnswerEdit Then
                txtUsuarioReporta.Text = txtAlias.Text
                lblNombreReporta.Text = lblAliasDescripcion.Text
            End If

            txtRespuesta.Text = Fila.Item("Respuesta")
            txtEmail.Text = Fila.Item("Email") 'email 
            Usuario_Asignado = Fila.Item("Etapa")
            Inciales_Asignado = Fila.Item("Iniciales_Asignado")

            ' A problem always has Solucionado checked and locked, so answering one always appends
            ' Etapa = 2 to the update.
            If Me.rbProblema.Checked = True Then

                Me.chkSolucionado.Checked = True
                Me.chkSolucionado.Enabled = False
                Me.lblSolucionado.Enabled = False

            End If

            ' Preguntar_Activated repeats this focus on the first activation.
            If AllowAnswerEdit Then
                Me.txtEmail.Focus()
            End If

            ' Non-administrators can neither save nor delete a problem entry. Because MostrarFila
            ' runs after HabilitarRespuesta, this overrides the Save button it enabled.
            If userLevel <> "Administrador" And Fila.Item("Tipo") = "Problema" Then
                Me.btnEditar.Enabled = False
                Me.btnBorrar.Enabled = False
            End If

        Catch ex As Exception
            MessageBox.Show("Error en Sugerencia.RadioButton_Checked: " + ex.Message + " " + ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Locked view: boxes become read-only, so their text can still be selected, the type buttons
    ''' are disabled and Save is turned off.
    ''' </summary>
    Private Sub BloquearControles()

        Me.txtAlias.ReadOnly = True
        Me.rbSugerencia.Enabled = False
        Me.rbSolicitud.Enabled = False
        Me.rbPregunta.Enabled = False
        Me.rbProblema.Enabled = False
        Me.txtAsunto.ReadOnly = True
        Me.txtComentario.ReadOnly = True
        Me.txtFecha.ReadOnly = True
        Me.txtHora.ReadOnly = True
        Me.txtInicialesCapturo.ReadOnly = True
        Me.txtUsuarioReporta.ReadOnly = True
        Me.txtEmail.ReadOnly = True
        Me.txtRespuesta.ReadOnly = True
        Me.txtFolio.ReadOnly = True

        Me.btnEditar.Enabled = False

    End Sub

    ''' <summary>
    ''' Answer mode: the original entry's fields are disabled and removed from the tab order. Only
    ''' the reporter, email and answer boxes stay editable, and Save is enabled.
    ''' </summary>
    Private Sub HabilitarRespuesta()

        Me.txtAlias.Enabled = False
        Me.txtAlias.TabStop = False
        Me.rbSugerencia.Enabled = False
        Me.rbSolicitud.Enabled = False
        Me.rbPregunta.Enabled = False
        Me.rbProblema.Enabled = False
        Me.txtAsunto.Enabled = False
        Me.txtAsunto.TabStop = False
        Me.txtComentario.Enabled = False
        Me.txtComentario.TabStop = False
        Me.txtFecha.ReadOnly = True
        Me.txtFecha.TabStop = False
        Me.txtHora.ReadOnly = True
        Me.txtHora.TabStop = False
        Me.txtInicialesCapturo.ReadOnly = True
        Me.txtInicialesCapturo.TabStop = False
        Me.txtUsuarioReporta.ReadOnly = False
        Me.txtUsuarioReporta.Enabled = True
        Me.txtEmail.ReadOnly = False
        Me.txtEmail.Enabled = True
        Me.txtRespuesta.ReadOnly = False
        Me.txtRespuesta.Enabled = True
        Me.txtFolio.ReadOnly = True
        Me.txtFolio.TabStop = False

        Me.btnEditar.Enabled = True

    End Sub

    Private Sub txtUsuarioReporta_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) _
        Handles txtUsuarioReporta.KeyDown

        If e.KeyCode = Keys.F4 Then
            ' Same ByRef write-back as the alias box, but into the reporter box and its name
            ' label.
            AyudaF4(txtUsuarioReporta.Text, lblNombreReporta.Text)
        End If

    End Sub

    Private Sub txtUsuarioReporta_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) _
        Handles txtUsuarioReporta.DoubleClick

        AyudaF4(txtUsuarioReporta.Text, lblNombreReporta.Text)

    End Sub

    ''' <summary>
    ''' Creates a detached row from the loaded table. Validation returns before the row is added, so
    ''' a rejected entry leaves the table unchanged. The row then gets defaults, the form values,
    ''' the next folio and the capture time. It is added, inserted through the adapter and accepted,
    ''' and the form is cleared for the next entry.
    ''' </summary>
    Private Sub RegistrarComentario()

        Dim nombreTipo As String
        Dim i As Integer

        Dim hora As String = String.Empty, minuto As String = String.Empty, segundo As String = String.Empty
        Fila = dsComentarios.Tables(0).NewRow()
        Fila.BeginEdit()

        ' "(Registro Nulo)" is the marker txtAlias_LostFocus writes when the code has no Alias
        ' row.
        If Me.lblAliasDescripcion.Text = "(Registro Nulo)" Or Me.lblAliasDescripcion.Text = String.Empty Then
            MessageBox.Show("El problema debe de estar asignado a un Tema", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.txtAlias.Focus()

            Return

        End If

        ' Alias and Asunto must both be non-blank after trimming.
        If Trim(txtAlias.Text) = String.Empty _
            OrElse Trim(txtAsunto.Text) = String.Empty Then

            MessageBox.Show("Debe de proporcionar el Usuario del autor del comentario y su correo electrónico",
                            "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            Me.txtAlias.Focus()
            Return

        End If

        '----------------------------
        'AGREGAR UN NUEVO REGISTRO
        '----------------------------

        For i = 0 To (dsComentarios.Tables(0).Columns.Count - 1)

            ' Only null, non-identity Boolean, Byte and integer columns get defaults here. Strings
            ' and dates stay null unless they are set below.
            If Fila.IsNull(i) Then

                If Not dsComentarios.Tables(0).Columns(i).AutoIncrement Then

                    nombreTipo = dsComentarios.Tables(0).Columns(i).DataType.ToString

                    Select Case nombreTipo
                        Case "System.Boolean"
                            Fila(i) = False

                        Case "System.Byte", "System.SByte"
                            Fila(i) = CByte(0)

                        Case "System.Int16", "System.Int32", "System.Int64"
                            Fila(i) = 0

                    End Select

                End If

            End If

        Next

        Fila.Item("Iniciales_Asignado") = Me.userInitials
        Fila.Item("Nombre_Asignado") = Me.userName
        ' With the last loaded row at folio 41, the new entry gets 42.
        Fila.Item("Folio") = ObtenerFolio() + 1 'Folio
        Fila.Item("Alias") = Trim(txtAlias.Text)
        Fila.Item("Descripcion_Alias") = Trim(lblAliasDescripcion.Text)
        Fila.Item("Asunto") = Trim(txtAsunto.Text) 'Asunto
        Fila.Item("Comentario") = Trim(txtComentario.Text) 'Comentario
        Fila.Item("Etapa") = 1  'Etapa

        Fila.Item("Hora_Captura") = Now.Date
        ' Each part gets a leading zero when it has one digit. At 9:05:30 the parts become "09",
        ' "05" and "30", stored as "09:05:30".
        If Now.Hour.ToString.Length = 1 Then
            hora += "0"
        End If

        If Now.Minute.ToString.Length = 1 Then
            minuto += "0"
        End If

        If Now.Second.ToString.Length = 1 Then
            segundo += "0"
        End If

        hora += Now.Hour.ToString
        minuto += Now.Minute.ToString
        segundo += Now.Second.ToString

        Fila.Item("Hora_Inicio") = hora + ":" + minuto + ":" + segundo

        ' The type name comes from the button at opcionSeleccionada, and an unmatched name falls
        ' back to Sugerencia.
        Dim nombreOpcion As String = opciones(opcionSeleccionada).Name

        Select Case nombreOpcion
            Case "rbSugerencia"
                Fila.Item("Tipo") = "Sugerencia"
            Case "rbSolicitud"
                Fila.Item("Tipo") = "Solicitud"
            Case "rbNuevaSolicitud"
                Fila.Item("Tipo") = "Nueva Solicitud"
            Case "rbPregunta"
                Fila.Item("Tipo") = "Pregunta"
            Case "rbProblema"
                Fila.Item("Tipo") = "Problema"
            Case Else
                Fila.Item("Tipo") = "Sugerencia"
        End Select

        Fila.EndEdit()

        ' The builder is attached before Update so that Update has the INSERT command it
        ' generates.
        constructorComandos.DataAdapter = adaptador
        dsComentarios.Tables(0).Rows.Add(Fila)
        ' Only the added row is pending, because the filled rows are unchanged.
        adaptador.Update(dsComentarios)
        ' AcceptChanges marks the row unchanged so a later save does not insert it again. The row
        ' stays in the table, so the next ObtenerFolio continues from its folio.
        dsComentarios.AcceptChanges()
        MessageBox.Show("Comentario registrado con el folio: " + CStr(Fila.Item("Folio")))
        Cleanup()

    End Sub

    ''' <summary>
    ''' Returns False when validation fails or the update throws, so the form stays open with the
    ''' answer. A zero-row update still returns True after its message, and the form closes.
    ''' </summary>
    Private Function ActualizarComentario() As Boolean

        Try

            ' The reporter's name label must hold a resolved name, not the "(Registro Nulo)"
            ' marker left by txtUsuarioReporta_LostFocus.
            If Me.lblNombreReporta.Text = "(Registro Nulo)" Or Me.lblNombreReporta.Text = String.Empty Then
                MessageBox.Show("El problema debe de estar asignado a un Tema", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.txtUsuarioReporta.Focus()
                ActualizarComentario = False
                Exit Function
            End If

            If Trim(txtUsuarioReporta.Text) = String.Empty _
                OrElse Trim(txtEmail.Text) = String.Empty Then

                MessageBox.Show("Debe de proporcionar el Usuario del autor del comentario y su correo electrónico", "Aviso", _
                    MessageBoxButtons.OK, MessageBoxIcon.Warning)

                Me.txtUsuarioReporta.Focus()
                ActualizarComentario = False
                Exit Function
            End If

            ' The column names do not match the control names. Nombre_Usuario and Iniciales_Reporta
            ' take the reporter box, Nombre_Envio takes the recorder, and Respuesta the answer text.
            Dim sentencia As String = "Update ALL_ SET Nombre_Usuario = @NombreUsuario, Nombre_Reporta = @NombreReporta, " + _
             "Iniciales_Reporta = @InicialesReporta, Nombre_Envio = @NombreEnvio, Hora_Reporta = @HoraReporta, " + _
             "Email = @Email, Respuesta = @Respuesta"
            ' Etapa becomes 2 only when Solucionado is checked. Otherwise the stage column is left
            ' as it is.
            If Me.chkSolucionado.Checked Then sentencia += ", Etapa  = 2"
            sentencia += " Where Folio= @Folio;"

            Dim filasAfectadas As Integer
            Using conexion As New SqlConnection([GLOBAL].CONFIG.CONN_STRING_PASS)
                Using cmd As New SqlCommand(sentencia, conexion)
                    cmd.Parameters.AddWithValue("@NombreUsuario", Me.txtUsuarioReporta.Text.Trim)
                    cmd.Parameters.AddWithValue("@NombreReporta", Me.lblNombreReporta.Text.Trim)
                    cmd.Parameters.AddWithValue("@InicialesReporta", Me.txtUsuarioReporta.Text.Trim)
                    cmd.Parameters.AddWithValue("@NombreEnvio", Me.lblNombreCapturo.Text.Trim)
                    ' The timestamp is sent as text, day/month/year with a 24-hour time, not as a
                    ' DateTime.
                    cmd.Parameters.AddWithValue("@HoraReporta", Format(Now, "dd/MM/yyyy HH:mm:ss"))
                    cmd.Parameters.AddWithValue("@Email", Me.txtEmail.Text.Trim)
                    cmd.Parameters.AddWithValue("@Respuesta", Me.txtRespuesta.Text.Trim)
                    ' The folio is passed as the trimmed text from the box, and only the row with
                    ' that folio is updated.
                    cmd.Parameters.AddWithValue("@Folio", Me.txtFolio.Text.Trim)
                    conexion.Open()
                    filasAfectadas = cmd.ExecuteNonQuery()
                End Using
            End Using

            ' Zero affected rows means no row had that folio. Only a message is shown, and the
            ' function still returns True.
            If filasAfectadas = 0 Then
                MessageBox.Show("Falla al actualizar el comentario")
            End If

        Catch ex As Exception
            MessageBox.Show("Error al intentar actualizar el comentario: " + ex.Message + " " + ex.StackTrace)
            Return False
        End Try

        ActualizarComentario = True

    End Function

    Private Sub Preguntar_Activated(ByVal sender As Object, ByVal e As EventArgs) _
        Handles MyBase.Activated

        ' Activated fires every time the window regains focus, so the flag keeps email from
        ' grabbing focus again later.
        If primeraVez Then

            primeraVez = False

            If AllowAnswerEdit Then
                Me.txtEmail.Focus()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Unlike the alias handler, this one has no ReadOnly check, so a numeric reporter code is
    ''' looked up again whenever the box loses focus. A non-numeric value clears the name label.
    ''' </summary>
    Private Sub txtUsuarioReporta_LostFocus(ByVal sender As Object, ByVal e As EventArgs) _
        Handles txtUsuarioReporta.LostFocus

        Me.lblMensaje.Text = String.Empty

        If Not IsNumeric(txtUsuarioReporta.Text.Trim) Then
            lblNombreReporta.Text = String.Empty
            Return
        End If

        Dim tabla As DataTable = ConsultarAlias(Trim(txtUsuarioReporta.Text.Trim))

        Try

            filaAlias = tabla.Rows(0)
            Me.txtUsuarioReporta.Text = filaAlias.Item("Alias_")
            Me.lblNombreReporta.Text = filaAlias.Item("Descripcion")

        Catch
            Me.lblNombreReporta.Text = "(Registro Nulo)"
        End Try

    End Sub

    ''' <summary>
    ''' Ownership rules apply only to problems. When Etapa held "Administrador", only the user whose
    ''' initials match Iniciales_Asignado may delete. Otherwise only the user whose initials match
    ''' the recorder box may. Other types go straight to confirmation.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles btnBorrar.Click

        If Me.rbProblema.Checked Then
            If Usuario_Asignado = "Administrador" Then
                If userInitials <> Inciales_Asignado Then
                    MessageBox.Show("Un problema creado por un administrador solo puede ser borrado por ese mismo administrador")
                    Return
                End If
            Else
                If userInitials <> Me.txtInicialesCapturo.Text.Trim Then
                    MessageBox.Show("No puede borrar un comentario que no capturó")
                    Return
                End If
            End If
        End If

        ' Any answer other than Cancel goes ahead with the delete.
        If (MessageBox.Show("El historial de este comentario se perderá." & vbCrLf & _
            "Desea continuar?", "Aviso", MessageBoxButtons.OKCancel) <> System.Windows.Forms.DialogResult.Cancel) Then

            Try

                Me.Cursor = Cursors.WaitCursor

                Dim filasBorradas As Int32
                Using conexion As New SqlConnection([GLOBAL].CONFIG.CONN_STRING_PASS)
                    Using cmd As New SqlCommand("DELETE FROM ALL_ WHERE Folio = @Folio;", conexion)
                        cmd.Parameters.AddWithValue("@Folio", Me.txtFolio.Text.Trim)
                        conexion.Open()
                        filasBorradas = cmd.ExecuteNonQuery()
                    End Using
                End Using

                Me.Cursor = Cursors.Default

                If filasBorradas = 0 Then
                    MessageBox.Show("No fue posible borrar el Comentario")
                End If

            Catch ex As Exception
                MessageBox.Show("Error al intentar borrar el comentario: " + ex.Message + " " + ex.StackTrace)
                Return
            End Try

            ' The form closes after a delete that raised no error, even when no row matched the
            ' folio.
            MyBase.Dispose()

        End If

    End Sub

    Private Sub btnImprimir_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnImprimir.Click
        ' Copies the values shown on screen into the print window, shows it modally and disposes
        ' it after it closes.
        Dim ventana As New Comment
        ventana.lblTema.Text = Me.lblAliasDescripcion.Text.Trim
        ventana.lblAsunto.Text = Me.txtAsunto.Text.Trim
        ventana.lblComentario.Text = Me.txtComentario.Text.Trim
        ventana.lblReporta.Text = Me.lblNombreReporta.Text.Trim
        ventana.lblCorreo.Text = Me.txtEmail.Text.Trim
        ventana.lblRespuesta.Text = Me.txtRespuesta.Text.Trim
        ' A new entry has no folio yet, so its sheet prints folio 0.
        ventana.qFolio = CInt(Val(Me.txtFolio.Text))
        ventana.userInitials = Me.userInitials
        ventana.ShowDialog()
        ventana.Dispose()
    End Sub

    ''' <summary>
    ''' Parameterized lookup of one code in the Alias table. When nothing matches it returns an
    ''' empty table, and the callers' Rows(0) then throws into their catch blocks.
    ''' </summary>
    Private Function ConsultarAlias(ByVal valorAlias As String) As DataTable

        Dim tabla As New DataTable()
        Using conexion As New SqlConnection([GLOBAL].CONFIG.CONN_STRING_PASS)
            Using cmd As New SqlCommand("SELECT Alias_,Descripcion from Alias where Alias_= @Alias", conexion)
                cmd.Parameters.AddWithValue("@Alias", valorAlias)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(tabla)
                End Using
            End Using
        End Using
        Return tabla

    End Function

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click

        ' Disposing closes the form without saving anything.
        MyBase.Dispose()

    End Sub

#End Region

End Class
End Namespace
