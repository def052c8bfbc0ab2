Imports System.Globalization
Imports LORVAVEX.EVRERA.BusinessLayer

' Writes an amount in words (CLS_Numeric.Num2Text) and checks a CLABE's check digit (CLS_Banco).
' Usage: Example.exe <amount> <CLABE>, e.g. Example.exe 1234.56 032180000118359719
Module Program

    Function Main(args As String()) As Integer
        If args.Length <> 2 Then
            Console.WriteLine("usage: Example.exe <amount> <CLABE>")
            Return 2
        End If

        ' The invariant culture means the amount needs a dot as its decimal separator, whatever
        ' the machine's locale.
        Dim amount As Decimal = Decimal.Parse(args(0), CultureInfo.InvariantCulture)
        Dim pesos As Long = CLng(Math.Truncate(amount))
        ' Math.Truncate cuts toward zero and the cents come from the absolute remainder, so
        ' 1234.56 gives 1234 and 56, and -3.25 gives -3 and 25.
        Dim cents As Integer = CInt(Math.Abs(amount - pesos) * 100)
        Console.WriteLine("{0}: {1} pesos {2:00}/100", args(0), CLS_Numeric.Num2Text(pesos), cents)

        Try
            Dim valid As Boolean = New CLS_Banco().EsDigitoVerificadorClabeCorrecto(args(1).ToCharArray())
            Console.WriteLine("CLABE {0}: check digit {1}", args(1), If(valid, "correct", "wrong"))
            ' Exit codes: 0 for a correct check digit, 1 for a wrong one, 2 for bad usage.
            Return If(valid, 0, 1)
        Catch ex As ArgumentException
            Console.WriteLine("CLABE {0}: {1}", args(1), ex.Message)
            Return 1
        End Try
    End Function

End Module
