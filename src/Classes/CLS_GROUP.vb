Imports System.Data.SqlClient
Imports LORVAVEX.EVRERA.DataAccess

Namespace Classes
    ''' <summary>
    ''' User groups of the PASS database (qprov_grupo_usuarios links users to groups).
    ''' </summary>
    Public Class CLS_GROUP

        ''' <summary>
        ''' The ids (ID_GRUPO) of the groups the user belongs to, in id order; empty when none, and
        ''' Nothing when the query gives no table.
        ''' </summary>
        Public Shared Function GroupsIdsByUserId(ByVal UserId As Integer) As List(Of Integer)
            Dim parameters As New Hashtable From {{"@IDUsuar", UserId}}
            Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT DISTINCT ID_GRUPO FROM qprov_grupo_usuarios WHERE IDUsuar = @IDUsuar ORDER BY ID_GRUPO", parameters, [GLOBAL].CONFIG.CONN_STRING_PASS, 90)
            If dt Is Nothing Then Return Nothing
            Dim ids As New List(Of Integer)
            For Each row As DataRow In dt.Rows
                ids.Add(CInt(row("ID_GRUPO")))
            Next
            Return ids
        End Function

    End Class
End Namespace
