' Declares a callback signature that maps a row number to an icon index.
Namespace Components
Public Delegate Function delegateGetIconIndexForRow(ByVal row As Integer) As Integer
End Namespace
