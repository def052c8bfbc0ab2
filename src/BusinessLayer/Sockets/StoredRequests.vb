' Keeps the requests whose senders are waiting for a reply, so the socket server's receive path
' can match an incoming response to its request by id and hand it over through the entry's
' Response property. Every operation locks the list, since adds and removals come from send tasks
' while lookups come from the receive handler.
Imports LORVAVEX.EVRERA.EntityObjects.TcpSocket

Namespace BusinessLayer.Sockets
Public Class StoredRequestInfo

    Private _request As Request

    Public Property Request As Request
        Get
            Return _request
        End Get
        Set(value As Request)
            ' RequestId follows the request's Id when a request is assigned, and keeps its old
            ' value when the request is set to Nothing.
            If value IsNot Nothing Then
                RequestId = value.Id
            End If
            _request = value
        End Set
    End Property

    Public Property RequestId As String
    Public Property Response As Response

End Class

Public Class StoredRequests

    ''' <summary>
    ''' Also serves as the lock object for every method in this class.
    ''' </summary>
    Private _storedrequests As New List(Of StoredRequestInfo)

    Public Sub StoredRequestAdd(StoredRequestInfo As StoredRequestInfo)
        SyncLock _storedrequests
            If _storedrequests Is Nothing Then _storedrequests = New List(Of StoredRequestInfo)
            _storedrequests.Add(StoredRequestInfo)
        End SyncLock
    End Sub

    Public Sub StoredRequestRemove(StoredRequestInfo As StoredRequestInfo)
        SyncLock _storedrequests
            ' Matches by reference, since StoredRequestInfo does not override Equals; an entry not
            ' in the list is ignored.
            If _storedrequests IsNot Nothing AndAlso _storedrequests.Count > 0 AndAlso
                _storedrequests.Contains(StoredRequestInfo) = True Then

                _storedrequests.Remove(StoredRequestInfo)


            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Removes only the first entry whose request id matches; entries whose request has a blank id
    ''' are never matched.
    ''' </summary>
    Public Sub StoredRequestRemove(RequestId As String)
        SyncLock _storedrequests
            If _storedrequests IsNot Nothing AndAlso _storedrequests.Count > 0 Then
                Dim storedrequestinfo = _storedrequests.Find(Function(p) p.Request IsNot Nothing AndAlso
                             Not String.IsNullOrWhiteSpace(p.Request.Id) AndAlso
                             p.Request.Id = RequestId)
                If storedrequestinfo IsNot Nothing Then
                    _storedrequests.Remove(storedrequestinfo)
                End If
            End If
        End SyncLock
    End Sub

    Public Function StoredRequestExists(StoredRequestInfo As StoredRequestInfo) As Boolean
        SyncLock _storedrequests
            If _storedrequests IsNot Nothing AndAlso _storedrequests.Count > 0 Then
                Return _storedrequests.Exists(Function(p) p.Equals(StoredRequestInfo))
            Else
                Return False
            End If
        End SyncLock
    End Function

    ''' <summary>
    ''' Matches on Request.Id rather than on the RequestId property, and a blank id never matches,
    ''' so a response with a blank RequestId always falls through to OnResponse.
    ''' </summary>
    Public Function FindStoredRequestInfo(RequestId As String) As StoredRequestInfo

        SyncLock _storedrequests
            If _storedrequests IsNot Nothing AndAlso _storedrequests.Count > 0 Then
                Return _storedrequests.Find(Function(p) p.Request IsNot Nothing AndAlso
                                Not String.IsNullOrWhiteSpace(p.Request.Id) AndAlso
                                p.Request.Id = RequestId)
            Else
                Return Nothing
            End If
        End SyncLock

    End Function

End Class

End Namespace
