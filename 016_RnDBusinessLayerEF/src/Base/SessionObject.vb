' Serves as the base for objects that work against one session. It keeps the session given at
' construction and builds the version validator, system configuration and license authorization
' helpers from it on first read, keeping each for the instance's life. License data is read from
' the session on every call. Exception messages are translated through a file-based resource set
' named BusinessExceptions in the user's language, with the untranslated text as the fallback.
Imports RnD.BusinessLayer.EF.Interfaces
Imports System.Globalization
Imports RnD.Model.EF
Imports RnD.Common.Interfaces
Imports RnD.Common.LicenseServer

Namespace Base

    Public MustInherit Class SessionObject
        Implements ISessionObject

        ''' <summary>
        ''' Protected, so only derived classes create instances; the session is stored once here and
        ''' never replaced, so all helpers share it.
        ''' </summary>
        Protected Sub New(aSession As ISession(Of RnDConnection))
            mSession = aSession
        End Sub

#Region "Property methods"

        Private mVersionValidator As Common.ObjectVersionValidator

        Protected ReadOnly Property VersionValidator As Common.ObjectVersionValidator
            Get
                If mVersionValidator Is Nothing Then
                    mVersionValidator = New Common.ObjectVersionValidator(Session)
                End If
                Return mVersionValidator
            End Get
        End Property

        Public ReadOnly Property Session As ISession(Of RnDConnection)
            Get
                Return mSession
            End Get
        End Property

        Protected ReadOnly Property SystemConfiguration As SystemConfiguration
            Get
                If mSystemConfiguration Is Nothing Then
                    mSystemConfiguration = New SystemConfiguration(mSession)
                End If

                Return mSystemConfiguration
            End Get
        End Property

        ''' <summary>
        ''' Passes through to the session on each read rather than caching, unlike the authorization
        ''' object below.
        ''' </summary>
        Protected ReadOnly Property Licenses As RnD.Common.IRnDSuiteLicenses Implements ISessionObject.Licenses
            Get
                Return Session.Licenses
            End Get
        End Property

        Public ReadOnly Property UserLicenseAuthorization As IUserLicenseAuthorization Implements ISessionObject.UserLicenseAuthorization
            Get
                If mUserLicenseAuthorization Is Nothing Then
                    mUserLicenseAuthorization = New UserLicenseAuthorization(mSession)
                End If

                Return mUserLicenseAuthorization
            End Get
        End Property

        Friend Function GetResource(aResourceName As String) As Resources.ResourceManager
            ' A new resource manager is created on every call. It reads resource files from the
            ' folder named by the Resources app setting, after expanding any environment variables
            ' in that setting. A missing setting makes ExpandEnvironmentVariables throw
            ' ArgumentNullException.
            Return Resources.ResourceManager.CreateFileBasedResourceManager(aResourceName,
                                                                            Environment.ExpandEnvironmentVariables(
                                                                                Configuration.ConfigurationManager.AppSettings.
                                                                                    Get("Resources")), Nothing)
        End Function

        Protected Function GetTranslatedException(message As String) As String Implements ISessionObject.GetTranslatedException
            Dim translatedMessage As String
            Try
                ' Any failure here is caught below and the original message is returned, for
                ' example a language preference that is not a valid culture name or a missing
                ' resource folder.
                Dim userLanguage As String = Session.UserAppLanguagePref
                Dim userCulture As New CultureInfo(userLanguage)
                ' GetString returns Nothing when the message key has no entry, so If falls back to
                ' the key text itself; an unknown key therefore comes back unchanged.
                translatedMessage = If(GetResource("BusinessExceptions").GetString(message, userCulture), message)
            Catch ex As Exception
                translatedMessage = message
            End Try
            Return translatedMessage
        End Function

#End Region

#Region "Property fields"

        Private mSession As ISession(Of RnDConnection)
        Private mSystemConfiguration As SystemConfiguration
        Private mUserLicenseAuthorization As IUserLicenseAuthorization

        ''' <summary>
        ''' The dynamic query helper of the classes that read through one, made on first use from the session.
        ''' </summary>
        Protected mDynamicQuery As Common.DynamicQueryHelper

#End Region

    End Class

End Namespace
