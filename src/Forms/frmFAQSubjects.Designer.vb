Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFAQSubjects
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
    Friend WithEvents txtNewSubject As System.Windows.Forms.TextBox
    Friend WithEvents btnSaveNewSubject As System.Windows.Forms.Button
    Friend WithEvents btnCancelNewSubject As System.Windows.Forms.Button
    Friend WithEvents txtEditSubject As System.Windows.Forms.TextBox
    Friend WithEvents lstSubjects As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnSave = New System.Windows.Forms.Button
        Me.txtNewSubject = New System.Windows.Forms.TextBox
        Me.btnSaveNewSubject = New System.Windows.Forms.Button
        Me.btnCancelNewSubject = New System.Windows.Forms.Button
        Me.txtEditSubject = New System.Windows.Forms.TextBox
        Me.lstSubjects = New System.Windows.Forms.ListBox
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.txtNewSubject)
        Me.GroupBox1.Controls.Add(Me.btnSaveNewSubject)
        Me.GroupBox1.Controls.Add(Me.btnCancelNewSubject)
        Me.GroupBox1.Controls.Add(Me.txtEditSubject)
        Me.GroupBox1.Controls.Add(Me.lstSubjects)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(584, 374)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Control de Asuntos"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnCancel)
        Me.GroupBox2.Controls.Add(Me.btnSave)
        Me.GroupBox2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.GroupBox2.Location = New System.Drawing.Point(354, 324)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(200, 44)
        Me.GroupBox2.TabIndex = 5
        Me.GroupBox2.TabStop = False
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(104, 12)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(88, 24)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Salir"
        '
        'btnSave
        '
        Me.btnSave.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSave.Location = New System.Drawing.Point(8, 12)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(88, 24)
        Me.btnSave.TabIndex = 0
        Me.btnSave.Text = "Guardar"
        '
        'txtNewSubject
        '
        Me.txtNewSubject.Location = New System.Drawing.Point(34, 293)
        Me.txtNewSubject.MaxLength = 30
        Me.txtNewSubject.Name = "txtNewSubject"
        Me.txtNewSubject.Size = New System.Drawing.Size(438, 20)
        Me.txtNewSubject.TabIndex = 3
        Me.txtNewSubject.Text = ""
        '
        'btnSaveNewSubject
        '
        Me.btnSaveNewSubject.Location = New System.Drawing.Point(476, 262)
        Me.btnSaveNewSubject.Name = "btnSaveNewSubject"
        Me.btnSaveNewSubject.TabIndex = 2
        Me.btnSaveNewSubject.Text = "Agregar"
        '
        'btnCancelNewSubject
        '
        Me.btnCancelNewSubject.Location = New System.Drawing.Point(476, 293)
        Me.btnCancelNewSubject.Name = "btnCancelNewSubject"
        Me.btnCancelNewSubject.TabIndex = 4
        Me.btnCancelNewSubject.Text = "Eliminar"
        '
        'txtEditSubject
        '
        Me.txtEditSubject.Location = New System.Drawing.Point(34, 261)
        Me.txtEditSubject.MaxLength = 30
        Me.txtEditSubject.Name = "txtEditSubject"
        Me.txtEditSubject.Size = New System.Drawing.Size(438, 20)
        Me.txtEditSubject.TabIndex = 1
        Me.txtEditSubject.Text = ""
        '
        'lstSubjects
        '
        Me.lstSubjects.Location = New System.Drawing.Point(34, 32)
        Me.lstSubjects.Name = "lstSubjects"
        Me.lstSubjects.Size = New System.Drawing.Size(516, 225)
        Me.lstSubjects.TabIndex = 0
        '
        'frmFAQSubjects
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(584, 374)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.Name = "frmFAQSubjects"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Admon. de Asuntos para el espacio Preguntas Preguntas y Respuestas"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
