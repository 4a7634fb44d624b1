' Exposes scheduler events to API callers by fetching a SchedulerEventFullDTO through the
' business-layer session cache and wrapping it together with the API reference.
Imports RnD.API.Interfaces.Procedures
Imports RnD.API.Procedures
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model

Namespace API.Procedures
    Friend Class SchedulerEventProcedures : Inherits Procedure : Implements ISchedulerEventProcedures
        Public Sub New(aBusinessFactorySession As BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

        Public Function GetSchedulerEvent(aEventId As Decimal?) As ISchedulerEvent Implements ISchedulerEventProcedures.GetSchedulerEvent
            ' aEventId.Value throws InvalidOperationException when no ID is given, before any
            ' cache access.
            Return New SchedulerEvent(GetEventInternal(aEventId.Value), API)
        End Function

        Private Function GetEventInternal(aEventId As Decimal) As SchedulerEventFullDTO
            Dim lSession = DirectCast(BusinessObjectFactory.GenericFactorySession, IBusinessLayerSession)
            ' GetOrAddSchedulerEventDTO returns the cached event DTO or loads it through
            ' BusinessObjectFactory and keeps it for later calls in the same session.
            Return lSession.Cache.GetOrAddSchedulerEventDTO(aEventId, BusinessObjectFactory)
        End Function
    End Class
End Namespace
