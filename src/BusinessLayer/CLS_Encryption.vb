' Exposes shared string-to-string encryption and decryption in two pairs: an older pair that calls
' CLS_Rijndael with a fixed passphrase, salt, iteration count, vector and key size, and a newer
' pair that calls CLS_AES256 with a fixed key and secret.
Imports LORVAVEX.EVRERA.Components
Namespace BusinessLayer
Public Class CLS_Encryption
    <Obsolete("Esta función se encuentra obsoleta. Utilice en su lugar la función [AES256_Encrypt]")> Public Shared Function Encrypt(ByVal Datos As String) As String
        Try
            Return CLS_Rijndael.Encrypt(Datos, "<PASSPHRASE>", "<SALT>", Text.Encoding.UTF8.GetString(New Byte() {83, 72, 65, 49}), 2, "<INIT_VECTOR>", 256)
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
    <Obsolete("Esta función se encuentra obsoleta. Utilice en su lugar la función [AES256_Decrypt]")> Public Shared Function Decrypt(ByVal DatosEncriptados As String) As String
        Try
            Return CLS_Rijndael.Decrypt(DatosEncriptados, "<PASSPHRASE>", "<SALT>", Text.Encoding.UTF8.GetString(New Byte() {83, 72, 65, 49}), 2, "<INIT_VECTOR>", 256)
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' There is no Try here, so failures inside CLS_AES256 reach the caller.
    ''' </summary>
    Public Shared Function AES256_Encrypt(ByVal plain_text As String) As String
        Return CLS_AES256.Encrypt(plain_text, "<AES256_KEY>", "<AES256_SECRET>")
    End Function
    Public Shared Function AES256_Decrypt(ByVal cipher_text As String) As String
        Return CLS_AES256.Decrypt(cipher_text, "<AES256_KEY>", "<AES256_SECRET>")
    End Function
End Class
End Namespace
