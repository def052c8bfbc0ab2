' Produces successor codes. GetNextCode36 increments a code of up to four characters in base 36
' (digits 0-9, then A-Z) after CheckCode36 and CheckSymbol36 validate it, using GetSymbol36Value
' and GetSymbol36 to convert between characters and values. GetNextLetter increments a letter
' string alphabetically with carry.
Namespace BusinessLayer
    Public Class CLS_AlphaNumericCodes

        ''' <summary>
        ''' Gets the next code in base36 current code
        ''' </summary>
        ''' <param name="ActualCode"></param>
        ''' <returns></returns>
        Public Shared Function GetNextCode36(
                ActualCode As String
            ) As String

            Dim NextCode As String = String.Empty
            Dim IntCode As Integer

            CheckCode36(ActualCode)

            ' Scans from the rightmost character; each digit that overflows past Z (35) becomes 0,
            ' and the first one that does not overflow is raised while its prefix is kept. For
            ' example, "A0ZZ" becomes "A100", and "9" becomes "A" because 9 + 1 = 10. An empty
            ' code skips the loop and returns an empty string.
            For ix As Integer = ActualCode.Length - 1 To 0 Step -1

                IntCode = GetSymbol36Value(ActualCode.Chars(ix))
                IntCode = IntCode + 1

                If IntCode >= 36 Then

                    If Not ix = 0 Then

                        NextCode = "0" & NextCode

                    Else

                        ' A carry out of the leftmost position writes "A" there instead of growing
                        ' the code, so "ZZZZ" yields "A000" and "Z" yields "A".
                        NextCode = "A" & NextCode

                    End If

                Else

                    NextCode = GetSymbol36(IntCode) & NextCode
                    NextCode = ActualCode.Substring(0, ix) & NextCode
                    Exit For

                End If

            Next

            Return NextCode

        End Function

        ''' <summary>
        ''' Get Next letter
        ''' </summary>
        ''' <param name="Letter"></param>
        ''' <returns></returns>
        Public Shared Function GetNextLetter(Letter As String) As String

            Dim long_len As Long = Len(Letter)
            Dim current_char As String

            ' Mid and Left are 1-based, so positions run from the last character down to 1, and 0
            ' means every position carried. For example, "AZ" becomes "BA", while "ZZ" becomes
            ' "AA" and then "AAA". An empty string goes straight to position 0 and returns "A".
            For long_pos As Long = long_len To 0 Step -1

                If long_pos = 0 Then

                    Letter = "A" & Letter

                    Exit For

                End If

                current_char = Mid(Letter, long_pos, 1)
                If current_char = "Z" Or current_char = "z" Then

                    ' Both "Z" and "z" wrap to an upper-case "A" and carry to the left.
                    Letter = Left(Letter, long_pos - 1) & "A" & Mid(Letter, long_pos + 1, long_len)

                Else

                    ' Any other character is replaced by the next character code, so "c" becomes
                    ' "d".
                    Letter = Left(Letter, long_pos - 1) & Chr(Asc(current_char) + 1) & Mid(Letter, long_pos + 1, long_len)

                    Exit For

                End If

            Next

            Return Letter

        End Function

        ''' <summary>
        ''' chr(48-57)=0-1...chr(65-90)=A-Z
        ''' </summary>
        ''' <param name="symbol36"></param>
        ''' <returns></returns>
        Private Shared Function GetSymbol36Value(
                symbol36 As Char
            ) As Integer

            Dim ascii_code As Integer, ret_value As Integer

            ascii_code = Asc(symbol36)
            ' Letters map as 'A' (65) → 10 through 'Z' (90) → 35, and digits as '0' (48) → 0
            ' through '9' → 9.
            If ascii_code >= 65 And ascii_code <= 90 Then
                ret_value = ascii_code - 55
            Else
                ret_value = ascii_code - 48
            End If

            Return ret_value

        End Function

        ''' <summary>
        ''' chr(48-57)=0-1...chr(65-90)=A-Z
        ''' </summary>
        ''' <param name="value"></param>
        ''' <returns></returns>
        Private Shared Function GetSymbol36(
                value As Integer
            ) As Char

            ' This is the inverse of GetSymbol36Value: 0-9 add 48 to give '0'-'9', and 10-35 add
            ' 55, so 10 gives 'A' and 35 gives 'Z'.
            If value >= 0 And value <= 9 Then
                Return Chr(value + 48)
            Else
                Return Chr(value + 55)
            End If

        End Function

        ''' <summary>
        ''' chr(48-57)=0-1...chr(65-90)=A-Z
        ''' </summary>
        ''' <param name="symbol36"></param>
        Private Shared Sub CheckSymbol36(
                symbol36 As Char
            )

            Dim ascii_code As Integer

            ascii_code = Asc(symbol36)
            ' Only upper-case letters and digits pass; lower-case letters throw.
            If Not ((ascii_code >= 65 And ascii_code <= 90) Or (ascii_code >= 48 And ascii_code <= 57)) Then
                Throw New System.Exception("Invalid symbol :" & symbol36)
            End If

        End Sub

        ''' <summary>
        ''' Check if the code size is 4 and calls to the another method to check if the values of the code are the correct values
        ''' </summary>
        ''' <param name="code36"></param>
        Private Shared Sub CheckCode36(
                code36 As String
            )

            ' Longer codes are rejected, and shorter ones pass unchanged without padding.
            If code36.Length > 4 Then

                Throw New System.Exception("The length of AlphaNumericCode can be up to 4 :")

            End If

            If code36.Equals("0000") Then

                Throw New System.Exception("The code can not be 0000")

            End If

            For ix As Integer = 0 To code36.Length - 1

                CheckSymbol36(code36.Chars(ix))

            Next

        End Sub

    End Class
End Namespace
