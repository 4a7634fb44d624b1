' OrderedSession wraps an existing ISession(Of RnDConnection) and forwards nearly every member to
' it, adding a fixed sequence number given at construction. A few members are not forwarded. The
' specification cache and the customization object factory are held by the wrapper itself. The
' user-profile list and one install date are loaded lazily through the wrapped session's Context
' and then kept on the wrapper. Dispose and CleanUp first pass the call on to the wrapped session
' and then mark the wrapper as disposed, so the wrapper does not own a separate connection or
' context.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.EF.Helpers
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.MessageDispatcher
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.CustomFunctions
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.UserManagement
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Model
Imports RnD.Common.TimeZone
Imports RnD.Model.EF
Public Class OrderedSession
    Implements ISession(Of RnDConnection)


    ''' <summary>
    ''' The wrapped session that receives every forwarded call. Setters such as SaveChangesDisabled
    ''' and DisableAuthorizationCheck change this shared object, so the change is seen by anyone
    ''' else holding the same inner session, not only through this wrapper.
    ''' </summary>
    Private ReadOnly mSession As ISession(Of RnDConnection)
    Private ReadOnly mCustomizationObjectObjectFactory As ICustomizationObjectFactory
    ''' <summary>
    ''' Fixed at construction and exposed only through Sequence. That property is not part of
    ''' ISession, so callers need the OrderedSession type to read it.
    ''' </summary>
    Private ReadOnly mSequence As Decimal
    ''' <summary>
    ''' An empty list means "not loaded yet". UserProfiles replaces this list with the query result
    ''' on its first read.
    ''' </summary>
    Private _UserProfiles As New List(Of Decimal)
    ''' <summary>
    ''' Stays Nothing until the install date has been read successfully once, and it is cached from
    ''' then on.
    ''' </summary>
    Private _AlignLabelToLeftInstallDateForMeAndIp As DateTimeOffset?

    ''' <summary>
    ''' The arguments are stored as given, without any checks. A Nothing session only shows up
    ''' later, when the first forwarded member is used.
    ''' </summary>
    Sub New(aSequence As Decimal, aSession As ISession(Of RnDConnection), customizationObjectObjectFactory As ICustomizationObjectFactory)
        mSession = aSession
        mCustomizationObjectObjectFactory = customizationObjectObjectFactory
        mSequence = aSequence
    End Sub

    Public Function GetNewUnderlyingTransactionId() As Long Implements ISession(Of RnDConnection).GetNewUnderlyingTransactionId
        Return mSession.GetNewUnderlyingTransactionId()
    End Function

    Public Sub PutTimedEventSchedule(aSchedule As TimedEventSchedule) Implements ISession(Of RnDConnection).PutTimedEventSchedule
        mSession.PutTimedEventSchedule(aSchedule)
    End Sub

    ''' <summary>
    ''' Reads and writes go straight to the wrapped session; the wrapper keeps no copy of its own.
    ''' </summary>
    Public Property SaveChangesDisabled As Boolean Implements ISession(Of RnDConnection).SaveChangesDisabled
        Get
            Return mSession.SaveChangesDisabled
        End Get
        Set(value As Boolean)
            mSession.SaveChangesDisabled = value
        End Set
    End Property

    ''' <summary>
    ''' This sequence number belongs to the wrapper itself, unlike most other members, which come
    ''' from the wrapped session.
    ''' </summary>
    Public ReadOnly Property Sequence As Decimal

        Get
            Return mSequence
        End Get
    End Property

    Public Sub AddAfterSaveChangesNotification(ByVal aNotification As NotficationMessage) Implements ISession(Of RnDConnection).AddAfterSaveChangesNotification
        mSession.AddAfterSaveChangesNotification(aNotification)
    End Sub

    ''' <summary>
    ''' The flag lives on the wrapped session, so setting it here also affects other code using that
    ''' session.
    ''' </summary>
    Public Property DisableAuthorizationCheck As Boolean Implements ISession(Of RnDConnection).DisableAuthorizationCheck
        Get
            Return mSession.DisableAuthorizationCheck
        End Get
        Set(ByVal value As Boolean)
            mSession.DisableAuthorizationCheck = value
        End Set
    End Property

    Public ReadOnly Property InstantiationDate As DateTimeOffset Implements ISession(Of RnDConnection).InstantiationDate
        Get
            Return mSession.InstantiationDate
        End Get
    End Property

    Public ReadOnly Property LanguageId As Decimal Implements ISession(Of RnDConnection).LanguageId
        Get
            Return mSession.LanguageId
        End Get
    End Property


    Public ReadOnly Property SpecificationCache As ISpecificationCache Implements ISession(Of RnDConnection).SpecificationCache
        Get


            'Possible problem in multithreading when two threads access at the same time and create two instances of different cache 

            If mSpecificationCache Is Nothing Then 'hope not 2 times 
                ' The cache belongs to this wrapper and is not taken from the wrapped session. Two
                ' OrderedSession instances over the same inner session therefore each build their
                ' own cache.
                mSpecificationCache = New SpecificationCache()
            End If

            Return mSpecificationCache
        End Get
    End Property

    Private mSpecificationCache As SpecificationCache

    Public ReadOnly Property Licenses As IRnDSuiteLicenses Implements ISession(Of RnDConnection).Licenses
        Get
            Return mSession.Licenses
        End Get
    End Property

    Public ReadOnly Property TransactionId As Long Implements ISession(Of RnDConnection).TransactionId
        Get
            Return mSession.TransactionId
        End Get
    End Property

    Public ReadOnly Property UnderlyingTransactionIds As List(Of Long) Implements ISession(Of RnDConnection).UnderlyingTransactionIds
        Get
            Return mSession.UnderlyingTransactionIds
        End Get
    End Property

    Public ReadOnly Property User As IUser Implements ISession(Of RnDConnection).User
        Get
            Return mSession.User
        End Get
    End Property

    Public ReadOnly Property ClientSessionId As ClientSessionIdentifier Implements ISession(Of RnDConnection).ClientSessionId
        Get
            Return mSession.ClientSessionId
        End Get
    End Property

    Public ReadOnly Property UserApplicationCulture As String Implements ISession(Of RnDConnection).UserApplicationCulture
        Get
            Return mSession.UserApplicationCulture
        End Get
    End Property

    Public ReadOnly Property UserContact As ContactHeaderDTO Implements ISession(Of RnDConnection).UserContact
        Get
            Return mSession.UserContact
        End Get
    End Property

    Public ReadOnly Property UserProfiles As List(Of Decimal) Implements ISession(Of RnDConnection).UserProfiles
        Get
            ' The emptiness check is the only load guard. If the user has no profiles, the list
            ' stays empty and the query runs again on every read.
            If _UserProfiles.Count = 0 Then
                ' Selects the UP values of RndvUpUs rows whose US matches the wrapped session's
                ' DatabaseUserId. The query runs on Context, which is the wrapped session's
                ' context.
                _UserProfiles = (From x In Context.RndvUpUs
                                 Where x.US = mSession.SessionIdentifier.DatabaseUserId
                                 Select x.UP).ToList
            End If
            Return _UserProfiles
        End Get
    End Property

    Public ReadOnly Property AlignLabelToLeftInstallDateForMeAndIp As DateTimeOffset Implements ISession(Of RnDConnection).AlignLabelToLeftInstallDateForMeAndIp

        Get


            ' A failed lookup leaves the field Nothing, so the next read queries again instead of
            ' reusing the error.
            If _AlignLabelToLeftInstallDateForMeAndIp Is Nothing Then
                Try
                    ' ToList loads every VersionInfo row with this MESSAGE, and First takes the
                    ' first one in the order returned. When no row matches, First throws
                    ' InvalidOperationException.
                    _AlignLabelToLeftInstallDateForMeAndIp = (From m In Context.RndvVersionInfo Where m.MESSAGE = "AlignLabelToLeftInstallDateForMeAndIp"
                                                              Select m.DATE).ToList.First()
                Catch ex As InvalidOperationException
                    ' Turns the missing-row case into a BusinessException with a readable message.
                    ' The original exception is not attached.
                    Throw New BusinessException("Instal date AlignLabelToLeftInstallDateForMeAndIp is not added in the database in VersionInfo")
                End Try

            End If


            ' Value is safe to read at this point, because the field was either already set or was
            ' just set by the query above.
            Return _AlignLabelToLeftInstallDateForMeAndIp.Value

        End Get
    End Property

    Public Property TimeZoneId As TimeZoneId Implements ISession(Of RnDConnection).TimeZoneId
        Get
            Return mSession.TimeZoneId

        End Get
        Set(value As TimeZoneId)
            mSession.TimeZoneId = value
        End Set
    End Property

    ''' <summary>
    ''' Passes the reason and both skip flags through unchanged. Leaving out the optional flags
    ''' sends False for each of them.
    ''' </summary>
    Public Sub SaveChanges(ByVal aReason As String, Optional ByVal aSkipMultiLanguage As Boolean = False, Optional ByVal aSkipAccessRights As Boolean = False) Implements ISession(Of RnDConnection).SaveChanges
        mSession.SaveChanges(aReason, aSkipMultiLanguage, aSkipAccessRights)
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
#Disable Warning IDE0060 ' Remove unused parameter
    Protected Overridable Sub Dispose(disposing As Boolean)
#Enable Warning IDE0060 ' Remove unused parameter
        If Not Me.disposedValue Then

        End If
        ' Setting this flag is the only thing Dispose(Boolean) does. It is set even when the flag
        ' was already True.
        Me.disposedValue = True

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The wrapped session is disposed before the wrapper marks itself disposed. Calling
        ' Dispose a second time forwards it again, because disposedValue is not checked here.
        mSession.Dispose()
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Forwards CleanUp with aCloseConnection as given, then marks the wrapper disposed. It does
    ''' not call Dispose on the wrapped session.
    ''' </summary>
    Friend Sub CleanUp(Optional aCloseConnection As Boolean = True) Implements ISession(Of RnDConnection).CleanUp
        mSession.CleanUp(aCloseConnection)

        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

    Public ReadOnly Property Cache As RnD.BusinessLayer.EF.Common.ThreadSafeCache Implements ISession(Of RnD.Model.EF.RnDConnection).Cache
        Get
            Return mSession.Cache
        End Get
    End Property

    Public ReadOnly Property Authorizer As RnD.BusinessLayer.EF.Authorization.Authorizer Implements ISession(Of RnD.Model.EF.RnDConnection).Authorizer
        Get
            Return mSession.Authorizer
        End Get
    End Property

    Public ReadOnly Property Task As ITaskDetails Implements ISession(Of RnDConnection).Task
        Get
            Return mSession.Task
        End Get
    End Property


    Public ReadOnly Property BrowserGuid As Guid Implements ISession(Of RnDConnection).BrowserGuid
        Get
            Return mSession.BrowserGuid
        End Get
    End Property

    Public ReadOnly Property UserAppLanguagePref As String Implements ISession(Of RnDConnection).UserAppLanguagePref
        Get
            Return mSession.UserAppLanguagePref


        End Get
    End Property

    Public ReadOnly Property Configuration As ISessionConfiguration Implements ISession(Of RnDConnection).Configuration
        Get
            Return mSession.Configuration
        End Get
    End Property

    Public ReadOnly Property ConnectionName As String Implements ISession(Of RnD.Model.EF.RnDConnection).ConnectionName
        Get
            Return mSession.ConnectionName
        End Get
    End Property

    Friend ReadOnly Property EntityConnection As System.Data.Entity.Core.EntityClient.EntityConnection Implements ISession(Of RnD.Model.EF.RnDConnection).EntityConnection
        Get
            Return mSession.EntityConnection
        End Get
    End Property

    ''' <summary>
    ''' The same context instance is used by UserProfiles and AlignLabelToLeftInstallDateForMeAndIp
    ''' for their lazy queries.
    ''' </summary>
    Public ReadOnly Property Context As RnDConnection Implements ISession(Of RnDConnection).Context
        Get
            Return mSession.Context
        End Get
    End Property

    Public ReadOnly Property EventTree As EventTree Implements ISession(Of RnDConnection).EventTree
        Get
            Return mSession.EventTree
        End Get
    End Property

    Public ReadOnly Property IntegrationResponses As List(Of IntegrationResponseObject) Implements ISession(Of RnDConnection).IntegrationResponses
        Get
            Return mSession.IntegrationResponses

        End Get
    End Property

    Public ReadOnly Property CustomizationObjectFactory As ICustomizationObjectFactory Implements ISession(Of RnDConnection).CustomizationObjectFactory

        Get
            ' Returns the factory passed to the constructor, not the wrapped session's own
            ' factory, so the two may differ.
            Return mCustomizationObjectObjectFactory
        End Get
    End Property

    Public ReadOnly Property CustomFunctionResolver As ICustomFunctionResolver Implements ISession(Of RnDConnection).CustomFunctionResolver
        Get
            Return mSession.CustomFunctionResolver


        End Get
    End Property
    Public ReadOnly Property SessionIdentifier As SessionIdentifier Implements ISession(Of RnD.Model.EF.RnDConnection).SessionIdentifier
        Get
            Return mSession.SessionIdentifier
        End Get
    End Property

    Public ReadOnly Property ConnectionIdentifier As String Implements ISession(Of RnDConnection).ConnectionIdentifier
        Get
            Return mSession.ConnectionIdentifier

        End Get
    End Property

    Public ReadOnly Property IsLicenseManagementEnabled As Boolean Implements ISession(Of RnDConnection).IsLicenseManagementEnabled
        Get
            Return mSession.IsLicenseManagementEnabled


        End Get
    End Property


    Public ReadOnly Property StopwatchInstances As StopwatchInstances Implements ISession(Of RnDConnection).StopwatchInstances
        Get
            Return mSession.StopwatchInstances
        End Get
    End Property

    Public ReadOnly Property IsNestedSession As Boolean Implements ISession(Of RnDConnection).IsNestedSession
        Get
            Return mSession.IsNestedSession
        End Get
    End Property

    Public ReadOnly Property IsEventManagerSession As Boolean Implements ISession(Of RnDConnection).IsEventManagerSession
        Get
            Return mSession.IsEventManagerSession
        End Get
    End Property

    ''' <summary>
    ''' Named-lock calls go straight to the wrapped session, and the wrapper keeps no lock state of
    ''' its own.
    ''' </summary>
    Friend Sub AcquireNamedLock(aLockName As String, Optional ByVal aAllowCallsFromSameSession As Boolean = True) Implements ISession(Of RnDConnection).AcquireNamedLock
        mSession.AcquireNamedLock(aLockName, aAllowCallsFromSameSession)
    End Sub

    ''' <summary>
    ''' Forwarded as-is. Any locks released are the ones the wrapped session tracks, however they
    ''' were acquired.
    ''' </summary>
    Friend Sub ReleaseAllNamedLocks() Implements ISession(Of RnDConnection).ReleaseAllNamedLocks
        mSession.ReleaseAllNamedLocks()
    End Sub

    Public Sub ReleaseNamedLock(ByVal aLockName As String) Implements ISession(Of RnDConnection).ReleaseNamedLock
        mSession.ReleaseNamedLock(aLockName)
    End Sub


    ''' <summary>
    ''' Runs the notifications that were queued on the wrapped session, including those added
    ''' through AddAfterSaveChangesNotification on this wrapper.
    ''' </summary>
    Public Sub ExecuteAfterSaveChangeNotifications() Implements ISession(Of RnDConnection).ExecuteAfterSaveChangeNotifications
        mSession.ExecuteAfterSaveChangeNotifications()

    End Sub

    ''' <summary>
    ''' Forwarded to the wrapped session, which holds the schedules queued through
    ''' PutTimedEventSchedule.
    ''' </summary>
    Public Sub ClearTimedEventSchedules() Implements ISession(Of RnDConnection).ClearTimedEventSchedules
        mSession.ClearTimedEventSchedules()
    End Sub

End Class
