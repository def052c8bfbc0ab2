Namespace DataAccess.EntityObjects
    ''' <summary>
    ''' Carries the server, login, password and database that CLS_SMO.CopyDatabase reads for both
    ''' the source and the target. The four-argument constructor fills them in that order.
    ''' </summary>
    Public Class CLS_SQLConnectionInfo
        Public Property Server As String
        Public Property UserName As String
        Public Property Password As String
        Public Property Database As String

#Region "Constructor"
        Public Sub New()
        End Sub
        Public Sub New(ByVal pServer As String, ByVal pUserName As String, ByVal pPassword As String, ByVal pDatabase As String)
            Server = pServer
            UserName = pUserName
            Password = pPassword
            Database = pDatabase
        End Sub
#End Region
    End Class
End Namespace
