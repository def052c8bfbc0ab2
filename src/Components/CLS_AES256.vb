Imports System.IO
Imports System.Security.Cryptography

Namespace Components
''' <summary>
'''   This class provides the functionality to encrypt and decrypt 
'''   text with AES-256.
'''
'''   AES - Advanced Encryption Standard.
''' </summary>
Public Class CLS_AES256

    ''' <summary>Encrypts given plain text using AES-256.</summary>
    ''' <param name="plain_text">String to encrypt.</param>
    ''' <returns>The text in encrypted form.</returns>
    Public Shared Function Encrypt(plain_text As String, key As String, iv As String) As String
        Dim encrypted As String

        Try
            ' An empty string is rejected the same way as Nothing, but the outer Catch rewraps it,
            ' so callers get a plain Exception rather than ArgumentNullException.
            If (plain_text Is Nothing) OrElse (plain_text.Length <= 0) Then
                Throw New ArgumentNullException(am.gs(1897499512))
            End If

            If (key Is Nothing) OrElse (key.Length <= 0) Then
                Throw New ArgumentNullException(am.gs(1897499493))
            End If

            If (iv Is Nothing) OrElse (iv.Length <= 0) Then
                Throw New ArgumentNullException(am.gs(1897499502))
            End If

            Dim encryptedBytes() As Byte

            Using aes_ As Aes = Aes.Create()
                ' SHA-256 always yields 32 bytes, giving a 256-bit AES key for a key string of any
                ' length.
                aes_.Key = SHA256.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(key))
                ' MD5 always yields 16 bytes, exactly the AES block size an IV needs; Decrypt must
                ' receive the same key and iv strings to rebuild both values.
                aes_.IV = MD5.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(iv))

                Dim encryptor As ICryptoTransform = aes_.CreateEncryptor(aes_.Key, aes_.IV)

                Using cipher_stream_ As New MemoryStream()
                    Using crypto_stream_ As New CryptoStream(cipher_stream_, encryptor, CryptoStreamMode.Write)
                        ' StreamWriter encodes as UTF-8 by default, and disposing it closes the
                        ' crypto stream, which writes the final padded block, so ToArray must run
                        ' after this block.
                        Using writer_ As New StreamWriter(crypto_stream_)
                            writer_.Write(plain_text)
                        End Using

                        ' For "hello", 5 UTF-8 bytes are padded to one 16-byte block, which
                        ' becomes 24 Base64 characters.
                        encryptedBytes = cipher_stream_.ToArray()
                    End Using
                End Using
            End Using

            ' Convert to base64.
            encrypted = Convert.ToBase64String(encryptedBytes)
        Catch ex As Exception
            Throw New Exception(String.Format(am.gs(1897499434), ex.Message))
        End Try

        Return encrypted
    End Function
    ''' <summary>Decrypts given cipher text using AES-256.</summary>
    ''' <param name="cipher_text">String to decrypt.</param>
    ''' <returns>The text in decrypted form.</returns>
    Public Shared Function Decrypt(cipher_text As String, key As String, iv As String) As String
        Dim decrypted As String

        Try
            If (cipher_text Is Nothing) OrElse (cipher_text.Length <= 0) Then
                Throw New ArgumentNullException(am.gs(1897499547))
            End If

            If (key Is Nothing) OrElse (key.Length <= 0) Then
                Throw New ArgumentNullException(am.gs(1897499524))
            End If

            If (iv Is Nothing) OrElse (iv.Length <= 0) Then
                Throw New ArgumentNullException(am.gs(1897499569))
            End If

            ' This assignment means the variable holds a value on every path that reaches the
            ' Return.
            decrypted = Nothing

            Using aes_ As Aes = Aes.Create()
                aes_.Key = SHA256.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(key))
                aes_.IV = MD5.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(iv))

                Dim decryptor As ICryptoTransform = aes_.CreateDecryptor(aes_.Key, aes_.IV)

                ' FromBase64String throws FormatException on malformed input, and the outer Catch
                ' wraps it.
                Using cipher_stream_ As New System.IO.MemoryStream(System.Convert.FromBase64String(cipher_text))
                    Using crypto_stream_ As New CryptoStream(cipher_stream_, decryptor, CryptoStreamMode.Read)
                        Using reader_ As New StreamReader(crypto_stream_)
                            ' ReadToEnd drains the decrypted stream after the padding is removed
                            ' and decodes it as UTF-8, matching what Encrypt's StreamWriter wrote.
                            decrypted = reader_.ReadToEnd()
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Throw New Exception(String.Format(am.gs(1897499578), ex.Message))
        End Try

        Return decrypted
    End Function


End Class
End Namespace
