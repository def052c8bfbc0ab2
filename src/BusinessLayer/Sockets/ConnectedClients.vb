' Keeps the connected socket clients in one list that every member locks before use, so adds,
' removals and lookups from different threads do not interleave. AddClient puts a client in the
' list. RemoveClient only drops the entry, while DisconnectClient and DisconnectAllClients close
' the connection before dropping it. Lookups by socket id use plain equality, while lookups by
' name, alias or Id trim both sides and ignore case, and each returns the first match.
' GetConnectedClients hands out a copy, so callers can iterate it without holding the lock.
Imports LORVAVEX.EVRERA.TcpSocket

Namespace BusinessLayer.Sockets
    Public Class ConnectedClients
        ''' <summary>
        ''' Set once in the constructor and also used as the lock object, so replacing it would let
        ''' threads lock different objects.
        ''' </summary>
        Private _ConnectedClientList As List(Of CLS_ConnectedClient)

        Public Sub New()
            _ConnectedClientList = New List(Of CLS_ConnectedClient)()
        End Sub

        ''' <summary>
        ''' Agrega un cliente a la lista de clientes conectados
        ''' </summary>
        ''' <param name="client">Cliente a agregar</param>
        Public Sub AddClient(client As CLS_ConnectedClient)
            SyncLock _ConnectedClientList
                ' Nothing checks for duplicates, so the same socket id can appear twice, and the
                ' removal methods drop only the first match.
                _ConnectedClientList.Add(client)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Remueve un cliente de la lista de clientes conectados
        ''' </summary>
        ''' <param name="socket_id">Cliente a remover</param>
        Public Sub RemoveClient(socket_id As String)
            If Not [String].IsNullOrWhiteSpace(socket_id) Then
                SyncLock _ConnectedClientList
                    ' SocketId is compared without trimming. The client's connection is left open
                    ' and the entry is only forgotten.
                    Dim cli = _ConnectedClientList.Find(Function(c) c.SocketId = socket_id)

                    If cli IsNot Nothing Then
                        _ConnectedClientList.Remove(cli)
                    End If
                End SyncLock
            End If
        End Sub

        ''' <summary>
        ''' Desconecta un cliente de la lista de clientes conectados y lo remueve de la lista
        ''' </summary>
        ''' <param name="socket_id">Cliente a remover</param>
        Public Sub DisconnectClient(socket_id As String)
            If Not String.IsNullOrWhiteSpace(socket_id) Then
                SyncLock _ConnectedClientList
                    Dim cli = _ConnectedClientList.Find(Function(c) c.SocketId = socket_id)

                    If cli IsNot Nothing Then
                        Try
                            ' A failure to close is ignored, so the entry is still removed below.
                            cli.Close()
                        Catch
                        End Try

                        _ConnectedClientList.Remove(cli)
                    End If
                End SyncLock
            End If
        End Sub

        ''' <summary>
        ''' Desconecta todos los clientes conectados y vacia la lista de conectados
        ''' </summary>
        Public Sub DisconnectAllClients()
            SyncLock _ConnectedClientList
                If _ConnectedClientList IsNot Nothing AndAlso _ConnectedClientList.Count > 0 Then
                    For Each c As CLS_ConnectedClient In _ConnectedClientList
                        Try
                            ' Clients without a socket, and clients whose Close throws, are not
                            ' closed, but the Clear below drops them all the same.
                            If c.ClientSocket IsNot Nothing Then
                                c.Close()
                            End If
                        Catch
                        End Try
                    Next

                    _ConnectedClientList.Clear()
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' Retorna la lista de clientes conectados
        ''' </summary>
        Public Function GetConnectedClients() As CLS_ConnectedClient()
            Dim clients() As CLS_ConnectedClient

            SyncLock _ConnectedClientList
                ' The array is a snapshot that later adds or removes do not change, though the
                ' client objects in it are the same ones the list holds.
                clients = _ConnectedClientList.ToArray()
            End SyncLock

            Return clients
        End Function

        ''' <summary>
        ''' Retorna la cantidad de clientes conectados
        ''' </summary>
        Public Function GetConnectedClientsCount() As Integer
            SyncLock _ConnectedClientList
                If _ConnectedClientList Is Nothing Then
                    Return 0
                Else
                    Return _ConnectedClientList.Count
                End If
            End SyncLock
        End Function

        Public Function FindClientByName(client_name As String) As CLS_ConnectedClient
            If Not String.IsNullOrWhiteSpace(client_name) Then
                SyncLock _ConnectedClientList
                    If _ConnectedClientList IsNot Nothing AndAlso _ConnectedClientList.Count > 0 Then
                        ' Entries with a blank Name never match, while " Bob " finds a client
                        ' named "bob".
                        Return _ConnectedClientList.Find(Function(v) Not String.IsNullOrWhiteSpace(v.Name) AndAlso v.Name.Trim().Equals(client_name.Trim(), StringComparison.OrdinalIgnoreCase))
                    End If
                End SyncLock
            End If

            Return Nothing
        End Function

        Public Function FindClientByName(client_name As String, client_alias As String) As CLS_ConnectedClient
            If Not String.IsNullOrWhiteSpace(client_name) Then
                ' A Nothing alias is treated as empty, so the search then looks for a client whose
                ' Alias trims to empty.
                If client_alias Is Nothing Then
                    client_alias = String.Empty
                End If

                SyncLock _ConnectedClientList
                    If _ConnectedClientList IsNot Nothing AndAlso _ConnectedClientList.Count > 0 Then
                        ' A client whose Alias is Nothing never matches: name "bob" with alias
                        ' Nothing finds a client whose Alias is "" but not one whose Alias is
                        ' Nothing.
                        Return _ConnectedClientList.Find(Function(v) Not String.IsNullOrWhiteSpace(v.Name) AndAlso v.Name.Trim().Equals(client_name.Trim(), StringComparison.OrdinalIgnoreCase) AndAlso v.Alias IsNot Nothing AndAlso v.Alias.Trim().Equals(client_alias.Trim(), StringComparison.OrdinalIgnoreCase))
                    End If
                End SyncLock
            End If

            Return Nothing
        End Function

        Public Function FindClientById(client_id As String) As CLS_ConnectedClient
            If Not String.IsNullOrWhiteSpace(client_id) Then
                SyncLock _ConnectedClientList
                    If _ConnectedClientList IsNot Nothing AndAlso _ConnectedClientList.Count > 0 Then
                        ' Uses the same trimmed, case-insensitive rule as the name lookup, and
                        ' blank Ids never match.
                        Return _ConnectedClientList.Find(Function(v) Not String.IsNullOrWhiteSpace(v.Id) AndAlso v.Id.Trim().Equals(client_id.Trim(), StringComparison.OrdinalIgnoreCase))
                    End If
                End SyncLock
            End If

            Return Nothing
        End Function


        Public Function ClientExists(client_name As String) As Boolean
            ' Inherits the lookup's rules, so a blank name returns False.
            Return FindClientByName(client_name) IsNot Nothing
        End Function

        Public Function ClientExists(client_name As String, client_alias As String) As Boolean
            Return FindClientByName(client_name, client_alias) IsNot Nothing
        End Function

        Public Function ClientIdExists(client_id As String) As Boolean
            Return FindClientById(client_id) IsNot Nothing
        End Function
    End Class

End Namespace
