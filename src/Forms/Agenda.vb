' Edits one database table through an in-memory DataSet that is filled when the form loads and
' written back only when the form is disposed. The user enters a code in txtCode. Leaving that box
' looks the code up and fills the other boxes, while F4 or a double-click opens a lookup over the
' loaded table. The focus-loss lookup sets m_Existe, which tells Save whether to update the
' matching row or add a new one. Delete removes the found row after the user confirms. Save and
' Delete change only the DataSet, and the adapter's Update in the Disposed handler sends all of
' these changes together.
Imports System.Data.SqlClient
Imports LORVAVEX.EVRERA.Components
Namespace Forms
Public Class Agenda
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Its DataAdapter fills m_DataSet on load and pushes its changes on dispose, so the same
    ''' object must live as long as the form.
    ''' </summary>
    Private m_Data As DataAccess.CLS_DATA
    ''' <summary>
    ''' Holds every Save and Delete until the form is disposed; nothing reaches the database before
    ''' then.
    ''' </summary>
    Private m_DataSet As DataSet
    Private m_BuscarAlSalir As Boolean
    ''' <summary>
    ''' Starts False, so a Save made before any lookup on focus loss adds a new row.
    ''' </summary>
    Private m_Existe As Boolean
    Private atc As Integer

    ''' <summary>
    ''' Sets the starting state: searching on focus loss is on and no existing row is selected.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        m_BuscarAlSalir = True
        m_Existe = False
        atc = -1
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' Builds the same starting state as the parameterless constructor.
    ''' </summary>
    Public Sub New(ByVal path As String)
        MyBase.New()

        m_BuscarAlSalir = True
        m_Existe = False
        atc = -1
        InitializeComponent()
    End Sub


    Private Sub Agenda_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dcLlave(0) As DataColumn

        Try

            ' A failure here or in Fill is caught below and shown as a message, which can leave
            ' the DataSet without tables.
            Me.m_Data = New DataAccess.CLS_DATA([GLOBAL].CONFIG.CONN_STRING_PASS)
            Me.m_DataSet = New DataSet(am.gs(1897518439))


            'cargas los datos
            Me.m_Data.SetDataAdapter_(am.gs(1897518482))
            Me.m_Data.DataAdapter.Fill(Me.m_DataSet, am.gs(1897518513))
            ' The primary key is needed because Save, the focus-loss lookup and Delete all use
            ' Rows.Find, which throws on a table with no primary key.
            If Me.m_DataSet.Tables.Count > 0 Then
                dcLlave(0) = Me.m_DataSet.Tables(0).Columns(am.gs(1897487895))
                Me.m_DataSet.Tables(0).PrimaryKey = dcLlave
            End If

            ' Delete stays disabled until txtCode holds non-blank text, which txtCode_TextChanged
            ' tracks.
            Me.btnDelete.Enabled = False

        Catch ex As Exception
            MessageBox.Show(am.gs(1897518526) & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Enter is turned into a Tab keystroke, so it moves to the next field. Leaving txtCode this
    ''' way runs the lookup in txtCode_LostFocus.
    ''' </summary>
    Private Sub txtCode_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCode.KeyPress
        If e.KeyChar = ControlChars.Cr Then
            Keysend.Sendkey("{TAB}", 0)
        End If
    End Sub
    Private Sub txtDepartment_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDepartment.KeyPress
        If e.KeyChar = ControlChars.Cr Then
            Keysend.Sendkey("{TAB}", 0)
        End If
    End Sub

    Private Sub txtPhone_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPhone.KeyPress
        If e.KeyChar = ControlChars.Cr Then
            Keysend.Sendkey("{TAB}", 0)
        End If
    End Sub

    Private Sub txtOthers_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtOthers.KeyPress
        If e.KeyChar = ControlChars.Cr Then
            Keysend.Sendkey("{TAB}", 0)
        End If

        ' Any character that is neither a digit nor a control key, such as Backspace or Enter, is
        ' dropped by setting Handled. For example, typing "a" has no effect, while "7" and
        ' Backspace go through.
        If Not (Char.IsDigit(e.KeyChar)) And Not (Char.IsControl(e.KeyChar)) Then
            e.Handled = True
        End If
    End Sub

    Private Sub txtAddress_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAddress.KeyPress
        If e.KeyChar = ControlChars.Cr Then
            Keysend.Sendkey("{TAB}", 0)
        End If

        If Not (Char.IsDigit(e.KeyChar)) And Not (Char.IsControl(e.KeyChar)) Then
            e.Handled = True
        End If
    End Sub

    Private Sub txtName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtName.KeyPress
        If e.KeyChar = ControlChars.Cr Then
            Keysend.Sendkey("{TAB}", 0)
        End If

        If Not (Char.IsDigit(e.KeyChar)) And Not (Char.IsControl(e.KeyChar)) Then
            e.Handled = True
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Disposing closes the form and raises Disposed, whose handler writes the pending changes.
        ' Cancel therefore still commits earlier Save and Delete actions.
        Me.Dispose(True)
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim drowt As DataRow

        Try
            ' Validar rejects only a blank code. In that case nothing is stored and focus is
            ' already back on txtCode.
            If Me.Validar Then
                ' m_Existe holds the result of the last lookup made when txtCode lost focus.
                If Not (Me.m_Existe) Then
                    drowt = Me.m_DataSet.Tables(0).NewRow()

                    drowt(am.gs(1897487895)) = Me.txtCode.Text.Trim
                    drowt(am.gs(1897518558)) = Me.txtDepartment.Text.Trim
                    drowt(am.gs(1897518542)) = Me.txtPhone.Text.Trim
                    drowt(am.gs(1897504166)) = Me.txtOthers.Text.Trim
                    drowt(am.gs(1897518589)) = Me.txtAddress.Text.Trim
                    drowt(am.gs(1897518567)) = Me.txtName.Text.Trim
                    drowt(am.gs(1897480224)) = Me.txtEmail.Text.Trim
                    drowt(am.gs(1897488221)) = Me.txtNombre.Text.Trim
                    ' If the code already exists in the table, the primary key makes Rows.Add
                    ' throw. That ends the Try with no message, and the fields are not cleared.
                    Me.m_DataSet.Tables(0).Rows.Add(drowt)

                Else

                    ' Find searches by the trimmed code. If txtCode was changed after the lookup
                    ' and no row matches, drowt is Nothing and the next line throws into the
                    ' Catch.
                    drowt = Me.m_DataSet.Tables(0).Rows.Find(Me.txtCode.Text.Trim)

                    drowt(am.gs(1897487895)) = Me.txtCode.Text.Trim
                    drowt(am.gs(1897518558)) = Me.txtDepartment.Text.Trim
                    drowt(am.gs(1897518542)) = Me.txtPhone.Text.Trim
                    drowt(am.gs(1897504166)) = Me.txtOthers.Text.Trim
                    drowt(am.gs(1897518589)) = Me.txtAddress.Text.Trim
                    drowt(am.gs(1897518567)) = Me.txtName.Text.Trim
                    drowt(am.gs(1897480224)) = Me.txtEmail.Text.Trim
                    drowt(am.gs(1897488221)) = Me.txtNombre.Text.Trim

                End If


                ' The confirmation follows only the in-memory change; the database is written when
                ' the form is disposed.
                MessageBox.Show(am.gs(1897518101), am.gs(1897518129), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.txtCode.Focus()
                ' Clearing txtCode fires txtCode_TextChanged, which disables Delete again.
                Me.Limpiar()

            End If

        Catch
        End Try

    End Sub

    Private Sub txtCode_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCode.KeyDown
        ' F4 and a double-click run the same lookup, wrapped in the same flag handling.
        If e.KeyCode = Keys.F4 Then
            ' m_BuscarAlSalir must go back to True after the lookup, or txtCode would never again fill the
            ' fields when it loses focus.
            Me.m_BuscarAlSalir = False
            Me.Ayudaf4()
            Me.m_BuscarAlSalir = True
        End If
    End Sub

    Private Sub Ayudaf4()
        Dim drowt As DataRow

        ' The helper receives the loaded table and the current code text. Its result is applied
        ' only when it is not Nothing; otherwise the fields keep their text.
        drowt = Funciones.ayudaF4x_(Me.m_DataSet.Tables(am.gs(1897518513)), Me.txtCode.Text.Trim, am.gs(1897518169), am.gs(1897487895), am.gs(1897488542), String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty)
        ' m_Existe is not changed here. It is set when txtCode later loses focus and the filled
        ' code is searched again.
        If Not (drowt Is Nothing) Then
            Me.txtCode.Text = drowt(am.gs(1897487895))
            Me.txtDepartment.Text = drowt(am.gs(1897518558))
            Me.txtPhone.Text = drowt(am.gs(1897518542))
            Me.txtOthers.Text = drowt(am.gs(1897504166)).ToString

            Me.txtAddress.Text = drowt(am.gs(1897518589)).ToString

            Me.txtName.Text = drowt(am.gs(1897518567)).ToString
            Me.txtEmail.Text = drowt(am.gs(1897480224))
            Me.txtNombre.Text = drowt(am.gs(1897488221)).ToString.Trim
        End If
    End Sub


    Private Sub txtCode_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCode.GotFocus
        ' Panel 1 shows a hint only while txtCode has focus. The other fields' GotFocus handlers
        ' clear it.
        Me.StatusBar1.Panels(1).Text = am.gs(1897518149)
    End Sub

    Private Sub txtDepartment_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDepartment.GotFocus
        Me.StatusBar1.Panels(1).Text = String.Empty
    End Sub

    Private Sub txtPhone_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPhone.GotFocus
        Me.StatusBar1.Panels(1).Text = String.Empty
    End Sub

    Private Sub txtOthers_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOthers.GotFocus
        Me.StatusBar1.Panels(1).Text = String.Empty
    End Sub

    Private Sub txtAddress_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAddress.GotFocus
        Me.StatusBar1.Panels(1).Text = String.Empty
    End Sub

    Private Sub txtName_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.GotFocus
        Me.StatusBar1.Panels(1).Text = String.Empty
    End Sub

    Private Sub btnSave_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.GotFocus
        Me.StatusBar1.Panels(1).Text = String.Empty
    End Sub

    ''' <summary>
    ''' Desenlazar runs first because binding the same control property a second time throws. Each
    ''' box's property is then bound to one column of the named table.
    ''' </summary>
    Private Sub Enlazar()
        Me.Desenlazar()
        Me.txtCode.DataBindings.Add(am.gs(1897512596), Me.m_DataSet.Tables(am.gs(1897518179)), am.gs(1897518224))

        Me.txtDepartment.DataBindings.Add(am.gs(1897512596), Me.m_DataSet.Tables(am.gs(1897518179)), am.gs(1897518239))
        Me.txtOthers.DataBindings.Add(am.gs(1897512596), Me.m_DataSet.Tables(am.gs(1897518179)), am.gs(1897518217))
        Me.txtPhone.DataBindings.Add(am.gs(1897512596), Me.m_DataSet.Tables(am.gs(1897518179)), am.gs(1897518259))

        Me.txtAddress.DataBindings.Add(am.gs(1897512596), Me.m_DataSet.Tables(am.gs(1897518179)), am.gs(1897518266))
        Me.txtName.DataBindings.Add(am.gs(1897512596), Me.m_DataSet.Tables(am.gs(1897518179)), am.gs(1897518244))
        Me.txtEmail.DataBindings.Add(am.gs(1897512596), Me.m_DataSet.Tables(am.gs(1897518179)), am.gs(1897518254))

    End Sub

    Private Sub Desenlazar()
        Me.txtCode.DataBindings.Clear()
        Me.txtDepartment.DataBindings.Clear()
        Me.txtOthers.DataBindings.Clear()
        Me.txtPhone.DataBindings.Clear()
        Me.txtAddress.DataBindings.Clear()
        Me.txtName.DataBindings.Clear()
        Me.txtEmail.DataBindings.Clear()
    End Sub

    Private Sub Limpiar()
        ' Clearing txtCode raises TextChanged, which disables Delete.
        Me.txtCode.Text = String.Empty
        Me.txtDepartment.Text = String.Empty
        Me.txtOthers.Text = String.Empty
        Me.txtPhone.Text = String.Empty
        Me.txtAddress.Text = String.Empty
        Me.txtName.Text = String.Empty
        Me.txtEmail.Text = String.Empty
        Me.txtNombre.Text = String.Empty
    End Sub

    ''' <summary>
    ''' Runs on every focus loss of txtCode, including the Tab sent when Enter is pressed.
    ''' </summary>
    Private Sub txtCode_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCode.LostFocus
        Dim drowt As DataRow

        ' m_BuscarAlSalir is False only while Ayudaf4 runs. That stops this handler from searching on a
        ' half-typed code and clearing the fields when txtCode loses focus during the lookup.
        If Me.m_BuscarAlSalir Then
            ' A blank code leaves the other fields and m_Existe as they were.
            If Me.txtCode.Text.Trim <> String.Empty Then
                drowt = Me.m_DataSet.Tables(am.gs(1897518513)).Rows.Find(Me.txtCode.Text.Trim)
                If Not (drowt Is Nothing) Then
                    Me.txtCode.Text = drowt(am.gs(1897487895))
                    Me.txtDepartment.Text = drowt(am.gs(1897518558))
                    Me.txtPhone.Text = drowt(am.gs(1897518542))
                    Me.txtOthers.Text = drowt(am.gs(1897504166)).ToString

                    Me.txtAddress.Text = drowt(am.gs(1897518589)).ToString


                    Me.txtName.Text = drowt(am.gs(1897518567)).ToString
                    Me.txtEmail.Text = drowt(am.gs(1897480224))
                    Me.txtNombre.Text = drowt(am.gs(1897488221)).ToString.Trim


                    ' m_Existe tells btnSave_Click whether to update this existing row or add a new
                    ' one. It is set only here, when txtCode loses focus.
                    Me.m_Existe = True
                Else
                    Me.m_Existe = False

                    ' txtCode keeps the typed code so that Save can add it as a new row; only the
                    ' other fields are cleared.
                    Me.txtDepartment.Text = String.Empty

                    Me.txtOthers.Text = String.Empty
                    Me.txtPhone.Text = String.Empty

                    Me.txtAddress.Text = String.Empty


                    Me.txtName.Text = String.Empty
                    Me.txtEmail.Text = String.Empty
                    Me.txtNombre.Text = String.Empty

                End If
            End If
        End If
    End Sub

    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Dim drowt As DataRow

        Try
            ' Searches with the text as typed, without trimming. When no row matches, nothing
            ' happens and the fields stay as they are.
            drowt = Me.m_DataSet.Tables(am.gs(1897518513)).Rows.Find(Me.txtCode.Text)
            If Not (drowt Is Nothing) Then
                If (MessageBox.Show(am.gs(1897518296), am.gs(1897497756), MessageBoxButtons.YesNo, MessageBoxIcon.Question)) = DialogResult.Yes Then
                    ' Delete marks a loaded row as Deleted, so the adapter's Update removes it on
                    ' dispose. A row added in this session is dropped from the table at once.
                    drowt.Delete()
                    MessageBox.Show(am.gs(1897518333), am.gs(1897498094), MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                ' The fields are cleared whether the user answered Yes or No, as long as a row was
                ' found.
                Me.Limpiar()
                Me.txtCode.Focus()
            End If
        Catch
        End Try
    End Sub

    Private Sub Agenda_Dispose(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        Try
            ' A single Update sends every pending insert, change and delete in the table. An error
            ' only shows its message, because the form is already being disposed.
            Me.m_Data.DataAdapter.Update(Me.m_DataSet.Tables(am.gs(1897518513)))
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False only for an empty or whitespace-only code, showing a warning and refocusing
    ''' txtCode. For example, "   " fails, while "12" passes even if every other field is empty.
    ''' </summary>
    Private Function Validar() As Boolean
        Dim valido As Boolean

        valido = True

        If Me.txtCode.Text.Trim = String.Empty Then
            MessageBox.Show(am.gs(1897518869), am.gs(1897498094), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            valido = False
            Me.txtCode.Focus()
        End If


        Return valido
    End Function

    Private Sub btnCancel_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub txtCode_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtCode.TextChanged
        ' A whitespace-only code counts as empty, the same rule Validar uses, so Delete is never
        ' enabled for "   ".
        If Me.txtCode.Text.Trim.Length = 0 Then
            Me.btnDelete.Enabled = False
        Else
            Me.btnDelete.Enabled = True
        End If
    End Sub

    Private Sub txtNombre_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtNombre.GotFocus
        Me.StatusBar1.Panels(1).Text = String.Empty
    End Sub


    Private Sub txtCode_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles txtCode.DoubleClick
        ' Does the same as the F4 path: the flag is cleared so that focus changes during the
        ' lookup do not search or clear the fields, then set back to True.
        Me.m_BuscarAlSalir = False
        Me.Ayudaf4()
        Me.m_BuscarAlSalir = True
    End Sub
End Class
End Namespace
