Namespace Forms
''' <summary>
''' Lets staff rename and add subjects in m_DataTable; nothing reaches the database until
''' btnSave_Click.
''' </summary>
Public Class frmFAQSubjects
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region

    ''' <summary>
    ''' The same instance loads the list in frmFAQSubjects_Load and writes it back in btnSave_Click, so
    ''' Update uses the adapter set up by that SELECT.
    ''' </summary>
    Private m_CLS_Data As New DataAccess.CLS_DATA([GLOBAL].CONFIG.CONN_STRING_PASS)
    Private m_DataTable As New DataTable

    ''' <summary>
    ''' With no rows, the rename button stays disabled until a subject is added.
    ''' </summary>
    Private Sub frmFAQSubjects_Load(Optional ByVal sender As System.Object = Nothing, Optional ByVal e As System.EventArgs = Nothing) Handles MyBase.Load

        'Instancia
        m_CLS_Data.SetDataAdapter_("SELECT DISTINCT ASUNTO, ID_ASUNTO FROM DATOS_ASUNTOS ORDER BY ASUNTO")

        'Fill
        m_CLS_Data.DataAdapter.Fill(m_DataTable)

        'SIN TEMAS NO PERMITIMOS ELIMINAR EL ASUNTO
        If m_DataTable.Rows.Count() = 0 Then btnSaveNewSubject.Enabled = False

        'Sort
        m_DataTable.DefaultView.Sort = "ASUNTO"

        'Bind
        lstSubjects.DataSource = m_DataTable
        lstSubjects.DisplayMember = "ASUNTO"
        ' SelectedValue becomes ID_ASUNTO, which the rename handler uses to find the row.
        lstSubjects.ValueMember = "ID_ASUNTO"

    End Sub

    Private Sub lstSubjects_SelectedValueChanged(Optional ByVal sender As System.Object = Nothing, Optional ByVal e As System.EventArgs = Nothing) Handles lstSubjects.SelectedValueChanged

        If Not m_DataTable Is Nothing And Not lstSubjects.SelectedValue Is Nothing Then

            ' Tag keeps the selected ID so the rename writes to the row that was selected.
            txtEditSubject.Tag = lstSubjects.SelectedValue

            ' Trimmed to match the text the rename writes back.
            txtEditSubject.Text = lstSubjects.GetItemText(lstSubjects.SelectedItem).Trim

            'Modificamos
            txtEditSubject.Focus()

        End If

    End Sub

    Private Sub btnSaveNewSubject_Click(Optional ByVal sender As System.Object = Nothing, Optional ByVal e As System.EventArgs = Nothing) Handles btnSaveNewSubject.Click

        'Validamos
        If txtEditSubject.Text.Trim.Length = 0 Then

            MessageBox.Show("El Asunto no puede ser vacio.") : txtEditSubject.Focus() : Exit Sub

        End If

        'Validamos
        If Not m_DataTable Is Nothing And Not lstSubjects.SelectedValue Is Nothing And Not txtEditSubject.Tag Is Nothing Then

            'Modificamos
            m_DataTable.Select("ID_ASUNTO = " & txtEditSubject.Tag, String.Empty, DataViewRowState.CurrentRows)(0).Item("ASUNTO") = txtEditSubject.Text.Trim
            lstSubjects_SelectedValueChanged()

        End If

    End Sub

    Private Sub btnCancelNewSubject_Click(Optional ByVal sender As System.Object = Nothing, Optional ByVal e As System.EventArgs = Nothing) Handles btnCancelNewSubject.Click


        If Len(txtNewSubject.Text.Trim) > 0 Then

            Dim l_Random As New Random(Now.Millisecond)

            'Agregamos
            Dim Nueva_Fila As DataRow

            'Creamos la nueva Celda
            Nueva_Fila = m_DataTable.NewRow

            'Llenamos Propiedades
            Nueva_Fila.Item("ASUNTO") = txtNewSubject.Text.Trim
            ' New rows get a random ID from 1000 to 9999, since Next excludes its upper bound, drawn
            ' again while a row already holds it.
            Do : Nueva_Fila.Item("ID_ASUNTO") = l_Random.Next(1000, 10000)
            Loop While m_DataTable.Select("ID_ASUNTO = " & Nueva_Fila.Item("ID_ASUNTO")).Length > 0

            'Agregamos
            m_DataTable.Rows.Add(Nueva_Fila)

            'Seleccionamos
            lstSubjects.SelectedValue = Nueva_Fila.Item("ID_ASUNTO")

            'VALIDAMOS QUE AL MENOS TENGA UN TEMA
            btnSaveNewSubject.Enabled = True

            ' Loads the new row into txtEditSubject and its Tag so it can be renamed straight
            ' away.
            lstSubjects_SelectedValueChanged()

            'Limpiamos el Texto
            txtNewSubject.Text = String.Empty

        Else
            'Message
            MessageBox.Show("El Asunto no puede ser vacio.") : txtNewSubject.Focus() : Exit Sub

        End If

    End Sub

    ''' <summary>
    ''' Selecting the text lets typing replace the whole subject.
    ''' </summary>
    Private Sub txtEditSubject_GotFocus(Optional ByVal sender As System.Object = Nothing, Optional ByVal e As System.EventArgs = Nothing) Handles txtEditSubject.GotFocus

        'Selecionamos el Texto
        txtEditSubject.SelectionStart = 0 : txtEditSubject.SelectionLength = Len(txtEditSubject.Text.Trim)

    End Sub

    ''' <summary>
    ''' If Update throws, the message and close are skipped and the edits stay in the table.
    ''' </summary>
    Private Sub btnSave_Click(Optional ByVal sender As System.Object = Nothing, Optional ByVal e As System.EventArgs = Nothing) Handles btnSave.Click

        'Actualizamos los Cambios en ORACLE
        m_CLS_Data.DataAdapter.Update(m_DataTable)

        'Avisamos
        MessageBox.Show("Asuntos Actualizados Satifacoriamente.")

        'Cerramos
        MyBase.Dispose()

    End Sub

    Private Sub btnCancel_Click(Optional ByVal sender As System.Object = Nothing, Optional ByVal e As System.EventArgs = Nothing) Handles btnCancel.Click
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' The designer sets KeyPreview, so Escape reaches the form even when a child control has
    ''' focus.
    ''' </summary>
    Private Sub frmFAQSubjects_KeyDown(Optional ByVal sender As Object = Nothing, Optional ByVal e As System.Windows.Forms.KeyEventArgs = Nothing) Handles MyBase.KeyDown
        ' Closes without Update, so unsaved edits are lost.
        If e.KeyCode = Keys.Escape Then MyBase.Dispose()
    End Sub

End Class
End Namespace
