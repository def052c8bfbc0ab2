Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Preguntas
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnAgregaryResponder As System.Windows.Forms.Button
    Friend WithEvents btnEditar As System.Windows.Forms.Button
    Friend WithEvents btnContestar As System.Windows.Forms.Button
    Friend WithEvents grpConsultas As System.Windows.Forms.GroupBox
    Friend WithEvents grdConsultas As System.Windows.Forms.DataGrid
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnTodas As System.Windows.Forms.Button
    Friend WithEvents btnSearch As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Preguntas))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.btnAgregaryResponder = New System.Windows.Forms.Button()
        Me.btnEditar = New System.Windows.Forms.Button()
        Me.btnContestar = New System.Windows.Forms.Button()
        Me.btnTodas = New System.Windows.Forms.Button()
        Me.grpConsultas = New System.Windows.Forms.GroupBox()
        Me.grdConsultas = New System.Windows.Forms.DataGrid()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.grpConsultas.SuspendLayout()
        CType(Me.grdConsultas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnSearch)
        Me.GroupBox1.Controls.Add(Me.btnAgregaryResponder)
        Me.GroupBox1.Controls.Add(Me.btnEditar)
        Me.GroupBox1.Controls.Add(Me.btnContestar)
        Me.GroupBox1.Controls.Add(Me.btnTodas)
        Me.GroupBox1.Location = New System.Drawing.Point(7, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(237, 146)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'btnSearch
        '
        Me.btnSearch.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSearch.Location = New System.Drawing.Point(12, 88)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(216, 24)
        Me.btnSearch.TabIndex = 4
        Me.btnSearch.Text = "&Búsqueda de preguntas"
        '
        'btnAgregaryResponder
        '
        Me.btnAgregaryResponder.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAgregaryResponder.Location = New System.Drawing.Point(12, 112)
        Me.btnAgregaryResponder.Name = "btnAgregaryResponder"
        Me.btnAgregaryResponder.Size = New System.Drawing.Size(216, 24)
        Me.btnAgregaryResponder.TabIndex = 4
        Me.btnAgregaryResponder.Text = "Enviar pregunta / Responder"
        '
        'btnEditar
        '
        Me.btnEditar.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEditar.Location = New System.Drawing.Point(12, 64)
        Me.btnEditar.Name = "btnEditar"
        Me.btnEditar.Size = New System.Drawing.Size(216, 24)
        Me.btnEditar.TabIndex = 3
        Me.btnEditar.Text = "Editar preguntas (Con perfil)"
        '
        'btnContestar
        '
        Me.btnContestar.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnContestar.Location = New System.Drawing.Point(12, 40)
        Me.btnContestar.Name = "btnContestar"
        Me.btnContestar.Size = New System.Drawing.Size(216, 24)
        Me.btnContestar.TabIndex = 2
        Me.btnContestar.Text = "&Responder (Con perfil)"
        '
        'btnTodas
        '
        Me.btnTodas.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnTodas.Location = New System.Drawing.Point(12, 16)
        Me.btnTodas.Name = "btnTodas"
        Me.btnTodas.Size = New System.Drawing.Size(216, 24)
        Me.btnTodas.TabIndex = 1
        Me.btnTodas.Text = "Consultar todas las Preguntas"
        '
        'grpConsultas
        '
        Me.grpConsultas.Controls.Add(Me.grdConsultas)
        Me.grpConsultas.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpConsultas.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.grpConsultas.Location = New System.Drawing.Point(8, 157)
        Me.grpConsultas.Name = "grpConsultas"
        Me.grpConsultas.Size = New System.Drawing.Size(568, 204)
        Me.grpConsultas.TabIndex = 1
        Me.grpConsultas.TabStop = False
        '
        'grdConsultas
        '
        Me.grdConsultas.BackgroundColor = System.Drawing.Color.DarkGray
        Me.grdConsultas.CaptionVisible = False
        Me.grdConsultas.DataMember = ""
        Me.grdConsultas.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.grdConsultas.Location = New System.Drawing.Point(12, 17)
        Me.grdConsultas.Name = "grdConsultas"
        Me.grdConsultas.ReadOnly = True
        Me.grdConsultas.RowHeadersVisible = False
        Me.grdConsultas.Size = New System.Drawing.Size(544, 176)
        Me.grdConsultas.TabIndex = 1
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnAceptar)
        Me.GroupBox2.Controls.Add(Me.btnCancelar)
        Me.GroupBox2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.GroupBox2.Location = New System.Drawing.Point(376, 361)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(200, 44)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        '
        'btnAceptar
        '
        Me.btnAceptar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnAceptar.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAceptar.Location = New System.Drawing.Point(104, 12)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(88, 24)
        Me.btnAceptar.TabIndex = 1
        Me.btnAceptar.Text = "Cerrar"
        '
        'btnCancelar
        '
        Me.btnCancelar.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancelar.Location = New System.Drawing.Point(8, 12)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(88, 24)
        Me.btnCancelar.TabIndex = 0
        Me.btnCancelar.Text = "Ayuda"
        '
        'Preguntas
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(584, 406)
        Me.Controls.Add(Me.grpConsultas)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Preguntas"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FAQs"
        Me.GroupBox1.ResumeLayout(False)
        Me.grpConsultas.ResumeLayout(False)
        CType(Me.grdConsultas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
