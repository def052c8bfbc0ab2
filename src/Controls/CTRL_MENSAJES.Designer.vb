Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CTRL_MENSAJES
    Inherits System.Windows.Forms.UserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents atras As System.Windows.Forms.Button
    Friend WithEvents adelante As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents btnprimero As System.Windows.Forms.Button
    Friend WithEvents btnanterior As System.Windows.Forms.Button
    Friend WithEvents btnsiguiente As System.Windows.Forms.Button
    Friend WithEvents btnultimo As System.Windows.Forms.Button
    Friend WithEvents bteditar As System.Windows.Forms.Button
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents chkcontestado As System.Windows.Forms.CheckBox
    Friend WithEvents lblfecha As System.Windows.Forms.Label
    Friend WithEvents txtorigen As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtsender As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtdestino As System.Windows.Forms.TextBox
    Friend WithEvents txtmensaje As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtdestinoInicial As System.Windows.Forms.TextBox
    Friend WithEvents tbenviar As System.Windows.Forms.Button
    Friend WithEvents chkmail As System.Windows.Forms.CheckBox
    Friend WithEvents lblTest As System.Windows.Forms.Label

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblTest = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.atras = New System.Windows.Forms.Button()
        Me.adelante = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.tbenviar = New System.Windows.Forms.Button()
        Me.btnprimero = New System.Windows.Forms.Button()
        Me.btnanterior = New System.Windows.Forms.Button()
        Me.btnsiguiente = New System.Windows.Forms.Button()
        Me.btnultimo = New System.Windows.Forms.Button()
        Me.bteditar = New System.Windows.Forms.Button()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.chkmail = New System.Windows.Forms.CheckBox()
        Me.txtdestinoInicial = New System.Windows.Forms.TextBox()
        Me.chkcontestado = New System.Windows.Forms.CheckBox()
        Me.lblfecha = New System.Windows.Forms.Label()
        Me.txtorigen = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtsender = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtdestino = New System.Windows.Forms.TextBox()
        Me.txtmensaje = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblTest)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.Panel3)
        Me.Panel1.Controls.Add(Me.Panel4)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(640, 300)
        Me.Panel1.TabIndex = 0
        '
        'lblTest
        '
        Me.lblTest.Location = New System.Drawing.Point(88, 279)
        Me.lblTest.Name = "lblTest"
        Me.lblTest.Size = New System.Drawing.Size(464, 16)
        Me.lblTest.TabIndex = 9
        Me.lblTest.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.PictureBox1)
        Me.Panel2.Controls.Add(Me.atras)
        Me.Panel2.Controls.Add(Me.adelante)
        Me.Panel2.Location = New System.Drawing.Point(0, 232)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(136, 40)
        Me.Panel2.TabIndex = 8
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(5, 3)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox1.TabIndex = 2
        Me.PictureBox1.TabStop = False
        '
        'atras
        '
        Me.atras.Location = New System.Drawing.Point(40, 8)
        Me.atras.Name = "atras"
        Me.atras.Size = New System.Drawing.Size(40, 24)
        Me.atras.TabIndex = 1
        Me.atras.Text = "Editar"
        '
        'adelante
        '
        Me.adelante.Location = New System.Drawing.Point(88, 8)
        Me.adelante.Name = "adelante"
        Me.adelante.Size = New System.Drawing.Size(40, 24)
        Me.adelante.TabIndex = 0
        Me.adelante.Text = "Enviar"
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.tbenviar)
        Me.Panel3.Controls.Add(Me.btnprimero)
        Me.Panel3.Controls.Add(Me.btnanterior)
        Me.Panel3.Controls.Add(Me.btnsiguiente)
        Me.Panel3.Controls.Add(Me.btnultimo)
        Me.Panel3.Controls.Add(Me.bteditar)
        Me.Panel3.Location = New System.Drawing.Point(144, 232)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(496, 40)
        Me.Panel3.TabIndex = 7
        '
        'tbenviar
        '
        Me.tbenviar.Location = New System.Drawing.Point(408, 8)
        Me.tbenviar.Name = "tbenviar"
        Me.tbenviar.Size = New System.Drawing.Size(80, 24)
        Me.tbenviar.TabIndex = 16
        Me.tbenviar.Text = "Destino"
        '
        'btnprimero
        '
        Me.btnprimero.Location = New System.Drawing.Point(328, 8)
        Me.btnprimero.Name = "btnprimero"
        Me.btnprimero.Size = New System.Drawing.Size(80, 24)
        Me.btnprimero.TabIndex = 15
        Me.btnprimero.Text = "Anterior"
        '
        'btnanterior
        '
        Me.btnanterior.Location = New System.Drawing.Point(248, 8)
        Me.btnanterior.Name = "btnanterior"
        Me.btnanterior.Size = New System.Drawing.Size(80, 24)
        Me.btnanterior.TabIndex = 14
        Me.btnanterior.Text = "Ultimo"
        '
        'btnsiguiente
        '
        Me.btnsiguiente.Location = New System.Drawing.Point(168, 8)
        Me.btnsiguiente.Name = "btnsiguiente"
        Me.btnsiguiente.Size = New System.Drawing.Size(80, 24)
        Me.btnsiguiente.TabIndex = 13
        Me.btnsiguiente.Text = "Primero"
        '
        'btnultimo
        '
        Me.btnultimo.Location = New System.Drawing.Point(88, 8)
        Me.btnultimo.Name = "btnultimo"
        Me.btnultimo.Size = New System.Drawing.Size(80, 24)
        Me.btnultimo.TabIndex = 12
        Me.btnultimo.Text = "Siguiente"
        '
        'bteditar
        '
        Me.bteditar.Location = New System.Drawing.Point(8, 8)
        Me.bteditar.Name = "bteditar"
        Me.bteditar.Size = New System.Drawing.Size(80, 24)
        Me.bteditar.TabIndex = 11
        Me.bteditar.Text = "Regresar"
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.chkmail)
        Me.Panel4.Controls.Add(Me.txtdestinoInicial)
        Me.Panel4.Controls.Add(Me.chkcontestado)
        Me.Panel4.Controls.Add(Me.lblfecha)
        Me.Panel4.Controls.Add(Me.txtorigen)
        Me.Panel4.Controls.Add(Me.Label4)
        Me.Panel4.Controls.Add(Me.txtsender)
        Me.Panel4.Controls.Add(Me.Label3)
        Me.Panel4.Controls.Add(Me.txtdestino)
        Me.Panel4.Controls.Add(Me.txtmensaje)
        Me.Panel4.Controls.Add(Me.Label6)
        Me.Panel4.Location = New System.Drawing.Point(0, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(640, 224)
        Me.Panel4.TabIndex = 6
        '
        'chkmail
        '
        Me.chkmail.Location = New System.Drawing.Point(400, 60)
        Me.chkmail.Name = "chkmail"
        Me.chkmail.Size = New System.Drawing.Size(216, 16)
        Me.chkmail.TabIndex = 6
        Me.chkmail.Text = "Enviar Mensaje a Correo Electronico"
        '
        'txtdestinoInicial
        '
        Me.txtdestinoInicial.AcceptsReturn = True
        Me.txtdestinoInicial.Location = New System.Drawing.Point(16, 104)
        Me.txtdestinoInicial.MaxLength = 500
        Me.txtdestinoInicial.Multiline = True
        Me.txtdestinoInicial.Name = "txtdestinoInicial"
        Me.txtdestinoInicial.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtdestinoInicial.Size = New System.Drawing.Size(608, 112)
        Me.txtdestinoInicial.TabIndex = 7
        Me.txtdestinoInicial.Text = ""
        '
        'chkcontestado
        '
        Me.chkcontestado.Location = New System.Drawing.Point(400, 38)
        Me.chkcontestado.Name = "chkcontestado"
        Me.chkcontestado.Size = New System.Drawing.Size(224, 16)
        Me.chkcontestado.TabIndex = 5
        Me.chkcontestado.Text = "Solicitar Confirmacion de Lectura"
        '
        'lblfecha
        '
        Me.lblfecha.Location = New System.Drawing.Point(100, 82)
        Me.lblfecha.Name = "lblfecha"
        Me.lblfecha.Size = New System.Drawing.Size(224, 16)
        Me.lblfecha.TabIndex = 12
        Me.lblfecha.Text = "Mensaje leido"
        '
        'txtorigen
        '
        Me.txtorigen.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtorigen.Location = New System.Drawing.Point(100, 54)
        Me.txtorigen.Name = "txtorigen"
        Me.txtorigen.Size = New System.Drawing.Size(248, 21)
        Me.txtorigen.TabIndex = 4
        Me.txtorigen.TabStop = False
        Me.txtorigen.Text = ""
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(34, 56)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(59, 17)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Asunto :"
        '
        'txtsender
        '
        Me.txtsender.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtsender.Location = New System.Drawing.Point(400, 2)
        Me.txtsender.Name = "txtsender"
        Me.txtsender.Size = New System.Drawing.Size(224, 21)
        Me.txtsender.TabIndex = 3
        Me.txtsender.Text = ""
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(368, 2)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(28, 17)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "De :"
        '
        'txtdestino
        '
        Me.txtdestino.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtdestino.Location = New System.Drawing.Point(40, 24)
        Me.txtdestino.Name = "txtdestino"
        Me.txtdestino.Size = New System.Drawing.Size(308, 21)
        Me.txtdestino.TabIndex = 2
        Me.txtdestino.Text = ""
        '
        'txtmensaje
        '
        Me.txtmensaje.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtmensaje.Location = New System.Drawing.Point(40, 1)
        Me.txtmensaje.Name = "txtmensaje"
        Me.txtmensaje.Size = New System.Drawing.Size(308, 21)
        Me.txtmensaje.TabIndex = 1
        Me.txtmensaje.Text = ""
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(16, 3)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(21, 17)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "A :"
        '
        'CTRL_MENSAJES
        '
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "CTRL_MENSAJES"
        Me.Size = New System.Drawing.Size(640, 300)
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
