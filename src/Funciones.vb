''' <summary>
''' General helper functions of the library, called by its classes and dialogs.
''' </summary>
Public Module Funciones

End Module
