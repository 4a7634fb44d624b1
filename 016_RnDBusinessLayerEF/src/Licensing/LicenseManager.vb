' Keeps one license-server client per database name in a process-wide dictionary and counts how
' many grants share it. TryGrant creates or reuses that client, asks the server for the suite
' licenses and throws unless a matching server or GSM license is present. TryGrantUserLicense then
' asks the same client for a per-user license, and ReleaseLicense closes the client and drops the
' entry once its count reaches zero. Every shown access to the dictionary happens while holding
' mLocker, so lazy creation and count updates are serialized.
Imports System.Collections.Concurrent
Imports System.Diagnostics.CodeAnalysis
Imports System.Runtime.CompilerServices
Imports PostSharp.Aspects
Imports RnD.Common.Exceptions
Imports RnD.Security

Namespace Licensing
    Public Class LicenseManager

        ''' <summary>
        ''' Pairs the number of outstanding grants for one database with the client used to reach
        ''' the license server for it.
        ''' </summary>
        Private Class LicenseManagerHelper
            Public Property Count() As Integer
            Public Property LicenseServerManagerInstance() As LicenseServer.ServerLicenseManagerClient
        End Class

        ''' <summary>
        ''' Keyed by database name; only UsedLicenses assigns it, creating it on first use.
        ''' </summary>
        Private Shared mUsedLicenses As ConcurrentDictionary(Of String, LicenseManagerHelper)
        Private Shared ReadOnly mLocker As New Object

        <LogAspect>
        Public Shared Function TryGrant(ByVal aDataBaseName As String, ByVal aLicenseServiceName As String, Optional ByVal aIsGsmSession As Boolean = False) As LicenseServer.RnDSuiteLicenses
            SyncLock mLocker
                Dim lUsedLicense As LicenseManagerHelper = Nothing

                If (UsedLicenses.TryGetValue(aDataBaseName, lUsedLicense)) Then
                    ' A client that is not Opened, for example after ReleaseLicense closed it, is
                    ' aborted and replaced by a new one before it is used again.
                    If (lUsedLicense.LicenseServerManagerInstance.State <> ServiceModel.CommunicationState.Opened) Then
                        lUsedLicense.LicenseServerManagerInstance.Abort()
                        lUsedLicense.LicenseServerManagerInstance = GetLicenseServerClientFactory(aLicenseServiceName)
                    End If

                    ' If CheckLicense throws, Count is not incremented, so a failed grant adds no
                    ' reference that a ReleaseLicense would have to undo.
                    TryGrant = CheckLicense(aDataBaseName, lUsedLicense, aIsGsmSession)
                    lUsedLicense.Count += 1
                Else
                    ' The entry starts at 1 but is stored only after CheckLicense succeeds; when
                    ' it throws, nothing is added to the dictionary.
                    lUsedLicense = New LicenseManagerHelper With {.Count = 1, .LicenseServerManagerInstance = GetLicenseServerClientFactory(aLicenseServiceName)}

                    TryGrant = CheckLicense(aDataBaseName, lUsedLicense, aIsGsmSession)
                    ' Example: two TryGrant calls for "Db1" leave Count at 2; the first
                    ' ReleaseLicense drops it to 1 and keeps the entry, and the second removes it.
                    UsedLicenses.TryAdd(aDataBaseName, lUsedLicense)
                End If
            End SyncLock
        End Function

        <LogAspect>
        Private Shared Function CheckLicense(ByVal aDataBaseName As String, ByVal lUsedLicense As LicenseManagerHelper, Optional ByVal aIsGsmSession As Boolean = False) As LicenseServer.RnDSuiteLicenses
            ' The server call comes first; a GSM session is then judged only by RnDSuiteGSM and
            ' any other session by IsServerLicenseAvailable.
            Dim lLicense As LicenseServer.RnDSuiteLicenses = lUsedLicense.LicenseServerManagerInstance.TryGrant(aDataBaseName)
            If (aIsGsmSession AndAlso Not IsGsmLicenseAvailable(lLicense)) OrElse (Not aIsGsmSession AndAlso Not IsServerLicenseAvailable(lLicense)) Then
                Throw New BusinessException("No server license is available!")
            End If

            Return lLicense
        End Function

        <LogAspect>
        Private Shared Function IsServerLicenseAvailable(ByVal aLicenses As LicenseServer.RnDSuiteLicenses) As Boolean
            ' Any one of the four module flags is enough to count as a server license.
            Return aLicenses.RnDSuiteQualityManagement _
                OrElse aLicenses.RnDSuiteSpecificationManagement _
                OrElse aLicenses.RnDSuiteQualityTask _
                OrElse aLicenses.RnDSuiteSCC
        End Function

        <LogAspect>
        Private Shared Function IsGsmLicenseAvailable(ByVal aLicenses As LicenseServer.RnDSuiteLicenses) As Boolean
            Return aLicenses.RnDSuiteGSM
        End Function

        <LogAspect>
        Friend Shared Function TryGrantUserLicense(ByVal aDatabase As String, ByVal aModule As String, ByVal aUsername As String, ByVal aHost As String, ByVal aNamedUser As Boolean, ByVal aIsExternal As Boolean) As Boolean
            SyncLock mLocker
                ' Works only after TryGrant has registered a client for aDatabase; otherwise False
                ' is returned without contacting the server.
                If (UsedLicenses.ContainsKey(aDatabase)) Then
                    Return UsedLicenses(aDatabase).LicenseServerManagerInstance.TryGrantUserLicense(aDatabase, aModule, aUsername, aHost, aNamedUser, aIsExternal)
                Else
                    Return False
                End If
            End SyncLock
        End Function

        <LogAspect>
        Public Shared Sub ReleaseLicense(ByVal aDataBaseName As String)
            SyncLock mLocker
                ReleaseLicenseFromAppDomain(aDataBaseName)
            End SyncLock
        End Sub

        <LogAspect>
        Private Shared Sub ReleaseLicenseFromAppDomain(ByVal aDataBaseName As String)
            If (UsedLicenses.ContainsKey(aDataBaseName)) Then
                Dim lUsedLicense As LicenseManagerHelper = UsedLicenses(aDataBaseName)
                ' The shared client is closed on every release, even while Count stays above zero,
                ' so the next TryGrant for this database finds it not Opened and replaces it.
                lUsedLicense.LicenseServerManagerInstance.TryClose()
                lUsedLicense.Count -= 1

                If (lUsedLicense.Count = 0) Then
                    UsedLicenses.TryRemove(aDataBaseName, lUsedLicense)
                End If
            End If
        End Sub

        Private Shared ReadOnly Property UsedLicenses() As ConcurrentDictionary(Of String, LicenseManagerHelper)
            Get
                ' Lazy creation is checked without its own lock; every shown caller already holds
                ' mLocker.
                If (mUsedLicenses Is Nothing) Then
                    mUsedLicenses = New ConcurrentDictionary(Of String, LicenseManagerHelper)
                End If

                Return mUsedLicenses
            End Get
        End Property

        <ExcludeFromCodeCoverage()>
        Private Shared Function GetLicenseServerClientFactory(ByVal aLicenseServiceName As String) As LicenseServer.ServerLicenseManagerClient
            ' The name is passed to the WCF client constructor, which selects the endpoint
            ' configuration of that name.
            Dim client = New LicenseServer.ServerLicenseManagerClient(aLicenseServiceName)

            Return client
        End Function

    End Class

    Friend Module CommunicationObjectExtensions

        ''' <summary>
        ''' Closes the client; one that is faulted or cannot close cleanly is aborted instead.
        ''' </summary>
        <Extension()>
        Friend Sub TryClose(ByVal aClient As ServiceModel.ICommunicationObject)
            If aClient.State = ServiceModel.CommunicationState.Faulted Then
                aClient.Abort()
                Return
            End If
            ' Only communication and timeout failures lead to Abort; any other exception from
            ' Close reaches the caller.
            Try
                aClient.Close()
            Catch ex As ServiceModel.CommunicationException
                aClient.Abort()
            Catch ex As TimeoutException
                aClient.Abort()
            End Try
        End Sub

    End Module
End Namespace
