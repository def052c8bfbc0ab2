Imports System.Data.SqlClient
Imports LORVAVEX.EVRERA.DataAccess

Namespace Classes
    ''' <summary>
    ''' The systems catalog (prov_Sistemas: IDSIST, cod_sist) in the PASS database, read by the
    ''' permission classes to turn a system code into its id and back.
    ''' </summary>
    Public Class CLS_SISTEMA

        ''' <summary>
        ''' The code (cod_sist) of the system with the given id, or an empty string when no system
        ''' has it. Reads the configured PASS database.
        ''' </summary>
        Public Shared Function GetClaveSistema(ByVal IdSistema As Integer) As String
            Using cmd As New SqlCommand("SELECT cod_sist FROM prov_Sistemas WHERE IDSIST = @IDSIST")
                cmd.Parameters.AddWithValue("@IDSIST", IdSistema)
                Dim value As Object = SqlHelper.ExecuteScalar(cmd, [GLOBAL].CONFIG.CONN_STRING_PASS)
                If value Is Nothing OrElse IsDBNull(value) Then Return String.Empty
                Return value.ToString().Trim()
            End Using
        End Function

        ''' <summary>
        ''' The id (IDSIST) of the system with the given code, or 0 when the code is unknown.
        ''' </summary>
        Public Shared Function GetSistemaId(ByVal SystemCode As String, ByVal ConnectionString As String) As Integer
            Using cmd As New SqlCommand("SELECT IDSIST FROM prov_Sistemas WHERE cod_sist = @cod_sist")
                cmd.Parameters.AddWithValue("@cod_sist", If(SystemCode, String.Empty))
                Dim value As Object = SqlHelper.ExecuteScalar(cmd, ConnectionString)
                If value Is Nothing OrElse IsDBNull(value) Then Return 0
                Return CInt(value)
            End Using
        End Function

        ''' <summary>
        ''' One row per system of the configured PASS database, in id order, with the id in the
        ''' column CLS_PERMISOS_COLLECTION reads and the code in cod_sist.
        ''' </summary>
        Public Shared Function GetAllSistemas_() As DataTable
            Return SqlHelper.ExecuteDatatable(String.Format("SELECT IDSIST AS [{0}], cod_sist FROM prov_Sistemas ORDER BY IDSIST", am.gs(1897472442).Replace("]", "]]")), [GLOBAL].CONFIG.CONN_STRING_PASS)
        End Function

    End Class
End Namespace
