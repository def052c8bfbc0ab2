Namespace Forms
    Partial Class Nota
        Inherits System.Windows.Forms.Form

        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private components As System.ComponentModel.IContainer
        Friend WithEvents btn_cancel As System.Windows.Forms.Button
        Friend WithEvents tb_nota As System.Windows.Forms.TextBox
        Friend WithEvents btn_ok As System.Windows.Forms.Button

        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            Me.btn_cancel = New System.Windows.Forms.Button
            Me.tb_nota = New System.Windows.Forms.TextBox
            Me.btn_ok = New System.Windows.Forms.Button
            Me.SuspendLayout()
            '
            'btn_cancel
            '
            Me.btn_cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btn_cancel.Font = New System.Drawing.Font(am.gs(1897497995), 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.btn_cancel.Location = New System.Drawing.Point(104, 128)
            Me.btn_cancel.Name = am.gs(1897517769)
            Me.btn_cancel.Size = New System.Drawing.Size(88, 24)
            Me.btn_cancel.TabIndex = 2
            Me.btn_cancel.Text = am.gs(1897517814)
            '
            'tb_nota
            '
            Me.tb_nota.BackColor = System.Drawing.Color.LightGoldenrodYellow
            Me.tb_nota.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.tb_nota.Dock = System.Windows.Forms.DockStyle.Top
            Me.tb_nota.Font = New System.Drawing.Font(am.gs(1897518902), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.tb_nota.Location = New System.Drawing.Point(0, 0)
            Me.tb_nota.MaxLength = 600
            Me.tb_nota.Multiline = True
            Me.tb_nota.Name = am.gs(1897528119)
            Me.tb_nota.Size = New System.Drawing.Size(258, 104)
            Me.tb_nota.TabIndex = 1
            Me.tb_nota.Text = am.gs(1897528101)
            '
            'btn_ok
            '
            Me.btn_ok.Font = New System.Drawing.Font(am.gs(1897497995), 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.btn_ok.Location = New System.Drawing.Point(8, 128)
            Me.btn_ok.Name = am.gs(1897497565)
            Me.btn_ok.Size = New System.Drawing.Size(88, 24)
            Me.btn_ok.TabIndex = 3
            Me.btn_ok.Text = am.gs(1897497549)
            '
            'Nota
            '
            Me.AcceptButton = Me.btn_ok
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.BackColor = System.Drawing.Color.LightGoldenrodYellow
            Me.CancelButton = Me.btn_cancel
            Me.ClientSize = New System.Drawing.Size(258, 104)
            Me.Controls.Add(Me.btn_ok)
            Me.Controls.Add(Me.tb_nota)
            Me.Controls.Add(Me.btn_cancel)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
            Me.Name = am.gs(1897528153)
            Me.Text = am.gs(1897528153)
            Me.TopMost = True
            Me.ResumeLayout(False)

        End Sub
    End Class
End Namespace
