' Stands in for the Outlook interop types that CLS_EmailSMTP_BAL.SendEmailByOutlook uses
' (Application, CreateItem, the mail item's To, CC, Subject, HTMLBody, Attachments.Add, Send).
' There is no Outlook here: Send writes the message as an .eml file (System.Net.Mail's pickup
' directory) into the folder the setting OUTLOOK_OUTBOX (an environment variable) names, from
' the account of the user running it.
Imports System.Net.Mail

Public Enum OlItemType
    olMailItem = 0
End Enum

Public Interface _Application
    Function CreateItem(ItemType As OlItemType) As Object
End Interface

Public Class Application
    Implements _Application

    Public Function CreateItem(ItemType As OlItemType) As Object Implements _Application.CreateItem
        ' Outlook creates other item types too, but this stub throws NotSupportedException for any
        ' type other than a mail item.
        If ItemType <> OlItemType.olMailItem Then Throw New NotSupportedException(ItemType.ToString())
        Return New MailItem()
    End Function
End Class

Public Interface _MailItem
    Property [To] As String
    Property CC As String
    Property Subject As String
    Property HTMLBody As String
    ReadOnly Property Attachments As Attachments
    Sub Send()
End Interface

Public Class MailItem
    Implements _MailItem

    Public Property [To] As String Implements _MailItem.To
    Public Property CC As String Implements _MailItem.CC
    Public Property Subject As String Implements _MailItem.Subject
    Public Property HTMLBody As String Implements _MailItem.HTMLBody
    Public ReadOnly Property Attachments As New Attachments() Implements _MailItem.Attachments

    Public Sub Send() Implements _MailItem.Send
        Dim outbox = Environment.GetEnvironmentVariable("OUTLOOK_OUTBOX")
        If String.IsNullOrEmpty(outbox) Then Throw New InvalidOperationException("No outbox folder: set OUTLOOK_OUTBOX.")
        If String.IsNullOrEmpty([To]) AndAlso String.IsNullOrEmpty(CC) Then Throw New InvalidOperationException("Outlook does not recognize one or more names.")
        IO.Directory.CreateDirectory(outbox)
        Using msg As New MailMessage()
            msg.From = New MailAddress(String.Format("{0}@{1}", Environment.UserName, Environment.MachineName))
            ' Each entry must be a well-formed address, or MailAddressCollection.Add throws
            ' FormatException, whereas Outlook also resolves display names against its address
            ' books.
            If Not String.IsNullOrEmpty([To]) Then msg.To.Add([To].Replace(";"c, ","c))
            If Not String.IsNullOrEmpty(CC) Then msg.CC.Add(CC.Replace(";"c, ","c))
            msg.Subject = Subject
            msg.Body = HTMLBody
            msg.IsBodyHtml = True
            For Each a In Attachments.Items
                msg.Attachments.Add(New System.Net.Mail.Attachment(a.PathName))
            Next
            Dim client As New SmtpClient() With {.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory, .PickupDirectoryLocation = IO.Path.GetFullPath(outbox)}
            client.Send(msg)
        End Using
    End Sub
End Class

Public Class Attachments
    Friend ReadOnly Items As New List(Of Attachment)

    Public Function Add(Source As Object, Optional Type As Object = Nothing, Optional Position As Object = Nothing, Optional DisplayName As Object = Nothing) As Attachment
        Dim file = CStr(Source)
        If Not IO.File.Exists(file) Then Throw New IO.FileNotFoundException("Cannot find this file.", file)
        Dim a As New Attachment With {.PathName = file, .DisplayName = If(TypeOf DisplayName Is String, CStr(DisplayName), IO.Path.GetFileName(file))}
        Items.Add(a)
        Return a
    End Function
End Class

Public Class Attachment
    Public Property PathName As String
    Public Property DisplayName As String
End Class
