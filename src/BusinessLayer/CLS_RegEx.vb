Imports System.Text
Imports System.Text.RegularExpressions

Namespace BusinessLayer
Public Class CLS_RegEx

    ''' <summary>
    ''' An empty or null value counts as valid, so a required RFC must be checked for presence
    ''' elsewhere. No IgnoreCase option is used, so lowercase input fails; surrounding spaces are
    ''' trimmed before matching.
    ''' </summary>
    Public Shared Function IsRFCValid(ByVal Value As String) As Boolean
        Try
            If Not String.IsNullOrEmpty(Value) Then
                ' A match on any one alternative is enough. For example, "ABCD123456XYZ" matches
                ' the form of 4 letters, 6 digits and 3 characters, and "ABCD123456" matches the
                ' bare form.
                Dim iPattern As String = "^[A-Z]{4}[0-9]{6}[A-Z]{2}[1-9]{1}$|^[A-Z]{4}[0-9]{6}[A-Z1-9]{3}$|^[A-Z]{4}[0-9]{6}[A-Z]{2}$|^[A-Z]{4}[0-9]{6}$|^[A-ZÑ&]{3,4}(\d{6}){1}?[A-Z0-9]{2,3}?$|^(XEXX)(\d{6}){1}?[XEX0-9]{2,3}?$"
                If Not System.Text.RegularExpressions.Regex.Match(Value.Trim, iPattern).Success Then Return False
            End If
            Return True
        Catch ex As Exception
            ' Any failure is rethrown as a plain Exception that carries only the message.
            Throw New Exception(String.Format("Error al validar la RFC: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Funcion que verifica si un RFC tiene formato valido
    ''' </summary>
    ''' <param name="Value"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' 3 letras mayusculas para persona moral
    ''' 4 letras mayusculas para persona fisica
    ''' 6 digitos 2 por cada elemento de fecha
    ''' 3 letras-digitos alfanumericos
    ''' </remarks>
    Public Shared Function IsRFCValidPersonaFisica(ByVal Value As String) As Boolean
        Try
            If Not String.IsNullOrEmpty(Value) Then
                ' This pattern requires exactly 13 characters: 4 uppercase letters, 6 digits, then
                ' 3 uppercase letters or digits, as in "ABCD123456XY9". Only the 4-letter form
                ' passes here.
                Dim iPattern As String = "^[A-Z]{4}(\d{6}){1}?[A-Z0-9]{3}$"
                If Not System.Text.RegularExpressions.Regex.Match(Value.Trim, iPattern).Success Then Return False
            End If
            Return True
        Catch ex As Exception
            Throw New Exception(String.Format("Error al validar la RFC: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Funcion que verifica si un RFC tiene formato valido
    ''' </summary>
    ''' <param name="Value"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' 3 letras mayusculas para persona moral
    ''' 4 letras mayusculas para persona fisica
    ''' 6 digitos 2 por cada elemento de fecha
    ''' 3 letras-digitos alfanumericos
    ''' </remarks>
    Public Shared Function IsRFCValidPersonaFisica_Guion(ByVal Value As String) As Boolean
        Try
            If Not String.IsNullOrEmpty(Value) Then
                ' This is the previous pattern with hyphens after the letters and after the date,
                ' as in "ABCD-123456-XY9", which is 15 characters.
                Dim iPattern As String = "^[A-Z]{4}-(\d{6}){1}?-[A-Z0-9]{3}$"
                If Not System.Text.RegularExpressions.Regex.Match(Value.Trim, iPattern).Success Then Return False
            End If
            Return True
        Catch ex As Exception
            Throw New Exception(String.Format("Error al validar la RFC: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Funcion que valida si la cadena pasada para crear un archivo es valido
    ''' </summary>
    ''' <param name="FileName">
    ''' Cadena que se desea validar
    ''' </param>
    ''' <returns>
    ''' De forma predeterminada esta validando con los caracteres permitidos por Windows
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    Public Shared Function FileNameIsValid(ByVal FileName As String) As Boolean

        Try
            ' Like the RFC checks, this treats an empty or null name as valid.
            If Not String.IsNullOrEmpty(FileName) Then
                Dim Pattern As String = "^[^\\/:*?""<>|]{1,}$"
                If Not System.Text.RegularExpressions.Regex.Match(FileName.Trim, Pattern).Success Then Return False
            End If
            Return True
        Catch ex As Exception
            Dim Msg As String = String.Format("Error al validar las reglas del nombre del archivo:{0}", ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function

    ''' <summary>
    ''' Funcion util para eliminar caracteres diacriticos 
    ''' los cuales pueden causar problemas que en microsoft Word 
    ''' en SQL Server o en impresiones
    ''' </summary>
    ''' <param name="Value">
    ''' Cadena que se desea depurar
    ''' </param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Funcion que suele estar en foros como un elemento muy util
    ''' </remarks>
    Public Shared Function CleanDiacritics(ByVal Value As String, Optional ByVal Regex As String = "[^&_@|a-zA-Z0-9 ,./-]") As String

        Try
            If Not String.IsNullOrEmpty(Value) Then
                ' FormD splits an accented letter into its base letter plus a combining mark. For
                ' example, "é" becomes "e" followed by U+0301, so the pattern can match the mark
                ' on its own.
                Dim candidate As String = Value.Normalize(System.Text.NormalizationForm.FormD)
                'Se hace un replace usando expresiones regulares.
                ' Every match of the pattern is removed, so what is left depends entirely on the
                ' pattern passed in.
                Return New System.Text.RegularExpressions.Regex(Regex).Replace(candidate, String.Empty)
            Else
                Return Value
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    Public Shared Function IsRFCValid2(ByVal Value As String) As Boolean
        Try
            If Not String.IsNullOrEmpty(Value) Then
                ' Only the first digit of the month and of the day is bounded, so months 00–19 and
                ' days 00–39 pass. A valid value is 12 characters with 3 letters (e.g.
                ' "ABC990101XY1") or 13 characters with 4 letters.
                Dim iPattern As String = "^[A-Z&]{3,4}[0-9]{2}[0-1][0-9][0-3][0-9][A-Z0-9]{3}$"
                If Not System.Text.RegularExpressions.Regex.Match(Value.Trim, iPattern).Success Then Return False
            End If
            Return True
        Catch ex As Exception
            Throw New Exception(String.Format("Error al validar la RFC: {0}", ex.Message))
        End Try
    End Function


End Class
End Namespace
