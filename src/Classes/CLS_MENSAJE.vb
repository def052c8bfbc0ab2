Imports System.Data.SqlClient
Imports LORVAVEX.EVRERA.DataAccess

Namespace Classes
    ''' <summary>
    ''' An internal message between users, kept in the PASS database's Mensajes table (men_id,
    ''' men_origen, men_nombre_origen, men_destino, men_sender, men_hora, men_fecha, men_tipo,
    ''' men_status, men_conf, men_linea1). Status is "ENVIADO" until the recipient reads it, then
    ''' "LEIDO".
    ''' </summary>
    Public Class CLS_MENSAJE

        Public Property ID As Integer
        ''' <summary>
        ''' The sender's user id and name.
        ''' </summary>
        Public Property Origen As Integer
        Public Property NombreOrigen As String
        ''' <summary>
        ''' The recipient's user id.
        ''' </summary>
        Public Property Destino As Integer
        Public Property Sender As String
        Public Property Hora As String
        ''' <summary>
        ''' When the message was saved; Save sets it.
        ''' </summary>
        Public Property Fecha As Date
        Public Property TipoMsg As String
        Public Property Status As String
        ''' <summary>
        ''' True when the sender asks for an answer on reading.
        ''' </summary>
        Public Property Confirmacion As Boolean
        Public Property Linea1 As String

        ''' <summary>
        ''' Adds the message as a new row (the same object may be saved once per recipient) and
        ''' takes the new row's id.
        ''' </summary>
        Public Sub Save()
            Fecha = Now
            Using cmd As New SqlCommand("INSERT INTO Mensajes (men_origen, men_nombre_origen, men_destino, men_sender, men_hora, men_fecha, men_tipo, men_status, men_conf, men_linea1) " &
                                        "VALUES (@origen, @nombre_origen, @destino, @sender, @hora, @fecha, @tipo, @status, @conf, @linea1); SELECT SCOPE_IDENTITY()")
                cmd.Parameters.AddWithValue("@origen", Origen)
                cmd.Parameters.AddWithValue("@nombre_origen", If(NombreOrigen, String.Empty))
                cmd.Parameters.AddWithValue("@destino", Destino)
                cmd.Parameters.AddWithValue("@sender", If(Sender, String.Empty))
                cmd.Parameters.AddWithValue("@hora", If(Hora, String.Empty))
                cmd.Parameters.AddWithValue("@fecha", Fecha)
                cmd.Parameters.AddWithValue("@tipo", If(TipoMsg, String.Empty))
                cmd.Parameters.AddWithValue("@status", If(Status, String.Empty))
                cmd.Parameters.AddWithValue("@conf", Confirmacion)
                cmd.Parameters.AddWithValue("@linea1", If(Linea1, String.Empty))
                Dim id As Object = SqlHelper.ExecuteScalar(cmd, [GLOBAL].CONFIG.CONN_STRING_PASS)
                If id IsNot Nothing AndAlso Not IsDBNull(id) Then Me.ID = CInt(id)
            End Using
        End Sub

        ''' <summary>
        ''' Deletes the message with this ID.
        ''' </summary>
        Public Sub Delete()
            Using cmd As New SqlCommand("DELETE FROM Mensajes WHERE men_id = @id")
                cmd.Parameters.AddWithValue("@id", ID)
                SqlHelper.ExecuteNonQuery(cmd, [GLOBAL].CONFIG.CONN_STRING_PASS)
            End Using
        End Sub

        ''' <summary>
        ''' Writes Status to the message with this ID.
        ''' </summary>
        Public Sub UpdateStatus()
            Using cmd As New SqlCommand("UPDATE Mensajes SET men_status = @status WHERE men_id = @id")
                cmd.Parameters.AddWithValue("@status", If(Status, String.Empty))
                cmd.Parameters.AddWithValue("@id", ID)
                SqlHelper.ExecuteNonQuery(cmd, [GLOBAL].CONFIG.CONN_STRING_PASS)
            End Using
        End Sub

        ''' <summary>
        ''' The messages sent to the user, oldest first, with the columns the message views bind:
        ''' men_id, Sender, NOrigen (sender's id), Conf, men_Hora_forma (date), sLinea1 (text) and
        ''' Status.
        ''' </summary>
        Public Shared Function GetAllMessageByUser_(ByVal IdUsuario As Integer) As DataTable
            Dim parameters As New Hashtable From {{"@destino", IdUsuario}}
            Return SqlHelper.ExecuteDatatable("SELECT men_id, men_sender AS Sender, men_origen AS NOrigen, men_nombre_origen AS NombreOrigen, men_conf AS Conf, " &
                                              "men_fecha AS men_Hora_forma, men_hora AS Hora, men_tipo AS TipoMsg, men_linea1 AS sLinea1, men_status AS Status " &
                                              "FROM Mensajes WHERE men_destino = @destino ORDER BY men_fecha, men_id", parameters, [GLOBAL].CONFIG.CONN_STRING_PASS, 90)
        End Function

    End Class
End Namespace
