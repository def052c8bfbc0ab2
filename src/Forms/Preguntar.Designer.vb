Namespace Forms
Partial Class Preguntar
#Region " Windows Form Designer generated code "

    Inherits System.Windows.Forms.Form

    'Overrides dispose so that class components are properly cleaned up.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)

        If disposing Then

            If Not (components Is Nothing) Then

                components.Dispose()

            End If
        End If

        MyBase.Dispose(disposing)

    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents grpBotones As System.Windows.Forms.GroupBox
    Friend WithEvents lblTema As System.Windows.Forms.Label
    Friend WithEvents lblTipoComentario As System.Windows.Forms.Label
    Friend WithEvents lblDescripcion As System.Windows.Forms.Label
    Friend WithEvents lblComentarioProblema As System.Windows.Forms.Label
    Friend WithEvents lblComentarioRespuesta As System.Windows.Forms.Label
    Friend WithEvents lblDescripcionRespuesta As System.Windows.Forms.Label
    Friend WithEvents lblCapturo As System.Windows.Forms.Label
    Friend WithEvents lblReporta As System.Windows.Forms.Label
    Friend WithEvents lblFecha As System.Windows.Forms.Label
    Friend WithEvents lblHora As System.Windows.Forms.Label
    Friend WithEvents txtAlias As System.Windows.Forms.TextBox
    Friend WithEvents txtFolio As System.Windows.Forms.TextBox
    Friend WithEvents rbSugerencia As System.Windows.Forms.RadioButton
    Friend WithEvents rbSolicitud As System.Windows.Forms.RadioButton
    Friend WithEvents rbPregunta As System.Windows.Forms.RadioButton
    Friend WithEvents rbProblema As System.Windows.Forms.RadioButton
    Friend WithEvents btnEditar As System.Windows.Forms.Button
    Friend WithEvents btnCerrar As System.Windows.Forms.Button
    Friend WithEvents txtInicialesCapturo As System.Windows.Forms.TextBox
    Friend WithEvents txtUsuarioReporta As System.Windows.Forms.TextBox
    Friend WithEvents txtFecha As System.Windows.Forms.TextBox
    Friend WithEvents txtHora As System.Windows.Forms.TextBox
    Friend WithEvents txtAsunto As System.Windows.Forms.TextBox
    Friend WithEvents txtComentario As System.Windows.Forms.TextBox
    Friend WithEvents lblAliasDescripcion As System.Windows.Forms.Label
    Friend WithEvents lblNombreCapturo As System.Windows.Forms.Label
    Friend WithEvents lblNombreReporta As System.Windows.Forms.Label
    Friend WithEvents grpComentario As System.Windows.Forms.GroupBox
    Friend WithEvents grpProblema As System.Windows.Forms.GroupBox
    Friend WithEvents lblFolio As System.Windows.Forms.Label
    Friend WithEvents txtRespuesta As System.Windows.Forms.TextBox
    Friend WithEvents txtEmail As System.Windows.Forms.TextBox
    Friend WithEvents lblMensaje As System.Windows.Forms.Label
    Friend WithEvents btnBorrar As System.Windows.Forms.Button
    Friend WithEvents lblSolucionado As System.Windows.Forms.Label
    Friend WithEvents chkSolucionado As System.Windows.Forms.CheckBox
    Friend WithEvents lblEstado As System.Windows.Forms.Label
    Friend WithEvents lblEstadoValor As System.Windows.Forms.Label
    Friend WithEvents btnImprimir As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        Me.grpBotones = New System.Windows.Forms.GroupBox
        Me.btnCerrar = New System.Windows.Forms.Button
        Me.btnBorrar = New System.Windows.Forms.Button
        Me.btnEditar = New System.Windows.Forms.Button
        Me.grpComentario = New System.Windows.Forms.GroupBox
        Me.chkSolucionado = New System.Windows.Forms.CheckBox
        Me.lblSolucionado = New System.Windows.Forms.Label
        Me.lblNombreReporta = New System.Windows.Forms.Label
        Me.lblNombreCapturo = New System.Windows.Forms.Label
        Me.txtRespuesta = New System.Windows.Forms.TextBox
        Me.txtEmail = New System.Windows.Forms.TextBox
        Me.txtUsuarioReporta = New System.Windows.Forms.TextBox
        Me.txtInicialesCapturo = New System.Windows.Forms.TextBox
        Me.lblComentarioRespuesta = New System.Windows.Forms.Label
        Me.lblDescripcionRespuesta = New System.Windows.Forms.Label
        Me.lblCapturo = New System.Windows.Forms.Label
        Me.lblReporta = New System.Windows.Forms.Label
        Me.txtHora = New System.Windows.Forms.TextBox
        Me.txtFecha = New System.Windows.Forms.TextBox
        Me.lblHora = New System.Windows.Forms.Label
        Me.lblFecha = New System.Windows.Forms.Label
        Me.grpProblema = New System.Windows.Forms.GroupBox
        Me.rbProblema = New System.Windows.Forms.RadioButton
        Me.rbPregunta = New System.Windows.Forms.RadioButton
        Me.rbSolicitud = New System.Windows.Forms.RadioButton
        Me.rbSugerencia = New System.Windows.Forms.RadioButton
        Me.lblAliasDescripcion = New System.Windows.Forms.Label
        Me.txtComentario = New System.Windows.Forms.TextBox
        Me.txtAsunto = New System.Windows.Forms.TextBox
        Me.txtAlias = New System.Windows.Forms.TextBox
        Me.lblComentarioProblema = New System.Windows.Forms.Label
        Me.lblDescripcion = New System.Windows.Forms.Label
        Me.lblTipoComentario = New System.Windows.Forms.Label
        Me.lblTema = New System.Windows.Forms.Label
        Me.lblFolio = New System.Windows.Forms.Label
        Me.txtFolio = New System.Windows.Forms.TextBox
        Me.lblMensaje = New System.Windows.Forms.Label
        Me.lblEstado = New System.Windows.Forms.Label
        Me.lblEstadoValor = New System.Windows.Forms.Label
        Me.btnImprimir = New System.Windows.Forms.Button
        Me.grpBotones.SuspendLayout()
        Me.grpComentario.SuspendLayout()
        Me.grpProblema.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpBotones
        '
        Me.grpBotones.Controls.Add(Me.btnCerrar)
        Me.grpBotones.Controls.Add(Me.btnBorrar)
        Me.grpBotones.Controls.Add(Me.btnEditar)
        Me.grpBotones.Location = New System.Drawing.Point(379, 509)
        Me.grpBotones.Name = "grpBotones"
        Me.grpBotones.Size = New System.Drawing.Size(248, 44)
        Me.grpBotones.TabIndex = 2
        Me.grpBotones.TabStop = False
        '
        'btnCerrar
        '
        Me.btnCerrar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCerrar.Font = New System.Drawing.Font("Wide Latin", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCerrar.Location = New System.Drawing.Point(165, 12)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(80, 24)
        Me.btnCerrar.TabIndex = 2
        Me.btnCerrar.Text = "Cerrar"
        '
        'btnBorrar
        '
        Me.btnBorrar.Font = New System.Drawing.Font("Wide Latin", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBorrar.Location = New System.Drawing.Point(85, 12)
        Me.btnBorrar.Name = "btnBorrar"
        Me.btnBorrar.Size = New System.Drawing.Size(80, 24)
        Me.btnBorrar.TabIndex = 1
        Me.btnBorrar.Text = "Borrar"
        '
        'btnEditar
        '
        Me.btnEditar.Font = New System.Drawing.Font("Wide Latin", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEditar.Location = New System.Drawing.Point(5, 12)
        Me.btnEditar.Name = "btnEditar"
        Me.btnEditar.Size = New System.Drawing.Size(80, 24)
        Me.btnEditar.TabIndex = 0
        Me.btnEditar.Text = "Editar"
        '
        'grpComentario
        '
        Me.grpComentario.Controls.Add(Me.chkSolucionado)
        Me.grpComentario.Controls.Add(Me.lblSolucionado)
        Me.grpComentario.Controls.Add(Me.lblNombreReporta)
        Me.grpComentario.Controls.Add(Me.lblNombreCapturo)
        Me.grpComentario.Controls.Add(Me.txtRespuesta)
        Me.grpComentario.Controls.Add(Me.txtEmail)
        Me.grpComentario.Controls.Add(Me.txtUsuarioReporta)
        Me.grpComentario.Controls.Add(Me.txtInicialesCapturo)
        Me.grpComentario.Controls.Add(Me.lblComentarioRespuesta)
        Me.grpComentario.Controls.Add(Me.lblDescripcionRespuesta)
        Me.grpComentario.Controls.Add(Me.lblCapturo)
        Me.grpComentario.Controls.Add(Me.lblReporta)
        Me.grpComentario.Font = New System.Drawing.Font("Wide Latin", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpComentario.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.grpComentario.Location = New System.Drawing.Point(3, 270)
        Me.grpComentario.Name = "grpComentario"
        Me.grpComentario.Size = New System.Drawing.Size(624, 240)
        Me.grpComentario.TabIndex = 0
        Me.grpComentario.TabStop = False
        Me.grpComentario.Text = "Comentario"
        '
        'chkSolucionado
        '
        Me.chkSolucionado.Location = New System.Drawing.Point(117, 206)
        Me.chkSolucionado.Name = "chkSolucionado"
        Me.chkSolucionado.TabIndex = 21
        '
        'lblSolucionado
        '
        Me.lblSolucionado.ForeColor = System.Drawing.SystemColors.WindowFrame
        Me.lblSolucionado.Location = New System.Drawing.Point(16, 200)
        Me.lblSolucionado.Name = "lblSolucionado"
        Me.lblSolucionado.Size = New System.Drawing.Size(92, 32)
        Me.lblSolucionado.TabIndex = 20
        Me.lblSolucionado.Text = "Comentario solucionado"
        '
        'lblNombreReporta
        '
        Me.lblNombreReporta.AutoSize = True
        Me.lblNombreReporta.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblNombreReporta.Location = New System.Drawing.Point(208, 56)
        Me.lblNombreReporta.Name = "lblNombreReporta"
        Me.lblNombreReporta.Size = New System.Drawing.Size(11, 17)
        Me.lblNombreReporta.TabIndex = 19
        Me.lblNombreReporta.Text = "."
        '
        'lblNombreCapturo
        '
        Me.lblNombreCapturo.AutoSize = True
        Me.lblNombreCapturo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblNombreCapturo.Location = New System.Drawing.Point(208, 26)
        Me.lblNombreCapturo.Name = "lblNombreCapturo"
        Me.lblNombreCapturo.Size = New System.Drawing.Size(11, 17)
        Me.lblNombreCapturo.TabIndex = 18
        Me.lblNombreCapturo.Text = "."
        '
        'txtRespuesta
        '
        Me.txtRespuesta.Location = New System.Drawing.Point(117, 111)
        Me.txtRespuesta.MaxLength = 1000
        Me.txtRespuesta.Multiline = True
        Me.txtRespuesta.Name = "txtRespuesta"
        Me.txtRespuesta.Size = New System.Drawing.Size(484, 89)
        Me.txtRespuesta.TabIndex = 2
        Me.txtRespuesta.Text = String.Empty
        '
        'txtEmail
        '
        Me.txtEmail.Location = New System.Drawing.Point(117, 81)
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Size = New System.Drawing.Size(484, 21)
        Me.txtEmail.TabIndex = 1
        Me.txtEmail.Text = String.Empty
        '
        'txtUsuarioReporta
        '
        Me.txtUsuarioReporta.Location = New System.Drawing.Point(117, 54)
        Me.txtUsuarioReporta.Name = "txtUsuarioReporta"
        Me.txtUsuarioReporta.Size = New System.Drawing.Size(80, 21)
        Me.txtUsuarioReporta.TabIndex = 0
        Me.txtUsuarioReporta.Text = String.Empty
        '
        'txtInicialesCapturo
        '
        Me.txtInicialesCapturo.Location = New System.Drawing.Point(117, 24)
        Me.txtInicialesCapturo.Name = "txtInicialesCapturo"
        Me.txtInicialesCapturo.Size = New System.Drawing.Size(80, 21)
        Me.txtInicialesCapturo.TabIndex = 12
        Me.txtInicialesCapturo.Text = String.Empty
        '
        'lblComentarioRespuesta
        '
        Me.lblComentarioRespuesta.ForeColor = System.Drawing.SystemColors.WindowFrame
        Me.lblComentarioRespuesta.Location = New System.Drawing.Point(12, 109)
        Me.lblComentarioRespuesta.Name = "lblComentarioRespuesta"
        Me.lblComentarioRespuesta.Size = New System.Drawing.Size(92, 20)
        Me.lblComentarioRespuesta.TabIndex = 7
        Me.lblComentarioRespuesta.Text = "Comentario"
        '
        'lblDescripcionRespuesta
        '
        Me.lblDescripcionRespuesta.ForeColor = System.Drawing.SystemColors.WindowFrame
        Me.lblDescripcionRespuesta.Location = New System.Drawing.Point(12, 81)
        Me.lblDescripcionRespuesta.Name = "lblDescripcionRespuesta"
        Me.lblDescripcionRespuesta.Size = New System.Drawing.Size(92, 20)
        Me.lblDescripcionRespuesta.TabIndex = 6
        Me.lblDescripcionRespuesta.Text = "Descripción"
        '
        'lblCapturo
        '
        Me.lblCapturo.ForeColor = System.Drawing.SystemColors.WindowFrame
        Me.lblCapturo.Location = New System.Drawing.Point(12, 25)
        Me.lblCapturo.Name = "lblCapturo"
        Me.lblCapturo.Size = New System.Drawing.Size(91, 20)
        Me.lblCapturo.TabIndex = 5
        Me.lblCapturo.Text = "Capturó"
        '
        'lblReporta
        '
        Me.lblReporta.ForeColor = System.Drawing.SystemColors.WindowFrame
        Me.lblReporta.Location = New System.Drawing.Point(12, 53)
        Me.lblReporta.Name = "lblReporta"
        Me.lblReporta.Size = New System.Drawing.Size(92, 20)
        Me.lblReporta.TabIndex = 4
        Me.lblReporta.Text = "Asunto"
        '
        'txtHora
        '
        Me.txtHora.Location = New System.Drawing.Point(543, 207)
        Me.txtHora.Name = "txtHora"
        Me.txtHora.Size = New System.Drawing.Size(56, 21)
        Me.txtHora.TabIndex = 15
        Me.txtHora.Text = String.Empty
        '
        'txtFecha
        '
        Me.txtFecha.Location = New System.Drawing.Point(407, 207)
        Me.txtFecha.Name = "txtFecha"
        Me.txtFecha.Size = New System.Drawing.Size(80, 21)
        Me.txtFecha.TabIndex = 14
        Me.txtFecha.Text = String.Empty
        '
        'lblHora
        '
        Me.lblHora.AutoSize = True
        Me.lblHora.ForeColor = System.Drawing.SystemColors.WindowFrame
        Me.lblHora.Location = New System.Drawing.Point(504, 209)
        Me.lblHora.Name = "lblHora"
        Me.lblHora.Size = New System.Drawing.Size(33, 17)
        Me.lblHora.TabIndex = 9
        Me.lblHora.Text = "Hora"
        '
        'lblFecha
        '
        Me.lblFecha.ForeColor = System.Drawing.SystemColors.WindowFrame
        Me.lblFecha.Location = New System.Drawing.Point(359, 207)
        Me.lblFecha.Name = "lblFecha"
        Me.lblFecha.Size = New System.Drawing.Size(46, 20)
        Me.lblFecha.TabIndex = 8
        Me.lblFecha.Text = "Fecha"
        '
        'grpProblema
        '
        Me.grpProblema.Controls.Add(Me.rbProblema)
        Me.grpProblema.Controls.Add(Me.rbPregunta)
        Me.grpProblema.Controls.Add(Me.rbSolicitud)
        Me.grpProblema.Controls.Add(Me.rbSugerencia)
        Me.grpProblema.Controls.Add(Me.lblAliasDescripcion)
        Me.grpProblema.Controls.Add(Me.txtComentario)
        Me.grpProblema.Controls.Add(Me.txtAsunto)
        Me.grpProblema.Controls.Add(Me.txtAlias)
        Me.grpProblema.Controls.Add(Me.lblComentarioProblema)
        Me.grpProblema.Controls.Add(Me.lblDescripcion)
        Me.grpProblema.Controls.Add(Me.lblTipoComentario)
        Me.grpProblema.Controls.Add(Me.lblTema)
        Me.grpProblema.Controls.Add(Me.lblFecha)
        Me.grpProblema.Controls.Add(Me.lblHora)
        Me.grpProblema.Controls.Add(Me.txtHora)
        Me.grpProblema.Controls.Add(Me.txtFecha)
        Me.grpProblema.Font = New System.Drawing.Font("Wide Latin", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpProblema.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.grpProblema.Location = New System.Drawing.Point(4, 34)
        Me.grpProblema.Name = "grpProblema"
        Me.grpProblema.Size = New System.Drawing.Size(623, 232)
        Me.grpProblema.TabIndex = 2
        Me.grpProblema.TabStop = False
        Me.grpProblema.Text = "Problema"
        '
        'rbProblema
        '
        Me.rbProblema.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbProblema.ForeColor = System.Drawing.SystemColors.WindowText
        Me.rbProblema.Location = New System.Drawing.Point(401, 52)
        Me.rbProblema.Name = "rbProblema"
        Me.rbProblema.Size = New System.Drawing.Size(175, 20)
        Me.rbProblema.TabIndex = 5
        Me.rbProblema.Text = "Comentario Solucionado"
        '
        'rbPregunta
        '
        Me.rbPregunta.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbPregunta.ForeColor = System.Drawing.SystemColors.WindowText
        Me.rbPregunta.Location = New System.Drawing.Point(301, 52)
        Me.rbPregunta.Name = "rbPregunta"
        Me.rbPregunta.Size = New System.Drawing.Size(88, 20)
        Me.rbPregunta.TabIndex = 4
        Me.rbPregunta.Text = "Comentario"
        '
        'rbSolicitud
        '
        Me.rbSolicitud.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbSolicitud.ForeColor = System.Drawing.SystemColors.WindowText
        Me.rbSolicitud.Location = New System.Drawing.Point(204, 52)
        Me.rbSolicitud.Name = "rbSolicitud"
        Me.rbSolicitud.Size = New System.Drawing.Size(92, 20)
        Me.rbSolicitud.TabIndex = 2
        Me.rbSolicitud.Text = "Solicitud"
        '
        'rbSugerencia
        '
        Me.rbSugerencia.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbSugerencia.ForeColor = System.Drawing.SystemColors.WindowText
        Me.rbSugerencia.Location = New System.Drawing.Point(120, 52)
        Me.rbSugerencia.Name = "rbSugerencia"
        Me.rbSugerencia.Size = New System.Drawing.Size(76, 20)
        Me.rbSugerencia.TabIndex = 1
        Me.rbSugerencia.Text = "Sugerencia"
        '
        'lblAliasDescripcion
        '
        Me.lblAliasDescripcion.AutoSize = True
        Me.lblAliasDescripcion.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblAliasDescripcion.Location = New System.Drawing.Point(208, 24)
        Me.lblAliasDescripcion.Name = "lblAliasDescripcion"
        Me.lblAliasDescripcion.Size = New System.Drawing.Size(11, 17)
        Me.lblAliasDescripcion.TabIndex = 17
        Me.lblAliasDescripcion.Text = "."
        '
        'txtComentario
        '
        Me.txtComentario.Location = New System.Drawing.Point(117, 107)
        Me.txtComentario.MaxLength = 1000
        Me.txtComentario.Multiline = True
        Me.txtComentario.Name = "txtComentario"
        Me.txtComentario.Size = New System.Drawing.Size(484, 89)
        Me.txtComentario.TabIndex = 7
        Me.txtComentario.Text = String.Empty
        '
        'txtAsunto
        '
        Me.txtAsunto.Location = New System.Drawing.Point(117, 79)
        Me.txtAsunto.Name = "txtAsunto"
        Me.txtAsunto.Size = New System.Drawing.Size(484, 21)
        Me.txtAsunto.TabIndex = 6
        Me.txtAsunto.Text = String.Empty
        '
        'txtAlias
        '
        Me.txtAlias.Location = New System.Drawing.Point(117, 22)
        Me.txtAlias.Name = "txtAlias"
        Me.txtAlias.Size = New System.Drawing.Size(80, 21)
        Me.txtAlias.TabIndex = 0
        Me.txtAlias.Text = String.Empty
        '
        'lblComentarioProblema
        '
        Me.lblComentarioProblema.ForeColor = System.Drawing.SystemColors.WindowFrame
        Me.lblComentarioProblema.Location = New System.Drawing.Point(12, 108)
        Me.lblComentarioProblema.Name = "lblComentarioProblema"
        Me.lblComentarioProblema.Size = New System.Drawing.Size(92, 20)
        Me.lblComentarioProblema.TabIndex = 3
        Me.lblComentarioProblema.Text = "Comentario"
        '
        'lblDescripcion
        '
        Me.lblDescripcion.ForeColor = System.Drawing.SystemColors.WindowFrame
        Me.lblDescripcion.Location = New System.Drawing.Point(12, 80)
        Me.lblDescripcion.Name = "lblDescripcion"
        Me.lblDescripcion.Size = New System.Drawing.Size(92, 20)
        Me.lblDescripcion.TabIndex = 2
        Me.lblDescripcion.Text = "Descripción"
        '
        'lblTipoComentario
        '
        Me.lblTipoComentario.ForeColor = System.Drawing.SystemColors.WindowFrame
        Me.lblTipoComentario.Location = New System.Drawing.Point(12, 52)
        Me.lblTipoComentario.Name = "lblTipoComentario"
        Me.lblTipoComentario.Size = New System.Drawing.Size(104, 20)
        Me.lblTipoComentario.TabIndex = 1
        Me.lblTipoComentario.Text = "Tipo de comentario"
        '
        'lblTema
        '
        Me.lblTema.ForeColor = System.Drawing.SystemColors.WindowFrame
        Me.lblTema.Location = New System.Drawing.Point(12, 24)
        Me.lblTema.Name = "lblTema"
        Me.lblTema.Size = New System.Drawing.Size(92, 20)
        Me.lblTema.TabIndex = 0
        Me.lblTema.Text = "Asunto"
        '
        'lblFolio
        '
        Me.lblFolio.Font = New System.Drawing.Font("Wide Latin", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFolio.Location = New System.Drawing.Point(18, 12)
        Me.lblFolio.Name = "lblFolio"
        Me.lblFolio.Size = New System.Drawing.Size(44, 20)
        Me.lblFolio.TabIndex = 3
        Me.lblFolio.Text = "Folio"
        '
        'txtFolio
        '
        Me.txtFolio.Font = New System.Drawing.Font("Wide Latin", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFolio.Location = New System.Drawing.Point(120, 11)
        Me.txtFolio.Name = "txtFolio"
        Me.txtFolio.Size = New System.Drawing.Size(80, 21)
        Me.txtFolio.TabIndex = 11
        Me.txtFolio.Text = String.Empty
        '
        'lblMensaje
        '
        Me.lblMensaje.Font = New System.Drawing.Font("Wide Latin", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMensaje.Location = New System.Drawing.Point(7, 520)
        Me.lblMensaje.Name = "lblMensaje"
        Me.lblMensaje.Size = New System.Drawing.Size(263, 23)
        Me.lblMensaje.TabIndex = 12
        '
        'lblEstado
        '
        Me.lblEstado.AutoSize = True
        Me.lblEstado.Font = New System.Drawing.Font("Wide Latin", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEstado.Location = New System.Drawing.Point(244, 12)
        Me.lblEstado.Name = "lblEstado"
        Me.lblEstado.Size = New System.Drawing.Size(80, 17)
        Me.lblEstado.TabIndex = 13
        Me.lblEstado.Text = "Solucionado"
        '
        'lblEstadoValor
        '
        Me.lblEstadoValor.AutoSize = True
        Me.lblEstadoValor.Font = New System.Drawing.Font("Wide Latin", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEstadoValor.Location = New System.Drawing.Point(328, 12)
        Me.lblEstadoValor.Name = "lblEstadoValor"
        Me.lblEstadoValor.Size = New System.Drawing.Size(11, 17)
        Me.lblEstadoValor.TabIndex = 14
        Me.lblEstadoValor.Text = "."
        '
        'btnImprimir
        '
        Me.btnImprimir.Font = New System.Drawing.Font("Wide Latin", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnImprimir.Location = New System.Drawing.Point(282, 515)
        Me.btnImprimir.Name = "btnImprimir"
        Me.btnImprimir.Size = New System.Drawing.Size(94, 36)
        Me.btnImprimir.TabIndex = 1
        Me.btnImprimir.Text = "Imprimir"
        '
        'Preguntar
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCerrar
        Me.ClientSize = New System.Drawing.Size(630, 556)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnImprimir)
        Me.Controls.Add(Me.lblEstadoValor)
        Me.Controls.Add(Me.lblEstado)
        Me.Controls.Add(Me.lblMensaje)
        Me.Controls.Add(Me.lblFolio)
        Me.Controls.Add(Me.grpComentario)
        Me.Controls.Add(Me.grpBotones)
        Me.Controls.Add(Me.grpProblema)
        Me.Controls.Add(Me.txtFolio)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.Name = "Preguntar"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Mantenimiento de Comentarios del Sistema"
        Me.grpBotones.ResumeLayout(False)
        Me.grpComentario.ResumeLayout(False)
        Me.grpProblema.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
