' Shows the rows of a DataTable as a checkable multi-column list and returns the first-column
' values of the checked rows as one comma-joined string. The caller sets DataSource, Campo1 to
' Campo4, Titulo1 to Titulo4 and Seleccion before the form loads. On Load, procesarColumnas builds
' the columns first, sizing each with AjustarAnchoColumna. desplegarInformacion then adds one item
' per row and pre-checks the rows whose first-column value appears in Seleccion. The OK button
' writes the new selection back to Seleccion and closes the form.
Namespace Forms
Public Class ayudaMultiplex
    ''' <summary>
    ''' Counts the columns procesarColumnas actually adds: one for Campo1 plus one for each other
    ''' non-empty field.
    ''' </summary>
    Private nColumnasCreadas As Integer
    Private _CAPTION As String
    Private _SELECTEDCHECK As String
    Private _SELECTEDROW As DataRow
    Private _DATASOURCE As DataTable
    Private _CAMPOS(4) As String
    Private _TITULOS(4) As String
    ''' <summary>
    ''' Grows by one on every assignment of a non-empty value to any Campo property, so it counts
    ''' assignments rather than distinct fields.
    ''' </summary>
    Private _CANTCAMPOS As Integer
    Private _CAMPO1 As String = String.Empty
    Private _CAMPO2 As String = String.Empty
    Private _CAMPO3 As String = String.Empty
    Private _CAMPO4 As String = String.Empty
    Private _TITULO1 As String = String.Empty
    Private _TITULO2 As String = String.Empty
    Private _TITULO3 As String = String.Empty
    Private _TITULO4 As String = String.Empty

    Public Sub New()
        MyBase.New()
        Me.nColumnasCreadas = 0
        Me._CAPTION = String.Empty
        Me._SELECTEDCHECK = String.Empty

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The setter also copies the value into the form's title bar.
    ''' </summary>
    Public Property Caption() As String
        Get
            Return Me._CAPTION
        End Get
        Set(ByVal Value As String)
            Me._CAPTION = Value
            Me.Text = Me._CAPTION
        End Set
    End Property

    Public ReadOnly Property SelectedRow() As DataRow
        Get
            Return Me._SELECTEDROW
        End Get
    End Property

    ''' <summary>
    ''' Must be set before the form loads, because AjustarAnchoColumna and desplegarInformacion read
    ''' its rows without a null check.
    ''' </summary>
    Public Property DataSource() As DataTable
        Get
            Return Me._DATASOURCE
        End Get
        Set(ByVal Value As DataTable)
            Me._DATASOURCE = Value
        End Set
    End Property

    Public Property Campo1() As String
        Get
            Return Me._CAMPO1
        End Get
        Set(ByVal Value As String)
            Me._CAMPO1 = Value
            Me._CAMPOS(0) = Value
            Me._CANTCAMPOS += IIf(Value <> String.Empty, 1, 0)
        End Set
    End Property

    Public Property Titulo1() As String
        Get
            Return Me._TITULO1
        End Get
        Set(ByVal Value As String)
            Me._TITULO1 = Value
            Me._TITULOS(0) = Value
        End Set
    End Property

    Public Property Campo2() As String
        Get
            Return Me._CAMPO2
        End Get
        Set(ByVal Value As String)
            Me._CAMPO2 = Value
            Me._CAMPOS(1) = Value
            Me._CANTCAMPOS += IIf(Value <> String.Empty, 1, 0)
        End Set
    End Property

    Public Property Titulo2() As String
        Get
            Return Me._TITULO2
        End Get
        Set(ByVal Value As String)
            Me._TITULO2 = Value
            Me._TITULOS(1) = Value
        End Set
    End Property

    Public Property Campo3() As String
        Get
            Return Me._CAMPO3
        End Get
        Set(ByVal Value As String)
            Me._CAMPO3 = Value
            Me._CAMPOS(2) = Value
            Me._CANTCAMPOS += IIf(Value <> String.Empty, 1, 0)
        End Set
    End Property

    Public Property Titulo3() As String
        Get
            Return Me._TITULO3
        End Get
        Set(ByVal Value As String)
            Me._TITULO3 = Value
            Me._TITULOS(2) = Value
        End Set
    End Property

    Public Property Campo4() As String
        Get
            Return Me._CAMPO4
        End Get
        Set(ByVal Value As String)
            Me._CAMPO4 = Value
            Me._CAMPOS(3) = Value
            Me._CANTCAMPOS += IIf(Value <> String.Empty, 1, 0)
        End Set
    End Property

    Public Property Titulo4() As String
        Get
            Return Me._TITULO4
        End Get
        Set(ByVal Value As String)
            Me._TITULO4 = Value
            Me._TITULOS(3) = Value
        End Set
    End Property

    ''' <summary>
    ''' Works both ways: before showing it lists the values to pre-check, and after OK it holds the
    ''' checked values joined by commas. If the form closes any other way, the value passed in is
    ''' left unchanged.
    ''' </summary>
    Public Property Seleccion() As String
        Get
            Return Me._SELECTEDCHECK
        End Get
        Set(ByVal Value As String)
            Me._SELECTEDCHECK = Value
        End Set
    End Property

    ''' <summary>
    ''' Columns must exist before items are added, so that each item's subitems line up with the
    ''' column headers.
    ''' </summary>
    Private Sub ayudaMultiplex_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        procesarColumnas()
        desplegarInformacion()
    End Sub

    Private Sub btnSeleccionarTodo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionarTodo.Click
        Try
            For Each lstItem As ListViewItem In Me.lvDatos.Items
                lstItem.Checked = True
            Next
        Catch ex As Exception
            MessageBox.Show("btnSeleccionar." & ex.TargetSite.Name & ": " & ex.Message, "EVRERA", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnDeseleccionarTodo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeseleccionarTodo.Click
        Try
            For Each lstItem As ListViewItem In Me.lvDatos.Items
                lstItem.Checked = False
            Next
        Catch ex As Exception
            MessageBox.Show("btnDeseleccionarTodo_Click." & ex.TargetSite.Name & ": " & ex.Message, "EVRERA", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Collects the first-column text of every checked item and stores the result in Seleccion.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim i As Integer
        Dim strCodigoSeleccionado As String = String.Empty

        Try
            ''Reinicio la variable
            Me._SELECTEDCHECK = String.Empty

            ''Leo los Items Seleccionados
            Dim lvc As Windows.Forms.ListView.CheckedListViewItemCollection = Me.lvDatos.CheckedItems

            ' Checked items whose text is blank after trimming are skipped. For example, checked
            ' texts "A", " " and "B" produce "A,B".
            For i = 0 To lvc.Count - 1
                If lvc.Item(i).Text.Trim <> String.Empty Then
                    strCodigoSeleccionado += IIf(strCodigoSeleccionado.Trim = String.Empty, lvc.Item(i).Text.Trim, "," & lvc.Item(i).Text.Trim)
                End If
            Next

            ' Since the field was just cleared, this stores the new string whenever it has any
            ' non-blank content.
            If strCodigoSeleccionado.Trim <> Me._SELECTEDCHECK.Trim Then
                Me._SELECTEDCHECK = strCodigoSeleccionado
            End If

            Me.Close()
        Catch ex As Exception
            MessageBox.Show("btnDeseleccionarTodo_Click." & ex.TargetSite.Name & ": " & ex.Message, "EVRERA", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a column for each configured field, left-aligned, with its title as the header text.
    ''' </summary>
    Private Sub procesarColumnas()
        Try
            ' Campo1 always gets a column, even when empty, because it is the key shown as the
            ' item text.
            lvDatos.Columns.Add(Me._TITULO1, Me.AjustarAnchoColumna(Me._CAMPO1, Me._TITULO1), HorizontalAlignment.Left)
            Me.nColumnasCreadas += 1
            ' The same non-empty tests are used in desplegarInformacion, which keeps subitem
            ' counts matched to the columns.
            If Me._CAMPO2 <> String.Empty Then
                lvDatos.Columns.Add(Me._TITULO2, Me.AjustarAnchoColumna(Me._CAMPO2, Me._TITULO2), HorizontalAlignment.Left)
                Me.nColumnasCreadas += 1
            End If

            If Me._CAMPO3 <> String.Empty Then
                lvDatos.Columns.Add(Me._TITULO3, Me.AjustarAnchoColumna(Me._CAMPO3, Me._TITULO3), HorizontalAlignment.Left)
                Me.nColumnasCreadas += 1
            End If

            If Me._CAMPO4 <> String.Empty Then
                lvDatos.Columns.Add(Me._TITULO4, Me.AjustarAnchoColumna(Me._CAMPO4, Me._TITULO4), HorizontalAlignment.Left)
                Me.nColumnasCreadas += 1
            End If
        Catch ex As Exception
            MessageBox.Show("procesarColumnas." & ex.TargetSite.Name & ": " & ex.Message, "EVRERA", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the list from DataSource, one item per current row, sorted by Campo1.
    ''' </summary>
    Private Sub desplegarInformacion()
        Dim strArrayElemSeleccionados As String()
        Dim i As Integer
        Dim q As Integer
        Dim rowDatos As DataRow
        Dim liValor As ListViewItem
        Dim drItems As DataRow()

        Try
            ' Splits the incoming selection using the separator constant from the utilities class,
            ' not the literal comma that btnOK joins with.
            strArrayElemSeleccionados = Split(Me._SELECTEDCHECK, LORVAVEX.EVRERA.Classes.ClaseUtilidades2005.CORRENTENASA)

            ' An empty filter keeps every row, sorting is ascending on Campo1, and rows in the
            ' Deleted state are left out.
            drItems = Me._DATASOURCE.Select(String.Empty, Me._CAMPO1, DataViewRowState.CurrentRows)

            For q = 0 To drItems.Length - 1
                rowDatos = drItems(q)
                liValor = New ListViewItem(rowDatos.Item(Me._CAMPO1).ToString.Trim)

                If Me._CAMPO2 <> String.Empty Then
                    liValor.SubItems.Add(rowDatos.Item(Me._CAMPO2).ToString.Trim)
                End If

                If Me._CAMPO3 <> String.Empty Then
                    liValor.SubItems.Add(rowDatos.Item(Me._CAMPO3).ToString.Trim)
                End If

                If Me._CAMPO4 <> String.Empty Then
                    liValor.SubItems.Add(rowDatos.Item(Me._CAMPO4).ToString.Trim)
                End If

                ' Null and blank tokens are ignored. A row is checked when its trimmed Campo1
                ' value equals any trimmed token, and duplicate tokens just check it again.
                For i = 0 To strArrayElemSeleccionados.Length - 1
                    If Not strArrayElemSeleccionados(i) Is Nothing Then
                        If strArrayElemSeleccionados(i).Trim <> String.Empty Then
                            If rowDatos.Item(Me._CAMPO1).ToString.Trim = strArrayElemSeleccionados(i).Trim Then
                                liValor.Checked = True
                            End If
                        End If
                    End If
                Next

                lvDatos.Items.Add(liValor)
            Next
        Catch ex As Exception
            MessageBox.Show("desplegarInformacion." & ex.TargetSite.Name & ": " & ex.Message, "EVRERA", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a pixel width wide enough for the title and for every value of the field across all
    ''' rows, including rows in the Deleted state.
    ''' </summary>
    Private Function AjustarAnchoColumna(ByVal Campo As String, ByVal Titulo As String) As Integer
        Dim IAncho As Integer = 0
        Dim iRegistros As Integer = Me._DATASOURCE.Rows.Count

        ' Measures with the list view's own device and font. The graphics object is released after
        ' the loop but is not released if measuring throws.
        Dim grafico As Graphics = Graphics.FromHwnd(lvDatos.Handle)
        Dim sformat As New StringFormat(StringFormat.GenericTypographic)

        ' The 500 caps the layout width passed to MeasureString.
        Dim tamaño As SizeF = grafico.MeasureString(Titulo, lvDatos.Font, 500, sformat)
        ' The title width plus 20 is the starting width.
        IAncho = CInt(tamaño.Width + 20)

        For i As Integer = 0 To iRegistros - 1
            tamaño = grafico.MeasureString(Me._DATASOURCE.Rows(i).Item(Campo).ToString, lvDatos.Font, 500, sformat)

            ' A raw cell width is compared with the already padded width. For example, a title of
            ' 80 gives 100: a cell of 90 leaves it at 100, while a cell of 110 raises it to 130.
            If tamaño.Width > IAncho Then IAncho = CInt(tamaño.Width + 20)
        Next

        grafico.Dispose()

        ' Another 20 is added on return, so the 130 from the example above becomes a column width
        ' of 150.
        Return IAncho + 20
    End Function

End Class
End Namespace
