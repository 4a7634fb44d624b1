Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.BusinessLayer.EF.EventManager

Namespace Interfaces

''' <summary>
''' A session wraps a DbContext and is disposable. Dispose of every session it creates or receives.
''' </summary>
Public Interface ISession(Of TContext As System.Data.Entity.DbContext)
    Inherits IDisposable, IBusinessLayerSession

    Sub PutTimedEventSchedule(aSchedule As TimedEventSchedule)
    Sub ClearTimedEventSchedules()

    ''' <summary>
    ''' Notifications queued here wait until ExecuteAfterSaveChangeNotifications is called.
    ''' </summary>
    Sub AddAfterSaveChangesNotification(ByVal aNotification As MessageDispatcher.NotficationMessage)
    Sub ExecuteAfterSaveChangeNotifications()

    'acquires a named lock for the entire session 
    Sub AcquireNamedLock(ByVal aLockName As String, Optional aAllowCallsFromSameSession As Boolean = True)
    ''' <summary>
    ''' Releases every lock taken through AcquireNamedLock, while ReleaseNamedLock frees one lock by
    ''' name.
    ''' </summary>
    Sub ReleaseAllNamedLocks()
    Sub ReleaseNamedLock(ByVal aLockName As String)

    'closes the connection to the RnDFramework
    Sub CleanUp(Optional aCloseConnection As Boolean = True)

End Interface
End Namespace
