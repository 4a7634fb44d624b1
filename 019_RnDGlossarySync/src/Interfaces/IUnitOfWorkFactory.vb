' Creates the per-run services: a unit of work from a connection string and time zone, an event
' manager client by type, and a status modifier bound to one unit of work.
Imports RnD.Common.Enums
Imports RnD.Common.TimeZone
Imports RnD.Model.Repo.Interfaces

Namespace Interfaces
Public Interface IUnitOfWorkFactory
    Function GetUnitOfWork(aConnectionString As String, aTimeZoneId As TimeZoneId, Optional aSourceConnection As String = Nothing, Optional aIsGsmSession As Boolean = False) As IUnitOfWork
    Function GetEventManagerClient(ByVal aEventManagerType As EventManagerType) As IEventManagerClient
    Function GetStatusModifierApi(ByVal aUnitOfWork As IUnitOfWork) As IStatusModifierApi
End Interface
End Namespace
