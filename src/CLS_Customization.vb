''' <summary>
''' The calling program's customisation, held by GLOBAL.Customization. It has no members yet.
''' </summary>
Public Class CLS_Customization

End Class
