Imports System.Security.Cryptography
Imports System.Text
Imports LORVAVEX.EVRERA.BusinessLayer

''' <summary>
''' Each test runs CLS_ActiveDirectory against a directory kept in an XML file. xUnit makes a new
''' instance for every Fact, so the constructor rewrites that file and its environment variable
''' before each test.
''' </summary>
Public Class ActiveDirectoryTests

    ''' <summary>
    ''' Shared, so the guid written into the file and the one the assertions compare against are the
    ''' same value. The lookup by Guid also uses it.
    ''' </summary>
    Private Shared ReadOnly AnaGuid As New Guid("6f1c2a4e-3b5d-4c7e-9f10-2a3b4c5d6e7f")

    ''' <summary>
    ''' Returns the SHA-256 of the UTF-8 bytes as 64 upper-case hex digits. BitConverter joins the
    ''' byte pairs with dashes, which Replace removes; this is the form the directory file keeps in
    ''' passwordSha256.
    ''' </summary>
    Private Shared Function Sha(text As String) As String
        Using h = SHA256.Create()
            Return BitConverter.ToString(h.ComputeHash(Encoding.UTF8.GetBytes(text))).Replace("-", "")
        End Using
    End Function

    ' The account store's file (AccountManagement stand-in), named by its setting.
    Public Sub New()
        ' If with two operands takes the setting whenever it is not Nothing. An empty setting
        ' therefore still wins, and Path.Combine then yields a bare file name in the current
        ' folder.
        Dim file = Path.Combine(If(Environment.GetEnvironmentVariable("LORVAVEX_TEST_WORK"), Path.GetTempPath()), "ad-directory.xml")
        ' The elements carry different amounts of data. The first user has every attribute, the
        ' second lacks enabled and the dates, and a computer shares their domain. A second domain
        ' holds one user with no password digest. Their order here is the order GetAllUsers
        ' returns.
        Dim directory =
            <directory>
                <domain name="lorvavex.test">
                    <user samAccountName="ana" passwordSha256=<%= Sha("Clave-1") %> guid=<%= AnaGuid %> name="Ana Ruiz"
                        givenName="Ana" surname="Ruiz" displayName="Ana Ruiz (Contabilidad)" description="Contabilidad"
                        enabled="true" lastLogon="2024-05-01T08:00:00" userPrincipalName="ana@lorvavex.test"
                        whenCreated="2020-01-02T03:04:05" whenChanged="2024-05-01T08:00:00"/>
                    <user samAccountName="beto" passwordSha256=<%= Sha("Clave-2") %> guid="0b7e4c1a-2d3f-4a5b-8c9d-0e1f2a3b4c5d" name="Beto"/>
                    <computer samAccountName="PC01$" guid="9a8b7c6d-5e4f-4a3b-2c1d-0e9f8a7b6c5d" name="PC01"/>
                </domain>
                <domain name="sucursal.test">
                    <user samAccountName="carla" guid="1c2d3e4f-5a6b-4c7d-8e9f-0a1b2c3d4e5f" name="Carla" enabled="true"/>
                </domain>
            </directory>
        directory.Save(file)
        ' Set only after the file is saved, so the library reads a complete directory; the
        ' variable is process-wide.
        Environment.SetEnvironmentVariable("LORVAVEX_AD_DIRECTORY", file)
    End Sub

    <Fact>
    Public Sub ValidateCredentialsAcceptsOnlyTheRightPassword()
        ' The password check is case-sensitive: the second call differs only in one letter's case
        ' and fails. An unknown account gives False rather than an exception.
        Assert.True(CLS_ActiveDirectory.ValidateCredentials("lorvavex.test", "ana", "Clave-1"))
        Assert.False(CLS_ActiveDirectory.ValidateCredentials("lorvavex.test", "ana", "clave-1"))
        Assert.False(CLS_ActiveDirectory.ValidateCredentials("lorvavex.test", "nadie", "Clave-1"))
        ' The context is made outside the Try: a domain that cannot be reached throws.
        Assert.ThrowsAny(Of Exception)(Function() CLS_ActiveDirectory.ValidateCredentials("otro.test", "ana", "Clave-1"))
    End Sub

    <Fact>
    Public Sub GetUserInfoFindsByNameAndByGuid()
        ' The account is asked for in upper case and still found, so the name match ignores case.
        ' The two arguments before it are the credentials used to read the directory.
        Dim ana = CLS_ActiveDirectory.GetUserInfo("lorvavex.test", "ana", "Clave-1", "ANA")
        Assert.Equal(AnaGuid, ana.Guid)
        Assert.True(ana.Enabled)
        Assert.Equal("Ana Ruiz (Contabilidad)", ana.DisplayName)
        Assert.Equal("ana@lorvavex.test", ana.UserPrincipalName)
        ' The expected value is built as Date? so it compares as the same nullable type as
        ' LastLogon.
        Assert.Equal(New Date?(New Date(2024, 5, 1, 8, 0, 0)), ana.LastLogon)
        Assert.Equal(New Date?(New Date(2020, 1, 2, 3, 4, 5)), ana.WhenCreated)
        Assert.Equal(New Date?(New Date(2024, 5, 1, 8, 0, 0)), ana.WhenChanged)
        Assert.Equal("ana", CLS_ActiveDirectory.GetUserInfo("lorvavex.test", "ana", "Clave-1", AnaGuid).SamAccountName)

        ' Unknown state counts as disabled; missing dates stay unset.
        Dim beto = CLS_ActiveDirectory.GetUserInfo("lorvavex.test", "ana", "Clave-1", "beto")
        Assert.False(beto.Enabled)
        Assert.Null(beto.LastLogon)
        Assert.Null(beto.WhenCreated)
        ' No match, and accounts whose structural class is not "user", give Nothing.
        Assert.Null(CLS_ActiveDirectory.GetUserInfo("lorvavex.test", "ana", "Clave-1", "nadie"))
        ' This name exists, but as a computer element, not a user element.
        Assert.Null(CLS_ActiveDirectory.GetUserInfo("lorvavex.test", "ana", "Clave-1", "PC01$"))
        Assert.Null(CLS_ActiveDirectory.GetUserInfo("lorvavex.test", "ana", "Clave-1", Guid.NewGuid()))
        ' Wrong reading credentials throw here, whereas ValidateCredentials answers a wrong
        ' password with False.
        Assert.ThrowsAny(Of Exception)(Function() CLS_ActiveDirectory.GetUserInfo("lorvavex.test", "ana", "mala", "beto"))
    End Sub

    <Fact>
    Public Sub GetAllUsersListsEveryAccountOfTheDomain()
        Dim all = CLS_ActiveDirectory.GetAllUsers("lorvavex.test", "ana", "Clave-1")
        ' The computer account comes back as Nothing.
        Assert.Equal({"ana", "beto", Nothing}, all.Select(Function(u) u?.SamAccountName).ToArray())
        ' Even with empty credentials the list has three entries: the two users plus the Nothing
        ' left for the computer.
        Assert.Equal(3, CLS_ActiveDirectory.GetAllUsers("lorvavex.test", "", "").Count)

        ' The first result belongs to the domain listed first, so results follow the order of the
        ' domains given. The count of 4 is that domain's one user plus the three entries of the
        ' other.
        Dim both = CLS_ActiveDirectory.GetUsersFromDomains(New List(Of String) From {"sucursal.test", "lorvavex.test"})
        Assert.Equal("carla", both(0).SamAccountName)
        Assert.Equal(4, both.Count)
        ' One unreachable domain fails the whole call.
        Assert.Throws(Of AggregateException)(Function() CLS_ActiveDirectory.GetUsersFromDomains(New List(Of String) From {"lorvavex.test", "otro.test"}))
    End Sub

    <Fact>
    Public Sub CheckDomainAvailabilityKeepsTheErrorOfEachDomain()
        ' Mono's DirectoryContext and Domain throw NotImplementedException, so no domain is available here.
        Dim result = CLS_ActiveDirectory.CheckDomainAvailability(New List(Of String) From {"lorvavex.test", "otro.test"})
        Assert.Equal({"lorvavex.test", "otro.test"}, result.Select(Function(d) d.domainName).ToArray())
        Assert.All(result, Sub(d)
                               Assert.False(d.available)
                               Assert.NotEmpty(d.errorMessage)
                           End Sub)
    End Sub

    <Fact>
    Public Sub CheckConnectionBindsToTheLdapServer()
        Dim server = Environment.GetEnvironmentVariable("LORVAVEX_LDAP_SERVER")
        Dim user = Environment.GetEnvironmentVariable("LORVAVEX_LDAP_USER")
        Dim password = Environment.GetEnvironmentVariable("LORVAVEX_LDAP_PASSWORD")
        ' Mono's LDAP client now and then throws NullReferenceException while the searcher
        ' disconnects after a successful search (a race with its reader thread); that answer is
        ' asked once more.
        Dim check = Function(u As String, p As String)
                        ' CheckConnection reports its outcome as a string, "SUCCESS" or an error
                        ' text, instead of throwing.
                        Dim answer = CLS_ActiveDirectory.CheckConnection(server, u, p)
                        ' The retry case is recognised by comparing with the message of a fresh
                        ' NullReferenceException, the runtime's default text. Only one retry is
                        ' made, and its answer is returned as it is.
                        Return If(answer = New NullReferenceException().Message, CLS_ActiveDirectory.CheckConnection(server, u, p), answer)
                    End Function
        Assert.Equal("SUCCESS", check(user, password))
        ' Empty user and password are also accepted by the server used here.
        Assert.Equal("SUCCESS", check("", ""))
        Assert.NotEqual("SUCCESS", check(user, "mala"))

        ' Binding to port 0 makes the system pick a free port. Stopping the listener leaves
        ' nothing listening there, so a connection to it is refused.
        Dim idle As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        idle.Start()
        Dim closedPort = CType(idle.LocalEndpoint, Net.IPEndPoint).Port
        idle.Stop()
        Dim unreachable = CLS_ActiveDirectory.CheckConnection($"127.0.0.1:{closedPort}", user, password)
        Assert.NotEqual("SUCCESS", unreachable)
        ' A failed connection still yields a message, never an empty string.
        Assert.NotEmpty(unreachable)
    End Sub

End Class
