' Adapts a user, a task definition and a business object factory to ICustomizationSession. The
' constructor takes the factory's generic session once, and most properties pass straight through
' to it, so they report that session's current values rather than a snapshot. User profiles are
' built lazily: the first read of UserProfiles turns each profile of the factory's session into a
' UserProfile wrapper and caches the list for later reads.
Imports RnD.Customizations.Interfaces
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF

Namespace Model
Public Class CustomizationSession
    Implements RnD.Model.ICustomizationSession


#Region "Declarations"

    ''' <summary>
    ''' Holds Nothing until UserProfiles is first read. It is not ReadOnly because that getter fills
    ''' it.
    ''' </summary>
    Private mUserProfiles As IEnumerable(Of IUserProfile)
    Private ReadOnly mUser As RnD.Model.IUser
    Private ReadOnly mTaskDefinition As RnD.Model.ITaskDefinition
    Private ReadOnly mSession As BusinessLayer.EF.Interfaces.ISession(Of RnDConnection)
    Private ReadOnly mObjectFactory As BusinessLayer.EF.Factory.BusinessObjectFactory
#End Region

#Region "Constructors"

    Public Sub New(aUser As RnD.Model.IUser,
                   aTaskDefinition As RnD.Model.ITaskDefinition,
                   aObjectFactory As RnD.BusinessLayer.EF.Factory.BusinessObjectFactory)
        mUser = aUser
        mTaskDefinition = aTaskDefinition
        ' This is the session object the factory holds at this moment, and every session-backed
        ' property below reads from it.
        mSession = aObjectFactory.GenericFactorySession
        mObjectFactory = aObjectFactory
    End Sub

#End Region

#Region "Properties"
    Public ReadOnly Property User As RnD.Model.IUser Implements RnD.Model.ICustomizationSession.User
        Get
            Return mUser
        End Get
    End Property

    Public ReadOnly Property UserProfiles As IEnumerable(Of IUserProfile) Implements ICustomizationSession.UserProfiles
        Get
            ' An empty list is not Nothing, so a session with no resolvable profiles is cached as
            ' well and is never rebuilt.
            If mUserProfiles Is Nothing Then
                mUserProfiles = GetSessionUserProfiles()
            End If
            Return mUserProfiles
        End Get

    End Property

    Public ReadOnly Property Task As RnD.Model.ITaskDefinition Implements RnD.Model.ICustomizationSession.Task
        Get
            Return mTaskDefinition
        End Get
    End Property

    Public Property DisableAuthorizationCheck As Boolean Implements ICustomizationSession.DisableAuthorizationCheck
        Get
            Return mSession.DisableAuthorizationCheck
        End Get
        Set
            ' Writes into the shared session object, so the change is seen by everything else
            ' using that session, not only by this wrapper.
            mSession.DisableAuthorizationCheck = Value
        End Set
    End Property
    Public ReadOnly Property BrowserGuid As Guid Implements ICustomizationSession.BrowserGuid
        Get
            Return mSession.BrowserGuid
        End Get
    End Property
    Public ReadOnly Property TimeZoneId As Common.TimeZone.TimeZoneId Implements ICustomizationSession.TimeZoneId
        Get
            Return mSession.TimeZoneId
        End Get
    End Property

    Public ReadOnly Property UserApplicationLanguage As String Implements ICustomizationSession.UserApplicationLanguage
        Get
            Return mSession.UserAppLanguagePref
        End Get
    End Property

    Public ReadOnly Property UserApplicationCulture As String Implements ICustomizationSession.UserApplicationCulture
        Get
            Return mSession.UserApplicationCulture
        End Get
    End Property

    Public ReadOnly Property ConnectionName As String Implements ICustomizationSession.ConnectionName
        Get
            Return mSession.ConnectionName
        End Get
    End Property


#End Region

#Region "Methods"

    Private Function GetSessionUserProfiles() As List(Of RnD.Model.IUserProfile)
        Dim lUserProfiles = mObjectFactory.GenericFactorySession.UserProfiles
        Dim lResult = New List(Of IUserProfile)
        For Each lUp In lUserProfiles
            ' Loads the full profile for each entry. Entries for which GetFull returns Nothing are
            ' skipped, so the result can be shorter than the session's list.
            Dim lUPDTO = mObjectFactory.UserProfile.GetFull(lUp, Nothing)
            If lUPDTO Is Nothing Then Continue For
            lResult.Add(New UserProfile(lUPDTO, mObjectFactory.GenericFactorySession.CustomizationObjectFactory.API))
        Next
        Return lResult
    End Function
#End Region

End Class
End Namespace
