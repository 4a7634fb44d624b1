' Defines what a business-layer session exposes: an EF context of type TContext with its
' connection and identifiers, licensing, events, customization, timing and language, plus switches
' for saving and for authorization. The non-generic IBusinessLayerSession lets code reach the
' cache and the authorizer without naming TContext. Sessions are disposable. Named locks, timed
' event schedules and after-save notifications are held on the session, and paired calls release,
' clear or run them.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.Interfaces.CustomFunctions
Imports RnD.Common.Model

''' <summary>
''' What the scripting API reads from a factory's session without knowing its context type: the
''' session's cache and its authorizer.
''' </summary>
Public Interface IBusinessLayerSession

    ReadOnly Property Cache As Common.ThreadSafeCache
    ReadOnly Property Authorizer As Authorization.Authorizer

End Interface

Namespace Interfaces

''' <summary>
''' TContext must derive from DbContext; the interface also inherits the ISession of another
''' namespace.
''' </summary>
Public Interface ISession(Of TContext As System.Data.Entity.DbContext)
    Inherits IDisposable, IBusinessLayerSession, Global.RnD.BusinessLayer.Interfaces.ISession

    ReadOnly Property Context As TContext
    ReadOnly Property EntityConnection As System.Data.Entity.Core.EntityClient.EntityConnection
    ReadOnly Property ConnectionIdentifier As String
    ReadOnly Property SessionIdentifier As Global.RnD.Model.EF.SessionIdentifier
    ReadOnly Property Licenses As IRnDSuiteLicenses
    ReadOnly Property IsLicenseManagementEnabled As Boolean
    ReadOnly Property EventTree As EventTree
    ReadOnly Property CustomizationObjectFactory As ICustomizationObjectFactory
    ReadOnly Property CustomFunctionResolver As ICustomFunctionResolver
    ReadOnly Property IntegrationResponses As List(Of IntegrationResponseObject)
    ReadOnly Property StopwatchInstances As StopwatchInstances
    ReadOnly Property InstantiationDate As DateTimeOffset
    ReadOnly Property LanguageId As Decimal
    ReadOnly Property UnderlyingTransactionIds As List(Of Long)
    ''' <summary>
    ''' These two are settable, so callers can switch saving and authorization checks on or off for
    ''' this session.
    ''' </summary>
    Property SaveChangesDisabled As Boolean
    Property DisableAuthorizationCheck As Boolean

    Sub PutTimedEventSchedule(aSchedule As TimedEventSchedule)
    Sub ClearTimedEventSchedules()

    ''' <summary>
    ''' Paired with ExecuteAfterSaveChangeNotifications, which runs the notifications added here.
    ''' </summary>
    Sub AddAfterSaveChangesNotification(ByVal aNotification As MessageDispatcher.NotficationMessage)
    Sub ExecuteAfterSaveChangeNotifications()

    'acquires a named lock for the entire session 
    Sub AcquireNamedLock(ByVal aLockName As String, Optional aAllowCallsFromSameSession As Boolean = True)
    ''' <summary>
    ''' Releases every named lock, or one lock by name, taken with AcquireNamedLock.
    ''' </summary>
    Sub ReleaseAllNamedLocks()
    Sub ReleaseNamedLock(ByVal aLockName As String)

    'closes the connection to the RnDFramework
    Sub CleanUp(Optional aCloseConnection As Boolean = True)

End Interface
End Namespace
