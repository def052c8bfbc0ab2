Namespace CONSTANTS
''' <summary>
''' Texts of the library's message boxes. The ERROR_ ones are formats: {0} takes the error's
''' message.
''' </summary>
Public Module Messages

    Public Const DEFAULT_DIALOG_CAPTION As String = "EVRERA"

    Public Const ERROR_INITIALIZING_CONTROL As String = "The control could not be initialized: {0}"

    Public Const ERROR_INTERFACE_CONTROL As String = "The interface could not be updated: {0}"

    Public Const ERROR_SAVE_CONTROL_VALUES As String = "The values could not be saved: {0}"

End Module
End Namespace
