' A login dialog that checks the typed login and password against the user store, copies the
' matching user's record into a held user object, and closes only if that user passes
' day-of-month, weekday and time-of-day limits. Callers either pass in the object to fill or read
' it back through Usuario after the dialog closes, and bSalir tells them the cancel button was
' used. When Obligatorio is False, an unknown login still closes the dialog, leaving the object
' marked as not existing, at level 99, with the typed credentials. Enter moves to the next field
' and F1 opens help on either text box.
Namespace Forms
Public Class xLogin
    Private m_oUsuario As Classes.CLS_USUARIO
    ''' <summary>
    ''' Set only by the cancel button, so it stays False when the form closes any other way.
    ''' </summary>
    Public bSalir As Boolean = False
    ''' <summary>
    ''' True in both constructors: an unknown login is refused with a message. When False, an
    ''' unknown login closes the dialog instead.
    ''' </summary>
    Private m_bExigir As Boolean

    Public Sub New()
        InitializeComponent()
        m_oUsuario = New Classes.CLS_USUARIO
        m_bExigir = True
    End Sub

    ''' <summary>
    ''' The caller's own object is filled in place, so the caller sees the results through its
    ''' reference.
    ''' </summary>
    Public Sub New(ByVal usr As Classes.CLS_USUARIO)
        InitializeComponent()
        m_oUsuario = usr
        m_bExigir = True
    End Sub

    Public ReadOnly Property Usuario() As Classes.CLS_USUARIO
        Get
            Return m_oUsuario
        End Get
    End Property

    Public Property Obligatorio As Boolean
        Get
            Return m_bExigir
        End Get
        Set(value As Boolean)
            m_bExigir = value
        End Set
    End Property

    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        If (Classes.CLS_USUARIO.ExistUsuario_(TextEdit3.Text, TextEdit1.Text) = True) Then
            Dim usr As Classes.CLS_USUARIO
            usr = Classes.CLS_USUARIO.GetUsuaurioByLogin_(TextEdit3.Text)
            ' Fields are copied one by one into the held object rather than replacing the
            ' reference, so an object passed to the second constructor receives the data. Existe
            ' is forced True rather than copied.
            m_oUsuario.ID = usr.ID
            m_oUsuario.Nombre = usr.Nombre
            m_oUsuario.Iniciales = usr.Iniciales
            m_oUsuario.Login = usr.Login
            m_oUsuario.Password = usr.Password
            m_oUsuario.Nivel = usr.Nivel
            m_oUsuario.Puesto = usr.Puesto
            m_oUsuario.Correo = usr.Correo
            m_oUsuario.DiaInicio = usr.DiaInicio
            m_oUsuario.DiaFin = usr.DiaFin
            m_oUsuario.HoraInicial = usr.HoraInicial
            m_oUsuario.HoraFinal = usr.HoraFinal
            m_oUsuario.MinutoInicial = usr.MinutoInicial
            m_oUsuario.MinutoFinal = usr.MinutoFinal
            m_oUsuario.Domingo = usr.Domingo
            m_oUsuario.Lunes = usr.Lunes
            m_oUsuario.Martes = usr.Martes
            m_oUsuario.Miercoles = usr.Miercoles
            m_oUsuario.Jueves = usr.Jueves
            m_oUsuario.Viernes = usr.Viernes
            m_oUsuario.Sabado = usr.Sabado
            m_oUsuario.Existe = True
            m_oUsuario.Permisos = usr.Permisos
            m_oUsuario.GroupId = usr.GroupId
            m_oUsuario.GroupCode = usr.GroupCode
            m_oUsuario.PositionCode = usr.PositionCode

            ' If a limit is not met, the form stays open, but m_oUsuario keeps the copied data.
            If (ValidaUsuario(m_oUsuario)) Then Me.Close()
        Else
            ' Records the attempt so a caller with Obligatorio False can still read what was
            ' typed. Level 99 marks the unknown user.
            m_oUsuario.Login = TextEdit3.Text
            m_oUsuario.Password = TextEdit1.Text
            m_oUsuario.Nivel = 99
            m_oUsuario.Existe = False
            If (m_bExigir) Then
                MessageBox.Show("Usted no existe en el sistema.", "LORVAVEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                TextEdit1.Focus()
            Else
                Me.Close()
            End If
        End If
    End Sub

    Private Sub SimpleButton2_Click(sender As Object, e As EventArgs) Handles SimpleButton2.Click
        bSalir = True
        Me.Close()
    End Sub

    Private Sub TextEdit_GotFocus(sender As Object, e As EventArgs) Handles TextEdit3.GotFocus, TextEdit1.GotFocus
        ' sender is typed Object, so SelectAll is resolved through late binding at run time.
        sender.SelectAll()
    End Sub

    Private Sub TextEdit3_KeyDown(sender As Object, e As KeyEventArgs) Handles TextEdit3.KeyDown
        ' Help for the login box gets a new user at level 1, while the password box's help gets an
        ' empty string instead.
        Dim usrAyuda As New Classes.CLS_USUARIO
        usrAyuda.Nivel = 1
        If (e.KeyCode = Keys.F1) Then
            Funciones.ayudaF1_(TextEdit3, usrAyuda)
        End If
    End Sub

    Private Sub TextEdit_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextEdit3.KeyPress, TextEdit1.KeyPress
        If (e.KeyChar = ControlChars.Cr) Then
            ' Makes Enter act like Tab by moving to the next control in tab order.
            ProcessTabKey(True)
        End If
    End Sub

    Private Sub TextEdit1_KeyDown(sender As Object, e As KeyEventArgs) Handles TextEdit1.KeyDown
        If (e.KeyCode = Keys.F1) Then
            Funciones.ayudaF1_(TextEdit1, "")
        End If
    End Sub

    ''' <summary>
    ''' The checks run in this order: day of month, then weekday, then time. Each failure shows its
    ''' own message and returns False at once, so only the first failing limit is reported.
    ''' </summary>
    Private Function ValidaUsuario(usr As Classes.CLS_USUARIO) As Boolean
        Try
            ValidaUsuario = True
            ' Both bounds are inclusive. With DiaInicio 1 and DiaFin 15, the 15th is allowed and
            ' the 16th is refused.
            If (Date.Now.Day < usr.DiaInicio Or Date.Now.Day > usr.DiaFin) Then
                MessageBox.Show("Acceso restringido al sistema por fecha.", "LORVAVEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ValidaUsuario = False
                Exit Function
            End If
            Select Case Date.Now.DayOfWeek
                Case DayOfWeek.Sunday
                    If (usr.Domingo = False) Then
                        MessageBox.Show("Acceso restringido al sistema por día.", "LORVAVEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ValidaUsuario = False
                        Exit Function
                    End If
                Case DayOfWeek.Monday
                    If (usr.Lunes = False) Then
                        MessageBox.Show("Acceso restringido al sistema por día.", "LORVAVEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ValidaUsuario = False
                        Exit Function
                    End If
                Case DayOfWeek.Tuesday
                    If (usr.Martes = False) Then
                        MessageBox.Show("Acceso restringido al sistema por día.", "LORVAVEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ValidaUsuario = False
                        Exit Function
                    End If
                Case DayOfWeek.Wednesday
                    If (usr.Miercoles = False) Then
                        MessageBox.Show("Acceso restringido al sistema por día.", "LORVAVEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ValidaUsuario = False
                        Exit Function
                    End If
                Case DayOfWeek.Thursday
                    If (usr.Jueves = False) Then
                        MessageBox.Show("Acceso restringido al sistema por día.", "LORVAVEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ValidaUsuario = False
                        Exit Function
                    End If
                Case DayOfWeek.Friday
                    If (usr.Viernes = False) Then
                        MessageBox.Show("Acceso restringido al sistema por día.", "LORVAVEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ValidaUsuario = False
                        Exit Function
                    End If
                Case DayOfWeek.Saturday
                    If (usr.Sabado = False) Then
                        MessageBox.Show("Acceso restringido al sistema por día.", "LORVAVEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ValidaUsuario = False
                        Exit Function
                    End If
            End Select
            Dim ahora As String
            Dim minIni As String
            Dim minFin As String
            ' Times are compared as zero-padded "HH:mm" strings, so string order matches clock
            ' order. With a window of 08:30 to 17:00, "08:30" and "17:00" pass and "17:05" is
            ' refused. A start later than the end refuses every time.
            ahora = Format(Now, "HH:mm")
            minIni = Format(usr.HoraInicial, "00") & ":" & Format(usr.MinutoInicial, "00")
            minFin = Format(usr.HoraFinal, "00") & ":" & Format(usr.MinutoFinal, "00")
            If (ahora < minIni Or ahora > minFin) Then
                MessageBox.Show("Acceso restringido al sistema por hora.", "LORVAVEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ValidaUsuario = False
                Exit Function
            End If
            ValidaUsuario = True
        Catch ex As Exception
            ' On an exception the function returns the value last assigned, which is the True set
            ' on the first line unless a check had already failed.
            MessageBox.Show("Error al validar usuario." & ex.Message)
        End Try
    End Function

    Private Sub xLogin_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Shows the configured company name. Binding throws at load if CONFIG has no ProjectName
        ' member.
        LabelControl3.DataBindings.Add("Text", [GLOBAL].CONFIG, "ProjectName")
    End Sub
End Class
End Namespace
