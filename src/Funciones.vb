''' <summary>
''' General helper functions of the library, called by its classes and dialogs.
''' </summary>
Public Module Funciones

    ''' <summary>
    ''' Gives the folder path with a trailing separator, so a file name can be appended to it. A
    ''' path that already ends with one (either slash), and an empty path, are given back as they are.
    ''' </summary>
    Public Function mod_path_(ByVal path As String) As String
        If String.IsNullOrEmpty(path) OrElse path.EndsWith("\") OrElse path.EndsWith("/") Then Return path
        Return path & IO.Path.DirectorySeparatorChar
    End Function

    ''' <summary>
    ''' True when the text (leading and trailing blanks aside) is Base64: a whole number of 4-character
    ''' groups that Convert.FromBase64String accepts. Plain XML is not.
    ''' </summary>
    Public Function IsBase64String(ByVal s As String) As Boolean
        If String.IsNullOrWhiteSpace(s) Then Return False
        s = s.Trim()
        If s.Length Mod 4 <> 0 Then Return False
        Try
            Convert.FromBase64String(s)
            Return True
        Catch ex As FormatException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The text with only its letters and digits (A-Z, a-z, 0-9) left; CLS_AssemblyManager names a
    ''' plug-in's application domain with it. Nothing and an empty text are given back as they are.
    ''' </summary>
    Public Function RemoveSpecialCharacters(ByVal value As String) As String
        If String.IsNullOrEmpty(value) Then Return value
        Return System.Text.RegularExpressions.Regex.Replace(value, "[^A-Za-z0-9]", String.Empty)
    End Function

End Module
