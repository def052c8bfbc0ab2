Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports LORVAVEX.EVRERA

''' <summary>
''' The piece of the notes and FAQ area that runs without [GLOBAL]: the printed sheet of a comment.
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

            sheet.__nd680806c68064f0cf3114fd4.Text = "Bancos"
            sheet.__n5dc4cc12414593e56d065ea8.Text = "Conciliación"
            sheet.__n32c15798ce1e298db78f217a.Text = "El saldo no cuadra con el estado de cuenta."
            sheet.__n09c1ba95dfb626ac83c6a6bb.Text = "Ana Bravo"
            sheet.__nbc4cf073f80e64f9b22dfb2c.Text = "ana@example.com"
            sheet.__ndf7d91d61ef61fb575f2d6c8.Text = "Se corrigió la fecha del depósito."
            Dim filled = Pages(sheet)
            Assert.Single(filled)
            Assert.True(InkedPixels(filled(0)) > InkedPixels(headerOnly(0)))

            ' A long answer goes on to further pages, and printing again starts from the top.
            sheet.__ndf7d91d61ef61fb575f2d6c8.Text = String.Join(" ", Enumerable.Repeat("Respuesta larga del área de soporte.", 400))
            Dim longOne = Pages(sheet)
            Assert.True(longOne.Count > 1)
            Assert.Equal(longOne.Count, Pages(sheet).Count)
        End Using
    End Sub

End Class
