Namespace Classes
    ''' <summary>
    ''' A user of the system, held by GLOBAL.gUsuario once logged in. Its members come with the
    ''' areas that call them.
    ''' </summary>
    Public Class CLS_USUARIO

    End Class
End Namespace
