' Sends outgoing email by one of two delivery paths, chosen again on every call. Each method asks
' CLS_EmailSendGrid_BAL.GetEmailSendingMethod which path to use. When the answer is SENDGRID, the
' message goes through a helper built by CreateSendGridInstance; otherwise the same arguments go
' unchanged to the matching CLS_EmailSMTP_BAL member. The SendEmailMessage overloads differ only
' in recipient shape (one string, an array or a List) and in the optional flags they pass on:
' priority, HTML, attachments, SSL, CC and one mail per recipient. SendNotificationEmail also
' writes an iCalendar invitation to disk and attaches it, and SendEmailBySendGrid packs loose
' arguments into a CLS_EmailSenderInfo for the instance overload.
Option Strict Off

Imports System.Text
Imports System.IO

Namespace BusinessLayer

''' <summary>
''' Most members are Shared. SendEmailMessage(CLS_EmailSenderInfo) and IsValidForSend need an
''' instance, so SendEmailBySendGrid creates one before calling the former; neither uses any
''' instance state.
''' </summary>
Public Class CLS_Email

#Region " Variables. "


    ''' <summary>
    ''' The two credentials are decrypted when read, not in the type initializer, so a failing
    ''' decryption fails only that read and leaves the class usable.
    ''' </summary>
    Public Shared LorvavexSmtpServer As String = "smtp.mail.yahoo.com"
    ''' <summary>
    ''' These two fields are public and writable, so any code can reassign the server or port for
    ''' the whole AppDomain, and every later reader sees the new value.
    ''' </summary>
    Public Shared LorvavexSmtpPort As Integer = 587
    Public Shared ReadOnly Property LorvavexSmtpLogin As String
        Get
            ' A new decryption runs on each read and nothing is cached, so read the property once
            ' into a local rather than in a loop.
            Return CLS_Encryption.AES256_Decrypt("<ENCRYPTED_SMTP_LOGIN>")
        End Get
    End Property
    Public Shared ReadOnly Property LorvavexSmtpPass As String
        Get
            Return CLS_Encryption.AES256_Decrypt("<ENCRYPTED_SMTP_PASSWORD>")
        End Get
    End Property

#End Region

#Region " Methods. "

    ''' <summary>
    ''' Only the SendGrid branch builds the invitation here; the SMTP branch passes dates, location
    ''' and everything else to CLS_EmailSMTP_BAL. No Return runs, so when the call completes the
    ''' Integer result is 0.
    ''' </summary>
    Public Shared Function SendNotificationEmail(ByVal SMTPServer As String, ByVal SMTPort As Integer, ByVal SMTP_Login As String, ByVal SMT_Pass As String,
                                                 ByVal EnableSSL As Boolean, ByVal SrtFrom As String, ByVal srTo As String, ByVal displayNameFrom As String, ByVal srtSubjet As String, ByVal srtMessage As String,
                                                 ByVal StartDate As Date, ByVal EndDate As Date, ByVal Location As String) As Integer

        ' The delivery path is fetched on every call, not cached in this class, so two sends in a
        ' row can take different paths if the answer changes.
        Dim EmailSendingMethod As CLS_ENUMERATORS.eEmailSendingMethod = CLS_EmailSendGrid_BAL.GetEmailSendingMethod()

        If EmailSendingMethod = CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID Then
            ' This check comes before anything is written to disk, so a missing sender leaves no
            ' folder behind.
            If String.IsNullOrWhiteSpace(SrtFrom) Then
                Throw New Exception("No default sender has been configured.")
            End If

            ' Builds a calendar request with one event and one display alarm. AppendLine ends each
            ' line with Environment.NewLine.
            Dim calendarInvite = New StringBuilder("BEGIN:VCALENDAR")
            ' Ends the first line, which the constructor wrote without a line break; without it,
            ' PRODID would run onto BEGIN:VCALENDAR.
            calendarInvite.AppendLine()
            calendarInvite.AppendLine("PRODID:-//Inverview//Gmail Calendar Event 1.0//EN")
            calendarInvite.AppendLine("VERSION:2.0")
            calendarInvite.AppendLine("CALSCALE:GREGORIAN")
            calendarInvite.AppendLine("METHOD:REQUEST")
            calendarInvite.AppendLine("BEGIN:VEVENT")
            ' ToUniversalTime treats an Unspecified-kind Date as local time. For example, a 09:30
            ' local start in a UTC+2 zone gives a time part of T073000Z. T and Z are literal
            ' characters in this format string.
            calendarInvite.AppendLine(String.Format("DTSTART:{0:yyyyMMddTHHmmssZ}", StartDate.ToUniversalTime()))
            calendarInvite.AppendLine(String.Format("DTSTAMP:{0:yyyyMMddTHHmmssZ}", DateTime.SpecifyKind(Now, DateTimeKind.Utc)))
            calendarInvite.AppendLine(String.Format("DTEND:{0:yyyyMMddTHHmmssZ}", EndDate.ToUniversalTime()))
            calendarInvite.AppendLine(String.Format("LOCATION:{0}", Location))
            ' A fresh GUID on every call makes each invitation a new event, so sending the same
            ' meeting again adds a second entry rather than updating the first.
            calendarInvite.AppendLine(String.Format("UID:{0}", Guid.NewGuid()))
            ' Line breaks in the message are written as the two characters \n, as calendar text
            ' requires, so they cannot end the DESCRIPTION line early.
            Dim calendarMessage As String = Replace(Replace(srtMessage, vbCrLf, "\n"), vbLf, "\n")
            calendarInvite.AppendLine(String.Format("DESCRIPTION:{0}", calendarMessage))
            ' The escaped text is also offered as an HTML description, so markup in srtMessage
            ' shows in clients that read X-ALT-DESC.
            calendarInvite.AppendLine(String.Format("X-ALT-DESC;FMTTYPE=text/html:{0}", calendarMessage))
            calendarInvite.AppendLine(String.Format("SUMMARY:{0}", srtSubjet))
            calendarInvite.AppendLine(String.Format("ORGANIZER;CN=""{0}"":mailto:{0}", SrtFrom))
            calendarInvite.AppendLine(String.Format("SEQUENCE:0"))
            calendarInvite.AppendLine(String.Format("ATTENDEE;CN=""{0}"";RSVP=TRUE:mailto:{1}", displayNameFrom, SrtFrom))
            calendarInvite.AppendLine("BEGIN:VALARM")
            ' The alarm fires 15 minutes before DTSTART.
            calendarInvite.AppendLine("TRIGGER:-PT15M")
            calendarInvite.AppendLine("ACTION:DISPLAY")
            calendarInvite.AppendLine("DESCRIPTION:Reminder")
            calendarInvite.AppendLine("END:VALARM")
            calendarInvite.AppendLine("END:VEVENT")
            calendarInvite.AppendLine("END:VCALENDAR")

            'save the text file...
            Dim inviteFolder As String = ""
            ' The Temp folder sits beside the assembly that called this method, so callers in
            ' different assemblies may use different Temp folders. The process needs write access
            ' there.
            Dim parentFolder As String = IO.Path.Combine(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetCallingAssembly().Location), "Temp")
            ' Each call writes into its own GUID-named subfolder, so concurrent invitations never
            ' overwrite each other's invite.ics.
            inviteFolder = IO.Path.Combine(parentFolder, Guid.NewGuid().ToString())
            ' CreateDirectory also creates the parent Temp folder when it is missing, which the
            ' sweep in the Finally block relies on when it lists parentFolder.
            If (Not IO.Directory.Exists(inviteFolder)) Then IO.Directory.CreateDirectory(inviteFolder)
            Dim inviteFileName As String = IO.Path.Combine(inviteFolder, "invite.ics")
            ' WriteAllText writes UTF-8 without a byte order mark and replaces any file of the
            ' same name.
            IO.File.WriteAllText(inviteFileName, calendarInvite.ToString())

            'Send Email through SendGrid
            Try
                Dim attachments As List(Of String) = New List(Of String)
                ' inviteFileName is always set by this point, so the list always holds exactly the
                ' one invite.
                If (Not String.IsNullOrWhiteSpace(inviteFileName)) Then
                    attachments.Add(inviteFileName)
                End If
                ' The body goes out as srtMessage itself; only the .ics copy carries the \n
                ' escapes.
                CreateSendGridInstance().SendMail(SrtFrom, displayNameFrom, srTo, srtSubjet, srtMessage, EnableSSL, True, attachments)
            Finally
                ' Finally runs whether the send succeeded or threw, so the invite folder is
                ' cleaned up either way. A send exception still propagates after cleanup.
                Dim parentDir As New DirectoryInfo(parentFolder)
                Dim lstDir() = parentDir.GetDirectories()
                If Not lstDir Is Nothing AndAlso lstDir.Count > 0 Then
                    Dim delFolder As IO.DirectoryInfo
                    For Each delFolder In lstDir
                        ' Sweeps folders left by earlier calls, including ones that ended
                        ' abnormally, once they are a full day old. TimeSpan.Days truncates: a
                        ' folder 23h59m old gives 0 and stays, and one 24h01m old gives 1 and is
                        ' deleted. Folders of calls still running are younger, so they survive.
                        If DateTime.Now.Subtract(delFolder.CreationTime).Days >= 1 Then
                            Try
                                ' Delete failures, such as a file in use or missing rights, are
                                ' swallowed so the sweep cannot replace the send's own outcome.
                                delFolder.Delete(True)
                            Catch : End Try
                        End If
                    Next
                End If

                ' Removes this call's own folder at once instead of leaving it for a later one-day
                ' sweep.
                If Not String.IsNullOrWhiteSpace(inviteFolder) AndAlso Directory.Exists(inviteFolder) Then
                    Try
                        Directory.Delete(inviteFolder, True)
                    Catch : End Try
                End If
            End Try
        Else
            ' Call discards the SMTP member's result; this method's own result stays 0.
            Call CLS_EmailSMTP_BAL.SendNotificationEmail(SMTPServer, SMTPort, SMTP_Login, SMT_Pass, EnableSSL, SrtFrom, srTo,
                                                         displayNameFrom, srtSubjet, srtMessage, StartDate, EndDate, Location)
        End If
    End Function

    ''' <summary>
    ''' Single recipient string with no flags; on SendGrid it uses the five-argument SendMail.
    ''' </summary>
    Public Shared Function SendEmailMessage(
                                          ByVal SMTPServer As String,
                                          ByVal SMTPPort As Integer,
                                          ByVal SMTP_Login As String,
                                          ByVal SMTP_Pass As String,
                                          ByVal strFrom As String,
                                          ByVal displayNameFrom As String,
                                          ByVal strTo As String,
                                          ByVal strSubject As String,
                                          ByVal strMessage As String
                                        ) As Integer
        Try

            ' the email will be sent via SendGrid's WEB API
            Dim EmailSendingMethod As CLS_ENUMERATORS.eEmailSendingMethod = CLS_EmailSendGrid_BAL.GetEmailSendingMethod()

            ' The sender check exists only on this branch. The SMTP branch passes strFrom on as it
            ' is, even when blank, and the SMTP-specific arguments are used only there.
            If (EmailSendingMethod = CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID) Then

                If String.IsNullOrWhiteSpace(strFrom) Then
                    Throw New Exception("No default sender has been configured.")
                End If

                'send through Sendgrid
                CreateSendGridInstance().SendMail(strFrom, displayNameFrom, strTo, strSubject, strMessage)

            Else

                'Send Email through SMTP Client
                Call CLS_EmailSMTP_BAL.SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, strTo, strSubject, strMessage)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same as the single-string form, but the whole array goes to one SendMail call; blank entries
    ''' are not filtered here.
    ''' </summary>
    Public Shared Function SendEmailMessage(
                                          ByVal SMTPServer As String,
                                          ByVal SMTPPort As Integer,
                                          ByVal SMTP_Login As String,
                                          ByVal SMTP_Pass As String,
                                          ByVal strFrom As String,
                                          ByVal displayNameFrom As String,
                                          ByVal strsTo() As String,
                                          ByVal strSubject As String,
                                          ByVal strMessage As String
                                        ) As Integer
        Try

            ' the email will be sent via SendGrid's WEB API
            Dim EmailSendingMethod As CLS_ENUMERATORS.eEmailSendingMethod = CLS_EmailSendGrid_BAL.GetEmailSendingMethod()

            If (EmailSendingMethod = CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID) Then

                If String.IsNullOrWhiteSpace(strFrom) Then
                    Throw New Exception("No default sender has been configured.")
                End If

                'send through Sendgrid
                CreateSendGridInstance().SendMail(strFrom, displayNameFrom, strsTo, strSubject, strMessage)

            Else

                'Send Email through SMTP Client
                Call CLS_EmailSMTP_BAL.SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, strsTo, strSubject, strMessage)

            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' List form of the plain overload; the List is handed on as is, and Nothing is not checked
    ''' here.
    ''' </summary>
    Public Shared Function SendEmailMessage(ByVal SMTPServer As String, ByVal SMTPPort As Integer, ByVal SMTP_Login As String, ByVal SMTP_Pass As String, ByVal strFrom As String, ByVal displayNameFrom As String, ByVal ToList As List(Of String), ByVal strSubject As String, ByVal strMessage As String) As Integer
        Try

            ' the email will be sent via SendGrid's WEB API
            Dim EmailSendingMethod As CLS_ENUMERATORS.eEmailSendingMethod = CLS_EmailSendGrid_BAL.GetEmailSendingMethod()

            If (EmailSendingMethod = CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID) Then

                If String.IsNullOrWhiteSpace(strFrom) Then
                    Throw New Exception("No default sender has been configured.")
                End If

                CreateSendGridInstance().SendMail(strFrom, displayNameFrom, ToList, strSubject, strMessage)

            Else

                'Send Email through SMTP Client
                Call CLS_EmailSMTP_BAL.SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, ToList, strSubject, strMessage)

            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    'ADD HighPriority, UseHTML
    Public Shared Function SendEmailMessage(
                                          ByVal SMTPServer As String,
                                          ByVal SMTPPort As Integer,
                                          ByVal SMTP_Login As String,
                                          ByVal SMTP_Pass As String,
                                          ByVal strFrom As String,
                                          ByVal displayNameFrom As String,
                                          ByVal strTo As String,
                                          ByVal strSubject As String,
                                          ByVal strMessage As String,
                                          ByVal HighPriority As Boolean,
                                          ByVal UseHTML As Boolean
                                        ) As Integer


        ' Adds HighPriority and UseHTML and passes them through unchanged on both paths, for a
        ' single recipient string.
        Try

            ' the email will be sent via SendGrid's WEB API
            Dim EmailSendingMethod As CLS_ENUMERATORS.eEmailSendingMethod = CLS_EmailSendGrid_BAL.GetEmailSendingMethod()

            If (EmailSendingMethod = CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID) Then

                If String.IsNullOrWhiteSpace(strFrom) Then
                    Throw New Exception("No default sender has been configured.")
                End If

                'send through Sendgrid
                CreateSendGridInstance().SendMail(strFrom, displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML)

            Else

                'Send Email through SMTP Client
                Call CLS_EmailSMTP_BAL.SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML)

            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    'ADD HighPriority, UseHTML
    Public Shared Function SendEmailMessage(
                                          ByVal SMTPServer As String,
                                          ByVal SMTPPort As Integer,
                                          ByVal SMTP_Login As String,
                                          ByVal SMTP_Pass As String,
                                          ByVal strFrom As String,
                                          ByVal displayNameFrom As String,
                                          ByVal strsTo() As String,
                                          ByVal strSubject As String,
                                          ByVal strMessage As String,
                                          ByVal HighPriority As Boolean,
                                          ByVal UseHTML As Boolean
                                        ) As Integer
        ' Array form of the priority/HTML overload; both flags are passed through on both paths.
        Try


            ' the email will be sent via SendGrid's WEB API
            Dim EmailSendingMethod As CLS_ENUMERATORS.eEmailSendingMethod = CLS_EmailSendGrid_BAL.GetEmailSendingMethod()

            If (EmailSendingMethod = CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID) Then

                If String.IsNullOrWhiteSpace(strFrom) Then
                    Throw New Exception("No default sender has been configured.")
                End If

                CreateSendGridInstance().SendMail(strFrom, displayNameFrom, strsTo, strSubject, strMessage, HighPriority, UseHTML)
            Else

                'Send Email through SMTP Client
                Call CLS_EmailSMTP_BAL.SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, strsTo, strSubject, strMessage, HighPriority, UseHTML)

            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sending EMail
    ''' </summary>
    Public Shared Function SendEmailMessage(ByVal SMTPServer As String,
                                            ByVal SMTPPort As Integer,
                                            ByVal SMTP_Login As String,
                                            ByVal SMTP_Pass As String,
                                            ByVal strFrom As String,
                                            ByVal displayNameFrom As String,
                                            ByVal ToList As List(Of String),
                                            ByVal strSubject As String,
                                            ByVal strMessage As String,
                                            ByVal HighPriority As Boolean,
                                            ByVal UseHTML As Boolean
                                            ) As Integer

        ' List form of the priority/HTML overload; both flags are passed through on both paths.
        Try

            ' the email will be sent via SendGrid's WEB API
            Dim EmailSendingMethod As CLS_ENUMERATORS.eEmailSendingMethod = CLS_EmailSendGrid_BAL.GetEmailSendingMethod()

            If (EmailSendingMethod = CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID) Then

                If String.IsNullOrWhiteSpace(strFrom) Then
                    Throw New Exception("No default sender has been configured.")
                End If

                CreateSendGridInstance().SendMail(strFrom, displayNameFrom, ToList, strSubject, strMessage, HighPriority, UseHTML)
            Else
                ' Send a regular mail  with SMTP Client
                Call CLS_EmailSMTP_BAL.SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, ToList, strSubject, strMessage, HighPriority, UseHTML)

            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    'ADD HighPriority, UseHTML, AttachFileList
    Public Shared Function SendEmailMessage(
                                          ByVal SMTPServer As String,
                                          ByVal SMTPPort As Integer,
                                          ByVal SMTP_Login As String,
                                          ByVal SMTP_Pass As String,
                                          ByVal strFrom As String,
                                          ByVal displayNameFrom As String,
                                          ByVal strTo As String,
                                          ByVal strSubject As String,
                                          ByVal strMessage As String,
                                          ByVal HighPriority As Boolean,
                                          ByVal UseHTML As Boolean,
                                          ByVal AttachFileList As List(Of String)
                                        ) As Integer

        ' Adds an attachment list. Entries are not checked for blanks or existence here; that is
        ' left to the helper that receives them.
        Try


            Dim EmailSendingMethod As CLS_ENUMERATORS.eEmailSendingMethod = CLS_EmailSendGrid_BAL.GetEmailSendingMethod()

            If (EmailSendingMethod = CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID) Then

                If String.IsNullOrWhiteSpace(strFrom) Then
                    Throw New Exception("No default sender has been configured.")
                End If

                'SEND EMAIL THROUGH SendGrid
                CreateSendGridInstance().SendMail(strFrom, displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML, AttachFileList)
            Else

                'SEND EMAIL THROUGH THE LOCAL SMTP CLIENT
                Call CLS_EmailSMTP_BAL.SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML, AttachFileList)
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    'ADD HighPriority, UseHTML, AttachFileList
    Public Shared Function SendEmailMessage(
                                          ByVal SMTPServer As String,
                                          ByVal SMTPPort As Integer,
                                          ByVal SMTP_Login As String,
                                          ByVal SMTP_Pass As String,
                                          ByVal strFrom As String,
                                          ByVal displayNameFrom As String,
                                          ByVal ToList As List(Of String),
                                          ByVal strSubject As String,
                                          ByVal strMessage As String,
                                          ByVal HighPriority As Boolean,
                                          ByVal UseHTML As Boolean,
                                          ByVal AttachFileList As List(Of String)
                                        ) As Integer

        ' List-of-recipients form of the attachment overload; attachments are passed on untouched.
        Try

            ' the email will be sent via SendGrid's WEB API
            Dim EmailSendingMethod As CLS_ENUMERATORS.eEmailSendingMethod = CLS_EmailSendGrid_BAL.GetEmailSendingMethod()

            If (EmailSendingMethod = CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID) Then

                If String.IsNullOrWhiteSpace(strFrom) Then
                    Throw New Exception("No default sender has been configured.")
                End If

                'SEND EMAIL THROUGH SendGrid
                CreateSendGridInstance().SendMail(strFrom, displayNameFrom, ToList, strSubject, strMessage, HighPriority, UseHTML, AttachFileList)
            Else

                'SEND EMAIL THROUGH THE LOCAL SMTP CLIENT
                Call CLS_EmailSMTP_BAL.SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, ToList, strSubject, strMessage, HighPriority, UseHTML, AttachFileList)
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    'ADD HighPriority, UseHTML, AttachFileList, EnableSSL
    Public Shared Function SendEmailMessage(
                                          ByVal SMTPServer As String,
                                          ByVal SMTPPort As Integer,
                                          ByVal SMTP_Login As String,
                                          ByVal SMTP_Pass As String,
                                          ByVal strFrom As String,
                                          ByVal displayNameFrom As String,
                                          ByVal ToList As List(Of String),
                                          ByVal strSubject As String,
                                          ByVal strMessage As String,
                                          ByVal HighPriority As Boolean,
                                          ByVal UseHTML As Boolean,
                                          ByVal AttachFileList As List(Of String),
                                          ByVal EnableSSL As Boolean
                                        ) As Integer

        ' Adds EnableSSL as the last argument on both paths; on the SendGrid path it is simply
        ' forwarded to SendMail.
        Try

            Dim EmailSendingMethod As CLS_ENUMERATORS.eEmailSendingMethod = CLS_EmailSendGrid_BAL.GetEmailSendingMethod()

            If (EmailSendingMethod = CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID) Then

                If String.IsNullOrWhiteSpace(strFrom) Then
                    Throw New Exception("No default sender has been configured.")
                End If

                'send email through SendGrid
                CreateSendGridInstance().SendMail(strFrom, displayNameFrom, ToList, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, EnableSSL)
            Else
                'send the email through the SMPT Client
                Call CLS_EmailSMTP_BAL.SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, ToList, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, EnableSSL)
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    'ADD HighPriority, UseHTML, AttachFileList, EnableSSL, SendMultipleEmails 
    Public Shared Function SendEmailMessage(
                                          ByVal SmtpServer As String,
                                          ByVal SmtpPort As Integer,
                                          ByVal SmtpLogin As String,
                                          ByVal SmtpPass As String,
                                          ByVal strFrom As String,
                                          ByVal displayNameFrom As String,
                                          ByVal strTo() As String,
                                          ByVal strSubject As String,
                                          ByVal strMessage As String,
                                          ByVal HighPriority As Boolean,
                                          ByVal UseHTML As Boolean,
                                          ByVal AttachFileList() As String,
                                          ByVal EnableSSL As Boolean,
                                          ByVal SendMultipleEmails As Boolean
                                        ) As Integer
        ' With SendMultipleEmails set, each non-blank address gets its own message, so recipients
        ' do not see one another. For example, three entries with the middle one blank give two
        ' SendMail calls, each with a one-element array. Without the flag, the whole array goes in
        ' one call, blanks included.
        Try
            Dim receiver As String
            Dim receivers() As String
            ' the email will be sent via SendGrid's WEB API
            Dim EmailSendingMethod As CLS_ENUMERATORS.eEmailSendingMethod = CLS_EmailSendGrid_BAL.GetEmailSendingMethod()

            If (EmailSendingMethod = CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID) Then

                If String.IsNullOrWhiteSpace(strFrom) Then
                    Throw New Exception("No default sender has been configured.")
                End If
                ' One helper serves every loop pass, so the configuration lookup in
                ' CreateSendGridInstance runs once per call. An exception midway stops the loop:
                ' earlier recipients already have their mail and later ones get none.
                Dim SendGridMail = CreateSendGridInstance()
                'send the email through SendGrid
                If (SendMultipleEmails) Then
                    For Each receiver In strTo
                        If Not String.IsNullOrWhiteSpace(receiver) Then
                            receivers = {receiver}
                            SendGridMail.SendMail(strFrom, displayNameFrom, receivers, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, EnableSSL)
                        End If
                    Next
                Else
                    SendGridMail.SendMail(strFrom, displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, EnableSSL)
                End If

            Else
                'Send the Email through the SMTP Client
                Call CLS_EmailSMTP_BAL.SendEmailMessage(SmtpServer, SmtpPort, SmtpLogin, SmtpPass, strFrom, displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, EnableSSL, SendMultipleEmails)
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Array form without the per-recipient option; the SendGrid branch makes a single SendMail
    ''' call with the whole array.
    ''' </summary>
    Public Shared Function SendEmailMessage(
                                          ByVal SmtpServer As String,
                                          ByVal SmtpPort As Integer,
                                          ByVal SmtpLogin As String,
                                          ByVal SmtpPass As String,
                                          ByVal strFrom As String,
                                          ByVal displayNameFrom As String,
                                          ByVal strTo() As String,
                                          ByVal strSubject As String,
                                          ByVal strMessage As String,
                                          ByVal HighPriority As Boolean,
                                          ByVal UseHTML As Boolean,
                                          ByVal AttachFileList() As String,
                                          ByVal EnableSSL As Boolean
                                        ) As Integer
        Try


            ' the email will be sent via SendGrid's WEB API
            Dim EmailSendingMethod As CLS_ENUMERATORS.eEmailSendingMethod = CLS_EmailSendGrid_BAL.GetEmailSendingMethod()

            If (EmailSendingMethod = CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID) Then

                If String.IsNullOrWhiteSpace(strFrom) Then
                    Throw New Exception("No default sender has been configured.")
                End If

                'send email through SendGrid
                CreateSendGridInstance().SendMail(strFrom, displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, EnableSSL)
            Else
                'Send the Email through the SMTP Client
                Call CLS_EmailSMTP_BAL.SendEmailMessage(SmtpServer, SmtpPort, SmtpLogin, SmtpPass, strFrom, displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, EnableSSL)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    'ADD HighPriority, UseHTML, AttachFileList, EnableSSL, ToListCC
    Public Shared Function SendEmailMessage(
                                        ByVal SMTPServer As String,
                                        ByVal SMTPPort As Integer,
                                        ByVal SMTP_Login As String,
                                        ByVal SMTP_Pass As String,
                                        ByVal strFrom As String,
                                        ByVal displayNameFrom As String,
                                        ByVal ToList As List(Of String),
                                        ByVal strSubject As String,
                                        ByVal strMessage As String,
                                        ByVal HighPriority As Boolean,
                                        ByVal UseHTML As Boolean,
                                        ByVal AttachFileList As List(Of String),
                                        ByVal EnableSSL As Boolean,
                                        ByVal ToListCC As List(Of String)
                                    ) As Integer

        ' Adds a CC list as the last argument on both paths. It is not checked here, so Nothing is
        ' passed on as is.
        Try

            Dim EmailSendingMethod As CLS_ENUMERATORS.eEmailSendingMethod = CLS_EmailSendGrid_BAL.GetEmailSendingMethod()

            If (EmailSendingMethod = CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID) Then

                If String.IsNullOrWhiteSpace(strFrom) Then
                    Throw New Exception("No default sender has been configured.")
                End If

                CreateSendGridInstance().SendMail(strFrom, displayNameFrom, ToList, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, EnableSSL, ToListCC)

            Else

                CLS_EmailSMTP_BAL.SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, ToList, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, EnableSSL, ToListCC)

            End If


        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Array form of the CC overload; strToCC is passed on unchecked as the last argument on both
    ''' paths.
    ''' </summary>
    Public Shared Function SendEmailMessage(
                                       ByVal SmtpServer As String,
                                       ByVal SmtpPort As Integer,
                                       ByVal SmtpLogin As String,
                                       ByVal SmtpPass As String,
                                       ByVal strFrom As String,
                                       ByVal displayNameFrom As String,
                                       ByVal strTo() As String,
                                       ByVal strSubject As String,
                                       ByVal strMessage As String,
                                       ByVal HighPriority As Boolean,
                                       ByVal UseHTML As Boolean,
                                       ByVal AttachFileList() As String,
                                       ByVal EnableSSL As Boolean,
                                       ByVal strToCC() As String
                                   ) As Integer

        Try

            Dim EmailSendingMethod As CLS_ENUMERATORS.eEmailSendingMethod = CLS_EmailSendGrid_BAL.GetEmailSendingMethod()

            If (EmailSendingMethod = CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID) Then

                If String.IsNullOrWhiteSpace(strFrom) Then
                    Throw New Exception("No default sender has been configured.")
                End If

                CreateSendGridInstance().SendMail(strFrom, displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, EnableSSL, strToCC)

            Else

                CLS_EmailSMTP_BAL.SendEmailMessage(SmtpServer, SmtpPort, SmtpLogin, SmtpPass, strFrom, displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, EnableSSL, strToCC)

            End If


        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Takes all settings from one CLS_EmailSenderInfo. On the SendGrid path it filters
    ''' attachments, then sends one message per non-blank receiver with the priority argument fixed
    ''' to True. On the SMTP path it hands the object over unfiltered. No Return runs, so the result
    ''' is 0 when the call completes.
    ''' </summary>
    Public Function SendEmailMessage(ByVal EmailConfiguration As EntityObjects.CLS_EmailSenderInfo) As Integer
        Dim attachments() As String
        Dim attachment As String
        Dim receiver As String
        Dim SendGridMail As CLS_EmailSendGrid_BAL
        Dim receivers() As String

        Try

            Dim EmailSendingMethod As CLS_ENUMERATORS.eEmailSendingMethod = CLS_EmailSendGrid_BAL.GetEmailSendingMethod()

            If (EmailSendingMethod = CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID) Then

                ' OrElse short-circuits, so a Nothing configuration raises this message rather
                ' than a NullReferenceException. On the SMTP branch, Nothing is passed on
                ' unchecked.
                If EmailConfiguration Is Nothing OrElse String.IsNullOrWhiteSpace(EmailConfiguration.Sender) Then
                    Throw New Exception("No default sender has been configured.")
                End If

                ' Starts as an empty array, not Nothing, so SendMail always gets an array even
                ' when nothing survives the filter.
                attachments = New String() {}
                If EmailConfiguration.AttachmentList IsNot Nothing AndAlso EmailConfiguration.AttachmentList.Count > 0 Then
                    For Each attachment In EmailConfiguration.AttachmentList
                        ' Blank paths and paths that do not name an existing file are dropped
                        ' without any error, so a mistyped path just means a missing attachment.
                        If Not String.IsNullOrWhiteSpace(attachment) AndAlso IO.File.Exists(attachment) Then
                            ' Grows the array by one for each kept file. ReDim Preserve
                            ' attachments(n) makes n+1 slots and the new last slot is filled; two
                            ' existing files out of three listed give a two-element array.
                            ReDim Preserve attachments(attachments.Length)
                            attachments(attachments.Length - 1) = attachment
                        End If
                    Next
                End If

                'send one email per receiver through SendGrid
                SendGridMail = CreateSendGridInstance()
                ' ReceiverList must not be Nothing, because For Each over Nothing throws. A
                ' failure on one receiver stops the loop, so later receivers get nothing.
                For Each receiver In EmailConfiguration.ReceiverList
                    If Not String.IsNullOrWhiteSpace(receiver) Then
                        receivers = {receiver}
                        ' The True in the priority position means every message on this path goes
                        ' out flagged as high priority.
                        SendGridMail.SendMail(EmailConfiguration.Sender, EmailConfiguration.DisplayName, receivers, EmailConfiguration.Subject, EmailConfiguration.Body, True, EmailConfiguration.UseHtml, attachments, EmailConfiguration.EnableSSL)
                    End If
                Next
            Else
                'Send the Email through the SMTP Client
                Dim oBal As CLS_EmailSMTP_BAL = New CLS_EmailSMTP_BAL()
                ' The configuration object goes to CLS_EmailSMTP_BAL unchanged; the attachment
                ' filtering and per-receiver split above apply only to SendGrid.
                oBal.SendEmailMessage(EmailConfiguration)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Delegates to CLS_EmailSMTP_BAL.SendEmailByOutlook without asking for the sending method.
    ''' </summary>
    Public Shared Function SendEmailByOutlook(ByVal sSubject As String, ByVal sBody As String, ByVal sTo As List(Of String), ByVal sCC As List(Of String), ByVal AttachFileList As List(Of String)) As Integer
        Try
            Call CLS_EmailSMTP_BAL.SendEmailByOutlook(sSubject, sBody, sTo, sCC, AttachFileList)
        Catch ex As Exception
            ' Rewraps any failure as a plain Exception with the same message. The original type
            ' and inner exception are lost, so callers can only tell errors apart by message text.
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds a CLS_EmailSenderInfo and sends it through the instance SendEmailMessage, which still
    ''' picks the path with GetEmailSendingMethod. With the SMTP setting, the mail therefore goes
    ''' out over SMTP using the given server values. Declared without As, so it returns Object, here
    ''' Nothing.
    ''' </summary>
    Public Shared Function SendEmailBySendGrid(
                         ByVal SmtpServer As String,
                         ByVal SmtpPort As Integer,
                         ByVal SmtpLogin As String,
                         ByVal SmtpPass As String,
                         ByVal sSubject As String,
                         ByVal sBody As String,
                         ByVal sFrom As String,
                         ByVal sFromName As String,
                         ByVal sTo As List(Of String),
                         ByVal sCC As List(Of String),
                         ByVal AttachFileList As List(Of String)
                        )
        Dim EmailConfiguration As EntityObjects.CLS_EmailSenderInfo
        Dim ReceiverList As Specialized.StringCollection
        Dim AttachmentList As Specialized.StringCollection

        Try

            Dim oEmailCls As CLS_Email = New CLS_Email

            EmailConfiguration = New EntityObjects.CLS_EmailSenderInfo
            EmailConfiguration.SmtpServer = SmtpServer
            EmailConfiguration.SmtpPort = SmtpPort
            EmailConfiguration.SmtpLogin = SmtpLogin
            EmailConfiguration.SmtpPassword = SmtpPass
            ' sFrom, sBody and sFromName must not be Nothing: Trim on Nothing throws, and the
            ' Catch turns that into a plain Exception.
            EmailConfiguration.Sender = sFrom.Trim()
            EmailConfiguration.Subject = sSubject
            EmailConfiguration.UseHtml = True
            ' Adds a fixed HTML signature after the trimmed body; UseHtml is set to True above, so
            ' the br tags render as line breaks.
            EmailConfiguration.Body = sBody.Trim() + "<br/>--<br/><strong style='color: gray'>EVRERA TEAM</strong>"
            EmailConfiguration.DisplayName = sFromName.Trim()
            ' SSL is always on for this entry point, whatever the server.
            EmailConfiguration.EnableSSL = True

            AttachmentList = New Specialized.StringCollection
            Dim item As String
            If AttachFileList IsNot Nothing AndAlso AttachFileList.Count > 0 Then
                For Each item In AttachFileList
                    ' Only Nothing and empty entries are dropped here. Whitespace-only paths pass,
                    ' and on the SendGrid path they are removed later by the IsNullOrWhiteSpace
                    ' and File.Exists checks.
                    If item IsNot Nothing AndAlso item <> String.Empty Then
                        AttachmentList.Add(item)
                    End If
                Next
            End If
            EmailConfiguration.AttachmentList = AttachmentList

            ReceiverList = New Specialized.StringCollection
            Dim email As String
            ' sTo and sCC must not be Nothing, and no entry may be Nothing, since Trim would
            ' throw. CC addresses join the same receiver list, so on SendGrid each gets its own
            ' message rather than a copy. An address in both lists is not deduplicated and
            ' receives two messages.
            For Each email In sTo
                ReceiverList.Add(email.Trim())
            Next

            For Each email In sCC
                ReceiverList.Add(email.Trim())
            Next

            EmailConfiguration.ReceiverList = ReceiverList

            ' An instance is needed here because this SendEmailMessage overload is not Shared.
            oEmailCls.SendEmailMessage(EmailConfiguration)

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Always uses the SMTP class's validation, whichever sending method is configured.
    ''' </summary>
    Public Function IsValidForSend(ByVal EmailConfiguration As EntityObjects.CLS_EmailSenderInfo) As Boolean
        Dim oBal As CLS_EmailSMTP_BAL = New CLS_EmailSMTP_BAL()
        Return oBal.IsValidForSend(EmailConfiguration)
    End Function

    'This method is to check if email address has a valid address
    Public Shared Function IsValidEmailAddress(ByVal EmailAddress As String) As Boolean
        ' Delegates directly, so the rules for a valid address live in CLS_EmailSMTP_BAL.
        Return CLS_EmailSMTP_BAL.IsValidEmailAddress(EmailAddress)
    End Function

    Public Shared Function PerformMailTo(ByVal EmailAddress As String, Optional ByVal Subject As String = "", Optional ByVal Body As String = "") As Boolean
        ' Delegates directly; Subject and Body default to empty strings when omitted.
        Return CLS_EmailSMTP_BAL.PerformMailTo(EmailAddress, Subject, Body)
    End Function

    ''' <summary>
    ''' Fetches the SendGrid configuration on every call and builds a new helper from it. Any
    ''' failure, including a missing entry, is rethrown as a plain Exception carrying only the
    ''' message.
    ''' </summary>
    Private Shared Function CreateSendGridInstance() As CLS_EmailSendGrid_BAL
        Try
            ' create an instance of the SendGrid helper class
            Dim defaultSender = CLS_EmailSendGrid_BAL.GetConfigSendGrid()
            ' The entry under CfgValue is passed as the helper's first constructor argument.
            ' Option Strict Off lets these indexed values be assigned to String without an
            ' explicit cast.
            Dim sendGridAPIKey As String = defaultSender("CfgValue")
            Dim defaultSenderName As String = defaultSender("SenderName")
            Return New CLS_EmailSendGrid_BAL(sendGridAPIKey, defaultSenderName)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

#End Region


End Class

End Namespace
