' Holds a typed list of CLS_PERMISOS entries over an ArrayList and exposes it through ICollection.
' Two shared factories build one entry per row of CLS_SISTEMA.GetAllSistemas_, looked up by
' position or by user, in the table's row order. A lookup failure makes a factory return Nothing
' rather than a partial collection. A Nothing table gives an empty collection.
Imports System.Collections

Namespace Classes

Public Class CLS_PERMISOS_COLLECTION
    Implements System.Collections.ICollection

    ''' <summary>
    ''' Only Add and the Item setter put values here, and both take CLS_PERMISOS, so each element is
    ''' a CLS_PERMISOS or Nothing.
    ''' </summary>
    Private items As New ArrayList()

    Default Public Property Item(ByVal index As Integer) As CLS_PERMISOS
        Get
            Return CType(items.Item(index), CLS_PERMISOS)
        End Get
        Set(ByVal Value As CLS_PERMISOS)
            items.Item(index) = Value
        End Set
    End Property

    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return items.Count()
        End Get
    End Property

    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return (False)
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            ' Callers that lock on SyncRoot lock this collection instance itself.
            Return (Me)
        End Get
    End Property

    Public Sub Add(ByVal mPERMISOS As CLS_PERMISOS)
        items.Add(mPERMISOS)
    End Sub

    Public Sub Remove(ByVal mPERMISOS As CLS_PERMISOS)
        ' ArrayList.Remove drops only the first Equals match and does nothing when there is none.
        items.Remove(mPERMISOS)
    End Sub

    Public Sub RemoveAt(ByVal index As Integer)
        items.RemoveAt(index)
    End Sub

    Public Sub Clear()
        items.Clear()
    End Sub

    Public Function IndexOf(ByVal mPERMISOS As CLS_PERMISOS) As Integer
        Return items.IndexOf(mPERMISOS)
    End Function

    ''' <summary>
    ''' Elements are written from index upward, so with Count 3 and index 2 the slots 2, 3 and 4 are
    ''' filled. A short array makes SetValue throw, and the earlier writes stay in place.
    ''' </summary>
    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo

        Dim o As Object
        For Each o In items
            array.SetValue(o, index)
            index += 1
        Next o

    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return items.GetEnumerator()
    End Function

    ''' <summary>
    ''' Returns the index of the first entry whose Sistema equals nID, or -1 when none matches
    ''' before an empty entry, so an index from a later duplicate is never returned.
    ''' </summary>
    Public Function GetIndexByID_(ByVal nID As Integer) As Integer

        Try
            ' idx stays -1 for an empty list or when no Sistema matches.
            Dim idx As Integer = -1
            Dim i As Integer
            For i = 0 To items.Count - 1
                If CType(items.Item(i), CLS_PERMISOS).Sistema = nID Then
                    idx = i
                    Exit For
                End If
            Next
            Return (idx)
        Catch
            Return (-1)
        End Try

    End Function

    Shared Function GetPuestoPermisosCollection_(nIdPuesto As Integer) As CLS_PERMISOS_COLLECTION
        Dim col As CLS_PERMISOS_COLLECTION = Nothing
        Try
            Dim permisosCollection As New CLS_PERMISOS_COLLECTION
            Dim dtSystem As DataTable = (CLS_SISTEMA.GetAllSistemas_)
            If Not dtSystem Is Nothing Then
                For Each dr As DataRow In dtSystem.Rows
                    ' Whatever the lookup returns, Nothing included, is appended in row order, so
                    ' entry i lines up with row i of the systems table.
                    permisosCollection.Add(CLS_PERMISOS.GetPermisosByPuestoAndSystem_(dr(am.gs(1897472442)), nIdPuesto))
                Next
            End If
            ' col is set only after every row succeeds, so a failure part-way leaves it Nothing.
            col = permisosCollection
        Catch
        End Try
        Return col
    End Function

    Shared Function GetUserPermisosCollection_(nIdUser As Integer) As CLS_PERMISOS_COLLECTION
        Dim col As CLS_PERMISOS_COLLECTION = Nothing
        Try
            Dim dtSystem As DataTable = (CLS_SISTEMA.GetAllSistemas_)
            Dim permisosCollection As New CLS_PERMISOS_COLLECTION
            If Not dtSystem Is Nothing Then
                For Each dr As DataRow In dtSystem.Rows
                    ' This is the same per-row build as the position factory, using the user
                    ' lookup instead.
                    permisosCollection.Add(CLS_PERMISOS.GetPermisosByUserAndSystem_(dr(am.gs(1897472442)), nIdUser))
                Next
            End If
            col = permisosCollection
        Catch
        End Try
        ' The result is Nothing on failure, so callers must check it before using Count or
        ' GetIndexByID_.
        Return col
    End Function
End Class

End Namespace
