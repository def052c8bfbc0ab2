Imports System.Collections.Specialized
Imports System.Text
Imports LORVAVEX.EVRERA.BusinessLayer
Imports LORVAVEX.EVRERA.EntityObjects

' E-mail through Debian's SMTP sink (aiosmtpd keeping a maildir), the SendGrid stand-in's local
' API and the Outlook stand-in's outbox, all started by run.sh. CLS_Email's routed sends read the
' route from [GLOBAL], which cannot initialise, so they fall back to SMTP with the caller's server.
Public Class MailTests
    ''' <summary>
    ''' Every send in this class goes to this port on 127.0.0.1. The port is read once, when the
    ''' class is first used.
    ''' </summary>
    Private Shared ReadOnly Port As Integer = CInt(Environment.GetEnvironmentVariable("LORVAVEX_SMTP_PORT"))

    Private Shared Function Dir(name As String) As String
        ' Each call creates a fresh folder named with a full GUID and returns its full path, so
        ' attachments of different tests never share a folder.
        Return Directory.CreateDirectory(Path.Combine(If(Environment.GetEnvironmentVariable("LORVAVEX_TEST_WORK"), Path.GetTempPath()), "mail-" & name & "-" & Guid.NewGuid().ToString("N"))).FullName
    End Function

    ' A file of that name and text in a new folder, to attach.
    Private Shared Function NewAttachment(folder As String, fileName As String, text As String) As String
        ' The file name is kept exactly, because tests look for it in the sent message.
        Dim fullName = Path.Combine(Dir(folder), fileName)
        File.WriteAllText(fullName, text)
        Return fullName
    End Function

    ' The messages of the given folder (the sink's maildir or an outbox) whose text holds the tag.
    Private Shared Function Received(folder As String, tag As String) As List(Of String)
        ' This reads every file under the folder, subfolders included, so both new and cur of a
        ' maildir count. It keeps only texts containing the tag; unique tags let Single() and
        ' counts see only this test's messages.
        Return Directory.GetFiles(folder, "*", SearchOption.AllDirectories).Select(Function(f) File.ReadAllText(f)).Where(Function(t) t.Contains(tag)).ToList()
    End Function

    Private Shared Function Maildir(tag As String) As List(Of String)
        Return Received(Environment.GetEnvironmentVariable("LORVAVEX_SMTP_MAILDIR"), tag)
    End Function

    ' The decoded body of the MIME part of the given content type.
    Private Shared Function Part(message As String, contentType As String) As String
        ' Line endings are first turned into LF, so the header/body split only has to look for one
        ' form of blank line. The Content-Type search ignores case and takes the first match;
        ' "text/plain; name=factura.txt" therefore picks the attachment rather than a plain body
        ' part.
        message = message.Replace(vbCrLf, vbLf)
        Dim i = message.IndexOf("Content-Type: " & contentType, StringComparison.OrdinalIgnoreCase)
        Assert.True(i >= 0, contentType & " part missing")
        ' The part's headers run from its Content-Type line to the next blank line. The body
        ' starts two characters after that, past both LFs.
        Dim headEnd = message.IndexOf(vbLf & vbLf, i)
        Dim head = message.Substring(i, headEnd - i)
        Dim body = message.Substring(headEnd + 2)
        ' The body ends at the next line beginning with "--", the MIME boundary. A part with no
        ' boundary after it keeps the rest of the message.
        If body.Contains(vbLf & "--") Then body = body.Substring(0, body.IndexOf(vbLf & "--"))
        ' For a base64 part, line breaks are removed before decoding and the bytes are read as
        ' UTF-8.
        If head.IndexOf("base64", StringComparison.OrdinalIgnoreCase) >= 0 Then Return Encoding.UTF8.GetString(Convert.FromBase64String(body.Replace(vbLf, "")))
        If head.IndexOf("quoted-printable", StringComparison.OrdinalIgnoreCase) >= 0 Then
            ' For quoted-printable, soft line breaks ("=" at line end) are dropped first. Each =XX
            ' then becomes a char whose code is that byte, and the chars are turned back into
            ' bytes and read as UTF-8, so =C3=B3 becomes one accented letter. The pattern matches
            ' upper-case hex only.
            Dim bytes = RegularExpressions.Regex.Replace(body.Replace("=" & vbLf, ""), "=([0-9A-F]{2})", Function(m) ChrW(Convert.ToInt32(m.Groups(1).Value, 16)))
            Return Encoding.UTF8.GetString(bytes.Select(Function(c) CByte(AscW(c))).ToArray())
        End If
        ' Any other transfer encoding is returned as written.
        Return body
    End Function

    <Fact>
    Public Sub SmtpMessageWithCcHtmlAndAttachmentReachesTheSink()
        ' The GUID tag goes into the subject and the attachment text, so Maildir finds only this
        ' message.
        Dim tag = Guid.NewGuid().ToString("N")
        Dim attachment = NewAttachment("att", "factura.txt", "adjunto " & tag)
        ' The To list holds an entry that is not an address, and the attachment list holds a
        ' missing file. The test expects the bad entry to be dropped from To and the message still
        ' sent with the real attachment. The overload used in SmtpSendersRefuseMissingParts throws
        ' IOException for the missing file instead.
        CLS_EmailSMTP_BAL.SendEmailMessage("127.0.0.1", Port, "", "", "ventas@example.com", "Ventas", New List(Of String) From {"ana@example.com", "no es correo", "gil@example.com"},
                                   "Pedido " & tag, "<p>Hola <b>Ana</b></p>", False, True, New List(Of String) From {attachment, "/no/existe.txt"}, False,
                                   New List(Of String) From {"luis@example.com", "eva@example.com"})
        Dim msg = Maildir(tag).Single()
        Assert.Matches("To: .*ana@example.com.*gil@example.com", msg)
        Assert.Matches("Cc: .*luis@example.com.*eva@example.com", msg)
        Assert.Contains("<p>Hola <b>Ana</b></p>", Part(msg, "text/html"))
        Assert.Contains("factura.txt", msg)
        ' The attachment is expected as a text/plain part that carries its file name in the
        ' content type.
        Assert.Equal("adjunto " & tag, Part(msg, "text/plain; name=factura.txt"))
        ' An empty string in the To list is skipped: To is expected to hold only the one real
        ' address.
        CLS_EmailSMTP_BAL.SendEmailMessage("127.0.0.1", Port, "", "", "ventas@example.com", "Ventas", {"", "gil@example.com"}, "Copia " & tag, "T", False, False, Nothing, False, {"luis@example.com"})
        Assert.Contains("To: gil@example.com", Maildir("Copia " & tag).Single())
    End Sub

    <Fact>
    Public Sub MeetingInvitationCarriesTheCalendarRequest()
        Dim tag = Guid.NewGuid().ToString("N")
        ' The start is in UTC, so the calendar stamps are predictable: 10:00 UTC gives T100000Z
        ' and one hour later T110000Z, both with the Z suffix.
        Dim start = New Date(2031, 3, 4, 10, 0, 0, DateTimeKind.Utc)
        ' The attendee is given as "name <address>", and the calendar is expected to split it into
        ' CN and a mailto. The CRLF in the body is expected to appear as a literal \n in
        ' DESCRIPTION.
        CLS_EmailSMTP_BAL.SendNotificationEmail("127.0.0.1", Port, "", "", False, "agenda@example.com", "Ana <ana@example.com>", "Agenda", "Junta " & tag, "Revisión" & vbCrLf & "mensual",
                                        start, start.AddHours(1), "Sala 2")
        Dim msg = Maildir(tag).Single()
        ' REQUEST is expected twice: as a parameter in the MIME header and as the METHOD line
        ' inside the calendar.
        Assert.Contains("method=REQUEST", msg)
        Dim cal = Part(msg, "text/calendar")
        Assert.Contains("METHOD:REQUEST", cal)
        Assert.Contains("DTSTART:20310304T100000Z", cal)
        Assert.Contains("DTEND:20310304T110000Z", cal)
        Assert.Contains("LOCATION: Sala 2", cal)
        Assert.Contains("DESCRIPTION:Revisión\nmensual", cal)
        Assert.Contains("ATTENDEE;CN=""Ana"";RSVP=TRUE:mailto:ana@example.com", cal)
        Assert.Contains("TRIGGER:-PT15M", cal)
    End Sub

    <Fact>
    Public Sub ConfigurationSendMailsEachReceiverAndRefusesAMissingServer()
        Dim tag = Guid.NewGuid().ToString("N")
        Dim info As New CLS_EmailSenderInfo With {.SmtpServer = "127.0.0.1", .SmtpPort = Port, .SmtpLogin = "avisos", .Sender = "avisos@example.com",
            .DisplayName = "Avisos", .Subject = "Aviso " & tag, .Body = "Texto", .HighPriority = True,
            .ReceiverList = New StringCollection From {"ana@example.com", "luis@example.com"}}
        Dim mailer As New CLS_EmailSMTP_BAL()
        Assert.True(New CLS_Email().IsValidForSend(info))
        ' Two receivers give two separate messages, each with its own To, rather than one message
        ' to both.
        mailer.SendEmailMessage(info)
        Dim sent = Maildir(tag)
        Assert.Equal(2, sent.Count)
        Assert.Single(sent, Function(m) m.Contains("To: ana@example.com"))
        ' HighPriority shows up as an X-Priority: 1 header on every copy.
        Assert.All(sent, Sub(m) Assert.Contains("X-Priority: 1", m))

        info.SmtpServer = ""
        Assert.Equal("Must provide a smtp server ipadress or name", Assert.ThrowsAny(Of Exception)(Function() New CLS_Email().IsValidForSend(info)).Message)
        ' Both the validator and the sender reject an empty server with the same text, so the send
        ' validates before trying to connect.
        Assert.Equal("Must provide a smtp server ipadress or name", Assert.ThrowsAny(Of Exception)(Function() mailer.SendEmailMessage(info)).Message)
        ' The server is restored so the empty receiver list is the only fault left.
        info.SmtpServer = "127.0.0.1" : info.ReceiverList = New StringCollection()
        Assert.Equal("Must provide one or more receiver email address", Assert.ThrowsAny(Of Exception)(Function() mailer.IsValidForSend(info)).Message)
    End Sub

    <Fact>
    Public Sub RoutedSendsFallBackToTheCallersSmtpServer()
        Dim tag = Guid.NewGuid().ToString("N")
        Dim attachment = NewAttachment("routed", "nota.txt", "nota " & tag)
        ' Per the class comment, this routed send falls back to SMTP with the caller's server. Two
        ' recipients give two messages, each carrying the attachment.
        CLS_Email.SendEmailMessage("127.0.0.1", Port, "", "", "ventas@example.com", "Ventas", New List(Of String) From {"fer@example.com", "gil@example.com"},
                                   "Lista " & tag, "Hola", False, False, New List(Of String) From {attachment})
        Dim sent = Maildir("Lista " & tag)
        Assert.Equal(2, sent.Count)
        Assert.Single(sent, Function(m) m.Contains("To: gil@example.com"))
        Assert.All(sent, Sub(m) Assert.Equal("nota " & tag, Part(m, "text/plain; name=nota.txt")))

        ' Local time is used here because only the METHOD line is checked.
        CLS_Email.SendNotificationEmail("127.0.0.1", Port, "", "", False, "agenda@example.com", "ana@example.com", "Agenda", "Junta " & tag, "Texto", Now, Now.AddHours(1), "Sala")
        Assert.Contains("METHOD:REQUEST", Part(Maildir("Junta " & tag).Single(), "text/calendar"))
        ' Call is needed because a VB statement cannot begin with New.
        Call New CLS_Email().SendEmailMessage(New CLS_EmailSenderInfo With {.SmtpServer = "127.0.0.1", .SmtpPort = Port, .SmtpLogin = "avisos", .Sender = "avisos@example.com",
            .DisplayName = "Avisos", .Subject = "Aviso " & tag, .Body = "Texto", .ReceiverList = New StringCollection From {"luis@example.com"}})
        Assert.Contains("To: luis@example.com", Maildir("Aviso " & tag).Single())
    End Sub

    <Fact>
    Public Sub SmtpSendersRefuseMissingParts()
        ' The single-receiver overload rejects an empty subject.
        Assert.Equal("Must provide in all parameters", Assert.ThrowsAny(Of Exception)(Function() CLS_EmailSMTP_BAL.SendEmailMessage("127.0.0.1", Port, "", "", "a@example.com", "A", "b@example.com", "", "Texto")).Message)
        Assert.Equal("Invalid Smtp Port 0", Assert.ThrowsAny(Of Exception)(Function() CLS_EmailSMTP_BAL.SendEmailMessage("127.0.0.1", 0, "", "", "a@example.com", "A", {"b@example.com"}, "S", "T", False, False, Nothing, False)).Message)
        Assert.Equal("Invalid/Empty Smtp Server", Assert.ThrowsAny(Of Exception)(Function() CLS_EmailSMTP_BAL.SendEmailMessage("", Port, "", "", "a@example.com", "A", {"b@example.com"}, "S", "T", False, False, Nothing, False, False)).Message)
        ' The only receiver is not an address, so nothing is left after filtering and the general
        ' parameter error is raised.
        Assert.Equal("Must provide in all parameters", Assert.ThrowsAny(Of Exception)(Function() CLS_EmailSMTP_BAL.SendEmailMessage("127.0.0.1", Port, "", "", "a@example.com", "A", New List(Of String) From {"no es correo"}, "S", "T", False, False, Nothing, False, New List(Of String) From {"c@example.com"})).Message)
        ' With this overload a missing attachment surfaces as an IOException; only the exception
        ' type is checked.
        Assert.IsAssignableFrom(Of IO.IOException)(Assert.ThrowsAny(Of Exception)(Function() CLS_EmailSMTP_BAL.SendEmailMessage("127.0.0.1", Port, "", "", "a@example.com", "A", {"b@example.com"}, "S", "T", False, False, {"/no/existe.txt"}, False, False)))
        Dim tag = Guid.NewGuid().ToString("N")
        ' When a bad address is mixed with a good one, the error names the bad entry, yet the good
        ' recipient's message is still delivered.
        Assert.Contains("no es correo", Assert.ThrowsAny(Of Exception)(Function() CLS_EmailSMTP_BAL.SendEmailMessage("127.0.0.1", Port, "", "", "a@example.com", "A", {"no es correo", "b@example.com"}, "Uno " & tag, "T", False, False, Nothing, False)).Message)
        Assert.Contains("To: b@example.com", Maildir(tag).Single())
    End Sub

    <Fact>
    Public Sub EmailAddressesAreValidated()
        ' Accepted forms include a semicolon-separated list with spaces and a trailing separator.
        ' Rejected are a list with any invalid entry, a local part starting with a digit, and a
        ' domain without a dot. Nothing throws NullReferenceException rather than returning False.
        Assert.True(CLS_Email.IsValidEmailAddress("ana.lopez@correo.example.com"))
        Assert.True(CLS_Email.IsValidEmailAddress("ana@example.com; luis_2@example.mx ;"))
        Assert.False(CLS_Email.IsValidEmailAddress("ana@example.com;luis@"))
        Assert.False(CLS_Email.IsValidEmailAddress("1ana@example.com"))
        Assert.False(CLS_Email.IsValidEmailAddress("ana@example"))
        Assert.Throws(Of NullReferenceException)(Function() CLS_Email.IsValidEmailAddress(Nothing))
    End Sub

    <Fact>
    Public Sub SendGridMailReachesTheApi()
        Dim tag = Guid.NewGuid().ToString("N")
        Dim attachment = NewAttachment("sg", "lista.csv", "a,b")
        ' Sended reports the outcome, and Message is printed by the assertion when sending failed.
        Dim result = New CLS_EmailSendGrid_BAL("clave-de-prueba", "avisos@example.com").SendMail("avisos@example.com", "Avisos", {"ana@example.com"}, "Aviso " & tag, "<i>hola</i>",
                                                                                                True, True, {attachment}, True, {"luis@example.com"})
        Assert.True(result.Sended, result.Message)
        ' The local API keeps each request it receives as a file in this folder, which Received
        ' searches for the tag.
        Dim json = Received(Environment.GetEnvironmentVariable("LORVAVEX_SENDGRID_FOLDER"), tag).Single()
        For Each piece In {"""email"":""ana@example.com""", """email"":""luis@example.com""", """text/html""", "<i>hola</i>", """lista.csv""", Convert.ToBase64String(Encoding.UTF8.GetBytes("a,b"))}
            Assert.Contains(piece, json.Replace("\u003c", "<").Replace("\u003e", ">"))
        Next
    End Sub

    <Fact>
    Public Sub OutlookSendLeavesTheMessageInTheOutbox()
        Dim tag = Guid.NewGuid().ToString("N")
        Dim attachment = NewAttachment("ol", "reporte.txt", "r")
        CLS_Email.SendEmailByOutlook("Reporte " & tag, "<p>Adjunto</p>", New List(Of String) From {"ana@example.com", "luis@example.com"},
                                     New List(Of String) From {"eva@example.com"}, New List(Of String) From {attachment})
        ' Outbox messages are plain files, so the same tag search and Part decoding work on them.
        Dim msg = Received(Environment.GetEnvironmentVariable("OUTLOOK_OUTBOX"), tag).Single()
        Assert.Matches("To: .*ana@example.com.*luis@example.com", msg)
        Assert.Contains("Cc: eva@example.com", msg)
        Assert.Contains("<p>Adjunto</p>", Part(msg, "text/html"))
        Assert.Contains("reporte.txt", msg)
    End Sub
End Class
