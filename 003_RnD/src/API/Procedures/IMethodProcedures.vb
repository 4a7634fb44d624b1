Imports RnD.Common.Interfaces
Imports RnD.Common.Model
Imports RnD.Model
Imports RnD.Model.BaseTypes

Namespace API.Procedures
    ''' <summary>
    ''' CreateMethodDetails creates records for each existing method cell, so CreateMethodCells must
    ''' have run for that method first. MarkMethodForAssignment must come before
    ''' GetAssignmentResult, with the same sample id and test plan item, because the result read
    ''' back is the one that the mark produced. Reanalyze returns the same method instance it was
    ''' given, so the result can be chained or ignored.
    ''' </summary>
    Public Interface IMethodProcedures
        Sub ChangeStatus(aMethod As IMethod, aStatusId As Decimal, Optional aComment As String = Nothing)

        ''' <summary>
        ''' A procedure that creates all the target table records for the method. All records are linked to the method method cell information.
        ''' </summary>
        ''' <param name="aMethod">The method for which to create the target table records.</param>
        Sub CreateMethodCells(aMethod As IMethod)

        ''' <summary>
        ''' Creates the methoddetail records for each methodcell for the given sample and method
        ''' </summary>
        ''' <param name="aSample">The sample</param>
        ''' <param name="aMethod">The method</param>
        Sub CreateMethodDetails(aSample As ISample, aMethod As IMethod)

        ''' <summary>
        ''' Gets the expression from the body
        ''' </summary>
        ''' <param name="aBody">The expression</param>
        Function GetExpression(aBody As String) As IExpression

        ''' <summary>
        ''' Check the value against the SSAI ranges of the method cell
        ''' </summary>
        ''' <param name="aValue">The result value</param>
        ''' <param name="aDilutionValue">The result dilution value</param>
        ''' <param name="aMethodCell">The method cell</param>
        Function EvaluateMeasurementRanges(aValue As Double?, aDilutionValue As Double?, aMethodCell As IMethodCell) As FormattedValueDTO

        ''' <summary>
        ''' Complete the method by processing the results that where entered, in row order of the target table
        ''' To process the results using other sorting, handle this in the script and change the processing so that it takes and evaluates the results in a different order.
        ''' </summary>
        ''' <param name="aMethod">The method to process completion on</param>
        Sub CompleteMethod(aMethod As IMethod)

        ''' <summary>
        ''' Marks the given Method for the given sample for assignment
        ''' </summary>
        ''' <param name="aSampleId">The sample id</param>
        ''' <param name="aMethod">The method</param>
        Sub MarkMethodForAssignment(aSampleId As Decimal, aMethod As ITestPlanItem)

        ''' <summary>
        ''' Gets the result that we just marked for assignment by MarkMethodForAssignment
        ''' </summary>
        ''' <param name="aSampleId">The sample id</param>
        ''' <param name="aMethod">The method</param>
        ''' <returns>The result</returns>
        Function GetAssignmentResult(aSampleId As Decimal, aMethod As ITestPlanItem) As Boolean

        ''' <summary>
        ''' Re-Performs the initial <see cref="EventType">INITIAL</see> lifecycle event, and returns the method.
        ''' </summary>
        ''' <param name="aMethod">The method to work on.</param>
        ''' <returns><paramref name="aMethod"/></returns>
        ''' <remarks></remarks>
        Function Reanalyze(aMethod As IMethod) As IMethod

    End Interface
End Namespace
