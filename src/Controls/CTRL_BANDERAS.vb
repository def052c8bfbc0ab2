Imports LORVAVEX.EVRERA.Classes

Namespace Controls
''' <summary>
''' The flags panel: the messages sent to a user (CLS_MENSAJE), listed with the text of the one
''' chosen. Given a flag id it opens on that message. In the viewer form (third argument True) it
''' shows that message alone and Anterior/Siguiente only tell the host, which moves to the
''' previous or next one; firstRecord/lastRecord, set before the control loads, disable them at
''' the ends. Otherwise the two buttons move through the list (and tell the host too). Regresar
''' raises RegresarClick and closes the panel.
''' </summary>
Public Class CTRL_BANDERAS
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' The host is told before Dispose runs, so its handler still sees a live panel; it can remove
    ''' or replace the panel there.
    ''' </summary>
    Public Event RegresarClick(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' NextClick and PrevClick are raised on every click in both modes. In list mode they come
    ''' after the list has moved, and in viewer mode they are the only effect of the buttons.
    ''' </summary>
    Public Event NextClick(ByVal sender As Object, ByVal e As EventArgs)
    Public Event PrevClick(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Both flags are read only by ActualizarBotones in viewer mode, which runs at Load and on a
    ''' grid cell change, so changing them later does not by itself re-enable the buttons.
    ''' </summary>
    Public firstRecord As Boolean = False
    Public lastRecord As Boolean = False

    Private m_Usuario As CLS_USUARIO
    ''' <summary>
    ''' 0 comes from the first constructor and means no message to open on, so the list starts at
    ''' its first row.
    ''' </summary>
    Private m_IdBandera As Integer = 0
    Private m_SoloBandera As Boolean = False
    ''' <summary>
    ''' Stays Nothing until Load has run; grdBanderas_CurrentCellChanged checks for that because the
    ''' grid can raise the event earlier.
    ''' </summary>
    Private m_Vista As DataView

    Private WithEvents grdBanderas As DataGrid
    Private txtBandera As TextBox
    Private WithEvents btnAnterior As Button
    Private WithEvents btnSiguiente As Button
    Private WithEvents btnRegresar As Button

    Public Sub New(ByVal Usuario As CLS_USUARIO)
        MyBase.New()
        InitializeComponent()
        m_Usuario = Usuario
    End Sub

    Public Sub New(ByVal Usuario As CLS_USUARIO, ByVal IdBandera As Integer, ByVal SoloBandera As Boolean)
        MyBase.New()
        InitializeComponent()
        m_Usuario = Usuario
        m_IdBandera = IdBandera
        m_SoloBandera = SoloBandera
    End Sub

    Private Sub InitializeComponent()
        grdBanderas = New DataGrid With {.Location = New Point(8, 8), .Size = New Size(624, 128), .ReadOnly = True, .CaptionVisible = False, .Name = "grdBanderas"}
        txtBandera = New TextBox With {.Location = New Point(8, 144), .Size = New Size(624, 80), .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, .Name = "txtBandera"}
        btnAnterior = New Button With {.Location = New Point(360, 236), .Size = New Size(88, 24), .Text = "&Anterior", .Name = "btnAnterior"}
        btnSiguiente = New Button With {.Location = New Point(452, 236), .Size = New Size(88, 24), .Text = "&Siguiente", .Name = "btnSiguiente"}
        btnRegresar = New Button With {.Location = New Point(544, 236), .Size = New Size(88, 24), .Text = "&Regresar", .Name = "btnRegresar"}
        Dim estilo As New DataGridTableStyle With {.ReadOnly = True, .RowHeadersVisible = False}
        estilo.GridColumnStyles.Add(New DataGridTextBoxColumn With {.MappingName = "Sender", .HeaderText = "De", .Width = 300, .NullText = String.Empty})
        estilo.GridColumnStyles.Add(New DataGridTextBoxColumn With {.MappingName = "men_Hora_forma", .HeaderText = "Fecha", .Width = 200, .NullText = String.Empty})
        estilo.GridColumnStyles.Add(New DataGridTextBoxColumn With {.MappingName = "Status", .HeaderText = "Estado", .Width = 100, .NullText = String.Empty})
        grdBanderas.TableStyles.Add(estilo)
        Me.Controls.AddRange(New Control() {grdBanderas, txtBandera, btnAnterior, btnSiguiente, btnRegresar})
        Me.Font = New Font("Microsoft Sans Serif", 9.0!, FontStyle.Bold)
        Me.Name = "CTRL_BANDERAS"
        Me.Size = New Size(640, 272)
    End Sub

    Private Sub CTRL_BANDERAS_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            ' Any exception in this block is caught below and shown in a message box; the buttons
            ' are then left as they were.
            Dim banderas As DataTable = CLS_MENSAJE.GetAllMessageByUser_(m_Usuario.ID)
            m_Vista = New DataView(banderas)
            ' For IdBandera 57 the filter is "men_id = 57", which leaves the view with that single
            ' message or with no rows when the user has no such message.
            If m_SoloBandera Then m_Vista.RowFilter = "men_id = " & m_IdBandera.ToString()
            ' The DataGrid applies a table style only when its MappingName equals the bound
            ' table's name; otherwise it shows its own default columns instead of De, Fecha and
            ' Estado.
            grdBanderas.TableStyles(0).MappingName = banderas.TableName
            grdBanderas.DataSource = m_Vista
            ' The grid and the text box share m_Vista through this control's BindingContext, so
            ' the text always shows sLinea1 of the grid's current row.
            txtBandera.DataBindings.Add("Text", m_Vista, "sLinea1")
            If m_IdBandera <> 0 AndAlso Not m_SoloBandera Then
                ' Searches the rows in the view's current order; FindIndex gives -1 when the id is
                ' absent, and the list then stays on its first row.
                Dim fila As Integer = m_Vista.Cast(Of DataRowView).ToList().FindIndex(Function(r) CInt(r("men_id")) = m_IdBandera)
                If fila >= 0 Then Me.BindingContext(m_Vista).Position = fila
            End If
            ActualizarBotones()
        Catch ex As Exception
            MessageBox.Show("Error al cargar las banderas: " & ex.Message)
        End Try
    End Sub

    Private Sub ActualizarBotones()
        ' In viewer mode the view holds a single row, so only the host knows whether a previous or
        ' next message exists.
        If m_SoloBandera Then
            btnAnterior.Enabled = Not firstRecord
            btnSiguiente.Enabled = Not lastRecord
        Else
            Dim posicion As Integer = Me.BindingContext(m_Vista).Position
            btnAnterior.Enabled = posicion > 0
            ' With 5 rows, position 0 disables Anterior and position 4 disables Siguiente; an
            ' empty view has position -1, so both buttons are disabled.
            btnSiguiente.Enabled = posicion < m_Vista.Count - 1
        End If
    End Sub

    Private Sub grdBanderas_CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs) Handles grdBanderas.CurrentCellChanged
        If m_Vista IsNot Nothing Then ActualizarBotones()
    End Sub

    Private Sub btnAnterior_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAnterior.Click
        ' Both statements after Then belong to the single-line If, so the list moves and the
        ' buttons refresh only in list mode.
        If Not m_SoloBandera Then Me.BindingContext(m_Vista).Position -= 1 : ActualizarBotones()
        RaiseEvent PrevClick(Me, e)
    End Sub

    Private Sub btnSiguiente_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSiguiente.Click
        If Not m_SoloBandera Then Me.BindingContext(m_Vista).Position += 1 : ActualizarBotones()
        RaiseEvent NextClick(Me, e)
    End Sub

    Private Sub btnRegresar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRegresar.Click
        ' The host is told first, while the panel is still alive, then the panel closes.
        RaiseEvent RegresarClick(Me, e)
        ' Dispose removes the panel from its parent, so the host must not use it once its
        ' RegresarClick handler returns.
        Me.Dispose()
    End Sub
End Class
End Namespace
