Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports LORVAVEX.EVRERA

''' <summary>
''' The pieces of the notes and FAQ area that run without [GLOBAL]: the printed sheet of a comment,
''' and Preguntar answering an entry and printing a new one.
''' </summary>
Public Class NotesTests

    ''' <summary>
    ''' Prints the sheet through the preview controller, as its print preview does (on the test
    ''' run's printer queue), and gives the pages.
    ''' </summary>
    Private Shared Function Pages(ByVal sheet As Forms.Comment) As List(Of Bitmap)
        Dim controller As New PreviewPrintController()
        sheet.Document.PrintController = controller
        sheet.Document.Print()
        Return controller.GetPreviewPageInfo().Select(Function(p) New Bitmap(p.Image)).ToList()
    End Function

    Private Shared Function InkedPixels(ByVal page As Bitmap) As Integer
        Dim n As Integer = 0
        For y = 0 To page.Height - 1 Step 2
            For x = 0 To page.Width - 1 Step 2
                If page.GetPixel(x, y).GetBrightness() < 0.5 Then n += 1
            Next
        Next
        Return n
    End Function

    <Fact>
    Public Sub CommentSheetPrintsItsFieldsAndFlowsOntoMorePages()
        ' As Preguntar fills it before showing it.
        Using sheet As New Forms.Comment()
            Assert.Same(sheet.Document, CType(sheet, PrintPreviewDialog).Document)
            sheet.qFolio = 42
            sheet.userInitials = "AB"
            Dim headerOnly = Pages(sheet)
            Assert.Equal("Comentario 42", sheet.Document.DocumentName)
            Assert.Single(headerOnly)

            sheet.lblTema.Text = "Bancos"
            sheet.lblAsunto.Text = "Conciliación"
            sheet.lblComentario.Text = "El saldo no cuadra con el estado de cuenta."
            sheet.lblReporta.Text = "Ana Bravo"
            sheet.lblCorreo.Text = "ana@example.com"
            sheet.lblRespuesta.Text = "Se corrigió la fecha del depósito."
            Dim filled = Pages(sheet)
            Assert.Single(filled)
            Assert.True(InkedPixels(filled(0)) > InkedPixels(headerOnly(0)))

            ' A long answer goes on to further pages, and printing again starts from the top.
            sheet.lblRespuesta.Text = String.Join(" ", Enumerable.Repeat("Respuesta larga del área de soporte.", 400))
            Dim longOne = Pages(sheet)
            Assert.True(longOne.Count > 1)
            Assert.Equal(longOne.Count, Pages(sheet).Count)
        End Using
    End Sub

    <Fact>
    Public Sub PreguntarAnswersAnEntryAndKeepsTheAnswerWhenTheSaveFails()
        ' As Preguntas hands over a listed entry that nobody has answered yet.
        Dim t As New DataTable("ALL_")
        For Each c In "Tipo,Asunto,Alias,Descripcion_Alias,Comentario,Hora_Inicio,Iniciales_Captura,Usuario_Captura,Nombre_Asignado,Iniciales_Reporta,Nombre_Reporta,Respuesta,Email,Iniciales_Asignado".Split(","c)
            t.Columns.Add(c)
        Next
        t.Columns.Add("Folio", GetType(Integer))
        t.Columns.Add("Etapa", GetType(Integer))
        t.Columns.Add("Hora_Captura", GetType(Date))
        Dim row = t.Rows.Add("Pregunta", "Conciliación", "21", "Bancos", "El saldo no cuadra.", "09:05:07")
        row("Folio") = 42 : row("Etapa") = 1
        Using boxes As New MessageBoxes, f As New Forms.Preguntar With {.Fila = row, .Columnas = t.Columns, .AllowAnswerEdit = True,
                .userInitials = "AB", .userName = "Ana Bravo", .userLevel = "Administrador"}
            f.Show()
            Activate(f)
            ' Blank recorder and reporter take the current user and the topic.
            Assert.Equal({"AB", "Ana Bravo", "21", "Bancos", "", ""},
                         {Ctl(Of TextBox)(f, "txtInicialesCapturo").Text, Ctl(Of Label)(f, "lblNombreCapturo").Text,
                          Ctl(Of TextBox)(f, "txtUsuarioReporta").Text, Ctl(Of Label)(f, "lblNombreReporta").Text,
                          Ctl(Of TextBox)(f, "txtRespuesta").Text, Ctl(Of TextBox)(f, "txtEmail").Text})
            Ctl(Of TextBox)(f, "txtEmail").Text = "ana@example.com"
            Ctl(Of TextBox)(f, "txtRespuesta").Text = "Se corrigió la fecha del depósito."
            ' The database is out of reach ([GLOBAL] cannot initialise): the dialog says so and stays open.
            Ctl(Of Button)(f, "btnEditar").PerformClick()
            Pump()
            Assert.StartsWith("Error al intentar actualizar el comentario: ", Assert.Single(boxes.Texts))
            Assert.False(f.IsDisposed)
            Assert.Equal("Se corrigió la fecha del depósito.", Ctl(Of TextBox)(f, "txtRespuesta").Text)
        End Using
    End Sub

    <Fact>
    Public Sub PreguntarPrintsANewEntryBeforeItHasAFolio()
        Using f As New Forms.Preguntar With {.Editar = True, .userInitials = "AB"}
            Ctl(Of TextBox)(f, "txtAsunto").Text = "Conciliación"
            Dim printed As Forms.Comment = Nothing, asunto As String = Nothing
            Using closer As New Timer With {.Interval = 50, .Enabled = True}
                AddHandler closer.Tick, Sub()
                                            For Each sheet In Application.OpenForms.OfType(Of Forms.Comment)().ToList()
                                                printed = sheet
                                                asunto = sheet.lblAsunto.Text
                                                sheet.Close()
                                            Next
                                        End Sub
                ' A click on Imprimir, as the button gives it.
                GetType(Button).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Ctl(Of Button)(f, "btnImprimir"), {EventArgs.Empty})
            End Using
            Assert.Equal(0, printed.qFolio)
            Assert.Equal("Conciliación", asunto)
            Assert.Equal("AB", printed.userInitials)
        End Using
    End Sub

End Class
