Imports LORVAVEX.EVRERA.BusinessLayer

' CLS_FTP against Debian's FTP server (pyftpdlib), started by run.sh on 127.0.0.1 with one user
' whose root folder the tests also read on disk.
Public Class FtpTests
    ''' <summary>
    ''' Tests add a folder name and a slash to this base to address a remote folder. If the port
    ''' variable is unset, VB's &amp; treats Nothing as empty and the URL has no port.
    ''' </summary>
    Private Shared ReadOnly Url As String = "ftp://127.0.0.1:" & Environment.GetEnvironmentVariable("LORVAVEX_FTP_PORT") & "/"
    ''' <summary>
    ''' This is the server's folder on local disk. Tests create folders and check uploaded files
    ''' here rather than over FTP, so it must be the same folder the server serves.
    ''' </summary>
    Private Shared ReadOnly Root As String = Environment.GetEnvironmentVariable("LORVAVEX_FTP_ROOT")
    Private Shared ReadOnly User As String = Environment.GetEnvironmentVariable("LORVAVEX_FTP_USER")
    Private Shared ReadOnly Pass As String = Environment.GetEnvironmentVariable("LORVAVEX_FTP_PASS")

    ' A new folder on the server (made on disk) and a local file with the given text.
    Private Shared Function Setup(text As String, ByRef folder As String) As String
        ' Each test gets its own folder, "t" plus eight hex digits of a new GUID. Upload numbering
        ' therefore always starts from an empty folder and tests never see each other's files.
        folder = "t" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Directory.CreateDirectory(Path.Combine(Root, folder))
        ' The local file goes to LORVAVEX_TEST_WORK when that is set, otherwise to the system temp
        ' folder. Its name reuses the unique folder name.
        Dim local = Path.Combine(If(Environment.GetEnvironmentVariable("LORVAVEX_TEST_WORK"), Path.GetTempPath()), folder & ".xml")
        File.WriteAllText(local, text)
        Return local
    End Function

    <Fact>
    Public Sub UploadNumbersTakenNamesAndDownloadGivesTheFileBack()
        Dim folder As String = Nothing
        Dim local = Setup("<factura total=""10""/>", folder)
        ' The same target name is uploaded three times. The test expects the first upload to keep
        ' the name and later ones to get " (1)" and " (2)" inserted before the first dot, so
        ' "factura.v2.xml" becomes "factura (1).v2.xml". Each call returns the name it actually
        ' used.
        Assert.Equal("factura.v2.xml", CLS_FTP.UploadFileUsingFTP(Url & folder & "/", "factura.v2.xml", local, User, Pass))
        Assert.Equal("factura (1).v2.xml", CLS_FTP.UploadFileUsingFTP(Url & folder & "/", "factura.v2.xml", local, User, Pass))
        Assert.Equal("factura (2).v2.xml", CLS_FTP.UploadFileUsingFTP(Url & folder & "/", "factura.v2.xml", local, User, Pass))
        Assert.Equal("<factura total=""10""/>", File.ReadAllText(Path.Combine(Root, folder, "factura (1).v2.xml")))

        Dim back = local & ".back"
        ' This downloads the third copy. Comparing bytes with the source shows the round trip
        ' keeps the content exactly.
        CLS_FTP.DownLoadFile(Url & folder & "/factura (2).v2.xml", back, User, Pass)
        Assert.Equal(File.ReadAllBytes(local), File.ReadAllBytes(back))
        ' Failures come back as exceptions whose messages start with a fixed prefix. A target name
        ' with no dot ("sinpunto") is expected to fail on upload.
        Assert.StartsWith("Error descargando archivo: ", Assert.ThrowsAny(Of Exception)(Sub() CLS_FTP.DownLoadFile(Url & folder & "/no.xml", back, User, Pass)).Message)
        Assert.StartsWith("Error carga archivo: ", Assert.ThrowsAny(Of Exception)(Function() CLS_FTP.UploadFileUsingFTP(Url & folder & "/", "sinpunto", local, User, Pass)).Message)
    End Sub

    <Fact>
    Public Sub ExistenceChecksAndFolderCreation()
        Dim folder As String = Nothing
        Dim local = Setup("x", folder)
        ' This overload takes the local path before the target name, the reverse of
        ' UploadFileUsingFTP.
        CLS_FTP.UploadFileUsingFTPToTargetFile(Url & folder & "/", local, "a.xml", User, Pass)
        Assert.True(CLS_FTP.FileExist(Url & folder & "/a.xml", User, Pass))
        Assert.False(CLS_FTP.FileExist(Url & folder & "/b.xml", User, Pass))
        ' A wrong password gives False rather than an exception, so a False result cannot tell a
        ' missing file from a refused login.
        Assert.False(CLS_FTP.FileExist(Url & folder & "/a.xml", User, "mala"))
        Assert.True(CLS_FTP.FolderExist(Url & folder, User, Pass))
        Assert.False(CLS_FTP.FolderExist(Url & folder & "/a.xml", User, Pass))
        Assert.False(CLS_FTP.FolderExist(Url & folder & "/nueva", User, Pass))

        ' Creating the same folder twice must not throw, whereas CreateFolderFast on an existing
        ' folder throws below.
        CLS_FTP.CreateFolder(Url & folder & "/nueva", User, Pass)
        CLS_FTP.CreateFolder(Url & folder & "/nueva", User, Pass)
        CLS_FTP.CreateFolderFast(Url & folder & "/rapida", User, Pass)
        Assert.True(Directory.Exists(Path.Combine(Root, folder, "nueva")) And Directory.Exists(Path.Combine(Root, folder, "rapida")))
        Assert.StartsWith("Creando directorio: ", Assert.ThrowsAny(Of Exception)(Sub() CLS_FTP.CreateFolderFast(Url & folder & "/rapida", User, Pass)).Message)
        ' A string that is not a URI makes FolderExist throw with its own prefix instead of
        ' returning False.
        Assert.StartsWith("Error verificando directorio: ", Assert.ThrowsAny(Of Exception)(Function() CLS_FTP.FolderExist("no es una uri", User, Pass)).Message)
    End Sub

    <Fact>
    Public Sub ReplaceOverwritesAndDeleteRemoves()
        Dim folder As String = Nothing
        Dim local = Setup("primero", folder)
        Dim remote = Url & folder & "/r.txt"
        ' The value returned here is expected to be the local file's name, not the remote target
        ' name.
        Assert.Equal(Path.GetFileName(local), CLS_FTP.UploadFileUsingFTPToTargetFile(Url & folder & "/", local, "r.txt", User, Pass))
        File.WriteAllText(local, "segundo")
        ' Replacing overwrites the given remote path instead of numbering a new name, as the
        ' on-disk text shows.
        CLS_FTP.ReplaceUploadFileUsingFTP(remote, local, User, Pass)
        Assert.Equal("segundo", File.ReadAllText(Path.Combine(Root, folder, "r.txt")))

        CLS_FTP.DeleteFile(remote, User, Pass)
        Assert.False(File.Exists(Path.Combine(Root, folder, "r.txt")))
        ' A second delete of the same path fails, since the file is already gone.
        Assert.StartsWith("Error eliminando archivo: ", Assert.ThrowsAny(Of Exception)(Sub() CLS_FTP.DeleteFile(remote, User, Pass)).Message)
    End Sub
End Class
