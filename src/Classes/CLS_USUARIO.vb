Namespace Classes
    ''' <summary>
    ''' A user of the system, held by GLOBAL.gUsuario once logged in. Its members come with the
    ''' areas that call them.
    ''' </summary>
    Public Class CLS_USUARIO

        ''' <summary>
        ''' The user's login name (CLS_PERMISOS reads the permissions of GLOBAL.gUsuario by it).
        ''' </summary>
        Public Property Login As String

    End Class
End Namespace
