' Supplies the persistence hooks that SavableBusinessObject overrides for sample parameters. These
' hooks add, update and re-read the parameter row, save its attributes, create child method
' details and raise a saved notification. Add and update are delegated to AddParameter and
' UpdateParameter, each tagged with its own event type. SetParametersForAssignment separately
' turns an assignable parameter profile into parameter stubs that are stored on a parameter group
' stub. The stubs are then ready to be saved through these hooks.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Core
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common.Cloning
Imports RnD.Common.Exceptions
Imports RnD.Common.Extensions
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Common

Namespace Sample
Partial Public Class SampleParameters
    Inherits SavableBusinessObject(Of ParameterStubBase, ParameterStub, ParameterFullDTO)
    Implements ISampleParameters

    ''' <summary>
    ''' The numbers the assignment rules compare with: no minimum number of results (-1), the
    ''' slash ('/') parameter placeholder (-6) and no node or id yet (0).
    ''' </summary>
    Private Const NUMBER_MINUS_ONE As Decimal = -1D
    Private Const NUMBER_MINUS_SIX As Decimal = -6D
    Private Const NUMBER_ZERO As Decimal = 0D

#Region "IPersistable Implementation"

    ''' <summary>
    ''' Updates go through UpdateParameter tagged with ParameterUpdated, and UpdateStub reuses this
    ''' same path.
    ''' </summary>
    Protected Overrides Function UpdateEntity(aStubToUpdate As ParameterStub) As ParameterFullDTO
        Return UpdateParameter(aStubToUpdate, EventType.ParameterUpdated)
    End Function

    ''' <summary>
    ''' Adds go through AddParameter tagged with ParameterCreated.
    ''' </summary>
    Protected Overrides Function AddEntity(aStubToAdd As ParameterStub) As ParameterFullDTO
        Return AddParameter(aStubToAdd, EventType.ParameterCreated)
    End Function

    Protected Overrides Function GetEntity(aStubToGet As ParameterStub) As ParameterFullDTO
        ' The row is found by its five-part key in this order: sample, group, group node,
        ' parameter and parameter node. The trailing remark notes that no related data is
        ' prefetched.
        Dim lParameter = Session.Context.RndvScPa.FindFast(Session.Context,
                                                        {aStubToGet.SampleId, aStubToGet.ParameterGroup, aStubToGet.ParameterGroupNode, aStubToGet.Parameter, aStubToGet.ParameterNode}) 'NO prefetch
        Dim lResult = CustomMapper.RndvScPa_FullDtoCompiled(lParameter)
        ' Position is not stored on the row, so it is copied from the stub and the returned DTO
        ' keeps the caller's ordering.
        lResult.Position = aStubToGet.Position

        Return lResult
    End Function

    Protected Overrides Sub InitAndSaveAttributes(aStubToSave As ParameterStub, aResult As ParameterFullDTO)
        ' The saved attributes are attached to the result so the caller gets them together with
        ' the parameter.
        Dim lAttributes = Attributes.InitAndSaveParameterAttributes(aStubToSave)
        aResult.Attributes = lAttributes
    End Sub

    Protected Overrides Sub CreateChildDetails(aStub As ParameterStub, aResult As ParameterFullDTO)
        ' Only a stub with at least one method triggers the configuration lookup and method
        ' creation. A null or empty list leaves aResult.Methods as it was.
        If aStub.Methods IsNot Nothing AndAlso aStub.Methods.Any() Then
            'get 'Methods' application configuration value
            Dim lValue = (From lMdObject In Session.Context.RndvObjects Where lMdObject.DESCRIPTION = "Methods" Select lMdObject.LOG_HS).FirstOrDefault
            'apply default application configuration to all method stubs
            For Each lMethodStub In aStub.Methods
                ' Only methods whose LogHistory is Undefined take the LOG_HS value of the
                ' "Methods" object. An explicit True or False from the caller is kept. If no such
                ' object exists, FirstOrDefault yields the default of that value's type.
                If lMethodStub.LogHistory = NullableBool.Undefined Then
                    lMethodStub.LogHistory = lValue
                End If
            Next

            ' Methods are created after the defaults are applied, so each one is created with its
            ' resolved LogHistory.
            Dim lRetVal = Methods.CreateDetails(aStub.Methods)
            aResult.Methods = lRetVal.AsQueryable
        End If
    End Sub

    Protected Overrides Function GetEventDetails(aStub As ParameterStub) As String
        ' For example, sample S1, group node 2, profile version 1 and parameter 5 give
        ' "sc=S1#pgnode=2#pp_version=1#pa=5", formatted with CustomConstants.Culture.
        Return String.Format(CustomConstants.Culture, "sc={0}#pgnode={1}#pp_version={2}#pa={3}", aStub.SampleId, aStub.ParameterGroupNode, aStub.ParameterProfileVersion, aStub.Parameter)
    End Function

    Protected Overrides Sub PreProcess(aStubToProcess As ParameterStub)
        ' Specs are initialised only for inserts and assignments. Stubs with any other modify flag
        ' skip InitParameterSpecs.
        If aStubToProcess.ModifyFlag = ModifyFlag.Insert OrElse
                aStubToProcess.ModifyFlag = ModifyFlag.Assignment OrElse
                aStubToProcess.ModifyFlag = ModifyFlag.Assignment OrElse
                aStubToProcess.ModifyFlag = ModifyFlag.Assignment OrElse
                aStubToProcess.ModifyFlag = ModifyFlag.Assignment Then
            InitParameterSpecs(aStubToProcess)
        End If

        ' The notification is keyed like the table row. The .Value reads require the group, group
        ' node, parameter and parameter node to be present when PreProcess runs.
        RaiseStubSaved({aStubToProcess.SampleId, aStubToProcess.ParameterGroup.Value, aStubToProcess.ParameterGroupNode.Value, aStubToProcess.Parameter.Value, aStubToProcess.ParameterNode.Value},
                       aStubToProcess.ModifyFlag,
                       GetType(RnD.Model.EF.RndvScPa))
    End Sub

    Protected Overrides Sub PostProcess(aStubToSave As ParameterStub, aResult As ParameterFullDTO)
        If aStubToSave.ModifyFlag.Equals(ModifyFlag.Insert) AndAlso
                aStubToSave.MinimumNumberOfResults = NUMBER_MINUS_ONE Then
            'force load all methods that are going to be assigned
            Dim lAssignedMethods = Session.Context.RndvScPa.Local
        End If
    End Sub

    Friend Overrides Function InitializeDetails(aInitializer As ParameterStubBase, aModifyFlag As ModifyFlag,
                                       Optional aContext As List(Of ContextKeyDTO) = Nothing) As ICollection(Of ParameterStub)
        ' Builds the stubs through InitParameterGroupDetails from the initializer and the modify
        ' flag.
        Return InitParameterGroupDetails(aInitializer, aModifyFlag)
    End Function

    Protected Overrides Sub CreateAdditionalDetails(aStubs As IEnumerable(Of ParameterStub))
    End Sub

#End Region

#Region "IStubSavableCustomEvents Implementation"
    ''' <summary>
    ''' Updates a parameter and parameter attributes and their saved status.
    ''' </summary>
    ''' <param name="aStubToUpdate">Contains parameter data.</param>
    ''' <returns>The updated parameter fully populated.</returns>
    Friend Function UpdateStub(aStubToUpdate As ParameterStub) As ParameterFullDTO
        ' Gives friend callers the same update path as UpdateEntity, so the update is tagged
        ' ParameterUpdated either way.
        Return UpdateEntity(aStubToUpdate)
    End Function

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Builds one stub per profile parameter. Definition parameters become inserts filled from
    ''' their definition row, or slash stubs when the definition id is -6. Non-definition parameters
    ''' become updates based on the existing sample parameter row. All stubs then take the sample,
    ''' group, group node and profile version of lReturnStub.
    ''' </summary>
    Friend Sub SetParametersForAssignment(aAssignableParameterProfileDTO As MixedParameterGroupDTO, lReturnStub As ParameterGroupStub)
        ' With no parameters, lReturnStub keeps its previous Parameters and Position.
        If aAssignableParameterProfileDTO.Parameters IsNot Nothing AndAlso aAssignableParameterProfileDTO.Parameters.Any Then
            Dim lNewParametersList = New List(Of ParameterStub)
            ' Sorting by Position makes the stubs be built and listed in profile order.
            For Each lNewParameterFromDefinitionParamProf In (From x In aAssignableParameterProfileDTO.Parameters Order By x.Position)
                Dim lNewParameter = GetInitialisedParameterStub()
                ' The sample is written onto the source DTO before mapping, so the mapped stub
                ' carries the profile's sample.
                lNewParameterFromDefinitionParamProf.Sample = aAssignableParameterProfileDTO.Sample
                CustomMapper.Map(lNewParameterFromDefinitionParamProf, lNewParameter)
                ' Definition version and sequence are set explicitly after the map.
                lNewParameter.ParameterDefinitionVersion = lNewParameterFromDefinitionParamProf.ParameterDefinitionVersion
                lNewParameter.Sequence = lNewParameterFromDefinitionParamProf.ParameterDefinitionSequence
                If lNewParameterFromDefinitionParamProf.IsDefinition Then
                    'the parameter inserted on the sample is definition
                    Log.InfoFormat("Parameter '{0}' with version '{1}' is definition.", lNewParameterFromDefinitionParamProf.ParameterDefinition, lNewParameterFromDefinitionParamProf.ParameterDefinitionVersion)
                    ' The slash placeholder skips both the definition lookup and the life cycle
                    ' resolution below.
                    If lNewParameterFromDefinitionParamProf.ParameterDefinition = NUMBER_MINUS_SIX Then
                        'set slash parameters
                        SetSlashParameterStub(lNewParameterFromDefinitionParamProf, lNewParameter)
                    Else
                        'if a 'reset assign group' call, then set the parameter with the assignment frequency of the node if required
                        If lReturnStub.ConfirmAssign = NullableBool.True AndAlso lReturnStub.ParameterGroupNode <> NUMBER_ZERO Then
                            ' For a reset assign (ConfirmAssign True) on an existing group node
                            ' (node not 0), the stub is replaced by one built from that node's
                            ' group row, so it carries the node's assignment frequency. The
                            ' earlier mapping on the old stub is dropped with it.
                            lNewParameter = GetParameterStubWithAssignmentFrequency(Session.Context.RndvScPg.FindFast(Session.Context, {lReturnStub.SampleId, lReturnStub.ParameterGroup, lReturnStub.ParameterGroupNode}), lNewParameterFromDefinitionParamProf)
                        End If
                        'load the newly assigned parameter definition found in rndv_pr
                        lNewParameter.ModifyFlag = ModifyFlag.Insert
                        ' The definition row is keyed by definition id and version.
                        Dim lDefinitionParameter = Session.Context.RndvPr.FindFast(Session.Context, {lNewParameterFromDefinitionParamProf.ParameterDefinition, lNewParameterFromDefinitionParamProf.ParameterDefinitionVersion})
                        If lDefinitionParameter Is Nothing Then
                            Dim lMessage = String.Format("Parameter definition with ID '{0}' and version '{1}' was not found!", lNewParameterFromDefinitionParamProf.ParameterDefinition, lNewParameterFromDefinitionParamProf.ParameterDefinitionVersion)
                            Log.ErrorFormat(lMessage)
                            ' The log names the numeric definition id, while the user-facing
                            ' exception names the short description and version.
                            Throw New BusinessException(String.Format(GetTranslatedException("ParameterDefinitionDescNotFound"), lNewParameterFromDefinitionParamProf.ShortDescription, lNewParameterFromDefinitionParamProf.ParameterDefinitionVersion))
                        End If
                        ' Definition values are mapped over the stub, overwriting any matching
                        ' fields from the profile mapping.
                        CustomMapper.Map(lDefinitionParameter, lNewParameter)
                        If lNewParameter.LifeCycle IsNot Nothing Then
                            ' The active version is cached per life cycle id, so later stubs with
                            ' the same life cycle reuse the cached value.
                            lNewParameter.LifeCycleVersion = Session.Cache.LifeCycleVersionCache.GetOrAdd(lNewParameter.LifeCycle.Value, Function(aLifeCycleId) VersionValidator.GetActiveVersion(Of RnD.Model.EF.RndvLc)(aLifeCycleId, -1D))
                        End If
                    End If
                    ' Definition-based parameters are marked as not manually added and start at
                    ' node 0.
                    lNewParameter.ManuallyAdded = NullableBool.False
                    lNewParameter.NodeNumber = NUMBER_ZERO
                Else
                    'the parameter inserted on the sample is NOT definition
                    Dim lOldFullScPa = Session.Context.RndvScPa.FindFast(Session.Context, {lNewParameterFromDefinitionParamProf.Sample, lNewParameterFromDefinitionParamProf.ParameterGroup, lNewParameterFromDefinitionParamProf.ParameterGroupNode,
                                                                          lNewParameterFromDefinitionParamProf.Parameter, lNewParameterFromDefinitionParamProf.ParameterNode}) 'NO prefetch
                    ' A non-definition parameter must already exist on the sample. Otherwise the
                    ' whole assignment stops with a BusinessException.
                    If lOldFullScPa Is Nothing Then
                        Throw New BusinessException(String.Format(GetTranslatedException("SampleParameter"), lNewParameterFromDefinitionParamProf.ShortDescription))
                    End If
                    Log.InfoFormat("Parameter '{0}' with node '{1}' is not definition.", lNewParameterFromDefinitionParamProf.Parameter, lNewParameterFromDefinitionParamProf.ParameterNode)
                    ' Only these three fields come from the existing row. The stub is marked
                    ' Update and keeps its parameter and node ids, so it targets that row.
                    lNewParameter.AllowAnyMethod = lOldFullScPa.ALLOW_ANY_ME
                    lNewParameter.CalculationMethod = lOldFullScPa.CALC_METHOD
                    lNewParameter.ConfirmUid = lOldFullScPa.CONFIRM_UID
                    lNewParameter.ModifyFlag = ModifyFlag.Update
                    lNewParameter.Parameter = lNewParameterFromDefinitionParamProf.Parameter.Value
                    lNewParameter.ParameterNode = lNewParameterFromDefinitionParamProf.ParameterNode.Value
                End If
                ' The key fields are set last, overriding anything the mappings wrote, so every
                ' stub belongs to the group being assigned.
                lNewParameter.SampleId = lReturnStub.SampleId
                lNewParameter.ParameterGroup = lReturnStub.ParameterGroup
                lNewParameter.ParameterGroupNode = lReturnStub.ParameterGroupNode
                lNewParameter.ParameterProfileVersion = lReturnStub.ParameterProfileVersion

                Log.InfoFormat("Setting methods for parameter stub.")
                ' Methods are attached after the key fields are set, so SetMethodsForAssignment
                ' receives the finished parameter stub.
                Methods.SetMethodsForAssignment(lNewParameterFromDefinitionParamProf, lNewParameter)

                lNewParametersList.Add(lNewParameter)
            Next
            Log.InfoFormat("Found {0} number of parameters.", lNewParametersList.Count)
            ' Position and parameters are written onto lReturnStub only after all stubs are built.
            ' An exception part-way through therefore leaves lReturnStub unchanged.
            lReturnStub.Position = aAssignableParameterProfileDTO.Position
            lReturnStub.Parameters = lNewParametersList
        End If
    End Sub

#End Region

End Class
End Namespace
