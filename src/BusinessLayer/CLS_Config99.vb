' Keeps the server, login and database settings for three SQL Server databases (system, PASS and
' Estuder) and a license database, builds their connection strings, and stores the settings in an
' XML file. Each constructor chooses the file path and resets all backing fields through
' ConfigInitialize. Callers then use Read to load the file, or to create it from the current
' values, and Save to write the values back. Setting a server, user or password property rebuilds
' all three main connection strings through SetConnections. Each XML value is passed through
' CLS_Encryption.Encrypt or Decrypt on its own, and Read also accepts a whole file held as a
' Base64 AES-256 string.
Imports System.Configuration

Imports System.Data.SqlClient
Imports System.Linq
Imports System.Runtime.Remoting
Imports System.ServiceModel.Security
Imports System.Text
Imports System.Xml
Imports LORVAVEX.EVRERA.DataAccess

Namespace BusinessLayer
Public Class CLS_Config99

#Region " Atributos "

    ''' <summary>
    ''' Field initializers run when an instance is created, before any constructor body, so these
    ''' values are decrypted once per instance. CONN_STRING_SIST and CONN_STRING_BOOK decrypt the
    ''' same ciphertext, so they always hold equal values.
    ''' </summary>
    Public CONN_STRING_SIST As String = CLS_Encryption.AES256_Decrypt("tNLASYeBQZNK0DeO4hrqPg==")
    Public CONN_STRING_PASS As String = String.Empty
    Public CONN_STRING_BOOK As String = CLS_Encryption.AES256_Decrypt("tNLASYeBQZNK0DeO4hrqPg==")
    Public CONN_STRING_LICENSE As String = CLS_Encryption.AES256_Decrypt("rV4V7Y7wEBmsIoWhIPoqqJCjALsY/KijCy7elKZsYCk=")
    Public CONN_STRING_CFD As String = CLS_Encryption.AES256_Decrypt("k4EZGb5smnLpAG4ASbEEJB1rNzbSM8F6k/+rEwC/aSw=")
    ''' <summary>
    ''' Captures the process working directory at creation time, so a later change of
    ''' Environment.CurrentDirectory does not change it.
    ''' </summary>
    Public PATH_STRING As String = Environment.CurrentDirectory

    Public CLAVE_SISTEMA As String = String.Empty

    ''' <summary>
    ''' The one XML document shared by Read, LoadXMLSchema, SetXmlFromConfig and GetConfigFromXml.
    ''' Save only writes what this document holds, so it must be filled by Read or LoadXMLSchema
    ''' first.
    ''' </summary>
    Private _xmlDoc As XmlDocument = New XmlDocument()

    ''' <summary>
    ''' Full path of the settings file. Read and Save use it, and ConfigFileName can replace it
    ''' after construction.
    ''' </summary>
    Private ConfigFile As String

#End Region

#Region " Constructores "

    Public Sub New()
        ' The working directory is joined to a fixed name, for example a working directory of
        ' C:\App gives C:\App\Config.xml.
        ConfigFile = Environment.CurrentDirectory & "\Config.xml"
        ConfigInitialize()
    End Sub

    Public Sub New(SystemName As String)
        ' The system name is placed before the suffix, for example SystemName "Nomina" gives
        ' <startup folder>\NominaConfig.xml.
        ConfigFile = Windows.Forms.Application.StartupPath & "\" & SystemName & "Config.xml"
        ConfigInitialize()
    End Sub

    Public Sub New(SystemName As String, Path As String)
        ' No separator is added between the path returned by mod_path_ and the file name, so the
        ' two are joined exactly as they are.
        Path = mod_path_(Path)
        ConfigFile = Path & SystemName & "Config.xml"
        ConfigInitialize()
    End Sub

#End Region

#Region " Publicas "

    ''' <summary>
    ''' Every setter from Server through PasswordEstuder stores its value and then rebuilds all
    ''' three main connection strings. The values must not be Nothing, because SetConnections calls
    ''' Trim on them.
    ''' </summary>
    Public Property Server As String
        Get
            Return _serverSystem
        End Get
        Set(value As String)
            _serverSystem = value
            ' SetConnections also copies these system values into the PASS and Estuder fields when
            ' their server is blank, so the order in which the properties are set changes the
            ' result.
            SetConnections()
        End Set
    End Property

    Public Property Username As String
        Get
            Return _usernameSystem
        End Get
        Set(value As String)
            _usernameSystem = value
            SetConnections()

        End Set
    End Property

    Public Property Password As String
        Get
            Return _passwordSystem
        End Get
        Set(value As String)
            _passwordSystem = value
            SetConnections()

        End Set
    End Property

    Public Property ServerPassword As String
        Get
            Return _serverPass
        End Get
        Set(value As String)
            _serverPass = value
            SetConnections()
        End Set
    End Property

    Public Property UsernamePassword As String
        Get
            Return _usernamePass
        End Get
        Set(value As String)
            _usernamePass = value
            SetConnections()
        End Set
    End Property

    Public Property PasswordPassword As String
        Get
            Return _passwordPass
        End Get
        Set(value As String)
            _passwordPass = value
            SetConnections()
        End Set
    End Property

    Public Property ServerEstuder As String
        Get
            Return _serverEstuder
        End Get
        Set(value As String)
            _serverEstuder = value
            SetConnections()
        End Set
    End Property

    Public Property UsernameEstuder As String
        Get
            Return _usernameEstuder
        End Get
        Set(value As String)
            _usernameEstuder = value
            SetConnections()
        End Set
    End Property

    Public Property PasswordEstuder As String
        Get
            Return _passwordEstuder
        End Get
        Set(value As String)
            _passwordEstuder = value
            SetConnections()
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds only the system connection string. A username selects SQL login, and no username
    ''' selects Windows authentication. For example, server SRV1, database Ventas and no username
    ''' give "Data Source=SRV1;Initial Catalog=Ventas;Integrated Security=True".
    ''' </summary>
    Public Property DbSystem As String
        Get
            Return _dbSystem
        End Get
        Set(value As String)
            _dbSystem = value
            If Not String.IsNullOrEmpty(_usernameSystem) Then
                ' The format arguments are not in string order: {0} is the server, {1} the user,
                ' {2} the password and {3} the catalog.
                SystemConnectionString = String.Format("Data Source={0};Initial Catalog={3};User Id={1};password={2}", _serverSystem.Trim(), _usernameSystem.Trim(), _passwordSystem.Trim(), _dbSystem.Trim())
            Else
                ' This format swaps the indexes, so {1} is the server and {0} is the database.
                SystemConnectionString = String.Format("Data Source={1};Initial Catalog={0};Integrated Security=True", _dbSystem.Trim(), _serverSystem.Trim())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Does the same as DbSystem, but for the PASS fields, and only the PASS string is rebuilt.
    ''' </summary>
    Public Property DbPass As String
        Get
            Return _dbPass
        End Get
        Set(value As String)
            _dbPass = value
            If Not String.IsNullOrEmpty(_usernamePass) Then
                PassConnectionString = String.Format("Data Source={0};Initial Catalog={3};User Id={1};password={2}", _serverPass.Trim(), _usernamePass.Trim(), _passwordPass.Trim(), _dbPass.Trim())
            Else
                PassConnectionString = String.Format("Data Source={1};Initial Catalog={0};Integrated Security=True", _dbPass.Trim(), _serverPass.Trim())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Does the same as DbSystem, but for the Estuder fields, and only the Estuder string is
    ''' rebuilt.
    ''' </summary>
    Public Property DbEstuder As String
        Get
            Return _dbEstuder
        End Get
        Set(value As String)
            _dbEstuder = value
            If Not String.IsNullOrEmpty(_usernameEstuder) Then
                EstuderConnectionString = String.Format("Data Source={0};Initial Catalog={3};User Id={1};password={2}", _serverEstuder.Trim(), _usernameEstuder.Trim(), _passwordEstuder.Trim(), _dbEstuder.Trim())
            Else
                EstuderConnectionString = String.Format("Data Source={1};Initial Catalog={0};Integrated Security=True", _dbEstuder.Trim(), _serverEstuder.Trim())
            End If
        End Set
    End Property

    ''' <summary>
    ''' The license and project values below are plain stored fields. They affect no connection
    ''' string and are only written to or read from the XML.
    ''' </summary>
    Public Property LicenseCode As String
        Get
            Return _licenseCode
        End Get
        Set(value As String)
            _licenseCode = value
        End Set
    End Property

    Public Property ProjectCode As String
        Get
            Return _projectCode
        End Get
        Set(value As String)
            _projectCode = value
        End Set
    End Property

    Public Property ProjectName As String
        Get
            Return _projectName
        End Get
        Set(value As String)
            _projectName = value
        End Set
    End Property

    Public Property LicenseObjectId As String
        Get
            Return _licenseObjectId
        End Get
        Set(value As String)
            _licenseObjectId = value
        End Set
    End Property

    Public Property LicenseSerial As String
        Get
            Return _licenseSerial
        End Get
        Set(value As String)
            _licenseSerial = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning this directly replaces the built string, and the next property setter that calls
    ''' SetConnections overwrites the assignment.
    ''' </summary>
    Public Property SystemConnectionString As String
        Get
            Return _connSystem
        End Get
        Set(value As String)
            _connSystem = value
        End Set
    End Property

    Public Property PassConnectionString As String
        Get
            Return _connPass
        End Get
        Set(value As String)
            _connPass = value
        End Set
    End Property

    Public Property EstuderConnectionString As String
        Get
            Return _connEstuder
        End Get
        Set(value As String)
            _connEstuder = value
        End Set
    End Property

    ''' <summary>
    ''' Each license setter rebuilds the license string from all four license fields, always with
    ''' SQL login and never with Windows authentication. The other three fields must not be Nothing
    ''' when this runs.
    ''' </summary>
    Public Property LicenseServer As String
        Get
            Return _licenseServer
        End Get
        Set(value As String)
            _licenseServer = value
            _licenseConnectionString = "Data Source=" & _licenseServer.Trim() & ";User Id=" & _licenseUsername.Trim() & ";password=" & _licensePassword.Trim() & ";Initial Catalog=" & _licenseDbname.Trim()
        End Set
    End Property

    Public Property LicenseUsername As String
        Get
            Return _licenseUsername
        End Get
        Set(value As String)
            _licenseUsername = value
            _licenseConnectionString = "Data Source=" & _licenseServer.Trim() & ";User Id=" & _licenseUsername.Trim() & ";password=" & _licensePassword.Trim() & ";Initial Catalog=" & _licenseDbname.Trim()
        End Set
    End Property

    Public Property LicensePassword As String
        Get
            Return _licensePassword
        End Get
        Set(value As String)
            _licensePassword = value
            _licenseConnectionString = "Data Source=" & _licenseServer.Trim() & ";User Id=" & _licenseUsername.Trim() & ";password=" & _licensePassword.Trim() & ";Initial Catalog=" & _licenseDbname.Trim()
        End Set
    End Property

    Public Property DbLicense As String
        Get
            Return _licenseDbname
        End Get
        Set(value As String)
            _licenseDbname = value
            _licenseConnectionString = "Data Source=" & _licenseServer.Trim() & ";User Id=" & _licenseUsername.Trim() & ";password=" & _licensePassword.Trim() & ";Initial Catalog=" & _licenseDbname.Trim()
        End Set
    End Property

    ''' <summary>
    ''' Stays empty after ConfigInitialize until a license setter or GetConfigFromXml fills it, even
    ''' though the license defaults are already set.
    ''' </summary>
    Private _licenseConnectionString As String
    Public ReadOnly Property LicenseConnectionString As String
        Get
            Return _licenseConnectionString
        End Get
    End Property


    ''' <summary>
    ''' Changing this does not reload anything. The new path is used only by the next Read or Save.
    ''' </summary>
    Public Property ConfigFileName As String
        Get
            Return ConfigFile
        End Get
        Set(value As String)
            ConfigFile = value
        End Set
    End Property

#End Region

#Region " Privadas "

    'Parameters Server
    Private _serverSystem As String
    Private _usernameSystem As String
    Private _passwordSystem As String
    Private _serverPass As String
    Private _usernamePass As String
    Private _passwordPass As String
    Private _serverEstuder As String
    Private _usernameEstuder As String
    Private _passwordEstuder As String
    Private _dbSystem As String
    Private _dbPass As String
    Private _dbEstuder As String

    Private _connSystem As String
    Private _connEstuder As String
    Private _connPass As String

    'Parameters License System
    Private _licenseServer As String
    Private _licenseUsername As String
    Private _licensePassword As String
    Private _licenseDbname As String


    'Parameters System
    Private _licenseCode As String
    Private _projectCode As String
    Private _projectName As String
    Private _licenseObjectId As String
    Private _licenseSerial As String

#End Region

#Region " Metodos "

    ''' <summary>
    ''' Every main field starts as String.Empty, so the Trim calls in the setters and in
    ''' SetConnections work before any value is set. Only the license server, user, password and
    ''' database get non-empty defaults, decrypted here.
    ''' </summary>
    Private Sub ConfigInitialize()
        _serverSystem = String.Empty
        _usernameSystem = String.Empty
        _passwordSystem = String.Empty
        _serverPass = String.Empty
        _usernamePass = String.Empty
        _passwordPass = String.Empty
        _serverEstuder = String.Empty
        _usernameEstuder = String.Empty
        _passwordEstuder = String.Empty
        _dbSystem = String.Empty
        _dbPass = String.Empty
        _dbEstuder = String.Empty
        _connSystem = String.Empty
        _connEstuder = String.Empty
        _connPass = String.Empty
        _licenseServer = CLS_Encryption.AES256_Decrypt("Ep7HkGiBx7UJbjfCVw/ulw==")
        _licenseUsername = CLS_Encryption.AES256_Decrypt("Q11cxqsf0x7by01nDNnZHQ==")
        _licensePassword = CLS_Encryption.AES256_Decrypt("Lu/MK6c6pzKCWCAi2rK5FG==")
        _licenseDbname = CLS_Encryption.AES256_Decrypt("9YPKxzHnEpB4apfHmoR60A==")
        _licenseConnectionString = String.Empty
        _licenseCode = String.Empty
        _projectCode = String.Empty
        _projectName = String.Empty
        _licenseObjectId = String.Empty
        _licenseSerial = String.Empty
    End Sub

    ''' <summary>
    ''' Builds the system string first. When the PASS or Estuder server is blank, it copies the
    ''' trimmed system server, user and password into that set of fields before building its string.
    ''' For example, Server "SRV1" with no PASS server makes _serverPass "SRV1".
    ''' </summary>
    Private Sub SetConnections()
        If Not String.IsNullOrEmpty(_usernameSystem) Then
            SystemConnectionString = String.Format("Data Source={0};Initial Catalog={3};User Id={1};password={2}", _serverSystem.Trim(), _usernameSystem.Trim(), _passwordSystem.Trim(), _dbSystem.Trim())
        Else
            SystemConnectionString = String.Format("Data Source={1};Initial Catalog={0};Integrated Security=True", _dbSystem.Trim(), _serverSystem.Trim())
        End If

        ' Only the server is tested, so a PASS server with no username keeps Windows
        ' authentication even when a system username exists.
        If String.IsNullOrWhiteSpace(_serverPass) Then
            ' The copy goes into the backing fields, so once the system server is set, the PASS
            ' server is no longer blank and later changes to the system server are not copied
            ' again.
            _serverPass = If(String.IsNullOrWhiteSpace(_serverSystem), String.Empty, _serverSystem.Trim())
            _usernamePass = If(String.IsNullOrWhiteSpace(_usernameSystem), String.Empty, _usernameSystem.Trim())
            _passwordPass = If(String.IsNullOrWhiteSpace(_passwordSystem), String.Empty, _passwordSystem.Trim())
        End If

        ' The database name is never copied, so PASS keeps its own catalog (_dbPass) even when it
        ' borrows the system login.
        If Not String.IsNullOrEmpty(_usernamePass) Then
            PassConnectionString = String.Format("Data Source={0};Initial Catalog={3};User Id={1};password={2}", _serverPass.Trim(), _usernamePass.Trim(), _passwordPass.Trim(), _dbPass.Trim())
        Else
            PassConnectionString = String.Format("Data Source={1};Initial Catalog={0};Integrated Security=True", _dbPass.Trim(), _serverPass.Trim())
        End If

        ' Uses the same fallback as PASS, for the Estuder credentials.
        If String.IsNullOrWhiteSpace(_serverEstuder) Then
            _serverEstuder = If(String.IsNullOrWhiteSpace(_serverSystem), String.Empty, _serverSystem.Trim())
            _usernameEstuder = If(String.IsNullOrWhiteSpace(_usernameSystem), String.Empty, _usernameSystem.Trim())
            _passwordEstuder = If(String.IsNullOrWhiteSpace(_passwordSystem), String.Empty, _passwordSystem.Trim())
        End If

        If Not String.IsNullOrEmpty(_usernameEstuder) Then
            EstuderConnectionString = String.Format("Data Source={0};Initial Catalog={3};User Id={1};password={2}", _serverEstuder.Trim(), _usernameEstuder.Trim(), _passwordEstuder.Trim(), _dbEstuder.Trim())
        Else
            EstuderConnectionString = String.Format("Data Source={1};Initial Catalog={0};Integrated Security=True", _dbEstuder.Trim(), _serverEstuder.Trim())
        End If
    End Sub

    ''' <summary>
    ''' Loads the file as plain XML. When the file is missing, it writes the default layout as plain
    ''' XML instead of the encrypted text that Read writes.
    ''' </summary>
    Private Sub ReadFile()
        If (IO.File.Exists(ConfigFile)) Then
            _xmlDoc.Load(ConfigFile)
            GetConfigFromXml()
        Else
            LoadXMLSchema()
            _xmlDoc.Save(ConfigFile)
        End If
    End Sub

    Private Sub SaveFile()
        SetXmlFromConfig()
        _xmlDoc.Save(ConfigFile)
    End Sub

    ''' <summary>
    ''' Accepts either a plain XML file or a file whose whole text is a Base64 string. The Base64
    ''' form is AES-256 decrypted before parsing.
    ''' </summary>
    Public Sub Read()
        Dim configText As String
        If (IO.File.Exists(ConfigFile)) Then
            configText = IO.File.ReadAllText(ConfigFile)
            If IsBase64String(configText) Then configText = CLS_Encryption.AES256_Decrypt(configText)
            ' LoadXml throws when the text is not well-formed XML, for example when Base64 text
            ' fails to decrypt into XML.
            _xmlDoc.LoadXml(configText)
            GetConfigFromXml()
        Else
            ' When the file is missing, the default layout is built from the current field values
            ' and saved encrypted. The fields and connection strings stay as the constructor left
            ' them.
            LoadXMLSchema()
            Dim configXML As String = _xmlDoc.InnerXml
            configXML = CLS_Encryption.AES256_Encrypt(configXML)
            IO.File.WriteAllText(ConfigFile, configXML)
        End If
    End Sub

    ''' <summary>
    ''' Writes the values into the nodes already present in _xmlDoc, then writes the document text
    ''' to the file. Without an earlier Read or LoadXMLSchema, the document is empty.
    ''' </summary>
    Public Sub Save()
        SetXmlFromConfig()
        Dim configXML As String = _xmlDoc.InnerXml
        CLS_Encryption.AES256_Encrypt(configXML)
        IO.File.WriteAllText(ConfigFile, configXML)
    End Sub

    ''' <summary>
    ''' Rebuilds _xmlDoc from scratch with one add element per setting. Each value is encrypted on
    ''' its own, and the current field values, not defaults, are what is written.
    ''' </summary>
    Public Sub LoadXMLSchema()
        Dim schemaData As New StringBuilder("<?xml version=""1.0"" ?>")
        schemaData.Append("<!-- Nivel aplicativo office VB -->")
        schemaData.Append("<configuration>")
        schemaData.Append("")
        schemaData.Append("")
        ' The section names appSettings3.2 and appSettingsLicense must match the names used in
        ' SetXmlFromConfig and GetConfigFromXml, or those values are not found.
        schemaData.Append("<appSettings3.2>")
        schemaData.AppendFormat("<add key=""SERVER_SYSTEM"" value=""" & GetEncryption(_serverSystem) & """ />", "")
        schemaData.AppendFormat("<add key=""USERNAME_SYSTEM"" value=""" & GetEncryption(_usernameSystem) & """ />", "")
        schemaData.AppendFormat("<add key=""PASSWORD_SYSTEM"" value=""" & GetEncryption(_passwordSystem) & """ />", "")
        schemaData.AppendFormat("<add key=""SERVER_PASS"" value=""" & GetEncryption(_serverPass) & """ />", "")
        schemaData.AppendFormat("<add key=""USERNAME_PASS"" value=""" & GetEncryption(_usernamePass) & """ />", "")
        schemaData.AppendFormat("<add key=""PASSWORD_PASS"" value=""" & GetEncryption(_passwordPass) & """ />", "")
        schemaData.AppendFormat("<add key=""SERVER_ESTUDER"" value=""" & GetEncryption(_serverEstuder) & """ />", "")
        schemaData.AppendFormat("<add key=""USERNAME_ESTUDER"" value=""" & GetEncryption(_usernameEstuder) & """ />", "")
        schemaData.AppendFormat("<add key=""PASSWORD_ESTUDER"" value=""" & GetEncryption(_passwordEstuder) & """ />", "")
        schemaData.AppendFormat("<add key=""DB_SISTEMA"" value=""" & GetEncryption(_dbSystem) & """ />", "")
        schemaData.AppendFormat("<add key=""DB_PASS"" value=""" & GetEncryption(_dbPass) & """ />", "")
        schemaData.AppendFormat("<add key=""DB_ESTUDER"" value=""" & GetEncryption(_dbEstuder) & """ />", "")
        schemaData.AppendFormat("<add key=""LICENSE_CODE"" value=""" & GetEncryption(_licenseCode) & """ />", "")
        schemaData.AppendFormat("<add key=""PROJECT_CODE"" value=""" & GetEncryption(_projectCode) & """ />", "")
        schemaData.AppendFormat("<add key=""PROJECT_NAME"" value=""" & GetEncryption(_projectName) & """ />", "")
        schemaData.AppendFormat("<add key=""LICENSE_OBJECT_ID"" value=""" & GetEncryption(_licenseObjectId) & """ />", "")
        schemaData.AppendFormat("<add key=""LICENSE_SERIAL"" value=""" & GetEncryption(_licenseSerial) & """ />", "")
        schemaData.Append("</appSettings3.2>")
        ' The license section reuses the key names SERVER_SYSTEM, USERNAME_SYSTEM and
        ' PASSWORD_SYSTEM. The section, not the key, tells these values apart from the system
        ' ones.
        schemaData.Append("<appSettingsLicense>")
        schemaData.AppendFormat("<add key=""SERVER_SYSTEM"" value=""" & GetEncryption(_licenseServer) & """ />", "")
        schemaData.AppendFormat("<add key=""USERNAME_SYSTEM"" value=""" & GetEncryption(_licenseUsername) & """ />", "")
        schemaData.AppendFormat("<add key=""PASSWORD_SYSTEM"" value=""" & GetEncryption(_licensePassword) & """ />", "")
        schemaData.AppendFormat("<add key=""DB_LICENSE"" value=""" & GetEncryption(_licenseDbname) & """ />", "")
        schemaData.Append("</appSettingsLicense>")
        schemaData.Append("</configuration>")
        _xmlDoc.LoadXml(schemaData.ToString())
    End Sub

    ''' <summary>
    ''' Runs an XPath query, relative to the document, for the add element whose key attribute
    ''' equals the key. When nothing matches, it returns the caller's fallback instead of throwing.
    ''' </summary>
    Private Function GetSettingNode(sectionname As String, key As String, value As String) As String
        Dim result As String
        Dim setting As XmlNode = _xmlDoc.SelectSingleNode(sectionname & "/add[@key='" & key & "']")
        If setting IsNot Nothing Then
            result = setting.Attributes("value").InnerText
        Else
            result = value
        End If
        Return result
    End Function

    ''' <summary>
    ''' When no node matches the key, nothing happens and no error is raised, so a key missing from
    ''' the document is silently not saved.
    ''' </summary>
    Private Sub SetSettingNode(sectionname As String, key As String, value As String)
        Dim setting As XmlNode = _xmlDoc.SelectSingleNode(sectionname & "/add[@key='" & key & "']")
        If setting IsNot Nothing Then
            setting.Attributes("value").InnerText = value
        End If
    End Sub

    ''' <summary>
    ''' The work of copying is left to CLS_Reflection.CopyPropertyValues, and the result is cast
    ''' back to this type. DirectCast throws if that call returns any other type.
    ''' </summary>
    Public Function Copy() As CLS_Config99
        Return DirectCast(CLS_Reflection.CopyPropertyValues(Me), CLS_Config99)
    End Function

    ''' <summary>
    ''' Encrypts every field and writes it into its existing node, using the same key and section
    ''' names as LoadXMLSchema.
    ''' </summary>
    Private Sub SetXmlFromConfig()
        SetSettingNode("appSettings3.2", "SERVER_SYSTEM", GetEncryption(_serverSystem))
        SetSettingNode("appSettings3.2", "USERNAME_SYSTEM", GetEncryption(_usernameSystem))
        SetSettingNode("appSettings3.2", "PASSWORD_SYSTEM", GetEncryption(_passwordSystem))
        SetSettingNode("appSettings3.2", "SERVER_PASS", GetEncryption(_serverPass))
        SetSettingNode("appSettings3.2", "USERNAME_PASS", GetEncryption(_usernamePass))
        SetSettingNode("appSettings3.2", "PASSWORD_PASS", GetEncryption(_passwordPass))
        SetSettingNode("appSettings3.2", "SERVER_ESTUDER", GetEncryption(_serverEstuder))
        SetSettingNode("appSettings3.2", "USERNAME_ESTUDER", GetEncryption(_usernameEstuder))
        SetSettingNode("appSettings3.2", "PASSWORD_ESTUDER", GetEncryption(_passwordEstuder))
        SetSettingNode("appSettings3.2", "DB_SISTEMA", GetEncryption(_dbSystem))
        SetSettingNode("appSettings3.2", "DB_PASS", GetEncryption(_dbPass))
        SetSettingNode("appSettings3.2", "DB_ESTUDER", GetEncryption(_dbEstuder))
        SetSettingNode("appSettings3.2", "LICENSE_CODE", GetEncryption(_licenseCode))
        SetSettingNode("appSettings3.2", "PROJECT_CODE", GetEncryption(_projectCode))
        SetSettingNode("appSettings3.2", "PROJECT_NAME", GetEncryption(_projectName))
        SetSettingNode("appSettings3.2", "LICENSE_OBJECT_ID", GetEncryption(_licenseObjectId))
        SetSettingNode("appSettings3.2", "LICENSE_SERIAL", GetEncryption(_licenseSerial))
        SetSettingNode("appSettingsLicense", "SERVER_SYSTEM", GetEncryption(_licenseServer))
        SetSettingNode("appSettingsLicense", "USERNAME_SYSTEM", GetEncryption(_licenseUsername))
        SetSettingNode("appSettingsLicense", "PASSWORD_SYSTEM", GetEncryption(_licensePassword))
        SetSettingNode("appSettingsLicense", "DB_LICENSE", GetEncryption(_licenseDbname))
    End Sub

    ''' <summary>
    ''' Assigns the backing fields directly rather than through the properties, so the connection
    ''' strings are not rebuilt for each key during the load. They are built once at the end of each
    ''' group.
    ''' </summary>
    Private Sub GetConfigFromXml()
        Dim server As String = GetSettingNode("appSettings3.2", "SERVER_SYSTEM", String.Empty)
        ' A missing key gives the empty fallback, and GetDecryption then turns any value that
        ' fails to decrypt into an empty string.
        server = GetDecryption(server)
        _serverSystem = server

        Dim username As String = GetSettingNode("appSettings3.2", "USERNAME_SYSTEM", String.Empty)
        username = GetDecryption(username)
        _usernameSystem = username

        Dim password As String = GetSettingNode("appSettings3.2", "PASSWORD_SYSTEM", String.Empty)
        password = GetDecryption(password)
        _passwordSystem = password

        Dim serverPass As String = GetSettingNode("appSettings3.2", "SERVER_PASS", String.Empty)
        serverPass = GetDecryption(serverPass)
        _serverPass = serverPass

        Dim usernamePass As String = GetSettingNode("appSettings3.2", "USERNAME_PASS", String.Empty)
        usernamePass = GetDecryption(usernamePass)
        _usernamePass = usernamePass

        Dim passwordPass As String = GetSettingNode("appSettings3.2", "PASSWORD_PASS", String.Empty)
        passwordPass = GetDecryption(passwordPass)
        _passwordPass = passwordPass

        Dim serverEstuder As String = GetSettingNode("appSettings3.2", "SERVER_ESTUDER", String.Empty)
        serverEstuder = GetDecryption(serverEstuder)
        _serverEstuder = serverEstuder

        Dim usernameEstuder As String = GetSettingNode("appSettings3.2", "USERNAME_ESTUDER", String.Empty)
        usernameEstuder = GetDecryption(usernameEstuder)
        _usernameEstuder = usernameEstuder

        Dim passwordEstuder As String = GetSettingNode("appSettings3.2", "PASSWORD_ESTUDER", String.Empty)
        passwordEstuder = GetDecryption(passwordEstuder)
        _passwordEstuder = passwordEstuder

        Dim dbSystemValue As String = GetSettingNode("appSettings3.2", "DB_SISTEMA", String.Empty)
        dbSystemValue = GetDecryption(dbSystemValue)
        _dbSystem = dbSystemValue

        Dim dbPassValue As String = GetSettingNode("appSettings3.2", "DB_PASS", String.Empty)
        dbPassValue = GetDecryption(dbPassValue)
        _dbPass = dbPassValue

        Dim dbEstuderValue As String = GetSettingNode("appSettings3.2", "DB_ESTUDER", String.Empty)
        dbEstuderValue = GetDecryption(dbEstuderValue)
        _dbEstuder = dbEstuderValue

        Dim licenceCode As String = GetSettingNode("appSettings3.2", "LICENSE_CODE", String.Empty)
        licenceCode = GetDecryption(licenceCode)
        _licenseCode = licenceCode

        Dim projectCodeValue As String = GetSettingNode("appSettings3.2", "PROJECT_CODE", String.Empty)
        projectCodeValue = GetDecryption(projectCodeValue)
        _projectCode = projectCodeValue

        Dim projectNameValue As String = GetSettingNode("appSettings3.2", "PROJECT_NAME", String.Empty)
        projectNameValue = GetDecryption(projectNameValue)
        _projectName = projectNameValue

        Dim licObjectId As String = GetSettingNode("appSettings3.2", "LICENSE_OBJECT_ID", String.Empty)
        licObjectId = GetDecryption(licObjectId)
        _licenseObjectId = licObjectId

        Dim licSerial As String = GetSettingNode("appSettings3.2", "LICENSE_SERIAL", String.Empty)
        licSerial = GetDecryption(licSerial)
        _licenseSerial = licSerial

        ' Runs after all the main fields are loaded, so the system fallback for a blank PASS or
        ' Estuder server sees the final system values. It runs before the license fields are read.
        SetConnections()

        ' These reads replace the license defaults from ConfigInitialize with what the file holds.
        Dim licServer As String = GetSettingNode("appSettingsLicense", "SERVER_SYSTEM", String.Empty)
        licServer = GetDecryption(licServer)
        _licenseServer = licServer

        Dim licUsername As String = GetSettingNode("appSettingsLicense", "USERNAME_SYSTEM", String.Empty)
        licUsername = GetDecryption(licUsername)
        _licenseUsername = licUsername

        Dim licPassword As String = GetSettingNode("appSettingsLicense", "PASSWORD_SYSTEM", String.Empty)
        licPassword = GetDecryption(licPassword)
        _licensePassword = licPassword

        Dim licDB As String = GetSettingNode("appSettingsLicense", "DB_LICENSE", String.Empty)
        licDB = GetDecryption(licDB)
        _licenseDbname = licDB

        ' Builds the license string directly, with the same layout as the license setters.
        _licenseConnectionString = "Data Source=" & _licenseServer.Trim() & ";User Id=" & _licenseUsername.Trim() & ";password=" & _licensePassword.Trim() & ";Initial Catalog=" & _licenseDbname.Trim()
    End Sub

    ''' <summary>
    ''' Any error from Encrypt reaches the caller, unlike GetDecryption, which catches its errors.
    ''' </summary>
    Private Function GetEncryption(str As String) As String
        Return CLS_Encryption.Encrypt(str)
    End Function

    ''' <summary>
    ''' Any decryption error becomes an empty string, so one bad value empties only that setting and
    ''' does not stop the whole load.
    ''' </summary>
    Private Function GetDecryption(str As String) As String
        Dim strout As String
        Try
            strout = CLS_Encryption.Decrypt(str)
        Catch ex As Exception
            strout = String.Empty
        End Try
        Return strout
    End Function

    ''' <summary>
    ''' Tests the system, PASS and Estuder strings in that order and stops at the first one that
    ''' fails. The license database is not tested. It returns True or throws, and never returns
    ''' False.
    ''' </summary>
    Public Function VerifyConnectionToDatabases() As Boolean

        Try
            If SqlHelper.VerifyDatabaseConnection(SystemConnectionString) = False Then
                Throw New Exception("No se puede acceder a la Base de Datos del Sistema")
            End If

            If SqlHelper.VerifyDatabaseConnection(PassConnectionString) = False Then
                Throw New Exception("No se puede acceder a la Base de Datos PASS")
            End If

            If SqlHelper.VerifyDatabaseConnection(EstuderConnectionString) = False Then
                Throw New Exception("No se puede acceder a la Base de Datos Estructura Datasuite")
            End If

            Return True
        Catch ex As Exception
            Dim msg As String = String.Format("La aplicacion no se pudo iniciar debido al siguiente error: {0}", ex.Message)
            Console.WriteLine(msg)
            ' Only the message of the first error is kept in the new exception. It is not attached
            ' as an InnerException, and the same text is also written to the console.
            Throw New Exception(msg)
        End Try

    End Function

#End Region
End Class
End Namespace
