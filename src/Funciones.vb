''' <summary>
''' General helper functions of the library, called by its classes and dialogs.
''' </summary>
Public Module Funciones

    ''' <summary>
    ''' Gives the folder path with a trailing separator, so a file name can be appended to it. A
    ''' path that already ends with one (either slash), and an empty path, are given back as they are.
    ''' </summary>
    Public Function mod_path_(ByVal path As String) As String
        If String.IsNullOrEmpty(path) OrElse path.EndsWith("\") OrElse path.EndsWith("/") Then Return path
        Return path & IO.Path.DirectorySeparatorChar
    End Function

    ''' <summary>
    ''' True when the text (leading and trailing blanks aside) is Base64: a whole number of 4-character
    ''' groups that Convert.FromBase64String accepts. Plain XML is not.
    ''' </summary>
    Public Function IsBase64String(ByVal s As String) As Boolean
        If String.IsNullOrWhiteSpace(s) Then Return False
        s = s.Trim()
        If s.Length Mod 4 <> 0 Then Return False
        Try
            Convert.FromBase64String(s)
            Return True
        Catch ex As FormatException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The text with only its letters and digits (A-Z, a-z, 0-9) left; CLS_AssemblyManager names a
    ''' plug-in's application domain with it. Nothing and an empty text are given back as they are.
    ''' </summary>
    Public Function RemoveSpecialCharacters(ByVal value As String) As String
        If String.IsNullOrEmpty(value) Then Return value
        Return System.Text.RegularExpressions.Regex.Replace(value, "[^A-Za-z0-9]", String.Empty)
    End Function

    ''' <summary>
    ''' Opens the lookup list (ayuda) on the table: rows whose first column contains the filter,
    ''' showing up to four columns with their titles (an empty column name leaves it out). Returns
    ''' the row picked, or Nothing when the list is closed without a choice.
    ''' </summary>
    Public Function ayudaF4x_(ByVal Tabla As DataTable, ByVal Filtro As String, ByVal Caption As String,
                              ByVal Campo1 As String, ByVal Titulo1 As String, ByVal Campo2 As String, ByVal Titulo2 As String,
                              ByVal Campo3 As String, ByVal Titulo3 As String, ByVal Campo4 As String, ByVal Titulo4 As String) As DataRow
        Using forma As New Forms.ayuda(Tabla)
            forma.Caption = Caption
            forma.Filtro = If(Filtro, String.Empty)
            forma.Campo1 = Campo1 : forma.Titulo1 = Titulo1
            forma.Campo2 = Campo2 : forma.Titulo2 = Titulo2
            forma.Campo3 = Campo3 : forma.Titulo3 = Titulo3
            forma.Campo4 = Campo4 : forma.Titulo4 = Titulo4
            forma.ShowDialog()
            Return forma.SelectedRow
        End Using
    End Function

    ''' <summary>
    ''' Opens the check list (ayudaMultiplex) on the table with up to four columns. The codes
    ''' (first column) in the filter, separated by ";", come checked. Returns the codes checked,
    ''' separated by ";"; closed without Aceptar, it gives the filter back.
    ''' </summary>
    Public Function ayudaMultiplex_(ByVal Tabla As DataTable, ByVal Filtro As String, ByVal Caption As String,
                                    ByVal Campo1 As String, ByVal Titulo1 As String, ByVal Campo2 As String, ByVal Titulo2 As String,
                                    ByVal Campo3 As String, ByVal Titulo3 As String, ByVal Campo4 As String, ByVal Titulo4 As String) As String
        Using forma As New Forms.ayudaMultiplex()
            forma.DataSource = Tabla
            forma.Caption = Caption
            forma.Campo1 = Campo1 : forma.Titulo1 = Titulo1
            forma.Campo2 = Campo2 : forma.Titulo2 = Titulo2
            forma.Campo3 = Campo3 : forma.Titulo3 = Titulo3
            forma.Campo4 = Campo4 : forma.Titulo4 = Titulo4
            forma.Seleccion = If(Filtro, String.Empty).Replace(";", Classes.ClaseUtilidades2005.CORRENTENASA)
            forma.ShowDialog()
            Return forma.Seleccion.Replace(Classes.ClaseUtilidades2005.CORRENTENASA, ";")
        End Using
    End Function

    ''' <summary>
    ''' Opens the field help (AyudaF1) of the control; a level 1 user may edit and save it.
    ''' </summary>
    Public Sub ayudaF1_(ByVal Control As Control, ByVal Usuario As Classes.CLS_USUARIO)
        Using forma As New Forms.AyudaF1(String.Empty, Control, Usuario)
            forma.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Opens the field help (AyudaF1) of the control read-only, with the message when nothing is
    ''' stored for it.
    ''' </summary>
    Public Sub ayudaF1_(ByVal Control As Control, ByVal Mensaje As String)
        Using forma As New Forms.AyudaF1(Control, Mensaje)
            forma.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Sends a plain-text mail to one address through the library's SMTP sender
    ''' (CLS_EmailSMTP_BAL), from its account. Returns what the sender returns.
    ''' </summary>
    Public Function SendMail(ByVal Subject As String, ByVal [To] As String, ByVal Body As String) As Integer
        Return BusinessLayer.CLS_EmailSMTP_BAL.SendEmailMessage(BusinessLayer.CLS_EmailSMTP_BAL.LorvavexSmtpServer, BusinessLayer.CLS_EmailSMTP_BAL.LorvavexSmtpPort,
                                                                BusinessLayer.CLS_EmailSMTP_BAL.LorvavexSmtpLogin, BusinessLayer.CLS_EmailSMTP_BAL.LorvavexSmtpPass,
                                                                BusinessLayer.CLS_EmailSMTP_BAL.LorvavexSmtpLogin, "LORVAVEX", [To], Subject, Body)
    End Function

    ''' <summary>
    ''' Changes the user's password: asks the current one, the new one and its confirmation (upper
    ''' case, up to 10 characters, as the login dialog takes them), then writes it to the user table
    ''' and to the user. True when it was changed.
    ''' </summary>
    Public Function ChPass_(ByVal Usuario As Classes.CLS_USUARIO) As Boolean
        Using forma As New Form With {.Text = "Cambiar contraseña", .FormBorderStyle = FormBorderStyle.FixedDialog, .MaximizeBox = False, .MinimizeBox = False,
                                      .ShowInTaskbar = False, .StartPosition = FormStartPosition.CenterScreen, .ClientSize = New Size(300, 140)}
            Dim cajas(2) As TextBox
            Dim titulos() As String = {"Contraseña actual:", "Nueva contraseña:", "Confirmar:"}
            For i As Integer = 0 To 2
                forma.Controls.Add(New Label With {.Text = titulos(i), .Location = New Point(8, 12 + i * 30), .Size = New Size(130, 20)})
                cajas(i) = New TextBox With {.Location = New Point(144, 10 + i * 30), .Size = New Size(144, 20), .PasswordChar = "*"c,
                                             .CharacterCasing = CharacterCasing.Upper, .MaxLength = 10}
                forma.Controls.Add(cajas(i))
            Next
            Dim aceptar As New Button With {.Text = "&Aceptar", .Location = New Point(112, 104), .Size = New Size(84, 26), .DialogResult = DialogResult.OK}
            Dim cancelar As New Button With {.Text = "&Cancelar", .Location = New Point(204, 104), .Size = New Size(84, 26), .DialogResult = DialogResult.Cancel}
            forma.Controls.AddRange(New Control() {aceptar, cancelar})
            forma.AcceptButton = aceptar
            forma.CancelButton = cancelar
            Do
                If forma.ShowDialog() <> DialogResult.OK Then Return False
                If Not Classes.CLS_USUARIO.ExistUsuario_(Usuario.Login, cajas(0).Text) Then
                    MessageBox.Show("La contraseña actual no es correcta.", "LORVAVEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ElseIf cajas(1).Text.Trim.Length = 0 OrElse cajas(1).Text <> cajas(2).Text Then
                    MessageBox.Show("La nueva contraseña y su confirmación deben ser iguales y no vacías.", "LORVAVEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    Exit Do
                End If
            Loop
            Using cmd As New SqlClient.SqlCommand("UPDATE Cat_CtrlUsuarios SET PASSWORD = @PASSWORD WHERE IDUSUAR = @IDUSUAR")
                cmd.Parameters.AddWithValue("@PASSWORD", cajas(1).Text)
                cmd.Parameters.AddWithValue("@IDUSUAR", Usuario.ID)
                DataAccess.SqlHelper.ExecuteNonQuery(cmd, [GLOBAL].CONFIG.CONN_STRING_PASS)
            End Using
            Usuario.Password = cajas(1).Text
            MessageBox.Show("La contraseña se cambió.", "LORVAVEX", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return True
        End Using
    End Function

    ''' <summary>
    ''' Tells the user how many messages wait unread (status ENVIADO) and returns that number.
    ''' </summary>
    Public Function CheckNewMessage_(ByVal IdUsuario As String) As Integer
        Dim nuevos As Integer = Classes.CLS_MENSAJE.GetAllMessageByUser_(CInt(IdUsuario)).Select("Status = 'ENVIADO'").Length
        If nuevos > 0 Then
            MessageBox.Show(String.Format("Tiene {0} mensaje(s) sin leer.", nuevos), "Mensajes", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        Return nuevos
    End Function

    ''' <summary>
    ''' Writes one entry to the log table (Bitacora) of the PASS database: who, which program, the
    ''' action code, a description and the id it refers to, with the time. A log that cannot be
    ''' written does not stop the caller: it returns False.
    ''' </summary>
    Public Function push_bitacora_(ByVal Usuario As Classes.CLS_USUARIO, ByVal Programa As String, ByVal Accion As Integer,
                                   ByVal Descripcion As String, ByVal Referencia As Integer) As Boolean
        Try
            Using cmd As New SqlClient.SqlCommand("INSERT INTO Bitacora (IDUSUAR, LOGIN, PROGRAMA, ACCION, DESCRIPCION, REFERENCIA, FECHA) " &
                                                  "VALUES (@IDUSUAR, @LOGIN, @PROGRAMA, @ACCION, @DESCRIPCION, @REFERENCIA, @FECHA)")
                cmd.Parameters.AddWithValue("@IDUSUAR", Usuario.ID)
                cmd.Parameters.AddWithValue("@LOGIN", If(Usuario.Login, String.Empty))
                cmd.Parameters.AddWithValue("@PROGRAMA", If(Programa, String.Empty))
                cmd.Parameters.AddWithValue("@ACCION", Accion)
                cmd.Parameters.AddWithValue("@DESCRIPCION", If(Descripcion, String.Empty))
                cmd.Parameters.AddWithValue("@REFERENCIA", Referencia)
                cmd.Parameters.AddWithValue("@FECHA", Now)
                DataAccess.SqlHelper.ExecuteNonQuery(cmd, [GLOBAL].CONFIG.CONN_STRING_PASS)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Module
