Imports System
Imports System.IO
Imports System.Net


Namespace BusinessLayer
    ''' <summary>
    ''' Every method opens its own FtpWebRequest with a NetworkCredential built from UName and PWD.
    ''' On failure the message is printed to the console and a new plain Exception carrying only
    ''' that message is thrown.
    ''' </summary>
    Public Class CLS_FTP

        ''' <summary>
        ''' This sub Is used to delete a file from the specified FTP filepath
        ''' </summary>
        ''' <param name="CompleteFTPPath">Contains the complete filepath to delete</param>
        ''' <param name="UName">FTP Username</param>
        ''' <param name="PWD">FTP Password</param>
        ''' <remarks>Requires System.Net And System.IO to be imported</remarks>
        Public Shared Sub DeleteFile(ByVal CompleteFTPPath As String, Optional ByVal UName As String = "", Optional ByVal PWD As String = "")
            Try
                ' CompleteFTPPath must be an absolute ftp URI. Otherwise New Uri throws, and the
                ' caller gets it as the wrapped "Error eliminando archivo" exception.
                Dim request As FtpWebRequest = DirectCast(FtpWebRequest.Create(New Uri(CompleteFTPPath)), FtpWebRequest)
                request.Credentials = New NetworkCredential(UName, PWD)
                request.Method = WebRequestMethods.Ftp.DeleteFile
                request.UsePassive = False

                Dim response As FtpWebResponse = DirectCast(request.GetResponse(), FtpWebResponse)
                response.Close()
            Catch ex As Exception
                Dim msgError As String = String.Format("Error eliminando archivo: {0}", ex.Message)
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try


        End Sub

        ''' <summary>
        ''' Asks the server for the file's timestamp. Any failure gives False and nothing is thrown,
        ''' whether the file is missing, the login is refused, the network is down or the URI is
        ''' malformed.
        ''' </summary>
        Public Shared Function FileExist(ByVal FtpFilePath As String, Optional ByVal UName As String = "", Optional ByVal PWD As String = "") As Boolean
            Try
                Dim Req As FtpWebRequest = DirectCast(FtpWebRequest.Create(New Uri(FtpFilePath)), FtpWebRequest)
                Req.Credentials = New NetworkCredential(UName, PWD)
                Req.Method = WebRequestMethods.Ftp.GetDateTimestamp
                Req.UsePassive = False

                Dim Resp As FtpWebResponse = DirectCast(Req.GetResponse(), FtpWebResponse)
                Resp.Close()

                Return True
            Catch ex As Exception
                Return False
            End Try


        End Function

        ''' <summary>
        ''' This Is used to check whether a certain folder exists or Not on the FTP server
        ''' </summary>
        ''' <param name="dir"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function FolderExist(ByVal dir As String, Optional ByVal UName As String = "", Optional ByVal PWD As String = "") As Boolean
            ' Only a failed server reply gives False here. An error while building the request,
            ' such as a malformed URI, is rethrown.
            Dim Result As Boolean = False
            Try
                ' The folder is listed (MDTM, the timestamp, is for files), so a file gives False.
                Dim request As FtpWebRequest = DirectCast(FtpWebRequest.Create(New Uri(dir.TrimEnd("/"c) & "/")), FtpWebRequest)
                request.Credentials = New NetworkCredential(UName, PWD)
                request.Method = WebRequestMethods.Ftp.ListDirectory

                request.UseBinary = True
                request.UsePassive = False

                Dim response As FtpWebResponse = Nothing
                Try
                    response = DirectCast(request.GetResponse(), FtpWebResponse)
                    response.Close()
                    Result = True
                Catch responseEx As Exception
                    If response IsNot Nothing Then
                        response.Close()
                    End If
                    Result = False
                End Try
            Catch ex As Exception
                Dim msgError As String = "Error verificando directorio: " + ex.Message
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try

            Return Result

        End Function

        ' ''' <summary>
        ' ''' This sub Is used to create a directory on a FTP server
        ' ''' </summary>
        ' ''' <param name="Folder">The UNC path of the folder to be created</param>
        ' ''' <remarks></remarks>
        Public Shared Sub CreateFolder(ByVal Folder As String, Optional ByVal UName As String = "", Optional ByVal PWD As String = "")

            Try
                ' The existence check lets an already present folder pass without error.
                ' CreateFolderFast skips this check and throws whenever the server refuses
                ' MakeDirectory.
                If Not FolderExist(Folder, UName, PWD) Then
                    Dim request As FtpWebRequest = DirectCast(FtpWebRequest.Create(New Uri(Folder)), FtpWebRequest)
                    request.Credentials = New NetworkCredential(UName, PWD)
                    request.Method = WebRequestMethods.Ftp.MakeDirectory

                    Dim response As FtpWebResponse = DirectCast(request.GetResponse(), FtpWebResponse)
                    response.Close()
                End If
            Catch ex As Exception
                Dim msgError As String = "Creando directorio: " + ex.Message
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try

        End Sub

        Public Shared Sub CreateFolderFast(ByVal Folder As String, Optional ByVal UName As String = "", Optional ByVal PWD As String = "")

            Try
                ' There is no existence check and UsePassive is left at its default, unlike the
                ' calls that set active mode.
                Dim request As FtpWebRequest = DirectCast(FtpWebRequest.Create(New Uri(Folder)), FtpWebRequest)
                request.Credentials = New NetworkCredential(UName, PWD)
                request.Method = WebRequestMethods.Ftp.MakeDirectory

                Dim response As FtpWebResponse = DirectCast(request.GetResponse(), FtpWebResponse)
                response.Close()

            Catch ex As Exception
                Dim msgError As String = "Creando directorio: " + ex.Message
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try

        End Sub

        ''' <summary>
        ''' This function uploads a file to the FTP Server, if a file with the same name already exists a numbered name is used
        ''' </summary>
        ''' <param name="FTPPath">The FTP folder path where the file should be stored</param>
        ''' <param name="FileName">The file name to use on the FTP server</param>
        ''' <param name="CompleteLocalPath">The complete local path Of the file including the file name which should be uploaded to the FTP server</param>
        ''' <returns>Returns the file name under which the file was stored</returns>
        Public Shared Function UploadFileUsingFTP(ByVal FTPPath As String, ByVal FileName As String, ByVal CompleteLocalPath As String, Optional ByVal UName As String = "", Optional ByVal PWD As String = "") As String
            Dim Extension As String = Nothing
            Try
                Dim File As New FileInfo(CompleteLocalPath)

                ' The extension starts at the first dot, so "factura.v2.xml" gives Extension
                ' ".v2.xml" and FileName "factura". A name with no dot makes IndexOf return -1,
                ' and Substring throws.
                Extension = FileName.Substring(FileName.IndexOf("."))
                FileName = FileName.Remove(FileName.IndexOf("."))

                ' FTPPath is joined by plain concatenation, so it must end with "/". If
                ' "factura.xml" exists, "factura (1).xml", "factura (2).xml" and so on are tried
                ' until one is free. Because FileExist returns False on any error, an unreachable
                ' server makes the first name look free.
                If FileExist(FTPPath + FileName + Extension, UName, PWD) Then
                    Dim Version As Integer = 1
                    Dim NumberedName As String = String.Format("{0} ({1})", FileName, Version)

                    While FileExist(FTPPath + NumberedName + Extension, UName, PWD)
                        Version += 1
                        NumberedName = String.Format("{0} ({1})", FileName, Version)

                    End While

                    FileName = NumberedName
                End If


                Dim request As FtpWebRequest = DirectCast(FtpWebRequest.Create(New Uri(FTPPath + FileName + Extension)), FtpWebRequest)
                request.Credentials = New NetworkCredential(UName, PWD)
                request.KeepAlive = False
                request.UsePassive = False

                request.Method = WebRequestMethods.Ftp.UploadFile

                request.UseBinary = True
                ' The server is told the exact byte count of the local file before the stream is
                ' opened.
                request.ContentLength = File.Length

                Dim fs As FileStream = File.OpenRead()
                ' A VB array bound is the upper index, so this allocates 2049 bytes. Each read
                ' fills at most 2048 of them.
                Dim buffer As Byte() = New Byte(2048) {}
                Dim readLength As Integer = 0


                Dim strm As Stream = request.GetRequestStream()

                readLength = fs.Read(buffer, 0, 2048)

                ' Read returns 0 only at the end of the local file, so every chunk is forwarded as
                ' it is read.
                While readLength <> 0
                    strm.Write(buffer, 0, readLength)
                    readLength = fs.Read(buffer, 0, 2048)
                End While

                fs.Close()
                strm.Close()

                ' Returns only the name actually used on the server, for example "factura
                ' (2).xml", without FTPPath.
                UploadFileUsingFTP = FileName + Extension
            Catch ex As Exception
                Dim msgError As String = "Error carga archivo: " + ex.Message
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try


        End Function

        ''' <summary>
        ''' Uploads to FTPPath + TargetFile under that exact name with no numbering, so an existing
        ''' remote file is overwritten.
        ''' </summary>
        Public Shared Function UploadFileUsingFTPToTargetFile(ByVal FTPPath As String, ByVal CompleteLocalPath As String, ByVal TargetFile As String, Optional ByVal UName As String = "", Optional ByVal PWD As String = "") As String

            Try
                Dim File As New FileInfo(CompleteLocalPath)

                Dim request As FtpWebRequest = DirectCast(FtpWebRequest.Create(New Uri(FTPPath + TargetFile)), FtpWebRequest)
                request.Credentials = New NetworkCredential(UName, PWD)
                request.KeepAlive = False
                request.UsePassive = False

                request.Method = WebRequestMethods.Ftp.UploadFile

                request.UseBinary = True
                request.ContentLength = File.Length

                Dim fs As FileStream = File.OpenRead()
                Dim buffer As Byte() = New Byte(2048) {}
                Dim readLength As Integer = 0


                Dim strm As Stream = request.GetRequestStream()

                readLength = fs.Read(buffer, 0, 2048)

                While readLength <> 0
                    strm.Write(buffer, 0, readLength)
                    readLength = fs.Read(buffer, 0, 2048)
                End While

                fs.Close()
                strm.Close()

                ' The returned value is the local file's name, not TargetFile.
                UploadFileUsingFTPToTargetFile = File.Name
            Catch ex As Exception
                Dim msgError As String = "Error carga archivo: " + ex.Message
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try

            ' Reached only after a successful upload, since the Catch always throws.
            Return UploadFileUsingFTPToTargetFile
        End Function

        '''' <summary>
        '''' This sub is used to replace a existing file on the FTP server, the file is uploaded over the existing one without deleting it first
        '''' </summary>
        '''' <param name="CompleteFTPPath">Complete FTP Path where the file should be stored</param>
        '''' <param name="CompleteLocalPath">Complete local path of the file</param>
        '''' <remarks></remarks>
        Public Shared Sub ReplaceUploadFileUsingFTP(ByVal CompleteFTPPath As String, ByVal CompleteLocalPath As String, Optional ByVal UName As String = "", Optional ByVal PWD As String = "")

            ' Writes straight to CompleteFTPPath with no existence check. Whatever is already
            ' there is overwritten.
            Try
                Dim File As New FileInfo(CompleteLocalPath)

                Dim request As FtpWebRequest = DirectCast(FtpWebRequest.Create(New Uri(CompleteFTPPath)), FtpWebRequest)
                request.Credentials = New NetworkCredential(UName, PWD)
                request.KeepAlive = False
                request.UsePassive = False
                request.Method = WebRequestMethods.Ftp.UploadFile
                request.UseBinary = True
                request.ContentLength = File.Length

                Dim fs As FileStream = File.OpenRead()
                Dim buffer As Byte() = New Byte(2048) {}
                Dim readLength As Integer = 0

                Dim strm As Stream = request.GetRequestStream()

                readLength = fs.Read(buffer, 0, 2048)

                While readLength <> 0
                    strm.Write(buffer, 0, readLength)
                    readLength = fs.Read(buffer, 0, 2048)
                End While

                fs.Close()
                strm.Close()
            Catch ex As Exception
                Dim msgError As String = "Creando directorio: " + ex.Message
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try
        End Sub

        ' ''' <summary>
        ' ''' This sub Is used to catch a file and store it on the local pc
        ' ''' </summary>
        ' ''' <param name="CompleteFTPPath">The complete FTP Path to the file you want to download</param>
        ' ''' <param name="CompleteLocalPath">The complete local path where you want to download the file</param>
        ' ''' <remarks></remarks>
        Public Shared Sub DownLoadFile(ByVal CompleteFTPPath As String, ByVal CompleteLocalPath As String, Optional ByVal UName As String = "", Optional ByVal PWD As String = "")

            Try
                Dim request As FtpWebRequest = DirectCast(FtpWebRequest.Create(New Uri(CompleteFTPPath)), FtpWebRequest)
                request.Credentials = New NetworkCredential(UName, PWD)
                request.Method = WebRequestMethods.Ftp.DownloadFile
                request.KeepAlive = False
                request.UseBinary = True

                Dim response As FtpWebResponse = DirectCast(request.GetResponse(), FtpWebResponse)
                Dim responseStream As Stream = response.GetResponseStream()
                ' FileMode.Create creates the local file or truncates an existing one before the
                ' first byte arrives.
                Dim localFileStream As New FileStream(CompleteLocalPath, FileMode.Create)
                Dim buffer As Byte() = New Byte(2047) {}
                ' Starting at 1 makes the loop run at least once. The last pass reads 0 bytes and
                ' writes nothing.
                Dim readLength As Integer = 1

                While readLength <> 0
                    readLength = responseStream.Read(buffer, 0, buffer.Length)
                    ' Only the bytes actually read are written, so a short final block does not
                    ' pad the file.
                    localFileStream.Write(buffer, 0, readLength)
                End While

                responseStream.Close()
                localFileStream.Flush()
                localFileStream.Close()
                responseStream.Close()
                response.Close()
            Catch ex As Exception
                Dim msgError As String = "Error descargando archivo: " + ex.Message
                Console.WriteLine(msgError)
                Throw New Exception(msgError)
            End Try
        End Sub

    End Class

End Namespace
