Imports System.Collections.Specialized

Namespace EntityObjects
    ''' <summary>
    ''' The settings of one e-mail send that CLS_Email and CLS_EmailSMTP_BAL fill and read: the SMTP
    ''' server and login, the sender, the message and its receivers and attachments.
    ''' </summary>
    Public Class CLS_EmailSenderInfo
        Public Property SmtpServer As String
        Public Property SmtpPort As Integer
        Public Property SmtpLogin As String
        Public Property SmtpPassword As String
        Public Property EnableSSL As Boolean
        Public Property Sender As String
        Public Property DisplayName As String
        Public Property ReceiverList As StringCollection
        Public Property Subject As String
        Public Property Body As String
        Public Property UseHtml As Boolean
        Public Property HighPriority As Boolean
        Public Property AttachmentList As StringCollection
    End Class
End Namespace
