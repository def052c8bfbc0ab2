Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Windows.Forms
Imports LORVAVEX.EVRERA.BusinessLayer
Imports LORVAVEX.EVRERA.Components
Imports LORVAVEX.EVRERA.Controls
Imports LORVAVEX.EVRERA.Forms

''' <summary>The dialogs and controls that need no database (and frmLlenaTabla), driven as a caller
''' and a user would under Xvfb.</summary>
Public Class DialogTests

    ''' <summary>
    ''' Builds a table named Datos from "Name" or "Name:Type" specs, where Type is a System type
    ''' name such as Int32, Decimal or DateTime. A column without a type is String. Each row array
    ''' must list its values in column order.
    ''' </summary>
    Private Shared Function Table(columns As String, ParamArray rows As Object()()) As DataTable
        Dim t As New DataTable("Datos")
        ' Names are not trimmed, so a spec such as "clave " keeps its trailing space.
        For Each c In columns.Split(","c)
            Dim parts = c.Split(":"c)
            t.Columns.Add(parts(0), If(parts.Length > 1, Type.GetType("System." & parts(1)), GetType(String)))
        Next
        For Each r In rows
            t.Rows.Add(r)
        Next
        Return t
    End Function

    ''' <summary>
    ''' Reads one column as strings; DBNull comes out as "".
    ''' </summary>
    Private Shared Function Column(t As DataTable, name As String) As String()
        Return t.Rows.Cast(Of DataRow).Select(Function(r) r(name).ToString()).ToArray()
    End Function

    ''' <summary>
    ''' A function, so each test gets a fresh table. Its rows are out of key order: C13, B02, A01.
    ''' </summary>
    Private Shared ReadOnly Clientes As Func(Of DataTable) =
        Function() Table("Clave,Nombre", {"C13", "Gamma"}, {"B02", "Beta"}, {"A01", "Alfa"})

    <Fact>
    Public Sub AyudaReturnsTheRowPickedWithEnter()
        ' Any message box the dialog shows is closed and recorded; the test expects none.
        Using boxes As New MessageBoxes
            ' With Filtro "1" on Clave, the grid keeps A01 and C13, drops B02, and shows them in
            ' key order.
            Dim f As New ayuda(Clientes()) With {.Campo1 = "Clave", .Titulo1 = "Clave", .Campo2 = "Nombre", .Titulo2 = "Nombre", .Filtro = "1"}
            f.Show()
            Snap(f, "ayuda")
            Dim grid = Ctl(Of customGrid_)(f, "grdAyuda")
            Assert.Equal({"A01", "C13"}, Column(grid.DataSource, "Clave"))
            ' Down moves from the first row to C13, and Enter picks it and closes the form.
            Keys(grid, "{DOWN}{ENTER}")
            Assert.True(f.IsDisposed)
            Assert.Equal("Gamma", f.SelectedRow("Nombre"))
            Assert.Empty(boxes.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub AyudaFiltersANumberColumnOnTheValueGiven()
        Using boxes As New MessageBoxes
            ' The same numeric table is opened with a filter and without one, and each form is
            ' disposed before its assertion.
            For Each filtro In {"12", ""}
                Dim f As New ayuda(Table("Id:Int32,Nombre", {12, "Doce"}, {2, "Dos"}, {1, "Uno"})) With {.Campo1 = "Id", .Campo2 = "Nombre", .Filtro = filtro}
                f.Show()
                Pump()
                Dim shown = Column(Ctl(Of customGrid_)(f, "grdAyuda").DataSource, "Id")
                f.Dispose()
                ' Without a filter the Int32 keys sort as numbers (1, 2, 12), not as text, which
                ' would put 12 before 2.
                Assert.Equal(If(filtro = "", {"1", "2", "12"}, {"12"}), shown)
            Next
            Assert.Empty(boxes.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub AyudaMultipleReturnsTheTickedValues()
        ' The parentheses make each case an array literal: first two items ticked, then all three.
        For Each ticked In {({0, 2}), ({0, 1, 2})}
            Dim f As New ayudaMultiple With {.DataSource = Clientes(), .Display = "Nombre", .Valor = "Clave"}
            f.Show()
            Pump()
            Dim lista = Ctl(Of CheckedListBox)(f, "clbLista")
            ' Items keep the table's order, not the key order, and show the Display column.
            Assert.Equal({"Gamma", "Beta", "Alfa"}, lista.Items.Cast(Of Object).Select(Function(i) lista.GetItemText(i)).ToArray())
            For Each i In ticked
                lista.SetItemChecked(i, True)
            Next
            Snap(f, "ayudaMultiple")
            Ctl(Of Button)(f, "btnAceptar").PerformClick()
            Assert.True(f.IsDisposed)
            If ticked.Length = 2 Then
                Assert.Equal("Selección Múltiple", f.Seleccion)
                ' Valores has one slot per item. The ticked keys fill it from the start in list
                ' order, and the unused slot stays Nothing.
                Assert.Equal({"C13", "A01", Nothing}, CType(f.Valores, String()))
            Else
                ' Every item ticked is the same as none: all of them.
                Assert.Equal("Todas", f.Seleccion)
                Assert.Null(f.Valores)
            End If
        Next
    End Sub

    <Fact>
    Public Sub AyudaMultipleTicksAndUnticksEveryItem()
        Dim f As New ayudaMultiple With {.DataSource = Clientes(), .Display = "Nombre", .Valor = "Clave"}
        f.Show()
        Pump()
        Dim lista = Ctl(Of CheckedListBox)(f, "clbLista")
        lista.SetItemChecked(1, True)
        Ctl(Of Button)(f, "btnSeleccionar").PerformClick()
        ' btnSeleccionar ticks every item, whatever was ticked before.
        Assert.Equal({0, 1, 2}, lista.CheckedIndices.Cast(Of Integer).ToArray())
        Ctl(Of Button)(f, "btnCancelar").PerformClick()
        ' btnCancelar clears every tick.
        Assert.Empty(lista.CheckedIndices)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub AyudaMultiplexReturnsTheTickedCodes()
        ' The incoming Seleccion is split at commas and trimmed: " B02 " ticks B02, and X, which
        ' matches no row, is ignored.
        Dim f As New ayudaMultiplex With {.DataSource = Clientes(), .Campo1 = "Clave", .Titulo1 = "Clave", .Campo2 = "Nombre", .Titulo2 = "Nombre", .Seleccion = " B02 ,X"}
        f.Show()
        Pump()
        Snap(f, "ayudaMultiplex")
        Dim lista = Ctl(Of ListView)(f, "lvDatos")
        Dim ticks = Function() lista.Items.Cast(Of ListViewItem).Where(Function(i) i.Checked).Select(Function(i) i.Text).ToArray()
        ' The list shows rows in key order, whatever the table's order.
        Assert.Equal({"A01", "B02", "C13"}, lista.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
        Assert.Equal({"B02"}, ticks())
        Ctl(Of Button)(f, "btnSeleccionarTodo").PerformClick()
        Assert.Equal({"A01", "B02", "C13"}, ticks())
        Ctl(Of Button)(f, "btnDeseleccionarTodo").PerformClick()
        Assert.Empty(ticks())
        lista.Items(0).Checked = True
        lista.Items(2).Checked = True
        Ctl(Of Button)(f, "btnOk").PerformClick()
        Assert.True(f.IsDisposed)
        ' The ticked keys come back joined by commas without spaces, in list order.
        Assert.Equal("A01,C13", f.Seleccion)
    End Sub

    <Fact>
    Public Sub AyudaF4ReturnsTheRowPickedAfterFiltering()
        Dim datos = Table("Clave,Nombre,Saldo:Decimal", {"A01", "Alfa", 1D}, {"B01", "Beta uno", 2D}, {"B02", "Beta dos", 3D}, {"BB1", "Bebe", 4D})
        ' The initial filter "B" already drops A01.
        Dim f As New AyudaF4(datos, "B", "Clave", "Clave", "Nombre", "Nombre")
        f.Show()
        Pump()
        Snap(f, "AyudaF4")
        Dim shown = Function() Column(Ctl(Of DataGridEnterEvent)(f, "dgAyuda").DataSource, "Clave")
        Assert.Equal({"B01", "B02", "BB1"}, shown())
        Dim filtro = Ctl(Of TextBox)(f, "tbFiltro")
        ' {END} puts the caret after the "B", so the filter becomes "B0" and BB1 drops out.
        Keys(filtro, "{END}0")
        Assert.Equal({"B01", "B02"}, shown())
        ' The row is picked by narrowing the filter to it: Mono's DataGrid keeps its current row
        ' at the first once rows are added to the emptied table it shows.
        Keys(filtro, "2{ENTER}")
        Assert.True(f.IsDisposed)
        ' RowSelected is the whole DataRow that was picked, so other columns, such as the Decimal
        ' Saldo, are read from it.
        Assert.Equal(3D, f.RowSelected("Saldo"))
        ' Date and number keys, some null, under a day-first culture: the caller's table stays as
        ' given, a date is read as typed, and text that is no date or number shows the null rows once.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' es-MX reads dates day first; the Finally restores the thread's culture even when an
        ' assertion fails.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-MX")
        Try
            ' VB date literals are month first, so the first row falls in March and the second in
            ' April, as their names say. The third row has a null date and a null name.
            Dim fechas = Table("Fecha:DateTime,Nombre,Id:Int32", {#3/4/2024#, "Marzo", 1}, {#4/3/2024#, "Abril", 2}, {DBNull.Value, DBNull.Value, 3})
            f = New AyudaF4(fechas, "", "Fecha", "Fecha", "Nombre", "Nombre")
            f.Show()
            Pump()
            ' The second column's header comes from the title passed to the constructor.
            Assert.Equal("Nombre", Ctl(Of DataGridEnterEvent)(f, "dgAyuda").TableStyles(0).GridColumnStyles(1).HeaderText)
            Dim ids = Function() Column(Ctl(Of DataGridEnterEvent)(f, "dgAyuda").DataSource, "Id")
            filtro = Ctl(Of TextBox)(f, "tbFiltro")
            filtro.Text = "x"
            ' "x" is no date, so only the row with a null date (Id 3) remains.
            Assert.Equal({"3"}, ids())
            filtro.Text = "04/03/2024"
            ' Read day first, the typed text matches the March row, Id 1, not the April one.
            Assert.Equal({"1"}, ids())
            Keys(filtro, "{ENTER}")
            Assert.Equal(1, f.RowSelected("Id"))
            ' Filtering has not written into the caller's table: the null row is still null.
            Assert.True(IsDBNull(fechas.Rows(2)("Fecha")) AndAlso IsDBNull(fechas.Rows(2)("Nombre")))
            f = New AyudaF4(Table("Id:Int32,Nombre", {1, "Uno"}, {12, "Doce"}, {DBNull.Value, "Nada"}), "1", "Id", "Id", "Nombre", "Nombre")
            f.Show()
            Pump()
            filtro = Ctl(Of TextBox)(f, "tbFiltro")
            ' On the Int32 key, "1" matches only the value 1, not 12 as a text match would.
            Assert.Equal({"Uno"}, Column(Ctl(Of DataGridEnterEvent)(f, "dgAyuda").DataSource, "Nombre"))
            Keys(filtro, "{END}a")
            ' "1a" is no number, so only the row with a null Id stays.
            Assert.Equal({"Nada"}, Column(Ctl(Of DataGridEnterEvent)(f, "dgAyuda").DataSource, "Nombre"))
            f.Dispose()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub AyudaF4OnAnEmptyTableSaysSoAndCloses()
        Using boxes As New MessageBoxes
            Dim f As New AyudaF4(Table("Clave,Nombre"), "", "Clave", "Clave")
            ' On an empty table the dialog shows its message and closes itself with Cancel,
            ' leaving no row selected.
            Assert.Equal(DialogResult.Cancel, f.ShowDialog())
            Assert.Null(f.RowSelected)
            Assert.Equal({"No se encontraron resultados."}, boxes.Texts)
            f.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub ServerZeroClientConfigSavesHostAndPortAndRefusesBadOnes()
        ' Enabled is left at its default, and the dialog starts with its host field disabled.
        Dim info As New CLS_ServerZeroClient.ConnectionInfo With {.HostName = "", .Port = 3578}
        Dim f As New ServerZeroClientConfig With {.ConnectionInfo = info}
        Using boxes As New MessageBoxes
            ' ShowDialog blocks, so the steps run from the dialog's own message loop once it is
            ' shown.
            Dim result = ShowDialog(f, Sub()
                                           Dim host = Ctl(Of TextBox)(f, "TextEdit1"), port = Ctl(Of NumericUpDown)(f, "SpinEdit1")
                                           Dim save = Ctl(Of Button)(f, "btnSave")
                                           Assert.False(host.Enabled)
                                           Ctl(Of CheckBox)(f, "CheckEdit1").Checked = True
                                           Assert.True(host.Enabled AndAlso port.Enabled)
                                           Assert.Equal(3578D, port.Value)
                                           Snap(f, "ServerZeroClientConfig")
                                           ' Saving with the host still empty shows the first
                                           ' message and keeps the dialog open.
                                           save.PerformClick()
                                           Pump()
                                           Keys(host, "127.0.0.1")
                                           ' NumericUpDown throws when Value exceeds Maximum, so
                                           ' the spin control's range goes past 65535. The save
                                           ' then refuses 70000 with the second message.
                                           port.Value = 70000
                                           save.PerformClick()
                                           Pump()
                                           ' The refused saves leave the dialog open and copy
                                           ' nothing into the ConnectionInfo yet.
                                           Assert.Equal(DialogResult.None, f.DialogResult)
                                           Assert.Equal("", info.HostName)
                                           port.Value = 4100
                                           ' A valid save closes the dialog with OK and writes
                                           ' host, port and Enabled back into info.
                                           save.PerformClick()
                                       End Sub)
            Assert.Equal(DialogResult.OK, result)
            Assert.Equal({"Host name is required.", "Port value must be between 0 and 65535."}, boxes.Texts)
        End Using
        Assert.True(info.Enabled)
        Assert.Equal("127.0.0.1", info.HostName)
        Assert.Equal(4100, info.Port)
    End Sub

    <Fact>
    Public Sub CalculadoraHandsBackTheResultOfTheKeysTyped()
        ' The digit keys' captions are hidden texts (am.gs), so the digits are typed on the keyboard.
        For Each accept In {True, False}
            ' A new calculator for each pass: once accepted, once cancelled.
            Dim f As New Calculadora
            Dim target As New TextBox With {.Text = "sin cambio"}
            ' Calcula_ shows the dialog modally and blocks, so the keys are sent from the dialog's
            ' own loop through WhenShown.
            Dim run = WhenShown(f, Sub()
                                    Dim display = Ctl(Of TextBox)(f, "Resultado")
                                    ' "=" applies the pending addition: 12 + 30 = 42.
                                    Keys(display, "12+30=")
                                    Assert.Equal("42", display.Text)
                                    Keys(display, "96")
                                    Ctl(Of Button)(f, "BotonDiv").PerformClick()
                                    Keys(display, "4")
                                    Ctl(Of Button)(f, "BotonIgual").PerformClick()
                                    ' 96 / 4 = 24, this time using the division and equals buttons
                                    ' instead of keys.
                                    Assert.Equal("24", display.Text)
                                    Snap(f, "Calculadora")
                                    Ctl(Of Button)(f, If(accept, "ButtonAceptar", "ButtonCancel")).PerformClick()
                                End Sub)
            ' On accept the result is written into the target box and returned. On cancel the box
            ' keeps its text and 0 is returned.
            Dim result = f.Calcula_(target)
            ' Rethrows here any failure in the steps, which WhenShown caught on the dialog's loop.
            run.Check()
            Assert.Equal(If(accept, "24", "sin cambio"), target.Text)
            Assert.Equal(If(accept, 24.0, 0.0), result)
        Next
    End Sub

    <Fact>
    Public Sub CalculadoraOperatorKeysApplyTheOperationPressedBefore()
        Dim f As New Calculadora
        f.Show()
        Dim display = Ctl(Of TextBox)(f, "Resultado")
        ' An operator key first applies the previous operator: "-" completes 7 * 6 and shows 42.
        Keys(display, "7*6-")
        Assert.Equal("42", display.Text)
        ' The pending subtraction gives 42 - 2 = 40.
        Keys(display, "2=")
        Assert.Equal("40", display.Text)
        ' Evaluation runs left to right with no precedence: 9 - 3 = 6, then 6 * 2 = 12, not 9 - 6
        ' = 3.
        Keys(display, "9-3*2=")
        Assert.Equal("12", display.Text)
        ' The second "+" shows the running total 2 + 3 = 5.
        Keys(display, "2+3+")
        Assert.Equal("5", display.Text)
        ' Dividing by zero shows its message (a hidden text) and drops the pending operation.
        Keys(display, "8/0+")
        Assert.Equal(am.gs(1897515855), display.Text)
        ' With the operation dropped, "5=" just shows 5.
        Keys(display, "5=")
        Assert.Equal("5", display.Text)
        ' The point after an operator starts the next number (its texts are hidden).
        Keys(display, "+")
        Ctl(Of Button)(f, "BotonPunto").PerformClick()
        Keys(display, "2")
        Assert.Equal(am.gs(1897515844) & "2", display.Text)
        ' The square root reads a fraction as the culture writes it.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' es-ES writes fractions with a comma, so "6,25" is 6.25, whose square root 2.5 is shown
        ' as "2,5". The culture is restored before the assertion.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
        display.Text = "6,25"
        Ctl(Of Button)(f, "BotonRaiz").PerformClick()
        Threading.Thread.CurrentThread.CurrentCulture = culture
        Assert.Equal("2,5", display.Text)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub FrmLlenaTablaLoadsTheRowsOfAQuery()
        ' The SQL server comes from the environment, and the test creates its table in master.
        Dim conn = "Data Source=" & Environment.GetEnvironmentVariable("LORVAVEX_SQL_SERVER") & ";Initial Catalog=master;User ID=sa;Password=x"
        Using cn As New SqlConnection(conn), cmd As New SqlCommand("CREATE TABLE LlenaTabla (Id INT, Concepto NVARCHAR(40)); " &
                "INSERT INTO LlenaTabla VALUES (1, N'Renta'); INSERT INTO LlenaTabla VALUES (2, N'Luz'); INSERT INTO LlenaTabla VALUES (3, N'Agua')", cn)
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
        Using boxes As New MessageBoxes
            ' The query keeps Id > 1, so two of the three rows.
            Dim f As New frmLlenaTabla("select Id, Concepto from LlenaTabla where Id > 1", conn)
            ShowDialog(f, Sub()
                              Snap(f, "frmLlenaTabla")
                              ' The form is told it is active, which nothing else does without a
                              ' window manager; the rows are checked only after that.
                              Activate(f)
                          End Sub)
            Assert.Empty(boxes.Texts)
            ' Rows come back in the query's order.
            Assert.Equal({"Luz", "Agua"}, Column(f.Tabla, "Concepto"))
            Assert.Equal(GetType(Integer), f.Tabla.Columns("Id").DataType)
            ' A subquery, a literal in lower case and ORDER BY: the count is that of the query itself.
            f = New frmLlenaTabla("select Id, Concepto, (select max(Id) from LlenaTabla) as Ultimo from LlenaTabla where Concepto <> 'Luz' order by Id desc", conn)
            ShowDialog(f, Sub() Activate(f))
            Assert.Empty(boxes.Texts)
            Assert.Equal({"Agua", "Renta"}, Column(f.Tabla, "Concepto"))
            Assert.Equal(2, Ctl(Of ProgressBar)(f, "ProgressBar1").Maximum)
        End Using
    End Sub

    <Fact>
    Public Sub ListViewDetailsShowsTheTableItIsGiven()
        Using host As New Form With {.ClientSize = New Size(400, 200)}
            Dim lista As New CTRL_LISTVIEW_DETAILS With {.Dock = DockStyle.Fill}
            host.Controls.Add(lista)
            host.Show()
            ' Column names are trimmed and upper-cased ("clave " becomes CLAVE), and cell text is
            ' trimmed (" Alfa " becomes Alfa).
            lista.DataSource = Table("clave ,Nombre", {"A01", " Alfa "}, {"B02", "Beta"})
            Pump()
            Snap(host, "CTRL_LISTVIEW_DETAILS")
            Dim view = Ctl(Of ListView)(lista, "ListView1")
            Assert.Equal({"CLAVE", "NOMBRE"}, view.Columns.Cast(Of ColumnHeader).Select(Function(c) c.Text).ToArray())
            Assert.Equal({"A01|Alfa", "B02|Beta"}, view.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & "|" & i.SubItems(1).Text).ToArray())
            ' A new DataSource replaces both the columns and the items.
            lista.DataSource = Table("Id", {"7"})
            Assert.Equal({"ID"}, view.Columns.Cast(Of ColumnHeader).Select(Function(c) c.Text).ToArray())
            Assert.Equal({"7"}, view.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub LoadingSplashShowsWhatItIsGiven()
        Using host As New Form With {.ClientSize = New Size(500, 300)}
            host.Show()
            Dim splash As New CTRL_LoadingSplash(host, CTRL_LoadingSplash.eLoadingType.ProgressBar)
            Pump()
            ' The splash stays hidden until Show is called.
            Assert.False(splash.Visible)
            splash.Show("Cargando", "Paso 1 de 3")
            ' 150 lies above the bar's range and is stored as 100; later, -5 is stored as 0.
            splash.SetProgressValue(150)
            Pump()
            Snap(host, "CTRL_LoadingSplash")
            Assert.True(splash.Visible)
            ' The expected position centres the splash in the host's client area: X = (width -
            ' splash width) / 2, and Y the same with height 300. CInt rounds halves to even.
            Dim centred = Function(w As Integer) New Point(CInt((w - splash.Width) / 2), CInt((300 - splash.Height) / 2))
            Assert.Equal(centred(500), splash.Location)
            Assert.Equal({"Cargando", "Paso 1 de 3"}, {Ctl(Of Label)(splash, "lblDescription").Text, Ctl(Of Label)(splash, "lblTop").Text})
            Dim bar = Ctl(Of ProgressBar)(splash, "ProgressBarControl1")
            Assert.True(bar.Visible)
            Assert.True(splash.ClientRectangle.Contains(bar.Bounds))
            Assert.False(Ctl(Of Control)(splash, "ProgressPanel1").Visible)
            Assert.Equal(100, bar.Value)
            Assert.Equal(100, splash.ProgressValue)
            splash.SetProgressValue(-5)
            Assert.Equal(0, bar.Value)
            ' Resizing the host re-centres the splash.
            host.ClientSize = New Size(700, 300)
            Pump()
            Assert.Equal(centred(700), splash.Location)
            ' Without a loading type, the splash shows the spinner panel instead of the bar.
            Dim spinner As New CTRL_LoadingSplash(host)
            spinner.Show("Espere", "")
            Pump()
            Assert.True(Ctl(Of Control)(spinner, "ProgressPanel1").Visible)
            Assert.False(Ctl(Of ProgressBar)(spinner, "ProgressBarControl1").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub ListaTakesEnterOnlyOnARow()
        ' The list's query reads [GLOBAL], which cannot start here: the list stays empty.
        Using boxes As New MessageBoxes, host As New Form
            Dim lista As New CTRL_LISTA(New Classes.CLS_USUARIO With {.ID = 1})
            host.Controls.Add(lista)
            host.Show()
            Pump()
            ' Enter on a grid with no rows neither closes the control nor picks a value, so
            ' SelectedValue stays 0.
            Keys(Ctl(Of customGrid_)(lista, "GridPagos"), "{ENTER}")
            Assert.False(lista.IsDisposed)
            Assert.Equal(0, lista.SelectedValue)
        End Using
    End Sub

    <Fact>
    Public Sub MensajesInReadModeStopsMarkingOnceClosed()
        ' The messages' query reads [GLOBAL], which cannot start here; a tick of the marking timer
        ' after the control is closed would fail on the missing list.
        Using boxes As New MessageBoxes, host As New Form
            Dim mensajes As New CTRL_MENSAJES(New Classes.CLS_USUARIO With {.ID = 1, .Nombre = "Ana", .Iniciales = "AN"}, False)
            host.Controls.Add(mensajes)
            host.Show()
            Pump()
            ' In this mode the send button closes and disposes the control.
            Ctl(Of Button)(mensajes, "tbenviar").PerformClick()
            Assert.True(mensajes.IsDisposed)
            ' Pump(150) spends at least 150 × 10 ms = 1.5 s in the message loop, enough time for
            ' the marking timer to tick if it were still running.
            Pump(150)
        End Using
    End Sub

End Class
