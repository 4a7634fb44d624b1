Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Sample

    ''' <summary>
    ''' The parameter groups of a new sample: one per parameter profile of its sample type (RndvStPp)
    ''' that is due, each with its parameters and their methods.
    ''' </summary>
    Partial Public Class SampleParameterGroups

        ''' <summary>
        ''' The sample type's profiles (aInitializer.Template at TemplateVersion) in their sequence; a
        ''' context key the sample gives (aContext, by sequence 1 to 5) replaces the profile's own. A
        ''' profile is taken when its assignment frequency, evaluated in the context handed in by
        ''' SetContextResolver, says it is due and a version of it is in force.
        ''' </summary>
        Private Function InitSampleAnalysesDetails(aInitializer As InitializerStub, aModifyFlag As ModifyFlag, aContext As List(Of ContextKeyDTO)) As ICollection(Of ParameterGroupStub)
            Dim lResult As New List(Of ParameterGroupStub)
            Dim lTemplate = aInitializer.Template.Value, lTemplateVersion = aInitializer.TemplateVersion.Value
            Dim lTypeProfiles = Session.Context.RndvStPp.Where(Function(x) x.ST = lTemplate AndAlso x.VERSION = lTemplateVersion).OrderBy(Function(x) x.SEQ).ToList()
            Dim lContextValue = Function(aSequence As Integer, aOwn As String) As String
                                    Dim lKey = If(aContext, New List(Of ContextKeyDTO)).FirstOrDefault(Function(k) k.Sequence = aSequence AndAlso Not String.IsNullOrEmpty(k.Value))
                                    Return If(lKey Is Nothing, aOwn, lKey.Value)
                                End Function
            For Each lTypeProfile In lTypeProfiles
                If Not AssignmentFrequency.GetAssignmentResult(lTypeProfile, ObjectType.SampleType, aInitializer.ReferenceDate, GetContextResolver(), True) Then
                    Continue For
                End If
                Dim lProfile = New ParameterProfileInformation(Session, lTypeProfile.PP, lTypeProfile.PP_VERSION, lTypeProfile.CONTEXT,
                                                               lContextValue(1, lTypeProfile.CONTEXT_KEY1), lContextValue(2, lTypeProfile.CONTEXT_KEY2), lContextValue(3, lTypeProfile.CONTEXT_KEY3),
                                                               lContextValue(4, lTypeProfile.CONTEXT_KEY4), lContextValue(5, lTypeProfile.CONTEXT_KEY5))
                If lProfile.ParameterProfileVersion < 0 Then
                    Continue For
                End If
                Dim lGroup = InitParameterGroup(lProfile)
                lGroup.SampleId = aInitializer.SampleId
                lGroup.Template = aInitializer.Template
                lGroup.TemplateVersion = aInitializer.TemplateVersion
                lGroup.RequestId = aInitializer.RequestId
                lGroup.ReferenceDate = If(aInitializer.ReferenceDate, lGroup.ReferenceDate)
                lGroup.ManuallyAdded = NullableBool.False
                lGroup.ModifyFlag = aModifyFlag
                lGroup.Position = lResult.Count
                lGroup.Parameters = SampleParameters.InitParameterGroupDetails(lGroup, aModifyFlag)
                lResult.Add(lGroup)
            Next
            Return lResult
        End Function

        ''' <summary>
        ''' A new group stub of the profile version that aProfile resolved: the profile's
        ''' descriptions, unit, format, delay, class, flags and the life cycle its samples' groups get.
        ''' </summary>
        Friend Function InitParameterGroup(aProfile As ParameterProfileInformation) As ParameterGroupStub
            Dim lProfile = Session.Context.RndvPp.FindFast(Session.Context, aProfile.ParameterProfile, aProfile.ParameterProfileVersion, aProfile.Context,
                                                           aProfile.ContextKey1, aProfile.ContextKey2, aProfile.ContextKey3, aProfile.ContextKey4, aProfile.ContextKey5)
            If lProfile Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("ParameterProfileNotFound"), aProfile.ParameterProfileVersion, aProfile.ContextKey1, aProfile.ContextKey2, aProfile.ContextKey3, aProfile.ContextKey4, aProfile.ContextKey5))
            End If
            Dim lGroup As New ParameterGroupStub With {
                .ParameterGroup = lProfile.PP,
                .ParameterProfileVersion = lProfile.VERSION,
                .Context = lProfile.CONTEXT,
                .ContextKey1 = lProfile.CONTEXT_KEY1,
                .ContextKey2 = lProfile.CONTEXT_KEY2,
                .ContextKey3 = lProfile.CONTEXT_KEY3,
                .ContextKey4 = lProfile.CONTEXT_KEY4,
                .ContextKey5 = lProfile.CONTEXT_KEY5,
                .ShortDescription = lProfile.SHORT_DESC,
                .Description = lProfile.DESCRIPTION,
                .Unit = lProfile.UNIT,
                .Format = lProfile.FORMAT,
                .Delay = lProfile.DELAY,
                .DelayUnit = lProfile.DELAY_UNIT,
                .ConfirmAssign = lProfile.CONFIRM_ASSIGN,
                .AllowAnyParameter = lProfile.ALLOW_ANY_PR,
                .NeverCreateMethods = lProfile.NEVER_CREATE_METHODS,
                .LogHistory = lProfile.LOG_HS,
                .LifeCycle = lProfile.SC_LC,
                .LifeCycleVersion = lProfile.SC_LC_VERSION,
                .Sequence = aProfile.Sequence}
            InitialiseParameterGroupStub(lGroup)
            lGroup.ParameterGroupClass = lProfile.PP_CLASS
            Return lGroup
        End Function

    End Class

End Namespace
