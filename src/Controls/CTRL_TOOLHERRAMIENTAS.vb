' A toolbar user control whose buttons each open a modal tool dialog, run a helper, launch an
' external agenda program or close the host form. The click handler picks the action by the
' clicked button's position in the toolbar and disposes any dialog it kept in forma. The user
' passed to the second constructor is stored in gUsuario, which the handler, the message check and
' the agenda launch all read.
Imports LORVAVEX.EVRERA.Classes

Namespace Controls
Public Class CTRL_TOOLHERRAMIENTAS
    ''' <summary>
    ''' Paired by index with the descriptions below, such as "Del" with "Borrar", and handed to the
    ''' key dialog only for level-1 users.
    ''' </summary>
    Dim _keyNames As String() = {"Ins", "Pause", "PrtSc", "Home", "End", "Del", "Escape"}
    Dim _keyDescriptions As String() = {"Insertar", "Pausar", "Imprimir Pantalla", "Inicio", "Final", "Borrar", "Menú Principal"}

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal Usuario As CLS_USUARIO, ByVal FormaPrincipal As Form)
        InitializeComponent()
        gUsuario = Usuario
    End Sub

    Public Event MessageFormClosed()

    Public Property keyNames() As String()
        Get
            Return _keyNames
        End Get
        Set(ByVal Value As String())
            _keyNames = Value
        End Set
    End Property

    Public Property keyDescriptions() As String()
        Get
            Return _keyDescriptions
        End Get
        Set(ByVal Value As String())
            _keyDescriptions = Value
        End Set
    End Property

    Private Sub ToolBarHerramientas_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBarHerramientas.ButtonClick

        Dim forma As Form = Nothing

        Try

            ' The action depends on the button's position, so reordering toolbar buttons changes
            ' what each one does; an index outside 0 to 8 does nothing.
            Select Case ToolBarHerramientas.Buttons.IndexOf(e.Button)
                Case 0
                    If gUsuario.Nivel = 1 Then
                        forma = New Forms.Teclas(_keyNames, _keyDescriptions)
                        forma.ShowDialog()
                    Else
                        forma = New Forms.Teclas()
                        forma.ShowDialog()
                    End If
                Case 1
                    forma = New Forms.Calculadora()
                    forma.ShowDialog()
                Case 2
                    forma = New Forms.Calendario()
                    forma.ShowDialog()
                Case 3
                    forma = New Forms.Mensajes(gUsuario)
                    forma.ShowDialog()
                    ' Once the messages dialog closes, messages are checked again and listeners
                    ' are told through MessageFormClosed.
                    Call checkNewMessage()
                    RaiseEvent MessageFormClosed()
                Case 4
                    forma = New Forms.Agenda()
                    forma.ShowDialog()
                Case 5
                    Dim preguntas As New Forms.Preguntas() With {.userInitials = gUsuario.Iniciales, .userName = gUsuario.Nombre, .userLevel = CStr(gUsuario.Nivel)}
                    preguntas.ShowDialog()
                Case 6
                    Funciones.ChPass_(gUsuario)
                Case 7
                    startNewAgenda()
                Case 8
                    ' Closes whichever form hosts this control, if any.
                    If Me.FindForm IsNot Nothing Then Me.FindForm.Close()
            End Select
        Catch ex As Exception
            ' Any exception from the chosen action is shown to the user instead of propagating.
            MessageBox.Show("Error en  /n" & ex.Message)
        Finally
            ' Runs on success or failure, disposing only the dialog stored in forma.
            If forma IsNot Nothing Then forma.Dispose()
        End Try


    End Sub

    Private Sub checkNewMessage()

        CheckNewMessage_(CStr(gUsuario.ID))

    End Sub


    Public Sub startNewAgenda()
        Dim appPath As String = Application.StartupPath


        ' The executable is looked for in the folder that mod_path_ builds from the startup path.
        If IO.File.Exists(mod_path_(appPath) & "agenda.exe") = True Then
            Dim pInfo As New ProcessStartInfo
            Dim prc As New System.Diagnostics.Process

            push_bitacora_(gUsuario, "agenda.exe", 3, String.Empty, 0)

            pInfo.FileName = mod_path_(appPath) & "agenda.exe"
            pInfo.WorkingDirectory = Environment.CurrentDirectory

            ' Passes the ID and login separated by a comma, so ID 12 and login "ana" give
            ' "12,ana".
            pInfo.Arguments = CStr(gUsuario.ID) & "," & gUsuario.Login
            prc.StartInfo = pInfo
            prc.Start()
            ' Blocks this thread until the agenda process exits.
            prc.WaitForExit()

        Else
            MessageBox.Show("No se pudo encontrar el ejecutable de la Agenda, ("" agenda.exe "") aborte este proceso", "Agenda")
        End If

    End Sub
End Class
End Namespace
