' Keeps the settings for several SQL Server databases (system, Pass, Estuder, Minetra and a
' licence database) and some licence and project codes in an XML file whose name ends in ".con".
' Read loads the whole file. If the text is Base64 it decrypts it with AES256; if not, it encrypts
' the plain text and writes it back. It then decrypts each element's value attribute one by one
' into the properties and the CONN_STRING_ fields. Save pushes the properties into the same
' in-memory XmlDocument and re-encrypts the whole text to disk, so Read or LoadXMLSchema must have
' filled that document first. The connection string properties rebuild their strings from the
' current property values on every read, and the Verify methods hand them to SqlHelper.
Imports System.Text
Imports System.Xml
Imports System.Xml.XPath
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net.Configuration
Imports System.Security.Cryptography

Imports LORVAVEX.EVRERA.DataAccess


Namespace BusinessLayer

	Public Class CLS_ConfigCorp


		''' <summary>
		''' The shown code assigns CONN_STRING_SIST, _PASS, _BOOK and _MINETRA only at the end of
		''' CargarDatos, so they are snapshots of the file's values. Changing a property later does
		''' not update them, whereas the ConnectionString properties are rebuilt on each read.
		''' </summary>
		Public CONN_STRING_SIST As String = String.Empty
		Public CONN_STRING_PASS As String = String.Empty
		Public CONN_STRING_BOOK As String = String.Empty
		Public CONN_STRING_MINETRA As String = String.Empty

		Public CONN_STRING_LICENSE As String
		Public CONN_STRING_CFD As String
		''' <summary>
		''' Captured when the instance is created, so a later change of the process's current
		''' directory does not alter it.
		''' </summary>
		Public PATH_STRING As String = System.Environment.CurrentDirectory
		Public CLAVE_SISTEMA As String = String.Empty

		''' <summary>
		''' Targets ProCorp.con in the current directory. Like the other constructors it calls
		''' Limpiar, so every property starts as String.Empty and the Trim calls in the connection
		''' string properties do not meet Nothing before Read runs.
		''' </summary>
		Public Sub New()
			ConfigFileName = System.IO.Path.Combine(System.Environment.CurrentDirectory, "ProCorp.con")
			Me.Limpiar()
		End Sub


		''' <summary>
		''' The file name is SystemName plus ".con" in the current directory; for example "Sales"
		''' gives Sales.con there.
		''' </summary>
		Public Sub New(SystemName As String)
			ConfigFileName = System.IO.Path.Combine(System.Environment.CurrentDirectory, SystemName & ".con")
			Me.Limpiar()
		End Sub
		''' <summary>
		''' Path replaces the current directory, and Path.Combine keeps SystemName &amp; ".con" as
		''' the last segment.
		''' </summary>
		Public Sub New(SystemName As String, Path As String)
			ConfigFileName = System.IO.Path.Combine(Path, SystemName & ".con")
			Me.Limpiar()
		End Sub


		''' <summary>
		''' A single in-memory document shared by Read, LoadXMLSchema, Save and the Get/Set helpers.
		''' Save edits whatever this holds, so it must already contain the ProCorp structure.
		''' </summary>
		Dim xmldoc As New XmlDocument()

		Public Property ConfigFileName As String

		Public Property Server As String
		Public Property Username As String
		Public Property Password As String
		Public Property DbSystem As String


		Public Property ServerPassword As String
		Public Property UsernamePassword As String
		Public Property PasswordPassword As String
		Public Property DbPass As String

		Public Property ServerEstuder As String
		Public Property UsernameEstuder As String
		Public Property PasswordEstuder As String
		Public Property DbEstuder As String

		Public Property LicenseServer As String
		Public Property LicenseUsername As String
		Public Property LicensePassword As String
		Public Property DbLicense As String

		Public Property DbMinetraServer As String
		Public Property DbMinetraUser As String
		Public Property DbMinetraPassword As String
		Public Property DbMinetraDataBase As String


		Public Property LicenseCode As String
		Public Property ProjectCode As String
		Public Property ProjectName As String
		Public Property LicenseObjectId As String
		Public Property LicenseSerial As String


		''' <summary>
		''' Picks the form from Username. For example, Server "SRV", Username "sa", Password "pw"
		''' and DbSystem "Main" give "data source=SRV;UID=sa;PWD=pw;INITIAL CATALOG=Main;Connection
		''' Timeout=7200". An empty Username gives "data source=SRV;Trusted_Connection=True;Initial
		''' Catalog=Main", and the password is then ignored.
		''' </summary>
		Public ReadOnly Property SystemConnectionString As String
			Get
				If Not String.IsNullOrEmpty(Me.Username) Then
					Return GetConnectionString(Me.Server.Trim(), Me.Username.Trim(), Me.Password.Trim(), Me.DbSystem.Trim())
				Else
					Return GetConnectionString(Me.Server.Trim(), Me.DbSystem.Trim())
				End If
			End Get
		End Property

		''' <summary>
		''' Same choice as SystemConnectionString, driven by UsernamePassword and built from
		''' ServerPassword, PasswordPassword and DbPass.
		''' </summary>
		Public ReadOnly Property PassConnectionString As String
			Get
				If Not String.IsNullOrEmpty(Me.UsernamePassword) Then
					Return GetConnectionString(Me.ServerPassword.Trim(), Me.UsernamePassword.Trim(), Me.PasswordPassword.Trim(), Me.DbPass.Trim())
				Else
					Return GetConnectionString(Me.ServerPassword.Trim(), Me.DbPass.Trim())
				End If
			End Get
		End Property

		''' <summary>
		''' Same choice as SystemConnectionString, driven by UsernameEstuder.
		''' </summary>
		Public ReadOnly Property EstuderConnectionString As String
			Get
				If Not String.IsNullOrEmpty(Me.UsernameEstuder) Then
					Return GetConnectionString(Me.ServerEstuder.Trim(), Me.UsernameEstuder.Trim(), Me.PasswordEstuder.Trim(), Me.DbEstuder.Trim())
				Else
					Return GetConnectionString(Me.ServerEstuder.Trim(), Me.DbEstuder.Trim())
				End If
			End Get
		End Property
		''' <summary>
		''' Three cases. A non-empty user gives SQL authentication. An empty user with a database
		''' name gives a trusted connection. An empty user with a blank database falls to the last
		''' branch.
		''' </summary>
		Public ReadOnly Property DbMinetraConnectionString As String
			Get
				If Not String.IsNullOrEmpty(Me.DbMinetraUser) Then
					Return GetConnectionString(Me.DbMinetraServer.Trim(), Me.DbMinetraUser.Trim(), Me.DbMinetraPassword.Trim(), Me.DbMinetraDataBase.Trim())
				ElseIf Not String.IsNullOrWhiteSpace(Me.DbMinetraDataBase) Then
					Return GetConnectionString(Me.DbMinetraServer.Trim(), Me.DbMinetraDataBase.Trim())
				Else
					' Here the user is empty and the database blank, so the result has empty UID,
					' PWD and INITIAL CATALOG, e.g. "data source=SRV;UID=;PWD=;INITIAL
					' CATALOG=;Connection Timeout=7200", rather than a trusted connection.
					Return GetConnectionString(Me.DbMinetraServer.Trim(), Me.DbMinetraUser.Trim(), Me.DbMinetraPassword.Trim(), Me.DbMinetraDataBase.Trim())

				End If
			End Get
		End Property

		''' <summary>
		''' Always uses the SQL-authentication form. An empty LicenseUsername still produces UID and
		''' PWD keywords.
		''' </summary>
		Public ReadOnly Property LicenseConnectionString As String
			Get
				Return GetConnectionString(Me.LicenseServer.Trim(), Me.LicenseUsername.Trim(), Me.LicensePassword.Trim(), Me.DbLicense.Trim())
			End Get
		End Property

		''' <summary>
		''' Resets every property to String.Empty but leaves ConfigFileName and the public
		''' CONN_STRING_ fields as they are.
		''' </summary>
		Private Sub Limpiar()
			Me.Server = String.Empty
			Me.Username = String.Empty
			Me.Password = String.Empty
			Me.DbSystem = String.Empty

			Me.ServerPassword = String.Empty
			Me.UsernamePassword = String.Empty
			Me.PasswordPassword = String.Empty
			Me.DbPass = String.Empty

			Me.ServerEstuder = String.Empty
			Me.UsernameEstuder = String.Empty
			Me.PasswordEstuder = String.Empty
			Me.DbEstuder = String.Empty

			Me.DbMinetraServer = String.Empty
			Me.DbMinetraUser = String.Empty
			Me.DbMinetraPassword = String.Empty
			Me.DbMinetraDataBase = String.Empty

			Me.LicenseServer = String.Empty
			Me.LicenseUsername = String.Empty
			Me.LicensePassword = String.Empty
			Me.DbLicense = String.Empty

			Me.LicenseCode = String.Empty
			Me.ProjectCode = String.Empty
			Me.ProjectName = String.Empty
			Me.LicenseObjectId = String.Empty
			Me.LicenseSerial = String.Empty


		End Sub

		''' <summary>
		''' Loads the file as plain XML, without the whole-file AES256 step that Read and Save use.
		''' A missing file gets the default schema saved as plain XML.
		''' </summary>
		Private Sub LoadXML()
			If File.Exists(Me.ConfigFileName) Then
				xmldoc.Load(Me.ConfigFileName)
				CargarDatos()
			Else
				LoadXMLSchema()
				xmldoc.Save(ConfigFileName)
			End If
		End Sub

		''' <summary>
		''' Writes the document as plain XML, unlike Save, which encrypts the whole text.
		''' </summary>
		Private Sub SaveXML()
			ActualizarValores()
			xmldoc.Save(ConfigFileName)
		End Sub
		''' <summary>
		''' There are two layers: the whole file goes through AES256, and each value attribute
		''' through CLS_Encryption.Encrypt. When the file is missing, the schema is built from the
		''' current properties, encrypted and written, but CargarDatos does not run, so the
		''' properties and CONN_STRING_ fields keep their previous values.
		''' </summary>
		Public Sub Read()

			Dim xmlString As String
			Dim encryptString As String


			If File.Exists(ConfigFileName) Then
				xmlString = File.ReadAllText(ConfigFileName)
				' Text that passes Funciones.IsBase64String is treated as the encrypted form and
				' decrypted in memory. Other text is taken as plain XML and encrypted back to
				' disk, while the plain text is still parsed below.
				If Funciones.IsBase64String(xmlString) Then
					xmlString = CLS_Encryption.AES256_Decrypt(xmlString)
				Else
					encryptString = CLS_Encryption.AES256_Encrypt(xmlString)
					File.WriteAllText(ConfigFileName, encryptString)
				End If

				' Malformed XML throws here, before CargarDatos changes any property.
				xmldoc.LoadXml(xmlString)
				CargarDatos()

			Else
				LoadXMLSchema()
				' InnerXml is the unformatted document text, and that text is what AES256_Encrypt
				' receives.
				Dim xmlconf As String = xmldoc.InnerXml
				xmlconf = CLS_Encryption.AES256_Encrypt(xmlconf)
				File.WriteAllText(ConfigFileName, xmlconf)
			End If
		End Sub

		''' <summary>
		''' Save needs a document from Read or LoadXMLSchema. SetValue skips elements that are
		''' absent, so a loaded file lacking an element (say DbMinetraServer) still lacks it after
		''' Save, and that property is not persisted.
		''' </summary>
		Public Sub Save()
			ActualizarValores()
			Dim xmlconf As String = xmldoc.InnerXml
			xmlconf = CLS_Encryption.AES256_Encrypt(xmlconf)
			File.WriteAllText(ConfigFileName, xmlconf)
		End Sub


		''' <summary>
		''' Replaces the in-memory document with a fresh ProCorp tree built from the current
		''' property values, each passed through EncryptString. System, Pass, Estuder, licence-code
		''' and Minetra values go under SystemDatabase. The four licence database values go under
		''' SystemDatabase001.
		''' </summary>
		Public Sub LoadXMLSchema()


			Dim xml As StringBuilder = New StringBuilder("<ProCorp>")

			'Config para conectar con sql
			xml.Append("<Config>")

			xml.Append("<SystemDatabase>")

			xml.AppendFormat("<Server value=""" & EncryptString(Me.Server) & """ />", "")
			xml.AppendFormat("<Username value=""" & EncryptString(Me.Username) & """ />", "")
			xml.AppendFormat("<Password value=""" & EncryptString(Me.Password) & """ />", "")
			xml.AppendFormat("<ServerPassword value=""" & EncryptString(Me.ServerPassword) & """ />", "")
			xml.AppendFormat("<UsernamePassword value=""" & EncryptString(Me.UsernamePassword) & """ />", "")
			xml.AppendFormat("<PasswordPassword value=""" & EncryptString(Me.PasswordPassword) & """ />", "")
			xml.AppendFormat("<ServerEstuder value=""" & EncryptString(Me.ServerEstuder) & """ />", "")
			xml.AppendFormat("<UsernameEstuder value=""" & EncryptString(Me.UsernameEstuder) & """ />", "")
			xml.AppendFormat("<PasswordEstuder value=""" & EncryptString(Me.PasswordEstuder) & """ />", "")
			' DbSystem is stored under the element name DbSQL. CargarDatos and ActualizarValores
			' use the same name, so all three must change together.
			xml.AppendFormat("<DbSQL value=""" & EncryptString(Me.DbSystem) & """ />", "")
			xml.AppendFormat("<DbPass value=""" & EncryptString(Me.DbPass) & """ />", "")
			xml.AppendFormat("<DbEstuder value=""" & EncryptString(Me.DbEstuder) & """ />", "")

			xml.AppendFormat("<LicenseCode value=""" & EncryptString(Me.LicenseCode) & """ />", "")
			xml.AppendFormat("<ProjectCode value=""" & EncryptString(Me.ProjectCode) & """ />", "")
			xml.AppendFormat("<ProjectName value=""" & EncryptString(Me.ProjectName) & """ />", "")
			xml.AppendFormat("<LicenseObjectId value=""" & EncryptString(Me.LicenseObjectId) & """ />", "")
			xml.AppendFormat("<LicenseSerial value=""" & EncryptString(Me.LicenseSerial) & """ />", "")

			xml.AppendFormat("<DbMinetraServer value=""" & EncryptString(Me.DbMinetraServer) & """ />", "")
			xml.AppendFormat("<DbMinetraUser value=""" & EncryptString(Me.DbMinetraUser) & """ />", "")
			xml.AppendFormat("<DbMinetraPassword value=""" & EncryptString(Me.DbMinetraPassword) & """ />", "")
			xml.AppendFormat("<DbMinetraDataBase value=""" & EncryptString(Me.DbMinetraDataBase) & """ />", "")

			xml.Append("</SystemDatabase>")

			xml.Append("<SystemDatabase001>")

			' These reuse the names Server, Username and Password from SystemDatabase; only the
			' parent path tells them apart in GetValue and SetValue.
			xml.AppendFormat("<Server value=""" & EncryptString(Me.LicenseServer) & """ />", "")
			xml.AppendFormat("<Username value=""" & EncryptString(Me.LicenseUsername) & """ />", "")
			xml.AppendFormat("<Password value=""" & EncryptString(Me.LicensePassword) & """ />", "")
			xml.AppendFormat("<DbLicense value=""" & EncryptString(Me.DbLicense) & """ />", "")

			xml.Append("</SystemDatabase001>")
			xml.Append("</Config>")

			xml.Append("</ProCorp>")

			' LoadXml discards whatever the document held before.
			xmldoc.LoadXml(xml.ToString())


		End Sub


		''' <summary>
		''' Joins ClavePadre and Key into an absolute XPath, e.g. "/ProCorp/Config/SystemDatabase"
		''' and "Server" give "/ProCorp/Config/SystemDatabase/Server". It returns the value
		''' attribute still encrypted, and returns defaultValue only when no element matches. A
		''' matching element without a value attribute makes Attributes("value") Nothing, so
		''' InnerText throws.
		''' </summary>
		Private Function GetValue(ByVal ClavePadre As String, ByVal Key As String, defaultValue As String) As String

			Dim Node As XmlNode

			Node = xmldoc.SelectSingleNode(ClavePadre & "/" & Key)
			If Not Node Is Nothing Then
				Return Node.Attributes("value").InnerText
			End If

			Return defaultValue
		End Function

		''' <summary>
		'''  Funcion que actualiza un valor del xmldoc
		''' </summary>
		Private Sub SetValue(ClavePadre As String, ByVal Key As String, ByVal _value As String)

			Dim Node As XmlNode
			' A missing element is skipped silently; this helper never creates nodes.
			Node = xmldoc.SelectSingleNode(ClavePadre & "/" & Key)
			If Not Node Is Nothing Then
				Node.Attributes("value").InnerText = _value
			End If

		End Sub


		''' <summary>
		''' Delegates to CLS_Reflection.CopyPropertyValues with this instance and returns its
		''' result.
		''' </summary>
		Public Function Copy() As CLS_ConfigCorp
			Return CLS_Reflection.CopyPropertyValues(Me)
		End Function

		''' <summary>
		''' Writes the encrypted form of each property into the element that matches it. Element
		''' names and parent paths must match LoadXMLSchema and CargarDatos.
		''' </summary>
		Private Sub ActualizarValores()
			'Config SQL
			SetValue("/ProCorp/Config/SystemDatabase", "Server", EncryptString(Me.Server))
			SetValue("/ProCorp/Config/SystemDatabase", "Username", EncryptString(Me.Username))
			SetValue("/ProCorp/Config/SystemDatabase", "Password", EncryptString(Me.Password))
			SetValue("/ProCorp/Config/SystemDatabase", "DbSQL", EncryptString(Me.DbSystem))
			SetValue("/ProCorp/Config/SystemDatabase", "ServerPassword", EncryptString(Me.ServerPassword))
			SetValue("/ProCorp/Config/SystemDatabase", "UsernamePassword", EncryptString(Me.UsernamePassword))
			SetValue("/ProCorp/Config/SystemDatabase", "PasswordPassword", EncryptString(Me.PasswordPassword))
			SetValue("/ProCorp/Config/SystemDatabase", "DbPass", EncryptString(Me.DbPass))
			SetValue("/ProCorp/Config/SystemDatabase", "ServerEstuder", EncryptString(Me.ServerEstuder))
			SetValue("/ProCorp/Config/SystemDatabase", "UsernameEstuder", EncryptString(Me.UsernameEstuder))
			SetValue("/ProCorp/Config/SystemDatabase", "PasswordEstuder", EncryptString(Me.PasswordEstuder))
			SetValue("/ProCorp/Config/SystemDatabase", "DbEstuder", EncryptString(Me.DbEstuder))

			SetValue("/ProCorp/Config/SystemDatabase", "DbMinetraServer", EncryptString(Me.DbMinetraServer))
			SetValue("/ProCorp/Config/SystemDatabase", "DbMinetraUser", EncryptString(Me.DbMinetraUser))
			SetValue("/ProCorp/Config/SystemDatabase", "DbMinetraPassword", EncryptString(Me.DbMinetraPassword))
			SetValue("/ProCorp/Config/SystemDatabase", "DbMinetraDataBase", EncryptString(Me.DbMinetraDataBase))

			SetValue("/ProCorp/Config/SystemDatabase", "LicenseCode", EncryptString(Me.LicenseCode))
			SetValue("/ProCorp/Config/SystemDatabase", "ProjectCode", EncryptString(Me.ProjectCode))
			SetValue("/ProCorp/Config/SystemDatabase", "ProjectName", EncryptString(Me.ProjectName))
			SetValue("/ProCorp/Config/SystemDatabase", "LicenseObjectId", EncryptString(Me.LicenseObjectId))
			SetValue("/ProCorp/Config/SystemDatabase", "LicenseSerial", EncryptString(Me.LicenseSerial))

			SetValue("/ProCorp/Config/SystemDatabase001", "Server", EncryptString(Me.LicenseServer))
			SetValue("/ProCorp/Config/SystemDatabase001", "Username", EncryptString(Me.LicenseUsername))
			SetValue("/ProCorp/Config/SystemDatabase001", "Password", EncryptString(Me.LicensePassword))
			SetValue("/ProCorp/Config/SystemDatabase001", "DbLicense", EncryptString(Me.DbLicense))


		End Sub
		''' <summary>
		''' Reads each element through GetValue, decrypts it and assigns the matching property. A
		''' missing element or a value that fails to decrypt ends as String.Empty through
		''' DecryptString. The CONN_STRING_ assignments come last because the ConnectionString
		''' properties read the properties just loaded; the licence connection is not copied into a
		''' field here.
		''' </summary>
		Private Sub CargarDatos()

			Dim valor As String

			valor = GetValue("/ProCorp/Config/SystemDatabase", "Server", String.Empty)
			valor = DecryptString(valor)
			Me.Server = valor

			valor = GetValue("/ProCorp/Config/SystemDatabase", "Username", String.Empty)
			valor = DecryptString(valor)
			Me.Username = valor

			valor = GetValue("/ProCorp/Config/SystemDatabase", "Password", String.Empty)
			valor = DecryptString(valor)
			Me.Password = valor

			valor = GetValue("/ProCorp/Config/SystemDatabase", "DbSQL", String.Empty)
			valor = DecryptString(valor)
			Me.DbSystem = valor

			valor = GetValue("/ProCorp/Config/SystemDatabase", "ServerPassword", String.Empty)
			valor = DecryptString(valor)
			Me.ServerPassword = valor

			valor = GetValue("/ProCorp/Config/SystemDatabase", "UsernamePassword", String.Empty)
			valor = DecryptString(valor)
			Me.UsernamePassword = valor

			valor = GetValue("/ProCorp/Config/SystemDatabase", "PasswordPassword", String.Empty)
			valor = DecryptString(valor)
			Me.PasswordPassword = valor

			valor = GetValue("/ProCorp/Config/SystemDatabase", "DbPass", String.Empty)
			valor = DecryptString(valor)
			Me.DbPass = valor

			valor = GetValue("/ProCorp/Config/SystemDatabase", "ServerEstuder", String.Empty)
			valor = DecryptString(valor)
			Me.ServerEstuder = valor

			valor = GetValue("/ProCorp/Config/SystemDatabase", "UsernameEstuder", String.Empty)
			valor = DecryptString(valor)
			Me.UsernameEstuder = valor

			valor = GetValue("/ProCorp/Config/SystemDatabase", "PasswordEstuder", String.Empty)
			valor = DecryptString(valor)
			Me.PasswordEstuder = valor

			valor = GetValue("/ProCorp/Config/SystemDatabase", "DbEstuder", String.Empty)
			valor = DecryptString(valor)
			Me.DbEstuder = valor


			valor = GetValue("/ProCorp/Config/SystemDatabase", "LicenseCode", String.Empty)
			valor = DecryptString(valor)
			Me.LicenseCode = valor

			valor = GetValue("/ProCorp/Config/SystemDatabase", "ProjectCode", String.Empty)
			valor = DecryptString(valor)
			Me.ProjectCode = valor

			valor = GetValue("/ProCorp/Config/SystemDatabase", "ProjectName", String.Empty)
			valor = DecryptString(valor)
			Me.ProjectName = valor

			valor = GetValue("/ProCorp/Config/SystemDatabase", "LicenseObjectId", String.Empty)
			valor = DecryptString(valor)
			Me.LicenseObjectId = valor

			valor = GetValue("/ProCorp/Config/SystemDatabase", "LicenseSerial", String.Empty)
			valor = DecryptString(valor)
			Me.LicenseSerial = valor


			valor = GetValue("/ProCorp/Config/SystemDatabase", "DbMinetraServer", String.Empty)
			valor = DecryptString(valor)
			Me.DbMinetraServer = valor

			valor = GetValue("/ProCorp/Config/SystemDatabase", "DbMinetraUser", String.Empty)
			valor = DecryptString(valor)
			Me.DbMinetraUser = valor

			valor = GetValue("/ProCorp/Config/SystemDatabase", "DbMinetraPassword", String.Empty)
			valor = DecryptString(valor)
			Me.DbMinetraPassword = valor

			valor = GetValue("/ProCorp/Config/SystemDatabase", "DbMinetraDataBase", String.Empty)
			valor = DecryptString(valor)
			Me.DbMinetraDataBase = valor

			valor = GetValue("/ProCorp/Config/SystemDatabase001", "Server", String.Empty)
			valor = DecryptString(valor)
			Me.LicenseServer = valor

			valor = GetValue("/ProCorp/Config/SystemDatabase001", "Username", String.Empty)
			valor = DecryptString(valor)
			Me.LicenseUsername = valor

			valor = GetValue("/ProCorp/Config/SystemDatabase001", "Password", String.Empty)
			valor = DecryptString(valor)
			Me.LicensePassword = valor

			valor = GetValue("/ProCorp/Config/SystemDatabase001", "DbLicense", String.Empty)
			valor = DecryptString(valor)
			Me.DbLicense = valor

			'Se asignan las cadenas de conexión
			Me.CONN_STRING_SIST = SystemConnectionString
			Me.CONN_STRING_PASS = PassConnectionString
			Me.CONN_STRING_BOOK = EstuderConnectionString
			Me.CONN_STRING_MINETRA = DbMinetraConnectionString

		End Sub

		''' <summary>
		''' Per-value encryption through CLS_Encryption.Encrypt, separate from the whole-file
		''' AES256_Encrypt used by Read and Save.
		''' </summary>
		Private Function EncryptString(ByVal plainText As String) As String
			Return CLS_Encryption.Encrypt(plainText)
		End Function

		''' <summary>
		''' Any exception from CLS_Encryption.Decrypt becomes String.Empty, so a value that cannot
		''' be decrypted reads as an empty setting instead of stopping Read.
		''' </summary>
		Private Function DecryptString(ByVal cipherText As String) As String

			Dim result As String
			Try
				result = CLS_Encryption.Decrypt(cipherText)
			Catch
				result = String.Empty
			End Try
			Return result
		End Function


		Private Shared Function GetConnectionString(ByVal Server As String, ByVal Username As String, ByVal Password As String, ByVal DB As String)
			' Placeholders follow the parameter order: server, user, password, database.
			Return String.Format("data source={0};UID={1};PWD={2};INITIAL CATALOG={3};Connection Timeout=7200", Server, Username, Password, DB)
		End Function


		Private Shared Function GetConnectionString(ByVal Server As String, ByVal DB As String)
			' The placeholders are swapped relative to the parameter order: {1} is Server and {0}
			' is DB. So GetConnectionString("SRV", "Main") gives "data
			' source=SRV;Trusted_Connection=True;Initial Catalog=Main".
			Return String.Format("data source={1};Trusted_Connection=True;Initial Catalog={0}", DB, Server)
		End Function


		''' <summary>
		''' The checks run in the order System, Pass, Estuder and stop at the first failure. This
		''' never returns False: it returns True or throws with the wrapped message. The Minetra and
		''' licence databases are not checked here.
		''' </summary>
		Public Function VerifyConnectionToDatabases() As Boolean

			Try

				'Se verifica la conexión a la Base de datos
				If Not SqlHelper.VerifyDatabaseConnection(Me.SystemConnectionString) Then
					Throw New Exception("Error de conexión al servidor DBSystem. Verifique la configuración")
				End If

				'Se verifica la conexión a la Base de datos
				If Not SqlHelper.VerifyDatabaseConnection(Me.PassConnectionString) Then
					Throw New Exception("Error de conexión al servidor Passgen. Verifique la configuración")
				End If

				'Se verifica la conexión a la Base de datos
				If Not SqlHelper.VerifyDatabaseConnection(Me.EstuderConnectionString) Then
					Throw New Exception("Error de conexión al servidor Estuder. Verifique la configuración")
				End If

				Return True

			Catch ex As Exception

				' This also catches exceptions raised inside SqlHelper. The message is printed to
				' the console and thrown again as a new Exception carrying only the text, e.g. the
				' prefix followed by "Error de conexión al servidor Passgen. Verifique la
				' configuración".
				Dim msg As String = String.Format("Se produjo un error al leer la información de las bases de datos: {0}", ex.Message)
				Console.WriteLine(msg)
				Throw New Exception(msg)

			End Try

		End Function


		Public Function VerifyExistDbMinetra() As Boolean
			' Passes a timeout of 30 to SqlHelper unchanged.
			Return VerifyExistDbMinetra(30)
		End Function
		Public Function VerifyExistDbMinetra(ByVal TimeOut As Integer) As Boolean

			' Returns SqlHelper's result directly, so a failed check gives False, not an exception
			' as in VerifyConnectionToDatabases. The string comes from the current properties,
			' including the blank-database case of DbMinetraConnectionString.
			Return SqlHelper.VerifyDatabaseConnection(Me.DbMinetraConnectionString, TimeOut)

		End Function

	End Class

End Namespace
