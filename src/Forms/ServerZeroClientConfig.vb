' Edits a connection settings object in a dialog. On load it copies the enabled flag, host name
' and port into the editors, and the checkbox turns the host and port input items on or off. Save
' validates the input, writes the values back into the same object and returns OK. Cancel returns
' without changing the object.
Imports LORVAVEX.EVRERA.BusinessLayer

Namespace Forms
Public Class ServerZeroClientConfig

#Region "Properties"

    ''' <summary>
    ''' Set this before showing the dialog and read it after OK, because Save writes into this
    ''' instance in place.
    ''' </summary>
    Public Property ConnectionInfo As CLS_ServerZeroClient.ConnectionInfo

#End Region

    Private Sub ServerZeroClientConfig_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' When no object was supplied, a default one is created so Save always has a target,
            ' and the caller must read it back from here.
            If Me.ConnectionInfo Is Nothing Then
                Me.ConnectionInfo = New CLS_ServerZeroClient.ConnectionInfo()
            End If

            '' Display values
            Me.CheckEdit1.Checked = Me.ConnectionInfo.Enabled
            Me.TextEdit1.Text = Me.ConnectionInfo.HostName
            Me.SpinEdit1.Value = Me.ConnectionInfo.Port

        Catch ex As Exception
            MessageBox.Show(String.Format(Constants.ERROR_INITIALIZING_CONTROL, ex.Message), Constants.DEFAULT_DIALOG_CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub CheckEdit1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckEdit1.CheckedChanged
        Try
            ''' Actualizar controles de captura
            Me.ItemHostName.Enabled = Me.CheckEdit1.Checked
            ' CheckedChanged only runs when the value actually changes, so loading an unchanged
            ' state leaves these items in their designer state.
            Me.LayoutControlItem2.Enabled = Me.CheckEdit1.Checked

        Catch ex As Exception
            MessageBox.Show(String.Format(Constants.ERROR_INTERFACE_CONTROL, ex.Message), Constants.DEFAULT_DIALOG_CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Try
            ' Moving focus off the editors lets any pending edit post before the values are read.
            Me.btnSave.Focus()

            ' On failure the object stays unchanged and the dialog stays open.
            If Not Me.CheckData() Then
                Exit Sub
            End If

            '' Establecer valores
            Me.ConnectionInfo.Enabled = Me.CheckEdit1.Checked
            Me.ConnectionInfo.HostName = Me.TextEdit1.Text.Trim()
            ' CheckData has already limited the port to 0–65535, so this conversion fits.
            Me.ConnectionInfo.Port = CInt(Me.SpinEdit1.Value)

            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            MessageBox.Show(String.Format(Constants.ERROR_SAVE_CONTROL_VALUES, ex.Message), Constants.DEFAULT_DIALOG_CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Try
            Me.DialogResult = DialogResult.Cancel
        Catch ex As Exception
            MessageBox.Show(String.Format(Constants.ERROR_INTERFACE_CONTROL, ex.Message), Constants.DEFAULT_DIALOG_CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    '''<summary>
    ''' Checar valores de captura obligatorios
    ''' </summary>
    Private Function CheckData() As Boolean
        Try
            ' The host name is required even when the checkbox is cleared.
            If String.IsNullOrWhiteSpace(Me.TextEdit1.Text) Then
                Me.TextEdit1.Focus()
                Throw New Exception("Host name is required.")
            End If

            ' For example, a value of 70000 exceeds the maximum of 65535 and is rejected.
            If Me.SpinEdit1.Value < Net.IPEndPoint.MinPort OrElse Me.SpinEdit1.Value > Net.IPEndPoint.MaxPort Then
                Me.SpinEdit1.Focus()
                Throw New Exception("Port value must be between 0 and 65535.")
            End If

            Return True
        Catch ex As Exception
            ' The validation exceptions end up here, where the message is shown and False is
            ' returned.
            MessageBox.Show(ex.Message, Constants.DEFAULT_DIALOG_CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End Try
    End Function
End Class
End Namespace
