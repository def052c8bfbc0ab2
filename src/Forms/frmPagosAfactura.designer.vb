Namespace Forms
Partial Class frmPagosAfactura
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents sbCuadreG As System.Windows.Forms.StatusBar
    Friend WithEvents sbPanelCuadreG As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbPanelStatusCuadreG As System.Windows.Forms.StatusBarPanel
    Friend WithEvents pnlSABI As System.Windows.Forms.Panel
    Friend WithEvents pnlFrameSABI As System.Windows.Forms.Panel
    Friend WithEvents pnlLineSABI As System.Windows.Forms.Panel
    Friend WithEvents lblTitleSABI As System.Windows.Forms.Label
    Friend WithEvents lblResultsSABI As System.Windows.Forms.Label
    Friend WithEvents grdListadoSABI As DevExpress.XtraGrid.GridControl
    Friend WithEvents grdView_listadoSABI As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents btnExcelSABI As System.Windows.Forms.Button
    Friend WithEvents btnRegresarSABI As System.Windows.Forms.Button

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.sbCuadreG = New System.Windows.Forms.StatusBar()
        Me.sbPanelCuadreG = New System.Windows.Forms.StatusBarPanel()
        Me.sbPanelStatusCuadreG = New System.Windows.Forms.StatusBarPanel()
        Me.pnlLineSABI = New System.Windows.Forms.Panel()
        Me.btnExcelSABI = New System.Windows.Forms.Button()
        Me.btnRegresarSABI = New System.Windows.Forms.Button()
        Me.pnlSABI = New System.Windows.Forms.Panel()
        Me.grdListadoSABI = New DevExpress.XtraGrid.GridControl()
        Me.grdView_listadoSABI = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.pnlFrameSABI = New System.Windows.Forms.Panel()
        Me.lblTitleSABI = New System.Windows.Forms.Label()
        Me.lblResultsSABI = New System.Windows.Forms.Label()
        CType(Me.sbPanelCuadreG, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbPanelStatusCuadreG, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlLineSABI.SuspendLayout()
        Me.pnlSABI.SuspendLayout()
        CType(Me.grdListadoSABI, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdView_listadoSABI, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFrameSABI.SuspendLayout()
        Me.SuspendLayout()
        '
        'sbCuadreG
        '
        Me.sbCuadreG.Font = New System.Drawing.Font(am.gs(1897497995), 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sbCuadreG.Location = New System.Drawing.Point(0, 413)
        Me.sbCuadreG.Name = am.gs(1897521208)
        Me.sbCuadreG.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbPanelCuadreG, Me.sbPanelStatusCuadreG})
        Me.sbCuadreG.ShowPanels = True
        Me.sbCuadreG.Size = New System.Drawing.Size(863, 24)
        Me.sbCuadreG.SizingGrip = False
        Me.sbCuadreG.TabIndex = 4
        Me.sbCuadreG.Text = am.gs(1897517797)
        '
        'sbPanelCuadreG
        '
        Me.sbPanelCuadreG.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbPanelCuadreG.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbPanelCuadreG.Name = am.gs(1897521404)
        Me.sbPanelCuadreG.Text = am.gs(1897521195)
        Me.sbPanelCuadreG.Width = 99
        '
        'sbPanelStatusCuadreG
        '
        Me.sbPanelStatusCuadreG.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbPanelStatusCuadreG.Name = am.gs(1897521387)
        Me.sbPanelStatusCuadreG.Text = am.gs(1897522837)
        Me.sbPanelStatusCuadreG.Width = 764
        '
        'pnlLineSABI
        '
        Me.pnlLineSABI.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlLineSABI.Controls.Add(Me.btnExcelSABI)
        Me.pnlLineSABI.Controls.Add(Me.btnRegresarSABI)
        Me.pnlLineSABI.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlLineSABI.Location = New System.Drawing.Point(0, 0)
        Me.pnlLineSABI.Name = am.gs(1897518073)
        Me.pnlLineSABI.Size = New System.Drawing.Size(863, 56)
        Me.pnlLineSABI.TabIndex = 5
        '
        'btnExcelSABI
        '
        Me.btnExcelSABI.Image = Global.LORVAVEX.EVRERA.My.Resources.Resources.Excel_Off
        Me.btnExcelSABI.Location = New System.Drawing.Point(77, 4)
        Me.btnExcelSABI.Name = am.gs(1897522105)
        Me.btnExcelSABI.Size = New System.Drawing.Size(75, 47)
        Me.btnExcelSABI.TabIndex = 1
        Me.btnExcelSABI.Text = am.gs(1897519086)
        Me.btnExcelSABI.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnExcelSABI.UseVisualStyleBackColor = True
        '
        'btnRegresarSABI
        '
        Me.btnRegresarSABI.Image = Global.LORVAVEX.EVRERA.My.Resources.Resources.Return_Off
        Me.btnRegresarSABI.Location = New System.Drawing.Point(3, 4)
        Me.btnRegresarSABI.Name = am.gs(1897522078)
        Me.btnRegresarSABI.Size = New System.Drawing.Size(75, 47)
        Me.btnRegresarSABI.TabIndex = 0
        Me.btnRegresarSABI.Text = am.gs(1897518606)
        Me.btnRegresarSABI.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnRegresarSABI.UseVisualStyleBackColor = True
        '
        'pnlSABI
        '
        Me.pnlSABI.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlSABI.Controls.Add(Me.grdListadoSABI)
        Me.pnlSABI.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSABI.Location = New System.Drawing.Point(0, 102)
        Me.pnlSABI.Name = am.gs(1897517786)
        Me.pnlSABI.Size = New System.Drawing.Size(863, 311)
        Me.pnlSABI.TabIndex = 6
        '
        'grdListadoSABI
        '
        Me.grdListadoSABI.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdListadoSABI.Location = New System.Drawing.Point(0, 0)
        Me.grdListadoSABI.MainView = Me.grdView_listadoSABI
        Me.grdListadoSABI.Name = am.gs(1897522846)
        Me.grdListadoSABI.Size = New System.Drawing.Size(859, 307)
        Me.grdListadoSABI.TabIndex = 0
        Me.grdListadoSABI.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.grdView_listadoSABI})
        '
        'grdView_listadoSABI
        '
        Me.grdView_listadoSABI.GridControl = Me.grdListadoSABI
        Me.grdView_listadoSABI.Name = am.gs(1897522864)
        Me.grdView_listadoSABI.OptionsView.ShowFooter = True
        '
        'pnlFrameSABI
        '
        Me.pnlFrameSABI.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlFrameSABI.Controls.Add(Me.lblTitleSABI)
        Me.pnlFrameSABI.Controls.Add(Me.lblResultsSABI)
        Me.pnlFrameSABI.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlFrameSABI.Location = New System.Drawing.Point(0, 56)
        Me.pnlFrameSABI.Name = am.gs(1897522849)
        Me.pnlFrameSABI.Size = New System.Drawing.Size(863, 46)
        Me.pnlFrameSABI.TabIndex = 0
        '
        'lblTitleSABI
        '
        Me.lblTitleSABI.AutoSize = True
        Me.lblTitleSABI.Font = New System.Drawing.Font(am.gs(1897511913), 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitleSABI.Location = New System.Drawing.Point(10, 5)
        Me.lblTitleSABI.Name = am.gs(1897522860)
        Me.lblTitleSABI.Size = New System.Drawing.Size(250, 17)
        Me.lblTitleSABI.TabIndex = 13
        Me.lblTitleSABI.Text = am.gs(1897522910)
        '
        'lblResultsSABI
        '
        Me.lblResultsSABI.AutoSize = True
        Me.lblResultsSABI.Font = New System.Drawing.Font(am.gs(1897511913), 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblResultsSABI.Location = New System.Drawing.Point(10, 22)
        Me.lblResultsSABI.Name = am.gs(1897522919)
        Me.lblResultsSABI.Size = New System.Drawing.Size(157, 17)
        Me.lblResultsSABI.TabIndex = 14
        Me.lblResultsSABI.Text = am.gs(1897404696)
        '
        'frmPagosAfactura
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(863, 437)
        Me.Controls.Add(Me.pnlSABI)
        Me.Controls.Add(Me.pnlFrameSABI)
        Me.Controls.Add(Me.pnlLineSABI)
        Me.Controls.Add(Me.sbCuadreG)
        Me.Font = New System.Drawing.Font(am.gs(1897497995), 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = am.gs(1897404725)
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = am.gs(1897518169)
        CType(Me.sbPanelCuadreG, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbPanelStatusCuadreG, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlLineSABI.ResumeLayout(False)
        Me.pnlSABI.ResumeLayout(False)
        CType(Me.grdListadoSABI, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdView_listadoSABI, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFrameSABI.ResumeLayout(False)
        Me.pnlFrameSABI.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
