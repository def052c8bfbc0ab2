Imports System.Drawing.Printing

Namespace Forms
''' <summary>
''' The printed sheet of one comment of the FAQ dialogs. Preguntar fills its six text fields (the
''' topic's description, the subject, the comment, who reports it, the e-mail and the answer), the
''' folio and the initials of the user printing, and shows it: it is WinForms' print preview of
''' the sheet, from which the user prints it. Text too long for a page goes on to the next.
''' </summary>
Public Class Comment
    Inherits System.Windows.Forms.PrintPreviewDialog

    Public lblTema As New Label
    Public lblAsunto As New Label
    Public lblComentario As New Label
    Public lblReporta As New Label
    Public lblCorreo As New Label
    Public lblRespuesta As New Label
    Public qFolio As Integer
    Public userInitials As String

    Private WithEvents m_Hoja As New PrintDocument
    Private m_Bloques As List(Of KeyValuePair(Of String, String))
    Private m_Bloque As Integer
    Private m_Resto As String

    Public Sub New()
        MyBase.New()
        Me.Document = m_Hoja
        Me.Text = "Comentario"
        Me.StartPosition = FormStartPosition.CenterScreen
    End Sub

    ''' <summary>
    ''' Each printing (the preview, then the print itself) starts again from the first field.
    ''' </summary>
    Private Sub m_Hoja_BeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs) Handles m_Hoja.BeginPrint
        m_Hoja.DocumentName = "Comentario " & qFolio.ToString()
        m_Bloques = New List(Of KeyValuePair(Of String, String)) From {
            New KeyValuePair(Of String, String)("Tema", lblTema.Text),
            New KeyValuePair(Of String, String)("Asunto", lblAsunto.Text),
            New KeyValuePair(Of String, String)("Comentario", lblComentario.Text),
            New KeyValuePair(Of String, String)("Reporta", lblReporta.Text),
            New KeyValuePair(Of String, String)("Correo electrónico", lblCorreo.Text),
            New KeyValuePair(Of String, String)("Respuesta", lblRespuesta.Text)}
        m_Bloque = 0
        m_Resto = Nothing
    End Sub

    Private Sub m_Hoja_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles m_Hoja.PrintPage
        Dim area As Rectangle = e.MarginBounds
        Dim y As Single = area.Top
        Using titulo As New Font("Arial", 14, FontStyle.Bold), negrita As New Font("Arial", 10, FontStyle.Bold), normal As New Font("Arial", 10)
            e.Graphics.DrawString("Comentario - Folio " & qFolio.ToString(), titulo, Brushes.Black, area.Left, y)
            y += titulo.GetHeight(e.Graphics)
            e.Graphics.DrawString("Impreso por " & userInitials & " el " & Now.ToString("dd/MM/yyyy HH:mm"), normal, Brushes.Black, area.Left, y)
            y += normal.GetHeight(e.Graphics) * 2
            While m_Bloque < m_Bloques.Count
                If m_Resto Is Nothing Then
                    ' A field starts with its caption; at least one line of text must fit under it.
                    If y + negrita.GetHeight(e.Graphics) + normal.GetHeight(e.Graphics) > area.Bottom Then Exit While
                    e.Graphics.DrawString(m_Bloques(m_Bloque).Key & ":", negrita, Brushes.Black, area.Left, y)
                    y += negrita.GetHeight(e.Graphics)
                    m_Resto = m_Bloques(m_Bloque).Value
                End If
                Dim caja As New SizeF(area.Width, area.Bottom - y)
                Dim caben, lineas As Integer
                e.Graphics.MeasureString(m_Resto, normal, caja, StringFormat.GenericDefault, caben, lineas)
                e.Graphics.DrawString(m_Resto.Substring(0, caben), normal, Brushes.Black, New RectangleF(area.Left, y, area.Width, caja.Height))
                y += Math.Max(1, lineas) * normal.GetHeight(e.Graphics) + normal.GetHeight(e.Graphics) / 2
                If caben < m_Resto.Length Then
                    m_Resto = m_Resto.Substring(caben)
                    Exit While
                End If
                m_Resto = Nothing
                m_Bloque += 1
            End While
        End Using
        e.HasMorePages = m_Bloque < m_Bloques.Count
    End Sub
End Class
End Namespace
