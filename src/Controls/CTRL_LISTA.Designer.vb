Namespace Controls
Partial Class CTRL_LISTA
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents btnrec55 As System.Windows.Forms.Button
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents GridPagos As LORVAVEX.EVRERA.Components.customGrid_
    Friend WithEvents PagosTableStyle As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents NoPagoColumnTextBox As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents LugarColumnTextBox As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents FechaColumnTextBox As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents IdProveedor As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents btnnew256 As System.Windows.Forms.Button
    Friend WithEvents MontoColumnTextBox As System.Windows.Forms.DataGridTextBoxColumn
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.btnrec55 = New System.Windows.Forms.Button
        Me.btnnew256 = New System.Windows.Forms.Button
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.GridPagos = New LORVAVEX.EVRERA.Components.customGrid_
        Me.PagosTableStyle = New System.Windows.Forms.DataGridTableStyle
        Me.NoPagoColumnTextBox = New System.Windows.Forms.DataGridTextBoxColumn
        Me.LugarColumnTextBox = New System.Windows.Forms.DataGridTextBoxColumn
        Me.MontoColumnTextBox = New System.Windows.Forms.DataGridTextBoxColumn
        Me.FechaColumnTextBox = New System.Windows.Forms.DataGridTextBoxColumn
        Me.IdProveedor = New System.Windows.Forms.DataGridTextBoxColumn
        Me.Panel1.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel5.SuspendLayout()
        CType(Me.GridPagos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Panel4)
        Me.Panel1.Controls.Add(Me.Panel5)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(640, 272)
        Me.Panel1.TabIndex = 0
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.btnrec55)
        Me.Panel4.Controls.Add(Me.btnnew256)
        Me.Panel4.Location = New System.Drawing.Point(448, 232)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(192, 40)
        Me.Panel4.TabIndex = 4
        '
        'btnrec55
        '
        Me.btnrec55.Location = New System.Drawing.Point(96, 7)
        Me.btnrec55.Name = "btnrec55"
        Me.btnrec55.Size = New System.Drawing.Size(88, 24)
        Me.btnrec55.TabIndex = 22
        Me.btnrec55.Text = "C&onfirmar"
        '
        'btnnew256
        '
        Me.btnnew256.Location = New System.Drawing.Point(7, 7)
        Me.btnnew256.Name = "btnnew256"
        Me.btnnew256.Size = New System.Drawing.Size(89, 24)
        Me.btnnew256.TabIndex = 17
        Me.btnnew256.Text = "&Regresar"
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add(Me.GridPagos)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel5.Location = New System.Drawing.Point(0, 0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(640, 224)
        Me.Panel5.TabIndex = 3
        '
        'GridPagos
        '
        Me.GridPagos.CaptionVisible = False
        Me.GridPagos.DataMember = ""
        Me.GridPagos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.GridPagos.Location = New System.Drawing.Point(8, 8)
        Me.GridPagos.Name = "GridPagos"
        Me.GridPagos.RowHeadersVisible = False
        Me.GridPagos.Size = New System.Drawing.Size(624, 208)
        Me.GridPagos.TabIndex = 0
        Me.GridPagos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.PagosTableStyle})
        '
        'PagosTableStyle
        '
        Me.PagosTableStyle.DataGrid = Me.GridPagos
        Me.PagosTableStyle.GridColumnStyles.AddRange(New System.Windows.Forms.DataGridColumnStyle() {Me.NoPagoColumnTextBox, Me.LugarColumnTextBox, Me.MontoColumnTextBox, Me.FechaColumnTextBox, Me.IdProveedor})
        Me.PagosTableStyle.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.PagosTableStyle.MappingName = ""
        Me.PagosTableStyle.ReadOnly = True
        Me.PagosTableStyle.RowHeadersVisible = False
        '
        'NoPagoColumnTextBox
        '
        Me.NoPagoColumnTextBox.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.NoPagoColumnTextBox.Format = "#"
        Me.NoPagoColumnTextBox.FormatInfo = Nothing
        Me.NoPagoColumnTextBox.HeaderText = "Num. Pago"
        Me.NoPagoColumnTextBox.MappingName = "nopago"
        Me.NoPagoColumnTextBox.NullText = ""
        Me.NoPagoColumnTextBox.Width = 75
        '
        'LugarColumnTextBox
        '
        Me.LugarColumnTextBox.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.LugarColumnTextBox.Format = ""
        Me.LugarColumnTextBox.FormatInfo = Nothing
        Me.LugarColumnTextBox.HeaderText = "Lugar"
        Me.LugarColumnTextBox.MappingName = "lugar"
        Me.LugarColumnTextBox.NullText = ""
        Me.LugarColumnTextBox.Width = 75
        '
        'MontoColumnTextBox
        '
        Me.MontoColumnTextBox.Format = ""
        Me.MontoColumnTextBox.FormatInfo = Nothing
        Me.MontoColumnTextBox.HeaderText = "Monto"
        Me.MontoColumnTextBox.MappingName = "monto"
        Me.MontoColumnTextBox.Width = 75
        '
        'FechaColumnTextBox
        '
        Me.FechaColumnTextBox.Format = ""
        Me.FechaColumnTextBox.FormatInfo = Nothing
        Me.FechaColumnTextBox.HeaderText = "Fecha Pago"
        Me.FechaColumnTextBox.MappingName = "fecha"
        Me.FechaColumnTextBox.NullText = ""
        Me.FechaColumnTextBox.Width = 75
        '
        'IdProveedor
        '
        Me.IdProveedor.Format = ""
        Me.IdProveedor.FormatInfo = Nothing
        Me.IdProveedor.HeaderText = "Proveedor"
        Me.IdProveedor.MappingName = "descorta"
        Me.IdProveedor.NullText = ""
        Me.IdProveedor.Width = 395
        '
        'CTRL_LISTA
        '
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "CTRL_LISTA"
        Me.Size = New System.Drawing.Size(640, 272)
        Me.Panel1.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        CType(Me.GridPagos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
