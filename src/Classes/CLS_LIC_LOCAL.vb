Namespace Classes
Public Class CLS_LIC_LOCAL
#Region "Declaraciones"
    Private Shared dbConnection As New SqlClient.SqlConnection
    'CADENA DE CONEXION AL SERVIDOR DE LICENCIAS DEL PROVEEDOR
    Private Shared licenseConnectionString As String = LORVAVEX.EVRERA.BusinessLayer.CLS_Encryption.AES256_Decrypt("IWBrUB4uNdW81DQtq7Q6bYnSLLFtBhI8XAs5LnETdmKRV7V1m0UuFOiY7X0JZzHN5CsuAQ2ob7BT96nblIQi80RWteNlohtIS+8RZESEcpzldYE+xcxKSwhkgwc/G+dKTQnP8hAd7p8zdXb5RfduLcvuF3s26bhjAuUrUwhuYwTmogT8Hgm07lL/bo6B64IJAI5/W4TJUjCcXb48XlIWse==")
#End Region
#Region "Constructores"

    Public Sub New()
        'INICIALIZACION RANDOM DE VARIABLES
        IdLicencia = String.Empty
        IdCliente = String.Empty
        TipoCliente = String.Empty
        IdProyecto = String.Empty
        NombreProyecto = String.Empty
        FechaCaducidad = Now
        MaxProyectos = ""
        MaxUsuarios = ""
        EstatusLicencia = ""
        FechaUltimaVerificacion = Now
        TipoLicencia = ""
        ConnectionString = String.Empty
        ConnectionStringLicServer = String.Empty
        ObjectId = String.Empty
        LicenciaNueva = String.Empty
        CodigoSeguridad = String.Empty
        Email = String.Empty
        PreguntaSecreta = String.Empty
        RespuestaSecreta = String.Empty
        NumProyectos = 0
        isLibrary = String.Empty
        LibraryName = String.Empty
        comment = vbNullString
        SponsorCode = 0
        CreationDate = Now
        MasterLicense = ""
    End Sub
    Public Sub New(ConnectionStringLicServer As String, SerialLicense As String, IdProject As String)
        'ASIGNACION DE VALORES DEL CLIENTE
        SetLicensingInfo(ConnectionStringLicServer, SerialLicense, IdProject)
    End Sub
    Public Sub New(ConnectionStringLicServer As String, SerialLicense As String)
        Me.New(ConnectionStringLicServer, SerialLicense, 0)
    End Sub
    ''' <summary>
    ''' Inicializa los propiedades de la licencia con informacion de llave primaria
    ''' </summary>
    ''' <param name="ConnectionStringLicServer">Conexion</param>
    ''' <param name="LicenseId">Llave primaria de la licencia</param>
    Public Sub New(ConnectionStringLicServer As String, LicenseId As Integer)
        'BUFFER OBJECTS
        Dim SQLL As String
        Dim dt As New DataTable
        Dim DA As SqlClient.SqlDataAdapter
        Dim cmd As SqlClient.SqlCommand
        'CREACION DEL DATASET
        Try
            'CONSULTA DE SQL
            SQLL = "SELECT * FROM LICENSE WHERE Id=" & LicenseId & ""
            'CONEXION A LA BASE DE DATOS DEL SISTEMA
            OpenConnection_License(ConnectionStringLicServer)
            'INICIA UN COMANDO SQL
            cmd = New SqlClient.SqlCommand
            cmd.Connection = dbConnection
            cmd.CommandTimeout = 999
            cmd.CommandText = SQLL
            'INICIA UN ADAPTADOR DE DATOS
            DA = New SqlClient.SqlDataAdapter(cmd)
            'SE RELLENAN LAS TABLAS DEL DATASET
            DA.Fill(dt)
            'SE DA EL FORMATO A LAS TABLAS DEL DATA SET
            If dt.Rows.Count > 0 Then
                'OBTENER SERIE DE LA LICENCIA
                SetLicensingInfo(ConnectionStringLicServer, dt.Rows(0)("Code"), 0)
            Else
                IdLicencia = -1
            End If

        Catch ex As Exception
            'DETECCION DE ERROR DE CONEXION FISICA
            IdLicencia = -1
            MessageBox.Show("Error al cargar los datos de licencia: " & ex.Message, "Licencias", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region
#Region "Propiedades"
    ''' <summary>
    ''' Id de la licencia maestra
    ''' </summary>
    Public Property MasterLicense As String
        Get
            Return _MasterLicense
        End Get
        Set(value As String)
            _MasterLicense = value
        End Set
    End Property
    Private _MasterLicense As String
    ''' <summary>
    ''' Comentario sobre el pago
    ''' </summary>
    Public Property PaymentComment As String
        Get
            Return _PaymentComment
        End Get
        Set(value As String)
            _PaymentComment = value
        End Set
    End Property
    Private _PaymentComment As String
    ''' <summary>
    ''' Monto del pago
    ''' </summary>
    Public Property PaymentAmount As Double
        Get
            Return _PaymentAmount
        End Get
        Set(value As Double)
            _PaymentAmount = value
        End Set
    End Property
    Private _PaymentAmount As Double = 0
    ''' <summary>
    ''' Fecha de pago de la licencia
    ''' </summary>
    Public Property PaymentDate As DateTime
        Get
            Return _PaymentDate
        End Get
        Set(value As DateTime)
            _PaymentDate = value
        End Set
    End Property
    Private _PaymentDate As DateTime
    ''' <summary>
    ''' ID de Sponsor
    ''' </summary>
    Public Property SponsorCode As String
        Get
            Return _SponsorCode
        End Get
        Set(value As String)
            _SponsorCode = value
        End Set
    End Property
    Private _SponsorCode As Integer = 0
    ''' <summary>
    ''' Indica el numero maximo de Proyectos
    ''' </summary>
    Public Property NumProyectos As Integer
        Get
            Return _NumProyectos
        End Get
        Set(value As Integer)
            _NumProyectos = value
        End Set
    End Property
    Private _NumProyectos As Integer = 0
    ''' <summary>
    ''' indica si la licencia es de una libreria
    ''' </summary>
    Public Property isLibrary As String
        Get
            Return _isLibrary
        End Get
        Set(value As String)
            _isLibrary = value
        End Set
    End Property
    Private _isLibrary As String
    ''' <summary>
    ''' Comentario al licenciamiento
    ''' </summary>
    Public Property comment As String
        Get
            Return _comment
        End Get
        Set(value As String)
            _comment = value
        End Set
    End Property
    Private _comment As String
    ''' <summary>
    ''' Nombre de libreria
    ''' </summary>
    Public Property LibraryName As String
        Get
            Return _LibraryName
        End Get
        Set(value As String)
            _LibraryName = value
        End Set
    End Property
    Private _LibraryName As String
    ''' <summary>
    ''' Id del cliente
    ''' </summary>
    Public Property ClientId As String
        Get
            Return _ClientId
        End Get
        Set(value As String)
            _ClientId = value
        End Set
    End Property
    Private _ClientId As String
    ''' <summary>
    ''' Codigo del cliente (Libreta de Consultores)
    ''' </summary>
    Public Property ClientCode As String
        Get
            Return _ClientCode
        End Get
        Set(value As String)
            _ClientCode = value
        End Set
    End Property
    Private _ClientCode As String
    ''' <summary>
    ''' Nombre del cliente
    ''' </summary>
    Public Property ClientName As String
        Get
            Return _ClientName
        End Get
        Set(value As String)
            _ClientName = value
        End Set
    End Property
    Private _ClientName As String
    ''' <summary>
    ''' Dirección del cliente
    ''' </summary>
    Public Property ClientAddress As String
        Get
            Return _ClientAddress
        End Get
        Set(value As String)
            _ClientAddress = value
        End Set
    End Property
    Private _ClientAddress As String
    ''' <summary>
    ''' Telefono del cliente
    ''' </summary>
    Public Property ClientPhone As String
        Get
            Return _ClientPhone
        End Get
        Set(value As String)
            _ClientPhone = value
        End Set
    End Property
    Private _ClientPhone As String
    ''' <summary>
    ''' Email del cliente
    ''' </summary>
    Public Property ClientEmail As String
        Get
            Return _ClientEmail
        End Get
        Set(value As String)
            _ClientEmail = value
        End Set
    End Property
    Private _ClientEmail As String
    ''' <summary>
    ''' COMENTARIOS DEL CLIENTE
    ''' </summary>
    Public Property ClientComment As String
        Get
            Return _ClientComment
        End Get
        Set(value As String)
            _ClientComment = value
        End Set
    End Property
    Private _ClientComment As String
    ''' <summary>
    ''' SERIAL DE CADA LICENCIA
    ''' </summary>
    Public Property SerieLicencia As String
        Get
            Return _SerieLicencia
        End Get
        Set(value As String)
            _SerieLicencia = value
        End Set
    End Property
    Private _SerieLicencia As String
    ''' <summary>
    ''' ID DEL OBJETO
    ''' </summary>
    Public Property ObjectId As String
        Get
            Return _ObjectId
        End Get
        Set(value As String)
            _ObjectId = value
        End Set
    End Property
    Private _ObjectId As String
    ''' <summary>
    ''' Id de la licencia
    ''' </summary>
    Public Property IdLicencia As String
        Get
            Return _IdLicencia
        End Get
        Set(value As String)
            _IdLicencia = value
        End Set
    End Property
    Private _IdLicencia As String
    ''' <summary>
    ''' id del cliente de la licencia
    ''' </summary>
    Public Property IdCliente As String
        Get
            Return _IdCliente
        End Get
        Set(value As String)
            _IdCliente = value
        End Set
    End Property
    Private _IdCliente As String
    ''' <summary>
    ''' TIPO DE CLIENTE
    ''' </summary>
    Public Property TipoCliente As String
        Get
            Return _TipoCliente
        End Get
        Set(value As String)
            _TipoCliente = value
        End Set
    End Property
    Private _TipoCliente As String
    ''' <summary>
    ''' Id del proyecto
    ''' </summary>
    Public Property IdProyecto As String
        Get
            Return _IdProyecto
        End Get
        Set(value As String)
            _IdProyecto = value
        End Set
    End Property
    Private _IdProyecto As String
    ''' <summary>
    ''' Nombre del proyecto
    ''' </summary>
    Public Property NombreProyecto As String
        Get
            Return _NombreProyecto
        End Get
        Set(value As String)
            _NombreProyecto = value
        End Set
    End Property
    Private _NombreProyecto As String
    ''' <summary>
    ''' Fecha de caducidad de la licencia
    ''' </summary>
    Public Property FechaCaducidad As Date
        Get
            Return _FechaCaducidad
        End Get
        Set(value As Date)
            _FechaCaducidad = value
        End Set
    End Property
    Private _FechaCaducidad As Date
    ''' <summary>
    ''' Fecha de creacion de licencia
    ''' </summary>
    Public Property CreationDate As DateTime
        Get
            Return _CreationDate
        End Get
        Set(value As DateTime)
            _CreationDate = value
        End Set
    End Property
    Private _CreationDate As DateTime
    ''' <summary>
    ''' Numero maximo de proyectos a realizar
    ''' </summary>
    Public Property MaxProyectos As String
        Get
            Return _MaxProyectos
        End Get
        Set(value As String)
            _MaxProyectos = value
        End Set
    End Property
    Private _MaxProyectos As String
    ''' <summary>
    ''' Numero maximo de usuarios
    ''' </summary>
    Public Property MaxUsuarios As String
        Get
            Return _MaxUsuarios
        End Get
        Set(value As String)
            _MaxUsuarios = value
        End Set
    End Property
    Private _MaxUsuarios As String = String.Empty
    ''' <summary>
    ''' Estado de la licencia: P, no usado aun, - Licenciado
    ''' </summary>
    Public Property EstatusLicencia As String
        Get
            Return _EstatusLicencia
        End Get
        Set(value As String)
            _EstatusLicencia = value
        End Set
    End Property
    Private _EstatusLicencia As String
    ''' <summary>
    ''' Fecha de ultima verificacion de licencia
    ''' </summary>
    Public Property FechaUltimaVerificacion As Date
        Get
            Return _FechaUltimaVerificacion
        End Get
        Set(value As Date)
            _FechaUltimaVerificacion = value
        End Set
    End Property
    Private _FechaUltimaVerificacion As Date
    ''' <summary>
    ''' Tipo de licencia
    ''' </summary>
    Public Property TipoLicencia As String
        Get
            Return _TipoLicencia
        End Get
        Set(value As String)
            _TipoLicencia = value
        End Set
    End Property
    Private _TipoLicencia As String
    ''' <summary>
    ''' Conexion de base de datos de la licencia
    ''' </summary>
    Public Property ConnectionString As String
        Get
            Return _ConnectionString
        End Get
        Set(value As String)
            _ConnectionString = value
        End Set
    End Property
    Private _ConnectionString As String
    ''' <summary>
    ''' Indica si es una licencia nueva de cliente que todavia no se ha instalado
    ''' </summary>
    Public Property LicenciaNueva As String
        Get
            Return _LicenciaNueva
        End Get
        Set(value As String)
            _LicenciaNueva = value
        End Set
    End Property
    Private _LicenciaNueva As String
    ''' <summary>
    ''' Contiene el codigo de seguridad para la generacion de licencias
    ''' </summary>
    Public Property CodigoSeguridad As String
        Get
            Return _CodigoSeguridad
        End Get
        Set(value As String)
            _CodigoSeguridad = value
        End Set
    End Property
    Private _CodigoSeguridad As String

    Public Property Email As String
        Get
            Return _Email
        End Get
        Set(value As String)
            _Email = value
        End Set
    End Property
    Private _Email As String

    Public Property PreguntaSecreta As String
        Get
            Return _PreguntaSecreta
        End Get
        Set(value As String)
            _PreguntaSecreta = value
        End Set
    End Property
    Private _PreguntaSecreta As String

    Public Property RespuestaSecreta As String
        Get
            Return _RespuestaSecreta
        End Get
        Set(value As String)
            _RespuestaSecreta = value
        End Set
    End Property
    Private _RespuestaSecreta As String
    Public Property ConnectionStringLicServer As String
        Get
            Return _ConnectionStringLicServer
        End Get
        Set(value As String)
            _ConnectionStringLicServer = value
        End Set
    End Property
    Private _ConnectionStringLicServer As String
#End Region
#Region "Procedimientos Privados"
    ''' <summary>
    ''' Obtiene la informacion de la licencia con base a la serie proporcionada y guarda la informacion en las propiedades de la clase
    ''' </summary>
    ''' <param name="ConnectionStringLicServer">Conexion a la base de datos de licencia</param>
    ''' <param name="SerialLicense">Codigo de la licencia</param>
    ''' <param name="IdProject">Id del proyecto, 0 si no se proporciona</param>
    Private Sub SetLicensingInfo(ByVal ConnectionStringLicServer As String, ByVal SerialLicense As String, ByVal IdProject As String)
        'BUFFER OBJECTS
        Dim SQLL As String
        Dim dt As New DataTable
        Dim DA As SqlClient.SqlDataAdapter
        Dim cmd As SqlClient.SqlCommand
        Dim dtClient As New DataTable
        Dim dtProject As New DataTable
        Dim dtRelations As New DataTable
        'CREACION DEL DATASET
        Try
            'CONSULTA DE SQL
            SQLL = "SELECT * FROM LICENSE WHERE Code=@Code"
            'CONEXION A LA BASE DE DATOS DEL SISTEMA
            OpenConnection_License(ConnectionStringLicServer)
            'INICIA UN COMANDO SQL
            cmd = New SqlClient.SqlCommand
            cmd.Connection = dbConnection
            cmd.CommandTimeout = 999
            cmd.CommandText = SQLL
            cmd.Parameters.AddWithValue("@Code", If(SerialLicense, String.Empty))
            'INICIA UN ADAPTADOR DE DATOS
            DA = New SqlClient.SqlDataAdapter(cmd)
            'SE RELLENAN LAS TABLAS DEL DATASET
            DA.Fill(dt)
            'SE DA EL FORMATO A LAS TABLAS DEL DATA SET
            If dt.Rows.Count > 0 Then
                ' ASIGNACION DE VALORES
                'ID DE LA LICENCIA
                IdLicencia = dt.Rows(0)("Id")
                'ID DEL CLIENTE
                IdCliente = dt.Rows(0)("IdClient")
                'FECHA DE CADUCIDAD
                FechaCaducidad = dt.Rows(0)("EndDate")
                'NUMERO MAXIMO DE PROYECTOS
                MaxProyectos = dt.Rows(0)("MaxProjects")
                'NUMERO MAXIMO DE USUARIOS
                MaxUsuarios = dt.Rows(0)("MaxUsers")
                'ESTADO DE LA LICENCIA
                EstatusLicencia = dt.Rows(0)("LicenseStatus")
                'FECHA DE ULTIMA VERIFICACION
                FechaUltimaVerificacion = dt.Rows(0)("LastCheckDate")
                'TIPO DE LICENCIA
                TipoLicencia = dt.Rows(0)("TypeLicense")
                'ID DEL OBJETO
                ObjectId = dt.Rows(0)("ObjectId")
                'LICENCIA NUEVA
                LicenciaNueva = dt.Rows(0)("NewLicense").ToString.Trim
                'CODIGO DE SEGURIDAD
                CodigoSeguridad = dt.Rows(0)("SecurityCode").ToString.Trim
                'E-MAIL
                Email = dt.Rows(0)("Email").ToString.Trim
                'PREGUNTA SECRETA
                PreguntaSecreta = dt.Rows(0)("SecretQuestion").ToString.Trim
                'RESPUESTA SECRETA
                RespuestaSecreta = dt.Rows(0)("SecretAnswer").ToString.Trim
                'VERIFICACION DE LIBRERIA
                isLibrary = dt.Rows(0)("isLibrary").ToString.Trim

                CreationDate = dt.Rows(0)("CreationDate")
                MasterLicense = dt.Rows(0)("MasterLic")
            Else
                'DETECCION DE ERROR DE LLAVE PRIMARIA
                IdLicencia = -1
                Exit Sub
            End If
            ' DATOS DEL CLIENTE ASOCIADO CON LA LICENCIA
            SQLL = "SELECT * FROM CLIENT Where Id=" & IdCliente
            'INICIA UN COMANDO SQL
            cmd = New SqlClient.SqlCommand
            cmd.Connection = dbConnection
            cmd.CommandTimeout = 999
            cmd.CommandText = SQLL
            'INICIA UN ADAPTADOR DE DATOS
            DA = New SqlClient.SqlDataAdapter(cmd)
            'SE RELLENAN LAS TABLAS DEL DATASET
            DA.Fill(dtClient)
            If dtClient.Rows.Count > 0 Then
                ' ASIGNACION DE VALORES
                'ID DEL TIPO DE CLIENTE
                TipoCliente = dtClient.Rows(0)("TypeClient")
                'NOMBRE DEL CLIENTE
                ClientName = dtClient.Rows(0)("Name")

                If dtClient.Rows(0)("SponsorId").ToString.Trim.Length > 0 Then
                    SponsorCode = dtClient.Rows(0)("SponsorId").ToString.Trim
                Else
                    SponsorCode = 0
                End If
            Else
                'ESTABLECIMIENTO DE VALORES PREDETERMINADO PARA NO GENERAR ERROR DE CONEXION
                TipoCliente = "DEFAULT"
            End If
            'ESTABLECIMIENTO DE VALORES PREDETERMINADO PARA NO GENERAR ERROR DE CONEXION
            IdProyecto = "DEFAULT"
            If IdProject > 0 Then
                SQLL = "SELECT * FROM PROJECTO1 Where Id=" & IdProject
                'INICIA UN COMANDO SQL
                cmd = New SqlClient.SqlCommand
                cmd.Connection = dbConnection
                cmd.CommandTimeout = 999
                cmd.CommandText = SQLL
                'INICIA UN ADAPTADOR DE DATOS
                DA = New SqlClient.SqlDataAdapter(cmd)
                'SE RELLENAN LAS TABLAS DEL DATASET
                DA.Fill(dtProject)
                If dtProject.Rows.Count > 0 Then
                    ' ASIGNACION DE VALORES
                    'ID DEL PROYECTO
                    IdProyecto = IdProject
                    'NOMBRE DEL PROYECTO
                    NombreProyecto = dtProject.Rows(0)("PROJECTO_NAME")
                Else
                    'ESTABLECIMIENTO DE VALORES PREDETERMINADO PARA NO GENERAR ERROR DE CONEXION
                    IdProyecto = "DEFAULT"
                End If
            End If

            'NUMERO DE PROYECTOS ASOCIADOS
            SQLL = "Select ClientLicenseId From ProjectClientLicense Where ClientLicenseId=" & IdLicencia
            'INICIA UN COMANDO SQL
            cmd = New SqlClient.SqlCommand
            cmd.Connection = dbConnection
            cmd.CommandTimeout = 999
            cmd.CommandText = SQLL
            'INICIA UN ADAPTADOR DE DATOS
            DA = New SqlClient.SqlDataAdapter(cmd)
            'SE RELLENAN LAS TABLAS DEL DATASET
            DA.Fill(dtRelations)
            If dtRelations.Rows.Count > 0 Then
                'ASIGNACION DE CANTIDAD
                NumProyectos = dtRelations.Rows(0)("Id")
            End If

        Catch ex As Exception
            'DETECCION DE ERROR DE CONEXION FISICA
            IdLicencia = -1
            MessageBox.Show("Error al cargar los datos de licencia: " & ex.Message, "Licencias", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Regresa true si se logro guardar la informacion en la base de datos o falso en caso contrario
    ''' </summary>
    Private Function InsertData() As Boolean
        Dim sSQL As String
        Try
            'PREPARACION DEL SQL
            sSQL = "INSERT INTO LICENSE " &
                      "(Id, " &
                       "IdClient, " &
                       "Type, " &
                       "IdProject, " &
                       "NameProject, " &
                       "EndDate, " &
                       "MaxProjects, " &
                       "MaxUsers, " &
                       "LicenseStatus, " &
                       "LastCheckDate, " &
                       "TypeLicense, " &
                       "ObjectId, " &
                       "isLibrary) " &
                       "VALUES (" &
                       "" & AddPunctuationMarks(IdLicencia) & ", " &
                       "" & AddPunctuationMarks(IdCliente) & ", " &
                       "" & AddPunctuationMarks(TipoCliente) & ", " &
                       "" & AddPunctuationMarks(IdProyecto) & ", " &
                       "" & AddPunctuationMarks(NombreProyecto) & ", " &
                       "" & AddPunctuationMarks(AddPunctuationMarks(FechaCaducidad)) & ", " &
                       "" & AddPunctuationMarks(MaxProyectos) & ", " &
                       "" & AddPunctuationMarks(MaxUsuarios) & ", " &
                       "" & AddPunctuationMarks(EstatusLicencia) & ", " &
                       "" & AddPunctuationMarks(AddPunctuationMarks(FechaUltimaVerificacion)) & ", " &
                       "" & AddPunctuationMarks(TipoLicencia) & ", " &
                       "" & AddPunctuationMarks(ObjectId) & ", " &
                       "" & AddPunctuationMarks(isLibrary) & ")"
            'INSERCION DE DATOS EN LA BASE DE DATOS
            LORVAVEX.EVRERA.DataAccess.SqlHelper.ExecuteNonQuery(sSQL, ConnectionString)
            'DEVOLUCION DE VALOR
            Return True
        Catch ex As Exception
            MessageBox.Show("Error al salvar la información: " & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Actualiza la informacion en la base de datos de Licencias. Regresa false si no pudo salvar la informacion, true en el otro caso
    ''' </summary>
    Private Function UpdateData() As Boolean
        Dim sSQL As String
        Try
            Me.AddPunctuationMarks(FechaCaducidad)
            Me.AddPunctuationMarks(FechaUltimaVerificacion)

            'PREPARACION DEL SQL
            sSQL = "UPDATE LICENSE SET " &
                            "Id = " & AddPunctuationMarks(IdLicencia) & ", " &
                            "IdClient = " & AddPunctuationMarks(IdCliente) & ", " &
                            "Type = " & AddPunctuationMarks(TipoCliente) & ", " &
                            "IdProject = " & AddPunctuationMarks(IdProyecto) & ", " &
                            "NameProject = " & AddPunctuationMarks(NombreProyecto) & ", " &
                            "EndDate = " & AddPunctuationMarks(AddPunctuationMarks(FechaCaducidad)) & ", " &
                            "MaxProjects = " & AddPunctuationMarks(MaxProyectos) & ", " &
                            "MaxUsers = " & AddPunctuationMarks(MaxUsuarios) & ", " &
                            "LicenseStatus = " & AddPunctuationMarks(EstatusLicencia) & ", " &
                            "LastCheckDate = " & AddPunctuationMarks(AddPunctuationMarks(FechaUltimaVerificacion)) & ", " &
                            "TypeLicense = " & AddPunctuationMarks(TipoLicencia) & ", " &
                            "ObjectId = " & AddPunctuationMarks(ObjectId) & ", " &
                            "isLibrary = " & AddPunctuationMarks(isLibrary) & " "
            'ACTUALIZACION DE DATOS EN BASE DE DATOS
            LORVAVEX.EVRERA.DataAccess.SqlHelper.ExecuteNonQuery(sSQL, ConnectionString)
            'DEVOLUCION DE VALOR
            Return True
        Catch ex As Exception
            MessageBox.Show("Error al actualizar la información: " & ex.Message & ex.StackTrace)
            Return False
        End Try
    End Function
#End Region
#Region "Metodos Publicos"
    ''' <summary>
    ''' Guarda informacion de licenciamiento en los archivos remotos
    ''' </summary>
    Public Function SaveLicInfo() As Boolean
        'CONFIGURACION DE SERVIDOR DE LLAVES
        Dim dataLicensing As New LORVAVEX.EVRERA.DataAccess.CLS_DATA
        Dim dsLicense As New DataSet("LICENSE")
        'CONEXION AL SERVIDOR DE LICENCIAS
        Try
            dataLicensing.SetConnection_(ConnectionString)
            dataLicensing.SetDataAdapter_("SELECT * FROM LICENSE")
            'CONSULTA EL REGISTRO DE LICENCIA EXISTENTE
            dataLicensing.DataAdapter.Fill(dsLicense, "LICENSE")
            'FORMATEO DE ESQUEMAS DE TABLAS
            If dsLicense.Tables("LICENSE").Rows.Count > 0 Then
                Return UpdateData()
            Else
                Return InsertData()
            End If
        Catch ex As Exception
            MessageBox.Show("Error al guardar la información de licencia: " & ex.Message, "Licencias", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    Public Function CreateLicTable() As Boolean
        Dim sSQL As String
        Try
            sSQL = "CREATE TABLE LICENSE (" &
                    "[Id] [int] NOT NULL," &
                    "[IdClient] [int] NULL," &
                    "[Type] [varchar](50) NULL," &
                    "[IdProject] [int] NULL," &
                    "[NameProject] [varchar](255) NULL," &
                    "[EndDate] [datetime] NULL," &
                    "[MaxProjects] [decimal](18, 2) NULL," &
                    "[MaxUsers] [decimal](18, 2) NULL," &
                    "[LicenseStatus] [varchar](50) NULL," &
                    "[LastCheckDate] [datetime] NULL," &
                    "[TypeLicense] [varchar](50) NULL," &
                    "[ObjectId] [varchar](max) NULL," &
                    "[CreationDate] [datetime] NULL," &
                    "[isLibrary] [varchar](50) NULL," &
                    "CONSTRAINT [PK_LICENSE] PRIMARY KEY CLUSTERED " &
                    "(" &
                    "[Id] ASC" &
                    ")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]" &
                    ") ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]" &
                    "ALTER TABLE LICENSE ADD  CONSTRAINT [DF_LICENSE_CreationDate]  DEFAULT (getdate()) FOR [CreationDate]"

            LORVAVEX.EVRERA.DataAccess.SqlHelper.ExecuteNonQuery(sSQL, ConnectionString)
            Return True
        Catch exe As Exception
            Return False
        End Try
    End Function
    Public Function ReadLicInfo(ObjectId As String) As Boolean
        'CONFIGURACION DE SERVIDOR DE LLAVES
        Dim dataLicensing As New LORVAVEX.EVRERA.DataAccess.CLS_DATA
        Dim dsLicense As New DataSet("LICENSE")
        Dim DateString As String
        Dim Serie As String
        'CONEXION AL SERVIDOR DE LICENCIAS
        Try
            'OBTENCION DE CADENA
            Serie = AddPunctuationMarks(ObjectId)
            dataLicensing.SetConnection_(ConnectionString)
            dataLicensing.SetDataAdapter_("SELECT * FROM LICENSE WHERE ObjectId='" & Serie & "'")
            'CONSULTA LOS DATOS DE LA LICENCIA POR EL ID DEL OBJETO
            dataLicensing.DataAdapter.Fill(dsLicense, "LICENSE")
            'FORMATEO DE ESQUEMAS DE TABLAS
            If dsLicense.Tables("LICENSE").Rows.Count > 0 Then
                'ASIGNACION DE VALORES LICENCIA
                IdLicencia = ClearPunctuationMarks(dsLicense.Tables("LICENSE").Rows(0)("Id"))
                IdCliente = ClearPunctuationMarks(dsLicense.Tables("LICENSE").Rows(0)("IdClient"))
                TipoCliente = ClearPunctuationMarks(dsLicense.Tables("LICENSE").Rows(0)("Type"))
                IdProyecto = ClearPunctuationMarks(dsLicense.Tables("LICENSE").Rows(0)("IdProject"))
                NombreProyecto = ClearPunctuationMarks(dsLicense.Tables("LICENSE").Rows(0)("NameProject"))
                DateString = ClearPunctuationMarks(dsLicense.Tables("LICENSE").Rows(0)("EndDate"))
                FechaCaducidad = GetDateFromString(DateString)
                MaxProyectos = ClearPunctuationMarks(dsLicense.Tables("LICENSE").Rows(0)("MaxProjects"))
                MaxUsuarios = ClearPunctuationMarks(dsLicense.Tables("LICENSE").Rows(0)("MaxUsers"))
                EstatusLicencia = ClearPunctuationMarks(dsLicense.Tables("LICENSE").Rows(0)("LicenseStatus"))
                DateString = ClearPunctuationMarks(dsLicense.Tables("LICENSE").Rows(0)("LastCheckDate"))
                FechaUltimaVerificacion = GetDateFromString(DateString)
                TipoLicencia = ClearPunctuationMarks(dsLicense.Tables("LICENSE").Rows(0)("TypeLicense"))
                Me.ObjectId = ClearPunctuationMarks(dsLicense.Tables("LICENSE").Rows(0)("ObjectId"))
                isLibrary = ClearPunctuationMarks(dsLicense.Tables("LICENSE").Rows(0)("isLibrary").ToString)

                Return True
            Else
                'ID INEXISTENTE
                IdLicencia = -1
                Return False
            End If
        Catch ex As Exception
            'DETECCION DE ERROR AL INSERTAR
            IdLicencia = -1
            MessageBox.Show("Error al cargar la información: " & ex.Message, "Licencias", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Regresa el status de validacion ocrrespondiente a la licencia:
    ''' 0-NO SE REQUIERE REVISION
    ''' 1-REVISION A 1 MES
    ''' 2-REVISION A 6 MESES
    ''' 3-REVISION INMEDIATA
    ''' </summary>
    Public Function ValidateLicInfo() As Integer
        Dim Elapsed As Long
        Dim dNow As Date = Now
        'VERIFICACION DE FECHAS DE CADUCIDAD
        If FechaCaducidad > dNow Then
            Return 0
        Else
            'DETERMINACION DEL INTERVALO TRANSCURRIDO
            Elapsed = Math.Abs(DateDiff(DateInterval.Month, dNow, Me.FechaUltimaVerificacion))

            If Elapsed < 3 Then
                Return 1
            ElseIf Elapsed < 6 Then
                Return 2
            Else
                Return 3
            End If
        End If
    End Function
    ''' <summary>
    ''' Regresa una variable encriptada
    ''' </summary>
    Private Function AddPunctuationMarks(Value As String) As String
        AddPunctuationMarks = BusinessLayer.CLS_Encryption.Encrypt(Value)
    End Function
    ''' <summary>
    ''' Regresa una variable desencriptada
    ''' </summary>
    Private Function ClearPunctuationMarks(Value As String) As String
        ClearPunctuationMarks = BusinessLayer.CLS_Encryption.Decrypt(Value)
    End Function
    ''' <summary>
    ''' Convierte una fecha en string
    ''' </summary>
    Private Function AddPunctuationMarks(dtFecha As Date) As String
        Dim sFecha As String
        sFecha = Format(dtFecha, "yyyy/MM/dd HH:mm:ss")
        AddPunctuationMarks = sFecha
        Exit Function
    End Function
    Private Function GetDateFromString(sDate As String) As Date
        Return Date.ParseExact(sDate, "yyyy/MM/dd HH:mm:ss", System.Globalization.CultureInfo.CurrentCulture)
    End Function
    ''' <summary>
    ''' Ejecuta una instruccion con parametros @p0, @p1... en la base de datos indicada
    ''' </summary>
    Private Shared Function ExecuteCommand(sql As String, connString As String, ParamArray values() As Object) As Integer
        Using conn As New SqlClient.SqlConnection(connString)
            Using cmd As New SqlClient.SqlCommand(sql, conn)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, If(values(i), String.Empty))
                Next
                conn.Open()
                Return cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function
    Private Shared Function GetLicenseDateString(dtFecha As Date) As String
        Dim sFecha As String
        sFecha = Format(dtFecha, "yyyy/MM/dd HH:mm")
        GetLicenseDateString = sFecha
        Exit Function
    End Function
    ''' <summary>
    ''' Metodo orientado a abrir conexion con el servidor de licencias remoto
    ''' </summary>
    Private Shared Function OpenConnection_License(sConn As String) As Boolean
        Try
            Try
                dbConnection.ConnectionString = sConn
                dbConnection.Open()
                dbConnection.Close()
            Catch
                OpenConnection_License = False
                Exit Function
            End Try

        Catch ex As Exception
            MessageBox.Show("Error al intentar conectar al servidor de Licencias", "Error de conexión", MessageBoxButtons.OK, MessageBoxIcon.Error)
            OpenConnection_License = False
            Exit Function
        End Try
        OpenConnection_License = True
    End Function
#End Region
#Region "Licenciamiento"
    ''' <summary>
    ''' Verifica si la licencia es valida regresa 0 si es valida, 1 si no existe, 2 si esta caducada, 3 si no es maestra, 4 si no tiene librerias, 5 si tiene clave de seguridad 5 si algo anda muy mal. 
    ''' En licenseCode regresa la licencia si fue valida el llamado del procedimiento
    ''' </summary>
    ''' <param name="gSistema">Nombre del sistema</param>
    ''' <param name="Serial">Serial del sistema</param>
    ''' <param name="SecurityCode">Codigo de seguridad del sistema</param>
    Public Shared Function LicenciaValida(ByRef CONFIG As LORVAVEX.EVRERA.BusinessLayer.CLS_Config99, gSistema As String, Serial As String, SecurityCode As String, ByRef licenseCode As String, ByRef LicenseObjectId As String, ByRef isMasterLicense As Integer) As Integer
        'OBJETOS RANDOM
        Dim SQLT As String
        Dim DA As SqlClient.SqlDataAdapter
        Dim cmd As SqlClient.SqlCommand
        Dim dt As New DataTable
        licenseCode = String.Empty
        'VERIFICACION DEL ARCHIVO CONFIG
        Try
            'INICIALIZACION DE LLAVES DE LICENCIAMIENTO
            CONFIG.Read()
            CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
            CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
            CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString

            If Trim(CONFIG.LicenseServer) = String.Empty Or
                Trim(CONFIG.LicenseUsername) = String.Empty Or
                    Trim(CONFIG.LicensePassword) = String.Empty Or
                     Trim(CONFIG.DbLicense) = String.Empty Then
                CONFIG.CONN_STRING_LICENSE = licenseConnectionString
            Else
                CONFIG.CONN_STRING_LICENSE = CONFIG.LicenseConnectionString
            End If

            'CLAVE DE PROYECTO
            CONFIG.CLAVE_SISTEMA = gSistema

            [GLOBAL].CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
            [GLOBAL].CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
            [GLOBAL].CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString
            'CLAVE DE PROYECTO
            [GLOBAL].CONFIG.CLAVE_SISTEMA = gSistema
            [GLOBAL].CONFIG.DbPass = CONFIG.DbPass

            'VERIFICACION DE CONEXION A LA BASE DE DATOS DE LICENCIAMIENTO
            If Not OpenConnection_License(CONFIG.CONN_STRING_LICENSE) Then
                Return -1
            End If

            'INICIALIZACION DE VARIABLES
            SQLT = "SELECT * FROM LICENSE Where Code=@Code"

            'INICIA UN COMANDO SQL
            cmd = New SqlClient.SqlCommand
            cmd.Connection = dbConnection
            cmd.CommandTimeout = 999
            cmd.CommandText = SQLT
            cmd.Parameters.AddWithValue("@Code", If(Serial, String.Empty))

            'INICIA UN ADAPTADOR DE DATOS
            DA = New SqlClient.SqlDataAdapter(cmd)

            'SE RELLENAN LAS TABLAS DEL DATASET
            DA.Fill(dt)

            'SE DA EL FORMATO A LAS TABLAS DEL DATA SET
            If dt.Rows.Count > 0 Then
                licenseCode = dt.Rows(0)("Id")
                LicenseObjectId = dt.Rows(0)("ObjectId")
                isMasterLicense = dt.Rows(0)("MasterLic")

                If dt.Rows(0)("LicenseStatus") = "" Then
                    'LICENCIA NUEVA AUN NO INSTALADA
                    If dt.Rows(0)("NewLicense").ToString.Trim <> "" Then
                        Return 1
                    End If

                    If dt.Rows(0)("SecurityCode").ToString.Trim <> SecurityCode.Trim Then
                        Return 4
                    End If

                    Dim caducityDate As Date

                    If dt.Rows(0)("TypeLicense").ToString.Trim = "" Then
                        Dim dtCreation As Date = dt.Rows(0)("CreationDate")
                        caducityDate = DateAdd(DateInterval.Day, 90, dtCreation)
                    Else
                        caducityDate = dt.Rows(0)("EndDate")
                    End If

                    'VALIDACION DE FECHA DE CADUCIDAD
                    If caducityDate < Now Then
                        Return 2
                    Else
                        Return 0
                    End If
                Else
                    'LICENCIA CON ESTADO ASIGNADO
                    Return 5
                End If

            Else
                Return 3
            End If
        Catch ex As Exception
            MessageBox.Show("Error al validar la licencia: " & ex.Message, "Licencias", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return -1
        End Try

    End Function
    ''' <summary>
    ''' Verifica si la licencia es valida regresa 0 si es valida, 1 si no existe, 2 si esta caducada, 3 si no es maestra, 4 si no tiene librerias, 5 si tiene clave de seguridad 5 si algo anda muy mal. 
    ''' En licenseCode regresa la licencia si fue valida el llamado del procedimiento
    ''' </summary>
    ''' <param name="gSistema">Nombre del sistema</param>
    Public Shared Function LicenciaValida(ByRef CONFIG As LORVAVEX.EVRERA.BusinessLayer.CLS_Config99, gSistema As String, SerialId As Integer, ByRef licenseCode As String, ByRef LicenseObjectId As String, ByRef isMasterLicense As Integer) As Integer
        'OBJETOS RANDOM
        Dim SQLT As String
        Dim cmd As SqlClient.SqlCommand
        Dim dt As New DataTable

        'VERIFICACION DEL ARCHIVO CONFIG
        Try
            'INICIALIZACION DE LLAVES DE LICENCIAMIENTO
            CONFIG.Read()
            CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
            CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
            CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString

            If Trim(CONFIG.LicenseServer) = String.Empty Or
                Trim(CONFIG.LicenseUsername) = String.Empty Or
                    Trim(CONFIG.LicensePassword) = String.Empty Or
                     Trim(CONFIG.DbLicense) = String.Empty Then
                CONFIG.CONN_STRING_LICENSE = licenseConnectionString
            Else
                CONFIG.CONN_STRING_LICENSE = CONFIG.LicenseConnectionString
            End If

            'CLAVE DE PROYECTO
            CONFIG.CLAVE_SISTEMA = gSistema

            [GLOBAL].CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
            [GLOBAL].CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
            [GLOBAL].CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString
            'CLAVE DE PROYECTO
            [GLOBAL].CONFIG.CLAVE_SISTEMA = gSistema
            [GLOBAL].CONFIG.DbPass = CONFIG.DbPass

            'VERIFICACION DE CONEXION A LA BASE DE DATOS DE LICENCIAMIENTO
            If OpenConnection_License(CONFIG.CONN_STRING_LICENSE) = False Then
                licenseCode = "DEFAULT"
                Return -1
            End If

            'SE CONECTA A LA BASE DE DATOS DE LICENCIAS
            Try
                dbConnection.ConnectionString = CONFIG.CONN_STRING_LICENSE
                dbConnection.Open()
                dbConnection.Close()
            Catch ex As Exception
                MessageBox.Show("Error al intentar conectar al servidor de Licencias", "Error al conectar con Licencias", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return -1
            End Try

            'INICIALIZACION DE VARIABLES
            SQLT = "SELECT * FROM LICENSE Where Id=" & SerialId

            'INICIA UN COMANDO SQL
            cmd = New SqlClient.SqlCommand
            cmd.Connection = dbConnection
            cmd.CommandTimeout = 999
            cmd.CommandText = SQLT

            'INICIA UN ADAPTADOR DE DATOS
            Dim DA999 As New SqlClient.SqlDataAdapter(cmd)

            'SE RELLENAN LAS TABLAS DEL DATASET
            DA999.Fill(dt)

            'SE DA EL FORMATO A LAS TABLAS DEL DATA SET
            If dt.Rows.Count > 0 Then
                Dim cdaLicCode As String = dt.Rows(0)("Code")
                Dim cdaSecurityCode As String = dt.Rows(0)("SecurityCode")
                Return LicenciaValida(CONFIG, gSistema, cdaLicCode, cdaSecurityCode, licenseCode, LicenseObjectId, isMasterLicense)
            Else
                Return -1
            End If
        Catch ex As Exception
            MessageBox.Show("Error al validar la licencia: " & ex.Message, "Licencias", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return -1
        End Try

    End Function
    ''' <summary>
    ''' Esta rutina suspende utiliza la licencia, supende todas las actividades en las demas bases de datos. Tambien suspende la inicializacion del sistema en el MainForm
    ''' </summary>
    Public Shared Function SuspendLicense(ByRef CONFIG As LORVAVEX.EVRERA.BusinessLayer.CLS_Config99, LicenseCode As String) As Boolean
        Try
            CONFIG.Read()
            CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
            CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
            CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString

            If Trim(CONFIG.LicenseServer) = String.Empty Or
                Trim(CONFIG.LicenseUsername) = String.Empty Or
                    Trim(CONFIG.LicensePassword) = String.Empty Or
                     Trim(CONFIG.DbLicense) = String.Empty Then
                CONFIG.CONN_STRING_LICENSE = licenseConnectionString
            Else
                CONFIG.CONN_STRING_LICENSE = CONFIG.LicenseConnectionString
            End If
            'IDENTIFICACION DE LA LICENCIA
            ExecuteCommand("UPDATE LICENSE SET LicenseStatus='Suspended' " &
                                       "Where Id=@p0", CONFIG.CONN_STRING_LICENSE, LicenseCode)
            'EJECUCION DE FUNCION DENTRO DE LA MISMA BASE DE LICENCIAS
            UpdateLicenseDatabases(LicenseCode, CONFIG.CONN_STRING_LICENSE)
            Return True
        Catch ex As Exception
            MessageBox.Show("Error al suspender la licencia: " & ex.Message)
            Return False
        End Try
    End Function
    Private Shared Function UpdateLicenseDatabases(LicenseCode As String, ConnectionString As String) As Boolean
        Dim i As Integer
        Dim dt As New DataTable
        Dim DA As SqlClient.SqlDataAdapter
        Dim cmd As SqlClient.SqlCommand
        Dim sSQL As String
        Dim License As CLS_LIC_LOCAL
        Dim dtLicenses As Integer

        'ABRIENDO CONEXION CON LA BASE DE DATOS
        OpenConnection_License(ConnectionString)
        Try
            Dim dNow As Date = Now

            sSQL = "SELECT * FROM LICENSE WHERE CreatorLicenseId = @LicenseCode"

            ' INICIA UN COMANDO SQL
            cmd = New SqlClient.SqlCommand
            cmd.Connection = dbConnection
            cmd.CommandTimeout = 999
            cmd.CommandText = sSQL
            cmd.Parameters.AddWithValue("@LicenseCode", If(LicenseCode, String.Empty))

            ' INICIA UN ADAPTADOR DE DATOS
            DA = New SqlClient.SqlDataAdapter(cmd)

            ' SE RELLENAN LAS TABLAS DEL DATASET
            DA.Fill(dt)

            dtLicenses = dt.Rows.Count

            For i = 1 To dtLicenses
                License = New CLS_LIC_LOCAL

                License.IdLicencia = LicenseCode
                License.IdCliente = dt.Rows(i - 1)("IdClient")
                License.TipoCliente = dt.Rows(i - 1)("Type")
                License.IdProyecto = dt.Rows(i - 1)("IdProject")
                License.NombreProyecto = dt.Rows(i - 1)("NameProject")
                License.FechaCaducidad = dt.Rows(i - 1)("EndDate")
                License.MaxProyectos = dt.Rows(i - 1)("MaxProjects")
                License.MaxUsuarios = dt.Rows(i - 1)("MaxUsers")
                License.EstatusLicencia = dt.Rows(i - 1)("LicenseStatus")
                License.FechaUltimaVerificacion = dt.Rows(i - 1)("LastCheckDate")
                License.TipoLicencia = dt.Rows(i - 1)("TypeLicense")
                License.ObjectId = dt.Rows(i - 1)("ObjectId")
                License.isLibrary = dt.Rows(i - 1)("isLibrary").ToString.Trim

                Dim connectionString2 As String = "Data Source=" & dt.Rows(i - 1)("Ip") & ";Initial Catalog=" & dt.Rows(i - 1)("DbName") & ";Persist Security Info=True;User ID=" & dt.Rows(i - 1)("Username") & ";Password=" & dt.Rows(i - 1)("Password")
                Try
                    Dim myConn3 As New SqlClient.SqlConnection(connectionString2)
                    myConn3.Open()
                    myConn3.Close()

                    License.ConnectionString = connectionString2
                    License.CreateLicTable()
                    License.SaveLicInfo()
                    License = Nothing
                Catch ex As Exception
                    MessageBox.Show("No es posible abrir la conexion con " & dt.Rows(i - 1)("Ip").ToString, "Replicación de licencias", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End Try
            Next

            Dim sss As Date = Now
        Catch ex As Exception
            MessageBox.Show("Error al procesar la licencia: " & ex.Message, "Licencias", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Trata de actualizar la informacion en todas las bases de datos de licencias que se detecten.
    ''' </summary>
    Public Shared Function ReplicateLicenseChanges(ProjectId As Integer, ConnectionStringLicServer As String) As Boolean
        'INICIALIZACION DE LLAVES DE LICENCIAMIENTO
        Dim i As Integer
        Dim dt As New DataTable
        'CONEXION CON LA BASE DE DATOS DE LICENCIAS
        OpenConnection_License(ConnectionStringLicServer)
        'GENERACION DE OBJETOS RANDOM
        Dim sSQL As String
        Dim DA As SqlClient.SqlDataAdapter
        Dim cmd As SqlClient.SqlCommand
        Dim License As CLS_LIC_LOCAL
        Dim dtLicenses As Integer
        Try
            Dim dNow As Date = Now

            sSQL = "SELECT * FROM LICENSE WHERE IdProject = " & ProjectId & ""

            ' INICIA UN COMANDO SQL
            cmd = New SqlClient.SqlCommand
            cmd.Connection = dbConnection
            cmd.CommandTimeout = 999
            cmd.CommandText = sSQL

            ' INICIA UN ADAPTADOR DE DATOS
            DA = New SqlClient.SqlDataAdapter(cmd)

            ' SE RELLENAN LAS TABLAS DEL DATASET
            DA.Fill(dt)

            'SE DA EL FORMATO A LAS TABLAS DEL DATA SET

            dtLicenses = dt.Rows.Count

            For i = 1 To dtLicenses
                License = New CLS_LIC_LOCAL

                License.IdLicencia = dt.Rows(i - 1)("Id")
                License.IdCliente = dt.Rows(i - 1)("IdClient")
                License.TipoCliente = dt.Rows(i - 1)("Type")
                License.IdProyecto = dt.Rows(i - 1)("IdProject")
                License.NombreProyecto = dt.Rows(i - 1)("NameProject")
                License.FechaCaducidad = dt.Rows(i - 1)("EndDate")
                License.MaxProyectos = dt.Rows(i - 1)("MaxProjects")
                License.MaxUsuarios = dt.Rows(i - 1)("MaxUsers")
                License.EstatusLicencia = dt.Rows(i - 1)("LicenseStatus")
                License.FechaUltimaVerificacion = dt.Rows(i - 1)("LastCheckDate")
                License.TipoLicencia = dt.Rows(i - 1)("TypeLicense")
                License.ObjectId = dt.Rows(i - 1)("ObjectId")
                License.isLibrary = dt.Rows(i - 1)("isLibrary").ToString.Trim

                Dim connectionString2 As String = "Data Source=" & dt.Rows(i - 1)("Ip") & ";Initial Catalog=" & dt.Rows(i - 1)("DbName") & ";Persist Security Info=True;User ID=" & dt.Rows(i - 1)("Username") & ";Password=" & dt.Rows(i - 1)("Password")
                Try
                    Dim myConn3 As New SqlClient.SqlConnection(connectionString2)
                    myConn3.Open()
                    myConn3.Close()

                    License.ConnectionString = connectionString2
                    License.CreateLicTable()
                    License.SaveLicInfo()
                    License = Nothing
                Catch ex As Exception
                    MessageBox.Show("No es posible abrir la conexion con " & dt.Rows(i - 1)("Ip").ToString, "Replicación de licencias", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End Try
            Next

            Dim sss As Date = Now
        Catch ex As Exception
            MessageBox.Show("Error al procesar la licencia: " & ex.Message, "Licencias", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Actualiza la informacion de seguridad de la licencia
    ''' </summary>
    ''' <param name="CONFIG">Archivo de configuracion</param>
    ''' <param name="LicenseObject">Objeto de licenciamiento</param>
    Public Shared Function UpdateSecurityData(ByRef CONFIG As LORVAVEX.EVRERA.BusinessLayer.CLS_Config99, LicenseObject As CLS_LIC_LOCAL) As Boolean
        Try
            CONFIG.Read()
            CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
            CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
            CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString

            If Trim(CONFIG.LicenseServer) = String.Empty Or
                Trim(CONFIG.LicenseUsername) = String.Empty Or
                    Trim(CONFIG.LicensePassword) = String.Empty Or
                     Trim(CONFIG.DbLicense) = String.Empty Then
                CONFIG.CONN_STRING_LICENSE = licenseConnectionString
            Else
                CONFIG.CONN_STRING_LICENSE = CONFIG.LicenseConnectionString
            End If
            'IDENTIFICACION DE LA LICENCIA
            ExecuteCommand("UPDATE LICENSE SET SecurityCode=@p0, " &
                                                           "Email=@p1," &
                                                           "SecretQuestion=@p2," &
                                                           "SecretAnswer=@p3 " &
                                                           "Where Id=@p4", CONFIG.CONN_STRING_LICENSE,
                                                           LicenseObject.CodigoSeguridad.Trim,
                                                           LicenseObject.Email,
                                                           LicenseObject.PreguntaSecreta,
                                                           LicenseObject.RespuestaSecreta,
                                                           LicenseObject.IdLicencia)
            Return True
        Catch ex As Exception
            MessageBox.Show("Error al actualizar los datos de seguridad: " & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Criterio para validar si se puede guardar la informacion de una licencia. regresa false si hay problema y el codigo de error en ans. true y "" en el otro caso
    ''' </summary>
    ''' <param name="licInfo">Licencia a validar</param>
    ''' <param name="ans">Codigo de error</param>
    Public Shared Function isValidForInsert(licInfo As CLS_LIC_LOCAL, ByRef ans As String) As Boolean
        Dim intVal As Long
        Dim dtmFechaSistema As Date = DateAndTime.Now
        ans = String.Empty
        'VERIFICACION DE CLAVE DE SERIE DISPONIBLE
        If SerieDisponible(licInfo) = False Then
            ans = ans & "Serie de licencia no disponible." & vbCrLf
            Return False
        End If
        'VALIDACION DE FECHAS DE VENCIMIENTO
        intVal = DateDiff(DateInterval.Day, dtmFechaSistema, licInfo.FechaCaducidad)
        If intVal < 0 Then
            ans = ans & "La fecha de caducidad de la licencia no es válida" & vbCrLf
            Return False
        ElseIf intVal > 540 Then
            ans = ans & "La fecha de caducidad de la licencia que se está registrando es extemporánea (caduca en más de 1 año y medio)." & vbCrLf
            Return False
        ElseIf licInfo.ClientCode.Trim.Length = 0 Then
            ans = ans & "Advertencia: codigo de cliente no asignado" & vbCrLf
            Return False
        ElseIf licInfo.ClientName.Trim.Length = 0 Then
            ans = ans & "Advertencia: nombre de cliente no asignado" & vbCrLf
            Return False
        ElseIf licInfo.ClientEmail.Trim.Length > 0 AndAlso ValidateEmail(licInfo.ClientEmail.Trim) = False Then
            ans = ans & "El email del cliente contiene un formato no válido" & vbCrLf
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Registra el cliente y crea una nueva licencia
    ''' </summary>
    Public Shared Function InsertLic(licInfo As CLS_LIC_LOCAL) As Boolean
        Dim SQLL As String
        Dim dbData As New LORVAVEX.EVRERA.DataAccess.CLS_DATA(licInfo.ConnectionStringLicServer)
        Dim dsLic As New DataSet("LICENSE")
        Dim cliId As String

        Try
            'REGISTRO DEL CLIENTE
            SQLL = "INSERT INTO CLIENT " &
                      "(Code, " &
                       "Name, " &
                       "Address, " &
                       "Email, " &
                       "Comment, " &
                       "IdClient, " &
                       "Phone) " &
                       "OUTPUT INSERTED.Id " &
                       "VALUES (" &
                       "@Code, " &
                       "@Name, " &
                       "@Address, " &
                       "@Email, " &
                       "@Comment, " &
                       "@IdClient, " &
                       "@Phone)"

            Using cliConn As New SqlClient.SqlConnection(licInfo.ConnectionStringLicServer)
                Using cliCmd As New SqlClient.SqlCommand(SQLL, cliConn)
                    cliCmd.Parameters.AddWithValue("@Code", If(licInfo.ClientCode, String.Empty))
                    cliCmd.Parameters.AddWithValue("@Name", If(licInfo.ClientName, String.Empty))
                    cliCmd.Parameters.AddWithValue("@Address", If(licInfo.ClientAddress, String.Empty))
                    cliCmd.Parameters.AddWithValue("@Email", If(licInfo.ClientEmail, String.Empty))
                    cliCmd.Parameters.AddWithValue("@Comment", If(licInfo.ClientComment, String.Empty))
                    cliCmd.Parameters.AddWithValue("@IdClient", If(licInfo.ClientId, String.Empty))
                    cliCmd.Parameters.AddWithValue("@Phone", If(licInfo.ClientPhone, String.Empty))
                    Dim cliDA As New SqlClient.SqlDataAdapter(cliCmd)
                    cliDA.Fill(dsLic, "LICENSE")
                End Using
            End Using
            cliId = dsLic.Tables("LICENSE").Rows(0)("Id")

            'CREACION DE LICENCIA
            SQLL = "INSERT INTO LICENSE " &
                      "(Code, " &
                       "IdClient, " &
                       "EndDate, " &
                       "MaxProjects, " &
                       "MaxUsers, " &
                       "ObjectId) " &
                       "VALUES (" &
                       "@p0, " &
                       "@p1, " &
                       "@p2, " &
                       "@p3, " &
                       "@p4, " &
                       "@p5)"

            Dim sa As Integer = ExecuteCommand(SQLL, licInfo.ConnectionStringLicServer,
                                               licInfo.SerieLicencia,
                                               cliId,
                                               GetLicenseDateString(licInfo.FechaCaducidad),
                                               licInfo.MaxProyectos,
                                               licInfo.MaxUsuarios,
                                               licInfo.ObjectId)
            If sa = -1 Then Return False

            Return True
        Catch ex As Exception
            MessageBox.Show("Error los datos de licencia: " & ex.Message)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Verifies if a license serie is still available
    ''' </summary>
    ''' <param name="licInfo">License object already initialized</param>
    Private Shared Function SerieDisponible(licInfo As CLS_LIC_LOCAL) As Boolean
        'BUFFER OBJECTS
        Dim SQLL As String
        Dim dt As New DataTable
        Dim DA As SqlClient.SqlDataAdapter
        Dim cmd As SqlClient.SqlCommand
        Dim dbConn As SqlClient.SqlConnection
        'CREACION DEL DATASET
        Try
            'CONSULTA DE SQL
            SQLL = "SELECT * FROM LICENSE WHERE Code=@Code ORDER BY isLibrary ASC"

            dbConn = New SqlClient.SqlConnection(licInfo.ConnectionStringLicServer)
            dbConn.Open()

            'INICIA UN COMANDO SQL
            cmd = New SqlClient.SqlCommand
            cmd.Connection = dbConn
            cmd.CommandTimeout = 999
            cmd.CommandText = SQLL
            cmd.Parameters.AddWithValue("@Code", If(licInfo.SerieLicencia, String.Empty))
            'INICIA UN ADAPTADOR DE DATOS
            DA = New SqlClient.SqlDataAdapter(cmd)
            'SE RELLENAN LAS TABLAS DEL DATASET
            DA.Fill(dt)

            If dt.Rows.Count > 0 Then 'VERIFICACION DE QUE SE ENCUENTRA LA SERIE
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            'DETECCION DE ERROR DE CONEXION FISICA
            MessageBox.Show("Error al verificar la serie en licencias: " & ex.Message, "Licencias", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Verifies the email syntax
    ''' </summary>
    ''' <returns>True or False based on match evaluation</returns>
    Private Shared Function ValidateEmail(inputEmail As String) As Boolean
        Dim strRegex As String = "^([0-9a-zA-Z]([-.\w]*[0-9a-zA-Z])*@([0-9a-zA-Z][-\w]*[0-9a-zA-Z]\.)+[a-zA-Z]{2,9})$"
        If System.Text.RegularExpressions.Regex.Match(inputEmail, strRegex).Success Then
            Return (True)
        Else
            Return (False)
        End If
    End Function
    ''' <summary>
    ''' Regresa la coleccion de licencias de libreria
    ''' </summary>
    Public Shared Function GetLibraryLics(connString As String, ByRef ObjectCol As CLS_LIC_LOCAL()) As Boolean
        'BUFFER OBJECTS
        Dim SQLL As String
        Dim dt As New DataTable
        Dim DA As SqlClient.SqlDataAdapter
        Dim cmd As SqlClient.SqlCommand
        Dim dbConn As SqlClient.SqlConnection
        Dim i As Integer
        'CREACION DEL DATASET
        Try
            'CONSULTA DE SQL
            SQLL = "SELECT * FROM LICENSE WHERE isLibrary='True'"

            dbConn = New SqlClient.SqlConnection(connString)
            dbConn.Open()

            'INICIA UN COMANDO SQL
            cmd = New SqlClient.SqlCommand
            cmd.Connection = dbConn
            cmd.CommandTimeout = 999
            cmd.CommandText = SQLL
            'INICIA UN ADAPTADOR DE DATOS
            DA = New SqlClient.SqlDataAdapter(cmd)
            'SE RELLENAN LAS TABLAS DEL DATASET
            DA.Fill(dt)

            ReDim ObjectCol(0)

            If dt.Rows.Count = 0 Then
                ObjectCol = Nothing
            Else
                ' ASIGNACION DE VALORES A FOREACH CAMPO
                For i = 1 To dt.Rows.Count
                    'REDIMENSION DEL ARREGLO
                    ReDim Preserve ObjectCol(i)
                    'CREACION DE NUEVA LICENCIA
                    ObjectCol(i) = New CLS_LIC_LOCAL
                    ObjectCol(i).IdLicencia = dt.Rows(i - 1)("Id").ToString.Trim
                    ObjectCol(i).comment = dt.Rows(i - 1)("Comment").ToString.Trim
                    ObjectCol(i).LibraryName = dt.Rows(i - 1)("NameProject").ToString.Trim
                    ObjectCol(i).ObjectId = dt.Rows(i - 1)("ObjectId").ToString.Trim
                    ObjectCol(i).SerieLicencia = dt.Rows(i - 1)("Code").ToString.Trim
                Next
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show("Error al cargar los datos de la libreria: " & ex.Message, "Licencias", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Regresa la coleccion de licencias de libreria de una categoria especifica
    ''' </summary>
    Public Shared Function GetLibraryLics(connString As String, ByRef ObjectCol As CLS_LIC_LOCAL(), libCategory As Integer) As Boolean
        'BUFFER OBJECTS
        Dim SQLL As String
        Dim dt As New DataTable
        Dim DA As SqlClient.SqlDataAdapter
        Dim cmd As SqlClient.SqlCommand
        Dim dbConn As SqlClient.SqlConnection
        Dim i As Integer
        'CREACION DEL DATASET
        Try
            'CONSULTA DE SQL
            SQLL = "SELECT L.ID, L.Code, L.NameProject, L.ObjectId, L.Comment FROM LICENSE L LEFT JOIN LibraryCatalog C ON L.Type=C.Id WHERE isLibrary='True' AND C.Num=" & libCategory & " Order By C.Id ASC, L.NameProject ASC"

            dbConn = New SqlClient.SqlConnection(connString)
            dbConn.Open()

            'INICIA UN COMANDO SQL
            cmd = New SqlClient.SqlCommand
            cmd.Connection = dbConn
            cmd.CommandTimeout = 999
            cmd.CommandText = SQLL
            'INICIA UN ADAPTADOR DE DATOS
            DA = New SqlClient.SqlDataAdapter(cmd)
            'SE RELLENAN LAS TABLAS DEL DATASET
            DA.Fill(dt)

            ReDim ObjectCol(0)

            If dt.Rows.Count = 0 Then
                ObjectCol = Nothing
            Else
                ' ASIGNACION DE VALORES A FOREACH CAMPO
                For i = 1 To dt.Rows.Count
                    'REDIMENSION DEL ARREGLO
                    ReDim Preserve ObjectCol(i)
                    'CREACION DE NUEVA LICENCIA
                    ObjectCol(i) = New CLS_LIC_LOCAL
                    ObjectCol(i).IdLicencia = dt.Rows(i - 1)("Id").ToString.Trim
                    ObjectCol(i).comment = dt.Rows(i - 1)("Comment").ToString.Trim
                    ObjectCol(i).LibraryName = dt.Rows(i - 1)("NameProject").ToString.Trim
                    ObjectCol(i).ObjectId = dt.Rows(i - 1)("ObjectId").ToString.Trim
                    ObjectCol(i).SerieLicencia = dt.Rows(i - 1)("Code").ToString.Trim
                Next
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show("Error al cargar los datos de la libreria: " & ex.Message, "Licencias", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Regresa todas las licencias disponibles en el cliente
    ''' </summary>
    Public Shared Function getAllLicense(ConnectionStringLicServer As String) As DataTable
        'BUFFER OBJECTS
        Dim SQLL As String
        Dim DA As SqlClient.SqlDataAdapter
        Dim cmd As SqlClient.SqlCommand
        Dim dbConn As SqlClient.SqlConnection
        Dim dt As New DataTable
        Try
            'CONSULTA DE SQL
            SQLL = "SELECT Code, NameProject, EndDate FROM LICENSE Order by CreationDate DESC"

            dbConn = New SqlClient.SqlConnection(ConnectionStringLicServer)
            dbConn.Open()

            'INICIA UN COMANDO SQL
            cmd = New SqlClient.SqlCommand
            cmd.Connection = dbConn
            cmd.CommandTimeout = 999
            cmd.CommandText = SQLL
            'INICIA UN ADAPTADOR DE DATOS
            DA = New SqlClient.SqlDataAdapter(cmd)
            'SE RELLENAN LAS TABLAS DEL DATASET
            DA.Fill(dt)

            Return dt
        Catch ex As Exception
            MessageBox.Show("Error al cargar los datos de licencia: " & ex.Message, "Licencias", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Inserta informacion de pago en la base de datos de produccion
    ''' </summary>
    Public Shared Function InsertPaymentInfo(ByRef CONFIG As LORVAVEX.EVRERA.BusinessLayer.CLS_Config99, LicenseObject As CLS_LIC_LOCAL) As Boolean
        Try
            CONFIG.Read()
            CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
            CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
            CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString

            If Trim(CONFIG.LicenseServer) = String.Empty Or
                Trim(CONFIG.LicenseUsername) = String.Empty Or
                    Trim(CONFIG.LicensePassword) = String.Empty Or
                     Trim(CONFIG.DbLicense) = String.Empty Then
                CONFIG.CONN_STRING_LICENSE = licenseConnectionString
            Else
                CONFIG.CONN_STRING_LICENSE = CONFIG.LicenseConnectionString
            End If
            'ACTUALIZACION DE LA LICENCIA
            Dim RES As Integer = LORVAVEX.EVRERA.DataAccess.SqlHelper.ExecuteNonQuery("UPDATE LICENSE SET " &
                                                        "EndDate='" & Format(LicenseObject.FechaCaducidad, "yyyy/MM/dd HH:mm") & "', " &
                                                        "MaxProjects=" & LicenseObject.MaxProyectos & ", " &
                                                        "MaxUsers='" & LicenseObject.MaxUsuarios & "' " &
                                                        "WHERE Id=" & LicenseObject.IdLicencia & "", CONFIG.CONN_STRING_LICENSE)
            'PERSISTENCIA DE INFORMACION DE PAGO
            If RES = 0 Then
                If LORVAVEX.EVRERA.DataAccess.SqlHelper.ExecuteNonQuery("INSERT INTO Payment " &
                                             "(IdLicense, " &
                                                "PaymentAmount, " &
                                                "PaymentDate, " &
                                                "Comment) " &
                                                "VALUES (" &
                                                "" & LicenseObject.IdLicencia & ", " &
                                                "" & LicenseObject.PaymentAmount & ", " &
                                                "" & LicenseObject.PaymentDate & ", " &
                                                "'" & LicenseObject.PaymentComment & "')", CONFIG.CONN_STRING_LICENSE) = 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show("Error al actualizar la informacion: " & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Actualiza la informacion de una libreria
    ''' </summary>
    Public Shared Function UpdateLibraryInfo(ByRef CONFIG As LORVAVEX.EVRERA.BusinessLayer.CLS_Config99, ProjectId As String, LibCategory As String, ProjectDescription As String, LibPrice As String, LicenseId As String, LibName As String, LibDescription As String) As Boolean
        Try
            CONFIG.Read()
            CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
            CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
            CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString

            If Trim(CONFIG.LicenseServer) = String.Empty Or
                Trim(CONFIG.LicenseUsername) = String.Empty Or
                    Trim(CONFIG.LicensePassword) = String.Empty Or
                     Trim(CONFIG.DbLicense) = String.Empty Then
                CONFIG.CONN_STRING_LICENSE = licenseConnectionString
            Else
                CONFIG.CONN_STRING_LICENSE = CONFIG.LicenseConnectionString
            End If
            'IDENTIFICACION DE LA LICENCIA
            ExecuteCommand("UPDATE Project SET IdPrice=@p0, " &
                                                           "Type=@p1, " &
                                                           "Description=@p2 " &
                                                           "Where Id=@p3", CONFIG.CONN_STRING_LICENSE,
                                                           LibPrice, LibCategory, ProjectDescription, ProjectId)
            'ACTUALIZACION DE DATOS DE LICENCIAS
            UpdateLibraryData(CONFIG, LicenseId, LibName, LibDescription)
            Return True
        Catch ex As Exception
            MessageBox.Show("Error al actualizar la informacion: " & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Actualiza datos de una licencia
    ''' </summary>
    Public Shared Function UpdateLibraryData(ByRef CONFIG As LORVAVEX.EVRERA.BusinessLayer.CLS_Config99, LicenseId As String, LibName As String, LibDescription As String) As Boolean
        Try
            CONFIG.Read()
            CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
            CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
            CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString

            If Trim(CONFIG.LicenseServer) = String.Empty Or
                Trim(CONFIG.LicenseUsername) = String.Empty Or
                    Trim(CONFIG.LicensePassword) = String.Empty Or
                     Trim(CONFIG.DbLicense) = String.Empty Then
                CONFIG.CONN_STRING_LICENSE = licenseConnectionString
            Else
                CONFIG.CONN_STRING_LICENSE = CONFIG.LicenseConnectionString
            End If
            'IDENTIFICACION DE LA LICENCIA
            ExecuteCommand("UPDATE License SET NameProject=@p0, " &
                                                           "Comment=@p1 " &
                                                           "Where Id=@p2", CONFIG.CONN_STRING_LICENSE,
                                                           LibName, LibDescription, LicenseId)
            Return True
        Catch ex As Exception
            MessageBox.Show("Error al actualizar la informacion: " & ex.Message)
            Return False
        End Try
    End Function
#End Region
End Class
End Namespace
