Imports RnD.API.Procedures
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Model
Imports RnD.Model

Namespace API.Procedures
    ''' <summary>
    ''' Maps the method API interface onto the business factory. Every member that takes an IMethod
    ''' or IMethodCell expects this layer's wrapper and works on its internal DTO.
    ''' </summary>
    Friend Class MethodProcedures : Inherits Procedure : Implements IMethodProcedures
        Public Sub New(aBusinessFactorySession As BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

        Public Sub ChangeStatus(aMethod As IMethod, aStatusId As Decimal, Optional aComment As String = Nothing) Implements IMethodProcedures.ChangeStatus
            Dim lMethod = DirectCast(aMethod, Model.Method)

            ' As for samples, the history comment is written first and only when text is given.
            If Not String.IsNullOrEmpty(aComment) Then
                BusinessObjectFactory.Comment.AddHistoryComment(lMethod.InternalDTO.GetEntity(Of Model.EF.RndvScMe)(BusinessObjectFactory.GenericFactorySession), aComment, True)
            End If

            BusinessObjectFactory.StatusModifier.ModifyStatusWithAllTransitions(aStatusId, lMethod.InternalDTO, False, True, aComment)
        End Sub

        Public Sub CreateMethodCells(aMethod As IMethod) Implements IMethodProcedures.CreateMethodCells
            Dim lMethod = DirectCast(aMethod, Model.Method)
            BusinessObjectFactory.SampleMethodCells.CreateMethodCells(lMethod.InternalDTO)
        End Sub

        ''' <summary>
        ''' The method's DTO carries its sample keys, so the details are created for the sample the
        ''' method belongs to.
        ''' </summary>
        Public Sub CreateMethodDetails(aSample As ISample, aMethod As IMethod) Implements IMethodProcedures.CreateMethodDetails
            Dim lMethod = DirectCast(aMethod, Model.Method)
            BusinessObjectFactory.SampleParameterMethods.CreateMethodDetails(lMethod.InternalDTO)
        End Sub

        Public Function GetExpression(aBody As String) As IExpression Implements IMethodProcedures.GetExpression
            Return New FormulaEvaluator.NCalc.Expression(aBody)
        End Function

        Public Function EvaluateMeasurementRanges(aValue As Double?, aDilutionValue As Double?, aMethodCell As IMethodCell) As FormattedValueDTO Implements IMethodProcedures.EvaluateMeasurementRanges
            Dim lMethodCell = DirectCast(aMethodCell, Model.MethodCell)
            Return BusinessObjectFactory.MeasurementRanges.HandleMeasurementRanges(CType(aValue, Decimal?), aDilutionValue, lMethodCell.InternalDTO)
        End Function

        Public Sub CompleteMethod(aMethod As IMethod) Implements IMethodProcedures.CompleteMethod
            Dim lMethod = DirectCast(aMethod, Model.Method)
            BusinessObjectFactory.SampleParameterMethods.CompleteMethod(lMethod.InternalDTO)
        End Sub

        Public Sub MarkMethodForAssignment(aSampleId As Decimal, aMethod As ITestPlanItem) Implements IMethodProcedures.MarkMethodForAssignment
            BusinessObjectFactory.TestPlan.MarkMethodDefinitionForAssignment(aSampleId, aMethod)
        End Sub

        ''' <summary>
        ''' The frequency is the one of the parameter definition's entry that the test plan item
        ''' names by parameter definition, method definition and sequence, in the parameter
        ''' definition's highest version.
        ''' </summary>
        Public Function GetAssignmentResult(aSampleId As Decimal, aMethod As ITestPlanItem) As Boolean Implements IMethodProcedures.GetAssignmentResult
            Dim lContext = BusinessObjectFactory.GenericFactorySession.Context
            Dim lRndvPrMt = lContext.RndvPrMt.Where(Function(ix) ix.PR = aMethod.ParameterDefinitionId AndAlso ix.MT = aMethod.MethodDefinitionId AndAlso
                                                        ix.SEQ = aMethod.MethodDefinitionSeq).
                                              OrderByDescending(Function(ix) ix.VERSION).FirstOrDefault()
            If lRndvPrMt Is Nothing Then
                Throw New BusinessException("Method Definition '" & aMethod.ShortDescription & "' is not assigned to its parameter definition!")
            End If

            Return BusinessObjectFactory.SampleParameterMethods.GetAssignmentResult(aSampleId, aMethod, lRndvPrMt, BusinessObjectFactory.TimeZone.ClientTimeZoneNow())
        End Function

        ''' <summary>
        ''' The method is reanalysed in place, and the wrapper takes over the resulting DTO.
        ''' </summary>
        Public Function Reanalyze(aMethod As IMethod) As IMethod Implements IMethodProcedures.Reanalyze
            Dim lMethod = DirectCast(aMethod, Model.Method)
            Dim lResult = BusinessObjectFactory.SampleParameterMethods.ReanalyseMethod(lMethod.InternalDTO)
            lMethod.UpdateCopy(lResult)
            Return lMethod
        End Function
    End Class
End Namespace
