' Stands in for System.DirectoryServices.AccountManagement (Active Directory's account store), which
' Mono does not have. Only the members CLS_ActiveDirectory calls are here. The directory is an XML
' file named by the setting (environment variable) LORVAVEX_AD_DIRECTORY:
'   <directory>
'     <domain name="lorvavex.test">
'       <user samAccountName="ana" passwordSha256="(hex SHA-256 of the UTF-8 password)"
'             guid="..." name="..." givenName="..." surname="..." displayName="..." description="..."
'             enabled="true" lastLogon="2024-05-01T08:00:00" userPrincipalName="ana@lorvavex.test"
'             whenCreated="..." whenChanged="..." />
'       <computer samAccountName="PC01$" ... />
'     </domain>
'   </directory>
' Each entry's element name is its structural object class; as in Active Directory, computer
' accounts are users too and come back from user searches.
Imports System.DirectoryServices
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text

Namespace System.DirectoryServices.AccountManagement

    Public Enum ContextType
        Domain = 1
    End Enum

    Public Enum IdentityType
        SamAccountName = 0
        Guid = 5
    End Enum

    Public Class PrincipalContext
        Implements IDisposable

        Public Const DirectorySetting As String = "LORVAVEX_AD_DIRECTORY"

        Friend ReadOnly Entries As List(Of XElement)

        Public Sub New(contextType As ContextType)
            Me.New(contextType, Nothing, Nothing, Nothing)
        End Sub

        Public Sub New(contextType As ContextType, name As String)
            Me.New(contextType, name, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Opens the domain called name (the file's first domain when name is empty). Given
        ''' credentials must be those of an enabled account of that domain.
        ''' </summary>
        Public Sub New(contextType As ContextType, name As String, userName As String, password As String)
            Dim path As String = Environment.GetEnvironmentVariable(DirectorySetting)
            If String.IsNullOrEmpty(path) OrElse Not IO.File.Exists(path) Then
                Throw New InvalidOperationException(String.Format("The directory file named by {0} was not found.", DirectorySetting))
            End If
            Dim domain As XElement = XDocument.Load(path).Root.Elements("domain").FirstOrDefault(
                Function(d) String.IsNullOrEmpty(name) OrElse String.Equals(CStr(d.Attribute("name")), name, StringComparison.OrdinalIgnoreCase))
            If domain Is Nothing Then Throw New InvalidOperationException(String.Format("The server could not be contacted: {0}", name))
            Entries = domain.Elements().ToList()
            If Not String.IsNullOrEmpty(userName) AndAlso Not ValidateCredentials(userName, password) Then
                Throw New UnauthorizedAccessException("The user name or password is incorrect.")
            End If
        End Sub

        ''' <summary>
        ''' True when the account exists, is enabled and the password's SHA-256 is the one stored.
        ''' </summary>
        Public Function ValidateCredentials(userName As String, password As String) As Boolean
            Dim entry As XElement = Find(IdentityType.SamAccountName, userName)
            If entry Is Nothing OrElse password Is Nothing OrElse Not CType(entry.Attribute("enabled"), Boolean?).GetValueOrDefault() Then Return False
            Using sha As SHA256 = SHA256.Create()
                Dim hash As String = BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(password))).Replace("-", "")
                Return String.Equals(hash, CStr(entry.Attribute("passwordSha256")), StringComparison.OrdinalIgnoreCase)
            End Using
        End Function

        Friend Function Find(kind As IdentityType, identityValue As String) As XElement
            If kind = IdentityType.Guid Then
                Dim wanted As Guid
                If Not Guid.TryParse(identityValue, wanted) Then Return Nothing
                Return Entries.FirstOrDefault(Function(e) Nullable.Equals(CType(e.Attribute("guid"), Guid?), wanted))
            End If
            Return Entries.FirstOrDefault(Function(e) String.Equals(CStr(e.Attribute("samAccountName")), identityValue, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class UserPrincipal
        Implements IDisposable

        Friend ReadOnly Context As PrincipalContext
        Private ReadOnly Entry As XElement

        ''' <summary>A query filter with no values set: it matches every user of the context.</summary>
        Public Sub New(context As PrincipalContext)
            If context Is Nothing Then Throw New ArgumentNullException(NameOf(context))
            Me.Context = context
        End Sub

        Friend Sub New(context As PrincipalContext, entry As XElement)
            Me.New(context)
            Me.Entry = entry
        End Sub

        ''' <summary>The account with that name or Guid, or Nothing.</summary>
        Public Shared Function FindByIdentity(context As PrincipalContext, kind As IdentityType, identityValue As String) As UserPrincipal
            Dim found As XElement = context.Find(kind, identityValue)
            Return If(found Is Nothing, Nothing, New UserPrincipal(context, found))
        End Function

        ''' <summary>The account of the user this process runs as, in the default domain.</summary>
        Public Shared ReadOnly Property Current As UserPrincipal
            Get
                Return FindByIdentity(New PrincipalContext(ContextType.Domain), IdentityType.SamAccountName, Environment.UserName)
            End Get
        End Property

        Private Function Value(name As String) As XAttribute
            Return If(Entry Is Nothing, Nothing, Entry.Attribute(name))
        End Function

        Public ReadOnly Property StructuralObjectClass As String
            Get
                Return If(Entry Is Nothing, Nothing, Entry.Name.LocalName)
            End Get
        End Property

        Public ReadOnly Property Enabled As Boolean?
            Get
                Return CType(Value("enabled"), Boolean?)
            End Get
        End Property

        Public ReadOnly Property Guid As Guid?
            Get
                Return CType(Value("guid"), Guid?)
            End Get
        End Property

        Public ReadOnly Property SamAccountName As String
            Get
                Return CStr(Value("samAccountName"))
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return CStr(Value("name"))
            End Get
        End Property

        Public ReadOnly Property GivenName As String
            Get
                Return CStr(Value("givenName"))
            End Get
        End Property

        Public ReadOnly Property Surname As String
            Get
                Return CStr(Value("surname"))
            End Get
        End Property

        Public ReadOnly Property DisplayName As String
            Get
                Return CStr(Value("displayName"))
            End Get
        End Property

        Public ReadOnly Property Description As String
            Get
                Return CStr(Value("description"))
            End Get
        End Property

        Public ReadOnly Property LastLogon As Date?
            Get
                Return CType(Value("lastLogon"), Date?)
            End Get
        End Property

        Public ReadOnly Property UserPrincipalName As String
            Get
                Return CStr(Value("userPrincipalName"))
            End Get
        End Property

        ''' <summary>
        ''' A DirectoryEntry holding the account's whenCreated and whenChanged. Mono's DirectoryEntry
        ''' reads its properties from an LDAP server on first use unless it is marked as an entry not
        ''' yet stored (its internal Nflag); so marked, its property cache holds the file's dates.
        ''' </summary>
        Public Function GetUnderlyingObject() As Object
            Dim de As New DirectoryEntry()
            Dim notStored As PropertyInfo = GetType(DirectoryEntry).GetProperty("Nflag", BindingFlags.NonPublic Or BindingFlags.Instance)
            If notStored IsNot Nothing Then notStored.SetValue(de, True)
            For Each dateName As String In {"whenCreated", "whenChanged"}
                Dim d As Date? = CType(Value(dateName), Date?)
                If d.HasValue Then de.Properties(dateName).Add(d.Value)
            Next
            Return de
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class PrincipalSearcher
        Implements IDisposable

        Private ReadOnly QueryFilter As UserPrincipal

        Public Sub New(queryFilter As UserPrincipal)
            Me.QueryFilter = queryFilter
        End Sub

        ''' <summary>Every account of the filter's context, in the file's order.</summary>
        Public Function FindAll() As IEnumerable(Of UserPrincipal)
            Dim context As PrincipalContext = QueryFilter.Context
            Return context.Entries.Select(Function(e) New UserPrincipal(context, e)).ToList()
        End Function

        Public Function FindOne() As UserPrincipal
            Return FindAll().FirstOrDefault()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
