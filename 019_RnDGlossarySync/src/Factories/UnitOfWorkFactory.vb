' Creates the collaborators of a sync run: a UnitOfWork over the given connection, an
' EventManagerClient for a chosen type, and a StatusModifierApi built from a unit of work. Each
' call builds a new instance; nothing is cached or shared between calls.
Imports RnD.Common.TimeZone
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Glossary.Sync.EventManagerConnection
Imports RnD.Glossary.Sync.BusinessLayerApi
Imports RnD.Model.Repo
Imports RnD.Model.Repo.UOW
Imports RnD.Model.Repo.Interfaces
Imports RnD.Common.Enums

Namespace Factories
Public Class UnitOfWorkFactory
    Implements IUnitOfWorkFactory

    Public Sub New()
    End Sub

    Public Overloads Function GetUnitOfWork(aConnectionString As String, aTimeZoneId As TimeZoneId, Optional aSourceConnection As String = Nothing, Optional aIsGsmSession As Boolean = False) As IUnitOfWork Implements IUnitOfWorkFactory.GetUnitOfWork
        Return New UnitOfWork(aConnectionString, aTimeZoneId, aSourceConnection, aIsGsmSession)
    End Function

    Public Function GetEventManagerClient(aEventManagerType As EventManagerType) As IEventManagerClient Implements IUnitOfWorkFactory.GetEventManagerClient
        Return New EventManagerClient(aEventManagerType)
    End Function

    Public Function GetStatusModifierApi(aUnitOfWork As IUnitOfWork) As IStatusModifierApi Implements IUnitOfWorkFactory.GetStatusModifierApi
        ' Builds the API from aUnitOfWork.Session, so aUnitOfWork must not be Nothing.
        Return New StatusModifierApi(aUnitOfWork.Session)
    End Function
End Class
End Namespace
