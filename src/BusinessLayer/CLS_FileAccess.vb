Imports System
Imports System.IO

Namespace BusinessLayer
    ''' <summary>
    ''' Local file helpers. Most of them print failures to the console and rethrow.
    ''' </summary>
    Public Class CLS_FileAccess
        ''' <summary>
        ''' Método utilizado para escribir a un archivo, utiliza FileStream. En caso de una factura electrónica
        ''' se utiliza para el archivo XML, la firma deberá ser otro.
        ''' </summary>
        ''' <param name="FileFullName">Incluye el path absoluto del archivo, más el archivo</param>
        ''' <param name="Data">Cadena a guardar en el archivo</param>
        Public Shared Function WriteFile(ByVal FileFullName As String, ByVal Data() As Byte) As Boolean
            ' Makes up to three attempts with a 1-second pause between them, so a persistent
            ' failure surfaces after about 2 seconds. A blank path or null/empty Data is also
            ' retried three times before failing. The function returns True on success and never
            ' returns False.
            Try
                'Se define un for para hacer los reintentos, si uno termina sin error es 
                'suficiente, si queda cerrado el for, la captura sale fuera de la función
                'con New System.IO.IOException.Message
                For i As Integer = 0 To 2
                    Try
                        If (FileFullName IsNot Nothing AndAlso FileFullName.Trim() <> String.Empty) AndAlso (Data IsNot Nothing AndAlso Data.Length > 0) Then
                            ' FileMode.Create overwrites an existing file from the start.
                            Dim FS As New FileStream(FileFullName, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                            FS.Write(Data, 0, Data.Length)
                            FS.Close()

                            Return True
                        Else
                            Throw New Exception("No existe el path o la información a escribir es nula o en blanco")
                        End If
                    Catch ex As Exception
                        ' Una vez en el tercer intento, se retorna un error controlado por
                        ' el namespace System.IO, en caso contrario se espera un poco antes
                        ' de volver a reintentar
                        If i < 2 Then
                            System.Threading.Thread.Sleep(1000)
                        Else
                            ' Throw ex restarts the stack trace at this line. The outer Catch then
                            ' logs the message and rethrows the same exception.
                            Throw ex
                        End If

                    End Try
                Next

            Catch ex As Exception
                Console.WriteLine(String.Format("Error escribiendo archivo: {0}", ex.Message))
                Throw ex
            End Try
        End Function

        Public Shared Function GetStreamAsByteArray(stream As System.IO.Stream) As Byte()

            ' The stream must be seekable, since Length is read. Convert.ToInt32 throws
            ' OverflowException above Int32.MaxValue.
            Dim streamLength As Int32 = Convert.ToInt32(stream.Length)
            ' A length of N gives upper bound N-1, which is N bytes. An empty stream gives an
            ' empty array.
            Dim fileData As Byte() = New Byte(streamLength - 1) {}

            ' Read the file into a byte array
            stream.Read(fileData, 0, streamLength)
            ' The stream belongs to the caller but is closed here, so it cannot be used
            ' afterwards.
            stream.Close()

            Return fileData
        End Function

        ''' <summary>
        ''' Método utilizado para escribir a un archivo. En caso de una factura electrónica
        ''' se utiliza para el archivo XML, la firma deberá ser otro.
        ''' </summary>
        ''' <param name="FileName">Incluye el path absoluto del archivo, más el archivo</param>
        ''' <param name="TextContent">Cadena a guardar en el archivo</param>
        Public Shared Function WriteTextFile(ByVal FileName As String, ByVal TextContent As String) As Boolean
            ' Same three-attempt, 1-second retry as WriteFile. StreamWriter(path) replaces any
            ' existing file and writes UTF-8 without a byte order mark.
            Try
                'Se define un for para hacer los reintentos, si uno termina sin error es 
                'suficiente, si queda cerrado el for, la captura sale fuera de la función
                'con New System.IO.IOException.Message
                For i As Integer = 0 To 2
                    Try
                        Dim StreamWriter As New StreamWriter(FileName)
                        Using StreamWriter
                            StreamWriter.Write(TextContent)
                        End Using

                        Return True
                    Catch ex As Exception
                        ' Una vez en el tercer intento, se retorna un error controlado por
                        ' el namespace System.IO, en caso contrario se espera un poco antes
                        ' de volver a reintentar
                        If i < 2 Then
                            System.Threading.Thread.Sleep(1000)
                        Else
                            Throw ex
                        End If

                    End Try
                Next

            Catch ex As Exception
                ' The placeholders are in swapped order: {1} is the file name and {0} is the
                ' message.
                Dim msgError As String = String.Format("Error escribiendo archivo '{1}' : {0}", ex.Message, FileName)
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try
        End Function

        ''' <summary>
        ''' Función utilizada para obtener el contenido de un archivo
        ''' </summary>
        ''' <returns></returns>
        Public Shared Function ReadTextFile(FileName As String) As String
            ' A missing file or empty name is retried three times, about 2 seconds in all, before
            ' failing. StreamReader picks the encoding from a byte order mark and otherwise uses
            ' UTF-8.
            Dim ResultString As String = Nothing
            Try
                'Se define un for para hacer los reintentos, si uno termina sin error es 
                'suficiente, si queda cerrado el for, la captura sale fuera de la función
                'con New System.IO.IOException.Message
                For i As Integer = 0 To 2
                    Try
                        If Not String.IsNullOrEmpty(FileName) AndAlso File.Exists(FileName) Then
                            Using StreamReader As New StreamReader(FileName)
                                ResultString = StreamReader.ReadToEnd()
                            End Using

                            Return ResultString
                        Else
                            Throw New Exception("No existe el path o la información a escribir es nula o en blanco")
                        End If
                    Catch ex As Exception
                        ' Una vez en el tercer intento, se retorna un error controlado por
                        ' el namespace System.IO, en caso contrario se espera un poco antes 
                        ' de volver a reintentar
                        If i < 2 Then
                            System.Threading.Thread.Sleep(1000)
                        Else
                            Throw ex
                        End If

                    End Try
                Next

            Catch ex As Exception
                Dim msgError As String = String.Format("Error obteniendo archivo: {0}", ex.Message)
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try

            Return ResultString
        End Function

        ''' <summary>
        ''' Función utilizada para obtener el contenido de un archivo
        ''' </summary>
        ''' <param name="FileName">El archivo a leer</param>
        ''' <returns></returns>
        Public Shared Function GetFileAsByteArray(ByVal FileName As String) As Byte()
            ' FileShare.Read lets other readers open the file at the same time but keeps writers
            ' out while it is being read.
            Try
                Dim Result() As Byte = Nothing

                Using fs As New System.IO.FileStream(FileName,
                                                     System.IO.FileMode.Open,
                                                     System.IO.FileAccess.Read,
                                                     System.IO.FileShare.Read)

                    ' ReDim takes the upper bound, so a file of N bytes gets an N-byte array. A
                    ' 0-byte file gives an empty array.
                    ReDim Result(fs.Length - 1)
                    fs.Read(Result, 0, Result.Length)
                    fs.Close()
                End Using

                Return Result
            Catch ex As Exception
                Dim msgError As String = String.Format("Error obteniendo archivo: {0}", ex.Message)
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try
        End Function


#Region "Funcionalidad para el manejo de archivos en directorios"
        ''' <summary>
        ''' Utilizado para mover un archivo de un directorio a otro
        ''' </summary>
        ''' <param name="FilePath">Nombre completo del archivo incluyendo el path completo</param>
        ''' <param name="TargetDirectory">Directorio de destino</param>
        ''' <returns></returns>
        Public Shared Function MoveToDirectory(ByVal FilePath As String, ByVal TargetDirectory As String) As Boolean
            ' Returns False when TargetDirectory is empty or the source file does not exist.
            ' Otherwise it creates the target folder if needed, replaces any file of the same name
            ' there, and returns True.
            Try
                Dim Results As Boolean

                If Not String.IsNullOrEmpty(TargetDirectory) AndAlso File.Exists(FilePath) Then
                    Dim FileInfo As New FileInfo(FilePath)

                    'Creación del directorio si éste no existe
                    If Not Directory.Exists(TargetDirectory) Then
                        Directory.CreateDirectory(TargetDirectory)
                    End If

                    ' Se copia el archivo al nuevo directorio y se elimina del original
                    Dim FullDest As String = Path.Combine(TargetDirectory, FileInfo.Name)

                    ' The full paths are compared, ignoring case where file names do (Windows). When
                    ' they name the same file, it stays where it is and the result is still True.
                    If String.Compare(Path.GetFullPath(FilePath), Path.GetFullPath(FullDest), Path.DirectorySeparatorChar = "\"c) <> 0 Then
                        If File.Exists(FullDest) Then
                            ' On .NET Framework File.Move throws if the destination exists, so the
                            ' old copy is removed first.
                            File.Delete(FullDest)
                        End If

                        ' Se mueve el archivo a su nueva ubicación
                        File.Move(FilePath, FullDest)
                    End If

                    Results = True
                End If

                Return Results

            Catch ex As Exception
                Dim msgError As String = String.Format("Error moviendo archivo: {0}", ex.Message)
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try
        End Function

        ''' <summary>
        ''' Utilizado para mover un archivo de un directorio a otro
        ''' </summary>
        ''' <param name="FilePath">Nombre completo del archivo incluyendo el path completo</param>
        ''' <param name="TargetDirectory">Directorio de destino</param>
        ''' <param name="TargetName">Nombre del archivo de destino</param>
        ''' <returns></returns>
        Public Shared Function MoveToDirectory(ByVal FilePath As String, ByVal TargetDirectory As String, ByVal TargetName As String) As Boolean
            ' Same as the overload above, but the file takes TargetName in the target folder
            ' instead of keeping its own name.
            Try
                Dim Results As Boolean

                If Not String.IsNullOrEmpty(TargetDirectory) AndAlso File.Exists(FilePath) Then
                    Dim FileInfo As New FileInfo(FilePath)

                    'Creación del directorio si éste no existe
                    If Not Directory.Exists(TargetDirectory) Then
                        Directory.CreateDirectory(TargetDirectory)
                    End If

                    ' Se copia el archivo al nuevo directorio y se elimina del original
                    Dim FullDest As String = Path.Combine(TargetDirectory, TargetName)

                    If String.Compare(Path.GetFullPath(FilePath), Path.GetFullPath(FullDest), Path.DirectorySeparatorChar = "\"c) <> 0 Then
                        If File.Exists(FullDest) Then
                            File.Delete(FullDest)
                        End If

                        ' Se mueve el archivo a su nueva ubicación
                        File.Move(FilePath, FullDest)
                    End If

                    Results = True
                End If

                Return Results

            Catch ex As Exception
                Dim msgError As String = String.Format("Error moviendo archivo: {0}", ex.Message)
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try
        End Function

#End Region

    End Class

End Namespace
