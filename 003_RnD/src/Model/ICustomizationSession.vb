' Describes the current session: the user and profiles, the task, the connection name, the browser
' GUID, the time zone, and the UI language and culture.
Imports System.Collections.Generic

Namespace Model

    Public Interface ICustomizationSession
        ReadOnly Property User As IUser
        ReadOnly Property UserProfiles As IEnumerable(Of IUserProfile)
        ReadOnly Property Task As ITaskDefinition
        ReadOnly Property ConnectionName As String
        ReadOnly Property BrowserGuid As Guid
        ReadOnly Property TimeZoneId As Common.TimeZone.TimeZoneId
        ''' <summary>
        ''' DisableAuthorizationCheck is the only settable member, so it is the one session value
        ''' callers can change.
        ''' </summary>
        Property DisableAuthorizationCheck As Boolean

        ReadOnly Property UserApplicationLanguage As String
        ReadOnly Property UserApplicationCulture As String

    End Interface

End Namespace
