' Holds fixed month-first date and date-time format strings for SQL text.
Namespace CONSTANTS
Public Module DateFormat

    Public Const SQLDateFormat As String = "MM/dd/yyyy"

    Public Const SQLDateTimeFormat As String = "MM/dd/yyyy HH:mm:ss"

End Module
End Namespace
