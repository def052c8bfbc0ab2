Imports LORVAVEX.EVRERA.BusinessLayer

Public Class BancoTests

    <Fact>
    Public Sub ValidClabesPassTheCheckDigit()
        Dim banco As New CLS_Banco()
        Assert.True(banco.EsDigitoVerificadorClabeCorrecto("032180000118359719".ToCharArray()))
        Assert.True(banco.EsDigitoVerificadorClabeCorrecto("002010077777777771".ToCharArray()))
        Assert.False(banco.EsDigitoVerificadorClabeCorrecto("002010077777777772".ToCharArray()))
    End Sub

End Class
