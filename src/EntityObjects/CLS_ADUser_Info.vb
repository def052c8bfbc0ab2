Namespace EntityObjects
    ''' <summary>
    ''' A directory user as CLS_ActiveDirectory reads it from a UserPrincipal and its directory entry.
    ''' </summary>
    Public Class CLS_ADUser_Info
        Public Property Enabled As Boolean
        Public Property Guid As Guid
        Public Property SamAccountName As String
        Public Property Name As String
        Public Property GivenName As String
        Public Property Surname As String
        Public Property DisplayName As String
        Public Property Description As String
        Public Property LastLogon As Date?
        Public Property UserPrincipalName As String
        Public Property WhenCreated As Date?
        Public Property WhenChanged As Date?
    End Class
End Namespace
