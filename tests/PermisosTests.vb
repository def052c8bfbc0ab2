Imports LORVAVEX.EVRERA.Classes

Public Class PermisosTests

    <Fact>
    Public Sub PermissionSetHoldsFlagsAndCopiesApart()
        Dim p As New CLS_PERMISOS With {.Sistema = "12"}
        p(0) = True
        p(7) = True
        p(100) = True
        Assert.True(p(7))
        Assert.False(p(8))
        Assert.True(p.HasPermission(100))
        Assert.False(p.HasPermission(99))
        ' Outside 0 to 100 HasPermission says no, where Item throws.
        Assert.False(p.HasPermission(-1))
        Assert.False(p.HasPermission(101))
        Assert.Throws(Of IndexOutOfRangeException)(Function() p(101))

        Dim c As CLS_PERMISOS = p.Copy()
        Assert.NotSame(p, c)
        Assert.Equal("12", c.Sistema)
        For i = 0 To 100
            Assert.Equal(p(i), c(i))
        Next
        c(7) = False
        c(50) = True
        Assert.True(p(7))
        Assert.False(p(50))
    End Sub

    <Fact>
    Public Sub PermissionCollectionFindsBySystem()
        Dim a As New CLS_PERMISOS With {.Sistema = "3"}
        Dim b As New CLS_PERMISOS With {.Sistema = "7"}
        Dim b2 As New CLS_PERMISOS With {.Sistema = "7"}
        Dim col As New CLS_PERMISOS_COLLECTION()
        col.Add(a)
        col.Add(b)
        col.Add(b2)

        Assert.Equal(3, col.Count)
        Assert.Equal(1, col.IndexOf(b))
        Assert.Equal(1, col.GetIndexByID_(7))
        Assert.Equal(0, col.GetIndexByID_(3))
        Assert.Equal(-1, col.GetIndexByID_(5))
        Assert.Same(b2, col(2))

        col.Remove(b)
        col.Remove(New CLS_PERMISOS With {.Sistema = "3"})
        Assert.Equal(-1, col.IndexOf(b))
        Assert.Equal(1, col.GetIndexByID_(7))
        Dim seen As New List(Of CLS_PERMISOS)
        For Each item As CLS_PERMISOS In col
            seen.Add(item)
        Next
        Assert.Equal(New CLS_PERMISOS() {a, b2}, seen.ToArray())
    End Sub

    Private Class PuestoProbe
        Inherits CLS_PUESTO
        Public Property HoraIni As Date
            Get
                Return m_HORAINI
            End Get
            Set(value As Date)
                m_HORAINI = value
            End Set
        End Property
        Public ReadOnly Property Permisos As CLS_PERMISOS
            Get
                Return m_PERMISOS
            End Get
        End Property
    End Class

    <Fact>
    Public Sub PositionKeepsItsDataOverTheElement()
        Dim puesto As New PuestoProbe With {.ID = 4, .Clave = "CAJ", .Descripcion = "Cajero"}
        Assert.Equal(4, puesto.ID)
        Assert.Equal("CAJ", puesto.Clave)
        Assert.Equal("Cajero", puesto.Descripcion)
        ' A new position starts with its own empty permission set.
        Assert.NotNull(puesto.Permisos)
        Assert.False(puesto.Permisos.HasPermission(0))
        Assert.NotSame(puesto.Permisos, New PuestoProbe().Permisos)

        ' The hours the login dialog reads come from the element's time window.
        puesto.HoraIni = New Date(1900, 1, 1, 8, 30, 0)
        Assert.Equal(8, puesto.HoraInicial)
        puesto.HoraInicial = 9
        Assert.Equal(New Date(1900, 1, 1, 9, 30, 0), puesto.HoraIni)
        puesto.HoraFinal = 17
        Assert.Equal(17, puesto.HoraFinal)
        Assert.Equal(9, puesto.HoraInicial)
    End Sub

End Class
