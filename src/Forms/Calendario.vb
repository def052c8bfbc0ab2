Namespace Forms
''' <summary>
''' A calendar opened from the tool bar. It opens on today, and the date chosen is written out in
''' full below it.
''' </summary>
Public Class Calendario
    Inherits System.Windows.Forms.Form

    Private WithEvents calMes As MonthCalendar
    Private lblFecha As Label
    Private WithEvents btnCerrar As Button

    Public Sub New()
        MyBase.New()
        ' With MaxSelectionCount 1, SelectionStart is always the single chosen date.
        calMes = New MonthCalendar With {.Location = New Point(8, 8), .MaxSelectionCount = 1, .Name = "calMes"}
        lblFecha = New Label With {.Location = New Point(8, 176), .Size = New Size(232, 20), .TextAlign = ContentAlignment.MiddleCenter, .Name = "lblFecha"}
        btnCerrar = New Button With {.Text = "&Cerrar", .Location = New Point(152, 204), .Size = New Size(88, 24), .Name = "btnCerrar"}
        Me.Controls.AddRange(New Control() {calMes, lblFecha, btnCerrar})
        ' CancelButton makes Escape close the form through btnCerrar.
        Me.CancelButton = btnCerrar
        Me.ClientSize = New Size(248, 236)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "Calendario"
        ' SetDate may not raise DateChanged when today is already selected, so the label is filled
        ' explicitly on the next line.
        calMes.SetDate(Date.Today)
        MostrarFecha()
    End Sub

    Private Sub MostrarFecha()
        ' ToLongDateString follows the current culture's long date pattern.
        lblFecha.Text = calMes.SelectionStart.ToLongDateString()
    End Sub

    Private Sub calMes_DateChanged(ByVal sender As Object, ByVal e As DateRangeEventArgs) Handles calMes.DateChanged
        MostrarFecha()
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCerrar.Click
        Me.Close()
    End Sub
End Class
End Namespace
