' Stands in for SendGridManager.Implementations.GeneralProcess, the SendGrid mail sender that
' BusinessLayer.CLS_EmailSendGrid_BAL wraps. It hands each mail on to the SendGrid package
' (SendGridClient.SendEmailAsync). The API address is the package's own unless the setting
' SENDGRID_HOST (an environment variable, e.g. http://127.0.0.1:PORT) points it elsewhere,
' such as the local API in Api/.
Imports System.IO
Imports SendGrid
Imports SendGrid.Helpers.Mail

Namespace Implementations
    Public Class GeneralProcess
        Private ReadOnly _apiKey As String
        Private _sender As String

        Public Sub New(Sender As String)
            _sender = Sender
        End Sub

        Public Sub New(ApiKey As String, Sender As String)
            _apiKey = ApiKey
            _sender = Sender
        End Sub

        Public Sub SetSender(sender As String)
            _sender = sender
        End Sub

        ' With a From address.
        Public Function SendMail(strFrom As String, displayNameFrom As String, strTo As String, strSubject As String, strMessage As String) As Task(Of (Sended As Boolean, Message As String))
            Return Send(strFrom, displayNameFrom, {strTo}, strSubject, strMessage, False, False, Nothing, Nothing)
        End Function
        Public Function SendMail(strFrom As String, displayNameFrom As String, strTo As String(), strSubject As String, strMessage As String) As Task(Of (Sended As Boolean, Message As String))
            Return Send(strFrom, displayNameFrom, strTo, strSubject, strMessage, False, False, Nothing, Nothing)
        End Function
        Public Function SendMail(strFrom As String, displayNameFrom As String, toList As List(Of String), strSubject As String, strMessage As String) As Task(Of (Sended As Boolean, Message As String))
            Return Send(strFrom, displayNameFrom, toList, strSubject, strMessage, False, False, Nothing, Nothing)
        End Function
        Public Function SendMail(strFrom As String, displayNameFrom As String, strTo As String, strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean) As Task(Of (Sended As Boolean, Message As String))
            Return Send(strFrom, displayNameFrom, {strTo}, strSubject, strMessage, highPriority, useHtml, Nothing, Nothing)
        End Function
        Public Function SendMail(strFrom As String, displayNameFrom As String, strTo As String(), strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean) As Task(Of (Sended As Boolean, Message As String))
            Return Send(strFrom, displayNameFrom, strTo, strSubject, strMessage, highPriority, useHtml, Nothing, Nothing)
        End Function
        Public Function SendMail(strFrom As String, displayNameFrom As String, toList As List(Of String), strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean) As Task(Of (Sended As Boolean, Message As String))
            Return Send(strFrom, displayNameFrom, toList, strSubject, strMessage, highPriority, useHtml, Nothing, Nothing)
        End Function
        Public Function SendMail(strFrom As String, displayNameFrom As String, strTo As String, strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean, attachFileList As List(Of String)) As Task(Of (Sended As Boolean, Message As String))
            Return Send(strFrom, displayNameFrom, {strTo}, strSubject, strMessage, highPriority, useHtml, attachFileList, Nothing)
        End Function
        Public Function SendMail(strFrom As String, displayNameFrom As String, toList As List(Of String), strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean, attachFileList As List(Of String)) As Task(Of (Sended As Boolean, Message As String))
            Return Send(strFrom, displayNameFrom, toList, strSubject, strMessage, highPriority, useHtml, attachFileList, Nothing)
        End Function
        Public Function SendMail(strFrom As String, displayNameFrom As String, toList As List(Of String), strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean, attachFileList As List(Of String), enableSsl As Boolean) As Task(Of (Sended As Boolean, Message As String))
            Return Send(strFrom, displayNameFrom, toList, strSubject, strMessage, highPriority, useHtml, attachFileList, Nothing)
        End Function
        Public Function SendMail(strFrom As String, displayNameFrom As String, strTo As String(), strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean, attachFileList As String(), enableSsl As Boolean) As Task(Of (Sended As Boolean, Message As String))
            Return Send(strFrom, displayNameFrom, strTo, strSubject, strMessage, highPriority, useHtml, attachFileList, Nothing)
        End Function
        Public Function SendMail(strFrom As String, displayNameFrom As String, toList As List(Of String), strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean, attachFileList As List(Of String), enableSsl As Boolean, toListCc As List(Of String)) As Task(Of (Sended As Boolean, Message As String))
            Return Send(strFrom, displayNameFrom, toList, strSubject, strMessage, highPriority, useHtml, attachFileList, toListCc)
        End Function
        Public Function SendMail(strFrom As String, displayNameFrom As String, strTo As String(), strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean, attachFileList As String(), enableSsl As Boolean, strToCc As String()) As Task(Of (Sended As Boolean, Message As String))
            Return Send(strFrom, displayNameFrom, strTo, strSubject, strMessage, highPriority, useHtml, attachFileList, strToCc)
        End Function

        ' Without a From address: the sender given at construction or by SetSender is used.
        Public Function SendMail(displayNameFrom As String, strTo As String, strSubject As String, strMessage As String) As Task(Of (Sended As Boolean, Message As String))
            Return Send(_sender, displayNameFrom, {strTo}, strSubject, strMessage, False, False, Nothing, Nothing)
        End Function
        Public Function SendMail(displayNameFrom As String, strTo As String(), strSubject As String, strMessage As String) As Task(Of (Sended As Boolean, Message As String))
            Return Send(_sender, displayNameFrom, strTo, strSubject, strMessage, False, False, Nothing, Nothing)
        End Function
        Public Function SendMail(displayNameFrom As String, toList As List(Of String), strSubject As String, strMessage As String) As Task(Of (Sended As Boolean, Message As String))
            Return Send(_sender, displayNameFrom, toList, strSubject, strMessage, False, False, Nothing, Nothing)
        End Function
        Public Function SendMail(displayNameFrom As String, strTo As String, strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean) As Task(Of (Sended As Boolean, Message As String))
            Return Send(_sender, displayNameFrom, {strTo}, strSubject, strMessage, highPriority, useHtml, Nothing, Nothing)
        End Function
        Public Function SendMail(displayNameFrom As String, strTo As String(), strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean) As Task(Of (Sended As Boolean, Message As String))
            Return Send(_sender, displayNameFrom, strTo, strSubject, strMessage, highPriority, useHtml, Nothing, Nothing)
        End Function
        Public Function SendMail(displayNameFrom As String, toList As List(Of String), strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean) As Task(Of (Sended As Boolean, Message As String))
            Return Send(_sender, displayNameFrom, toList, strSubject, strMessage, highPriority, useHtml, Nothing, Nothing)
        End Function
        Public Function SendMail(displayNameFrom As String, strTo As String, strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean, attachFileList As List(Of String)) As Task(Of (Sended As Boolean, Message As String))
            Return Send(_sender, displayNameFrom, {strTo}, strSubject, strMessage, highPriority, useHtml, attachFileList, Nothing)
        End Function
        Public Function SendMail(displayNameFrom As String, toList As List(Of String), strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean, attachFileList As List(Of String)) As Task(Of (Sended As Boolean, Message As String))
            Return Send(_sender, displayNameFrom, toList, strSubject, strMessage, highPriority, useHtml, attachFileList, Nothing)
        End Function
        Public Function SendMail(displayNameFrom As String, toList As List(Of String), strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean, attachFileList As List(Of String), enableSsl As Boolean) As Task(Of (Sended As Boolean, Message As String))
            Return Send(_sender, displayNameFrom, toList, strSubject, strMessage, highPriority, useHtml, attachFileList, Nothing)
        End Function
        Public Function SendMail(displayNameFrom As String, strTo As String(), strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean, attachFileList As String(), enableSsl As Boolean) As Task(Of (Sended As Boolean, Message As String))
            Return Send(_sender, displayNameFrom, strTo, strSubject, strMessage, highPriority, useHtml, attachFileList, Nothing)
        End Function
        Public Function SendMail(displayNameFrom As String, toList As List(Of String), strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean, attachFileList As List(Of String), enableSsl As Boolean, toListCc As List(Of String)) As Task(Of (Sended As Boolean, Message As String))
            Return Send(_sender, displayNameFrom, toList, strSubject, strMessage, highPriority, useHtml, attachFileList, toListCc)
        End Function
        Public Function SendMail(displayNameFrom As String, strTo As String(), strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean, attachFileList As String(), enableSsl As Boolean, strToCc As String()) As Task(Of (Sended As Boolean, Message As String))
            Return Send(_sender, displayNameFrom, strTo, strSubject, strMessage, highPriority, useHtml, attachFileList, strToCc)
        End Function

        ' Builds one SendGrid message (all To addresses in one personalization, CC beside them)
        ' and posts it. The API is HTTP, so enableSsl has no part in it.
        Private Async Function Send(from As String, displayName As String, tos As IEnumerable(Of String), subject As String, body As String,
                                    highPriority As Boolean, useHtml As Boolean, attachments As IEnumerable(Of String), ccs As IEnumerable(Of String)) As Task(Of (Sended As Boolean, Message As String))
            Try
                Dim msg As New SendGridMessage()
                msg.SetFrom(New EmailAddress(from, displayName))
                For Each t In tos.Where(Function(a) Not String.IsNullOrWhiteSpace(a))
                    msg.AddTo(t.Trim())
                Next
                If ccs IsNot Nothing Then
                    For Each c In ccs.Where(Function(a) Not String.IsNullOrWhiteSpace(a))
                        msg.AddCc(c.Trim())
                    Next
                End If
                msg.SetSubject(subject)
                If useHtml Then msg.HtmlContent = body Else msg.PlainTextContent = body
                If highPriority Then
                    msg.AddHeader("X-Priority", "1")
                    msg.AddHeader("Importance", "high")
                End If
                If attachments IsNot Nothing Then
                    For Each f In attachments.Where(Function(a) Not String.IsNullOrWhiteSpace(a))
                        msg.AddAttachment(Path.GetFileName(f), Convert.ToBase64String(File.ReadAllBytes(f)))
                    Next
                End If

                Dim client As New SendGridClient(_apiKey, Environment.GetEnvironmentVariable("SENDGRID_HOST"))
                Dim response = Await client.SendEmailAsync(msg).ConfigureAwait(False)
                If response.IsSuccessStatusCode Then Return (True, String.Format("Sent ({0})", CInt(response.StatusCode)))
                Dim detail = Await response.Body.ReadAsStringAsync().ConfigureAwait(False)
                Return (False, String.Format("{0} {1}", CInt(response.StatusCode), detail))
            Catch ex As Exception
                Return (False, ex.Message)
            End Try
        End Function
    End Class
End Namespace
