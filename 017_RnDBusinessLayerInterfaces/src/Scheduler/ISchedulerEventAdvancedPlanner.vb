' Declares planning across schedules for a date range, optionally limited to one scheduler group,
' and attaching the planned test plans. The return type of PlanAllSchedules matches the argument
' of AttachTestPlans.
Imports System.Collections.Generic
Imports RnD.Common.Interfaces

Namespace Scheduler
    Public Interface ISchedulerEventAdvancedPlanner
        Function PlanAllSchedules(aStartDate As DateTime, aEndDate As DateTime, Optional aSchedulerGroup As String = Nothing) As List(Of KeyValuePair(Of Decimal, List(Of ITestPlanItem)))
        Sub AttachTestPlans(aSamplesAndTestPlans As List(Of KeyValuePair(Of Decimal, List(Of ITestPlanItem))))
    End Interface
End Namespace
