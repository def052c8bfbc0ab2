Imports System.Windows.Forms
Imports LORVAVEX.EVRERA

''' <summary>
''' The pieces of the users, messages and tool bar area that run without [GLOBAL]: the two lookup
''' helpers of Funciones over the dialogs they open, and the key help and calendar of the tool bar.
''' Each dialog is driven while it is shown modally, the way a user would.
''' </summary>
Public Class UsersTests

    ''' <summary>
    ''' Runs the action on the first open form of type T once it is visible, inside the modal loop
    ''' of the call that follows (for the dialogs Funciones makes itself); a failing action closes
    ''' the form and is rethrown by Rethrow.
    ''' </summary>
    Private Class OnOpenForm(Of T As Form)
        Private ReadOnly m_Timer As New Timer With {.Interval = 50}
        Private m_Error As Exception

        Public Sub New(ByVal act As Action(Of T))
            AddHandler m_Timer.Tick, Sub()
                                         Dim f As T = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                                         If f Is Nothing OrElse Not f.Visible Then Return
                                         m_Timer.Stop()
                                         Try
                                             act(f)
                                         Catch ex As Exception
                                             m_Error = ex
                                             f.Close()
                                         End Try
                                     End Sub
            m_Timer.Start()
        End Sub

        Public Sub Rethrow()
            m_Timer.Dispose()
            If m_Error IsNot Nothing Then Throw New Exception("In the dialog: " & m_Error.Message, m_Error)
        End Sub
    End Class

    Private Shared Function Find(Of C As Control)(ByVal f As Form, ByVal name As String) As C
        Return CType(f.Controls.Find(name, True).Single(), C)
    End Function

    Private Shared Function Temas() As DataTable
        Dim t As New DataTable("Temas")
        t.Columns.Add("Alias_", GetType(String))
        t.Columns.Add("Descripcion", GetType(String))
        t.Rows.Add("210", "Nómina")
        t.Rows.Add("10", "Contabilidad")
        t.Rows.Add("21", "Bancos")
        Return t
    End Function

    <Fact>
    Public Sub AyudaF4xGivesTheRowPickedAmongTheFilteredOnes()
        ' As Preguntar asks for a topic: filter "21" keeps 21 and 210, listed by alias.
        Dim seen As New List(Of String)
        Dim driver As New OnOpenForm(Of Forms.ayuda)(
            Sub(f)
                Assert.Equal("Temas de apoyo", f.Text)
                Dim grid = Find(Of Components.customGrid_)(f, "grdAyuda")
                Dim vista = CType(grid.DataSource, DataTable)
                For Each r As DataRow In vista.Rows
                    seen.Add(CStr(r("Alias_")))
                Next
                grid.CurrentRowIndex = 1
                ' Enter pressed on the grid, as the message loop hands it over (Xvfb gives no
                ' window the keyboard focus, so SendKeys would reach nothing).
                Dim enter As Message = Message.Create(grid.Handle, &H100, New IntPtr(System.Windows.Forms.Keys.Enter), IntPtr.Zero)
                grid.PreProcessMessage(enter)
            End Sub)
        Dim row As DataRow = Funciones.ayudaF4x_(Temas(), "21", "Temas de apoyo", "Alias_", "Solicitud", "Descripcion", "Descripción",
                                                 String.Empty, String.Empty, String.Empty, String.Empty)
        driver.Rethrow()
        Assert.Equal({"21", "210"}, seen)
        Assert.NotNull(row)
        Assert.Equal("210", row("Alias_"))
        Assert.Equal("Nómina", row("Descripcion"))

        ' Closed with Cancelar: no row.
        driver = New OnOpenForm(Of Forms.ayuda)(Sub(f) Find(Of Button)(f, "btnCancelar").PerformClick())
        row = Funciones.ayudaF4x_(Temas(), String.Empty, "Temas de apoyo", "Alias_", "Solicitud", String.Empty, String.Empty,
                                  String.Empty, String.Empty, String.Empty, String.Empty)
        driver.Rethrow()
        Assert.Null(row)
    End Sub

    <Fact>
    Public Sub AyudaMultiplexChecksTheGivenCodesAndGivesTheCheckedOnesSeparatedBySemicolons()
        ' As CTRL_MENSAJES picks recipients: the initials already typed come checked.
        Dim users As New DataTable("Usuarios")
        users.Columns.Add("INICIALES", GetType(String))
        users.Columns.Add("NOMBRE", GetType(String))
        users.Rows.Add("JP", "Juan Pérez")
        users.Rows.Add("AB", "Ana Bravo")
        users.Rows.Add("LM", "Luis Mora")
        Dim checkedAtStart As New List(Of String)
        Dim driver As New OnOpenForm(Of Forms.ayudaMultiplex)(
            Sub(f)
                Dim lista = Find(Of ListView)(f, "lvDatos")
                Assert.Equal(3, lista.Items.Count)
                Assert.Equal("Ana Bravo", lista.Items(0).SubItems(1).Text)
                For Each item As ListViewItem In lista.Items
                    If item.Checked Then checkedAtStart.Add(item.Text)
                Next
                lista.Items(1).Checked = True
                Find(Of Button)(f, "btnOk").PerformClick()
            End Sub)
        Dim result As String = Funciones.ayudaMultiplex_(users, "AB;LM", "CAPTURE EL NOMBRE DEL USUARIO:", "INICIALES", "Iniciales", "NOMBRE", "Nombre",
                                                         String.Empty, String.Empty, String.Empty, String.Empty)
        driver.Rethrow()
        Assert.Equal({"AB", "LM"}, checkedAtStart)
        Assert.Equal("AB;JP;LM", result)

        ' Closed without Aceptar: the codes given come back.
        driver = New OnOpenForm(Of Forms.ayudaMultiplex)(Sub(f) f.Close())
        result = Funciones.ayudaMultiplex_(users, "JP", "CAPTURE EL NOMBRE DEL USUARIO:", "INICIALES", "Iniciales", String.Empty, String.Empty,
                                           String.Empty, String.Empty, String.Empty, String.Empty)
        driver.Rethrow()
        Assert.Equal("JP", result)
    End Sub

    Private Shared Function Rows(ByVal f As Form) As List(Of String)
        Return Find(Of ListView)(f, "lvTeclas").Items.Cast(Of ListViewItem)().Select(Function(i) i.Text & "=" & i.SubItems(1).Text).ToList()
    End Function

    <Fact>
    Public Sub TeclasListsTheKeysGivenOrItsOwn()
        ' As the tool bar opens it for a level 1 user, with its key lists; a name without a
        ' description shows it blank.
        Dim shown As List(Of String) = Nothing
        Using f As New Forms.Teclas({"Ins", "Pause", "Escape"}, {"Insertar", "Pausar"})
            DialogDriver.ShowDialog(f, Sub()
                                           shown = Rows(f)
                                           Find(Of Button)(f, "btnCerrar").PerformClick()
                                       End Sub)
        End Using
        Assert.Equal({"Ins=Insertar", "Pause=Pausar", "Escape="}, shown)

        ' For other users, its own list: the keys the library's forms answer to.
        Using f As New Forms.Teclas()
            DialogDriver.ShowDialog(f, Sub()
                                           shown = Rows(f)
                                           f.Close()
                                       End Sub)
        End Using
        Assert.Equal({"F1", "F4", "Enter", "Escape"}, shown.Select(Function(r) r.Split("="c)(0)))
    End Sub

    <Fact>
    Public Sub CalendarioOpensOnTodayAndWritesOutTheDateChosen()
        Dim atStart As Date, textAtStart As String = Nothing, textAfter As String = Nothing
        Using f As New Forms.Calendario()
            DialogDriver.ShowDialog(f, Sub()
                                           Dim cal = Find(Of MonthCalendar)(f, "calMes")
                                           atStart = cal.SelectionStart
                                           textAtStart = Find(Of Label)(f, "lblFecha").Text
                                           cal.SetDate(New Date(2024, 2, 29))
                                           textAfter = Find(Of Label)(f, "lblFecha").Text
                                           Find(Of Button)(f, "btnCerrar").PerformClick()
                                       End Sub)
        End Using
        Assert.Equal(Date.Today, atStart)
        Assert.Equal(Date.Today.ToLongDateString(), textAtStart)
        Assert.Equal(New Date(2024, 2, 29).ToLongDateString(), textAfter)
    End Sub

End Class
