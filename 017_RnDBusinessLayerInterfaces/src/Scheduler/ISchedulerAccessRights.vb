' Declares reading a scheduler's access rights and saving them from a new and an old scheduler.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Scheduler
    Public Interface ISchedulerAccessRights
        Function [GetHeaders](aSchedulerId As Decimal?) As List(Of AccessRightDTO)
        Sub UpdateAccessRights(aNewScheduler As SchedulerFullDTO, aOldScheduler As SchedulerFullDTO)
    End Interface
End Namespace
