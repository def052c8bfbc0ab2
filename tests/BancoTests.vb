Imports LORVAVEX.EVRERA.BusinessLayer

''' <summary>
''' Covers CLS_Banco's CLABE check-digit validation and its card-number masking.
''' </summary>
Public Class BancoTests

    <Fact>
    Public Sub ValidClabesPassTheCheckDigit()
        Dim banco As New CLS_Banco()
        Assert.True(banco.EsDigitoVerificadorClabeCorrecto("032180000118359719".ToCharArray()))
        Assert.True(banco.EsDigitoVerificadorClabeCorrecto("002010077777777771".ToCharArray()))
        ' Same number as the valid one above except for its last digit, the check digit, so it
        ' must fail.
        Assert.False(banco.EsDigitoVerificadorClabeCorrecto("002010077777777772".ToCharArray()))
        ' A ten-digit input is refused with ArgumentException instead of being checked.
        Assert.Throws(Of ArgumentException)(Function() banco.EsDigitoVerificadorClabeCorrecto("0321800001".ToCharArray()))
    End Sub

    <Fact>
    Public Sub CardNumbersKeepOnlyTheLastFourDigits()
        Dim banco As New CLS_Banco()
        ' Sixteen digits give twelve asterisks plus the last four. A three-character input comes
        ' back unchanged, and Nothing stays Nothing.
        Assert.Equal("************3456", banco.HideCreditCardDigits("1234567890123456"))
        Assert.Equal("123", banco.HideCreditCardDigits("123"))
        Assert.Null(banco.HideCreditCardDigits(Nothing))
    End Sub

End Class
