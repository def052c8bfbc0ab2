Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Mensajes
#Region " Windows Form Designer generated code "

    'Descriptor de archivos invalidado ejecutado para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
        RaiseEvent FormClosed()
    End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnRecibidos As System.Windows.Forms.Button
    Friend WithEvents btnCapturarMensaje As System.Windows.Forms.Button
    Friend WithEvents btnNuevoMensaje As System.Windows.Forms.Button
    Friend WithEvents btnBuscarMensaje As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnEnviar As System.Windows.Forms.Button
    Friend WithEvents btnArchivo As System.Windows.Forms.Button
    Friend WithEvents btnCancelarPanel As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents btnCancelarBuscar As System.Windows.Forms.Button
    Friend WithEvents btnBuscarBuscar As System.Windows.Forms.Button
    Friend WithEvents btnBandera As System.Windows.Forms.Button
    Friend WithEvents btnLista As System.Windows.Forms.Button

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

	<System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Mensajes))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnRecibidos = New System.Windows.Forms.Button()
        Me.btnCapturarMensaje = New System.Windows.Forms.Button()
        Me.btnNuevoMensaje = New System.Windows.Forms.Button()
        Me.btnBuscarMensaje = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnEnviar = New System.Windows.Forms.Button()
        Me.btnArchivo = New System.Windows.Forms.Button()
        Me.btnCancelarPanel = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.btnCancelarBuscar = New System.Windows.Forms.Button()
        Me.btnLista = New System.Windows.Forms.Button()
        Me.btnBuscarBuscar = New System.Windows.Forms.Button()
        Me.btnBandera = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.btnRecibidos)
        Me.Panel1.Controls.Add(Me.btnCapturarMensaje)
        Me.Panel1.Controls.Add(Me.btnNuevoMensaje)
        Me.Panel1.Controls.Add(Me.btnBuscarMensaje)
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(192, 120)
        Me.Panel1.TabIndex = 0
        '
        'btnRecibidos
        '
        Me.btnRecibidos.Location = New System.Drawing.Point(16, 56)
        Me.btnRecibidos.Name = "btnRecibidos"
        Me.btnRecibidos.Size = New System.Drawing.Size(160, 24)
        Me.btnRecibidos.TabIndex = 3
        Me.btnRecibidos.Text = "Recibidos"
        '
        'btnCapturarMensaje
        '
        Me.btnCapturarMensaje.Enabled = False
        Me.btnCapturarMensaje.Location = New System.Drawing.Point(16, 80)
        Me.btnCapturarMensaje.Name = "btnCapturarMensaje"
        Me.btnCapturarMensaje.Size = New System.Drawing.Size(160, 24)
        Me.btnCapturarMensaje.TabIndex = 2
        Me.btnCapturarMensaje.Tag = "LISTA"
        Me.btnCapturarMensaje.Text = "Mensajes"
        Me.btnCapturarMensaje.Visible = False
        '
        'btnNuevoMensaje
        '
        Me.btnNuevoMensaje.Location = New System.Drawing.Point(16, 32)
        Me.btnNuevoMensaje.Name = "btnNuevoMensaje"
        Me.btnNuevoMensaje.Size = New System.Drawing.Size(160, 24)
        Me.btnNuevoMensaje.TabIndex = 1
        Me.btnNuevoMensaje.Tag = "ENVIAR"
        Me.btnNuevoMensaje.Text = "Nuevo Mensaje"
        '
        'btnBuscarMensaje
        '
        Me.btnBuscarMensaje.Location = New System.Drawing.Point(16, 8)
        Me.btnBuscarMensaje.Name = "btnBuscarMensaje"
        Me.btnBuscarMensaje.Size = New System.Drawing.Size(160, 24)
        Me.btnBuscarMensaje.TabIndex = 0
        Me.btnBuscarMensaje.Tag = "BUSCAR"
        Me.btnBuscarMensaje.Text = "Buscar Mensajes"
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.btnEnviar)
        Me.Panel2.Controls.Add(Me.btnArchivo)
        Me.Panel2.Controls.Add(Me.btnCancelarPanel)
        Me.Panel2.Location = New System.Drawing.Point(232, 8)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(192, 120)
        Me.Panel2.TabIndex = 2
        '
        'btnEnviar
        '
        Me.btnEnviar.Location = New System.Drawing.Point(16, 56)
        Me.btnEnviar.Name = "btnEnviar"
        Me.btnEnviar.Size = New System.Drawing.Size(160, 24)
        Me.btnEnviar.TabIndex = 2
        Me.btnEnviar.Text = "Enviar Mensaje"
        '
        'btnArchivo
        '
        Me.btnArchivo.Location = New System.Drawing.Point(16, 32)
        Me.btnArchivo.Name = "btnArchivo"
        Me.btnArchivo.Size = New System.Drawing.Size(160, 24)
        Me.btnArchivo.TabIndex = 1
        Me.btnArchivo.Tag = "FUNCIONES"
        Me.btnArchivo.Text = "Archivo"
        '
        'btnCancelarPanel
        '
        Me.btnCancelarPanel.Location = New System.Drawing.Point(16, 8)
        Me.btnCancelarPanel.Name = "btnCancelarPanel"
        Me.btnCancelarPanel.Size = New System.Drawing.Size(160, 24)
        Me.btnCancelarPanel.TabIndex = 0
        Me.btnCancelarPanel.Tag = "CAPTURA"
        Me.btnCancelarPanel.Text = "Cancelar"
        '
        'Timer1
        '
        Me.Timer1.Interval = 3000
        '
        'ImageList1
        '
        Me.ImageList1.ImageSize = New System.Drawing.Size(32, 32)
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.btnCancelarBuscar)
        Me.Panel3.Controls.Add(Me.btnLista)
        Me.Panel3.Controls.Add(Me.btnBuscarBuscar)
        Me.Panel3.Controls.Add(Me.btnBandera)
        Me.Panel3.Location = New System.Drawing.Point(456, 8)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(192, 120)
        Me.Panel3.TabIndex = 6
        '
        'btnCancelarBuscar
        '
        Me.btnCancelarBuscar.Location = New System.Drawing.Point(16, 56)
        Me.btnCancelarBuscar.Name = "btnCancelarBuscar"
        Me.btnCancelarBuscar.Size = New System.Drawing.Size(160, 24)
        Me.btnCancelarBuscar.TabIndex = 2
        Me.btnCancelarBuscar.Text = "Cancelar"
        '
        'btnLista
        '
        Me.btnLista.Location = New System.Drawing.Point(16, 8)
        Me.btnLista.Name = "btnLista"
        Me.btnLista.Size = New System.Drawing.Size(160, 24)
        Me.btnLista.TabIndex = 0
        Me.btnLista.Text = "Lista"
        '
        'btnBuscarBuscar
        '
        Me.btnBuscarBuscar.Location = New System.Drawing.Point(16, 80)
        Me.btnBuscarBuscar.Name = "btnBuscarBuscar"
        Me.btnBuscarBuscar.Size = New System.Drawing.Size(160, 24)
        Me.btnBuscarBuscar.TabIndex = 3
        Me.btnBuscarBuscar.Text = "Enviar Mensaje"
        '
        'btnBandera
        '
        Me.btnBandera.Location = New System.Drawing.Point(16, 32)
        Me.btnBandera.Name = "btnBandera"
        Me.btnBandera.Size = New System.Drawing.Size(160, 24)
        Me.btnBandera.TabIndex = 1
        Me.btnBandera.Text = "Banderas"
        '
        'Mensajes
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(658, 446)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel3)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Mensajes"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Mensajes"
        Me.TopMost = True
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region
End Class
End Namespace
