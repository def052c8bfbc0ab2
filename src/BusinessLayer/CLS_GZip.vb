' Wraps GZipStream to compress and decompress whole byte arrays, UTF-8 strings and files. The
' string methods delegate to the byte-array pair. Each operation runs in memory or
' stream-to-stream, and Using blocks close every stream it opens.
Imports System
Imports System.IO
Imports System.IO.Compression
Imports System.Text

Namespace BusinessLayer
    Public Class CLS_GZip
#Region "GZipStream in Put and Get ByteArray"
        Public Shared Function CompressBytes(ByVal bytes() As Byte) As Byte()
            Using msi = New MemoryStream(bytes)
                Using mso = New MemoryStream()
                    ' The GZipStream must be disposed before mso.ToArray is read, because disposal
                    ' writes the final compressed block and footer; reading inside this block
                    ' would return truncated data.
                    Using gs = New GZipStream(mso, CompressionMode.Compress)
                        msi.CopyTo(gs)
                    End Using

                    Return mso.ToArray()
                End Using
            End Using
        End Function

        Public Shared Function DecompressBytes(ByVal bytes As Byte()) As Byte()
            Using msi = New MemoryStream(bytes)
                Using mso = New MemoryStream()
                    Using gs = New GZipStream(msi, CompressionMode.Decompress)
                        ' Input that is not gzip data makes the read throw InvalidDataException,
                        ' which is not caught here.
                        gs.CopyTo(mso)
                    End Using

                    Return mso.ToArray()
                End Using
            End Using
        End Function
#End Region

#Region "Use Encoding"
        ''' <summary>
        ''' UTF-8 is used on both sides, so CompressString and DecompressString pair with each
        ''' other.
        ''' </summary>
        Public Shared Function CompressString(ByVal content As String) As Byte()
            Return CompressBytes(Encoding.UTF8.GetBytes(content))
        End Function

        Public Shared Function DecompressString(ByVal bytes As Byte()) As String
            Return Encoding.UTF8.GetString(DecompressBytes(bytes))
        End Function
#End Region

#Region "GZipStream in Put and Get File Info"
        Public Shared Sub CompressFile(ByVal file_to_compress As FileInfo)
            Using original_file = file_to_compress.OpenRead()
                ' Writes beside the source as its full name plus ".gz"; File.Create overwrites an
                ' existing file of that name.
                Using compressed_file = File.Create(file_to_compress.FullName + ".gz")
                    Using Compress = New GZipStream(compressed_file, CompressionMode.Compress)
                        original_file.CopyTo(Compress)
                    End Using
                End Using
            End Using
        End Sub

        Public Shared Sub DecompressFile(ByVal file_to_decompress As FileInfo)
            Using original_file_decompressed = file_to_decompress.OpenRead()
                Dim CurrentFile = file_to_decompress.FullName
                ' Strips only the last extension, so "report.txt.gz" becomes "report.txt".
                Dim NewFileName = CurrentFile.Remove(CurrentFile.Length - file_to_decompress.Extension.Length)
                Using decompressed_file = File.Create(NewFileName)
                    Using Decompress = New GZipStream(original_file_decompressed, CompressionMode.Decompress)
                        Decompress.CopyTo(decompressed_file)
                    End Using
                End Using
            End Using
        End Sub
#End Region
    End Class
End Namespace
