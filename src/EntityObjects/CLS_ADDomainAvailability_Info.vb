Namespace EntityObjects
    ''' <summary>
    ''' Whether a domain answered CLS_ActiveDirectory.CheckDomainAvailability, and why not.
    ''' </summary>
    Public Class CLS_ADDomainAvailability_Info
        Public Property domainName As String
        Public Property available As Boolean
        Public Property errorMessage As String
    End Class
End Namespace
