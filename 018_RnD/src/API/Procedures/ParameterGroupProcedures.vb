Imports RnD.API.Procedures
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Model

Namespace API.Procedures
    ''' <summary>
    ''' Maps the parameter group API interface onto the business factory. Parameters are assigned
    ''' through the sample's parameter profile assignment, with the group's current parameters
    ''' kept in their order and the new definition inserted at aPosition.
    ''' </summary>
    Friend Class ParameterGroupProcedures : Inherits Procedure : Implements IParameterGroupProcedures
        Public Sub New(aBusinessFactorySession As BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

        ''' <summary>
        ''' The group is reanalysed in place, and the wrapper takes over the resulting DTO.
        ''' </summary>
        Public Function Reanalyse(aParameterGroup As IParameterGroup) As IParameterGroup Implements IParameterGroupProcedures.Reanalyse
            Dim lParameterGroup = DirectCast(aParameterGroup, Model.ParameterGroup)
            Dim lResult = BusinessObjectFactory.SampleParameterGroups.ReanalyseParameterGroup(lParameterGroup.InternalDTO)
            lParameterGroup.UpdateCopy(lResult)
            Return lParameterGroup
        End Function

        Public Sub ChangeStatus(aParameterGroup As IParameterGroup, aStatusId As Decimal, Optional aComment As String = Nothing) Implements IParameterGroupProcedures.ChangeStatus
            Dim lParameterGroup = DirectCast(aParameterGroup, Model.ParameterGroup)

            ' As for samples, the history comment is written first and only when text is given.
            If Not String.IsNullOrEmpty(aComment) Then
                BusinessObjectFactory.Comment.AddHistoryComment(lParameterGroup.InternalDTO.GetEntity(Of Model.EF.RndvScPg)(BusinessObjectFactory.GenericFactorySession), aComment, True)
            End If

            BusinessObjectFactory.StatusModifier.ModifyStatusWithAllTransitions(aStatusId, lParameterGroup.InternalDTO, False, True, aComment)
        End Sub

        ''' <summary>
        ''' Only an active parameter definition with this short description matches.
        ''' </summary>
        Public Sub AssignParameter(aParameterGroup As IParameterGroup, aParameterShortDescription As String, Optional aPosition As Integer = -1) Implements IParameterGroupProcedures.AssignParameter
            Dim lContext = BusinessObjectFactory.GenericFactorySession.Context
            Dim lRndvPr = lContext.RndvPr.Where(Function(ix) ix.SHORT_DESC = aParameterShortDescription AndAlso ix.ACTIVE = Common.Enums.NullableBool.True).SingleOrDefault()
            If lRndvPr Is Nothing Then
                Throw New BusinessException("Parameter Definition with ShortDescription: '" & aParameterShortDescription & "' was not found!")
            End If

            AssignParameter(aParameterGroup, lRndvPr.ID, lRndvPr.VERSION, aPosition)
        End Sub

        ''' <summary>
        ''' A negative position appends after the group's current parameters.
        ''' </summary>
        Public Sub AssignParameter(aParameterGroup As IParameterGroup, aParameterDefinition As Decimal, aVersion As Decimal, Optional aPosition As Integer = -1) Implements IParameterGroupProcedures.AssignParameter
            Dim lParameterGroup = DirectCast(aParameterGroup, Model.ParameterGroup)
            Dim lSampleId = lParameterGroup.Sample.Value

            Dim lParameterGroups = BusinessObjectFactory.SampleParameterGroups.GetMixedDtos(lSampleId).ToList()
            Dim lTarget = lParameterGroups.Single(Function(ix) ix.ParameterGroup = lParameterGroup.ParameterGroup AndAlso ix.ParameterGroupNode = lParameterGroup.ParameterGroupNode)
            Dim lParameters = BusinessObjectFactory.SampleParameters.GetMixedParameters(lSampleId, lParameterGroup.ParameterGroup, lParameterGroup.ParameterGroupNode).ToList()

            Dim lNewParameter As New MixedParameterDTO With {
                .Sample = lSampleId,
                .ParameterGroup = lParameterGroup.ParameterGroup,
                .ParameterGroupNode = lParameterGroup.ParameterGroupNode,
                .ParameterDefinition = aParameterDefinition,
                .ParameterDefinitionVersion = aVersion
            }
            lParameters.Insert(If(aPosition < 0, lParameters.Count, aPosition), lNewParameter)
            For i = 0 To lParameters.Count - 1
                lParameters(i).Position = i
            Next
            lTarget.Parameters = lParameters

            For i = 0 To lParameterGroups.Count - 1
                lParameterGroups(i).Position = i
            Next
            BusinessObjectFactory.Sample.AssignParameterProfiles(lParameterGroups)

            ' The group reloads its parameters on the next read.
            lParameterGroup.ResetParametersCache()
        End Sub

        Public Sub MarkParameterProfileForAssignment(aSampleId As Decimal, aParameterGroup As ITestPlanItem) Implements IParameterGroupProcedures.MarkParameterProfileForAssignment
            BusinessObjectFactory.TestPlan.MarkParameterProfileForAssignment(aSampleId, aParameterGroup)
        End Sub

        ''' <summary>
        ''' The frequency is the one of the sample type's parameter profile entry that the test plan
        ''' item names by profile id and sequence.
        ''' </summary>
        Public Function GetAssignmentResult(aSampleId As Decimal, aParameterGroup As ITestPlanItem) As Boolean Implements IParameterGroupProcedures.GetAssignmentResult
            Dim lContext = BusinessObjectFactory.GenericFactorySession.Context
            Dim lRndvSc = lContext.RndvSc.FindFast(lContext, aSampleId)
            If lRndvSc Is Nothing Then
                Throw New BusinessException("Sample with ID: '" & aSampleId.ToString() & "' was not found!")
            End If

            Dim lRndvStPp = lContext.RndvStPp.Where(Function(ix) ix.ST = lRndvSc.ST AndAlso ix.VERSION = lRndvSc.ST_VERSION AndAlso
                                                        ix.PP = aParameterGroup.ParameterProfileId AndAlso ix.SEQ = aParameterGroup.ParameterProfileSeq).SingleOrDefault()
            If lRndvStPp Is Nothing Then
                Throw New BusinessException("Parameter Profile '" & aParameterGroup.ShortDescription & "' is not assigned to the sample type of sample '" & aSampleId.ToString() & "'!")
            End If

            Return BusinessObjectFactory.SampleParameterGroups.GetAssignmentResult(aSampleId, lRndvStPp, BusinessObjectFactory.TimeZone.ClientTimeZoneNow())
        End Function
    End Class
End Namespace
