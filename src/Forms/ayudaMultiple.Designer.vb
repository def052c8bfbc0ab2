Namespace Forms
Partial Class ayudaMultiple
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents clbLista As CheckedListBox
    Friend WithEvents btnAceptar As Button
    Friend WithEvents btnRegresar As Button
    Friend WithEvents pnlBotones As Panel
    Friend WithEvents btnCancelar As Button
    Friend WithEvents btnSeleccionar As Button

    'Control para liberación de recursos
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.btnRegresar = New System.Windows.Forms.Button()
        Me.clbLista = New System.Windows.Forms.CheckedListBox()
        Me.pnlBotones = New System.Windows.Forms.Panel()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnSeleccionar = New System.Windows.Forms.Button()
        Me.pnlBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnAceptar
        '
        Me.btnAceptar.Location = New System.Drawing.Point(8, 8)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(88, 24)
        Me.btnAceptar.TabIndex = 1
        Me.btnAceptar.Text = "Aceptar"
        '
        'btnRegresar
        '
        Me.btnRegresar.Location = New System.Drawing.Point(104, 8)
        Me.btnRegresar.Name = "btnRegresar"
        Me.btnRegresar.Size = New System.Drawing.Size(88, 24)
        Me.btnRegresar.TabIndex = 2
        Me.btnRegresar.Text = "Cancelar"
        '
        'clbLista
        '
        Me.clbLista.CheckOnClick = True
        Me.clbLista.Location = New System.Drawing.Point(8, 8)
        Me.clbLista.Name = "clbLista"
        Me.clbLista.Size = New System.Drawing.Size(272, 228)
        Me.clbLista.TabIndex = 3
        '
        'pnlBotones
        '
        Me.pnlBotones.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBotones.Controls.Add(Me.btnAceptar)
        Me.pnlBotones.Controls.Add(Me.btnRegresar)
        Me.pnlBotones.Location = New System.Drawing.Point(80, 269)
        Me.pnlBotones.Name = "pnlBotones"
        Me.pnlBotones.Size = New System.Drawing.Size(200, 40)
        Me.pnlBotones.TabIndex = 4
        '
        'btnCancelar
        '
        Me.btnCancelar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancelar.Location = New System.Drawing.Point(8, 237)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(136, 24)
        Me.btnCancelar.TabIndex = 5
        Me.btnCancelar.Text = "Desmarcar todo"
        '
        'btnSeleccionar
        '
        Me.btnSeleccionar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSeleccionar.Location = New System.Drawing.Point(144, 237)
        Me.btnSeleccionar.Name = "btnSeleccionar"
        Me.btnSeleccionar.Size = New System.Drawing.Size(136, 24)
        Me.btnSeleccionar.TabIndex = 6
        Me.btnSeleccionar.Text = "Marcar todo"
        '
        'ayudaMultiple
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(288, 318)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnSeleccionar)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.pnlBotones)
        Me.Controls.Add(Me.clbLista)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ayudaMultiple"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Servicios Médicos"
        Me.pnlBotones.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
