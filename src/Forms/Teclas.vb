Namespace Forms
''' <summary>
''' The key help: a list of keys and what each does. Given two parallel arrays it shows those
''' (entry i of each describes the same key; a name without a description shows it blank);
''' without them it shows the keys every form of the library answers to.
''' </summary>
Public Class Teclas
    Inherits System.Windows.Forms.Form

    Private Shared ReadOnly TeclasComunes As String() = {"F1", "F4", "Enter", "Escape"}
    Private Shared ReadOnly DescripcionesComunes As String() = {"Ayuda del campo", "Búsqueda", "Siguiente campo", "Regresar / Cerrar"}

    Private lvTeclas As ListView
    Private WithEvents btnCerrar As Button

    Public Sub New()
        Me.New(TeclasComunes, DescripcionesComunes)
    End Sub

    Public Sub New(ByVal keyNames As String(), ByVal keyDescriptions As String())
        MyBase.New()
        lvTeclas = New ListView With {.View = View.Details, .FullRowSelect = True, .GridLines = True, .HeaderStyle = ColumnHeaderStyle.Nonclickable,
                                      .Location = New Point(8, 8), .Size = New Size(328, 216), .Name = "lvTeclas"}
        lvTeclas.Columns.Add("Tecla", 100)
        lvTeclas.Columns.Add("Descripción", 220)
        btnCerrar = New Button With {.Text = "&Cerrar", .Location = New Point(248, 232), .Size = New Size(88, 24), .Name = "btnCerrar"}
        For i As Integer = 0 To If(keyNames, New String() {}).Length - 1
            Dim descripcion As String = String.Empty
            If keyDescriptions IsNot Nothing AndAlso i < keyDescriptions.Length Then descripcion = keyDescriptions(i)
            lvTeclas.Items.Add(New ListViewItem(New String() {keyNames(i), descripcion}))
        Next
        Me.Controls.AddRange(New Control() {lvTeclas, btnCerrar})
        Me.CancelButton = btnCerrar
        Me.ClientSize = New Size(344, 264)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "Teclas"
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCerrar.Click
        Me.Close()
    End Sub
End Class
End Namespace
