Imports System.Data
Imports LORVAVEX.EVRERA.Classes
Imports LORVAVEX.EVRERA.DataAccess

Public Class PermisosTests

    <Fact>
    Public Sub PermissionSetHoldsFlagsAndCopiesApart()
        ' Sistema is a string. The flags are indexed from 0 to 100, which is 101 entries.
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

        ' Copy is deep: after copying, changing the copy's flags leaves the original unchanged, as
        ' the next checks show.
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
        ' Two entries share system "7", to show which one the lookup picks.
        Dim a As New CLS_PERMISOS With {.Sistema = "3"}
        Dim b As New CLS_PERMISOS With {.Sistema = "7"}
        Dim b2 As New CLS_PERMISOS With {.Sistema = "7"}
        Dim col As New CLS_PERMISOS_COLLECTION()
        col.Add(a)
        col.Add(b)
        col.Add(b2)

        Assert.Equal(3, col.Count)
        Assert.Equal(1, col.IndexOf(b))
        ' GetIndexByID_ takes a number and matches it against the string Sistema. With duplicates
        ' it returns the first match, 1 not 2; a system with no entry gives -1.
        Assert.Equal(1, col.GetIndexByID_(7))
        Assert.Equal(0, col.GetIndexByID_(3))
        Assert.Equal(-1, col.GetIndexByID_(5))
        Assert.Same(b2, col(2))

        ' Removal is by reference: the new object with system "3" matches no entry, so the first
        ' entry stays, as the enumeration below confirms.
        col.Remove(b)
        col.Remove(New CLS_PERMISOS With {.Sistema = "3"})
        Assert.Equal(-1, col.IndexOf(b))
        ' With the earlier system-7 entry removed, the later one moves to index 1 and is now what
        ' the lookup finds.
        Assert.Equal(1, col.GetIndexByID_(7))
        Dim seen As New List(Of CLS_PERMISOS)
        For Each item As CLS_PERMISOS In col
            seen.Add(item)
        Next
        Assert.Equal(New CLS_PERMISOS() {a, b2}, seen.ToArray())
        ' an empty entry (a load that gave nothing) ends the lookup as not found, never as entry 0
        col.Add(Nothing)
        Assert.Equal(-1, col.GetIndexByID_(5))
    End Sub

    ''' <summary>
    ''' These properties expose the fields m_HORAINI and m_PERMISOS so the test can set and read
    ''' them directly.
    ''' </summary>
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
        ' Each new position gets its own permission set, not one shared instance.
        Assert.NotSame(puesto.Permisos, New PuestoProbe().Permisos)

        ' The hours the login dialog reads come from the element's time window.
        puesto.HoraIni = New Date(1900, 1, 1, 8, 30, 0)
        ' HoraInicial is the hour of the window start, so a start of 8:30 gives 8.
        Assert.Equal(8, puesto.HoraInicial)
        ' Setting HoraInicial changes only the hour and keeps the minutes and date, so 8:30
        ' becomes 9:30.
        puesto.HoraInicial = 9
        Assert.Equal(New Date(1900, 1, 1, 9, 30, 0), puesto.HoraIni)
        ' Setting the end hour leaves the start hour as it was.
        puesto.HoraFinal = 17
        Assert.Equal(17, puesto.HoraFinal)
        Assert.Equal(9, puesto.HoraInicial)
    End Sub

    ''' <summary>
    ''' A PASS database with the tables and columns the permission SQL names: system VTA (3); users
    ''' ana (5), with modules 1 and 4 of the catalog 1, 2, 4, and luis (6), with all three, in the
    ''' columns the readers use (idUser, IDSIST, MODULO, NOPERM); writer rows (IDUSUAR, MODULO =
    ''' system, NOPERM); ana's menu option VTA01, with a direct permission and two of group CAJEROS
    ''' in system VTA, and one of the group in system 19.
    ''' </summary>
    Private Shared Function PassDatabase() As String
        ' QPROV_PERMISOS holds two kinds of rows. Reader rows fill idUser and IDSIST; writer rows
        ' fill IDUSUAR, with MODULO holding the system. Queries over writer rows therefore filter
        ' on IDUSUAR IS NOT NULL.
        Return NewDatabase(
            "CREATE TABLE prov_Sistemas (IDSIST int, cod_sist varchar(10)); INSERT INTO prov_Sistemas VALUES (3, 'VTA')",
            "CREATE TABLE Cat_CtrlUsuarios (IDUSUAR int, LOGIN varchar(30), IDSIST int); INSERT INTO Cat_CtrlUsuarios VALUES (5, 'ana', 3), (6, 'luis', 3)",
            "CREATE TABLE Cat_CtlUsuarioModuloProveedor (CODUSR int, CTRLUSR varchar(40)); INSERT INTO Cat_CtlUsuarioModuloProveedor VALUES (1, 'Ventas'), (2, 'Compras'), (4, 'Caja')",
            "CREATE TABLE QPROV_PERMISOS (IDUSUAR int, idUser int, IDSIST int, MODULO int, NOPERM int, opcionMenu varchar(100), tipoPermiso int)",
            "INSERT INTO QPROV_PERMISOS (idUser, IDSIST, MODULO, NOPERM) VALUES (5, 3, 1, 1), (5, 3, 4, 4), (6, 3, 1, 1), (6, 3, 2, 2), (6, 3, 4, 4)",
            "INSERT INTO QPROV_PERMISOS (IDUSUAR, MODULO, NOPERM) VALUES (5, 3, 9), (6, 3, 1)",
            "INSERT INTO QPROV_PERMISOS (idUser, opcionMenu, tipoPermiso) VALUES (5, 'VTA01', 1)",
            "CREATE TABLE prov_permisosSistProv (Idx int, [Key] varchar(200), Txt varchar(200), Aux varchar(400), id_sist int)",
            "INSERT INTO prov_permisosSistProv VALUES (30, 'ANULAR', 'Anular', ' ventas', 3), (31, 'REIMPR', 'Reimprimir', NULL, 3), (32, 'DESC', 'Descuento', '', 3), (33, 'CERRAR', 'Cerrar', NULL, 19)",
            "CREATE TABLE qprov_permisos_extra (Permiso varchar(200), Grupo varchar(50), IDUsuar int, IDSIST int); INSERT INTO qprov_permisos_extra VALUES ('ANULAR', 'CAJEROS', 5, 3)",
            "CREATE TABLE qprov_grupo_usuarios (ID_GRUPO int, IDUsuar int); INSERT INTO qprov_grupo_usuarios VALUES (8, 5)",
            "CREATE TABLE qprov_grupo_permisos (Idx int, ID_GRUPO int, Grupo varchar(50)); INSERT INTO qprov_grupo_permisos VALUES (31, 8, 'CAJEROS'), (32, 8, 'CAJEROS'), (33, 8, 'CAJEROS')",
            "CREATE TABLE qprov_opcion_box (module int, root varchar(200), id_grupo varchar(50), _Enabled bit)",
            "INSERT INTO qprov_opcion_box VALUES (30, 'menu/VTA01', 'CAJEROS', 1), (31, 'menu/VTA01', 'CAJEROS', 0)")
    End Function

    Private Shared Function Flags(p As CLS_PERMISOS) As Integer()
        ' This lists the set indices from 0 to 100, so whole flag sets can be compared as arrays.
        Return Enumerable.Range(0, 101).Where(Function(i) p(i)).ToArray()
    End Function

    <Fact>
    Public Sub SavePermisosReplacesTheUsersRows()
        Dim cs = PassDatabase()
        Dim p As New CLS_PERMISOS With {.Sistema = "3"}
        p(2) = True
        p(7) = True
        Using boxes As New MessageBoxes
            ' On success the save returns 1 and shows no message box.
            Assert.Equal(1, p.SavePermisos(5, cs))
            Assert.Empty(boxes.Texts)
        End Using
        Dim rows = SqlHelper.ExecuteDatatable("SELECT IDUSUAR, MODULO, NOPERM FROM QPROV_PERMISOS WHERE IDUSUAR IS NOT NULL ORDER BY IDUSUAR, NOPERM", cs)
        ' The earlier writer row for user 5 (flag 9) is replaced by one row per set flag, 2 and 7.
        ' User 6's row is untouched.
        Assert.Equal({"5 3 2", "5 3 7", "6 3 1"}, rows.Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & r(1) & " " & r(2)))
        ' each save replaces the user's rows of its own system only (ana's own system is 3)
        Dim other As New CLS_PERMISOS With {.Sistema = "4"}
        other(1) = True
        other.SavePermisos(5, cs)
        other(1) = False
        other(8) = True
        other.SavePermisos(5, cs)
        p(7) = False
        p.SavePermisos(5, cs)
        rows = SqlHelper.ExecuteDatatable("SELECT IDUSUAR, MODULO, NOPERM FROM QPROV_PERMISOS WHERE IDUSUAR IS NOT NULL ORDER BY IDUSUAR, MODULO, NOPERM", cs)
        Assert.Equal({"5 3 2", "5 4 8", "6 3 1"}, rows.Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & r(1) & " " & r(2)))
    End Sub

    <Fact>
    Public Sub PermissionsTableListsEveryModuleOfTheCatalog()
        ' Every catalogue module is listed with its description. A module the user lacks has
        ' ASIGNADO 0 and an empty MODULO, so in this table MODULO is filled only for the user's
        ' own modules.
        Dim dt = CLS_PERMISOS.GetPermissionsTable("ana", "VTA", PassDatabase())
        Assert.Equal({"1 Ventas 1", " Compras 0", "4 Caja 1"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r("MODULO") & " " & r("DESCRIPCION") & " " & r("ASIGNADO")))
    End Sub

    <Fact>
    Public Sub PermissionsOfALoginInASystem()
        Dim cs = PassDatabase()
        ' The system code VTA resolves to id 3, which becomes Sistema. Flags come from the reader
        ' rows of login 6.
        Dim p = CLS_PERMISOS.GetPermissions("luis", "VTA", cs)
        Assert.Equal({1, 2, 4}, Flags(p))
        Assert.Equal("3", p.Sistema)
        ' a login that lacks a module of the catalogue still gets its flags
        Assert.Equal({1, 4}, Flags(CLS_PERMISOS.GetPermissions("ana", "VTA", cs)))
        ' an unknown system gives no flags
        Assert.Empty(Flags(CLS_PERMISOS.GetPermissions("luis", "XXX", cs)))
    End Sub

    <Fact>
    Public Sub MenuOptionPermissionsOfALogin()
        Dim cs = PassDatabase()
        ' Each description joins Txt and Aux: a leading-space Aux gives "Anular ventas", while
        ' NULL or empty Aux leaves Txt alone. Only 30 is marked assigned; it has both a group
        ' permission and an enabled option row. Entry 31 has only a disabled option row, 32 has
        ' none, and 33 belongs to system 19 and is left out.
        Dim dt As DataTable = CLS_PERMISOS.GetMenuOptionPermissionsTable("ana", "VTA", "VTA01", cs)
        Assert.Equal({"30 Anular ventas 1", "31 Reimprimir 0", "32 Descuento 0"}, dt.Rows.Cast(Of DataRow).OrderBy(Function(r) r("MODULO")).Select(Function(r) r("MODULO") & " " & r("DESCRIPCION") & " " & r("ASIGNADO")))
        Dim p = CLS_PERMISOS.GetMenuOptionPermissions("ana", "VTA", "VTA01", cs)
        ' The flag set is indexed by the option's Idx, and only the assigned entry, 30, is set.
        Assert.Equal({30}, Flags(p))
        Assert.Equal("3", p.Sistema)
    End Sub

    <Fact>
    Public Sub GlobalPermissionsTakeTheMenuOptionsWhereTheUserHasThem()
        Dim cs = PassDatabase()
        ' Login 5 has a row for menu option VTA01, so the global set is its menu-option flags.
        ' Login 6 has none and gets its module flags instead.
        Assert.Equal({30}, Flags(CLS_PERMISOS.GetGlobalPermissions("ana", "VTA", "VTA01", cs)))
        Assert.Equal({1, 2, 4}, Flags(CLS_PERMISOS.GetGlobalPermissions("luis", "VTA", "VTA01", cs)))
    End Sub

End Class
