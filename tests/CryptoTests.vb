Imports LORVAVEX.EVRERA.BusinessLayer
Imports LORVAVEX.EVRERA.Components

Public Class CryptoTests

    <Fact>
    Public Sub Aes256RoundTripsWithTheCallersKey()
        Dim secret = CLS_AES256.Encrypt("Factura 123 ñ", "clave", "vector")
        Assert.NotEqual("Factura 123 ñ", secret)
        Assert.NotEqual(secret, CLS_AES256.Encrypt("Factura 123 ñ", "otra", "vector"))
        Assert.Equal("Factura 123 ñ", CLS_AES256.Decrypt(secret, "clave", "vector"))
        ' Assert.Throws demands exactly System.Exception, so decrypting with the wrong key
        ' surfaces as a plain Exception, not as a cryptographic subtype.
        Assert.Throws(Of Exception)(Function() CLS_AES256.Decrypt(secret, "otra", "vector"))
        ' Empty text, a missing vector and an empty key are all refused with that same plain
        ' Exception.
        Assert.Throws(Of Exception)(Function() CLS_AES256.Encrypt("", "clave", "vector"))
        Assert.Throws(Of Exception)(Function() CLS_AES256.Encrypt("x", "clave", Nothing))
        Assert.Throws(Of Exception)(Function() CLS_AES256.Decrypt(secret, "", "vector"))
    End Sub

    <Fact>
    Public Sub EncryptionRoundTripsBothWays()
        ' These variants take no key from the caller, yet they still round-trip.
        Dim aes = CLS_Encryption.AES256_Encrypt("usuario@empresa")
        Assert.Equal("usuario@empresa", CLS_Encryption.AES256_Decrypt(aes))
        Dim legacy = CLS_Encryption.Encrypt("usuario@empresa")
        Assert.NotEqual("", legacy)
        Assert.NotEqual(aes, legacy)
        Assert.Equal("usuario@empresa", CLS_Encryption.Decrypt(legacy))
        ' Text that is not base64 decrypts to an empty string instead of throwing.
        Assert.Equal("", CLS_Encryption.Decrypt("no es base64"))
    End Sub

End Class
