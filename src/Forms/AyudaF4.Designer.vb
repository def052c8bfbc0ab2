Namespace Forms
Partial Class AyudaF4
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    Friend WithEvents tbFiltro As System.Windows.Forms.TextBox
    Friend WithEvents lblFiltro As System.Windows.Forms.Label
    Friend WithEvents gbOperaciones As System.Windows.Forms.GroupBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents dgAyuda As LORVAVEX.EVRERA.Components.DataGridEnterEvent

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.tbFiltro = New System.Windows.Forms.TextBox()
        Me.lblFiltro = New System.Windows.Forms.Label()
        Me.gbOperaciones = New System.Windows.Forms.GroupBox()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.dgAyuda = New LORVAVEX.EVRERA.Components.DataGridEnterEvent()
        Me.gbOperaciones.SuspendLayout()
        CType(Me.dgAyuda, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tbFiltro
        '
        Me.tbFiltro.Location = New System.Drawing.Point(8, 24)
        Me.tbFiltro.Name = "tbFiltro"
        Me.tbFiltro.Size = New System.Drawing.Size(120, 20)
        Me.tbFiltro.TabIndex = 0
        Me.tbFiltro.Text = String.Empty
        '
        'lblFiltro
        '
        Me.lblFiltro.Location = New System.Drawing.Point(8, 8)
        Me.lblFiltro.Name = "lblFiltro"
        Me.lblFiltro.Size = New System.Drawing.Size(72, 16)
        Me.lblFiltro.TabIndex = 1
        Me.lblFiltro.Text = "Filtro"
        '
        'gbOperaciones
        '
        Me.gbOperaciones.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbOperaciones.Controls.Add(Me.btnCancelar)
        Me.gbOperaciones.Controls.Add(Me.btnOK)
        Me.gbOperaciones.Location = New System.Drawing.Point(8, 288)
        Me.gbOperaciones.Name = "gbOperaciones"
        Me.gbOperaciones.Size = New System.Drawing.Size(299, 45)
        Me.gbOperaciones.TabIndex = 2
        Me.gbOperaciones.TabStop = False
        '
        'btnCancelar
        '
        Me.btnCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancelar.Location = New System.Drawing.Point(227, 16)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(64, 24)
        Me.btnCancelar.TabIndex = 1
        Me.btnCancelar.Text = "&Cancelar"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(163, 16)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(64, 24)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "&OK"
        '
        'dgAyuda
        '
        Me.dgAyuda.AlternatingBackColor = System.Drawing.Color.GhostWhite
        Me.dgAyuda.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgAyuda.BackColor = System.Drawing.Color.GhostWhite
        Me.dgAyuda.BackgroundColor = System.Drawing.Color.Lavender
        Me.dgAyuda.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgAyuda.CaptionBackColor = System.Drawing.Color.RoyalBlue
        Me.dgAyuda.CaptionForeColor = System.Drawing.Color.White
        Me.dgAyuda.CaptionVisible = False
        Me.dgAyuda.DataMember = ""
        Me.dgAyuda.FlatMode = True
        Me.dgAyuda.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.dgAyuda.ForeColor = System.Drawing.Color.MidnightBlue
        Me.dgAyuda.GridLineColor = System.Drawing.Color.RoyalBlue
        Me.dgAyuda.HeaderBackColor = System.Drawing.Color.MidnightBlue
        Me.dgAyuda.HeaderFont = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.dgAyuda.HeaderForeColor = System.Drawing.Color.Lavender
        Me.dgAyuda.LinkColor = System.Drawing.Color.Teal
        Me.dgAyuda.Location = New System.Drawing.Point(8, 56)
        Me.dgAyuda.Name = "dgAyuda"
        Me.dgAyuda.ParentRowsBackColor = System.Drawing.Color.Lavender
        Me.dgAyuda.ParentRowsForeColor = System.Drawing.Color.MidnightBlue
        Me.dgAyuda.ReadOnly = True
        Me.dgAyuda.SelectionBackColor = System.Drawing.Color.Teal
        Me.dgAyuda.SelectionForeColor = System.Drawing.Color.PaleGreen
        Me.dgAyuda.Size = New System.Drawing.Size(296, 224)
        Me.dgAyuda.TabIndex = 1
        '
        'AyudaF4
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(312, 336)
        Me.Controls.Add(Me.dgAyuda)
        Me.Controls.Add(Me.gbOperaciones)
        Me.Controls.Add(Me.lblFiltro)
        Me.Controls.Add(Me.tbFiltro)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AyudaF4"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "AyudaF4"
        Me.gbOperaciones.ResumeLayout(False)
        CType(Me.dgAyuda, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
