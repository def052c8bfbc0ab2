' Copies a whole SQL Server database (schemas, objects and data) to another server with SMO's
' Transfer. CopyDatabase logs into the source with SQL credentials and creates the target database
' through SqlHelper. It then sets the transfer to log into the destination with the target's user
' name and password instead of Windows authentication.
Imports Microsoft.SqlServer.Management.Common
Imports Microsoft.SqlServer.Management.Smo
Namespace DataAccess
    Public Class CLS_SMO
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Both arguments are required, and the null checks throw before anything connects. The
        ''' only return is True, so failures reach the caller as exceptions.
        ''' </summary>
        Public Function CopyDatabase(ByVal SourceConnectionInfo As LORVAVEX.EVRERA.DataAccess.EntityObjects.CLS_SQLConnectionInfo, ByVal TargetConnectionInfo As LORVAVEX.EVRERA.DataAccess.EntityObjects.CLS_SQLConnectionInfo) As Boolean
            If SourceConnectionInfo Is Nothing Then
                Throw New Exception("SourceConnectionInfo no puede ser nulo")
            End If
            If TargetConnectionInfo Is Nothing Then
                Throw New Exception("TargetConnectionInfo no puede ser nulo")
            End If
            Dim MyServer As Server
            MyServer = New Server(New ServerConnection(SourceConnectionInfo.Server, SourceConnectionInfo.UserName, SourceConnectionInfo.Password))
            Dim SourceDB As Database
            SourceDB = MyServer.Databases(SourceConnectionInfo.Database)
            'Crear base de data en destino
            SqlHelper.CreateDatabase(TargetConnectionInfo.Server, TargetConnectionInfo.UserName, TargetConnectionInfo.Password, TargetConnectionInfo.Database)
            Dim Tranferir As Transfer
            Tranferir = New Transfer(SourceDB)
            Tranferir.CopyAllObjects = True
            Tranferir.Options.WithDependencies = True
            ' A scripting error on one object need not abort the run, so a True result does not
            ' prove every object arrived.
            Tranferir.Options.ContinueScriptingOnError = True
            Tranferir.CopyAllObjects = True
            Tranferir.CopyData = True
            Tranferir.CopyAllSchemas = True
            Tranferir.DestinationServer = TargetConnectionInfo.Server
            Tranferir.DestinationDatabase = TargetConnectionInfo.Database
            Tranferir.DestinationLoginSecure = False
            Tranferir.DestinationLogin = TargetConnectionInfo.UserName
            Tranferir.DestinationPassword = TargetConnectionInfo.Password
            Tranferir.CopySchema = True
            ' Because CopySchema and CopyData are both set, this blocking call copies structure
            ' and rows together.
            Tranferir.TransferData()
            Return True
        End Function
    End Class
End Namespace
