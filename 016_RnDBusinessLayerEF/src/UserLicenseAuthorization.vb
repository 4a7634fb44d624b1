' Decides whether the session user needs a product license for an application and, if so, asks the
' license manager to grant one. It first picks a named or a concurrent license from the session's
' license counts, falling back to the user's own header. The public grant methods check need first
' and report success when no license is required. InSwac changes the module sent to the manager
' and forces the concurrent type. The class also pushes error notifications to the user's browser
' and builds localized denial messages matching the license type.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Licensing
Imports RnD.BusinessLayer.EF.Translate
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Enums.FunctionalAccessRights
Imports RnD.Common.LicenseServer
Imports RnD.Messages.Client
Imports RnD.Messages.Interfaces.Data
Imports RnD.Model.EF

Public Class UserLicenseAuthorization
    Inherits SessionObject
    Implements IUserLicenseAuthorization

    ''' <summary>
    ''' When True, the module sent is "QualityTask" and the license type is always concurrent,
    ''' because GetLicenseTypeRequiredForUser skips all checks.
    ''' </summary>
    Public Property InSwac As Boolean = False Implements IUserLicenseAuthorization.InSwac

    Public Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' Returns True without contacting the license manager when management is off, when this is an
    ''' event manager session, or when the application is not Quality, Specification or Formulation.
    ''' </summary>
    Public Function TryGrantUserLicense(aApplication As APPLIC) As Boolean Implements IUserLicenseAuthorization.TryGrantUserLicense
        If UserLicenseNeeded(aApplication) Then
            Return TryGrantLicenseForUser(aApplication)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Same as the overload above, except that the two features exempted in UserLicenseNeeded also
    ''' return True at once.
    ''' </summary>
    Public Function TryGrantUserLicense(aApplication As APPLIC, aFeature As FEATURE) As Boolean Implements IUserLicenseAuthorization.TryGrantUserLicense
        If UserLicenseNeeded(aApplication, aFeature) Then
            Return TryGrantLicenseForUser(aApplication)
        End If
        Return True
    End Function

    Public Sub SendError(aMessage As String) Implements IUserLicenseAuthorization.SendError
        Dim client As NotificationClient = New NotificationClient
        ' The error is sent only to this session's connection name and browser GUID.
        client.SendTo(New Notification With {.Data = aMessage, .NotificationType = NotificationType.Error}, Session.ConnectionName, "", Session.BrowserGuid)

    End Sub

    ''' <summary>
    ''' Uses the same named-or-concurrent decision as the grant, so the message matches the license
    ''' that was requested. The application's enum name fills the translated template.
    ''' </summary>
    Public Function GetUserLicenseMessage(aApplication As APPLIC) As String Implements IUserLicenseAuthorization.GetUserLicenseMessage
        If GetLicenseTypeRequiredForUser(aApplication) Then ' Named User License
            Return String.Format(GetTranslatedException("UnauthorizedNoUserLicense"), aApplication.ToString)
        Else ' Concurrent User License
            Return String.Format(GetTranslatedException("UnauthorizedNoConcurrentLicense"), aApplication.ToString())
        End If
    End Function

    ''' <summary>
    ''' True means a named license. For example, Quality with 5 concurrent and 0 named licenses
    ''' gives False. With 3 and 2, the user's NamedUser flag decides. Other applications get counts
    ''' of 0/0, so the flag decides for them too.
    ''' </summary>
    Private Function GetLicenseTypeRequiredForUser(aApplication As APPLIC) As Boolean
        Dim userLicense = False
        If (InSwac = False) Then
            Dim concurrentAndNamedUsers = GetConcurrentAndNamedUsersForFeature(aApplication)
            If concurrentAndNamedUsers.OnlyNamedUsers Then
                Return True
            End If
            If concurrentAndNamedUsers.OnlyConcurrentUsers Then
                Return False
            End If
            If DirectCast(Session.User.GetHeader(Session.User.UserId), UserHeaderDTO).NamedUser = NullableBool.True Then
                userLicense = True
            End If
        End If
        Return userLicense
    End Function

    Private Function GetModuleFromContext(aApplication As APPLIC) As String
        If InSwac Then
            Return "QualityTask"
        End If
        ' Outside InSwac, the module name is the enum's description text.
        Return EnumExtensions.GetDescription(aApplication)
    End Function

    Private Function TryGrantLicenseForUser(aApplication As APPLIC) As Boolean
        Dim [module] = GetModuleFromContext(aApplication)
        Dim isNamedUser = GetLicenseTypeRequiredForUser(aApplication)
        Dim isExternal = Session.User.IsExternal = NullableBool.True
        ' A flag that is not NullableBool.True, such as an unset one, counts as not external. The
        ' browser GUID string is passed as the client identity.
        Return LicenseManager.TryGrantUserLicense(Session.ConnectionIdentifier, [module], Session.User.Username, Session.BrowserGuid.ToString, isNamedUser, isExternal)
    End Function

    Private Function GetConcurrentAndNamedUsersForFeature(aApplication As APPLIC) As ConcurrentAndNamedUsers
        Select Case (aApplication)
            Case APPLIC.Quality
                Return New ConcurrentAndNamedUsers With {.ConcurrentUsers = Session.Licenses.QualityMgtConcurrentClient, .NamedUsers = Session.Licenses.QualityMgtNamedUser}
            Case APPLIC.Specification
                Return New ConcurrentAndNamedUsers With {.ConcurrentUsers = Session.Licenses.SpecificationMgtConcurrentClient, .NamedUsers = Session.Licenses.SpecificationMgtNamedUser}
            Case APPLIC.Formulation
                Return New ConcurrentAndNamedUsers With {.ConcurrentUsers = Session.Licenses.FormulaMgtConcurrentClient, .NamedUsers = Session.Licenses.FormulaMgtNamedUser}
        End Select

        ' Any other application gets zero counts for both license kinds.
        Return New ConcurrentAndNamedUsers
    End Function

    Private Function UserLicenseNeeded(aApplication As APPLIC) As Boolean
        ' Both conditions must hold before any application is checked.
        If Session.IsLicenseManagementEnabled AndAlso Session.IsEventManagerSession = False Then
            If (aApplication = APPLIC.Quality) OrElse
               (aApplication = APPLIC.Specification) OrElse
               (aApplication = APPLIC.Formulation) Then

                Return True
            End If
        End If
        Return False
    End Function

    Private Function UserLicenseNeeded(aApplication As APPLIC, aFeature As FEATURE) As Boolean
        If UserLicenseNeeded(aApplication) Then
            If aFeature = FEATURE.SpecificationWatchInCalculationsModification _
            OrElse aFeature = FEATURE.UsMgt Then
                Return False
            End If
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Holds the license counts for one application. When both counts are zero, both flags are
    ''' False.
    ''' </summary>
    Private Class ConcurrentAndNamedUsers
        Public Property ConcurrentUsers As Integer
        Public Property NamedUsers As Integer

        Public ReadOnly Property OnlyConcurrentUsers As Boolean
            Get
                Return ConcurrentUsers > 0 AndAlso NamedUsers = 0
            End Get
        End Property

        Public ReadOnly Property OnlyNamedUsers As Boolean
            Get
                Return ConcurrentUsers = 0 AndAlso NamedUsers > 0
            End Get
        End Property

    End Class

End Class
