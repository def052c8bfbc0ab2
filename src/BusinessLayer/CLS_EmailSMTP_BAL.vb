' Sends email over SMTP with System.Net.Mail, and also builds calendar invitations, sends through
' Outlook automation, fills a CLS_EmailSenderInfo for CLS_Email, validates addresses and opens
' mailto links. Most SendEmailMessage overloads only check the required strings and turn a single
' address or a List into a String array, then hand off to one of three shared workers. The List
' overloads drop entries that fail IsValidEmailAddress and attachment paths that do not exist. The
' three workers are the String-array overload that builds one message per recipient, the overload
' with a SendMultipleEmails flag that builds one message for all recipients, and the overload with
' a CC array. Each SendEmailMessage worker creates its own SmtpClient per send, sets the port
' unless SSL is on with port 465, and sets credentials only when both login and password are
' given. Failures reach callers only as exceptions, because the Integer results are left at their
' default of 0.
Option Strict Off

Imports System.Net.Mail
Imports System.Net
Imports LORVAVEX.EVRERA.EntityObjects
Imports System.Text

Namespace BusinessLayer
    Public Class CLS_EmailSMTP_BAL
        ''' <summary>
        ''' These are Public Shared and not ReadOnly, so an assignment anywhere changes the value
        ''' that every later reader in the process sees.
        ''' </summary>
        Public Shared LorvavexSmtpServer As String = "smtp.office365.com"
        Public Shared LorvavexSmtpPort As Integer = 587
        ''' <summary>
        ''' Decrypted when read, not when the class is first used, so an exception from
        ''' CLS_Encryption.AES256_Decrypt fails only that read.
        ''' </summary>
        Public Shared ReadOnly Property LorvavexSmtpLogin As String
            Get
                Return CLS_Encryption.AES256_Decrypt("ENCRYPTED_SMTP_LOGIN_PLACEHOLDER")
            End Get
        End Property
        ''' <summary>
        ''' Works like LorvavexSmtpLogin: the value is decrypted again on every read, so each access
        ''' can throw and nothing is cached.
        ''' </summary>
        Public Shared ReadOnly Property LorvavexSmtpPass As String
            Get
                Return CLS_Encryption.AES256_Decrypt("ENCRYPTED_SMTP_PASSWORD_PLACEHOLDER")
            End Get
        End Property

        ''' <summary>
        ''' Sends one meeting request, made of a plain-text body plus a text/calendar alternate view
        ''' with METHOD:REQUEST. Unlike the SendEmailMessage workers it always sets credentials,
        ''' even empty ones. It has no Try block, so a malformed SrtFrom or srTo throws from the
        ''' MailAddress constructor and an SMTP failure propagates, and in either case nothing is
        ''' sent.
        ''' </summary>
        Public Shared Function SendNotificationEmail(SMTPServer As String, SMTPort As Integer, SMTP_Login As String, SMT_Pass As String, EnableSSL As Boolean, SrtFrom As String, srTo As String, displayNameFrom As String, srtSubjet As String, srtMessage As String, StartDate As Date, EndDate As Date, Location As String) As Integer
            Dim SmtpMail As SmtpClient = New SmtpClient(SMTPServer)

            ' The port is set except when SSL is on and the port is 465, in which case the client
            ' keeps the port it was created with. Example: SSL with 587 sets 587, SSL with 465
            ' leaves the port unchanged, and no SSL with 465 sets 465.
            If Not (EnableSSL AndAlso SMTPort = 465) Then
                SmtpMail.Port = SMTPort
            End If

            SmtpMail.Credentials = New NetworkCredential(SMTP_Login, SMT_Pass)

            SmtpMail.EnableSsl = EnableSSL

            Dim MailMessage As MailMessage = New MailMessage
            MailMessage.From = New MailAddress(SrtFrom, displayNameFrom)
            ' srTo must hold exactly one parseable address, because the ATTENDEE line below reads
            ' only the first To entry.
            MailMessage.To.Add(New MailAddress(srTo))
            MailMessage.Subject = srtSubjet
            MailMessage.Body = srtMessage

            ' The constructor seeds the text with BEGIN:VCALENDAR, and the bare AppendLine that
            ' follows ends that first line.
            Dim sb As StringBuilder = New StringBuilder("BEGIN:VCALENDAR")
            sb.AppendLine()
            sb.AppendLine("PRODID:-//Schedule a Meeting")
            sb.AppendLine("VERSION:2.0")
            sb.AppendLine("METHOD:REQUEST")
            sb.AppendLine("BEGIN:VEVENT")
            ' ToUniversalTime treats a Date of unspecified kind as local time. The format yields
            ' eight date digits, a literal T, six time digits and a literal Z.
            sb.AppendLine(String.Format("DTSTART:{0:yyyyMMddTHHmmssZ}", StartDate.ToUniversalTime()))
            sb.AppendLine(String.Format("DTSTAMP:{0:yyyyMMddTHHmmssZ}", DateTime.SpecifyKind(Now(), DateTimeKind.Utc)))
            sb.AppendLine(String.Format("DTEND:{0:yyyyMMddTHHmmssZ}", EndDate.ToUniversalTime()))
            sb.AppendLine(String.Format("LOCATION: {0}", Location))
            ' A new GUID on every call gives each invitation its own UID, so two calls for the
            ' same meeting reach the receiving calendar as two separate events.
            sb.AppendLine(String.Format("UID:{0}", Guid.NewGuid()))
            ' Line breaks in the message are written as the two characters \n, as calendar text
            ' requires, so they cannot end the DESCRIPTION line early.
            Dim calendarMessage As String = Replace(Replace(srtMessage, vbCrLf, "\n"), vbLf, "\n")
            sb.AppendLine(String.Format("DESCRIPTION:{0}", calendarMessage))
            ' The same escaped text goes into the HTML description, and no HTML encoding is
            ' applied here.
            sb.AppendLine(String.Format("X-ALT-DESC;FMTTYPE=text/html:{0}", calendarMessage))
            sb.AppendLine(String.Format("SUMMARY:{0}", MailMessage.Subject))
            sb.AppendLine(String.Format("ORGANIZER:MAILTO:{0}", SrtFrom))
            sb.AppendLine(String.Format(""))
            ' CN is whatever display name the srTo string carried, which is empty for a bare
            ' address, giving CN="".
            sb.AppendLine(String.Format("ATTENDEE;CN=""{0}"";RSVP=TRUE:mailto:{1}", MailMessage.To(0).DisplayName, MailMessage.To(0).Address))
            sb.AppendLine("BEGIN:VALARM")
            ' A negative duration measured from DTSTART, so the reminder fires 15 minutes before
            ' the start.
            sb.AppendLine("TRIGGER:-PT15M")
            sb.AppendLine("ACTION:DISPLAY")
            sb.AppendLine("DESCRIPTION:Reminder")
            sb.AppendLine("END:VALARM")
            sb.AppendLine("END:VEVENT")
            sb.AppendLine("END:VCALENDAR")
            ' The method=REQUEST parameter on the content type matches the METHOD line inside the
            ' calendar text.
            Dim oContentType As New System.Net.Mime.ContentType("text/calendar")
            oContentType.Parameters.Add("method", "REQUEST")
            ' The calendar text is added as an alternate view, not as an attachment, so it travels
            ' as another representation of the same message alongside Body.
            Dim avCal As AlternateView = AlternateView.CreateAlternateViewFromString(sb.ToString(), oContentType)
            MailMessage.AlternateViews.Add(avCal)
            SmtpMail.Send(MailMessage)

        End Function

        ''' <summary>
        ''' Single-address form. Login and password are not checked and may be empty, in which case
        ''' the worker sends without credentials. SMTPPort is not checked here either, because the
        ''' worker rejects values of zero or less.
        ''' </summary>
        Public Shared Function SendEmailMessage(SMTPServer As String, SMTPPort As Integer, SMTP_Login As String, SMTP_Pass As String, strFrom As String, displayNameFrom As String, strTo As String, strSubject As String, strMessage As String) As Integer

            Try
                If (Not String.IsNullOrEmpty(SMTPServer)) AndAlso (Not String.IsNullOrEmpty(strFrom)) AndAlso (Not String.IsNullOrEmpty(displayNameFrom)) AndAlso (Not String.IsNullOrEmpty(strTo)) AndAlso (Not String.IsNullOrEmpty(strMessage)) AndAlso (Not String.IsNullOrEmpty(strSubject)) Then
                    ' The single address becomes a one-element array so that it can go to the
                    ' array worker.
                    Dim sendto As String() = {strTo}

                    ' With 13 arguments and a String array in seventh place, this call resolves to
                    ' the per-recipient worker. The defaults are normal priority, an HTML body, no
                    ' attachments and SSL off.
                    Call SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, sendto, strSubject, strMessage, False, True, Nothing, False)
                Else
                    Throw New Exception("Must provide in all parameters")
                End If

            Catch ex As Exception
                ' Every failure, including the missing-parameter one raised just above, reaches
                ' the caller with its type and message unchanged.
                Throw ex
            End Try

        End Function

        Public Shared Function SendEmailMessage(SMTPServer As String, SMTPPort As Integer, SMTP_Login As String, SMTP_Pass As String, strFrom As String, displayNameFrom As String, strsTo As String(), strSubject As String, strMessage As String) As Integer

            Try
                If (Not String.IsNullOrEmpty(SMTPServer)) AndAlso (Not String.IsNullOrEmpty(strFrom)) AndAlso (Not String.IsNullOrEmpty(displayNameFrom)) AndAlso (strsTo IsNot Nothing) AndAlso (strsTo.Length > 0) AndAlso (Not String.IsNullOrEmpty(strMessage)) AndAlso (Not String.IsNullOrEmpty(strSubject)) Then
                    ' Unlike in the List overloads, the array entries are passed on unvalidated.
                    ' The worker skips empty entries and names malformed ones in its combined
                    ' exception.
                    Call SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, strsTo, strSubject, strMessage, False, True, Nothing, False)
                Else
                    Throw New Exception("Must provide in all parameters")
                End If

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        Public Shared Function SendEmailMessage(SMTPServer As String, SMTPPort As Integer, SMTP_Login As String, SMTP_Pass As String, strFrom As String, displayNameFrom As String, ToList As List(Of String), strSubject As String, strMessage As String) As Integer

            Try
                If (Not String.IsNullOrEmpty(SMTPServer)) AndAlso (Not String.IsNullOrEmpty(strFrom)) AndAlso (Not String.IsNullOrEmpty(displayNameFrom)) AndAlso (ToList IsNot Nothing) AndAlso (ToList.Count > 0) AndAlso (Not String.IsNullOrEmpty(strMessage)) AndAlso (Not String.IsNullOrEmpty(strSubject)) Then
                    ' The array grows by one slot for each accepted entry through ReDim Preserve.
                    ' A whitespace-only entry passes IsValidEmailAddress, because its trimmed part
                    ' is empty and skipped, and it is stored as an empty string after Trim; the
                    ' worker then skips it. If no entry is accepted, the array is empty and the
                    ' worker sends nothing and throws nothing.
                    Dim pTo As String() = New String() {}
                    For Each to_item As String In ToList
                        If Not String.IsNullOrEmpty(to_item) AndAlso IsValidEmailAddress(to_item) Then
                            ReDim Preserve pTo(pTo.Length)
                            pTo(pTo.Length - 1) = to_item.Trim
                        End If
                    Next

                    Call SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, pTo, strSubject, strMessage, False, True, Nothing, False)
                Else
                    Throw New Exception("Must provide in all parameters")
                End If

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        Public Shared Function SendEmailMessage(SMTPServer As String, SMTPPort As Integer, SMTP_Login As String, SMTP_Pass As String, strFrom As String, displayNameFrom As String, strTo As String, strSubject As String, strMessage As String, HighPriority As Boolean, UseHTML As Boolean) As Integer

            Try
                If (Not String.IsNullOrEmpty(SMTPServer)) AndAlso (Not String.IsNullOrEmpty(strFrom)) AndAlso (Not String.IsNullOrEmpty(displayNameFrom)) AndAlso (Not String.IsNullOrEmpty(strTo)) AndAlso (Not String.IsNullOrEmpty(strMessage)) AndAlso (Not String.IsNullOrEmpty(strSubject)) Then
                    Dim sendto As String() = {strTo}

                    Call SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, sendto, strSubject, strMessage, HighPriority, UseHTML, Nothing, False)
                Else
                    Throw New Exception("Must provide in all parameters")
                End If

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        Public Shared Function SendEmailMessage(SMTPServer As String, SMTPPort As Integer, SMTP_Login As String, SMTP_Pass As String, strFrom As String, displayNameFrom As String, strsTo As String(), strSubject As String, strMessage As String, HighPriority As Boolean, UseHTML As Boolean) As Integer

            Try
                If (Not String.IsNullOrEmpty(SMTPServer)) AndAlso (Not String.IsNullOrEmpty(strFrom)) AndAlso (Not String.IsNullOrEmpty(displayNameFrom)) AndAlso (strsTo IsNot Nothing) AndAlso (strsTo.Length > 0) AndAlso (Not String.IsNullOrEmpty(strMessage)) AndAlso (Not String.IsNullOrEmpty(strSubject)) Then
                    Call SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, strsTo, strSubject, strMessage, HighPriority, UseHTML, Nothing, False)
                Else
                    Throw New Exception("Must provide in all parameters")
                End If

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        Public Shared Function SendEmailMessage(SMTPServer As String, SMTPPort As Integer, SMTP_Login As String, SMTP_Pass As String, strFrom As String, displayNameFrom As String, ToList As List(Of String), strSubject As String, strMessage As String, HighPriority As Boolean, UseHTML As Boolean) As Integer

            Try
                If (Not String.IsNullOrEmpty(SMTPServer)) AndAlso (Not String.IsNullOrEmpty(strFrom)) AndAlso (Not String.IsNullOrEmpty(displayNameFrom)) AndAlso (ToList IsNot Nothing) AndAlso (ToList.Count > 0) AndAlso (Not String.IsNullOrEmpty(strMessage)) AndAlso (Not String.IsNullOrEmpty(strSubject)) Then
                    Dim pTo As String() = New String() {}
                    For Each to_item As String In ToList
                        If Not String.IsNullOrEmpty(to_item) AndAlso IsValidEmailAddress(to_item) Then
                            ReDim Preserve pTo(pTo.Length)
                            pTo(pTo.Length - 1) = to_item.Trim
                        End If
                    Next

                    ' Same hand-off as the shorter List overload, except that priority and body
                    ' format come from the caller.
                    Call SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, pTo, strSubject, strMessage, HighPriority, UseHTML, Nothing, False)
                Else
                    Throw New Exception("Must provide in all parameters")
                End If

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        Public Shared Function SendEmailMessage(SMTPServer As String, SMTPPort As Integer, SMTP_Login As String, SMTP_Pass As String, strFrom As String, displayNameFrom As String, strTo As String, strSubject As String, strMessage As String, HighPriority As Boolean, UseHTML As Boolean, AttachFileList As List(Of String)) As Integer

            Try
                If (Not String.IsNullOrEmpty(SMTPServer)) AndAlso (Not String.IsNullOrEmpty(strFrom)) AndAlso (Not String.IsNullOrEmpty(displayNameFrom)) AndAlso (Not String.IsNullOrEmpty(strTo)) AndAlso (Not String.IsNullOrEmpty(strMessage)) AndAlso (Not String.IsNullOrEmpty(strSubject)) Then
                    ' New String(0) {} has an upper bound of 0, so this is a one-element array.
                    Dim sendto As String() = New String(0) {}
                    sendto(0) = strTo

                    Dim pAttach As String() = New String() {}

                    ' Paths that are empty or do not exist at this moment are dropped silently, so
                    ' a missing file does not stop the send. A file removed between this check and
                    ' the send still fails in the worker.
                    If (AttachFileList IsNot Nothing) AndAlso (AttachFileList.Count > 0) Then
                        For Each attach_item As String In AttachFileList
                            If Not String.IsNullOrEmpty(attach_item) AndAlso System.IO.File.Exists(attach_item) Then
                                ReDim Preserve pAttach(pAttach.Length)
                                pAttach(pAttach.Length - 1) = attach_item
                            End If
                        Next
                    End If

                    ' When no path survives, pAttach is an empty array, which the worker treats
                    ' like having no attachments.
                    Call SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, sendto, strSubject, strMessage, HighPriority, UseHTML, pAttach, False)
                Else
                    Throw New Exception("Must provide in all parameters")
                End If

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        Public Shared Function SendEmailMessage(SMTPServer As String, SMTPPort As Integer, SMTP_Login As String, SMTP_Pass As String, strFrom As String, displayNameFrom As String, ToList As List(Of String), strSubject As String, strMessage As String, HighPriority As Boolean, UseHTML As Boolean, AttachFileList As List(Of String)) As Integer

            Try
                If (Not String.IsNullOrEmpty(SMTPServer)) AndAlso (Not String.IsNullOrEmpty(strFrom)) AndAlso (Not String.IsNullOrEmpty(displayNameFrom)) AndAlso (ToList IsNot Nothing) AndAlso (ToList.Count > 0) AndAlso (Not String.IsNullOrEmpty(strMessage)) AndAlso (Not String.IsNullOrEmpty(strSubject)) Then
                    Dim pTo As String() = New String() {}
                    For Each to_item As String In ToList
                        If Not String.IsNullOrEmpty(to_item) AndAlso IsValidEmailAddress(to_item) Then
                            ReDim Preserve pTo(pTo.Length)
                            pTo(pTo.Length - 1) = to_item.Trim
                        End If
                    Next

                    Dim pAttach As String() = New String() {}

                    If (AttachFileList IsNot Nothing) AndAlso (AttachFileList.Count > 0) Then
                        For Each attach_item As String In AttachFileList
                            If Not String.IsNullOrEmpty(attach_item) AndAlso System.IO.File.Exists(attach_item) Then
                                ReDim Preserve pAttach(pAttach.Length)
                                pAttach(pAttach.Length - 1) = attach_item
                            End If
                        Next
                    End If

                    ' SSL stays off here, as in the other List overloads without CC; only the next
                    ' overload forwards a caller-chosen EnableSSL.
                    Call SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, pTo, strSubject, strMessage, HighPriority, UseHTML, pAttach, False)
                Else
                    Throw New Exception("Must provide in all parameters")
                End If

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        Public Shared Function SendEmailMessage(SMTPServer As String, SMTPPort As Integer, SMTP_Login As String, SMTP_Pass As String, strFrom As String, displayNameFrom As String, ToList As List(Of String), strSubject As String, strMessage As String, HighPriority As Boolean, UseHTML As Boolean, AttachFileList As List(Of String), EnableSSL As Boolean) As Integer

            Try
                If (Not String.IsNullOrEmpty(SMTPServer)) AndAlso (Not String.IsNullOrEmpty(strFrom)) AndAlso (Not String.IsNullOrEmpty(displayNameFrom)) AndAlso (ToList IsNot Nothing) AndAlso (ToList.Count > 0) AndAlso (Not String.IsNullOrEmpty(strMessage)) AndAlso (Not String.IsNullOrEmpty(strSubject)) Then
                    Dim pTo As String() = New String() {}
                    For Each to_item As String In ToList
                        If Not String.IsNullOrEmpty(to_item) AndAlso IsValidEmailAddress(to_item) Then
                            ReDim Preserve pTo(pTo.Length)
                            pTo(pTo.Length - 1) = to_item.Trim
                        End If
                    Next

                    Dim pAttach As String() = New String() {}

                    If (AttachFileList IsNot Nothing) AndAlso (AttachFileList.Count > 0) Then
                        For Each attach_item As String In AttachFileList
                            If Not String.IsNullOrEmpty(attach_item) AndAlso System.IO.File.Exists(attach_item) Then
                                ReDim Preserve pAttach(pAttach.Length)
                                pAttach(pAttach.Length - 1) = attach_item
                            End If
                        Next
                    End If

                    ' This is the only List overload without CC that passes the caller's EnableSSL
                    ' through to the per-recipient worker.
                    Call SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, pTo, strSubject, strMessage, HighPriority, UseHTML, pAttach, EnableSSL)
                Else
                    Throw New Exception("Must provide in all parameters")
                End If

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Envia Correo Electronico via SMTP.
        ''' </summary>
        ''' <param name="SmtpServer">Servidro SMTP.</param>
        ''' <param name="SmtpPort">Puerto SMTP.</param>
        ''' <param name="SmtpLogin">Usuario para autenticarse en el servidor SMTP.</param>
        ''' <param name="SmtpPass">Contrase?a para autenticarse en el servidor SMTP.</param>
        ''' <param name="strFrom">Correo que env?a la informaci?n.</param>
        ''' <param name="strTo">Correo que recupera la informaci?n enviada.</param>
        ''' <param name="strSubject">Tema del correo electronico.</param>
        ''' <param name="strMessage">Contenido del correo electronico.</param>
        Public Shared Function SendEmailMessage(SmtpServer As String, SmtpPort As Integer, SmtpLogin As String, SmtpPass As String, strFrom As String, displayNameFrom As String, strTo As String(), strSubject As String, strMessage As String, HighPriority As Boolean, UseHTML As Boolean, AttachFileList As String(), EnableSSL As Boolean, SendMultipleEmails As Boolean) As Integer
            ' Worker that builds one message addressed to every entry of strTo. With
            ' SendMultipleEmails set, it delegates to the per-recipient worker instead and returns
            ' that result. It does not check strFrom, displayNameFrom, strSubject or strMessage
            ' itself, and each is trimmed, so Nothing in any of them throws.
            Try
                If SendMultipleEmails Then
                    Return SendEmailMessage(SmtpServer, SmtpPort, SmtpLogin, SmtpPass, strFrom, displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, EnableSSL)
                End If

                ' The checks run in order, server first and then port, so an empty server is the
                ' one reported even when the port is also invalid.
                If Not String.IsNullOrEmpty(SmtpServer) Then
                    If SmtpPort > 0 Then
                        ' Any failure from here to the send reaches the caller: a malformed To
                        ' address, a missing attachment file or an SMTP error, and then no message
                        ' goes out.
                        Try
                            'Create a mail message
                            Dim eMail As MailMessage = New MailMessage

                            'Seteamos el From
                            eMail.From = New MailAddress(strFrom.Trim, displayNameFrom.Trim)

                            'Seteamos las direcciones donde va dirigido.
                            For Each add_to_Item As String In strTo
                                ' Empty entries are skipped, but strTo itself must not be Nothing
                                ' because it is enumerated. If every entry is empty, the message
                                ' has no recipient and the SMTP client rejects it at Send.
                                If Not String.IsNullOrEmpty(add_to_Item) Then
                                    eMail.To.Add(add_to_Item)
                                End If
                            Next

                            'Format the Message.
                            eMail.BodyEncoding = System.Text.Encoding.UTF8
                            eMail.Subject = strSubject.Trim
                            eMail.Body = strMessage.Trim & "" 'No puede estar vacio.
                            If HighPriority Then
                                eMail.Priority = MailPriority.High
                            End If
                            eMail.IsBodyHtml = UseHTML

                            'Seteamos los archivos que deben ser enviados.
                            If AttachFileList IsNot Nothing Then
                                If AttachFileList.Length > 0 Then
                                    For Each AttachFileItem As String In AttachFileList
                                        If (AttachFileItem IsNot Nothing) AndAlso (AttachFileItem <> String.Empty) Then
                                            ' The Attachment constructor opens the file at once,
                                            ' so a missing path throws here before any connection
                                            ' is made.
                                            eMail.Attachments.Add(New Attachment(AttachFileItem))
                                        End If
                                    Next
                                End If
                            End If

                            ' This sets the protocol for every later connection in the process,
                            ' not only for this client, and it replaces whatever protocols were
                            ' allowed before.
                            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                            'Create the email client
                            Dim eEnv As SmtpClient = New SmtpClient
                            eEnv.Host = SmtpServer

                            ' Same port rule as in SendNotificationEmail: the port is left unset
                            ' only when SSL is on and the port is 465.
                            If Not (EnableSSL AndAlso SmtpPort = 465) Then
                                eEnv.Port = SmtpPort
                            End If

                            eEnv.EnableSsl = EnableSSL

                            'Check if the login is provided.
                            If Not String.IsNullOrEmpty(SmtpLogin) AndAlso Not String.IsNullOrEmpty(SmtpPass) Then
                                'Create an object with the username, and the password
                                'Let the Smtp client use those credentials
                                eEnv.Credentials = New NetworkCredential(SmtpLogin, SmtpPass)
                            End If

                            'Send the mail
                            eEnv.Send(eMail)

                            'Clean up
                            eMail.Attachments.Dispose()
                            ' Reached only after Send returns; disposing the attachments and then
                            ' the message releases the attachment files.
                            eMail.Dispose()
                        Catch ex As Exception
                            'This could happen due to an invalid to email address; nothing was sent.
                            Throw
                        End Try
                    Else
                        ' A port of zero or less fails here, and the message shows the value, for
                        ' example Invalid Smtp Port 0.
                        Throw New Exception(String.Format("Invalid Smtp Port {0}", SmtpPort.ToString))
                    End If
                Else
                    Throw New Exception("Invalid/Empty Smtp Server")
                End If

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Worker that sends a separate message, with its own client, to each recipient, so that
        ''' one bad address does not stop the others. strFrom, displayNameFrom, strSubject and
        ''' strMessage are trimmed inside the loop, so Nothing in any of them fails every recipient,
        ''' and each one then appears in the combined error.
        ''' </summary>
        Public Shared Function SendEmailMessage(SmtpServer As String, SmtpPort As Integer, SmtpLogin As String, SmtpPass As String, strFrom As String, displayNameFrom As String, strTo As String(), strSubject As String, strMessage As String, HighPriority As Boolean, UseHTML As Boolean, AttachFileList As String(), EnableSSL As Boolean) As Integer

            Try
                If Not String.IsNullOrEmpty(SmtpServer) Then
                    If SmtpPort > 0 Then
                        'Create one email for each recipient
                        Dim NotSent As New List(Of String)
                        For Each Recipient As String In strTo
                            ' A failure here skips only this recipient and the loop goes on with
                            ' the next one. The recipients that failed are named to the caller
                            ' after the loop.
                            Try
                                'Create a mail message
                                If Not String.IsNullOrEmpty(Recipient) Then
                                    ' Recipient is trimmed before it is parsed, so a malformed
                                    ' address throws here and is recorded before any connection is
                                    ' made.
                                    Dim eMail As MailMessage = New MailMessage(New MailAddress(strFrom.Trim, displayNameFrom.Trim), New MailAddress(Recipient.Trim))

                                    'Format the Message.
                                    eMail.BodyEncoding = System.Text.Encoding.UTF8
                                    eMail.Subject = strSubject.Trim
                                    eMail.Body = strMessage.Trim & "" 'No puede estar vacio.
                                    If HighPriority Then
                                        eMail.Priority = MailPriority.High
                                    End If
                                    eMail.IsBodyHtml = UseHTML

                                    'Seteamos los archivos que deben ser enviados.
                                    If AttachFileList IsNot Nothing Then
                                        If AttachFileList.Length > 0 Then
                                            For Each AttachFileItem As String In AttachFileList
                                                If (AttachFileItem IsNot Nothing) AndAlso (AttachFileItem <> String.Empty) Then
                                                    eMail.Attachments.Add(New Attachment(AttachFileItem))
                                                End If
                                            Next
                                        End If
                                    End If

                                    ' This is reassigned on every pass, and the setting applies to
                                    ' the whole process.
                                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                                    'Create the email client
                                    Dim eEnv As SmtpClient = New SmtpClient
                                    eEnv.Host = SmtpServer

                                    If Not (EnableSSL AndAlso SmtpPort = 465) Then
                                        eEnv.Port = SmtpPort
                                    End If

                                    eEnv.EnableSsl = EnableSSL

                                    'Check if the login is provided.
                                    If Not String.IsNullOrEmpty(SmtpLogin) AndAlso Not String.IsNullOrEmpty(SmtpPass) Then
                                        'Create an object with the username, and the password
                                        'Let the Smtp client use those credentials
                                        eEnv.Credentials = New NetworkCredential(SmtpLogin, SmtpPass)
                                    End If

                                    'Send the mail
                                    eEnv.Send(eMail)

                                    'Clean up
                                    eMail.Attachments.Dispose()
                                    eMail.Dispose()
                                End If
                            Catch ex As Exception
                                'This could happen due to an invalid to email address.
                                NotSent.Add(String.Format("{0} ({1})", Recipient, ex.Message))
                            End Try
                        Next
                        ' Recipients listed before and after a failed one have already been sent
                        ' to, so this exception does not mean that nothing went out. Example: with
                        ' three entries where only the second is malformed, two messages go out,
                        ' and then the exception reads Could not send to: followed by the second
                        ' entry and its error text.
                        If NotSent.Count > 0 Then
                            Throw New Exception(String.Format("Could not send to: {0}", String.Join("; ", NotSent)))
                        End If
                    Else
                        Throw New Exception(String.Format("Invalid Smtp Port {0}", SmtpPort.ToString))
                    End If
                Else
                    Throw New Exception("Invalid/Empty Smtp Server")
                End If

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        Public Shared Function SendEmailMessage(SMTPServer As String, SMTPPort As Integer, SMTP_Login As String, SMTP_Pass As String, strFrom As String, displayNameFrom As String, ToList As List(Of String), strSubject As String, strMessage As String, HighPriority As Boolean, UseHTML As Boolean, AttachFileList As List(Of String), EnableSSL As Boolean, ToListCC As List(Of String)) As Integer

            Try
                ' ToListCC must not be Nothing but may be empty; with no valid CC entry, the
                ' message goes out without CC.
                If (Not String.IsNullOrEmpty(SMTPServer)) AndAlso (Not String.IsNullOrEmpty(strFrom)) AndAlso (Not String.IsNullOrEmpty(displayNameFrom)) AndAlso (ToList IsNot Nothing) AndAlso (ToList.Count > 0) AndAlso (ToListCC IsNot Nothing) AndAlso (ToList.Count > 0) AndAlso (Not String.IsNullOrEmpty(strMessage)) AndAlso (Not String.IsNullOrEmpty(strSubject)) Then
                    Dim pTo As String() = New String() {}
                    For Each to_item As String In ToList
                        If Not String.IsNullOrEmpty(to_item) AndAlso IsValidEmailAddress(to_item) Then
                            ReDim Preserve pTo(pTo.Length)
                            pTo(pTo.Length - 1) = to_item.Trim
                        End If
                    Next

                    ' CC entries pass through the same filter as To entries: empty or invalid ones
                    ' are dropped, and the rest are trimmed.
                    Dim pCCTo As String() = New String() {}
                    For Each toCC_item As String In ToListCC
                        If Not String.IsNullOrEmpty(toCC_item) AndAlso IsValidEmailAddress(toCC_item) Then
                            ReDim Preserve pCCTo(pCCTo.Length)
                            pCCTo(pCCTo.Length - 1) = toCC_item.Trim
                        End If
                    Next

                    Dim pAttach As String() = New String() {}

                    If (AttachFileList IsNot Nothing) AndAlso (AttachFileList.Count > 0) Then
                        For Each attach_item As String In AttachFileList
                            If Not String.IsNullOrEmpty(attach_item) AndAlso System.IO.File.Exists(attach_item) Then
                                ReDim Preserve pAttach(pAttach.Length)
                                pAttach(pAttach.Length - 1) = attach_item
                            End If
                        Next
                    End If

                    ' Goes to the single-message overload that takes a CC array: one message to
                    ' every valid To address, with every valid CC address copied.
                    Call SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, pTo, strSubject, strMessage, HighPriority, UseHTML, pAttach, EnableSSL, pCCTo)
                Else
                    Throw New Exception("Must provide in all parameters")
                End If

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Single-message worker with CC. strTo and strToCC must not be Nothing, because both are
        ''' enumerated, and strFrom, displayNameFrom, strSubject and strMessage are trimmed, so none
        ''' of them may be Nothing. It does not set the TLS protocol, so the connection uses
        ''' whatever the process-wide setting is at that moment.
        ''' </summary>
        Public Shared Function SendEmailMessage(SmtpServer As String, SmtpPort As Integer, SmtpLogin As String, SmtpPass As String, strFrom As String, displayNameFrom As String, strTo As String(), strSubject As String, strMessage As String, HighPriority As Boolean, UseHTML As Boolean, AttachFileList As String(), EnableSSL As Boolean, strToCC As String()) As Integer

            Try
                If Not String.IsNullOrEmpty(SmtpServer) Then
                    If SmtpPort > 0 Then
                        ' Every non-empty entry is added as a To address. With none, nothing is
                        ' sent and the caller is told, as the List overload does for an empty list.
                        If strTo.Any(Function(address) Not String.IsNullOrEmpty(address)) Then
                            'Create a mail message
                            Dim eMail As MailMessage = New MailMessage With {.From = New MailAddress(strFrom.Trim, displayNameFrom.Trim)}
                            For Each add_to_Item As String In strTo
                                If Not String.IsNullOrEmpty(add_to_Item) Then eMail.To.Add(New MailAddress(add_to_Item.Trim))
                            Next

                            'Add the CC address
                            For Each cc_item As String In strToCC
                                ' CC entries are neither trimmed nor checked here, so each must
                                ' already be a well-formed address, or MailAddress throws and
                                ' nothing is sent. The List overload passes in only trimmed,
                                ' validated entries.
                                eMail.CC.Add(New MailAddress(cc_item))
                            Next

                            'Format the Message.
                            eMail.BodyEncoding = System.Text.Encoding.Default
                            eMail.Subject = strSubject.Trim
                            eMail.Body = strMessage.Trim & "" 'No puede estar vacio.
                            If HighPriority Then
                                eMail.Priority = MailPriority.High
                            End If
                            eMail.IsBodyHtml = UseHTML

                            'Seteamos los archivos que deben ser enviados.
                            If AttachFileList IsNot Nothing Then
                                If AttachFileList.Length > 0 Then
                                    For Each AttachFileItem As String In AttachFileList
                                        If (AttachFileItem IsNot Nothing) AndAlso (AttachFileItem <> String.Empty) Then
                                            eMail.Attachments.Add(New Attachment(AttachFileItem))
                                        End If
                                    Next
                                End If
                            End If

                            'Create the email client
                            Dim eEnv As SmtpClient = New SmtpClient
                            eEnv.Host = SmtpServer

                            If Not (EnableSSL AndAlso SmtpPort = 465) Then
                                eEnv.Port = SmtpPort
                            End If

                            eEnv.EnableSsl = EnableSSL

                            'Check if the login is provided.
                            If Not String.IsNullOrEmpty(SmtpLogin) AndAlso Not String.IsNullOrEmpty(SmtpPass) Then
                                'Create an object with the username, and the password
                                'Let the Smtp client use those credentials
                                eEnv.Credentials = New NetworkCredential(SmtpLogin, SmtpPass)
                            End If

                            'Send the mail
                            eEnv.Send(eMail)

                            'Clean up
                            eMail.Attachments.Dispose()
                            eMail.Dispose()
                        Else
                            ' Reached when every To entry is empty or Nothing. It uses the same
                            ' message as the parameter checks in the other overloads.
                            Throw New Exception("Must provide in all parameters")
                        End If
                    Else
                        Throw New Exception(String.Format("Invalid Smtp Port {0}", SmtpPort.ToString))
                    End If
                Else
                    Throw New Exception("Invalid/Empty Smtp Server")
                End If

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Instance worker driven by a CLS_EmailSenderInfo: it validates the configuration, then
        ''' sends one message for each entry of ReceiverList. Unlike the shared per-recipient
        ''' worker, it stops at the first failure, so receivers listed earlier have already been
        ''' sent to and later ones are never tried.
        ''' </summary>
        Public Function SendEmailMessage(EmailConfiguration As CLS_EmailSenderInfo) As Integer

            Try
                ' IsValidForSend either returns True or throws, so whenever no exception occurs
                ' the send block runs.
                If Me.IsValidForSend(EmailConfiguration) Then

                    With EmailConfiguration

                        'Por cada dirección se envía un mail ya que asi se tiene más control del mismo.
                        For Each ReceiverItem As String In .ReceiverList
                            'Creamos el mail.
                            Dim myMail As New MailMessage(New MailAddress(.Sender, .DisplayName), New MailAddress(ReceiverItem))
                            ' The Try begins after the MailMessage is built, so a malformed
                            ' ReceiverItem or Sender throws from the constructor outside it. Once
                            ' inside, the Finally disposes the message whether or not the send
                            ' succeeded.
                            Try

                                'Set the Mail configuration
                                myMail.BodyEncoding = System.Text.Encoding.Default
                                myMail.Subject = .Subject
                                ' Appending an empty string turns a Nothing Body into an empty
                                ' string. Subject is used as given, without Trim.
                                myMail.Body = .Body & "" 'No puede estar vacio.
                                If .HighPriority Then
                                    myMail.Priority = MailPriority.High
                                End If
                                myMail.IsBodyHtml = .UseHtml

                                'Check if attachments are provided.
                                If (.AttachmentList IsNot Nothing) AndAlso (.AttachmentList.Count > 0) Then
                                    For Each FileItem As String In .AttachmentList
                                        If Not String.IsNullOrEmpty(FileItem) Then
                                            ' Paths are not checked for existence, so a missing
                                            ' file throws from the Attachment constructor and ends
                                            ' the whole loop.
                                            myMail.Attachments.Add(New System.Net.Mail.Attachment(FileItem))
                                        End If
                                    Next
                                End If

                                'Create the email client and set the SMTP configuration.
                                Dim eEnv As SmtpClient = New SmtpClient
                                eEnv.Host = .SmtpServer

                                ' Same port rule as above: the port is left unset only when
                                ' EnableSSL is on and SmtpPort is 465.
                                If Not (.EnableSSL AndAlso .SmtpPort = 465) Then
                                    eEnv.Port = .SmtpPort
                                End If

                                ' IsValidForSend requires a login but not a password, and the
                                ' check below skips credentials whenever SmtpPassword is empty.
                                eEnv.EnableSsl = .EnableSSL

                                'Check if the login is provided.
                                If Not String.IsNullOrEmpty(.SmtpLogin) AndAlso Not String.IsNullOrEmpty(.SmtpPassword) Then
                                    'Create an object with the username, and the password
                                    'Let the Smtp client use those credentials
                                    eEnv.Credentials = New NetworkCredential(.SmtpLogin, .SmtpPassword)
                                End If

                                'Send the mail.
                                eEnv.Send(myMail)

                                'Clean up the attachments.
                                myMail.Attachments.Dispose()

                            Finally
                                myMail.Dispose()
                            End Try
                        Next

                    End With

                End If
            Catch ex As Exception
                Throw ex
            End Try

        End Function

        Public Shared Function SendEmailByOutlook(sSubject As String, sBody As String, sTo As List(Of String), sCC As List(Of String), AttachFileList As List(Of String)) As Integer

            ' Sends through an Outlook Application object created by COM interop instead of over
            ' SMTP, with sBody as the HTML body. sBody must not be Nothing when attachments are
            ' given, because its length is read for each one.
            Try
                Dim app As Microsoft.Office.Interop.Outlook._Application = New Microsoft.Office.Interop.Outlook.Application()
                Dim item As Microsoft.Office.Interop.Outlook._MailItem = app.CreateItem(Microsoft.Office.Interop.Outlook.OlItemType.olMailItem)

                item.Subject = sSubject
                item.HTMLBody = sBody

                If (sTo IsNot Nothing) AndAlso (sTo.Count > 0) Then
                    For Each toItem As String In sTo
                        ' While To is Nothing, the address is assigned alone; otherwise it is
                        ' appended after a semicolon. So a To that starts as Nothing becomes A;B;C
                        ' for three entries. CC below follows the same rule.
                        If IsNothing(item.To) Then
                            item.To = toItem
                        Else
                            item.To = String.Format("{0};{1}", item.To, toItem)
                        End If
                    Next
                End If

                If (sCC IsNot Nothing) AndAlso (sCC.Count > 0) Then
                    For Each ccItem As String In sCC
                        If IsNothing(item.CC) Then
                            item.CC = ccItem
                        Else
                            item.CC = String.Format("{0};{1}", item.CC, ccItem)
                        End If
                    Next
                End If

                If AttachFileList IsNot Nothing AndAlso AttachFileList.Count > 0 Then
                    For Each FileItem As String In AttachFileList
                        If (FileItem IsNot Nothing) AndAlso (FileItem <> String.Empty) Then
                            Dim DisplayName As String = System.IO.Path.GetFileNameWithoutExtension(FileItem)
                            If (FileItem <> String.Empty) Then
                                ' Each attachment gets its file name without extension as its
                                ' display name. The body length is passed as the position
                                ' argument, and the type is passed as Missing.
                                item.Attachments.Add(FileItem, System.Reflection.Missing.Value, sBody.Length, DisplayName)
                            End If
                        End If
                    Next
                End If

                item.Send()
            Catch ex As Exception
                ' Only the message text survives, so callers see a plain Exception without the
                ' original type, stack trace or inner exception.
                Throw New Exception(ex.Message)
            End Try
        End Function


        Public Shared Function SendEmailBySendGrid(SmtpServer As String, SmtpPort As Integer, SmtpLogin As String, SmtpPass As String, sSubject As String, sBody As String, sFrom As String, sFromName As String, sTo As List(Of String), sCC As List(Of String), AttachFileList As List(Of String))

            ' Copies the SMTP settings and the message into a CLS_EmailSenderInfo, with HTML and
            ' SSL forced on, and passes it to a new CLS_Email. The function has no declared return
            ' type and sets no result, so it returns Nothing.
            Try

                Dim oEmailCls As CLS_Email = New CLS_Email()
                Dim email As CLS_EmailSenderInfo = New CLS_EmailSenderInfo()

                email.SmtpServer = SmtpServer
                email.SmtpPort = SmtpPort
                email.SmtpLogin = SmtpLogin
                email.SmtpPassword = SmtpPass

                ' sFrom, sBody and sFromName are trimmed, so none of them may be Nothing; sSubject
                ' is passed as it is.
                email.Sender = sFrom.Trim
                email.Subject = sSubject
                email.UseHtml = True
                email.Body = sBody.Trim & ""

                email.DisplayName = sFromName.Trim
                email.EnableSSL = True

                Dim pFilesCollection As System.Collections.Specialized.StringCollection = New System.Collections.Specialized.StringCollection

                If AttachFileList IsNot Nothing AndAlso AttachFileList.Count > 0 Then
                    For Each pFile As String In AttachFileList
                        ' Only empty or Nothing paths are dropped here; whether each file exists
                        ' is not checked.
                        If pFile IsNot Nothing AndAlso pFile <> String.Empty Then
                            pFilesCollection.Add(pFile)
                        End If
                    Next
                End If

                email.AttachmentList = pFilesCollection

                Dim pReceiverCollection As System.Collections.Specialized.StringCollection = New System.Collections.Specialized.StringCollection

                ' To and CC addresses are merged into one receiver list, so CC recipients become
                ' ordinary receivers. sTo and sCC must not be Nothing, each entry is trimmed so a
                ' Nothing entry throws, and no address validation happens here.
                For Each rItemTo As String In sTo
                    pReceiverCollection.Add(rItemTo.Trim)
                Next

                For Each rItemCC As String In sCC
                    pReceiverCollection.Add(rItemCC.Trim)
                Next

                email.ReceiverList = pReceiverCollection

                ' The result of the call is discarded, so a failure surfaces only as the exception
                ' rewrapped below.
                oEmailCls.SendEmailMessage(email)

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' The checks run in a fixed order and the first failure throws, so the method never
        ''' returns False. Example: a configuration with an empty server and no receivers reports
        ''' only the missing server. The password is not checked.
        ''' </summary>
        Public Function IsValidForSend(EmailConfiguration As CLS_EmailSenderInfo) As Boolean

            If (EmailConfiguration Is Nothing) Then
                Throw New Exception("The email configuration is invalid")
            Else

                With EmailConfiguration
                    If String.IsNullOrEmpty(.SmtpServer) Then
                        Throw New Exception("Must provide a smtp server ipadress or name")
                    ElseIf (.SmtpPort <= 0) Then
                        Throw New Exception("Must provide a valid smtp server port")
                    ElseIf String.IsNullOrEmpty(.SmtpLogin) Then
                        Throw New Exception("Must provide a valid smtp server login")
                    ElseIf (.ReceiverList Is Nothing) OrElse (.ReceiverList.Count <= 0) Then
                        Throw New Exception("Must provide one or more receiver email address")
                    ElseIf String.IsNullOrEmpty(.Sender) Then
                        Throw New Exception("Must provide a sender (from) email address")
                    End If

                    Return True
                End With

            End If


        End Function

        ''' <summary>
        ''' Comprueba si un correo electronico es valido.
        ''' </summary>
        ''' <param name="EmailAddress">Correo Electronico.</param>
        ''' <returns>
        ''' True  - El correo electr?nico es v?lido 
        ''' False - El correo electr?nico no es v?lido 
        ''' </returns>
        Public Shared Function IsValidEmailAddress(EmailAddress As String) As Boolean
            ' Before the @, the pattern needs a letter followed by at least one more character,
            ' ending in a letter or digit. After the @, it needs a part of at least two
            ' characters, a dot, and a final part of at least two letters. So a one-letter name
            ' before the @ fails, and so does a name that starts with a digit.
            Dim pattern As String = "^[a-zA-Z][\w\.-]*[a-zA-Z0-9]@[a-zA-Z0-9][\w\.-]*[a-zA-Z0-9]\.[a-zA-Z][a-zA-Z\.]*[a-zA-Z]$"

            Try
                ' Splitting on semicolons lets one string carry several addresses, and every
                ' non-blank part must match. Empty and whitespace-only parts are skipped, so an
                ' empty or all-blank string returns True. A Nothing argument throws from Split;
                ' the error is written to the console and rethrown.
                Dim AddList As String() = EmailAddress.Split(New Char() {";"c})

                If (AddList IsNot Nothing) AndAlso (AddList.Length > 0) Then
                    For Each mailItem As String In AddList
                        If Not String.IsNullOrEmpty(mailItem) Then
                            If Not String.IsNullOrEmpty(mailItem.Trim) Then
                                ' Returns at the first part that does not match, so the remaining
                                ' parts are never tested.
                                If Not System.Text.RegularExpressions.Regex.Match(mailItem.Trim, pattern).Success Then
                                    Return False
                                End If
                            End If
                        End If
                    Next
                End If

                Return True

            Catch Ex As Exception
                Console.WriteLine(String.Format("Error validating email address {0}", Ex.Message))
                Throw Ex
            End Try
        End Function

        ''' <summary>
        ''' Opens the system's handler for a mailto URI built from the address and the optional
        ''' subject and body. Nothing is escaped, so characters such as &amp;, ? or spaces in the
        ''' values reach the URI as they are.
        ''' </summary>
        Public Shared Function PerformMailTo(EmailAddress As String, Optional Subject As String = "", Optional Body As String = "") As Boolean

            Try
                Dim sCmd As String = EmailAddress

                ' The check is case-insensitive on the first seven characters, so an argument that
                ' already starts with MAILTO: is not prefixed a second time.
                If LCase(Left(sCmd, 7)) <> "mailto:" Then
                    sCmd = String.Format("mailto:{0}", sCmd)
                End If

                If Subject <> String.Empty Then
                    sCmd = sCmd & "?subject=" & Subject
                End If

                If Body <> String.Empty Then
                    ' The body takes ? when there is no subject and & otherwise. Example: address
                    ' A, subject Hi and body Text give mailto:A?subject=Hi&body=Text; with no
                    ' subject the result is mailto:A?body=Text.
                    sCmd = sCmd & IIf(Subject = String.Empty, "?", "&")
                    sCmd = String.Format("{0}body={1}", sCmd, Body)
                End If

                ' The URI is handed to Process.Start to open whatever handler the system has
                ' registered. On failure the error is written to the console and rethrown with the
                ' Error starting email client prefix, and True is returned only on success.
                System.Diagnostics.Process.Start(sCmd)
                Return True
            Catch ex As Exception
                Dim sMessage As String = String.Format("Error starting email client {0}", ex.Message)
                Console.WriteLine(sMessage)
                Throw New Exception(sMessage)
            End Try

        End Function

    End Class
End Namespace
