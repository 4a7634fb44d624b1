' Reads user and domain information from Active Directory and from the local machine's account
' store, returning ContactFullDTO objects or domain-name strings. The three directory methods
' share one pattern: log the identities, impersonate the hosting identity, check that the web
' configuration uses Windows authentication, then do the lookup. Failures inside the lookup,
' including an unknown domain from GetDirectoryEntryForDomain, are rethrown as a BusinessException
' with a translated message. User-supplied text is passed through EscapeLdapFilterValue before it
' enters an LDAP filter. The local-machine listing skips impersonation and the authentication
' check.
Imports PostSharp
Imports PostSharp.Aspects
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.UserManagement.ActiveDirectory
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports System.Configuration
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports System.Security.Principal
Imports System.Web
Imports System.Web.Configuration
Imports System.Web.Hosting

Namespace UserManagement.ActiveDirectory
    Partial Public Class ActiveDirectory
        Inherits BusinessObject
        Implements IActiveDirectory

        Private Class ActiveDirectoryAttributes
        End Class
        ''' <summary>
        ''' Shared by all instances and written to only by LogUser.
        ''' </summary>
        Private Shared sLogger As ILog = LogManager.GetLogger(GetType(ActiveDirectory))

        ''' <summary>
        ''' The session is handed to BusinessObject, which GetTranslatedException is inherited from
        ''' alongside it.
        ''' </summary>
        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Collects the names of the current forest's domains into an in-memory list. Any query the
        ''' caller applies to the returned IQueryable therefore runs in memory rather than against
        ''' the directory.
        ''' </summary>
        Friend Function GetAllDomainsFromCurrentForest() As IQueryable(Of String) Implements IActiveDirectory.GetAllDomainsFromCurrentForest
            Dim lResult As New List(Of String)
            LogUser(False)
            ' The directory calls below run under the identity HostingEnvironment.Impersonate
            ' returns. Disposing it at the end of the Using block restores the previous identity,
            ' also when an exception escapes.
            Using impersonatedUser = HostingEnvironment.Impersonate
                LogUser(True)
                If IsWindowsAuthenticationEnabled() Then
                    Try
                        Dim ret As Forest
                        ret = System.DirectoryServices.ActiveDirectory.Forest.GetCurrentForest()

                        Using ret
                            For Each lDomain As Domain In ret.Domains
                                lResult.Add(lDomain.Name)
                                ' Each Domain is disposed as soon as its name has been copied. The
                                ' Forest itself is released by the enclosing Using.
                                lDomain.Dispose()
                            Next
                        End Using
                    Catch ex As Exception
                        Throw New BusinessException(GetTranslatedException("ActiveDirectoryFailed"), ex)
                    End Try
                Else
                    ' This is raised outside the Try, so callers receive a plain Exception here
                    ' rather than a BusinessException.
                    Throw New Exception(GetTranslatedException("WindowsAuthenticationDisabled"))
                End If
            End Using
            Return lResult.AsQueryable
        End Function

        ''' <summary>
        ''' Searches one domain for people whose surname, given name, mail or account name starts
        ''' with aFilter. It then sorts by FullName and pages the result in memory.
        ''' </summary>
        Friend Function GetAllUsersFromDomain(ByVal aDomainName As String, ByVal aFilter As String, ByVal aSkip As Integer, ByVal aTake As Integer) As System.Linq.IQueryable(Of Global.RnD.BusinessLayer.Interfaces.Model.ContactFullDTO) Implements IActiveDirectory.GetAllUsersFromDomain
            Dim lResult As New List(Of Global.RnD.BusinessLayer.Interfaces.Model.ContactFullDTO)
            LogUser(False)
            Using impersonatedUser = HostingEnvironment.Impersonate
                LogUser(True)
                If IsWindowsAuthenticationEnabled() Then
                    Try
                        Dim root As DirectoryEntry = GetDirectoryEntryForDomain(aDomainName)
                        Using root

                            Dim adUsers As New DirectorySearcher(root)
                            ' The only wildcard is the appended asterisk; escaping stops
                            ' characters in aFilter from adding their own wildcards or clauses.
                            ' For example, "smi" becomes (sn=smi*) and the other three clauses. An
                            ' empty or Nothing filter yields (sn=*) and similar, which match any
                            ' person having that attribute.
                            adUsers.Filter = String.Format("(&(objectClass=user)(objectCategory=person)(|(sn={0}*)(givenName={0}*)(mail={0}*)(sAMAccountName={0}*)))", EscapeLdapFilterValue(aFilter))

                            adUsers.PropertiesToLoad.Add("givenName")
                            adUsers.PropertiesToLoad.Add("middleName")
                            adUsers.PropertiesToLoad.Add("sn")
                            adUsers.PropertiesToLoad.Add("sAMAccountName")
                            adUsers.PropertiesToLoad.Add("mail")
                            ' A non-zero PageSize makes the searcher retrieve results in pages.
                            ' Together with the maximum SizeLimit, it asks for every match rather
                            ' than a capped first batch.
                            adUsers.SizeLimit = Integer.MaxValue
                            adUsers.PageSize = Integer.MaxValue


                            Using theUsers As SearchResultCollection = adUsers.FindAll()

                                If theUsers IsNot Nothing Then
                                    For Each user As SearchResult In theUsers
                                        Dim adUser As New Global.RnD.BusinessLayer.Interfaces.Model.ContactFullDTO
                                        ' Entries without an account name are skipped entirely.
                                        ' Each other attribute is copied only when present, so
                                        ' missing values leave the DTO property at its default.
                                        If user.Properties.Contains("sAMAccountName") Then

                                            adUser.AccountName = user.Properties("sAMAccountName")(0).ToString()
                                            If user.Properties("sn").Count > 0 Then
                                                adUser.LastName = user.Properties("sn")(0).ToString()
                                            End If
                                            If user.Properties("middleName").Count > 0 Then
                                                adUser.MiddleName = user.Properties("middleName")(0).ToString()
                                            End If
                                            If user.Properties("givenName").Count > 0 Then
                                                adUser.FirstName = user.Properties("givenName")(0).ToString()
                                            End If
                                            If user.Properties("mail").Count > 0 Then
                                                adUser.PrimaryEmail = user.Properties("mail")(0).ToString()
                                            End If
                                            ' Contacts whose FullName comes out empty are dropped
                                            ' before sorting and paging.
                                            If Not String.IsNullOrEmpty(adUser.FullName) Then
                                                lResult.Add(adUser)
                                            End If
                                        End If
                                    Next
                                End If
                            End Using
                            ' Paging happens after all matches are loaded and sorted, so aSkip and
                            ' aTake count filtered contacts. For instance, aSkip 20 with aTake 10
                            ' returns the 21st to 30th names in FullName order.
                            lResult = (From o In lResult
                                         Order By o.FullName
                                         Skip aSkip Take aTake).ToList
                        End Using
                    Catch sysEx As Exception
                        Throw New BusinessException(GetTranslatedException("RetrieveUserFailed"), sysEx)
                    End Try
                Else
                    Throw New Exception(GetTranslatedException("WindowsAuthenticationDisabled"))
                End If
            End Using
            Return lResult.AsQueryable
        End Function

        ''' <summary>
        ''' Looks up a single account by sAMAccountName and returns an empty DTO, not an error, when
        ''' nothing matches. AccountName is filled from msDS-PrincipalName, unlike in
        ''' GetAllUsersFromDomain, which uses sAMAccountName.
        ''' </summary>
        Friend Function GetActiveDirectoryUserDetails(ByVal aDomainName As String, ByVal aAccountName As String) As Global.RnD.BusinessLayer.Interfaces.Model.ContactFullDTO Implements IActiveDirectory.GetActiveDirectoryUserDetails
            Dim lResult As New Global.RnD.BusinessLayer.Interfaces.Model.ContactFullDTO
            LogUser(False)
            Using impersonatedUser = HostingEnvironment.Impersonate
                LogUser(True)
                If IsWindowsAuthenticationEnabled() Then
                    Try
                        Using Root As DirectoryEntry = GetDirectoryEntryForDomain(aDomainName)
                            Using adUsers As New DirectorySearcher(Root)
                                adUsers.Filter = $"(sAMAccountName={EscapeLdapFilterValue(aAccountName)})"
                                adUsers.PropertiesToLoad.Add("sn")
                                adUsers.PropertiesToLoad.Add("middleName")
                                adUsers.PropertiesToLoad.Add("givenName")
                                adUsers.PropertiesToLoad.Add("mail")
                                adUsers.PropertiesToLoad.Add("personalTitle")
                                adUsers.PropertiesToLoad.Add("company")
                                adUsers.PropertiesToLoad.Add("msDS-PrincipalName")

                                ' FindOne returns the first match only. Each property below is
                                ' copied only when the directory returned at least one value for
                                ' it.
                                Dim oResult As SearchResult = adUsers.FindOne()
                                If oResult IsNot Nothing Then

                                    If oResult.Properties("sn").Count > 0 Then
                                        lResult.LastName = oResult.Properties("sn")(0).ToString()
                                    End If
                                    If oResult.Properties("middleName").Count > 0 Then
                                        lResult.MiddleName = oResult.Properties("middleName")(0).ToString()
                                    End If
                                    If oResult.Properties("givenName").Count > 0 Then
                                        lResult.FirstName = oResult.Properties("givenName")(0).ToString()
                                    End If
                                    If oResult.Properties("mail").Count > 0 Then
                                        lResult.PrimaryEmail = oResult.Properties("mail")(0).ToString()
                                    End If

                                    If oResult.Properties("personalTitle").Count > 0 Then
                                        lResult.Title = oResult.Properties("personalTitle")(0).ToString()
                                    End If

                                    If oResult.Properties("msDS-PrincipalName").Count > 0 Then
                                        lResult.AccountName = oResult.Properties("msDS-PrincipalName")(0).ToString()
                                    End If
                                End If
                            End Using
                        End Using
                    Catch sysEx As Exception
                        Throw New BusinessException(GetTranslatedException("RetrieveUserFailed"), sysEx)
                    End Try
                Else
                    Throw New Exception(GetTranslatedException("WindowsAuthenticationDisabled"))
                End If
            End Using
            Return lResult
        End Function

        ''' <summary>
        ''' Lists the enabled local accounts through the WinNT provider, with no impersonation and
        ''' no Windows-authentication check. FirstName holds the bare account name and AccountName
        ''' the machine-qualified form, for example "PC01\admin".
        ''' </summary>
        Friend Function GetAllUsersFromLocalMachine() As IQueryable(Of ContactFullDTO) Implements IActiveDirectory.GetAllUsersFromLocalMachine
            Dim lResult As New List(Of Global.RnD.BusinessLayer.Interfaces.Model.ContactFullDTO)
            Using localMachine As New DirectoryEntry("WinNT://" & Environment.MachineName)
                For Each child As DirectoryEntry In localMachine.Children
                    ' Each child entry is disposed after it has been examined, whether or not it
                    ' was added.
                    Using child
                        ' Only children of schema class "User" are considered. One is skipped when
                        ' the Disabled bit is set in its UserFlags, because masking with that flag
                        ' then returns the flag itself.
                        If child.SchemaClassName.Equals("User") _
                        AndAlso (CInt(child.Properties("UserFlags").Value) And CInt(Security.UserFlags.Disabled)) <> Security.UserFlags.Disabled Then
                            lResult.Add(New Global.RnD.BusinessLayer.Interfaces.Model.ContactFullDTO With {.FirstName = child.Name, .AccountName = $"{Environment.MachineName}\{child.Name}"})
                        End If
                    End Using
                Next
            End Using
            Return lResult.AsQueryable
        End Function

        ''' <summary>
        ''' Resolves a domain name to its root DirectoryEntry by scanning the current forest. The
        ''' comparison is an exact, case-sensitive match. The caller owns the returned entry and
        ''' must dispose it, as both callers do with Using.
        ''' </summary>
        Private Function GetDirectoryEntryForDomain(ByVal aDomainName As String) As System.DirectoryServices.DirectoryEntry
            Dim lForest As Forest = Forest.GetCurrentForest()
            Dim lDirectoryEntry As DirectoryEntry = Nothing
            Using lForest

                For Each dm As Domain In lForest.Domains
                    If dm.Name.Equals(aDomainName) Then
                        lDirectoryEntry = dm.GetDirectoryEntry()
                        Exit For
                    End If
                Next
                ' Every domain in the forest is disposed here, including the one that matched. The
                ' DirectoryEntry obtained from it is still returned afterwards.
                For Each dm As Domain In lForest.Domains
                    dm.Dispose()
                Next
            End Using
            ' An unmatched name raises DirectoryNotFound. Because both callers invoke this inside
            ' their Try, it reaches them wrapped in a BusinessException.
            If lDirectoryEntry Is Nothing Then
                Throw New System.Exception(GetTranslatedException("DirectoryNotFound"))
            End If
            Return lDirectoryEntry
        End Function


        ''' <summary>
        ''' Opens the web configuration for the application's virtual path and returns True only
        ''' when system.web/authentication is set to Windows mode.
        ''' </summary>
        Private Function IsWindowsAuthenticationEnabled() As Boolean
            Dim lConfiguration As Configuration
            lConfiguration = WebConfigurationManager.OpenWebConfiguration(HostingEnvironment.ApplicationVirtualPath)

            Dim oAuthenticationSection As AuthenticationSection = CType(lConfiguration.GetSection("system.web/authentication"), AuthenticationSection)

            If oAuthenticationSection.Mode = AuthenticationMode.Windows Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Logs the request user, the current Windows identity and the process environment's user.
        ''' Because it is called once before and once after impersonation, the log shows whether the
        ''' identity changed. It assumes a current HTTP request with a user is available.
        ''' </summary>
        Private Sub LogUser(ByVal aAfterImpersonation As Boolean)
            If aAfterImpersonation Then
                sLogger.Info("Identity after impersonation:")
            End If

            sLogger.InfoFormat("HttpContext Identity: {0}", HttpContext.Current.User.Identity.Name)
            sLogger.InfoFormat("WindowsIdentity: {0}", WindowsIdentity.GetCurrent().Name)
            sLogger.InfoFormat("Environment Identity: {0}\{1}", Environment.UserDomainName, Environment.UserName)
        End Sub

        ''' <summary>
        ''' Replaces backslash, asterisk, both parentheses and the null character with a backslash
        ''' plus their two-digit hex code. For example, "a*(b" becomes "a\2a\28b". Null or empty
        ''' input is returned unchanged.
        ''' </summary>
        Private Shared Function EscapeLdapFilterValue(ByVal aValue As String) As String
            If String.IsNullOrEmpty(aValue) Then
                Return aValue
            End If

            Dim lBuilder As New System.Text.StringBuilder()
            For Each lChar As Char In aValue
                Select Case lChar
                    ' The backslash is escaped like the others, so the backslashes this method
                    ' inserts are the only ones left unescaped in the result.
                    Case "\"c
                        lBuilder.Append("\5c")
                    Case "*"c
                        lBuilder.Append("\2a")
                    Case "("c
                        lBuilder.Append("\28")
                    Case ")"c
                        lBuilder.Append("\29")
                    Case ChrW(0)
                        lBuilder.Append("\00")
                    Case Else
                        lBuilder.Append(lChar)
                End Select
            Next
            Return lBuilder.ToString()
        End Function
    End Class
End Namespace
