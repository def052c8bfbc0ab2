Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Imports LORVAVEX.EVRERA.BusinessLayer


Namespace Components
''' <summary>
''' Because of the Obsolete attribute, every reference to CLS_AES raises a build warning with the
''' given message, but its members can still be called.
''' </summary>
<Obsolete("Esta clase se encuentra obsoleta")>
Public Class CLS_AES
    ' --- Params --- '
    ' Do not change the following parameters to ensure compatibility with other encryption implementations.
    Private Shared iv() As Byte = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16}
    ''' <summary>
    ''' Encrypt applies this 128-bit block size, which is 16 bytes and matches the 16-byte iv;
    ''' Decrypt leaves BlockSize at the Aes default, so both sides must keep 128.
    ''' </summary>
    Private Shared blockSize As Int32 = 128
    ''' <summary>
    ''' This is evaluated once, when the class is first used; if AES256_Decrypt throws, type
    ''' initialization fails and every later call into CLS_AES raises TypeInitializationException.
    ''' </summary>
    Private Shared passPhrase As String = EVRERA.BusinessLayer.CLS_Encryption.AES256_Decrypt(am.gs(1897499405))

    ''' <summary>Encrypts given plain text.</summary>
    ''' <param name="TextToEncrypt">String to encrypt.</param>
    ''' <returns>The text in encrypted form.</returns>
    Public Shared Function Encrypt(TextToEncrypt As String) As String
        Dim algorithm As SymmetricAlgorithm
        Dim outputStream As System.IO.MemoryStream
        Dim encryptStream As CryptoStream
        Dim plainBytes As Byte()
        Dim cipherText As String

        Try
            ' Encoding.Unicode is UTF-16, two bytes per character, so "abc" becomes 6 bytes;
            ' Decrypt decodes with the same encoding.
            plainBytes = System.Text.Encoding.Unicode.GetBytes(TextToEncrypt)
            algorithm = System.Security.Cryptography.Aes.Create()
            Dim hasher As HashAlgorithm = MD5.Create()
            algorithm.BlockSize = blockSize
            ' The MD5 hash is always 16 bytes, so the cipher runs with a 128-bit key; Decrypt
            ' derives the key the same way, so both work only while passPhrase is unchanged.
            algorithm.Key = hasher.ComputeHash(System.Text.Encoding.Unicode.GetBytes(passPhrase))
            algorithm.IV = iv
            outputStream = New System.IO.MemoryStream

            Using outputStream
                encryptStream = New CryptoStream(outputStream, algorithm.CreateEncryptor(), CryptoStreamMode.Write)
                ' Disposing encryptStream writes the final padded block, so the 6 bytes of "abc"
                ' become one 16-byte block; ToArray is called only after that and still works on
                ' the closed MemoryStream.
                Using encryptStream
                    encryptStream.Write(plainBytes, 0, plainBytes.Length)
                End Using

                cipherText = Convert.ToBase64String(outputStream.ToArray())
            End Using
        Catch ex As Exception
            ' Only the message text of the original exception is kept; its type, inner exception
            ' and stack trace are lost.
            Throw New Exception(Format(am.gs(1897499434), ex.Message))
        End Try

        Return cipherText
    End Function

    ''' <summary>Decrypts given cipher text.</summary>
    ''' <param name="TextToDecrypt">String to decrypt.</param>
    ''' <returns>The text in decrypted form.</returns>
    Public Shared Function Decrypt(TextToDecrypt As String) As String
        Dim algorithm As SymmetricAlgorithm
        Dim plainBytes() As Byte
        Dim cipherBytes() As Byte
        Dim inputStream As IO.MemoryStream
        Dim decryptStream As CryptoStream
        Dim plainText As String

        Try
            cipherBytes = Convert.FromBase64String(TextToDecrypt)

            algorithm = System.Security.Cryptography.Aes.Create()
            Dim hasher As HashAlgorithm = MD5.Create()
            algorithm.Key = hasher.ComputeHash(System.Text.Encoding.Unicode.GetBytes(passPhrase))
            algorithm.IV = iv

            inputStream = New System.IO.MemoryStream(cipherBytes)
            Using inputStream
                decryptStream = New CryptoStream(inputStream, algorithm.CreateDecryptor(), CryptoStreamMode.Read)
                Using decryptStream

                    ' The cipher length is never smaller than the plaintext because padding only
                    ' adds bytes, so the buffer fits the whole result and its unused tail stays
                    ' zero.
                    ReDim plainBytes(0 To (cipherBytes.Length - 1))

                    ' The byte count returned by Read is ignored; with "abc" the 16-byte buffer
                    ' holds 6 decrypted bytes followed by 10 zero bytes, which the next step
                    ' strips as text.
                    Call decryptStream.Read(plainBytes, 0, plainBytes.Length)

                    ' Remove all the unwanted NULL characters '

                    plainText = System.Text.Encoding.Unicode.GetString(plainBytes).Replace(am.gs(1897499487), String.Empty)
                End Using
            End Using
        Catch ex As Exception
            ' Bad Base64, a wrong key or damaged data all end up here as a plain Exception
            ' carrying only the message.
            Throw New Exception(Format(am.gs(1897499463), ex.Message))
        End Try

        Return plainText
    End Function
End Class
End Namespace
