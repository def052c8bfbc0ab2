Option Strict On
Option Explicit On
Option Infer On

Namespace BusinessLayer
Public Class CLS_Banco

#Region "Validar formatos de cuentas bancarias"

    ''' <summary>
    ''' Valida el digito verificador de la cuenta clabe
    ''' </summary>
    ''' <param name="CuentaClabe"></param>
    ''' <returns>
    ''' True: Cuenta clabe es valida
    ''' False: Cuenta clabe invalida
    ''' </returns>
    Public Function EsDigitoVerificadorClabeCorrecto(CuentaClabe As Char()) As Boolean
        ' Accepts exactly 18 characters. The 18th is the check digit and the first 17 feed the
        ' calculation.
        If CuentaClabe Is Nothing OrElse CuentaClabe.Length <> 18 Then Throw New ArgumentException(String.Format("La cuenta clabe especificada debe contener 18 caracteres Cuenta:{0}", If(CuentaClabe Is Nothing, String.Empty, New String(CuentaClabe))))
        Return Val(CuentaClabe(17)) = DigitoVerificadorClabeRGSP(CuentaClabe)
    End Function

    ''' <summary>
    ''' Reglas para validar la cuenta clabe
    ''' </summary>
    ''' <param name="CuentaClabe"></param>
    ''' <returns></returns>
    Public Function DigitoVerificadorClabeRGSP(CuentaClabe As Char()) As Integer
        If CuentaClabe Is Nothing OrElse CuentaClabe.Length <> 18 Then Throw New ArgumentException(String.Format("La cuenta clabe especificada debe contener 18 caracteres Cuenta:{0}", If(CuentaClabe Is Nothing, String.Empty, New String(CuentaClabe))))
        Dim PonderadoElement As Char() = "371371371371371371".ToCharArray
        Dim LastDigitsMultiplication As Char() = New Char(17) {}
        For i As Integer = 0 To 16
            ' Weights repeat 3, 7, 1 by position. Val gives 0 for a non-digit character, so such a
            ' character adds nothing to the sum.
            Dim DigitMultiplication As Integer = Val(CuentaClabe(i)) * Val(PonderadoElement(i))
            ' Only the last digit of each product is kept. For example, 9 × 7 = 63 keeps 3.
            LastDigitsMultiplication(i) = CChar(Microsoft.VisualBasic.Right(DigitMultiplication.ToString, 1))
        Next
        Dim Sum As Integer = 0
        For i As Integer = 0 To 16
            Sum += CInt(Val(LastDigitsMultiplication(i)))
        Next
        ' The check digit is (10 - Sum Mod 10) Mod 10, always between 0 and 9.
        Return (10 - Sum Mod 10) Mod 10
    End Function

    ''' <summary>
    ''' Oculta todos los carácteres de una tarjeta de crédito menos los últimos 4 dígitos
    ''' </summary>
    ''' <param name="CreditCardNumber"></param>
    ''' <returns></returns>
    Public Function HideCreditCardDigits(CreditCardNumber As String) As String
        HideCreditCardDigits = CreditCardNumber
        ' Null or empty input, or input shorter than 4 characters, is returned unchanged.
        If Not String.IsNullOrEmpty(CreditCardNumber) AndAlso CreditCardNumber.Length >= 4 Then
            ' Length is kept: a 16-digit number ending in 3456 becomes twelve asterisks followed
            ' by 3456.
            HideCreditCardDigits = CreditCardNumber.Substring(CreditCardNumber.Length - 4).PadLeft(CreditCardNumber.Length, "*"c)
        End If
    End Function

#End Region

End Class
End Namespace
