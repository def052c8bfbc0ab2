' Wraps System.DirectoryServices and AccountManagement to test credentials and LDAP connectivity,
' to read user accounts into CLS_ADUser_Info objects, and to list and probe the domains of the
' current forest. Each single-user lookup ends in GetPrincipalUserInfo, which copies principal
' fields and reads creation and change dates from the underlying DirectoryEntry. Bulk lookups pass
' through GetPrincipalUsersInfo(PrincipalContext), which applies that mapping to every search
' result. Multi-domain retrieval starts one task per domain and merges the lists after all tasks
' finish. Each call creates and disposes its own contexts, so calls share no state.
Imports System.DirectoryServices
Imports System.DirectoryServices.AccountManagement
Imports System.DirectoryServices.ActiveDirectory
Imports LORVAVEX.EVRERA.EntityObjects

Namespace BusinessLayer
    Public Class CLS_ActiveDirectory

#Region "VALIDATIONS"

        ''' <summary>
        ''' Validates the credentials of an server
        ''' </summary>
        ''' <param name="ServerName"></param>
        ''' <param name="UserName"></param>
        ''' <param name="Password"></param>
        ''' <returns></returns>
        Public Shared Function ValidateCredentials(
                ServerName As String,
                UserName As String,
                Password As String
            ) As Boolean

            ' The context is built before the Try, so an exception from the constructor reaches
            ' the caller; only failures inside ValidateCredentials become False.
            Dim pc As New PrincipalContext(ContextType.Domain, ServerName)

            Try
                Return pc.ValidateCredentials(UserName, Password)
            Catch
                Return False
            Finally
                ' Finally disposes the context on both the True/False path and the exception path.
                pc.Dispose()
            End Try

        End Function

        ''' <summary>
        ''' Gets if directory entry has been found
        ''' </summary>
        ''' <param name="de"></param>
        ''' <returns></returns>
        Private Shared Function FindDirectoryEntry(
                    de As DirectoryEntry
            ) As String

            ' Returns the literal "SUCCESS" whenever FindOne completes, even with no match,
            ' because its result is ignored. Otherwise it returns the exception message, so
            ' callers compare the string against "SUCCESS".
            Try
                Using search As New DirectorySearcher(de)

                    search.FindOne()

                    Return "SUCCESS"

                End Using
            Catch ex As Exception
                Return ex.Message
            End Try

        End Function

        ''' <summary>
        ''' Checks the connection to a server
        ''' </summary>
        ''' <param name="ServerName"></param>
        ''' <param name="UserName"></param>
        ''' <param name="Password"></param>
        ''' <returns></returns>
        Public Shared Function CheckConnection(
                ServerName As String,
                UserName As String,
                Password As String
            ) As String

            ' A null or empty user name binds with the credentials of the running process, and
            ' Password is then ignored. Otherwise the given user name and password are used.
            If String.IsNullOrEmpty(UserName) Then

                Using de As New DirectoryEntry(String.Format("LDAP://{0}", ServerName))

                    Return FindDirectoryEntry(de)

                End Using

            Else

                Using de As New DirectoryEntry(String.Format("LDAP://{0}", ServerName), UserName, Password)

                    Return FindDirectoryEntry(de)

                End Using

            End If

        End Function

#End Region

#Region "ONE PRINCIPAL USER"

        Sub New()

        End Sub

        ''' <summary>
        ''' Gets the current user info
        ''' </summary>
        ''' <returns></returns>
        Public Shared Function GetCurrentUser() As CLS_ADUser_Info

            Using PcPrincipal As New PrincipalContext(ContextType.Domain)

                ' UserPrincipal.Current resolves the account the code is running as.
                Return GetPrincipalUserInfo(UserPrincipal.Current)

            End Using

        End Function

        ''' <summary>
        ''' Gets the user info
        ''' </summary>
        ''' <param name="ServerName"></param>
        ''' <param name="UserName"></param>
        ''' <param name="Password"></param>
        ''' <param name="UserToSearch"></param>
        ''' <returns></returns>
        Public Shared Function GetUserInfo(
                ServerName As String,
                UserName As String,
                Password As String,
                UserToSearch As String
            ) As CLS_ADUser_Info

            Using PcPrincipal As New PrincipalContext(ContextType.Domain, ServerName, UserName, Password)

                ' The lookup is by sAMAccountName. When no account matches, FoundUser is Nothing,
                ' and GetPrincipalUserInfo turns that into a Nothing result.
                Using FoundUser As UserPrincipal = UserPrincipal.FindByIdentity(PcPrincipal, IdentityType.SamAccountName, UserToSearch)

                    Return GetPrincipalUserInfo(FoundUser)

                End Using

            End Using

        End Function

        ''' <summary>
        ''' Gets the user info
        ''' </summary>
        ''' <param name="ServerName"></param>
        ''' <param name="UserName"></param>
        ''' <param name="Password"></param>
        ''' <param name="GuidToSearch"></param>
        ''' <returns></returns>
        Public Shared Function GetUserInfo(
                ServerName As String,
                UserName As String,
                Password As String,
                GuidToSearch As Guid
            ) As CLS_ADUser_Info

            Using PcPrincipal As New PrincipalContext(ContextType.Domain, ServerName, UserName, Password)

                ' The Guid is passed as its default string form, which FindByIdentity parses for
                ' IdentityType.Guid.
                Using FoundUser As UserPrincipal = UserPrincipal.FindByIdentity(PcPrincipal, IdentityType.Guid, GuidToSearch.ToString)

                    Return GetPrincipalUserInfo(FoundUser)

                End Using

            End Using

        End Function

        ''' <summary>
        ''' Gets the user info
        ''' </summary>
        ''' <param name="UserToSearch"></param>
        ''' <returns></returns>
        Public Shared Function GetUserInfo(
                UserToSearch As String
            ) As CLS_ADUser_Info

            ' Without a server or credentials, the context targets the domain of the current user
            ' or machine.
            Using PcPrincipal As New PrincipalContext(ContextType.Domain)

                Using FoundUser As UserPrincipal = UserPrincipal.FindByIdentity(PcPrincipal, IdentityType.SamAccountName, UserToSearch)

                    Return GetPrincipalUserInfo(FoundUser)

                End Using

            End Using

        End Function

        ''' <summary>
        ''' Gets the user info
        ''' </summary>
        ''' <param name="GuidToSearch"></param>
        ''' <returns></returns>
        Public Shared Function GetUserInfo(
            GuidToSearch As Guid
        ) As CLS_ADUser_Info

            Using PcPrincipal As New PrincipalContext(ContextType.Domain)

                Using FoundUser As UserPrincipal = UserPrincipal.FindByIdentity(PcPrincipal, IdentityType.Guid, GuidToSearch.ToString)

                    Return GetPrincipalUserInfo(FoundUser)

                End Using

            End Using

        End Function

        ''' <summary>
        ''' Gets the user info from UserPrincipal class
        ''' </summary>
        ''' <param name="up"></param>
        ''' <returns></returns>
        Private Shared Function GetPrincipalUserInfo(
                up As UserPrincipal
            ) As CLS_ADUser_Info

            ' Returns Nothing for a missing principal or for one whose structural class, trimmed
            ' and upper-cased, is not "USER". A value such as " user " passes the check, while
            ' "computer" does not.
            If up Is Nothing OrElse up.StructuralObjectClass Is Nothing OrElse up.StructuralObjectClass.Trim.ToUpper <> "USER" Then _
            Return Nothing

            Dim userInfo As New CLS_ADUser_Info

            With userInfo

                ' Enabled is nullable; an unknown state is reported as False.
                .Enabled = If(up.Enabled.HasValue, up.Enabled.Value, False)
                .Guid = up.Guid.Value
                .SamAccountName = up.SamAccountName
                .Name = up.Name
                .GivenName = up.GivenName
                .Surname = up.Surname
                .DisplayName = up.DisplayName
                .Description = up.Description
                ' When LastLogon has no value, the If operator yields Nothing, and that is what
                ' the property receives.
                .LastLogon = If(up.LastLogon, Nothing)
                .UserPrincipalName = up.UserPrincipalName

                ' UserPrincipal has no creation or change dates, so the raw whenCreated and
                ' whenChanged attributes are read from the backing DirectoryEntry.
                Using de As DirectoryEntry = TryCast(up.GetUnderlyingObject(), DirectoryEntry)

                    Dim dvalue As Object = Nothing
                    dvalue = de.Properties("whenCreated").Value
                    ' An absent attribute comes back as Nothing or DBNull; in either case the date
                    ' property is left unassigned.
                    If dvalue IsNot Nothing AndAlso Not IsDBNull(dvalue) Then
                        .WhenCreated = CDate(dvalue)
                    End If
                    dvalue = de.Properties("whenChanged").Value
                    If dvalue IsNot Nothing AndAlso Not IsDBNull(dvalue) Then
                        .WhenChanged = CDate(dvalue)
                    End If
                End Using

            End With

            Return userInfo
        End Function

#End Region

#Region "ALL USERS"

        ''' <summary>
        ''' Gets all users 
        ''' </summary>
        ''' <returns></returns>
        Private Shared Function GetPrincipalUsersInfo(
                pc As PrincipalContext
            ) As List(Of CLS_ADUser_Info)

            ' A UserPrincipal with no properties set acts as an empty query-by-example, so the
            ' searcher matches every user object in the context.
            Using ps As New PrincipalSearcher(New UserPrincipal(pc))

                Dim listUserInfo As New List(Of CLS_ADUser_Info)

                For Each r As UserPrincipal In ps.FindAll()

                    ' GetPrincipalUserInfo can return Nothing for principals that fail its class
                    ' check, and such entries are added to the list as they are. Callers may
                    ' therefore see Nothing items.
                    listUserInfo.Add(GetPrincipalUserInfo(r))

                Next

                Return listUserInfo

            End Using

        End Function

        ''' <summary>
        ''' Gets all users 
        ''' </summary>
        ''' <returns></returns>
        Public Shared Function GetAllUsers(
            ServerName As String,
            UserName As String,
            Password As String
        ) As List(Of CLS_ADUser_Info)

            ' Same credential rule as CheckConnection: an empty user name uses the process
            ' identity and ignores Password.
            If String.IsNullOrEmpty(UserName) Then

                Using pc As New PrincipalContext(ContextType.Domain, ServerName)

                    Return GetPrincipalUsersInfo(pc)

                End Using

            Else

                Using pc As New PrincipalContext(ContextType.Domain, ServerName, UserName, Password)

                    Return GetPrincipalUsersInfo(pc)

                End Using

            End If

        End Function

        ''' <summary>
        ''' Gets all users 
        ''' </summary>
        ''' <returns></returns>
        Public Shared Function GetAllUsers(
            ) As List(Of CLS_ADUser_Info)

            ' Uses the domain of the current user or machine with the process credentials.
            Using pc As New PrincipalContext(ContextType.Domain)

                Return GetPrincipalUsersInfo(pc)

            End Using

        End Function

#End Region

#Region "MULTI DOMAINS"

        ''' <summary>
        ''' Check if a domain is available
        ''' </summary>
        ''' <param name="domainName"></param>
        ''' <returns></returns>
        Public Shared Function CheckDomainAvailability(domainName As String) As CLS_ADDomainAvailability_Info

            Dim domainAvailability = New CLS_ADDomainAvailability_Info

            ' The domain counts as available only if every step succeeds: resolving the current
            ' domain, opening a context on domainName and running a single-result user search. The
            ' first exception's message is recorded, and nothing is thrown.
            Try
                Dim context = New DirectoryContext(DirectoryContextType.Domain, domainName)
                Dim currentForest = Domain.GetDomain(New DirectoryContext(DirectoryContextType.Domain))
                Dim pcDomain = New PrincipalContext(ContextType.Domain, domainName)
                Dim queryUsuario As New UserPrincipal(pcDomain)
                Dim pricipalSearcher As New PrincipalSearcher(queryUsuario)
                pricipalSearcher.FindOne()

                domainAvailability.domainName = domainName
                domainAvailability.available = True
                domainAvailability.errorMessage = String.Empty

            Catch ex As Exception
                domainAvailability.domainName = domainName
                domainAvailability.available = False
                domainAvailability.errorMessage = ex.Message
            End Try

            Return domainAvailability
        End Function

        ''' <summary>
        ''' Get the domains
        ''' </summary>
        ''' <returns></returns>
        Public Shared Function GetAllDomains() As List(Of String)
            ' Lists the domains of the forest that the current machine or user belongs to.
            Dim collection = Forest.GetCurrentForest.Domains
            Dim allDomains As New List(Of String)
            Dim domainItem As Domain

            For Each domainItem In collection
                ' The null-conditional operator adds Nothing rather than throwing if an item is
                ' Nothing.
                allDomains.Add(domainItem?.Name)
            Next

            Return allDomains
        End Function

        ''' <summary>
        ''' Check the domains availability
        ''' </summary>
        ''' <returns></returns>
        Public Shared Function CheckDomainAvailability(listDomains As List(Of String)) As List(Of CLS_ADDomainAvailability_Info)

            Dim allDomainsAvailability = New List(Of CLS_ADDomainAvailability_Info)

            ' Domains are probed one after another in list order, and each failure is captured in
            ' its own result.
            For Each domainName As String In listDomains
                allDomainsAvailability.Add(CheckDomainAvailability(domainName))
            Next

            Return allDomainsAvailability
        End Function

        ''' <summary>
        ''' Gets the users from all domains
        ''' </summary>
        ''' <returns></returns>
        Public Shared Function GetUsersFromDomains(
            ) As List(Of CLS_ADUser_Info)

            ' Loads users from every domain of the current forest with the process credentials.
            Return GetUsersFromDomains(GetAllDomains())
        End Function

        Public Shared Function GetUsersFromDomains(
                domains As List(Of String)
            ) As List(Of CLS_ADUser_Info)

            Dim allTasks As New List(Of Task(Of List(Of CLS_ADUser_Info)))

            For Each domainName As String In domains

                ' The loop variable is declared in the For Each, so each lambda captures its own
                ' domain name. Each domain is then loaded on a thread-pool task.
                allTasks.Add(Task.Run(Function() GetPrincipalUsersInfo(domainName)))

            Next

            ' Blocks until every task ends. If any domain's task throws, WaitAll raises an
            ' AggregateException and no merged list is returned.
            Task.WaitAll(allTasks.ToArray)

            Dim allUsers As New List(Of CLS_ADUser_Info)

            For Each t As Task(Of List(Of CLS_ADUser_Info)) In allTasks

                ' Lists are appended in the order of the input domains, not in the order the tasks
                ' finished.
                If t.Result IsNot Nothing Then allUsers.AddRange(t.Result)

            Next

            Return allUsers
        End Function

        ''' <summary>
        ''' Gets all users from a domain. 
        ''' Gets all users from a server using the current user
        ''' </summary>
        ''' <returns></returns>
        Private Shared Function GetPrincipalUsersInfo(
                domain As String
            ) As List(Of CLS_ADUser_Info)

            ' Opens a context on the named domain with the process credentials and reuses the
            ' shared bulk mapping.
            Using pc As New PrincipalContext(ContextType.Domain, domain)

                Return GetPrincipalUsersInfo(pc)

            End Using

        End Function

#End Region

    End Class
End Namespace
