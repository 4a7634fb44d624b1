' Declares the info-field reads for an event's info card and node, with aFetchValueList defaulting
' to True. It also declares updating info-field documents from a new and an old DTO.
Imports System.Linq
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Scheduler
    Public Interface ISchedulerEventInfoField
        Function [GetLazy](aEventId As Decimal, aInfoCard As Decimal, aInfoCardNodeNumber As Decimal, Optional aFetchValueList As Boolean = True) As IQueryable(Of InfoFieldFullDTO)
        Sub UpdateInfoFieldDocuments(aNewInfoFieldDto As InfoFieldDTO, aOldInfoFieldDto As InfoFieldDTO)
        ''' <summary>
        ''' The info fields of one event, with their values.
        ''' </summary>
        Function GetSchedulerEventInfoFields(aEventId As Decimal) As List(Of InfoFieldForSchedulerEventsDTO)
    End Interface
End Namespace
