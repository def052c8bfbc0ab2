Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Calculadora
    Inherits System.Windows.Forms.Form

    'La clase Form reemplaza al método Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents Resultado As System.Windows.Forms.TextBox
    Friend WithEvents Boton7 As System.Windows.Forms.Button
    Friend WithEvents Boton8 As System.Windows.Forms.Button
    Friend WithEvents Boton9 As System.Windows.Forms.Button
    Friend WithEvents Boton4 As System.Windows.Forms.Button
    Friend WithEvents Boton5 As System.Windows.Forms.Button
    Friend WithEvents Boton6 As System.Windows.Forms.Button
    Friend WithEvents Boton1 As System.Windows.Forms.Button
    Friend WithEvents Boton2 As System.Windows.Forms.Button
    Friend WithEvents Boton3 As System.Windows.Forms.Button
    Friend WithEvents Boton0 As System.Windows.Forms.Button
    Friend WithEvents BotonPunto As System.Windows.Forms.Button
    Friend WithEvents BotonIgual As System.Windows.Forms.Button
    Friend WithEvents BotonBorrar As System.Windows.Forms.Button
    Friend WithEvents BotonDiv As System.Windows.Forms.Button
    Friend WithEvents BotonMult As System.Windows.Forms.Button
    Friend WithEvents BotonResta As System.Windows.Forms.Button
    Friend WithEvents BotonSuma As System.Windows.Forms.Button
    Friend WithEvents BotonRaiz As System.Windows.Forms.Button
    Friend WithEvents BotonCambiaSigno As System.Windows.Forms.Button
    Friend WithEvents BotonInverso As System.Windows.Forms.Button
    Friend WithEvents BotonM As System.Windows.Forms.Button
    Friend WithEvents BotonMc As System.Windows.Forms.Button
    Friend WithEvents BotonMr As System.Windows.Forms.Button
    Friend WithEvents BotonMs As System.Windows.Forms.Button
    Friend WithEvents BotonLog As System.Windows.Forms.Button
    Friend WithEvents BotonC As System.Windows.Forms.Button
    Friend WithEvents BotonCi As System.Windows.Forms.Button
    Friend WithEvents ButtonAceptar As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Calculadora))
        Me.Resultado = New System.Windows.Forms.TextBox()
        Me.Boton7 = New System.Windows.Forms.Button()
        Me.Boton8 = New System.Windows.Forms.Button()
        Me.Boton9 = New System.Windows.Forms.Button()
        Me.Boton4 = New System.Windows.Forms.Button()
        Me.Boton5 = New System.Windows.Forms.Button()
        Me.Boton6 = New System.Windows.Forms.Button()
        Me.Boton1 = New System.Windows.Forms.Button()
        Me.Boton2 = New System.Windows.Forms.Button()
        Me.Boton3 = New System.Windows.Forms.Button()
        Me.Boton0 = New System.Windows.Forms.Button()
        Me.BotonBorrar = New System.Windows.Forms.Button()
        Me.BotonIgual = New System.Windows.Forms.Button()
        Me.BotonSuma = New System.Windows.Forms.Button()
        Me.BotonResta = New System.Windows.Forms.Button()
        Me.BotonMult = New System.Windows.Forms.Button()
        Me.BotonDiv = New System.Windows.Forms.Button()
        Me.BotonPunto = New System.Windows.Forms.Button()
        Me.BotonCambiaSigno = New System.Windows.Forms.Button()
        Me.BotonRaiz = New System.Windows.Forms.Button()
        Me.BotonInverso = New System.Windows.Forms.Button()
        Me.BotonLog = New System.Windows.Forms.Button()
        Me.BotonCi = New System.Windows.Forms.Button()
        Me.BotonC = New System.Windows.Forms.Button()
        Me.BotonM = New System.Windows.Forms.Button()
        Me.BotonMc = New System.Windows.Forms.Button()
        Me.BotonMs = New System.Windows.Forms.Button()
        Me.BotonMr = New System.Windows.Forms.Button()
        Me.ButtonAceptar = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Resultado
        '
        Me.Resultado.BackColor = System.Drawing.Color.White
        Me.Resultado.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Resultado.Font = New System.Drawing.Font(am.gs(1897497995), 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Resultado.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Resultado.Location = New System.Drawing.Point(8, 16)
        Me.Resultado.MaxLength = 25
        Me.Resultado.Name = am.gs(1897515287)
        Me.Resultado.Size = New System.Drawing.Size(232, 22)
        Me.Resultado.TabIndex = 0
        Me.Resultado.Text = ""
        Me.Resultado.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Boton7
        '
        Me.Boton7.Font = New System.Drawing.Font(am.gs(1897511913), 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Boton7.ForeColor = System.Drawing.Color.Navy
        Me.Boton7.Location = New System.Drawing.Point(48, 96)
        Me.Boton7.Name = am.gs(1897515270)
        Me.Boton7.Size = New System.Drawing.Size(32, 32)
        Me.Boton7.TabIndex = 1
        Me.Boton7.Text = am.gs(1897515315)
        '
        'Boton8
        '
        Me.Boton8.Font = New System.Drawing.Font(am.gs(1897511913), 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Boton8.ForeColor = System.Drawing.Color.Navy
        Me.Boton8.Location = New System.Drawing.Point(48, 216)
        Me.Boton8.Name = am.gs(1897515323)
        Me.Boton8.Size = New System.Drawing.Size(32, 32)
        Me.Boton8.TabIndex = 2
        Me.Boton8.Text = am.gs(1897470417)
        '
        'Boton9
        '
        Me.Boton9.Font = New System.Drawing.Font(am.gs(1897511913), 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Boton9.ForeColor = System.Drawing.Color.Navy
        Me.Boton9.Location = New System.Drawing.Point(128, 176)
        Me.Boton9.Name = am.gs(1897515300)
        Me.Boton9.Size = New System.Drawing.Size(32, 32)
        Me.Boton9.TabIndex = 3
        Me.Boton9.Text = am.gs(1897499256)
        '
        'Boton4
        '
        Me.Boton4.Font = New System.Drawing.Font(am.gs(1897511913), 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Boton4.ForeColor = System.Drawing.Color.Navy
        Me.Boton4.Location = New System.Drawing.Point(88, 176)
        Me.Boton4.Name = am.gs(1897515345)
        Me.Boton4.Size = New System.Drawing.Size(32, 32)
        Me.Boton4.TabIndex = 4
        Me.Boton4.Text = am.gs(1897499248)
        '
        'Boton5
        '
        Me.Boton5.Font = New System.Drawing.Font(am.gs(1897511913), 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Boton5.ForeColor = System.Drawing.Color.Navy
        Me.Boton5.Location = New System.Drawing.Point(48, 176)
        Me.Boton5.Name = am.gs(1897515354)
        Me.Boton5.Size = New System.Drawing.Size(32, 32)
        Me.Boton5.TabIndex = 5
        Me.Boton5.Text = am.gs(1897472173)
        '
        'Boton6
        '
        Me.Boton6.Font = New System.Drawing.Font(am.gs(1897511913), 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Boton6.ForeColor = System.Drawing.Color.Navy
        Me.Boton6.Location = New System.Drawing.Point(128, 136)
        Me.Boton6.Name = am.gs(1897515335)
        Me.Boton6.Size = New System.Drawing.Size(32, 32)
        Me.Boton6.TabIndex = 6
        Me.Boton6.Text = am.gs(1897515376)
        '
        'Boton1
        '
        Me.Boton1.Font = New System.Drawing.Font(am.gs(1897511913), 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Boton1.ForeColor = System.Drawing.Color.Navy
        Me.Boton1.Location = New System.Drawing.Point(88, 136)
        Me.Boton1.Name = am.gs(1897515384)
        Me.Boton1.Size = New System.Drawing.Size(32, 32)
        Me.Boton1.TabIndex = 7
        Me.Boton1.Text = am.gs(1897515365)
        '
        'Boton2
        '
        Me.Boton2.Font = New System.Drawing.Font(am.gs(1897511913), 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Boton2.ForeColor = System.Drawing.Color.Navy
        Me.Boton2.Location = New System.Drawing.Point(48, 136)
        Me.Boton2.Name = am.gs(1897515373)
        Me.Boton2.Size = New System.Drawing.Size(32, 32)
        Me.Boton2.TabIndex = 8
        Me.Boton2.Text = am.gs(1897499232)
        '
        'Boton3
        '
        Me.Boton3.Font = New System.Drawing.Font(am.gs(1897511913), 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Boton3.ForeColor = System.Drawing.Color.Navy
        Me.Boton3.Location = New System.Drawing.Point(128, 96)
        Me.Boton3.Name = am.gs(1897515414)
        Me.Boton3.Size = New System.Drawing.Size(32, 32)
        Me.Boton3.TabIndex = 9
        Me.Boton3.Text = am.gs(1897515395)
        '
        'Boton0
        '
        Me.Boton0.Font = New System.Drawing.Font(am.gs(1897511913), 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Boton0.ForeColor = System.Drawing.Color.Navy
        Me.Boton0.Location = New System.Drawing.Point(88, 96)
        Me.Boton0.Name = am.gs(1897515403)
        Me.Boton0.Size = New System.Drawing.Size(32, 32)
        Me.Boton0.TabIndex = 10
        Me.Boton0.Text = am.gs(1897515444)
        '
        'BotonBorrar
        '
        Me.BotonBorrar.BackColor = System.Drawing.SystemColors.Control
        Me.BotonBorrar.Font = New System.Drawing.Font(am.gs(1897511913), 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BotonBorrar.ForeColor = System.Drawing.Color.DarkRed
        Me.BotonBorrar.Location = New System.Drawing.Point(168, 56)
        Me.BotonBorrar.Name = am.gs(1897515452)
        Me.BotonBorrar.Size = New System.Drawing.Size(72, 32)
        Me.BotonBorrar.TabIndex = 11
        Me.BotonBorrar.Text = am.gs(1897515437)
        '
        'BotonIgual
        '
        Me.BotonIgual.BackColor = System.Drawing.SystemColors.Control
        Me.BotonIgual.Font = New System.Drawing.Font(am.gs(1897511913), 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BotonIgual.ForeColor = System.Drawing.Color.DarkRed
        Me.BotonIgual.Location = New System.Drawing.Point(208, 216)
        Me.BotonIgual.Name = am.gs(1897515476)
        Me.BotonIgual.Size = New System.Drawing.Size(32, 32)
        Me.BotonIgual.TabIndex = 12
        Me.BotonIgual.Text = am.gs(1897465355)
        '
        'BotonSuma
        '
        Me.BotonSuma.BackColor = System.Drawing.SystemColors.Control
        Me.BotonSuma.Font = New System.Drawing.Font(am.gs(1897511913), 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BotonSuma.ForeColor = System.Drawing.Color.DarkRed
        Me.BotonSuma.Location = New System.Drawing.Point(168, 216)
        Me.BotonSuma.Name = am.gs(1897515461)
        Me.BotonSuma.Size = New System.Drawing.Size(32, 32)
        Me.BotonSuma.TabIndex = 13
        Me.BotonSuma.Text = am.gs(1897499618)
        '
        'BotonResta
        '
        Me.BotonResta.BackColor = System.Drawing.SystemColors.Control
        Me.BotonResta.Font = New System.Drawing.Font(am.gs(1897511913), 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BotonResta.ForeColor = System.Drawing.Color.DarkRed
        Me.BotonResta.Location = New System.Drawing.Point(168, 176)
        Me.BotonResta.Name = am.gs(1897515507)
        Me.BotonResta.Size = New System.Drawing.Size(32, 32)
        Me.BotonResta.TabIndex = 14
        Me.BotonResta.Text = am.gs(1897515488)
        '
        'BotonMult
        '
        Me.BotonMult.BackColor = System.Drawing.SystemColors.Control
        Me.BotonMult.Font = New System.Drawing.Font(am.gs(1897511913), 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BotonMult.ForeColor = System.Drawing.Color.DarkRed
        Me.BotonMult.Location = New System.Drawing.Point(168, 136)
        Me.BotonMult.Name = am.gs(1897515496)
        Me.BotonMult.Size = New System.Drawing.Size(32, 32)
        Me.BotonMult.TabIndex = 15
        Me.BotonMult.Text = am.gs(1897474275)
        '
        'BotonDiv
        '
        Me.BotonDiv.BackColor = System.Drawing.SystemColors.Control
        Me.BotonDiv.Font = New System.Drawing.Font(am.gs(1897511913), 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BotonDiv.ForeColor = System.Drawing.Color.DarkRed
        Me.BotonDiv.Location = New System.Drawing.Point(168, 96)
        Me.BotonDiv.Name = am.gs(1897515033)
        Me.BotonDiv.Size = New System.Drawing.Size(32, 32)
        Me.BotonDiv.TabIndex = 16
        Me.BotonDiv.Text = am.gs(1897476347)
        '
        'BotonPunto
        '
        Me.BotonPunto.Font = New System.Drawing.Font(am.gs(1897511913), 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BotonPunto.ForeColor = System.Drawing.Color.Navy
        Me.BotonPunto.Location = New System.Drawing.Point(128, 216)
        Me.BotonPunto.Name = am.gs(1897515012)
        Me.BotonPunto.Size = New System.Drawing.Size(32, 32)
        Me.BotonPunto.TabIndex = 17
        Me.BotonPunto.Text = am.gs(1897465553)
        '
        'BotonCambiaSigno
        '
        Me.BotonCambiaSigno.Font = New System.Drawing.Font(am.gs(1897511913), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BotonCambiaSigno.ForeColor = System.Drawing.Color.Navy
        Me.BotonCambiaSigno.Location = New System.Drawing.Point(88, 216)
        Me.BotonCambiaSigno.Name = am.gs(1897515061)
        Me.BotonCambiaSigno.Size = New System.Drawing.Size(32, 32)
        Me.BotonCambiaSigno.TabIndex = 18
        Me.BotonCambiaSigno.Text = am.gs(1897515047)
        '
        'BotonRaiz
        '
        Me.BotonRaiz.Font = New System.Drawing.Font(am.gs(1897511913), 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BotonRaiz.ForeColor = System.Drawing.Color.Navy
        Me.BotonRaiz.Location = New System.Drawing.Point(208, 96)
        Me.BotonRaiz.Name = am.gs(1897515089)
        Me.BotonRaiz.Size = New System.Drawing.Size(32, 32)
        Me.BotonRaiz.TabIndex = 19
        Me.BotonRaiz.Text = am.gs(1897515103)
        '
        'BotonInverso
        '
        Me.BotonInverso.Font = New System.Drawing.Font(am.gs(1897511913), 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BotonInverso.ForeColor = System.Drawing.Color.Navy
        Me.BotonInverso.Location = New System.Drawing.Point(208, 176)
        Me.BotonInverso.Name = am.gs(1897515080)
        Me.BotonInverso.Size = New System.Drawing.Size(32, 32)
        Me.BotonInverso.TabIndex = 20
        Me.BotonInverso.Text = am.gs(1897515131)
        '
        'BotonLog
        '
        Me.BotonLog.Font = New System.Drawing.Font(am.gs(1897511913), 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BotonLog.ForeColor = System.Drawing.Color.Navy
        Me.BotonLog.Location = New System.Drawing.Point(208, 136)
        Me.BotonLog.Name = am.gs(1897515109)
        Me.BotonLog.Size = New System.Drawing.Size(32, 32)
        Me.BotonLog.TabIndex = 21
        Me.BotonLog.Text = am.gs(1897515152)
        '
        'BotonCi
        '
        Me.BotonCi.BackColor = System.Drawing.SystemColors.Control
        Me.BotonCi.Font = New System.Drawing.Font(am.gs(1897511913), 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BotonCi.ForeColor = System.Drawing.Color.DarkRed
        Me.BotonCi.Location = New System.Drawing.Point(8, 56)
        Me.BotonCi.Name = am.gs(1897515162)
        Me.BotonCi.Size = New System.Drawing.Size(88, 32)
        Me.BotonCi.TabIndex = 22
        Me.BotonCi.Text = am.gs(1897515147)
        '
        'BotonC
        '
        Me.BotonC.BackColor = System.Drawing.SystemColors.Control
        Me.BotonC.Font = New System.Drawing.Font(am.gs(1897511913), 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BotonC.ForeColor = System.Drawing.Color.DarkRed
        Me.BotonC.Location = New System.Drawing.Point(96, 56)
        Me.BotonC.Name = am.gs(1897515195)
        Me.BotonC.Size = New System.Drawing.Size(72, 32)
        Me.BotonC.TabIndex = 23
        Me.BotonC.Text = am.gs(1897515175)
        '
        'BotonM
        '
        Me.BotonM.BackColor = System.Drawing.SystemColors.Control
        Me.BotonM.Font = New System.Drawing.Font(am.gs(1897511913), 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BotonM.ForeColor = System.Drawing.Color.DarkRed
        Me.BotonM.Location = New System.Drawing.Point(8, 96)
        Me.BotonM.Name = am.gs(1897515217)
        Me.BotonM.Size = New System.Drawing.Size(32, 32)
        Me.BotonM.TabIndex = 27
        Me.BotonM.Text = am.gs(1897515228)
        '
        'BotonMc
        '
        Me.BotonMc.BackColor = System.Drawing.SystemColors.Control
        Me.BotonMc.Font = New System.Drawing.Font(am.gs(1897511913), 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BotonMc.ForeColor = System.Drawing.Color.DarkRed
        Me.BotonMc.Location = New System.Drawing.Point(8, 136)
        Me.BotonMc.Name = am.gs(1897515207)
        Me.BotonMc.Size = New System.Drawing.Size(32, 32)
        Me.BotonMc.TabIndex = 26
        Me.BotonMc.Text = am.gs(1897515250)
        '
        'BotonMs
        '
        Me.BotonMs.BackColor = System.Drawing.SystemColors.Control
        Me.BotonMs.Font = New System.Drawing.Font(am.gs(1897511913), 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BotonMs.ForeColor = System.Drawing.Color.DarkRed
        Me.BotonMs.Location = New System.Drawing.Point(8, 176)
        Me.BotonMs.Name = am.gs(1897515261)
        Me.BotonMs.Size = New System.Drawing.Size(32, 32)
        Me.BotonMs.TabIndex = 25
        Me.BotonMs.Text = am.gs(1897515241)
        '
        'BotonMr
        '
        Me.BotonMr.BackColor = System.Drawing.SystemColors.Control
        Me.BotonMr.Font = New System.Drawing.Font(am.gs(1897511913), 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BotonMr.ForeColor = System.Drawing.Color.DarkRed
        Me.BotonMr.Location = New System.Drawing.Point(8, 216)
        Me.BotonMr.Name = am.gs(1897515792)
        Me.BotonMr.Size = New System.Drawing.Size(32, 32)
        Me.BotonMr.TabIndex = 24
        Me.BotonMr.Text = am.gs(1897515804)
        '
        'ButtonAceptar
        '
        Me.ButtonAceptar.Location = New System.Drawing.Point(32, 288)
        Me.ButtonAceptar.Name = am.gs(1897518884)
        Me.ButtonAceptar.Size = New System.Drawing.Size(88, 24)
        Me.ButtonAceptar.TabIndex = 28
        Me.ButtonAceptar.Text = am.gs(1897518606)
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(128, 288)
        Me.ButtonCancel.Name = am.gs(1897517769)
        Me.ButtonCancel.Size = New System.Drawing.Size(88, 24)
        Me.ButtonCancel.TabIndex = 29
        Me.ButtonCancel.Text = am.gs(1897515783)
        '
        'Calculadora
        '
        Me.AcceptButton = Me.ButtonAceptar
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(248, 254)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonAceptar)
        Me.Controls.Add(Me.BotonM)
        Me.Controls.Add(Me.BotonMc)
        Me.Controls.Add(Me.BotonMs)
        Me.Controls.Add(Me.BotonMr)
        Me.Controls.Add(Me.BotonC)
        Me.Controls.Add(Me.BotonCi)
        Me.Controls.Add(Me.BotonLog)
        Me.Controls.Add(Me.BotonInverso)
        Me.Controls.Add(Me.BotonRaiz)
        Me.Controls.Add(Me.BotonCambiaSigno)
        Me.Controls.Add(Me.BotonPunto)
        Me.Controls.Add(Me.BotonDiv)
        Me.Controls.Add(Me.BotonMult)
        Me.Controls.Add(Me.BotonResta)
        Me.Controls.Add(Me.BotonSuma)
        Me.Controls.Add(Me.BotonIgual)
        Me.Controls.Add(Me.BotonBorrar)
        Me.Controls.Add(Me.Boton0)
        Me.Controls.Add(Me.Boton3)
        Me.Controls.Add(Me.Boton2)
        Me.Controls.Add(Me.Boton1)
        Me.Controls.Add(Me.Boton6)
        Me.Controls.Add(Me.Boton5)
        Me.Controls.Add(Me.Boton4)
        Me.Controls.Add(Me.Boton9)
        Me.Controls.Add(Me.Boton8)
        Me.Controls.Add(Me.Boton7)
        Me.Controls.Add(Me.Resultado)
        Me.Font = New System.Drawing.Font(am.gs(1897515827), 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject(am.gs(1897518422)), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = am.gs(1897515817)
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = am.gs(1897515817)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
