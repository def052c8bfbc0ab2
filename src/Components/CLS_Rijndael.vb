Imports System.IO
Imports System.Security.Cryptography

Namespace Components
''' <summary>
'''   Rijndael (CBC) encryption of UTF-8 text to Base64 and back, with the key derived from a pass
'''   phrase and a salt (PasswordDeriveBytes with the named hash and iteration count). The init
'''   vector text is hashed with MD5, as CLS_AES256 does, so that any text gives a 16-byte IV.
''' </summary>
Public Class CLS_Rijndael

    Public Shared Function Encrypt(plainText As String, passPhrase As String, saltValue As String, hashAlgorithm As String,
                                   passwordIterations As Integer, initVector As String, keySize As Integer) As String
        Using encryptor As ICryptoTransform = CreateCipher(passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize).CreateEncryptor()
            Dim plainBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(plainText)
            Return Convert.ToBase64String(encryptor.TransformFinalBlock(plainBytes, 0, plainBytes.Length))
        End Using
    End Function

    Public Shared Function Decrypt(cipherText As String, passPhrase As String, saltValue As String, hashAlgorithm As String,
                                   passwordIterations As Integer, initVector As String, keySize As Integer) As String
        Using decryptor As ICryptoTransform = CreateCipher(passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize).CreateDecryptor()
            Dim cipherBytes As Byte() = Convert.FromBase64String(cipherText)
            Return System.Text.Encoding.UTF8.GetString(decryptor.TransformFinalBlock(cipherBytes, 0, cipherBytes.Length))
        End Using
    End Function

    Private Shared Function CreateCipher(passPhrase As String, saltValue As String, hashAlgorithm As String,
                                         passwordIterations As Integer, initVector As String, keySize As Integer) As RijndaelManaged
        Dim password As New PasswordDeriveBytes(passPhrase, System.Text.Encoding.UTF8.GetBytes(saltValue), hashAlgorithm, passwordIterations)
        Dim cipher As New RijndaelManaged()
        cipher.Mode = CipherMode.CBC
        cipher.Key = password.GetBytes(keySize \ 8)
        cipher.IV = MD5.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(initVector))
        Return cipher
    End Function

End Class
End Namespace
