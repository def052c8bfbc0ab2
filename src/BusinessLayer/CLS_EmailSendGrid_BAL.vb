' Sends email through a shared GeneralProcess object and reads mail delivery settings from a
' database table. Each constructor fixes the sender address, and optionally an API key, when it
' builds that GeneralProcess. Every SendMail overload forwards its arguments to the matching
' GeneralProcess.SendMail and waits for it on a thread-pool task. It then turns the returned
' (Sended, Message) tuple into a ResultEmail through GetResultEmail. Two shared functions work
' without an instance: GetEmailSendingMethod chooses between SMTP and SENDGRID from the table, and
' GetConfigSendGrid returns the first matching settings row with its password decrypted.
Imports LORVAVEX.EVRERA.CLS_ENUMERATORS
Imports LORVAVEX.EVRERA.DataAccess
Imports SendGridManager.Implementations

Namespace BusinessLayer
''' <summary>
''' Callers block until each send finishes, since no overload returns a task.
''' </summary>
Public Class CLS_EmailSendGrid_BAL
    ''' <summary>
    ''' Created once per instance and reused by every send, so a sender changed through SetSender
    ''' applies to all later calls on this instance.
    ''' </summary>
    Private ReadOnly _General As GeneralProcess
    Private ReadOnly _sender As String
    ''' <summary>
    ''' Only the two-argument constructor assigns this; the other constructors leave it Nothing and
    ''' build GeneralProcess without a key.
    ''' </summary>
    Private ReadOnly _apiKey As String

    ''' <summary>
    ''' Uses a fixed default sender address when the caller gives none.
    ''' </summary>
    Public Sub New()
        _sender = "notificaciones@correo.example"
        _General = New GeneralProcess(_sender)
    End Sub

    Public Sub New(Sender As String)
        _sender = Sender
        _General = New GeneralProcess(_sender)
    End Sub

    ''' <summary>
    ''' The key is handed to GeneralProcess together with the sender; apart from that, this class
    ''' does not read it.
    ''' </summary>
    Public Sub New(ApiKey As String, Sender As String)
        _apiKey = ApiKey
        _sender = Sender
        _General = New GeneralProcess(_apiKey, _sender)
    End Sub

    ''' <summary>
    ''' Reflects only the constructor argument, or the default address.
    ''' </summary>
    Public ReadOnly Property sender As String
        Get
            Return _sender
        End Get
    End Property
    ''' <summary>
    ''' Forwards to GeneralProcess alone; _sender and the sender property keep their earlier value,
    ''' so they can differ from what GeneralProcess now holds.
    ''' </summary>
    Public Sub SetSender(sender As String)
        _General.SetSender(sender)
    End Sub

    ''' <summary>
    ''' Pattern shared by every overload: Task.Run runs the GeneralProcess call on the thread pool,
    ''' and GetAwaiter().GetResult() blocks the caller until it ends. Any exception the send raised
    ''' is rethrown directly rather than wrapped in an AggregateException. The tuple result then
    ''' goes to GetResultEmail.
    ''' </summary>
    Public Function SendMail(strFrom As String, displayNameFrom As String, strTo As String(), strSubject As String, strMessage As String) As ResultEmail
        Return GetResultEmail(Task.Run(Function() _General.SendMail(strFrom, displayNameFrom, strTo, strSubject, strMessage)).GetAwaiter().GetResult())
    End Function

    ''' <summary>
    ''' Adds priority, HTML body, attachment paths, the SSL flag and a Cc array; all are passed
    ''' through unchanged.
    ''' </summary>
    Public Function SendMail(strFrom As String, displayNameFrom As String, strTo As String(), strSubject As String, strMessage As String,
                             highPriority As Boolean, useHtml As Boolean, attachFileList As String(),
                             enableSsl As Boolean, strToCc As String()) As ResultEmail
        Return GetResultEmail(Task.Run(Function() _General.SendMail(strFrom, displayNameFrom, strTo, strSubject, strMessage, highPriority, useHtml, attachFileList, enableSsl, strToCc)).GetAwaiter().GetResult())
    End Function

    ''' <summary>
    ''' Same options as the array version above, but recipients, attachments and Cc come as List(Of
    ''' String).
    ''' </summary>
    Public Function SendMail(strFrom As String, displayNameFrom As String, toList As List(Of String), strSubject As String, strMessage As String,
                             highPriority As Boolean, useHtml As Boolean, attachFileList As List(Of String), enableSsl As Boolean, toListCc As List(Of String)) As ResultEmail
        Return GetResultEmail(Task.Run(Function() _General.SendMail(strFrom, displayNameFrom, toList, strSubject, strMessage, highPriority, useHtml, attachFileList, enableSsl, toListCc)).GetAwaiter().GetResult())
    End Function

    ''' <summary>
    ''' A single recipient is given as one string instead of an array or list.
    ''' </summary>
    Public Function SendMail(strFrom As String, displayNameFrom As String, strTo As String, strSubject As String, strMessage As String) As ResultEmail
        Return GetResultEmail(Task.Run(Function() _General.SendMail(strFrom, displayNameFrom, strTo, strSubject, strMessage)).GetAwaiter().GetResult())
    End Function

    ''' <summary>
    ''' Like the list overload above, without the Cc list.
    ''' </summary>
    Public Function SendMail(strFrom As String, displayNameFrom As String, toList As List(Of String), strSubject As String, strMessage As String,
                             highPriority As Boolean, useHtml As Boolean, attachFileList As List(Of String), enableSsl As Boolean) As ResultEmail
        Return GetResultEmail(Task.Run(Function() _General.SendMail(strFrom, displayNameFrom, toList, strSubject, strMessage, highPriority, useHtml, attachFileList, enableSsl)).GetAwaiter().GetResult())
    End Function

    Public Function SendMail(strFrom As String, displayNameFrom As String, strTo As String(), strSubject As String, strMessage As String,
                             highPriority As Boolean, useHtml As Boolean, attachFileList As String(), enableSsl As Boolean) As ResultEmail
        Return GetResultEmail(Task.Run(Function() _General.SendMail(strFrom, displayNameFrom, strTo, strSubject, strMessage, highPriority, useHtml, attachFileList, enableSsl)).GetAwaiter().GetResult())
    End Function

    Public Function SendMail(strFrom As String, displayNameFrom As String, strTo As String, strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean, attachFileList As List(Of String)) As ResultEmail
        Return GetResultEmail(Task.Run(Function() _General.SendMail(strFrom, displayNameFrom, strTo, strSubject, strMessage, highPriority, useHtml, attachFileList)).GetAwaiter().GetResult())
    End Function
    Public Function SendMail(strFrom As String, displayNameFrom As String, strTo As String(), strSubject As String, strMessage As String,
                             highPriority As Boolean, useHtml As Boolean) As ResultEmail
        Return GetResultEmail(Task.Run(Function() _General.SendMail(strFrom, displayNameFrom, strTo, strSubject, strMessage, highPriority, useHtml)).GetAwaiter().GetResult())
    End Function

    Public Function SendMail(strFrom As String, displayNameFrom As String, strTo As String, strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean) As ResultEmail
        Return GetResultEmail(Task.Run(Function() _General.SendMail(strFrom, displayNameFrom, strTo, strSubject, strMessage, highPriority, useHtml)).GetAwaiter().GetResult())
    End Function

    Public Function SendMail(strFrom As String, displayNameFrom As String, toList As List(Of String), strSubject As String, strMessage As String) As ResultEmail
        Return GetResultEmail(Task.Run(Function() _General.SendMail(strFrom, displayNameFrom, toList, strSubject, strMessage)).GetAwaiter().GetResult())
    End Function

    Public Function SendMail(strFrom As String, displayNameFrom As String, toList As List(Of String), strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean, AttachFileList As List(Of String)) As ResultEmail
        Return GetResultEmail(Task.Run(Function() _General.SendMail(strFrom, displayNameFrom, toList, strSubject, strMessage, highPriority, useHtml, AttachFileList)).GetAwaiter().GetResult())
    End Function

    Public Function SendMail(strFrom As String, displayNameFrom As String, toList As List(Of String), strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean) As ResultEmail
        Return GetResultEmail(Task.Run(Function() _General.SendMail(strFrom, displayNameFrom, toList, strSubject, strMessage, highPriority, useHtml)).GetAwaiter().GetResult())
    End Function

    ''' <summary>
    ''' Overloads from here on take no strFrom, leaving the From address to GeneralProcess, which
    ''' received the sender from the constructor or SetSender.
    ''' </summary>
    Public Function SendMail(displayNameFrom As String, strTo As String(), strSubject As String, strMessage As String) As ResultEmail
        Return GetResultEmail(Task.Run(Function() _General.SendMail(displayNameFrom, strTo, strSubject, strMessage)).GetAwaiter().GetResult())
    End Function

    Public Function SendMail(displayNameFrom As String, strTo As String(), strSubject As String, strMessage As String,
                             highPriority As Boolean, useHtml As Boolean, attachFileList As String(),
                             enableSsl As Boolean, strToCc As String()) As ResultEmail
        Return GetResultEmail(Task.Run(Function() _General.SendMail(displayNameFrom, strTo, strSubject, strMessage, highPriority, useHtml, attachFileList, enableSsl, strToCc)).GetAwaiter().GetResult())
    End Function

    Public Function SendMail(displayNameFrom As String, toList As List(Of String), strSubject As String, strMessage As String,
                             highPriority As Boolean, useHtml As Boolean, attachFileList As List(Of String), enableSsl As Boolean, toListCc As List(Of String)) As ResultEmail
        Return GetResultEmail(Task.Run(Function() _General.SendMail(displayNameFrom, toList, strSubject, strMessage, highPriority, useHtml, attachFileList, enableSsl, toListCc)).GetAwaiter().GetResult())
    End Function

    Public Function SendMail(displayNameFrom As String, strTo As String, strSubject As String, strMessage As String) As ResultEmail
        Return GetResultEmail(Task.Run(Function() _General.SendMail(displayNameFrom, strTo, strSubject, strMessage)).GetAwaiter().GetResult())
    End Function

    Public Function SendMail(displayNameFrom As String, toList As List(Of String), strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean, attachFileList As List(Of String), enableSsl As Boolean) As ResultEmail
        Return GetResultEmail(Task.Run(Function() _General.SendMail(displayNameFrom, toList, strSubject, strMessage, highPriority, useHtml, attachFileList, enableSsl)).GetAwaiter().GetResult())
    End Function

    Public Function SendMail(displayNameFrom As String, strTo As String(), strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean, attachFileList As String(), enableSsl As Boolean) As ResultEmail
        Return GetResultEmail(Task.Run(Function() _General.SendMail(displayNameFrom, strTo, strSubject, strMessage, highPriority, useHtml, attachFileList, enableSsl)).GetAwaiter().GetResult())
    End Function

    Public Function SendMail(displayNameFrom As String, strTo As String, strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean, attachFileList As List(Of String)) As ResultEmail
        Return GetResultEmail(Task.Run(Function() _General.SendMail(displayNameFrom, strTo, strSubject, strMessage, highPriority, useHtml, attachFileList)).GetAwaiter().GetResult())
    End Function

    Public Function SendMail(displayNameFrom As String, strTo As String(), strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean) As ResultEmail
        Return GetResultEmail(Task.Run(Function() _General.SendMail(displayNameFrom, strTo, strSubject, strMessage, highPriority, useHtml)).GetAwaiter().GetResult())
    End Function

    Public Function SendMail(displayNameFrom As String, strTo As String, strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean) As ResultEmail
        Return GetResultEmail(Task.Run(Function() _General.SendMail(displayNameFrom, strTo, strSubject, strMessage, highPriority, useHtml)).GetAwaiter().GetResult())
    End Function

    Public Function SendMail(displayNameFrom As String, toList As List(Of String), strSubject As String, strMessage As String) As ResultEmail
        Return GetResultEmail(Task.Run(Function() _General.SendMail(displayNameFrom, toList, strSubject, strMessage)).GetAwaiter().GetResult())
    End Function

    Public Function SendMail(displayNameFrom As String, toList As List(Of String), strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean, AttachFileList As List(Of String)) As ResultEmail
        Return GetResultEmail(Task.Run(Function() _General.SendMail(displayNameFrom, toList, strSubject, strMessage, highPriority, useHtml, AttachFileList)).GetAwaiter().GetResult())
    End Function

    Public Function SendMail(displayNameFrom As String, toList As List(Of String), strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean) As ResultEmail
        Return GetResultEmail(Task.Run(Function() _General.SendMail(displayNameFrom, toList, strSubject, strMessage, highPriority, useHtml)).GetAwaiter().GetResult())
    End Function

    ''' <summary>
    ''' Returns Nothing when no connection string is configured or the table has no row with
    ''' STATUS_SOFT_DELETE = 1; when several rows match, only the first is used.
    ''' </summary>
    Public Shared Function GetConfigSendGrid() As DataRow
        Try
            If Not String.IsNullOrWhiteSpace([GLOBAL].CONFIG.EstuderConnectionString) Then
                Dim dtConfig = SqlHelper.ExecuteDatatable("select * from SENDGRID_CONFIG where STATUS_SOFT_DELETE = 1",
                    [GLOBAL].CONFIG.EstuderConnectionString)
                If dtConfig IsNot Nothing AndAlso dtConfig.Rows.Count > 0 Then
                    ' Decrypts the PASSWORD column in place, so the returned row carries the plain
                    ' value rather than the stored ciphertext; the DataTable is not written back
                    ' to the database.
                    dtConfig.Rows(0)("PASSWORD") = CLS_Encryption.AES256_Decrypt(dtConfig.Rows(0)("PASSWORD"))
                    Return dtConfig.Rows(0)
                End If
            End If
            Return Nothing
        Catch ex As Exception
            ' Any failure, including from the query or the decryption, is rethrown as a new
            ' Exception whose text is the Spanish prefix plus the original message; the original
            ' exception is not attached as InnerException.
            Throw New Exception("Error al obtener la configuración del correo enviado por SendGrid: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Falls back to SMTP in every case except a matching row whose SEND_WITH equals SENDGRID. It
    ''' filters on STATE = 1, not on the STATUS_SOFT_DELETE column that GetConfigSendGrid uses.
    ''' </summary>
    Public Shared Function GetEmailSendingMethod() As eEmailSendingMethod
        Try
            If String.IsNullOrWhiteSpace([GLOBAL].CONFIG.EstuderConnectionString) Then
                Return eEmailSendingMethod.SMTP
            End If

            Dim dtConfig = SqlHelper.ExecuteDatatable("select * from SENDGRID_CONFIG where STATE = 1",
                    [GLOBAL].CONFIG.EstuderConnectionString)
            ' Equals on the boxed string is an exact, case-sensitive comparison. A first row
            ' holding "SENDGRID" gives SENDGRID, while "SendGrid", "SENDGRID " or DBNull all give
            ' SMTP. Only the first row is checked.
            If dtConfig IsNot Nothing AndAlso dtConfig.Rows.Count > 0 AndAlso dtConfig(0)("SEND_WITH").Equals("SENDGRID") Then
                Return eEmailSendingMethod.SENDGRID
            End If

            Return eEmailSendingMethod.SMTP
        Catch
            ' Errors such as a failed connection are swallowed and mean SMTP, so callers never see
            ' an exception from this function.
            Return eEmailSendingMethod.SMTP
        End Try
    End Function
    ''' <summary>
    ''' Caller-facing outcome of a send: Sended copies the flag from GeneralProcess and Message its
    ''' accompanying text.
    ''' </summary>
    Public Class ResultEmail
        Public Property Sended As Boolean
        Public Property Message As String
    End Class
    ''' <summary>
    ''' Has no As clause, so it returns Object; each SendMail overload converts that back to
    ''' ResultEmail on return. Fields are copied one to one, so (True, "OK") becomes Sended = True
    ''' and Message = "OK".
    ''' </summary>
    Function GetResultEmail(Data As (Sended As Boolean, Message As String))
        Try
            Return New ResultEmail With {
                .Sended = Data.Sended,
                .Message = Data.Message
                    }
        Catch ex As Exception
            ' Only reached if building the ResultEmail fails; the send itself has already finished
            ' by then.
            Throw New Exception("Error al enviar el correo a: " & ex.Message)
        End Try
    End Function
End Class
End Namespace
