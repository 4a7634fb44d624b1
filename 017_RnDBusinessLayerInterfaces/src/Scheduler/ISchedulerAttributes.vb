' Declares reading a scheduler's attributes, saving them from a new and old scheduler pair, and
' assigning a single attribute.
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.Linq

Namespace Scheduler
    Public Interface ISchedulerAttributes
        Function GetHeaders(aSchedulerId As Decimal?) As IQueryable(Of AttributeDTO)
        Sub UpdateAttributes(aNewScheduler As SchedulerFullDTO, aOldScheduler As SchedulerFullDTO)
        Sub AssignAttribute(aAttributeDTO As AttributeDTO)
    End Interface
End Namespace
