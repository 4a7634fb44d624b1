' Declares the scheduler operations: lazy and header reads, assigned event templates, event task
' keys, scheduler groups, creation from a scheduler type id and version, and two updates that each
' take the new and the old scheduler.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Scheduler
    Public Interface IScheduler

        Function GetSchedulerLazy(id As [Decimal]) As SchedulerFullDTO

        Function GetAssignedEventTemplateHeaders(ID As [Decimal]) As IEnumerable(Of EventTemplateHeaderDTO)

        Function GetSchedulerEventTaskKeys(ID As [Decimal]) As IEnumerable(Of TaskKeyDTO)

        Function GetSchedulerGroups() As IEnumerable(Of SchedulerGroupDTO)

        Function [GetHeader](aSchedulerId As Decimal?) As SchedulerHeaderDTO

        Sub UpdateScheduler(aNewScheduler As SchedulerFullDTO, aOldScheduler As SchedulerFullDTO)

        Sub UpdateSchedulerStandardProperties(aNewScheduler As SchedulerFullDTO, aOldScheduler As SchedulerFullDTO)

        Function Create(aSchedulerTypeId As Decimal?, aSchedulerTypeVersion As Decimal?) As SchedulerFullDTO
    End Interface
End Namespace
