''' <summary>
''' The calling program's customisation, held by GLOBAL.Customization. Its members come with the
''' areas that read them.
''' </summary>
Public Class CLS_Customization

End Class
