' Writes one session record to a fixed table in the database named by the corporate configuration
' string, building the INSERT text by formatting the argument values into it.
Imports LORVAVEX.EVRERA.DataAccess
Imports LORVAVEX.EVRERA.EntityObjects.AuthenticationSystem
Imports [GLOBAL]
Namespace Classes
Public Class CLS_DBMINETRA
#Region "Session"

    ''' <summary>
    ''' Text arguments have Nothing replaced by an empty string and single quotes doubled, so ab'c
    ''' is written as 'ab''c'; numbers are inserted as they are. Returns whatever
    ''' SqlHelper.ExecuteNonQuery returns.
    ''' </summary>
    Public Shared Function SaveRelationImport(Initials As String, UserId As Integer, LocalId As Integer, ServerId As Integer, ProjectId As Integer, License As String) As Integer
        Try
            Dim sqlcmd As String = String.Format(
            "INSERT INTO CS4BDGN_EVRERA.dbo.ControlConeceVersionesSesion
            (Nombre,IdUsuario,VersionLocal,VersionServidor,IdProyecto,NumLicencia) values
            ('{0}',{1},{2},{3},{4},'{5}')", If(Initials, "").Replace("'", "''"), UserId, LocalId, ServerId, ProjectId, If(License, "").Replace("'", "''"))
            Return SqlHelper.ExecuteNonQuery(sqlcmd, CONFIG_CORP.DbMinetraConnectionString)
        Catch ex As Exception
            ' Any failure is rewrapped, keeping only the original message.
            Throw New Exception(String.Format("Error al tratar de crear recuperar las versiones de los archivos {0}", ex.Message))
        End Try
    End Function

#End Region


End Class
End Namespace
