Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model
Imports RnD.Model.BaseTypes

Namespace API.Procedures
    ''' <summary>
    ''' Parameters are assigned either by short description or by definition id and version, and
    ''' aPosition defaults to -1 in both. MarkParameterProfileForAssignment must precede
    ''' GetAssignmentResult for the same sample and item.
    ''' </summary>
    Public Interface IParameterGroupProcedures
        ''' <summary>
        ''' Performs the initialization procedure on the parameter group and returns the parameter group
        ''' </summary>
        ''' <param name="aParameterGroup">The parameter group.</param>
        ''' <returns>The <paramref name="aParameterGroup">parameter group</paramref></returns>
        ''' <remarks>The performed procedures are:
        ''' <see cref="CreateParameterRecord">Create Parameter Record</see>.
        ''' </remarks>
        Function Reanalyse(aParameterGroup As IParameterGroup) As IParameterGroup

        Sub ChangeStatus(aParameterGroup As IParameterGroup, aStatusId As Decimal, Optional aComment As String = Nothing)

        Sub AssignParameter(aParameterGroup As IParameterGroup, aParameterShortDescription As String, Optional aPosition As Integer = -1)
        Sub AssignParameter(aParameterGroup As IParameterGroup, aParameterDefinition As Decimal, aVersion As Decimal, Optional aPosition As Integer = -1)
        Sub MarkParameterProfileForAssignment(aSampleId As Decimal, aParameterGroup As ITestPlanItem)
        Function GetAssignmentResult(aSampleId As Decimal, aParameterGroup As ITestPlanItem) As Boolean
    End Interface
End Namespace
