Imports RnD.API.Procedures
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Model

Namespace API.Procedures
    ''' <summary>
    ''' Maps the parameter API interface onto the business factory. Methods are assigned through
    ''' the sample's parameter profile assignment, with the parameter's current methods kept in
    ''' their order and the new definition inserted at aPosition.
    ''' </summary>
    Friend Class ParameterProcedures : Inherits Procedure : Implements IParameterProcedures
        Public Sub New(aBusinessFactorySession As BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

        ''' <summary>
        ''' The parameter is reanalysed in place, and the wrapper takes over the resulting DTO.
        ''' </summary>
        Public Function Reanalyse(aParameter As IParameter) As IParameter Implements IParameterProcedures.Reanalyse
            Dim lParameter = DirectCast(aParameter, Model.Parameter)
            Dim lResult = BusinessObjectFactory.SampleParameters.ReanalyseParameter(lParameter.InternalDTO)
            lParameter.UpdateCopy(lResult)
            Return lParameter
        End Function

        Public Sub ChangeStatus(aParameter As IParameter, aStatusId As Decimal, Optional aComment As String = Nothing) Implements IParameterProcedures.ChangeStatus
            Dim lParameter = DirectCast(aParameter, Model.Parameter)

            ' As for samples, the history comment is written first and only when text is given.
            If Not String.IsNullOrEmpty(aComment) Then
                BusinessObjectFactory.Comment.AddHistoryComment(lParameter.InternalDTO.GetEntity(Of Model.EF.RndvScPa)(BusinessObjectFactory.GenericFactorySession), aComment, True)
            End If

            BusinessObjectFactory.StatusModifier.ModifyStatusWithAllTransitions(aStatusId, lParameter.InternalDTO, False, True, aComment)
        End Sub

        ''' <summary>
        ''' Only an active method definition with this short description matches.
        ''' </summary>
        Public Sub AssignMethod(aParameter As IParameter, aMethodShortDescription As String, Optional aPosition As Integer = -1) Implements IParameterProcedures.AssignMethod
            Dim lContext = BusinessObjectFactory.GenericFactorySession.Context
            Dim lRndvMt = lContext.RndvMt.Where(Function(ix) ix.SHORT_DESC = aMethodShortDescription AndAlso ix.ACTIVE = Common.Enums.NullableBool.True).SingleOrDefault()
            If lRndvMt Is Nothing Then
                Throw New BusinessException("Method Definition with ShortDescription: '" & aMethodShortDescription & "' was not found!")
            End If

            AssignMethod(aParameter, lRndvMt.ID, lRndvMt.VERSION, aPosition)
        End Sub

        ''' <summary>
        ''' A negative position appends after the parameter's current methods.
        ''' </summary>
        Public Sub AssignMethod(aParameter As IParameter, aMethodDefinition As Decimal, aVersion As Decimal, Optional aPosition As Integer = -1) Implements IParameterProcedures.AssignMethod
            Dim lParameter = DirectCast(aParameter, Model.Parameter)
            Dim lSampleId = lParameter.Sample.Value

            Dim lParameterGroups = BusinessObjectFactory.SampleParameterGroups.GetMixedDtos(lSampleId).ToList()
            Dim lGroup = lParameterGroups.Single(Function(ix) ix.ParameterGroup = lParameter.ParameterGroup AndAlso ix.ParameterGroupNode = lParameter.ParameterGroupNode)
            lGroup.Parameters = BusinessObjectFactory.SampleParameters.GetMixedParameters(lSampleId, lParameter.ParameterGroup, lParameter.ParameterGroupNode).ToList()
            Dim lTarget = lGroup.Parameters.Single(Function(ix) ix.Parameter = lParameter.Parameter AndAlso ix.ParameterNode = lParameter.ParameterNode)
            Dim lMethods = BusinessObjectFactory.SampleParameterMethods.GetMethods(lSampleId, lParameter.ParameterGroup, lParameter.ParameterGroupNode, lParameter.Parameter, lParameter.ParameterNode).ToList()

            Dim lNewMethod As New MixedMethodDTO With {
                .Sample = lSampleId,
                .ParameterGroup = lParameter.ParameterGroup,
                .ParameterGroupNode = lParameter.ParameterGroupNode,
                .Parameter = lParameter.Parameter,
                .ParameterNode = lParameter.ParameterNode,
                .MethodDefinition = aMethodDefinition,
                .MethodDefinitionVersion = aVersion
            }
            lMethods.Insert(If(aPosition < 0, lMethods.Count, aPosition), lNewMethod)
            For i = 0 To lMethods.Count - 1
                lMethods(i).Position = i
            Next
            lTarget.Methods = lMethods

            For i = 0 To lGroup.Parameters.Count - 1
                lGroup.Parameters(i).Position = i
            Next
            For i = 0 To lParameterGroups.Count - 1
                lParameterGroups(i).Position = i
            Next
            BusinessObjectFactory.Sample.AssignParameterProfiles(lParameterGroups)

            ' The parameter reloads its methods on the next read.
            lParameter.ResetMethodsCache()
        End Sub

        Public Sub MarkParameterForAssignment(aSampleId As Decimal, aParameter As ITestPlanItem) Implements IParameterProcedures.MarkParameterForAssignment
            BusinessObjectFactory.TestPlan.MarkParameterDefinitionForAssignment(aSampleId, aParameter)
        End Sub

        ''' <summary>
        ''' The frequency is the one of the parameter profile's entry that the test plan item names
        ''' by profile, parameter definition and sequence, in the profile's highest version.
        ''' </summary>
        Public Function GetAssignmentResult(aSampleId As Decimal, aParameter As ITestPlanItem) As Boolean Implements IParameterProcedures.GetAssignmentResult
            Dim lContext = BusinessObjectFactory.GenericFactorySession.Context
            Dim lRndvPpPr = lContext.RndvPpPr.Where(Function(ix) ix.PP = aParameter.ParameterProfileId AndAlso ix.PR = aParameter.ParameterDefinitionId AndAlso
                                                        ix.SEQ = aParameter.ParameterDefinitionSeq).
                                              OrderByDescending(Function(ix) ix.VERSION).FirstOrDefault()
            If lRndvPpPr Is Nothing Then
                Throw New BusinessException("Parameter Definition '" & aParameter.ShortDescription & "' is not assigned to its parameter profile!")
            End If

            Return BusinessObjectFactory.SampleParameters.GetAssignmentResult(aSampleId, aParameter, lRndvPpPr, BusinessObjectFactory.TimeZone.ClientTimeZoneNow())
        End Function
    End Class
End Namespace
