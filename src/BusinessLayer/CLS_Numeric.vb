' Provides shared helpers that turn numbers into text or usable values: spelling a Long in Spanish
' words, listing numeric format strings with labels, filtering input through IsNumeric, and
' rounding a Decimal one precision at a time. No state is shared, and the only call between
' members is the word speller recursing on smaller parts of its own number. Every failure is
' rethrown as a plain Exception, and the speller and the format table first prefix a Spanish
' message and write it to the console.
Namespace BusinessLayer
Public Class CLS_Numeric


    ''' <summary>
    ''' Declaración 1 función para convertir números a pesos.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Num2Text(ByVal value As Long) As String
        ' Builds the words by matching the magnitude against ranges in ascending order and
        ' recursing on the quotient and remainder, so each range only names its own unit; 2,345
        ' becomes Num2Text(2) & " mil" & " " & Num2Text(345), giving "dos mil trescientos cuarenta
        ' y cinco".
        Try
            Dim Result As String = String.Empty
            ' A negative input is made positive and " menos " is put in front at the end, so -5
            ' gives " menos cinco" with the leading space; recursive calls only see non-negative
            ' values, so the prefix appears once, and Long.MinValue makes Math.Abs throw an
            ' OverflowException that the Catch wraps.
            If value < 0 Then
                Result = " menos "
                value = Math.Abs(value)
            End If

            ' Cases are tested top to bottom and the first match wins, so each Case Is < n only
            ' sees values above the exact cases before it; Case Is < 20 is reached only by 16 to
            ' 19, and 17 becomes "dieci" & "siete".
            Select Case value
                Case 0
                    Num2Text = "cero"
                Case 1
                    Num2Text = "uno"
                Case 2
                    Num2Text = "dos"
                Case 3
                    Num2Text = "tres"
                Case 4
                    Num2Text = "cuatro"
                Case 5
                    Num2Text = "cinco"
                Case 6
                    Num2Text = "seis"
                Case 7
                    Num2Text = "siete"
                Case 8
                    Num2Text = "ocho"
                Case 9
                    Num2Text = "nueve"
                Case 10
                    Num2Text = "diez"
                Case 11
                    Num2Text = "once"
                Case 12
                    Num2Text = "doce"
                Case 13
                    Num2Text = "trece"
                Case 14
                    Num2Text = "catorce"
                Case 15
                    Num2Text = "quince"
                Case Is < 20
                    Num2Text = "dieci" & Num2Text(value - 10)
                Case 20
                    Num2Text = "veinte"
                ' 21 to 29 join the unit with no space, e.g. 24 gives "veinticuatro" and 21 gives
                ' "veintiuno".
                Case Is < 30
                    Num2Text = "veinti" & Num2Text(value - 20)
                Case 30
                    Num2Text = "treinta"
                Case 40
                    Num2Text = "cuarenta"
                Case 50
                    Num2Text = "cincuenta"
                Case 60
                    Num2Text = "sesenta"
                Case 70
                    Num2Text = "setenta"
                Case 80
                    Num2Text = "ochenta"
                Case 90
                    Num2Text = "noventa"
                Case Is < 100
                    ' Values from 31 to 99 that are not round tens split into tens and units: 47
                    ' gives Num2Text(40) & " y " & Num2Text(7), i.e. "cuarenta y siete".
                    Num2Text = Num2Text(Int(value \ 10) * 10) & " y " & Num2Text(value Mod 10)
                Case 100
                    Num2Text = "cien"
                Case Is < 200
                    Num2Text = "ciento " & Num2Text(value - 100)
                ' These hundreds are the digit word plus "cientos", so 200 gives "doscientos",
                ' while 500, 700 and 900 have their own forms below.
                Case 200, 300, 400, 600, 800
                    Num2Text = Num2Text(Int(value \ 100)) & "cientos"
                Case 500
                    Num2Text = "quinientos"
                Case 700
                    Num2Text = "setecientos"
                Case 900
                    Num2Text = "novecientos"
                Case Is < 1000
                    Num2Text = Num2Text(Int(value \ 100) * 100) & " " & Num2Text(value Mod 100)
                Case 1000
                    Num2Text = "mil"
                Case Is < 2000
                    Num2Text = "mil " & Num2Text(value Mod 1000)
                Case Is < 1000000
                    Num2Text = Num2Text(Int(value \ 1000)) & " mil"
                    ' A non-zero Long counts as True here, so the remainder is appended only when
                    ' it is not zero: 21,000 gives "veintiuno mil" and 21,005 gives "veintiuno mil
                    ' cinco".
                    If value Mod 1000 Then Num2Text = Num2Text & " " & Num2Text(value Mod 1000)
                Case 1000000
                    Num2Text = "un millón"
                Case Is < 2000000
                    Num2Text = "un millón " & Num2Text(value Mod 1000000)
                Case Is < 1000000000000
                    ' From two million up, the count of millions comes from floating-point
                    ' division truncated by Int and turned back into a Long; 2,500,000 gives "dos
                    ' millones", and the remainder 500,000 adds " quinientos mil".
                    Num2Text = Num2Text(CLng(Int(value / 1000000))) & " millones"
                    If (value - Int(value / 1000000) * 1000000) Then
                        Num2Text = Num2Text & " " & Num2Text(CLng(value - Int(value / 1000000) * 1000000))
                    End If
                ' Billón is 10^12 here, so every value below it is spelled in millones.
                Case 1000000000000
                    Num2Text = "un billón"
                Case Is < 2000000000000
                    Num2Text = "un billón " & Num2Text(CLng(value - Int(value / 1000000000000.0#) * 1000000000000.0#))
                Case Else
                    Num2Text = Num2Text(CLng(Int(value / 1000000000000.0#))) & " billones"
                    If (value - Int(value / 1000000000000.0#) * 1000000000000.0#) Then
                        Num2Text = Num2Text & " " & Num2Text(CLng(value - Int(value / 1000000000000.0#) * 1000000000000.0#))
                    End If
            End Select
            Num2Text = Result & Num2Text
        Catch ex As Exception
            Dim Msg As String = "Error al convertir los números a letras: " & ex.Message
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function


    ''' <summary>
    ''' Consultamos los posibles formatos de un numero
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' Entre los posibles a mostrar
    ''' </remarks>
    Public Shared Function GetFormatStringTable() As Data.GeneralTables.ValueDescriptionDataTableDataTable
        ' Returns a new table on each call with four rows in fixed order, N0, N, N4 and C, where
        ' each Value is a standard .NET numeric format string and Description its label.
        Try
            Dim DataTableDetail As Data.GeneralTables.ValueDescriptionDataTableDataTable = New Data.GeneralTables.ValueDescriptionDataTableDataTable
            Dim DataRowDetail As Data.GeneralTables.ValueDescriptionDataTableRow = DataTableDetail.NewValueDescriptionDataTableRow
            DataRowDetail.Value = "N0"
            DataRowDetail.Description = "Número de 0 decimales"
            DataTableDetail.Rows.Add(DataRowDetail)
            ' A fresh row is requested before each Add because a DataRow can only be added to a
            ' table once; adding the same instance again throws.
            DataRowDetail = DataTableDetail.NewValueDescriptionDataTableRow
            DataRowDetail.Value = "N"
            DataRowDetail.Description = "Número de 2 decimales"
            DataTableDetail.Rows.Add(DataRowDetail)
            DataRowDetail = DataTableDetail.NewValueDescriptionDataTableRow
            DataRowDetail.Value = "N4"
            DataRowDetail.Description = "Número de 4 decimales"
            DataTableDetail.Rows.Add(DataRowDetail)
            DataRowDetail = DataTableDetail.NewValueDescriptionDataTableRow
            DataRowDetail.Value = "C"
            DataRowDetail.Description = "Formato moneda - Dolares"
            DataTableDetail.Rows.Add(DataRowDetail)
            GetFormatStringTable = DataTableDetail
        Catch ex As Exception
            Dim Msg As String = String.Format("Error al consultar el incremental del idprocedimiento: {0}", ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function


    ''' <summary>
    ''' Consulta el valor, numérico, de un Char
    ''' </summary>
    ''' <param name="Chars"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Justnum(ByVal Chars As Char) As String
        ' Returns the character as a one-character string when IsNumeric accepts it, otherwise
        ' String.Empty.
        Try
            If IsNumeric(Chars) Then
                Return Chars
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Consulta el valor, numérico, de un string
    ''' </summary>
    ''' <param name="Chars"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function JustnumC(ByVal Chars As String) As String
        ' Returns the whole string when IsNumeric accepts it or when it is empty; other text
        ' yields String.Empty, and so does Nothing, which String.Compare orders before "".
        Try
            If IsNumeric(Chars) Then
                Return Chars
            ElseIf String.Compare(Chars, "") = 0 Then
                Return Chars
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Funcion que hace math.round en forma iterativa para resolver el
    ''' problema de los compiladores
    ''' </summary>
    ''' <param name="Value"></param>
    ''' <param name="Decimals"></param>
    ''' <param name="Round"></param>
    ''' <param name="mode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function RoundToUp(ByVal Value As Decimal, ByVal Decimals As Int32, ByVal Round As Int32, ByVal mode As MidpointRounding) As Decimal
        ' Rounds once per precision from Decimals down to Round, feeding each result into the
        ' next: with 2.4449, Decimals 3, Round 2 and AwayFromZero the steps give 2.445 then 2.45,
        ' whereas a single round to 2 places gives 2.44.
        Try
            Dim CurrentValue As Decimal = Value
            ' If Decimals is less than Round the loop never runs and Value comes back unchanged; a
            ' precision outside 0 to 28 makes Math.Round throw, and only its message is kept.
            For Precission As Int32 = Decimals To Round Step -1
                CurrentValue = System.Math.Round(CurrentValue, Precission, mode)
            Next
            Return CurrentValue
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function


End Class
End Namespace
