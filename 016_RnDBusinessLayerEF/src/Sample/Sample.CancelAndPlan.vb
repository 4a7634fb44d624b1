' Implements the cancel, required-comment check, info-card read and planning operations of the
' partial Sample business object, all through the shared Session and sibling helpers such as
' ParameterGroups, InfoCards, Attributes and ContextKeys. Cancel changes the sample's status
' before it cancels its parameter groups. PlanSample builds an initializer stub for each sample
' and passes it to CreateInternal. CreateSampleWithSameSampleType creates a sample of the source's
' type, then adds a request link row for each request the source sample belongs to.
Imports AutoMapper
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Extensions
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Sample
    Partial Public Class Sample
        Inherits RnD.BusinessLayer.EF.Base.BusinessObject
        Implements ISample

        Public Sub Cancel(aSampleId As Decimal?) Implements ISample.Cancel
            ' The full sample is loaded so that its parameter groups are available for the loop
            ' below.
            Dim lSample = GetFull(aSampleId)

            Dim lStatusModifier = New StatusModifier(Session)
            Dim lUtcNow = TimeZone.ClientTimeZoneNow()
            ' The same timestamp is passed for both time arguments. The sample's status is changed
            ' before any group is touched, so it stays cancelled even if a group cancel fails.
            lStatusModifier.Cancel(lSample, lUtcNow, lUtcNow)

            ' Failures are collected rather than rethrown at once, so one failing group does not
            ' stop the cancellation of the remaining groups.
            Dim lExceptions As New List(Of Exception)
            For Each lParameterGroup As ParameterGroupFullDTO In lSample.ParameterGroups
                Try
                    ParameterGroups.Cancel(lParameterGroup)
                Catch ex As Exception
                    lExceptions.Add(ex)
                End Try
            Next

            ' All group failures are reported together in a single AggregateException, and only
            ' after every group has been tried.
            If lExceptions.Count > 0 Then
                Throw New AggregateException(lExceptions)
            End If
        End Sub

        ''' <summary>
        ''' Checks the required comment of a Sample
        ''' </summary>
        Public Sub CheckRequiredComments(aSample As SampleFullDTO, aSampleId As Decimal?) Implements ISample.CheckRequiredComments
            ' Each collection is checked only when present; a Nothing collection is skipped rather
            ' than treated as an error.
            If aSample.InfoCards IsNot Nothing Then
                InfoCards.CheckCommentRequired(aSample.InfoCards.ToList(), aSampleId)
            End If

            If aSample.ParameterGroups IsNot Nothing Then
                ParameterGroups.CheckCommentRequired(aSample.ParameterGroups.ToList(), aSampleId)
            End If

            If aSample.Attributes IsNot Nothing Then
                ' Attributes are projected into AttributeHelper so the generic check can use them.
                ' Reading .Value throws if ID or ObjectVersion is Nothing.
                Dim lScAuHelper As IEnumerable(Of AttributeHelper) = aSample.Attributes.Select(Function(lScAu)
                                                                                                   ' PathIds holds ID, Sequence and ObjectVersion in
                                                                                                   ' that order, with a missing Sequence taken as 0.
                                                                                                   ' For example, ID 5, no Sequence and version 2 give
                                                                                                   ' {5, 0, 2}.
                                                                                                   Return New AttributeHelper() With {
                                                                                                        .AttributeId = lScAu.ID.Value,
                                                                                                        .Comment = lScAu.Comment,
                                                                                                        .Value = lScAu.Value,
                                                                                                        .AttributeVersion = lScAu.ObjectVersion.Value,
                                                                                                        .PathIds = {lScAu.ID.Value, If(lScAu.Sequence.HasValue, lScAu.Sequence.Value, 0), lScAu.ObjectVersion.Value}
                                                                                                    }
                                                                                               End Function)
                ' ToList runs the deferred Select here, so any missing-value exception from the
                ' projection surfaces at this call.
                Attributes.CheckCommentRequired(Of RndvScAu)(lScAuHelper.ToList(), aSampleId)
            End If
        End Sub

        Public Function GetSampleInfoCards(aId As Decimal) As SampleFullDTO Implements ISample.GetSampleInfoCards
            ' Only the header and info cards are filled in; other collections of the result are
            ' whatever the mapper produces from the header.
            Dim lOutput = Mapper.Map(Of SampleHeaderDTO, SampleFullDTO)(GetHeader(aId))
            lOutput.InfoCards = InfoCards.GetAll(aId).ToList()

            Return lOutput
        End Function

        Friend Function PlanSample(aSampleTypeId As Decimal?, aSampleTypeVersion As Decimal?, aReferenceDate As DateTimeOffset, ByVal aNumberOfSamples As Decimal, Optional aContextFilters As Dictionary(Of String, String) = Nothing) As List(Of SampleFullDTO) Implements RnD.BusinessLayer.Interfaces.Sample.ISample.PlanSample
            Dim lOutput As New List(Of SampleFullDTO)

            ' The Decimal counter runs from 1 through aNumberOfSamples inclusive. A count of 0 or
            ' less returns an empty list, and 2.5 yields two samples.
            For lNumberOfSample As Decimal = 1 To aNumberOfSamples
                ' The sample type is validated again on every iteration, and its VERSION becomes
                ' the template version of the stub.
                Dim lSampleTypeData = GetValidatedSampleType(aSampleTypeId, aSampleTypeVersion)

                Log.InfoFormat("Creating sample with sampleTypeId: {0}", aSampleTypeId)

                'Creating a fake SampleStub object with initialized parameters
                Dim lSampleStub As InitializerStub = New InitializerStub() With
                                  {
                                      .SampleId = SequenceGenerator.GetSequence(Of SampleSequenceRecord)(),
                                      .Template = aSampleTypeId,
                                      .TemplateVersion = lSampleTypeData.VERSION,
                                      .Context = If(lSampleTypeData.CONTEXT, 0),
                                      .ReferenceDate = aReferenceDate
                                  }

                ' Context keys are resolved only when filters are supplied; otherwise an empty
                ' list is passed on.
                Dim lContextKeys As List(Of ContextKeyDTO)
                If aContextFilters IsNot Nothing Then
                    lContextKeys = ContextKeys.GetContextDetails(aContextFilters, lSampleTypeData.CONTEXT, lSampleTypeData)
                Else
                    lContextKeys = New List(Of ContextKeyDTO)
                End If

                Dim lExtParameters As New List(Of ExtendedParameter)
                ' The PlanSample flag travels to CreateInternal as an extended parameter.
                lExtParameters.Add(New ExtendedParameter() With {.ParameterName = "PlanSample",
                                                               .ParameterValue = "True"})

                Dim lSample = CreateInternal(lSampleStub, lExtParameters, lContextKeys, Nothing, Nothing, Nothing, Nothing)
                ' The last-scheduled date is updated after each created sample, using the template
                ' id and version that CreateInternal stored on it.
                SampleType.UpdateLastScheduled(lSample.TemplateId.Value, lSample.TemplateVersion.Value, aReferenceDate)
                lOutput.Add(lSample)

            Next

            Return lOutput
        End Function

        Friend Function CreateSampleWithSameSampleType(id As Decimal?, taskType As String, task As String) As SampleFullDTO Implements ISample.CreateSampleWithSameSampleType
            Dim lWorkflow = Session.Context.RndvSc.FindFast(Session.Context, id)
            ' Both the source sample's type id and version must be present before the type is used
            ' below.
            Utils.CheckNullable(lWorkflow.ST, lWorkflow.ST_VERSION)

            Dim lRequestTemplates = (From lRqSc In Session.Context.RndvRqSc
                                     Where lRqSc.SC = id
                                     Select New With
                                     {.RequestId = lRqSc.RQ, .Version = lRqSc.RndvRq.RT_VERSION, .RequestTemplate = lRqSc.RndvRq.RT}).ToList()

            Dim lWorkflowTypeId = lWorkflow.ST.Value
            ' The new sample uses the currently active version of the type, not the source
            ' sample's ST_VERSION.
            Dim lWorkflowTypeVersion As Decimal = New ObjectVersionValidator(Session).GetActiveVersion(Of SampleTypeRecord)(lWorkflowTypeId, -1)
            Dim lContextKeys = ContextKeys.GetContextDetails(lWorkflow)
            Dim lCalculatedWorkflow As SampleFullDTO
            If Not lRequestTemplates.Any() Then
                ' A sample that belongs to no request is created without a request; otherwise the
                ' request id of the first row in the list is passed.
                lCalculatedWorkflow = Create(lWorkflowTypeId, lWorkflowTypeVersion, Nothing, Nothing, lContextKeys)
            Else
                Dim lLast = lRequestTemplates.First
                lCalculatedWorkflow = Create(lWorkflowTypeId, lWorkflowTypeVersion, Nothing, lLast.RequestId, lContextKeys)
            End If

            'Link the new sample to the Requests
            For Each lRequestTemplate In lRequestTemplates
                Dim lRequestId = lRequestTemplate.RequestId
                Dim lRequestTemplateVersion = lRequestTemplate.Version
                Dim lRequestTemplateId = lRequestTemplate.RequestTemplate

                ' SingleOrDefault throws if more than one template-to-type link matches.
                Dim lSampleTypeLink = Session.Context.RndvRtSt.Where(Function(lRtSt) lRtSt.RT = lRequestTemplateId AndAlso lRtSt.VERSION = lRequestTemplateVersion AndAlso lRtSt.ST = lWorkflowTypeId AndAlso lRtSt.ST_VERSION = lWorkflowTypeVersion).SingleOrDefault()

                Dim lSampleTypeSeq As Decimal
                If lSampleTypeLink Is Nothing Then
                    ' Without a template link, the sequence continues after the highest SEQ
                    ' already on that request. The source sample's own row matches this filter, so
                    ' Max has at least one value.
                    lSampleTypeSeq = Session.Context.RndvRqSc.Where(Function(lRqSc) lRqSc.RQ = lRequestId).Select(Function(lRqSc) lRqSc.SEQ).Max()
                Else
                    lSampleTypeSeq = lSampleTypeLink.SEQ
                End If
                ' The new row takes the chosen sequence plus one, so a highest SEQ of 4 gives 5.
                Session.Context.RndvRqSc.AddFast(Session.Context, New RndvRqSc() With {.RQ = lRequestId, .SC = lCalculatedWorkflow.ID.Value, .SEQ = lSampleTypeSeq + 1, .WHAT = What.Changed.GetDescription()})
            Next

            Return lCalculatedWorkflow
        End Function
    End Class
End Namespace
