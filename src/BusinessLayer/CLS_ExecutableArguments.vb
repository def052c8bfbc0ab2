' Reads named values from query-string-style command-line entries such as "?USR=x&PASS=y".
' ArgumentNames holds the recognised names, and GetArgumentHashtable returns an empty table keyed
' by them.
Namespace BusinessLayer
    Public Class CLS_ExecutableArguments
        Public Function GetArgumentHashtable() As Hashtable
            Return New Hashtable From {
                            {ArgumentNames.USR, Nothing},
                            {ArgumentNames.PASS, Nothing},
                            {ArgumentNames.URLDOC, Nothing}
                            }
        End Function

        ''' <summary>
        ''' Returns the value of the first pair, in any entry, that contains DesiredArgument and an
        ''' equals sign. With no match, or a null or empty collection, it returns String.Empty.
        ''' </summary>
        Public Shared Function ArgumentRequest(ByVal CommandLine As ObjectModel.ReadOnlyCollection(Of String), ByVal DesiredArgument As String) As String
            Dim DesiredArgumentFound As String = String.Empty

            If CommandLine IsNot Nothing AndAlso CommandLine.Count > 0 Then
                ' Se buscan todos los strings que tengan 
                For Each entry In CommandLine
                    'Los argumentos siempre comienzan con "?"
                    If CStr(entry.Trim()(0)) = "?" Then
                        ' The leading "?" is dropped and the rest is split on "&" into name=value
                        ' pairs.
                        Dim MyArrayIfArgs As String() = entry.Substring(1).Split("&")

                        If MyArrayIfArgs IsNot Nothing AndAlso MyArrayIfArgs.Count > 0 Then
                            For Each strArg In MyArrayIfArgs
                                ' This is a substring test anywhere in the pair, not a key
                                ' comparison, so a pair whose value contains the name also
                                ' matches.
                                If InStr(strArg, DesiredArgument) > 0 Then
                                    'Se consigue el igual  "="
                                    If InStr(strArg, "=") > 0 Then
                                        'Ubicación del igual
                                        Dim Position = InStr(strArg, "=")

                                        'Se consigue el resto de la cadena despues del igual
                                        DesiredArgumentFound = strArg.Substring(Position)
                                        ' InStr is 1-based and Substring is 0-based, so for
                                        ' "USR=x1" position 4 yields "x1"; for "URLDOC=a=b" only
                                        ' the first "=" splits, giving "a=b".
                                        Return DesiredArgumentFound
                                    End If

                                End If

                            Next

                        End If

                    End If

                Next

            End If

            Return DesiredArgumentFound

        End Function

        Public Class ArgumentNames
            Public Const USR As String = "USR"
            Public Const PASS As String = "PASS"
            Public Const URLDOC As String = "URLDOC"
        End Class

    End Class

End Namespace
