''' <summary>
''' The library's hidden string table. Its texts are not part of this source and are not decoded:
''' gs(n) gives back the id it was given, as text.
''' </summary>
Public NotInheritable Class am

    Public Shared Function gs(ByVal n As Integer) As String
        Return n.ToString()
    End Function

End Class
