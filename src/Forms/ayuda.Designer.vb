Namespace Forms
Partial Class ayuda
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents grpBotones As System.Windows.Forms.GroupBox
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents grdAyuda As LORVAVEX.EVRERA.Components.customGrid_
    Friend WithEvents btnSeleccionar As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.grpBotones = New System.Windows.Forms.GroupBox
        Me.btnCancelar = New System.Windows.Forms.Button
        Me.btnSeleccionar = New System.Windows.Forms.Button
        Me.grdAyuda = New LORVAVEX.EVRERA.Components.customGrid_
        Me.grpBotones.SuspendLayout()
        CType(Me.grdAyuda, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grpBotones
        '
        Me.grpBotones.Controls.Add(Me.btnCancelar)
        Me.grpBotones.Controls.Add(Me.btnSeleccionar)
        Me.grpBotones.Location = New System.Drawing.Point(168, 216)
        Me.grpBotones.Name = "grpBotones"
        Me.grpBotones.Size = New System.Drawing.Size(216, 48)
        Me.grpBotones.TabIndex = 1
        Me.grpBotones.TabStop = False
        '
        'btnCancelar
        '
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Location = New System.Drawing.Point(112, 16)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(96, 24)
        Me.btnCancelar.TabIndex = 1
        Me.btnCancelar.Text = "Cancelar"
        '
        'btnSeleccionar
        '
        Me.btnSeleccionar.Location = New System.Drawing.Point(8, 16)
        Me.btnSeleccionar.Name = "btnSeleccionar"
        Me.btnSeleccionar.Size = New System.Drawing.Size(96, 24)
        Me.btnSeleccionar.TabIndex = 0
        Me.btnSeleccionar.Text = "Seleccionar"
        '
        'grdAyuda
        '
        Me.grdAyuda.AllowNavigation = False
        Me.grdAyuda.CaptionVisible = False
        Me.grdAyuda.DataMember = ""
        Me.grdAyuda.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grdAyuda.GridLineStyle = System.Windows.Forms.DataGridLineStyle.None
        Me.grdAyuda.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.grdAyuda.Location = New System.Drawing.Point(18, 16)
        Me.grdAyuda.Name = "grdAyuda"
        Me.grdAyuda.ReadOnly = True
        Me.grdAyuda.RowHeadersVisible = False
        Me.grdAyuda.SelectionBackColor = System.Drawing.Color.IndianRed
        Me.grdAyuda.Size = New System.Drawing.Size(366, 200)
        Me.grdAyuda.TabIndex = 0
        '
        'ayuda
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(394, 272)
        Me.Controls.Add(Me.grdAyuda)
        Me.Controls.Add(Me.grpBotones)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ayuda"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Ayuda de Selección"
        Me.grpBotones.ResumeLayout(False)
        CType(Me.grdAyuda, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
