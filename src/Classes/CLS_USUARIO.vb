Imports System.Data.SqlClient
Imports LORVAVEX.EVRERA.DataAccess

Namespace Classes
    ''' <summary>
    ''' A user of the system, held by GLOBAL.gUsuario once logged in. The profile is one row of the
    ''' PASS database's user table, Cat_CtrlUsuarios (IDUSUAR, LOGIN, PASSWORD, NOMBRE, INICIALES,
    ''' CORREO, USE_EMAIL, NIVEL, IDSIST, NID_PUES, CLAVE_PUESTO, ID_GRUPO, CLAVE_GRUPO, DIAINI,
    ''' DIAFIN, DIAS, HORAINI, HORAFIN); the level, day and hour windows and the weekday flags are
    ''' the ones it shares with a position (CLS_ELEMENTO).
    ''' </summary>
    Public Class CLS_USUARIO
        Inherits CLS_ELEMENTO

        ''' <summary>
        ''' The user's login name (CLS_PERMISOS reads the permissions of GLOBAL.gUsuario by it).
        ''' </summary>
        Public Property Login As String

        Public Property ID As Integer
        Public Property Nombre As String
        Public Property Iniciales As String
        Public Property Password As String
        Public Property Correo As String
        ''' <summary>
        ''' 1 when the user also wants the internal messages by e-mail.
        ''' </summary>
        Public Property UseEmail As Integer
        ''' <summary>
        ''' The id of the user's position (NID_PUES of CAT_PUESTOS); PositionCode is its code.
        ''' </summary>
        Public Property Puesto As Integer
        Public Property PositionCode As String
        Public Property GroupId As Integer
        Public Property GroupCode As String
        ''' <summary>
        ''' True once a lookup has found the user.
        ''' </summary>
        Public Property Existe As Boolean

        Public Property Nivel As Integer
            Get
                Return m_NIVEL
            End Get
            Set(value As Integer)
                m_NIVEL = value
            End Set
        End Property

        ''' <summary>
        ''' First and last day of the month the user may log in on.
        ''' </summary>
        Public Property DiaInicio As Integer
            Get
                Return m_DIAINI
            End Get
            Set(value As Integer)
                m_DIAINI = value
            End Set
        End Property

        Public Property DiaFin As Integer
            Get
                Return m_DIAFIN
            End Get
            Set(value As Integer)
                m_DIAFIN = value
            End Set
        End Property

        ''' <summary>
        ''' The minutes of the hour window's start and end (HoraInicial and HoraFinal give the hours).
        ''' </summary>
        Public Property MinutoInicial As Integer
            Get
                Return m_HORAINI.Minute
            End Get
            Set(value As Integer)
                m_HORAINI = m_HORAINI.Date.AddHours(m_HORAINI.Hour).AddMinutes(value)
            End Set
        End Property

        Public Property MinutoFinal As Integer
            Get
                Return m_HORAFIN.Minute
            End Get
            Set(value As Integer)
                m_HORAFIN = m_HORAFIN.Date.AddHours(m_HORAFIN.Hour).AddMinutes(value)
            End Set
        End Property

        Public Property Lunes As Boolean
            Get
                Return m_LUNES
            End Get
            Set(value As Boolean)
                m_LUNES = value
            End Set
        End Property

        Public Property Martes As Boolean
            Get
                Return m_MARTES
            End Get
            Set(value As Boolean)
                m_MARTES = value
            End Set
        End Property

        Public Property Miercoles As Boolean
            Get
                Return m_MIERCOLES
            End Get
            Set(value As Boolean)
                m_MIERCOLES = value
            End Set
        End Property

        Public Property Jueves As Boolean
            Get
                Return m_JUEVES
            End Get
            Set(value As Boolean)
                m_JUEVES = value
            End Set
        End Property

        Public Property Viernes As Boolean
            Get
                Return m_VIERNES
            End Get
            Set(value As Boolean)
                m_VIERNES = value
            End Set
        End Property

        Public Property Sabado As Boolean
            Get
                Return m_SABADO
            End Get
            Set(value As Boolean)
                m_SABADO = value
            End Set
        End Property

        Public Property Domingo As Boolean
            Get
                Return m_DOMINGO
            End Get
            Set(value As Boolean)
                m_DOMINGO = value
            End Set
        End Property

        ''' <summary>
        ''' The user's permissions in the user's own system: the union of the user's, the position's
        ''' and the groups' grants (CLS_PERMISOS.GetAllPerms_).
        ''' </summary>
        Public Property Permisos As CLS_PERMISOS
            Get
                Return m_PERMISOS
            End Get
            Set(value As CLS_PERMISOS)
                m_PERMISOS = value
            End Set
        End Property

        ''' <summary>
        ''' True when a user has this login and password.
        ''' </summary>
        Public Shared Function ExistUsuario_(ByVal Login As String, ByVal Password As String) As Boolean
            Dim parameters As New Hashtable From {{"@LOGIN", If(Login, String.Empty)}, {"@PASSWORD", If(Password, String.Empty)}}
            Return GetUsuarios("SELECT * FROM Cat_CtrlUsuarios WHERE LOGIN = @LOGIN AND PASSWORD = @PASSWORD", parameters).Rows.Count > 0
        End Function

        ''' <summary>
        ''' The user with this login, with the permissions loaded, or Nothing when there is none.
        ''' </summary>
        Public Shared Function GetUsuaurioByLogin_(ByVal Login As String) As CLS_USUARIO
            Dim usr As CLS_USUARIO = GetUsuario("LOGIN", Login)
            If usr IsNot Nothing Then usr.Permisos = CLS_PERMISOS.GetAllPerms_(usr.m_IdSistema, usr.ID, usr.Puesto, usr.GroupId)
            Return usr
        End Function

        ''' <summary>
        ''' The user with these initials, or Nothing when there is none.
        ''' </summary>
        Public Shared Function GetUsuaurioByIniciales_(ByVal Iniciales As String) As CLS_USUARIO
            Return GetUsuario("INICIALES", Iniciales)
        End Function

        ''' <summary>
        ''' The user with this name, or Nothing when there is none.
        ''' </summary>
        Public Shared Function GetUserByName_(ByVal Nombre As String) As CLS_USUARIO
            Return GetUsuario("NOMBRE", Nombre)
        End Function

        ''' <summary>
        ''' Every user's initials and name (columns INICIALES and NOMBRE), by name.
        ''' </summary>
        Public Shared Function GetAllUsuario_() As DataTable
            Return GetUsuarios("SELECT INICIALES, NOMBRE FROM Cat_CtrlUsuarios ORDER BY NOMBRE", Nothing)
        End Function

        Private m_IdSistema As Integer

        Private Shared Function GetUsuarios(ByVal Sql As String, ByVal Parameters As Hashtable) As DataTable
            Return SqlHelper.ExecuteDatatable(Sql, Parameters, [GLOBAL].CONFIG.CONN_STRING_PASS, 90)
        End Function

        ''' <summary>
        ''' The first user whose column (LOGIN, INICIALES or NOMBRE) equals the value, trimmed.
        ''' </summary>
        Private Shared Function GetUsuario(ByVal Column As String, ByVal Value As String) As CLS_USUARIO
            Dim parameters As New Hashtable From {{"@VALUE", If(Value, String.Empty).Trim()}}
            Dim dt As DataTable = GetUsuarios("SELECT * FROM Cat_CtrlUsuarios WHERE " & Column & " = @VALUE ORDER BY IDUSUAR", parameters)
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return Nothing
            Return FromRow(dt.Rows(0))
        End Function

        ''' <summary>
        ''' Builds the profile from one row of the user table. A column the table lacks, or a null,
        ''' leaves its default: level 99, days 1 to 31, every weekday, the whole day (00:00 to 23:59).
        ''' </summary>
        Private Shared Function FromRow(ByVal row As DataRow) As CLS_USUARIO
            Dim Valor = Function(column As String, defecto As Object) As Object
                            If Not row.Table.Columns.Contains(column) OrElse IsDBNull(row(column)) Then Return defecto
                            Return row(column)
                        End Function
            Dim usr As New CLS_USUARIO
            usr.ID = CInt(Valor("IDUSUAR", 0))
            usr.Login = CStr(Valor("LOGIN", String.Empty)).Trim()
            usr.Password = CStr(Valor("PASSWORD", String.Empty)).Trim()
            usr.Nombre = CStr(Valor("NOMBRE", String.Empty)).Trim()
            usr.Iniciales = CStr(Valor("INICIALES", String.Empty)).Trim()
            usr.Correo = CStr(Valor("CORREO", String.Empty)).Trim()
            usr.UseEmail = CInt(Valor("USE_EMAIL", 0))
            usr.m_IdSistema = CInt(Valor("IDSIST", 0))
            usr.Puesto = CInt(Valor("NID_PUES", 0))
            usr.PositionCode = CStr(Valor("CLAVE_PUESTO", String.Empty)).Trim()
            usr.GroupId = CInt(Valor("ID_GRUPO", 0))
            usr.GroupCode = CStr(Valor("CLAVE_GRUPO", String.Empty)).Trim()
            usr.m_NIVEL = CInt(Valor("NIVEL", 99))
            usr.m_DIAINI = CInt(Valor("DIAINI", 1))
            usr.m_DIAFIN = CInt(Valor("DIAFIN", 31))
            ' One character a day from Monday, blank for a day not allowed, as for a position.
            usr.m_DIAS = CStr(Valor("DIAS", "LMMJVSD")).PadRight(7)
            usr.m_LUNES = usr.m_DIAS(0) <> " "c
            usr.m_MARTES = usr.m_DIAS(1) <> " "c
            usr.m_MIERCOLES = usr.m_DIAS(2) <> " "c
            usr.m_JUEVES = usr.m_DIAS(3) <> " "c
            usr.m_VIERNES = usr.m_DIAS(4) <> " "c
            usr.m_SABADO = usr.m_DIAS(5) <> " "c
            usr.m_DOMINGO = usr.m_DIAS(6) <> " "c
            usr.m_HORAINI = CDate(Valor("HORAINI", Date.MinValue))
            usr.m_HORAFIN = CDate(Valor("HORAFIN", Date.MinValue.AddHours(23).AddMinutes(59)))
            usr.Existe = True
            Return usr
        End Function

    End Class
End Namespace
