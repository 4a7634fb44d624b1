' Builds parameter group stubs for a sample from test plan items, and narrows a sample type's
' parameter profiles to those that fit a context. MapTestPlanItemToStub looks up the active
' parameter profile for the item's context, copies the item's context into a
' MixedParameterGroupDTO, and passes it to GetParameterGroupStubFromParameterProfile.
' GetFilteredParameterProfiles reads the sample type's context to pick a filter. That filter is
' either the standard context key filter or a custom function resolved at runtime.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.Customization.Parameter
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.CustomFunctionTypes

Namespace Sample
Partial Class SampleParameterGroups
    Inherits SavableBusinessObject(Of InitializerStub, ParameterGroupStub, ParameterGroupFullDTO)
    Implements ISampleParameterGroups

#Region "Generate from TP Item"

    Public Function MapTestPlanItemToStub(aRndvSc As SampleSequenceRecord, aTestPlanItem As ITestPlanItem, aUserId As Decimal?) As ParameterGroupStub
        ' Exactly one active profile must match the item's profile id, context and all five
        ' context keys. A null item context counts as 0. SingleOrDefault throws if more than one
        ' row matches.
        Dim rndvPp = Session.Context.RndvPp.SingleOrDefault(Function(x) x.PP = aTestPlanItem.ParameterProfileId.Value And x.ACTIVE = NullableBool.True And x.CONTEXT = If(aTestPlanItem.Context, 0) And x.CONTEXT_KEY1 = aTestPlanItem.ContextKey1 And x.CONTEXT_KEY2 = aTestPlanItem.ContextKey2 And x.CONTEXT_KEY3 = aTestPlanItem.ContextKey3 And x.CONTEXT_KEY4 = aTestPlanItem.ContextKey4 And x.CONTEXT_KEY5 = aTestPlanItem.ContextKey5)
        If rndvPp Is Nothing Then
            ' The message arguments are the profile id, the context and then the five keys, in
            ' that order.
            Throw New BusinessException(String.Format(GetTranslatedException("ParameterProfileNotActive"), aTestPlanItem.ParameterProfileId, aTestPlanItem.Context, aTestPlanItem.ContextKey1, aTestPlanItem.ContextKey2, aTestPlanItem.ContextKey3, aTestPlanItem.ContextKey4, aTestPlanItem.ContextKey5))
        End If
        ' The profile version comes from the active profile record, not from the test plan item.
        Dim paramProfile = New MixedParameterGroupDTO With {
            .ShortDescription = aTestPlanItem.ShortDescription,
            .Sample = aRndvSc.SC,
            .ParameterGroup = aTestPlanItem.ParameterProfileId,
            .ParameterProfileId = aTestPlanItem.ParameterProfileId,
            .ParameterGroupNode = aTestPlanItem.ParameterGroupNode,
            .ParameterProfileVersion = rndvPp.VERSION,
            .Context = If(aTestPlanItem.Context, 0),
            .CONTEXT_KEY1 = aTestPlanItem.ContextKey1,
            .CONTEXT_KEY2 = aTestPlanItem.ContextKey2,
            .CONTEXT_KEY3 = aTestPlanItem.ContextKey3,
            .CONTEXT_KEY4 = aTestPlanItem.ContextKey4,
            .CONTEXT_KEY5 = aTestPlanItem.ContextKey5
        }
        Dim stub = Me.GetParameterGroupStubFromParameterProfile(paramProfile, aRndvSc)
        ' When no user id is passed, the assigner set by the stub builder is kept.
        stub.AssignedBy = If(aUserId.HasValue, aUserId, stub.AssignedBy)
        ' The stub always starts with an empty parameter list, whatever the builder put there.
        stub.Parameters = New List(Of ParameterStub)
        ' Only ThreeState.Yes marks the group as manually added; every other state gives False.
        stub.ManuallyAdded = If(aTestPlanItem.AssignmentState = ThreeState.Yes, NullableBool.True, NullableBool.False)
        Return stub
    End Function

#End Region

#Region "Filter parameter profiles by context key"

    ''' <summary>
    ''' Returns the profiles that apply to the sample type's context. An unrecognized filter type
    ''' gives the input list back unchanged.
    ''' </summary>
    Private Function GetFilteredParameterProfiles(aRndvStPps As List(Of RndvStPp), aRndvSt As SampleTypeRecord, aContext As List(Of ContextKeyDTO)) As List(Of RndvStPp)
        If aRndvSt.CONTEXT.HasValue Then
            Dim context = Session.Context.RndvContext.FindFast(Session.Context, aRndvSt.CONTEXT)
            If context Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("ParameterProfileContextNotFound"), aRndvSt.CONTEXT))
            End If

            ' FILTER_TYPE is stored as text and compared to the enum's description string.
            If context.FILTER_TYPE = FilterType.Standard.GetDescription Then
                Return ContextKeys.ApplyContextKeyFilters(aRndvStPps, aRndvSt, aContext)
            ElseIf context.FILTER_TYPE = FilterType.Custom.GetDescription Then
                ' The custom filter is looked up by the context's CF value. If nothing resolves,
                ' an error is raised.
                Dim contextKeyFilterFunction = CustomFunctionResolver.GetCustomFunction(Of CustomFunctionTypes.IContextKeyFilterFunction)(context.CF)
                If contextKeyFilterFunction Is Nothing Then
                    Throw New BusinessException(GetTranslatedException("CustomContentKeyFunctionNotFound"))
                End If

                Dim contextKeysList As New List(Of RnD.Model.IContextKeyValue)
                For Each contextKey In aContext
                    ' Each ContextKeyDTO is turned into an IContextKeyValue through the
                    ' customization factory, so the custom filter receives model values.
                    Dim contextKeyInstance = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of RnD.Model.IContextKeyValue)(contextKey)
                    contextKeysList.Add(contextKeyInstance)
                Next

                ' The timing scope wraps the custom call and is disposed even though Return exits
                ' from inside the Using block.
                Using New Utilities.CustomCodeStopwatchScope(Session, contextKeyFilterFunction)
                    Return contextKeyFilterFunction.Filter(aRndvStPps, contextKeysList)
                End Using
            Else
                Return aRndvStPps
            End If
        End If
        ' A sample type without a context keeps only context-free profiles. For example, profiles
        ' with CONTEXT 0, 0 and 3 give the two with 0.
        Return aRndvStPps.Where(Function(x) x.CONTEXT = 0).ToList
    End Function
#End Region
End Class
End Namespace
