' Lookup dialog that shows the rows of a DataTable, filtered by a text value on the first
' configured field, and returns the row the user picks through SelectedRow. Before the form loads,
' the caller sets DataSource (or passes it to the constructor), the Campo/Titulo pairs, Filtro and
' Caption. On Load, setList builds the filtered copy m_Vista, and estableceGrid builds one column
' style per configured field. The grid is then bound to m_Vista, each column is sized to its
' widest text, and the last column is stretched to fill the grid. A row is stored when the grid
' raises its enter event; cancelling leaves SelectedRow as Nothing.
Namespace Forms
Public Class ayuda

#Region "Propiedades"
    ''' <summary>
    ''' Text matched against Campo1 in setList, trimmed and with single quotes doubled. When it is
    ''' empty, every row is shown.
    ''' </summary>
    Private m_Filtro As String = String.Empty
    ''' <summary>
    ''' m_DataSource is the caller's full table; m_Vista is the filtered, sorted copy that the grid
    ''' is bound to.
    ''' </summary>
    Private m_DataSource, m_Vista As DataTable
    Private m_Caption As String
    Private m_Titulo1 As String = String.Empty
    Private m_Titulo2 As String = String.Empty
    Private m_Titulo3 As String = String.Empty
    Private m_Titulo4 As String = String.Empty
    ''' <summary>
    ''' Campo1 names the column used for filtering and sorting and is always added to the grid.
    ''' Campo2 to Campo4 add a column only when they are not empty, each headed by the Titulo with
    ''' the same number.
    ''' </summary>
    Private m_Campo1 As String = String.Empty
    Private m_Campo2 As String = String.Empty
    Private m_Campo3 As String = String.Empty
    Private m_Campo4 As String = String.Empty
    ''' <summary>
    ''' Set at load time and read by Columna_MouseDown to decide whether a click came within the
    ''' double-click time after the form opened.
    ''' </summary>
    Private m_FechaCarga As DateTime
    ''' <summary>
    ''' Counts the column styles added by estableceGrid. The width routines rely on it to index
    ''' GridColumnStyles.
    ''' </summary>
    Private m_NumColumnas As Integer = 0
    Private m_SelectedRow As DataRow

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Takes the table to search; with the parameterless constructor, DataSource must be set before
    ''' the form loads.
    ''' </summary>
    Public Sub New(ByVal Source As DataTable)
        MyBase.New()
        InitializeComponent()
        Me.m_DataSource = Source
    End Sub

#End Region

#Region "Properties"

    Public Property Caption() As String
        Get
            Return Me.m_Caption
        End Get
        Set(ByVal Value As String)
            ' The setter also copies the value into the window title.
            Me.m_Caption = Value
            Me.Text = Me.m_Caption
        End Set
    End Property

    ''' <summary>
    ''' Nothing until the grid enter handler stores a row, and set back to Nothing on cancel.
    ''' </summary>
    Public ReadOnly Property SelectedRow() As DataRow
        Get
            Return Me.m_SelectedRow
        End Get
    End Property

    Public Property DataSource() As DataTable
        Get
            Return Me.m_DataSource
        End Get
        Set(ByVal Value As DataTable)
            Me.m_DataSource = Value
        End Set
    End Property


    Public Property Filtro() As String
        Get
            Return Me.m_Filtro
        End Get
        Set(ByVal Value As String)
            Me.m_Filtro = Value
        End Set
    End Property

    Public Property Campo1() As String
        Get
            Return Me.m_Campo1
        End Get
        Set(ByVal Value As String)
            Me.m_Campo1 = Value
        End Set
    End Property

    Public Property Titulo1() As String
        Get
            Return Me.m_Titulo1
        End Get
        Set(ByVal Value As String)
            Me.m_Titulo1 = Value
        End Set
    End Property

    Public Property Campo2() As String
        Get
            Return Me.m_Campo2
        End Get
        Set(ByVal Value As String)
            Me.m_Campo2 = Value
        End Set
    End Property

    Public Property Titulo2() As String
        Get
            Return Me.m_Titulo2
        End Get
        Set(ByVal Value As String)
            Me.m_Titulo2 = Value
        End Set
    End Property

    Public Property Campo3() As String
        Get
            Return Me.m_Campo3
        End Get
        Set(ByVal Value As String)
            Me.m_Campo3 = Value
        End Set
    End Property

    Public Property Titulo3() As String
        Get
            Return Me.m_Titulo3
        End Get
        Set(ByVal Value As String)
            Me.m_Titulo3 = Value
        End Set
    End Property

    Public Property Campo4() As String
        Get
            Return Me.m_Campo4
        End Get
        Set(ByVal Value As String)
            Me.m_Campo4 = Value
        End Set
    End Property

    Public Property Titulo4() As String
        Get
            Return Me.m_Titulo4
        End Get
        Set(ByVal Value As String)
            Me.m_Titulo4 = Value
        End Set
    End Property

#End Region

#Region "Methods"

    '---------------------------------------------------------------------------------------
    ' Procedure : setList
    ' Purpose   : Establecer el listado por el que se filtrará la vista
    '---------------------------------------------------------------------------------------
    '
    Private Sub setList()
        ' If the source has no rows, Rows(0) throws here; the message is shown and m_Vista stays
        ' an empty table with no columns.
        Try
            Me.m_Vista = New DataTable()
            Dim filas(), fila As DataRow
            ' The filter style depends on the type of the first row's value only. A DBNull in that
            ' row is not a String, so the equality branch is taken.
            If Me.m_DataSource.Rows(0).Item(Me.m_Campo1).GetType.Equals(Type.GetType("System.String")) Then
                ' Substring match that is sorted by Campo1. With Filtro "ana" the expression is
                ' Campo1 like '%ana%'; an empty filter gives '%%', which matches every non-null
                ' value.
                filas = Me.m_DataSource.Select(Me.m_Campo1 & " like '%" & Me.m_Filtro.Trim.Replace("'", "''") & "%' ", Me.m_Campo1)
                ' Clone copies only the schema, so m_Vista gets the same columns and table name,
                ' and ImportRow then copies each matching row into it.
                Me.m_Vista = Me.m_DataSource.Clone
                For Each fila In filas
                    Me.m_Vista.ImportRow(fila)
                Next
            Else
                ' For non-text columns, an empty filter passes an empty expression, which selects
                ' all rows. Otherwise the row must equal the quoted filter text.
                filas = Me.m_DataSource.Select(If(Me.m_Filtro.Trim = String.Empty, String.Empty, Me.m_Campo1 & " = '" & Me.m_Filtro.Trim.Replace("'", "''") & "'"), Me.m_Campo1)
                Me.m_Vista = Me.m_DataSource.Clone
                For Each fila In filas
                    Me.m_Vista.ImportRow(fila)
                Next
            End If

        Catch Ex As Exception
            MessageBox.Show(Ex.Message)
        End Try
    End Sub

#End Region

#Region "Form handlers"

    Private Sub ayuda_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Taken before anything else so the click-time check in Columna_MouseDown measures
            ' from the moment the window started loading.
            Me.m_FechaCarga = DateTime.Now
            ' Order matters: estableceGrid reads m_Vista.TableName, so m_Vista must exist first.
            ' The grid must be bound before the width routines measure its rows, and
            ' ajustaAnchoColumnas uses the widths set by modificaAnchoColumnas.
            Call setList()
            Call estableceGrid()
            Me.grdAyuda.DataSource = Me.m_Vista
            Call modificaAnchoColumnas()
            Call ajustaAnchoColumnas()
            Me.btnSeleccionar.Focus()
        Catch ex As Exception
            MessageBox.Show("Error cargando la ventana de ayuda. Detalles: " & ex.Message)
        End Try
    End Sub

    Private Sub grdAyuda_CurrentCellChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grdAyuda.CurrentCellChanged
        Dim celda As DataGridCell
        ' Whatever cell the user clicks, the current cell is moved to column 0 and the whole row
        ' is highlighted. Focus then returns to the select button.
        celda.RowNumber = Me.grdAyuda.CurrentRowIndex
        celda.ColumnNumber = 0
        Me.grdAyuda.CurrentCell = celda
        Me.grdAyuda.Select(celda.RowNumber)
        Me.btnSeleccionar.Focus()
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.m_SelectedRow = Nothing
        ' Closes the dialog with SelectedRow already cleared, so the caller sees that nothing was
        ' chosen.
        Me.Dispose(True)
    End Sub

    Private Sub btnSeleccionar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionar.Click
        ' The selection itself is not read here; it is stored in grdAyuda_GridEnterPressed.
        Me.grdAyuda.Focus()
        LORVAVEX.EVRERA.Components.Keysend.Sendkey("{UP}", CType(0, Short))
    End Sub

#End Region

#Region "Grid Methods"

    Private Sub estableceGrid()
        'Establece las propiedades del grid.
        Try
            'Crea el estilo de la grilla.
            Dim estilo As New DataGridTableStyle
            ' The style only applies when MappingName equals the bound table's name, which Clone
            ' carried over from the source.
            estilo.MappingName = Me.m_Vista.TableName

            Dim columna As DataGridTextBoxColumn

            'Agrega el primer campo
            columna = New DataGridTextBoxColumn
            columna.MappingName = Me.m_Campo1
            columna.HeaderText = Me.m_Titulo1
            columna.NullText = String.Empty
            ' Every column's edit box gets the same two handlers, which show the reminder to use
            ' the select button.
            AddHandler columna.TextBox.MouseDown, AddressOf Me.Columna_MouseDown
            AddHandler columna.TextBox.DoubleClick, AddressOf Me.Columna_DoubleClick
            estilo.GridColumnStyles.Add(columna)
            Me.m_NumColumnas += 1

            'Agrega el segundo campo si esta definido.
            If Me.m_Campo2 <> String.Empty Then
                columna = New DataGridTextBoxColumn
                columna.MappingName = Me.m_Campo2
                columna.HeaderText = Me.m_Titulo2
                columna.NullText = String.Empty
                AddHandler columna.TextBox.MouseDown, AddressOf Me.Columna_MouseDown
                AddHandler columna.TextBox.DoubleClick, AddressOf Me.Columna_DoubleClick
                estilo.GridColumnStyles.Add(columna)
                Me.m_NumColumnas += 1
            End If

            'Agrega el tercer campo si esta definido.
            If Me.m_Campo3 <> String.Empty Then
                columna = New DataGridTextBoxColumn
                columna.MappingName = Me.m_Campo3
                columna.HeaderText = Me.m_Titulo3
                columna.NullText = String.Empty
                AddHandler columna.TextBox.MouseDown, AddressOf Me.Columna_MouseDown
                AddHandler columna.TextBox.DoubleClick, AddressOf Me.Columna_DoubleClick
                estilo.GridColumnStyles.Add(columna)
                Me.m_NumColumnas += 1
            End If
            'Agrega el cuarto campo si esta definido.
            If Me.m_Campo4 <> String.Empty Then
                columna = New DataGridTextBoxColumn
                columna.MappingName = Me.m_Campo4
                columna.HeaderText = Me.m_Titulo4
                columna.NullText = String.Empty
                AddHandler columna.TextBox.MouseDown, AddressOf Me.Columna_MouseDown
                AddHandler columna.TextBox.DoubleClick, AddressOf Me.Columna_DoubleClick
                estilo.GridColumnStyles.Add(columna)
                Me.m_NumColumnas += 1
            End If

            ' Hiding row headers means ajustaAnchoColumnas starts its running total at zero.
            estilo.RowHeadersVisible = False
            ' Existing styles are removed so that index 0 is always this style, which the width
            ' routines assume.
            Me.grdAyuda.TableStyles.Clear()
            Me.grdAyuda.TableStyles.Add(estilo)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure : ajustaAnchoColumnas
    ' Purpose   : Subrutina para ajustar el ancho de las columnas
    '---------------------------------------------------------------------------------------
    '
    Private Sub ajustaAnchoColumnas()
        Dim nColumnasTabla As Integer = CType(Me.grdAyuda.DataSource, DataTable).Columns.Count
        Dim anchoTotal As Integer = 0
        Dim iCol As Integer
        Dim anchoScroll As Integer
        Dim nColumnas As Integer
        Dim anchoDisponible As Integer
        nColumnas = Me.m_NumColumnas
        anchoScroll = CType(IIf(Me.grdAyuda.VerticalScrollBarVisible, _
            System.Windows.Forms.SystemInformation.VerticalScrollBarWidth, 0), Integer)
        ' Example: a client width of 400 with a 17-pixel scroll bar leaves 400 - 17 - 4 = 379
        ' pixels.
        anchoDisponible = Me.grdAyuda.ClientSize.Width - anchoScroll - 4
        '4 es un ajuste para que el scroll lateral no aparezca
        anchoTotal = CType(IIf(Me.grdAyuda.TableStyles.Item(0).RowHeadersVisible, Me.grdAyuda.TableStyles.Item(0).RowHeaderWidth, 0), Integer)
        ' Only the columns before the last are summed. With widths 100 and 120 and 379 available,
        ' the last column is set to 159. If the sum reaches the available width, the last column
        ' keeps its measured width.
        For iCol = 0 To nColumnas - 2
            anchoTotal += Me.grdAyuda.TableStyles.Item(0).GridColumnStyles.Item(iCol).Width
        Next

        If anchoTotal < anchoDisponible Then
            Me.grdAyuda.TableStyles.Item(0).GridColumnStyles.Item(nColumnas - 1).Width = anchoDisponible - anchoTotal
        End If
    End Sub

#Region "version 4"

    '---------------------------------------------------------------------------------------
    ' Procedure : modificaAnchoColumnas
    ' Purpose   : Modificar el ancho de las columnas
    '---------------------------------------------------------------------------------------
    '
    Private Sub modificaAnchoColumnas()
        Dim nFilas As Integer = Me.grdAyuda.DataSource.Rows.Count()
        Dim iCol As Integer
        Dim anchoTotal As Double = 0

        ' Each call to obtieneAnchoColumna sets the width of its column as it runs.
        For iCol = 0 To Me.m_NumColumnas - 1
            anchoTotal += obtieneAnchoColumna(iCol)
        Next

    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure : obtieneAnchoColumna
    ' Purpose   : Obtener el ancho para una columna dada tratando de reservar suficiente 
    '             espacio para mostrar la longitud del texto mas largo y el título de la
    '             columna
    '---------------------------------------------------------------------------------------
    '
    Private Function obtieneAnchoColumna(ByVal indiceColumna As Integer) As Double
        Dim iFila As Integer
        Dim ret As Integer = 0
        Dim nFilas As Integer = Me.m_Vista.Rows.Count
        Dim grafico As Drawing.Graphics
        Dim formato As Drawing.StringFormat
        Dim tamano As Drawing.SizeF
        Dim campo As String = Me.grdAyuda.TableStyles.Item(0).GridColumnStyles.Item(indiceColumna).MappingName

        ' Created from the grid's window so measurements use its device. It is disposed after the
        ' loop.
        grafico = Drawing.Graphics.FromHwnd(Me.grdAyuda.Handle)

        formato = New Drawing.StringFormat(Drawing.StringFormat.GenericTypographic)

        '--- Get the title width
        tamano = grafico.MeasureString(Me.m_Vista.Columns.Item(indiceColumna).ColumnName, Me.grdAyuda.Font, 500, formato)
        ' The starting width is the header-side name measured without padding, using
        ' GenericTypographic and a 500-pixel layout width.
        ret = CType(tamano.Width, Integer)

        '--- Get the widest value
        For iFila = 0 To nFilas - 1
            tamano = grafico.MeasureString(Me.m_Vista.Rows(iFila).Item(campo).ToString, Me.grdAyuda.Font, 500, formato)
            ' The 10-pixel padding is added only when a value beats the current width. Example: a
            ' title of 60, then a value of 80, gives 90; a later value of 85 stays below 90 and
            ' changes nothing.
            If tamano.Width > ret Then
                ret = CType(tamano.Width + 10, Integer)
            End If
        Next

        grafico.Dispose()

        ' The column gets ret, while the value returned to the caller is ret + 10.
        Me.grdAyuda.TableStyles.Item(0).GridColumnStyles.Item(indiceColumna).Width = ret
        Return ret + 10
    End Function

#End Region

    Private Sub Columna_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MessageBox.Show("Por favor haga clic en el botón SELECCIONAR una vez elegido el elemento requerido.")
    End Sub

    Private Sub Columna_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The warning appears only for clicks that land within the system double-click time after
        ' load. For example, with a 500 ms setting, a click 300 ms after opening shows it.
        If DateTime.Now < Me.m_FechaCarga.AddMilliseconds(System.Windows.Forms.SystemInformation.DoubleClickTime) Then
            MessageBox.Show("Por favor haga clic en el botón SELECCIONAR una vez elegido el elemento requerido.")
        End If
    End Sub

    Private Sub grdAyuda_GridEnterPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grdAyuda.GridEnterPressed_
        ' Stores the grid's selected row as the result and closes the dialog. This is the only
        ' place SelectedRow is given a row.
        Me.m_SelectedRow = Me.grdAyuda.RowSelected
        MyBase.Dispose()
    End Sub

#End Region
End Class
End Namespace
