' Shows a modal lookup list over a table. The constructor takes the table, a start word and up to
' three key columns with their titles, and the form works on its own copy of that table. On load,
' AutoSize gives one sized grid column to each key and every other column is hidden at zero width;
' the rows whose first key matches the word are then copied into a second table bound to the grid.
' Filtrar repeats that match each time the filter box changes or a key column raises EnterDown.
' OK, Enter or a double click looks up the current grid row by its first two keys and leaves it in
' RowSelected before the form is disposed.
Namespace Forms
Public Class AyudaF4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' tabla holds every row of the form's copy and is only read when filtering; tabla2 is its
    ''' schema clone, holding just the rows that passed the last filter, and is what the grid shows
    ''' and what OK searches.
    ''' </summary>
    Private tabla, tabla2 As New DataTable
    ''' <summary>
    ''' ColumnaFiltrado1 drives all filtering; the second key joins it only when OK looks up the
    ''' chosen row, and the third is only shown. An empty name means that key is not used.
    ''' </summary>
    Private ColumnaFiltrado1, ColumnaFiltrado2, ColumnaFiltrado3, TituloColumna1, TituloColumna2, TituloColumna3 As String
    Private PalabraFiltro As String
    ''' <summary>
    ''' Set by OK to a row of tabla2, not of the caller's table; stays Nothing when the list was
    ''' empty, nothing matched or the dialog was cancelled.
    ''' </summary>
    Public RowSelected As DataRow

#Region " Codigo generado por el Diseñador de Windows Forms "

    ''' <summary>
    ''' With this constructor tabla stays an empty table, so Load shows the no-results message and
    ''' closes.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal TablaAyuda As DataTable, ByVal PalabraFiltro As String, ByVal Columna1 As String, ByVal TituloColumna1 As String, Optional ByVal Columna2 As String = "", Optional ByVal TituloColumna2 As String = "", Optional ByVal Columna3 As String = "", Optional ByVal TituloColumna3 As String = "")
        MyBase.New()

        ' A copy, so the empty texts written for null keys (AutoSize) stay out of the caller's table.
        tabla = TablaAyuda.Copy
        ' Load resets this to empty when a date key can't read it.
        Me.PalabraFiltro = PalabraFiltro
        ColumnaFiltrado1 = Columna1
        ColumnaFiltrado2 = Columna2
        ColumnaFiltrado3 = Columna3
        Me.TituloColumna1 = TituloColumna1
        Me.TituloColumna2 = TituloColumna2
        Me.TituloColumna3 = TituloColumna3

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' Sum of the widths AutoSize gives the key columns; Load sizes the form from it.
    ''' </summary>
    Private AncWTot As Double
    ''' <summary>
    ''' The single grid style. Key columns are added first, in key order, and the hidden ones after
    ''' them, so grid columns 0 and 1 are the first two keys, which OK relies on.
    ''' </summary>
    Private estilo As New DataGridTableStyle

    Private Sub AyudaF4_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' With no rows, the form closes before anything is bound and RowSelected stays Nothing.
        ' It closes as Cancel rather than being disposed, so the caller's ShowDialog returns.
        If tabla.Rows.Count = 0 Then
            MessageBox.Show("No se encontraron resultados.", "Evrera.Net", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.DialogResult = DialogResult.Cancel
            Exit Sub
        End If

        ' Clone copies the columns but no rows, so the grid starts empty until the filter below
        ' fills it.
        tabla2 = tabla.Clone

        ' If this changes the box's text, TextChanged already runs Filtrar; the clear before the
        ' import below replaces what it put into tabla2.
        Me.tbFiltro.Text = Me.PalabraFiltro

        ' The grid matches a style to its table by name, and Clone keeps tabla's name.
        estilo.MappingName = tabla2.TableName
        estilo.AlternatingBackColor = Color.GhostWhite
        estilo.BackColor = Color.GhostWhite
        estilo.ForeColor = Color.MidnightBlue
        estilo.GridLineColor = Color.RoyalBlue
        estilo.HeaderBackColor = Color.MidnightBlue
        estilo.HeaderFont = New Font("Tahoma", 8, FontStyle.Bold)
        estilo.HeaderForeColor = Color.Lavender
        estilo.LinkColor = Color.Teal
        estilo.SelectionBackColor = Color.MediumSlateBlue
        estilo.SelectionForeColor = Color.White

        Me.dgAyuda.DataSource = tabla2

        ' Each call adds one sized column for a named key; an empty name matches no column and
        ' adds nothing. The names given must exist in the table, since the width step below looks
        ' them up by name.
        AutoSize(ColumnaFiltrado1, TituloColumna1)
        AutoSize(ColumnaFiltrado2, TituloColumna2)
        AutoSize(ColumnaFiltrado3, TituloColumna3)
        ' The form is the column widths plus 85. Below 320 it is held at 320 and the last key in
        ' use takes the slack: the other keys' widths (AncWTot less its own) and 57 are taken from
        ' the grid width. With a grid 300 wide, AncWTot 150 and a last column of 50, it becomes
        ' 300 - 150 + 50 - 57 = 143.
        If AncWTot + 85 < 320 Then
            Me.Width = 320
            If ColumnaFiltrado3 <> String.Empty Then
                estilo.GridColumnStyles.Item(ColumnaFiltrado3).Width = Me.dgAyuda.Width - AncWTot + estilo.GridColumnStyles.Item(ColumnaFiltrado3).Width - 57
            ElseIf ColumnaFiltrado2 <> String.Empty Then
                estilo.GridColumnStyles.Item(ColumnaFiltrado2).Width = Me.dgAyuda.Width - AncWTot + estilo.GridColumnStyles.Item(ColumnaFiltrado2).Width - 57
            Else
                estilo.GridColumnStyles.Item(ColumnaFiltrado1).Width = Me.dgAyuda.Width - AncWTot + estilo.GridColumnStyles.Item(ColumnaFiltrado1).Width - 57
            End If
        Else
            Me.Width = AncWTot + 85
        End If

        Dim dc As DataColumn
        For Each dc In tabla2.Columns
            ' Every column that is no key gets a zero-width, headerless style, so it stays in each
            ' row, and in RowSelected, but can't be seen.
            If dc.ColumnName <> ColumnaFiltrado1 And dc.ColumnName <> ColumnaFiltrado2 And dc.ColumnName <> ColumnaFiltrado3 Then
                Dim tc As New DataGridTextBoxColumn
                tc.MappingName = dc.ColumnName
                tc.Width = 0
                tc.NullText = String.Empty
                tc.HeaderText = String.Empty

                estilo.GridColumnStyles.Add(tc)
            End If
        Next
        ' Added only after all its columns exist; the grid shows them in the style's order.
        dgAyuda.TableStyles.Add(estilo)

        Dim RowsFiltradas() As DataRow
        If tabla.Columns.Item(ColumnaFiltrado1).DataType.Equals(Type.GetType("System.String")) Then
            ' Text keys match by prefix: ab shows every key starting with ab. Quotes are doubled
            ' so the typed text stays inside the literal.
            RowsFiltradas = tabla.Select(ColumnaFiltrado1 & " LIKE '" & PalabraFiltro.Replace("'", "''") & "%'")
        ElseIf tabla.Columns.Item(ColumnaFiltrado1).DataType.Equals(Type.GetType("System.DateTime")) Then
            Try
                ' CDate reads the text as the user's culture writes dates, and the filter gets the
                ' date in the invariant form it reads. If CDate fails, the filter falls back to IS
                ' NULL and the box is cleared.
                Dim fecha As Date = CDate(PalabraFiltro)
                RowsFiltradas = tabla.Select(ColumnaFiltrado1 & "=#" & fecha.ToString(Globalization.CultureInfo.InvariantCulture) & "#")
            Catch
                RowsFiltradas = tabla.Select(ColumnaFiltrado1 & " IS NULL")
                Me.tbFiltro.Text = String.Empty
                PalabraFiltro = String.Empty
            End Try
        Else
            ' The text is parsed only to check that it is a number and then goes into the
            ' expression as typed: 12.5 gives Key = 12.5.
            If Decimal.TryParse(PalabraFiltro, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Nothing) Then
                RowsFiltradas = tabla.Select(ColumnaFiltrado1 & " = " & PalabraFiltro)
            Else
                ' When the box holds no number (it is empty, or letters or a sign alone) there is no
                ' value to compare with, so only rows whose key is null are shown.
                RowsFiltradas = tabla.Select(ColumnaFiltrado1 & " IS NULL")
            End If

        End If
        ' ImportRow copies each match into tabla2, whose columns equal tabla's through Clone.
        tabla2.Rows.Clear()
        For fila = 0 To RowsFiltradas.Length - 1
            tabla2.ImportRow(RowsFiltradas(fila))
        Next

    End Sub

    ''' <summary>
    ''' Measures with the grid's font and a layout width of 500, so longer text is capped at 500.
    ''' The widest of the column's Caption (not the Header shown) and every value in tabla wins,
    ''' plus 7: a widest value of 93.4 gives CInt(100.4) = 100.
    ''' </summary>
    Public Sub AutoSize(ByVal Columna As String, ByVal Header As String)

        Dim g As Graphics = Graphics.FromHwnd(Me.dgAyuda.Handle)
        Dim stringFormat As New StringFormat(StringFormat.GenericTypographic)
        For Each coltab As DataColumn In tabla2.Columns
            If coltab.ColumnName = Columna Then
                Dim sizeFormat As SizeF = g.MeasureString(coltab.Caption, Me.dgAyuda.Font, 500, stringFormat)
                For Each row As DataRow In tabla.Rows
                    ' A null text key becomes String.Empty in tabla (the form's copy), so the LIKE
                    ' filter and OK find it; a null number or date can't hold it and is measured as
                    ' an empty text.
                    If row.Item(Columna).Equals(DBNull.Value) AndAlso coltab.DataType.Equals(Type.GetType("System.String")) Then
                        row.Item(Columna) = String.Empty
                    End If
                    If g.MeasureString(row.Item(Columna).ToString(), Me.dgAyuda.Font, 500, stringFormat).Width > sizeFormat.Width Then
                        ' Measured again with trailing spaces cut, so padding doesn't widen the
                        ' column; later values compare against this trimmed width.
                        sizeFormat = g.MeasureString(row.Item(Columna).ToString().TrimEnd(), Me.dgAyuda.Font, 500, stringFormat)
                    End If
                Next

                ' Filtrar is hooked to this column's EnterDown event.
                Dim tc As New LORVAVEX.EVRERA.Components.txtEnterEvent
                tc.MappingName = coltab.ColumnName
                If sizeFormat.Width >= 500 Then
                    tc.Width = 500
                Else
                    tc.Width = CInt(sizeFormat.Width + 7)
                End If
                AncWTot += tc.Width
                tc.NullText = String.Empty
                tc.HeaderText = Header

                AddHandler tc.EnterDown, AddressOf Filtrar
                estilo.GridColumnStyles.Add(tc)
                ' Each call adds at most one column.
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same three matches as Load, but on the box's current text and without touching
    ''' PalabraFiltro; runs on every text change and on a key column's EnterDown.
    ''' </summary>
    Private Sub Filtrar(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbFiltro.TextChanged

        tabla2.Rows.Clear()
        Dim RowsFiltradas() As DataRow
        If tabla.Columns.Item(ColumnaFiltrado1).DataType.Equals(Type.GetType("System.String")) Then
            RowsFiltradas = tabla.Select(ColumnaFiltrado1 & " LIKE '" & Me.tbFiltro.Text.Replace("'", "''") & "%'")
        ElseIf tabla.Columns.Item(ColumnaFiltrado1).DataType.Equals(Type.GetType("System.DateTime")) Then
            Try
                Dim fecha As Date = CDate(Me.tbFiltro.Text)
                RowsFiltradas = tabla.Select(ColumnaFiltrado1 & "=#" & fecha.ToString(Globalization.CultureInfo.InvariantCulture) & "#")
            Catch
                RowsFiltradas = tabla.Select(ColumnaFiltrado1 & " IS NULL")
                Me.tbFiltro.Text = String.Empty
            End Try
        Else
            If Decimal.TryParse(Me.tbFiltro.Text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Nothing) Then
                ' As in Load, the typed text goes into the expression as it is.
                RowsFiltradas = tabla.Select(ColumnaFiltrado1 & " = " & Me.tbFiltro.Text)
            Else
                RowsFiltradas = tabla.Select(ColumnaFiltrado1 & " IS NULL")
            End If
        End If
        ' Text that is no date clears tbFiltro above, which has already run Filtrar again and
        ' filled tabla2.
        tabla2.Rows.Clear()
        For fila = 0 To RowsFiltradas.Length - 1
            tabla2.ImportRow(RowsFiltradas(fila))
        Next

    End Sub

    ''' <summary>
    ''' An empty list closes with RowSelected untouched. Otherwise the current grid row's first key,
    ''' and second when given, are written back into a Select on tabla2: text and dates through
    ''' Literal, numbers as they are. A text key AB'C and a number key 7 give A='AB''C' AND B = 7.
    ''' When two rows share both keys, the first found wins.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If tabla2.Rows.Count = 0 Then
            Me.Dispose()
            Exit Sub
        End If
        Dim RowsFiltradas() As DataRow
        If tabla.Columns.Item(ColumnaFiltrado1).DataType.Equals(Type.GetType("System.String")) Or tabla.Columns.Item(ColumnaFiltrado1).DataType.Equals(Type.GetType("System.DateTime")) Then
            If ColumnaFiltrado2 <> String.Empty Then
                If tabla.Columns.Item(ColumnaFiltrado2).DataType.Equals(Type.GetType("System.String")) Or tabla.Columns.Item(ColumnaFiltrado2).DataType.Equals(Type.GetType("System.DateTime")) Then
                    RowsFiltradas = tabla2.Select(ColumnaFiltrado1 & "=" & Literal(ColumnaFiltrado1, dgAyuda.Item(dgAyuda.CurrentRowIndex, 0)) & " AND " & ColumnaFiltrado2 & "=" & Literal(ColumnaFiltrado2, dgAyuda.Item(dgAyuda.CurrentRowIndex, 1)))
                Else
                    RowsFiltradas = tabla2.Select(ColumnaFiltrado1 & "=" & Literal(ColumnaFiltrado1, dgAyuda.Item(dgAyuda.CurrentRowIndex, 0)) & " AND " & ColumnaFiltrado2 & " = " & dgAyuda.Item(dgAyuda.CurrentRowIndex, 1))
                End If
            Else
                RowsFiltradas = tabla2.Select(ColumnaFiltrado1 & "=" & Literal(ColumnaFiltrado1, dgAyuda.Item(dgAyuda.CurrentRowIndex, 0)))
            End If
        Else
            If ColumnaFiltrado2 <> String.Empty Then
                If tabla.Columns.Item(ColumnaFiltrado2).DataType.Equals(Type.GetType("System.String")) Or tabla.Columns.Item(ColumnaFiltrado2).DataType.Equals(Type.GetType("System.DateTime")) Then
                    RowsFiltradas = tabla2.Select(ColumnaFiltrado1 & " = " & dgAyuda.Item(dgAyuda.CurrentRowIndex, 0) & " AND " & ColumnaFiltrado2 & "=" & Literal(ColumnaFiltrado2, dgAyuda.Item(dgAyuda.CurrentRowIndex, 1)))
                Else
                    RowsFiltradas = tabla2.Select(ColumnaFiltrado1 & " = " & dgAyuda.Item(dgAyuda.CurrentRowIndex, 0) & " AND " & ColumnaFiltrado2 & " = " & dgAyuda.Item(dgAyuda.CurrentRowIndex, 1))
                End If
            Else
                RowsFiltradas = tabla2.Select(ColumnaFiltrado1 & " = " & dgAyuda.Item(dgAyuda.CurrentRowIndex, 0))
            End If
        End If

        If RowsFiltradas.Length <> 0 Then
            RowSelected = RowsFiltradas(0)
        End If

        ' Dispose closes the dialog; the caller reads RowSelected afterwards.
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' A key value written for the filter: text between quotes, a date between # in the invariant
    ''' form the filter reads.
    ''' </summary>
    Private Function Literal(ByVal Columna As String, ByVal Valor As Object) As String
        ' Called only for keys of type String or DateTime, so a value that is not text is read as
        ' a date.
        If tabla.Columns.Item(Columna).DataType.Equals(Type.GetType("System.String")) Then
            Return "'" & CStr(Valor).Replace("'", "''") & "'"
        End If
        Return "#" & CDate(Valor).ToString(Globalization.CultureInfo.InvariantCulture) & "#"
    End Function

    ''' <summary>
    ''' Closing here leaves RowSelected Nothing, since only OK sets it.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Dispose()
    End Sub

    Private Sub dgAyuda_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dgAyuda.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' btnOK_Click reads neither argument, so what is passed here has no effect.
            btnOK_Click(MouseButtons, EventArgs.Empty)
        End If
    End Sub

    Private Sub dgAyuda_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgAyuda.DoubleClick
        btnOK_Click(MouseButtons, EventArgs.Empty)
    End Sub

    Private Sub tbFiltro_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbFiltro.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter in the filter box confirms the grid's current row without moving focus to the
            ' grid.
            btnOK_Click(MouseButtons, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Runs the same confirm step as the OK button, a double click and Enter.
    ''' </summary>
    Private Sub Aceptar()
        btnOK_Click(MouseButtons, EventArgs.Empty)
    End Sub
End Class
End Namespace
