Imports System.IO
Imports Ionic.Zip

Namespace BusinessLayer
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Encapsula funcionalidades de compresión de archivos del lado del servidor
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Class CLS_Zip

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Comprime un archivo xml utilizando la librería dotNetZip
        ''' </summary>
        ''' <param name="SourceFileName">Ruta al archivo que se quiere comprimir.</param>
        ''' <param name="TargetZipFile">Ruta al archivo zip con el resultado.</param>
        ''' <returns>Un valor boleano indicando el resultado de la compresión</returns>
        ''' -----------------------------------------------------------------------------
        Public Shared Function CompressFile(ByVal SourceFileName As String, ByVal TargetZipFile As String) As Boolean
            Using zip As New Ionic.Zip.ZipFile()

                With zip
                    ' The entry is named with SourceFileName exactly as passed, so any directory
                    ' part is carried into the archive. The whole file is read into memory first.
                    .AddEntry(SourceFileName, CLS_FileAccess.GetFileAsByteArray(SourceFileName))

                    .Save(TargetZipFile)
                End With
            End Using

            ' Always True. Any failure propagates as an exception instead.
            Return True
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Comprime un archivo xml utilizando la librería dotNetZip
        ''' </summary>
        ''' <param name="SourceFileName">Ruta al archivo que se quiere comprimir.</param>
        ''' <param name="Content">Contenido del archivo a comprimir </param>
        ''' <param name="TargetZipFile">Ruta al archivo zip con el resultado.</param>
        ''' <returns>Un valor boleano indicando el resultado de la compresión</returns>
        ''' -----------------------------------------------------------------------------
        Public Shared Function CompressFile(ByVal SourceFileName As String, ByVal Content As String, ByVal TargetZipFile As String) As Boolean
            Using zip As New Ionic.Zip.ZipFile()

                With zip
                    ' Content is stored as UTF-8. SourceFileName only names the entry and need not
                    ' exist on disk.
                    .AddEntry(SourceFileName, Content, System.Text.Encoding.UTF8)

                    .Save(TargetZipFile)
                End With
            End Using

            Return True
        End Function

        Public Shared Function CompressFileByPath(ByVal SourceFileName As String, ByVal ContentPath As String, ByVal TargetZipFile As String) As Boolean
            Using zip As New Ionic.Zip.ZipFile()

                With zip
                    ' ReadAllText honours a byte order mark and otherwise assumes UTF-8. The text
                    ' is then stored as UTF-8 under the name SourceFileName, which is not read.
                    .AddEntry(SourceFileName, IO.File.ReadAllText(ContentPath), System.Text.Encoding.UTF8)

                    .Save(TargetZipFile)
                End With
            End Using

            Return True
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Descomprime un archivo xml
        ''' </summary>
        ''' <param name="SourceZipFile">Ruta al archivo que se quiere descomprimir.</param>
        ''' <param name="TargetXMLFile">Ruta del archvio xml resultante.</param>
        ''' <returns>Un string con el path del archivo resultante</returns>
        ''' -----------------------------------------------------------------------------
        Public Shared Function DecompressFile(ByVal SourceZipFile As String, ByVal TargetXMLFile As String) As String
            Using zip As ZipFile = ZipFile.Read(SourceZipFile)
                ' Only the first entry is extracted and the rest are ignored. An empty archive
                ' extracts nothing but still returns TargetXMLFile.
                For Each e As ZipEntry In zip
                    Using target As FileStream = File.Create(TargetXMLFile)
                        e.Extract(target)
                    End Using
                    Exit For
                Next
            End Using

            Return TargetXMLFile
        End Function
    End Class
End Namespace
