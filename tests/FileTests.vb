Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Xml
Imports LORVAVEX.EVRERA.BusinessLayer

''' <summary>
''' Producto is the two-property type shared by the JSON, XML serializer and entity XML tests.
''' </summary>
Public Class Producto
    Public Property Clave As String
    Public Property Precio As Decimal
End Class

Public Class FileTests

    ''' <summary>
    ''' Shared with EntityTests; each call makes a new GUID-named folder under the environment's
    ''' work directory or the temp path.
    ''' </summary>
    Friend Shared Function NewDir() As String
        Dim root = If(Environment.GetEnvironmentVariable("LORVAVEX_TEST_WORK"), Path.GetTempPath())
        Return Directory.CreateDirectory(Path.Combine(root, "found-" & Guid.NewGuid().ToString("N"))).FullName
    End Function

    <Fact>
    Public Sub FilesAreWrittenReadAndMoved()
        Dim dir = NewDir()
        Dim bin = Path.Combine(dir, "a.bin")
        ' WriteFile and WriteTextFile return True on success; the text round trip keeps the ñ, so
        ' writing and reading agree on the encoding.
        Assert.True(CLS_FileAccess.WriteFile(bin, New Byte() {1, 2, 3}))
        Assert.Equal(New Byte() {1, 2, 3}, CLS_FileAccess.GetFileAsByteArray(bin))
        Assert.Equal(New Byte() {4, 5}, CLS_FileAccess.GetStreamAsByteArray(New MemoryStream(New Byte() {4, 5})))
        Dim txt = Path.Combine(dir, "a.txt")
        Assert.True(CLS_FileAccess.WriteTextFile(txt, "año 1"))
        Assert.Equal("año 1", CLS_FileAccess.ReadTextFile(txt))
        ' MoveToDirectory creates the missing folder sub and moves the file there under its own
        ' name.
        Assert.True(CLS_FileAccess.MoveToDirectory(txt, Path.Combine(dir, "sub")))
        Assert.True(File.Exists(Path.Combine(dir, "sub", "a.txt")) And Not File.Exists(txt))
        File.WriteAllText(Path.Combine(dir, "b.txt"), "viejo")
        ' A third argument gives the file a new name in the target, and the existing b.txt is
        ' replaced rather than making the move fail.
        Assert.True(CLS_FileAccess.MoveToDirectory(Path.Combine(dir, "sub", "a.txt"), dir, "b.txt"))
        Assert.Equal("año 1", File.ReadAllText(Path.Combine(dir, "b.txt")))
        ' sub\.. resolves to dir itself, so the file is moved onto its own path and the call still
        ' returns True; the next call does the same with dir\. and an explicit name.
        Assert.True(CLS_FileAccess.MoveToDirectory(Path.Combine(dir, "b.txt"), Path.Combine(dir, "sub", "..")))
        Assert.True(CLS_FileAccess.MoveToDirectory(Path.Combine(dir, "b.txt"), Path.Combine(dir, "."), "b.txt"))
        Assert.Equal("año 1", File.ReadAllText(Path.Combine(dir, "b.txt")))
    End Sub

    <Fact>
    Public Sub FileErrorsAreReported()
        Dim dir = NewDir()
        Dim missing = Path.Combine(dir, "no.txt")
        ' A missing source makes MoveToDirectory return False, while both readers throw a plain
        ' Exception, the exact type Assert.Throws requires.
        Assert.False(CLS_FileAccess.MoveToDirectory(missing, dir))
        Assert.Throws(Of Exception)(Function() CLS_FileAccess.ReadTextFile(missing))
        Assert.Throws(Of Exception)(Function() CLS_FileAccess.GetFileAsByteArray(missing))
    End Sub

    <Fact>
    Public Sub GZipRoundTripsBytesStringsAndFiles()
        ' 1000 identical characters compress well, so the packed form must be shorter.
        Dim data = System.Text.Encoding.UTF8.GetBytes(New String("x"c, 1000))
        Dim packed = CLS_GZip.CompressBytes(data)
        Assert.True(packed.Length < data.Length)
        Assert.Equal(data, CLS_GZip.DecompressBytes(packed))
        Assert.Equal("canción", CLS_GZip.DecompressString(CLS_GZip.CompressString("canción")))
        Dim file = Path.Combine(NewDir(), "data.txt")
        IO.File.WriteAllText(file, "contenido")
        ' CompressFile writes data.txt.gz beside the source; deleting the source proves
        ' DecompressFile rebuilds data.txt from the .gz name.
        CLS_GZip.CompressFile(New FileInfo(file))
        IO.File.Delete(file)
        CLS_GZip.DecompressFile(New FileInfo(file & ".gz"))
        Assert.Equal("contenido", IO.File.ReadAllText(file))
    End Sub

    <Fact>
    Public Sub ImagesBecomeBytesAndShrink()
        Dim bytes As Byte()
        Using bmp As New Bitmap(40, 20)
            bytes = CLS_Image.ConvertImageToByteArray(bmp, ImageFormat.Png)
        End Using
        ' The PNG bytes decode back to the same 40 by 20 size, and Nothing gives Nothing rather
        ' than an exception.
        Assert.Equal(New Size(40, 20), CLS_Image.GetImageFromByteArray(bytes).Size)
        Assert.Null(CLS_Image.GetImageFromByteArray(Nothing))
        Dim dir = NewDir()
        Dim source = Path.Combine(dir, "alto.png")
        Using bmp As New Bitmap(600, 1200)
            bmp.Save(source, ImageFormat.Png)
        End Using
        Dim target = Path.Combine(dir, "chico.jpg")
        ' ShrinkImage fits the image inside 200 wide by 300 high keeping its ratio: for 600 by
        ' 1200 the height limits, 1200 / 300 = 4, giving 150 by 300, and the .jpg target holds
        ' JPEG data.
        Assert.True(CLS_Image.ShrinkImage(source, target, 200, 300))
        Using img = Image.FromFile(target)
            Assert.Equal(New Size(150, 300), img.Size)
            Assert.Equal(ImageFormat.Jpeg.Guid, img.RawFormat.Guid)
        End Using
        ' A maximum height of 0 makes the bitmap overload throw a plain Exception.
        Assert.Throws(Of Exception)(Function() CLS_Image.ShrinkImage(New Bitmap(60, 120), target, 200, 0))
    End Sub

    <Fact>
    Public Sub LandscapeImagesShrinkToTheDesiredWidth()
        Dim target = Path.Combine(NewDir(), "ancho.jpg")
        ' Here the width limits: 1200 / 300 = 4, so the height becomes 600 / 4 = 150.
        Assert.True(CLS_Image.ShrinkImage(New Bitmap(1200, 600), target, 300, 300))
        Using img = Image.FromFile(target)
            Assert.Equal(New Size(300, 150), img.Size)
        End Using
    End Sub

    <Fact>
    Public Sub JsonRoundTrips()
        Dim json = CLS_Json.SerializeObject(New Producto With {.Clave = "A1", .Precio = 12.5D})
        ' Properties appear in declaration order without spaces, and the decimal is a bare number.
        Assert.Equal("{""Clave"":""A1"",""Precio"":12.5}", json)
        Dim back = CType(CLS_Json.DeserializeObject(json, GetType(Producto)), Producto)
        Assert.Equal("A1", back.Clave)
        Assert.Equal(12.5D, back.Precio)
        ' A non-numeric string for a decimal property fails; ThrowsAny accepts any exception type.
        Assert.ThrowsAny(Of Exception)(Function() CLS_Json.DeserializeObject("{""Precio"":""abc""}", GetType(Producto)))
    End Sub

    <Fact>
    Public Sub XmlIsWrittenReadAndSerialized()
        Dim file = Path.Combine(NewDir(), "doc.xml")
        ' The escaped < must survive writing and reading; the read text is matched with Contains
        ' rather than compared whole.
        Assert.True(CLS_Xml.WriteXMLString(file, "  <doc Ver=""2""><item code=""x1"">a &lt; b</item></doc>"))
        Dim read = CLS_Xml.GetXMLString(file)
        Assert.Contains("<item code=""x1"">a &lt; b</item>", read)
        ' The byte overload returns the document text exactly.
        Assert.Equal("<a/>", CLS_Xml.GetXMLString(System.Text.Encoding.UTF8.GetBytes("<a/>")))
        Dim doc As New XmlDocument()
        doc.LoadXml(read)
        Dim xml As New CLS_Xml()
        ' Asking for ver finds the attribute written as Ver, so the name match ignores case.
        Assert.Equal("2", xml.GetDocumentAttribute(doc, "ver").Value)
        Assert.Equal("x1", xml.GetAttributeFromNode(doc, "item", "code"))
        ' An absent element yields an empty string, not Nothing.
        Assert.Equal("", xml.GetAttributeFromNode(doc, "otro", "code"))
        ' XMLScape escapes <, > and the double quote; the next test covers the ampersand.
        Assert.Equal("&lt;a b=&quot;c&quot;&gt;", CLS_Xml.XMLScape("<a b=""c"">"))
        Dim serialized = CLS_Xml.SerializeObjectIntoXml(New Producto With {.Clave = "B2", .Precio = 3D})
        Dim back = CType(CLS_Xml.DeserializeXmlIntoObject(serialized, GetType(Producto)), Producto)
        Assert.Equal("B2", back.Clave)
        Assert.Equal(3D, back.Precio)
    End Sub

    <Fact>
    Public Sub XmlEscapeEscapesTheAmpersand()
        Assert.Equal("A &amp; B &lt;c&gt;", CLS_Xml.XMLScape("A & B <c>"))
    End Sub

    <Fact>
    Public Sub XmlErrorsAreReported()
        Dim err As String = Nothing
        ' When the file is missing the result is Nothing and the ByRef argument receives the
        ' message.
        Assert.Null(CLS_Xml.GetXMLString(Path.Combine(NewDir(), "no.xml"), err))
        Assert.Equal("El archivo no existe o fue eliminado.", err)
        ' Malformed XML makes the write throw instead of returning False.
        Assert.Throws(Of Exception)(Function() CLS_Xml.WriteXMLString(Path.Combine(NewDir(), "x.xml"), "<a>"))
        ' A root element not matching the type throws, while blank input gives Nothing.
        Assert.Throws(Of Exception)(Function() CLS_Xml.DeserializeXmlIntoObject("<Otro/>", GetType(Producto)))
        Assert.Null(CLS_Xml.DeserializeXmlIntoObject(" ", GetType(Producto)))
        ' A Nothing document raises ArgumentException specifically.
        Assert.Throws(Of ArgumentException)(Function() New CLS_Xml().GetDocumentAttribute(Nothing, "a"))
    End Sub

    <Fact>
    Public Sub ZipRoundTrips()
        Dim dir = NewDir()
        Dim source = Path.Combine(dir, "factura.xml")
        File.WriteAllText(source, "<factura/>")
        Dim zip = Path.Combine(dir, "factura.zip")
        Assert.True(CLS_Zip.CompressFile(source, zip))
        Dim target = Path.Combine(dir, "salida.xml")
        ' DecompressFile returns the path it wrote.
        Assert.Equal(target, CLS_Zip.DecompressFile(zip, target))
        Assert.Equal("<factura/>", File.ReadAllText(target))
        ' This overload zips the string as an entry named nota.txt; decompressing writes the
        ' entry's content to target whatever the entry is called.
        Assert.True(CLS_Zip.CompressFile("nota.txt", "hola ñ", zip))
        CLS_Zip.DecompressFile(zip, target)
        Assert.Equal("hola ñ", File.ReadAllText(target))
        ' CompressFileByPath stores the source file under the entry name copia.xml.
        Assert.True(CLS_Zip.CompressFileByPath("copia.xml", source, zip))
        CLS_Zip.DecompressFile(zip, target)
        Assert.Equal("<factura/>", File.ReadAllText(target))
    End Sub

    <Fact>
    Public Sub DailyLogFileGetsEachMessage()
        Dim dir = Path.Combine(NewDir(), "Bitacora")
        CLS_EventLog.AppendToLogFile("primero", dir)
        CLS_EventLog.AppendToLogFile("segundo", dir)
        ' AppendToLogFile creates the folder and names the file after the folder's last part plus
        ' today's yyyyMMdd, appending one line per message that ends with " -> " and the message.
        Dim lines = File.ReadAllLines(Path.Combine(dir, "Bitacora" & Date.Now.ToString("yyyyMMdd") & ".txt"))
        Assert.Equal(2, lines.Length)
        Assert.EndsWith(" -> segundo", lines(1))
        Dim current = Environment.CurrentDirectory
        Try
            ' Without a folder the log goes to Log\Log plus the date under the current directory,
            ' so the test points that directory at its temporary folder and restores it in
            ' Finally.
            Environment.CurrentDirectory = Path.GetDirectoryName(dir)
            CLS_EventLog.AppendToLogFile("tercero")
            Assert.Contains(" -> tercero", File.ReadAllText(Path.Combine("Log", "Log" & Date.Now.ToString("yyyyMMdd") & ".txt")))
        Finally
            Environment.CurrentDirectory = current
        End Try
    End Sub

    <Fact>
    Public Sub WriteToEventLogLeavesAnEntry()
        Dim message = "entrada " & Guid.NewGuid().ToString("N")
        ' The GUID in the message lets Single find exactly this entry, whose source and entry type
        ' must match what was passed.
        Assert.True(CLS_EventLog.WriteToEventLog(message, "LorvavexTests", EventLogEntryType.Warning))
        Using log As New EventLog("Application")
            Dim entry = log.Entries.Cast(Of EventLogEntry)().Single(Function(e) e.Message = message)
            Assert.Equal("LorvavexTests", entry.Source)
            Assert.Equal(EventLogEntryType.Warning, entry.EntryType)
        End Using
    End Sub

End Class
