' Keeps a set of boolean permission flags for one system and moves them between that set and the
' permission tables. The save methods replace the stored rows for a user, position or group: they
' delete the rows for the current Sistema, then insert one row for each flag from 0 to 99 that is
' set. The shared loaders build a fresh instance from a query, either only turning flags on from
' MODULO rows or setting each flag from an ASIGNADO column. GetGlobalPermissions picks the
' per-menu-option loader or the general one, depending on a type-1 permission row for the option.
' String arguments go through SqlText before they are placed in SQL text, and integers are
' concatenated directly.
Option Strict Off
Option Explicit On

Imports LORVAVEX.EVRERA.DataAccess
Imports System.Data.SqlClient
Imports System.Text


Namespace Classes

    ''' <summary>
    ''' Option Strict Off lets this class assign Integer ids to the String Sistema and use DataRow
    ''' values (Object) directly as flag indexes and Boolean values. Each conversion happens at run
    ''' time, so a value that cannot convert throws there rather than at compile time.
    ''' </summary>
    <Serializable()> _
    Public Class CLS_PERMISOS

        ''' <summary>
        ''' Declared with upper bound 100, so it has 101 slots, indexes 0 through 100, and each
        ''' index is a module or permission number. Copy carries all 101 flags, but the save loops
        ''' write only 0 through 99, so flag 100 lives only in memory.
        ''' </summary>
        Private _PERMIT(100) As Boolean
        ''' <summary>
        ''' Holds the system id as text. The save methods run CInt on it, so it must contain a
        ''' numeric string before any save. The loaders assign an Integer id here, which becomes its
        ''' decimal text.
        ''' </summary>
        Private _SISTEMA As String
        ''' <summary>
        ''' Set only by the GetPermissions, GetMenuOptionPermissions and
        ''' GetMenuOptionGroupPermissions loaders. Copy and LoadFromQuery leave it at 0.
        ''' </summary>
        Private _IDSIST As Integer



        ''' <summary>
        ''' A new instance has every flag False and Sistema Nothing, so saving it before Sistema is
        ''' set fails inside CInt.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Default property, so p(5) reads or writes flag 5. An index outside 0 to 100 throws
        ''' IndexOutOfRangeException. HasPermission is the accessor that turns that into False.
        ''' </summary>
        Default Public Property Item(ByVal Index As Integer) As Boolean
            Get
                Item = _PERMIT(Index)
            End Get
            Set(ByVal value As Boolean)
                _PERMIT(Index) = value
            End Set
        End Property

        Public Property Sistema() As String
            Get
                Sistema = _SISTEMA
            End Get
            Set(ByVal value As String)
                _SISTEMA = value
            End Set
        End Property

        ''' <summary>
        ''' Sets Sistema on the instance before saving, so the new system stays in effect for later
        ''' calls on the same object.
        ''' </summary>
        Public Function Save(ByVal UserID As Integer, cSistema As String) As Integer
            _SISTEMA = cSistema
            Save = Save(UserID)
        End Function

        ''' <summary>
        ''' Replaces every stored flag of one user for the current system. The user's rows are
        ''' deleted first, then one row is inserted per set flag, so flags that were cleared in
        ''' memory disappear from the table.
        ''' </summary>
        Public Function Save(ByVal UserID As Integer) As Integer
            Try
                Dim res As Integer
                Dim index As Integer
                ' CInt rejects non-numeric Sistema text with an exception. The Catch below reports
                ' it, and nothing is deleted.
                Dim idSist As String = CInt(Sistema).ToString()
                ' The inner join to CAT_CTRLUSUARIOS restricts the delete to rows whose IDUSUAR
                ' exists in that table. Rows for users missing there are left in place.
                res = SqlHelper.ExecuteNonQuery("DELETE QPROV_PERMISOS FROM QPROV_PERMISOS m INNER JOIN CAT_CTRLUSUARIOS u ON u.IDUSUAR = m.IDUSUAR WHERE m.MODULO=" + _
                                            idSist + " AND m.IDUSUAR = " + UserID.ToString, [GLOBAL].CONFIG.CONN_STRING_PASS)

                ' Each INSERT is its own ExecuteNonQuery call. If one fails, the delete and the
                ' inserts before it stay applied, and the Catch returns 0.
                For index = 0 To 99
                    If Me(index) Then
                        res = SqlHelper.ExecuteNonQuery("INSERT INTO QPROV_PERMISOS ( IDUSUAR, MODULO, NOPERM ) VALUES( " + UserID.ToString + ", " + idSist + ", " + index.ToString + ")", [GLOBAL].CONFIG.CONN_STRING_PASS)
                    End If
                Next
                ' res is the count from the last statement run. Example: Sistema "5", user 12,
                ' flags 3 and 7 set: rows for module 5 and user 12 are deleted, then (12,5,3) and
                ' (12,5,7) are inserted, and the result is the second insert's count. With no
                ' flags set, it is the delete's count.
                Save = res
            Catch ex As Exception
                ' Callers get 0 both here and when a user with no flags had no rows to delete, so
                ' 0 alone does not tell success from failure.
                MessageBox.Show("Error al guardar los permisos del usuario " + ex.Message)
                Save = 0
            End Try
        End Function


        ''' <summary>
        ''' Removes the user's rows for every module, because there is no MODULO filter. If an
        ''' exception is caught, the function returns the Integer default 0 after the dialog.
        ''' </summary>
        Function DeleteByUser(ByVal UserId As Integer) As Integer
            Try
                Return SqlHelper.ExecuteNonQuery("DELETE QPROV_PERMISOS FROM QPROV_PERMISOS m INNER JOIN CAT_CTRLUSUARIOS u ON u.IDUSUAR = m.IDUSUAR WHERE m.IDUSUAR = " + _
                                            UserId.ToString, [GLOBAL].CONFIG.CONN_STRING_PASS)
            Catch ex As Exception
                MessageBox.Show("Error al borrar los permisos del usuario " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same delete-then-insert pattern as Save, keyed by position (NID_PUES) instead of user.
        ''' The delete's join to CAT_PUESTOS limits it to positions present in that table.
        ''' </summary>
        Public Function SetPermisosPuesto_(ByVal PuestoID As Integer) As Integer
            Try
                Dim res As Integer
                Dim index As Integer
                Dim idSist As String = CInt(Sistema).ToString()
                res = SqlHelper.ExecuteNonQuery("DELETE QPROV_PERMISOS FROM QPROV_PERMISOS m INNER JOIN CAT_PUESTOS u ON u.NID_PUES = m.NID_PUES WHERE m.MODULO = " + idSist + " AND u.nid_pues=" + PuestoID.ToString, [GLOBAL].CONFIG.CONN_STRING_PASS)

                For index = 0 To 99
                    If Me(index) Then
                        res = SqlHelper.ExecuteNonQuery("INSERT INTO QPROV_PERMISOS ( NID_PUES, MODULO, NOPERM ) VALUES( " + PuestoID.ToString + ", " + idSist + ", " + index.ToString + ")", [GLOBAL].CONFIG.CONN_STRING_PASS)
                    End If
                Next
                SetPermisosPuesto_ = res
            Catch ex As Exception
                MessageBox.Show("Error al guardar los permisos del usuario " + ex.Message)
                SetPermisosPuesto_ = 0
            End Try
        End Function

        ''' <summary>
        ''' Same delete-then-insert pattern as Save, keyed by group (ID_GRUPO). The delete is
        ''' limited to groups present in qprov_grupo.
        ''' </summary>
        Public Function SetPermGroup_(ByVal GroupID As Integer) As Integer
            Try
                Dim res As Integer
                Dim index As Integer
                Dim idSist As String = CInt(Sistema).ToString()
                res = SqlHelper.ExecuteNonQuery("DELETE QPROV_PERMISOS FROM QPROV_PERMISOS m INNER JOIN qprov_grupo u ON u.ID_GRUPO = m.ID_GRUPO WHERE m.MODULO = " + idSist + " AND u.id_grupo=" +
                                            GroupID.ToString, [GLOBAL].CONFIG.CONN_STRING_PASS)

                For index = 0 To 99
                    If Me(index) Then
                        res = SqlHelper.ExecuteNonQuery("INSERT INTO QPROV_PERMISOS ( ID_GRUPO, MODULO, NOPERM ) VALUES( " + GroupID.ToString + ", " + idSist + ", " + index.ToString + ")", [GLOBAL].CONFIG.CONN_STRING_PASS)
                    End If
                Next
                SetPermGroup_ = res
            Catch ex As Exception
                MessageBox.Show("Error al guardar los permisos del grupo " + ex.Message)
                SetPermGroup_ = 0
            End Try
        End Function

        ''' <summary>
        ''' Builds an independent instance with the same Sistema and all 101 flags. Later changes to
        ''' either object do not affect the other's flag array. On an exception it shows the dialog
        ''' and returns Nothing.
        ''' </summary>
        Public Function Copy() As CLS_PERMISOS
            Try
                Dim P As New CLS_PERMISOS
                P.Sistema = Me.Sistema
                For i = 0 To 100
                    P(i) = Me(i)
                Next
                Copy = P
            Catch ex As Exception
                MessageBox.Show("Error al copiar los permisos " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Identical to Save(UserID) except that every statement runs on the connection string the
        ''' caller passes in.
        ''' </summary>
        Function SavePermisos(ByVal UserID As Integer, ByVal ConexionStringsP As String) As Integer
            Try
                Dim res As Integer
                Dim index As Integer
                Dim idSist As String = CInt(Sistema).ToString()
                res = SqlHelper.ExecuteNonQuery("DELETE QPROV_PERMISOS FROM QPROV_PERMISOS m INNER JOIN CAT_CTRLUSUARIOS u ON u.IDUSUAR = m.IDUSUAR WHERE m.MODULO=" + _
                                            idSist + " AND m.IDUSUAR = " + UserID.ToString, ConexionStringsP)

                For index = 0 To 99
                    If Me(index) Then
                        res = SqlHelper.ExecuteNonQuery("INSERT INTO QPROV_PERMISOS ( IDUSUAR, MODULO, NOPERM ) VALUES( " + UserID.ToString + ", " + idSist + ", " + index.ToString + ")", ConexionStringsP)
                    End If
                Next
                SavePermisos = res
            Catch ex As Exception
                MessageBox.Show("Error al guardar los permisos del usuario " + ex.Message)
                SavePermisos = 0
            End Try
        End Function

        ''' <summary>
        ''' Reading a flag outside 0 to 100 throws in Item. The Catch turns that into False, so any
        ''' out-of-range number counts as not granted.
        ''' </summary>
        Public Function HasPermission(ByVal Permission As Integer) As Boolean
            Try
                Return Item(Permission)
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Stores one group's flags for a menu option as a single SQL batch sent in one call. The
        ''' batch marks the option as using detailed permissions, clears the group's earlier rows
        ''' for this option and system, and disables all of the group's boxes under
        ''' 'menu/&lt;key&gt;'. Then it re-enables and inserts rows only for the flags from 0 to 99
        ''' that are set. GetMenuOptionGroupPermissions reads these rows back, and
        ''' GetMenuOptionPermissionsTable reads the _Enabled boxes.
        ''' </summary>
        Public Function SaveMenuOptionPermission(ByVal OptionKey As String, ByVal GroupCode As String) As Integer
            Try
                ' The numeric Sistema is turned into the system code stored in the sistema column.
                ' If no code is found, the method returns 0 before touching the database.
                Dim SystemCode As String = CLS_SISTEMA.GetClaveSistema(CInt(Sistema))

                If String.IsNullOrWhiteSpace(SystemCode) Then
                    Return 0
                End If

                Dim sSql As New Text.StringBuilder
                sSql.AppendFormat("UPDATE qprov_opcion_menu SET use_detailed_permission = 1 WHERE Clave = '{0}'{2}", SqlText(OptionKey), SqlText(GroupCode), Environment.NewLine)
                sSql.AppendFormat("DELETE FROM qprov_opcion_menu_permiso WHERE Grupo = '{0}' AND clave_opcion_menu = '{3}' AND sistema = '{1}'{2}", SqlText(GroupCode), SqlText(SystemCode), Environment.NewLine, SqlText(OptionKey))
                ' Every box of the option and group is switched off here, and only the modules
                ' listed at the enable step below are switched back on. Boxes for cleared flags
                ' therefore end disabled.
                sSql.AppendFormat("UPDATE qprov_opcion_box SET _Enabled = 0 WHERE root = 'menu/{0}' and id_grupo = '{1}'{2}", SqlText(OptionKey), SqlText(GroupCode), Environment.NewLine)

                Dim sb As New System.Text.StringBuilder
                Dim sModulos As New System.Text.StringBuilder

                For index = 0 To 99
                    If Me(index) Then
                        ' The newline goes only between INSERT statements, and the comma between
                        ' module numbers, never before the first one.
                        If Not String.IsNullOrWhiteSpace(sb.ToString) Then
                            sb.AppendFormat("{0}", Environment.NewLine)
                            sModulos.Append(", ")
                        End If
                        sb.AppendFormat("INSERT INTO qprov_opcion_menu_permiso(Grupo ,clave_opcion_menu ,noPerm, sistema) VALUES('{0}', '{1}', '{2}', '{3}')", SqlText(GroupCode), SqlText(OptionKey), index.ToString, SqlText(SystemCode))
                        ' Example: flags 2 and 5 set give sModulos "2, 5" and two INSERT
                        ' statements separated by a newline, producing "module IN (2, 5)" below.
                        sModulos.Append(index)
                    End If
                Next

                ' With no flag set, nothing is re-enabled or inserted. The option stays marked as
                ' detailed, with all of this group's boxes disabled and no permission rows for it.
                If Not String.IsNullOrWhiteSpace(sb.ToString) Then
                    sSql.AppendFormat("UPDATE qprov_opcion_box SET _Enabled = 1 WHERE root = 'menu/{0}' and id_grupo = '{1}' and module IN ({2}){3}", SqlText(OptionKey), SqlText(GroupCode), sModulos, Environment.NewLine)
                    sSql.Append(sb.ToString)
                End If

                Return SqlHelper.ExecuteNonQuery(sSql.ToString, [GLOBAL].CONFIG.CONN_STRING_PASS)

            Catch ex As Exception
                ' Any failure is rethrown as a new Exception that carries only the original
                ' message text.
                Throw New Exception(String.Format("Error al actualizar e insertar los permisos del menu: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Filters qprov_permisos with ID_PERMISO equal to the nIDSIST argument and modulo equal to
        ''' the PermitId argument. On error it shows a dialog and returns Nothing.
        ''' </summary>
        Public Shared Function GetPermitById_(ByVal PermitId As Integer, ByVal nIDSIST As Integer) As DataTable
            Try
                GetPermitById_ = SqlHelper.ExecuteDatatable("SELECT * FROM qprov_permisos WHERE ID_PERMISO=" + nIDSIST.ToString + " AND modulo=" + CStr(PermitId), [GLOBAL].CONFIG.CONN_STRING_PASS)
            Catch ex As Exception
                MessageBox.Show("Error al cargar todos los permisos " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Has no Try, so database errors reach the caller.
        ''' </summary>
        Public Shared Function GetAllPermisosBySystem_(ByVal nIDSIST As Integer) As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT * FROM qprov_permisos WHERE ID_PERMISO=" + nIDSIST.ToString, [GLOBAL].CONFIG.CONN_STRING_PASS)
        End Function

        ''' <summary>
        ''' Has no Try, so database errors reach the caller.
        ''' </summary>
        Public Shared Function GetAllPermisosByUser_(ByVal nIDUSER As Integer) As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT * FROM qprov_permisos WHERE IDUser=" + nIDUSER.ToString, [GLOBAL].CONFIG.CONN_STRING_PASS)
        End Function

        Public Shared Function GetAllPerms_(ByVal nIDSIST As Integer, ByVal nIDUSER As Integer, PositionId As Integer, GroupId As Integer) As CLS_PERMISOS
            Dim p As New CLS_PERMISOS
            ' LoadFromQuery only ever sets flags to True, so the result is the union of user, position and
            ' group grants, whatever order the queries run in.
            LoadFromQuery("SELECT *  FROM qprov_permisos WHERE ID_PERMISO=" + nIDSIST.ToString + " AND  idUser=" + nIDUSER.ToString, nIDSIST, p)
            LoadFromQuery("SELECT *  FROM qprov_permisos WHERE ID_PERMISO=" + nIDSIST.ToString + " AND NID_PUES=" + CStr(PositionId), nIDSIST, p)
            ' If the group lookup returns Nothing, only the user and position grants are merged.
            ' Each query goes through the Sub overload of LoadFromQuery, which swallows errors, so
            ' a failing query just adds no flags.
            Dim groups As List(Of Integer) = CLS_GROUP.GroupsIdsByUserId(nIDUSER)
            If groups IsNot Nothing Then
                For Each id_grupo As Integer In groups
                    LoadFromQuery("SELECT *  FROM qprov_permisos WHERE ID_PERMISO=" + nIDSIST.ToString + " AND ID_GRUPO=" + CStr(id_grupo), nIDSIST, p)
                Next
            End If
            Return p
        End Function

        ''' <summary>
        ''' Flags come only from the user's own rows for the system. Errors propagate, because the
        ''' Function overload of LoadFromQuery has no Try.
        ''' </summary>
        Public Shared Function GetPermisosByUserAndSystem_(ByVal nIDSIST As Integer, ByVal nIDUSER As Integer) As CLS_PERMISOS
            Return LoadFromQuery("SELECT *  FROM qprov_permisos WHERE ID_PERMISO=" + nIDSIST.ToString + " AND  idUser=" + nIDUSER.ToString, nIDSIST)
        End Function

        ''' <summary>
        ''' Flags come only from the position's rows for the system. Errors propagate to the caller.
        ''' </summary>
        Public Shared Function GetPermisosByPuestoAndSystem_(ByVal nIDSIST As Integer, ByVal nID_PUES As Integer) As CLS_PERMISOS
            Return LoadFromQuery("SELECT *  FROM qprov_permisos WHERE ID_PERMISO=" + nIDSIST.ToString + " AND NID_PUES=" + nID_PUES.ToString, nIDSIST)
        End Function
        ''' <summary>
        ''' Flags come only from the group's rows for the system. Errors propagate to the caller.
        ''' </summary>
        Public Shared Function GetPermByGroupAndSystem_(ByVal nIDSIST As Integer, GroupId As Integer) As CLS_PERMISOS
            Return LoadFromQuery("SELECT *  FROM qprov_permisos WHERE ID_PERMISO=" + nIDSIST.ToString + " AND ID_GRUPO=" + GroupId.ToString, nIDSIST)
        End Function

        ''' <summary>
        ''' Creates a new instance and sets a flag to True for each row's MODULO value. It never
        ''' clears flags. A MODULO that cannot convert to an index in 0 to 100, such as NULL or 150,
        ''' throws to the caller.
        ''' </summary>
        Private Shared Function LoadFromQuery(ByVal Sql As String, ByVal SyId As Integer) As CLS_PERMISOS
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(Sql, [GLOBAL].CONFIG.CONN_STRING_PASS)
            Dim p As New CLS_PERMISOS
            p.Sistema = SyId
            If dt IsNot Nothing Then
                For Each dr As DataRow In dt.Rows
                    p(dr("MODULO")) = True
                Next
            End If
            Return p
        End Function

        ''' <summary>
        ''' Merges rows into an existing instance instead of creating one, and overwrites its
        ''' Sistema with SyId. Errors are swallowed, so an exception partway through the rows leaves
        ''' the flags set so far in place.
        ''' </summary>
        Private Shared Sub LoadFromQuery(ByVal Sql As String, ByVal SyId As Integer, ByRef p As CLS_PERMISOS)
            Try
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(Sql, [GLOBAL].CONFIG.CONN_STRING_PASS)
                p.Sistema = SyId
                If dt IsNot Nothing Then
                    For Each dr As DataRow In dt.Rows
                        p(dr("MODULO")) = True
                    Next
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Uses the logged-in user and no option key, so this overload always takes the general
        ''' GetPermissions path.
        ''' </summary>
        Public Shared Function GetGlobalPermissions(ByVal SystemCode As String) As CLS_PERMISOS
            Return GetGlobalPermissions([GLOBAL].gUsuario.Login, SystemCode, Nothing, [GLOBAL].CONFIG.PassConnectionString)
        End Function

        ''' <summary>
        ''' Recupera los permisos generales de un sistema para el usuario actual
        ''' </summary>
        ''' <param name="SystemCode">Código del sistema</param>
        ''' <param name="OptionKey">Clave de la opcion de menu</param>
        ''' <returns>Objeto de permisos</returns>
        Public Shared Function GetGlobalPermissions(ByVal SystemCode As String, ByVal OptionKey As String) As CLS_PERMISOS
            Return GetGlobalPermissions([GLOBAL].gUsuario.Login, SystemCode, OptionKey, [GLOBAL].CONFIG.PassConnectionString)
        End Function

        ''' <summary>
        ''' Recupera los permisos generales de un sistema
        ''' </summary>
        ''' <param name="SystemCode">Código del sistema</param>
        ''' <param name="OptionKey">Clave de la opcion de menu</param>
        ''' <returns>Objeto de permisos</returns>
        Public Shared Function GetGlobalPermissions(ByVal UserLogin As String, ByVal SystemCode As String, ByVal OptionKey As String) As CLS_PERMISOS
            Return GetGlobalPermissions(UserLogin, SystemCode, OptionKey, [GLOBAL].CONFIG.PassConnectionString)
        End Function

        ''' <summary>
        ''' Recupera los permisos generales de un sistema
        ''' </summary>
        ''' <param name="UserLogin">Login del usuario</param>
        ''' <param name="SystemCode">Código del sistema</param>
        ''' <param name="OptionKey">Clave de la opcion de menu</param>
        ''' <param name="PassConnectionString">Cadenda de conexion</param>
        ''' <returns>Objeto de permisos</returns>
        Public Shared Function GetGlobalPermissions(ByVal UserLogin As String, ByVal SystemCode As String, ByVal OptionKey As String, ByVal PassConnectionString As String) As CLS_PERMISOS
            Dim oResult As CLS_PERMISOS

            ' AndAlso skips the database check when the key is blank. Menu-option permissions
            ' apply only when the user has a type-1 row for this option in qprov_permisos.
            If Not String.IsNullOrWhiteSpace(OptionKey) AndAlso UseMenuOptionPermissions(UserLogin, OptionKey, PassConnectionString) Then
                oResult = GetMenuOptionPermissions(UserLogin, SystemCode, OptionKey, PassConnectionString)
            Else
                oResult = GetPermissions(UserLogin, SystemCode, PassConnectionString)
            End If

            ' Guarantees callers a non-Nothing object. An empty instance has every flag False.
            If oResult Is Nothing Then
                oResult = New CLS_PERMISOS
            End If

            Return oResult
        End Function

        ''' <summary>
        ''' Recupera permisos del sistema
        ''' </summary>
        ''' <param name="SystemCode">Codigo del sistema a recuperar</param>
        Public Shared Function GetPermissions(ByVal SystemCode As String) As CLS_PERMISOS
            Return GetPermissions([GLOBAL].gUsuario.Login, SystemCode, [GLOBAL].CONFIG.PassConnectionString)
        End Function

        ''' <summary>
        ''' Recupera permisos del sistema
        ''' </summary>
        ''' <param name="UserLogin">Login del usuario</param>
        ''' <param name="SystemCode">Codigo del sistema a recuperar</param>
        Public Shared Function GetPermissions(ByVal UserLogin As String, ByVal SystemCode As String) As CLS_PERMISOS
            Return GetPermissions(UserLogin, SystemCode, [GLOBAL].CONFIG.PassConnectionString)
        End Function

        ''' <summary>
        ''' Recupera permisos del sistema
        ''' </summary>
        ''' <param name="UserLogin">Login del usuario</param>
        ''' <param name="SystemCode">Codigo del sistema a recuperar</param>
        ''' <param name="PassConnectionString">Cadena de conexión</param>
        Public Shared Function GetPermissions(ByVal UserLogin As String, ByVal SystemCode As String, ByVal PassConnectionString As String) As CLS_PERMISOS
            ' If GetSistemaId returns 0 or less for the code, the method returns an instance with
            ' every flag False, Sistema Nothing and _IDSIST holding that value.
            Dim oResult As New CLS_PERMISOS
            oResult._IDSIST = CLS_SISTEMA.GetSistemaId(SystemCode, PassConnectionString)

            If oResult._IDSIST > 0 Then
                ' The Integer id is stored as text. For example, id 7 makes Sistema "7", which the
                ' save methods can turn back with CInt.
                oResult._SISTEMA = oResult._IDSIST

                Dim oPermissions As DataTable = GetPermissionsTable(UserLogin, SystemCode, PassConnectionString)

                If oPermissions IsNot Nothing Then
                    For Each row As DataRow In oPermissions.Rows
                        ' Each row sets its flag explicitly from ASIGNADO, where 0 becomes False
                        ' and 1 becomes True. A module without a permission row comes back with
                        ' MODULO NULL; it is skipped, so its flag stays False.
                        If Not IsDBNull(row("MODULO")) Then oResult(row("MODULO")) = row("ASIGNADO")
                    Next
                End If
            End If

            Return oResult
        End Function

        Public Shared Function GetPermissionsTable(ByVal SystemCode As String) As DataTable
            Return GetPermissionsTable([GLOBAL].gUsuario.Login, SystemCode)
        End Function

        Public Shared Function GetPermissionsTable(ByVal UserLogin As String, ByVal SystemCode As String) As DataTable
            Return GetPermissionsTable(UserLogin, SystemCode, [GLOBAL].CONFIG.PassConnectionString)
        End Function

        ''' <summary>
        ''' Builds a script that finds the user id by login and the system id by code. It then lists
        ''' every row of Cat_CtlUsuarioModuloProveedor in CODUSR order, left-joined to the user's
        ''' permission rows for that system on MODULO = CODUSR. The flag number returned is the
        ''' permission row's NOPERM. ASIGNADO is 1 exactly when a matching permission row exists. An
        ''' unknown login or code leaves the variable NULL, no row matches, and every row comes back
        ''' with ASIGNADO 0.
        ''' </summary>
        Public Shared Function GetPermissionsTable(ByVal UserLogin As String, ByVal SystemCode As String, ByVal PassConnectionString As String) As DataTable
            Dim sSql As New StringBuilder("DECLARE @Id_User INT ")
            sSql.AppendLine()
            sSql.AppendLine("DECLARE @ID_SIST INT")
            sSql.AppendFormat("SET @Id_User = (SELECT Idusuar FROM Cat_ctrlUsuarios WHERE LOGIN = '{0}'){1}", SqlText(UserLogin), Environment.NewLine)
            sSql.AppendLine("BEGIN")
            sSql.AppendFormat("SET @ID_SIST = (SELECT IDSIST FROM prov_Sistemas WHERE cod_sist = '{0}'){1}", SqlText(SystemCode), Environment.NewLine)
            sSql.AppendLine("SELECT [MODULO] = a.NOPERM, ")
            sSql.AppendLine("	[DESCRIPCION] = b.CTRLUSR,")
            sSql.AppendLine("	[ASIGNADO] = CASE WHEN a.NOPERM IS NULL THEN 0 ELSE 1 END")
            sSql.AppendLine("FROM Cat_CtlUsuarioModuloProveedor b")
            sSql.AppendLine("	LEFT JOIN QPROV_PERMISOS a ON a.MODULO = b.CODUSR AND a.idUser = @Id_User AND a.IDSIST = @ID_SIST")
            sSql.AppendLine("ORDER BY b.CODUSR")
            sSql.AppendLine("END")

            Return SqlHelper.ExecuteDatatable(sSql.ToString, PassConnectionString)
        End Function

        ''' <summary>
        ''' Recupera permisos de una opcion de menu
        ''' </summary>
        ''' <param name="SystemCode">Codigo del sistema</param>
        ''' <param name="OptionKey">Clave de la opcion</param>
        Public Shared Function GetMenuOptionPermissions(ByVal SystemCode As String, ByVal OptionKey As String) As CLS_PERMISOS
            Return GetMenuOptionPermissions([GLOBAL].gUsuario.Login, SystemCode, OptionKey)
        End Function

        ''' <summary>
        ''' Recupera permisos de una opcion de menu
        ''' </summary>
        ''' <param name="UserLogin">Login del usuario</param>
        ''' <param name="SystemCode">Codigo del sistema</param>
        ''' <param name="OptionKey">Clave de la opcion</param>
        Public Shared Function GetMenuOptionPermissions(ByVal UserLogin As String, ByVal SystemCode As String, ByVal OptionKey As String) As CLS_PERMISOS
            Return GetMenuOptionPermissions(UserLogin, SystemCode, OptionKey, [GLOBAL].CONFIG.PassConnectionString)
        End Function

        ''' <summary>
        ''' Recupera permisos de una opcion de menu
        ''' </summary>
        ''' <param name="UserLogin">Login del usuario</param>
        ''' <param name="SystemCode">Codigo del sistema</param>
        ''' <param name="OptionKey">Clave de la opcion</param>
        ''' <param name="PassConnectionString">Cadena de conexión</param>
        Public Shared Function GetMenuOptionPermissions(ByVal UserLogin As String, ByVal SystemCode As String, ByVal OptionKey As String, PassConnectionString As String) As CLS_PERMISOS
            ' Same flow as GetPermissions, but the rows come from the menu-option table. Each row
            ' sets its flag explicitly from ASIGNADO, so a 0 row can turn off a flag that an
            ' earlier row for the same module turned on.
            Dim oResult As New CLS_PERMISOS
            oResult._IDSIST = CLS_SISTEMA.GetSistemaId(SystemCode, PassConnectionString)

            If oResult._IDSIST > 0 Then
                oResult._SISTEMA = oResult._IDSIST

                Dim oPermissions As DataTable = GetMenuOptionPermissionsTable(UserLogin, SystemCode, OptionKey, PassConnectionString)

                If oPermissions IsNot Nothing Then
                    For Each row As DataRow In oPermissions.Rows
                        oResult(row("MODULO")) = row("ASIGNADO")
                    Next
                End If
            End If

            Return oResult
        End Function

        Public Shared Function GetMenuOptionPermissionsTable(ByVal SystemCode As String, ByVal OptionKey As String)
            Return GetMenuOptionPermissionsTable([GLOBAL].gUsuario.Login, SystemCode, OptionKey)
        End Function

        Public Shared Function GetMenuOptionPermissionsTable(ByVal UserLogin As String, ByVal SystemCode As String, ByVal OptionKey As String)
            Return GetMenuOptionPermissionsTable(UserLogin, SystemCode, OptionKey, [GLOBAL].CONFIG.PassConnectionString)
        End Function

        Public Shared Function GetMenuOptionPermissionsTable(ByVal UserLogin As String, ByVal SystemCode As String, ByVal OptionKey As String, ByVal PassConnectionString As String)

            Try
                Dim sSql As New StringBuilder
                sSql.AppendLine(String.Format("DECLARE @Id_User INT = (SELECT Idusuar FROM Cat_ctrlUsuarios WHERE LOGIN = '{0}')", SqlText(UserLogin)))
                sSql.AppendLine(String.Format("DECLARE @ID_SIST INT = (SELECT IDSIST FROM prov_Sistemas WHERE cod_sist = '{0}')", SqlText(SystemCode)))
                sSql.AppendLine(String.Format("DECLARE @CLAVE_OPCION VARCHAR(100) = '{0}'", SqlText(OptionKey)))
                sSql.AppendLine("DECLARE @Complements AS TABLE(Idx INT, [Key] VARCHAR(200), Txt VARCHAR(200), Aux VARCHAR(400), Grupo VARCHAR(50))")
                sSql.AppendLine("INSERT INTO @Complements(Idx,[Key],Txt,Aux,Grupo) SELECT DISTINCT p.Idx,p.[Key],p.Txt,p.Aux, qp.Grupo")
                sSql.AppendLine("FROM prov_permisosSistProv p INNER JOIN qprov_permisos_extra qp ON p.[Key] = qp.Permiso")
                sSql.AppendLine("WHERE p.id_sist = @ID_SIST AND qp.IDUsuar = @Id_User AND qp.IDSIST = @ID_SIST")
                sSql.AppendLine("INSERT INTO @Complements(Idx,[Key],Txt,Aux,Grupo) SELECT DISTINCT p.Idx,p.[Key],p.Txt,p.Aux, g.Grupo")
                sSql.AppendLine("FROM prov_permisosSistProv p INNER JOIN qprov_grupo_permisos g ON p.Idx = g.Idx INNER JOIN qprov_grupo_usuarios gu ON gu.ID_GRUPO = g.ID_GRUPO")
                sSql.AppendLine("WHERE p.id_sist = @ID_SIST AND gu.IDUsuar = @Id_User")
                ' One Idx can appear once per group, and the loader applies rows in the order
                ' returned. No ORDER BY is given, so the order of duplicate Idx rows is left to
                ' the server.
                sSql.AppendLine("SELECT MODULO = k.Idx,[DESCRIPCION] = CONCAT(k.Txt, k.Aux),ASIGNADO = IIF(m.module IS NULL,0,1)")
                sSql.AppendLine("FROM @Complements k")
                sSql.AppendLine("	LEFT JOIN qprov_opcion_box m ON m.module = k.Idx AND m.root = CONCAT('menu/', @CLAVE_OPCION)")
                sSql.AppendLine("	AND m.id_grupo = k.Grupo AND m._Enabled = 1")

                Return SqlHelper.ExecuteDatatable(sSql.ToString, PassConnectionString)

            Catch ex As Exception
                Throw New Exception(String.Format("Error al recuperar los permisos de la opción de menú: {0}", ex.Message))
            End Try
        End Function


        ''' <summary>
        ''' Recupera permisos de un grupo de usuarios por opcion de menu (jerarquico)
        ''' </summary>
        ''' <param name="GroupCode">Codigo del grupo</param>
        Public Shared Function GetMenuOptionGroupPermissions(ByVal GroupCode As String, ByVal SystemCode As String) As CLS_PERMISOS
            Return GetMenuOptionGroupPermissions(GroupCode, SystemCode, [GLOBAL].CONFIG.PassConnectionString)
        End Function

        ''' <summary>
        ''' Recupera permisos de un grupo de usuarios por opcion de menu (jerarquico)
        ''' </summary>
        ''' <param name="GroupCode">Codigo del grupo</param>
        Public Shared Function GetMenuOptionGroupPermissions(ByVal GroupCode As String, ByVal SystemCode As String, ByVal PassConnectionString As String) As CLS_PERMISOS
            ' Reads back the rows SaveMenuOptionPermission inserted for this group and system
            ' code, across all menu options, and sets each noPerm flag to True. If the system code
            ' is unknown, it returns an instance with every flag False. Any error is rethrown with
            ' only its message.
            Try
                Dim oResult As New CLS_PERMISOS
                oResult._IDSIST = CLS_SISTEMA.GetSistemaId(SystemCode, PassConnectionString)

                If oResult._IDSIST > 0 Then
                    Dim sSql As New StringBuilder
                    oResult._SISTEMA = oResult._IDSIST
                    sSql.AppendFormat("SELECT * FROM qprov_opcion_menu_permiso WHERE grupo = '{0}' AND sistema = '{1}'", SqlText(GroupCode), SqlText(SystemCode))

                    Dim oPermissions As DataTable = SqlHelper.ExecuteDatatable(sSql.ToString, PassConnectionString)


                    If oPermissions IsNot Nothing Then
                        For Each row As DataRow In oPermissions.Rows
                            oResult(row("noPerm")) = True
                        Next
                    End If
                End If

                Return oResult
            Catch ex As Exception
                Throw New Exception(String.Format("Error al recuperar los permisos del grupo: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Indica si el usuario actual usa permisos específicos sobre una opción del menú
        ''' </summary>
        ''' <param name="OptionKey">Clave de la opción del menú</param>
        ''' <returns>True si se usan permisos específicos</returns>
        Public Shared Function UseMenuOptionPermissions(ByVal OptionKey As String) As Boolean
            Return UseMenuOptionPermissions([GLOBAL].gUsuario.Login, OptionKey)
        End Function

        Public Shared Function UseMenuOptionPermissions(ByVal UserLogin As String, ByVal OptionKey As String) As Boolean
            Return UseMenuOptionPermissions(UserLogin, OptionKey, [GLOBAL].CONFIG.PassConnectionString)
        End Function

        Public Shared Function UseMenuOptionPermissions(ByVal UserLogin As String, ByVal OptionKey As String, ByVal PassConnectionString As String) As Boolean
            Try
                Dim sSql As New StringBuilder
                sSql.AppendLine(String.Format("DECLARE @Id_User INT = (SELECT Idusuar FROM Cat_ctrlUsuarios WHERE LOGIN = '{0}')", SqlText(UserLogin)))
                sSql.AppendLine(String.Format("DECLARE @CLAVE_OPCION VARCHAR(100) = '{0}'", SqlText(OptionKey)))
                sSql.AppendLine("IF EXISTS(")
                sSql.AppendLine("	SELECT * ")
                sSql.AppendLine("	FROM qprov_permisos qp")
                sSql.AppendLine("	WHERE qp.idUser = @Id_User ")
                sSql.AppendLine("		AND qp.opcionMenu = @CLAVE_OPCION")
                sSql.AppendLine("		AND qp.tipoPermiso = 1")
                sSql.AppendLine(")")
                sSql.AppendLine("BEGIN SELECT 1 END ")
                sSql.AppendLine("ELSE")
                sSql.AppendLine("BEGIN SELECT 0 END ")

                Return CBool(SqlHelper.ExecuteScalar(sSql.ToString, PassConnectionString))

            Catch ex As Exception
                Throw New Exception(String.Format("Error al recuperar los permisos del usuario: {0}", ex.Message))
            End Try
        End Function

        Public Shared Function GetMenuOptionGroups(ByVal OptionKey As String)
            Return GetMenuOptionGroups(OptionKey, [GLOBAL].CONFIG.PassConnectionString)
        End Function

        ''' <summary>
        ''' Returns every qprov_opcion_menu_permiso row for the option key, across all groups and
        ''' systems, sorted by grupo. Errors are rethrown with only their message.
        ''' </summary>
        Public Shared Function GetMenuOptionGroups(ByVal OptionKey As String, ByVal PassConnectionString As String)
            Try
                Dim sSql = New StringBuilder()
                sSql.AppendFormat("SELECT * FROM qprov_opcion_menu_permiso WHERE clave_opcion_menu = '{0}' ORDER BY grupo", SqlText(OptionKey))
                Return SqlHelper.ExecuteDatatable(sSql.ToString, PassConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("Error al recuperar los grupos de la opción de menú: {0}", ex.Message))
            End Try
        End Function

        Public Shared Sub ClearMenuOptionGroups(ByVal OptionKey As String)
            ClearMenuOptionGroups(OptionKey, [GLOBAL].CONFIG.PassConnectionString)
        End Sub

        ''' <summary>
        ''' Deletes the option's permission rows for all groups and systems. qprov_opcion_box and
        ''' the option's use_detailed_permission flag are left unchanged. The DELETE runs through
        ''' ExecuteDatatable, and the returned table is discarded.
        ''' </summary>
        Public Shared Sub ClearMenuOptionGroups(ByVal OptionKey As String, ByVal PassConnectionString As String)
            Try
                SqlHelper.ExecuteDatatable(String.Format("DELETE FROM qprov_opcion_menu_permiso WHERE clave_opcion_menu = '{0}'", SqlText(OptionKey)), PassConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("Error al eliminar los grupos: {0}", ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Doubles each single quote so the value can sit inside a '...' SQL literal. Example:
        ''' abc'd becomes abc''d. Nothing is returned as Nothing, which String.Format inserts as no
        ''' text, so the literal becomes ''.
        ''' </summary>
        Private Shared Function SqlText(ByVal Value As String) As String
            If Value Is Nothing Then
                Return Nothing
            End If
            Return Value.Replace("'", "''")
        End Function


    End Class
End Namespace
