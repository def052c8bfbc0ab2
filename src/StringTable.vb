''' <summary>
''' The hidden string table that CLS_PUESTO keeps its SQL and column names in. Its texts are not
''' part of this source and are not decoded: GetString(n) gives back the id it was given, as text.
''' </summary>
Public NotInheritable Class StringTable

    Public Shared Function GetString(ByVal n As Integer) As String
        Return n.ToString()
    End Function

End Class
