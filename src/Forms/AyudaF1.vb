' Shows a balloon-shaped help window next to a target control, with the help text for that control
' stored in the MESSAGE_HELP table. On load the form places itself just above the control, fills a
' DataSet with every help row, and keys it on form name plus control name. That key finds the
' control's message. Users whose Nivel is 1 may edit the text and save it back on Aceptar. Other
' users, or no user, get a read-only view. Both buttons close the form by disposing it.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Drawing

Namespace Forms
Partial Public Class AyudaF1
    Inherits System.Windows.Forms.Form

#Region "Propiedades"
    Private pathMensaje As String
    Private ctrlTarget As Control
    Private Usuario As Classes.CLS_USUARIO
    ''' <summary>
    ''' Appended to the control name to form the CONTRNAME key, so one control can hold several
    ''' messages; it stays empty unless the four-argument constructor is used.
    ''' </summary>
    Private indice As String = String.Empty
    Private data As DataAccess.CLS_DATA
    Private objDsHlp As DataSet
#End Region

#Region "Constructor"
    Public Sub New(ByVal path As String, ByVal ctrl As Control)
        MyBase.New()
        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()
        Me.ctrlTarget = ctrl
        Me.ShowInTaskbar = False
        'Agregue cualquier inicialización después de la llamada a InitializeComponent()
    End Sub
    Public Sub New(ByVal path As String, ByVal ctrl As Control, ByVal xusr As Classes.CLS_USUARIO)
        MyBase.New()
        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()
        Me.ctrlTarget = ctrl
        Me.Usuario = xusr
        Me.ShowInTaskbar = False
        'Agregue cualquier inicialización después de la llamada a InitializeComponent()
    End Sub
    Public Sub New(ByVal path As String, ByVal ctrl As Control, ByVal idx As String, ByVal xusr As Classes.CLS_USUARIO)
        MyBase.New()
        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()
        Me.ctrlTarget = ctrl
        Me.indice = idx
        Me.Usuario = xusr
        Me.ShowInTaskbar = False
        'Agregue cualquier inicialización después de la llamada a InitializeComponent()
    End Sub


    ''' <summary>
    ''' The message set here is only the initial text; CargarMsg in Load replaces it when the table
    ''' has a row for this control.
    ''' </summary>
    Public Sub New(ByVal ctrl As Control, ByVal msg As String)
        MyBase.New()
        'El Diseñador de Windows Forms requiere esta llamada.

        InitializeComponent()
        Me.ctrlTarget = ctrl
        Me.txt_mensaje.Text = msg
        Me.ShowInTaskbar = False
        'Agregue cualquier inicialización después de la llamada a InitializeComponent()

    End Sub
#End Region

#Region "Controllers"
    Private Sub AyudaF1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim myPK(1) As DataColumn
        Dim myPt As Point
        ' Screen coordinates of the control's top-left corner; the offsets below lift the form so
        ' its drawn tail, whose lowest point is near y 92 in OnPaint, sits over the control.
        myPt = ctrlTarget.PointToScreen(Point.Empty)
        myPt.X = myPt.X - 5
        myPt.Y = myPt.Y - 83
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = myPt
        Me.data = New DataAccess.CLS_DATA([GLOBAL].CONFIG.CONN_STRING_PASS)
        Me.objDsHlp = New DataSet("MsgHelp")

        Me.data.SetDataAdapter_("SELECT * FROM MESSAGE_HELP")
        Me.data.DataAdapter.Fill(Me.objDsHlp, "MsgHelp")
        ' The primary key must be set before Rows.Find can be used in CargarMsg and on Aceptar;
        ' its column order (FORMNAME, CONTRNAME) matches the order of the key arrays built there.
        If Me.objDsHlp.Tables.Count > 0 Then
            myPK(0) = Me.objDsHlp.Tables.Item("MsgHelp").Columns.Item("FORMNAME")
            myPK(1) = Me.objDsHlp.Tables.Item("MsgHelp").Columns.Item("CONTRNAME")
            Me.objDsHlp.Tables.Item("MsgHelp").PrimaryKey = myPK
        End If

        Me.CargarMsg()
        ' Only Nivel 1 leaves the text box editable; every other case, including no user, makes it
        ' read-only and takes it out of the tab order.
        If Not (Me.Usuario Is Nothing) Then
            If Me.Usuario.Nivel = 1 Then
                Me.txt_mensaje.Focus()
            Else
                Me.txt_mensaje.ReadOnly = True
                Me.txt_mensaje.TabStop = False
                Me.btn_cancelar.Focus()
            End If
        Else
            Me.txt_mensaje.ReadOnly = True
            Me.txt_mensaje.TabStop = False
            Me.btn_cancelar.Focus()
        End If

    End Sub
    Private Sub btn_Aceptar_OnClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_aceptar.Click
        Dim objDR As DataRow
        Dim pk(1) As String
        Try
            ' Other users skip saving, so Aceptar then only closes the form.
            If (Not (Me.Usuario Is Nothing)) AndAlso Me.Usuario.Nivel = 1 Then
                pk(0) = Me.ctrlTarget.FindForm().Name.Trim
                ' Example: control txtNombre on form frmCliente with indice 2 gives the key
                ' (frmCliente, txtNombre2).
                pk(1) = Me.ctrlTarget.Name.Trim & Me.indice
                objDR = Me.objDsHlp.Tables.Item("MsgHelp").Rows.Find(pk)

                If Not objDR Is Nothing Then
                    objDR.Item("MESSAGES") = Me.txt_mensaje.Text.Trim
                Else
                    objDR = Me.objDsHlp.Tables.Item("MsgHelp").NewRow()
                    objDR.Item("FORMNAME") = Me.ctrlTarget.FindForm().Name.Trim
                    objDR.Item("CONTRNAME") = Me.ctrlTarget.Name.Trim & Me.indice
                    objDR.Item("MESSAGES") = Me.txt_mensaje.Text.Trim
                    Me.objDsHlp.Tables.Item("MsgHelp").Rows.Add(objDR)
                End If
                ' AcceptChanges after Update marks the rows as unchanged, so a later Update does
                ' not send the same edit again.
                Me.data.DataAdapter.Update(Me.objDsHlp.Tables.Item("MsgHelp"))
                Me.objDsHlp.Tables.Item("MsgHelp").AcceptChanges()
            End If
            ' Disposing the form closes it; on an exception the message is shown and the form
            ' stays open.
            Me.Dispose(True)

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    Private Sub btn_cancelar_OnClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_cancelar.Click
        Me.Dispose(True)
    End Sub

#End Region

#Region "Private Methods"

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        Dim g As Graphics = e.Graphics
        Dim gpath As New GraphicsPath
        Dim p As Pen = New Pen(Color.Black, 4)

        Try

            ' Builds a 300 by 50 rounded box from (2,2) with a tail below it. The points work out
            ' to A (302,2), B (302,52), C (2,52), D (42,72), E (22,92), G and H (22,72), and I
            ' (12,72).
            Dim s As Size = New Size(20, 20), cornerpt As Point
            Dim piptA As Point, piptB As Point, piptC As Point, piptD As Point, piptE As Point, piptF As Point, piptG As Point
            Dim rA As Rectangle, rB As Rectangle, rC As Rectangle, rD As Rectangle

            cornerpt = New Point(2, 2)
            piptA = New Point(cornerpt.X + 300, cornerpt.Y)
            piptB = New Point(piptA.X, cornerpt.Y + 50)
            piptC = New Point(cornerpt.X, piptB.Y)
            piptD = New Point(piptC.X + s.Width * 2, piptC.Y + s.Height)
            piptE = New Point(piptC.X + s.Width, piptC.Y + s.Height * 2)
            piptF = New Point(piptE.X, piptE.Y)
            piptG = New Point(piptF.X, piptF.Y - s.Height)

            Dim piptH As New Point(piptG.X, piptG.Y)
            Dim piptI As New Point(CType(piptH.X - (s.Height / 2), Integer), piptH.Y)

            rA = New Rectangle(cornerpt, s)
            rB = New Rectangle(piptA, s)
            rC = New Rectangle(piptB, s)
            rD = New Rectangle(piptC, s)

            ' Each arc covers a quarter-circle inside a 20 by 20 rectangle, swept clockwise from
            ' the lower left to the lower right. GraphicsPath joins consecutive figures with
            ' straight lines, which makes the box edges.
            gpath.AddArc(rD, 90, 90)
            gpath.AddArc(rA, 180, 90)
            gpath.AddArc(rB, 270, 90)
            gpath.AddArc(rC, 0, 90)
            gpath.AddLine(piptD, piptE)

            gpath.AddLine(piptF, piptG)
            gpath.AddLine(piptH, piptI)

            g.DrawPath(p, gpath)
            ' Setting Region clips the window to the drawn path, so only the balloon and its tail
            ' are visible.
            Me.Region = New Region(gpath)

            MyBase.BackColor = Color.LightGoldenrodYellow

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub
    Private Sub renderAyudaMsg(ByVal g As Graphics)
        Dim strAyudaHTML As String = String.Empty
        Dim msgFont As Font = New Font("Arial", 8.25)
        Dim myPt As PointF() = New PointF(1) {}

        Try

            Dim strLineMsg As SizeF = g.MeasureString(strAyudaHTML, msgFont)
            ' Line count is the length divided by 41, rounded by CType. For example, 100
            ' characters gives 2.44, which rounds to 2, and the loop runs 3 times.
            Dim countLineMsg As Integer = CType(Me.pathMensaje.Length / 41, Integer)
            Dim ini As Integer = 0 'posición inicial

            Dim i As Integer, jmp As Integer
            For i = 1 To countLineMsg + 1

                jmp = IIf(Me.pathMensaje.Length > 41, 41, Me.pathMensaje.Length)

                strAyudaHTML = Mid(Me.pathMensaje, 1, jmp)
                ' Each line is drawn at x 10 and at a y of 10 times the line number.
                myPt(i - 1) = New PointF(10, (i * 10))
                g.DrawString(Me.pathMensaje.Substring(ini, jmp), msgFont, New SolidBrush(Color.Black), myPt(i - 1))

            Next

        Catch : End Try
    End Sub
    ''' <summary>
    ''' Adds up Location offsets recursively from the control up through its parents. It stops at
    ''' the control whose parent's name equals the form's name, so the result is relative to the
    ''' form's client area.
    ''' </summary>
    Private Function getLocationScreen(ByVal ctrl As Control) As Point

        Dim pt As Point
        pt = New Point

        Try

            If ctrl.Parent.Name = ctrl.FindForm.Name Then

                pt.X = ctrl.Location.X
                pt.Y = ctrl.Location.Y
                Return pt

            Else

                pt = Me.getLocationScreen(ctrl.Parent)
                pt.X = pt.X + ctrl.Location.X
                pt.Y = pt.Y + ctrl.Location.Y

                Return pt

            End If

        Catch : End Try

    End Function
    ''' <summary>
    ''' Failures, such as the table having no primary key or no form being found, are silently
    ''' ignored, so the box keeps whatever text it already had.
    ''' </summary>
    Private Sub CargarMsg()
        Dim objDR As DataRow
        Dim pk(1) As String

        Try
            pk(0) = Me.ctrlTarget.FindForm().Name.Trim
            pk(1) = Me.ctrlTarget.Name.Trim & Me.indice

            objDR = Me.objDsHlp.Tables.Item("MsgHelp").Rows.Find(pk)
            If Not objDR Is Nothing Then
                ' The row's Id is kept in Tag.
                Me.txt_mensaje.Tag = objDR.Item("Id")
                Me.txt_mensaje.Text = objDR.Item("MESSAGES")
            End If


        Catch : End Try
    End Sub

#End Region


End Class
End Namespace
