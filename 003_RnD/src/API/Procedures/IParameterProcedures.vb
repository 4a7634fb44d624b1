' Declares operations on a single parameter. They re-run its initialization and change its status.
' They also attach methods at an optional position, mark the parameter for assignment to a sample
' and read back that assignment outcome.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model
Imports RnD.Model.BaseTypes

Namespace API.Procedures
    Public Interface IParameterProcedures
        ''' <summary>
        ''' Performs the initialization procedure on the parameter and returns the parameter
        ''' </summary>
        ''' <param name="aParameter">The parameter.</param>
        ''' <returns>The <paramref name="aParameter">parameter</paramref></returns>
        ''' <remarks></remarks>
        Function Reanalyse(aParameter As IParameter) As IParameter

        Sub ChangeStatus(aParameter As IParameter, aStatusId As Decimal, Optional aComment As String = Nothing)

        ''' <summary>
        ''' The two AssignMethod overloads identify the method either by short description or by
        ''' definition id plus version, and aPosition defaults to -1.
        ''' </summary>
        Sub AssignMethod(aParameter As IParameter, aMethodShortDescription As String, Optional aPosition As Integer = -1)
        Sub AssignMethod(aParameter As IParameter, aMethodDefinition As Decimal, aVersion As Decimal, Optional aPosition As Integer = -1)
        ''' <summary>
        ''' GetAssignmentResult takes the same sample id and test plan item, pairing with
        ''' MarkParameterForAssignment as the method procedures document for their counterparts.
        ''' </summary>
        Sub MarkParameterForAssignment(aSampleId As Decimal, aParameter As ITestPlanItem)
        Function GetAssignmentResult(aSampleId As Decimal, aParameter As ITestPlanItem) As Boolean
    End Interface
End Namespace
