Namespace Classes
''' <summary>
''' Shared values of the list dialogs.
''' </summary>
Public Class ClaseUtilidades2005

    ''' <summary>
    ''' Separator of a list of codes held in one string; ayudaMultiplex joins its result with it.
    ''' </summary>
    Public Const CORRENTENASA As String = ","

End Class
End Namespace
