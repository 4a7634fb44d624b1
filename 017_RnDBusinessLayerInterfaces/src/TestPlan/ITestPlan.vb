' Declares test-plan operations keyed by an ObjectType and an args string. They read the plan with
' OData options, list assignable parameter profiles, list the child parameter and method
' definitions of a parent item, and assign the chosen items. They also mark profiles, parameters
' or methods for assignment to a sample id.
Imports System.Web.Http.OData.Query
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace TestPlan
    Public Interface ITestPlan
        Function GetFull(ByVal type As ObjectType, args As String, queryOptions As ODataQueryOptions(Of ITestPlanItem)) As List(Of ITestPlanItem)
        Function GetAssignableParameterProfiles(ByVal type As ObjectType, args As String) As List(Of ITestPlanItem)
        Function GetChildParameterDefinitions(ByVal parentItem As ITestPlanItem, ByVal type As ObjectType, args As String) As List(Of ITestPlanItem)
        Function GetChildMethodDefinitions(ByVal parentItem As ITestPlanItem, ByVal type As ObjectType, args As String) As List(Of ITestPlanItem)
        Sub AssignTestPlan(ByVal type As ObjectType, args As String, assignedItems As List(Of ITestPlanItem))
        Sub MarkParameterProfileForAssignment(ByVal aSampleId As Decimal, ByVal aParameterProfile As ITestPlanItem)
        Sub MarkParameterDefinitionForAssignment(ByVal aSampleId As Decimal, ByVal aParameter As ITestPlanItem)
        Sub MarkMethodDefinitionForAssignment(ByVal aSampleId As Decimal, ByVal aMethod As ITestPlanItem)
    End Interface
End Namespace
