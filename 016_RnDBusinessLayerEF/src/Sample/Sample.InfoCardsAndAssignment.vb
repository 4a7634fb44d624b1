' These members of the partial Sample class cover info cards and sub-sample assignment.
' GetConfiguredInfoProfiles filters the info profiles set on the sample's type by frequency.
' AddInfoCards and DeleteInfoCard hand the work to InfoCards. AssignSamples creates child samples
' through tasks and a SampleSubSampleHandler, inside a transaction when one can be enlisted.
' GetAssignableSamples lists the sample types a child may use, with a count of existing children
' per type. Every method that takes a sample id loads that sample first and throws a
' BusinessException when it is not found.
Imports System.Data.Entity
Imports Antlr4.Runtime.Misc
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.EF.Session
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports System.Collections.Concurrent
Namespace Sample
Partial Public Class Sample
    Inherits BusinessObject
    Implements ISample

    ''' <summary>
    ''' Get the info profiles configured on the sample type of the sample that can still be added to the sample
    ''' </summary>
    Public Function GetConfiguredInfoProfiles(aSampleId As Decimal, Optional aVersion As Decimal = 0) As List(Of InfoProfileHeaderDTO) Implements ISample.GetConfiguredInfoProfiles
        Dim lSc = Me.Session.Context.RndvSc.FindFast(Me.Session.Context, aSampleId)
        If lSc Is Nothing Then
            Throw New BusinessException(GetTranslatedException("SampleNotFound"))
        End If

        ' Matches on the sample's type and type version, so ST and ST_VERSION must both have
        ' values or .Value throws InvalidOperationException.
        Dim lConfiguredInfoProfiles = (From lStIp In Me.Session.Context.RndvStIp Where lStIp.ST = lSc.ST.Value AndAlso lStIp.VERSION = lSc.ST_VERSION.Value).ToList
        Dim lInfoProfilesHeaders = New List(Of InfoProfileHeaderDTO)

        For Each lConfiguredInfoProfile In lConfiguredInfoProfiles
            ' Manual profiles are always offered, and Once profiles only while AlreadyExist
            ' reports no card for them. Any other frequency type is never offered. Because Or and
            ' And do not short-circuit, AlreadyExist is called for every configured profile.
            If lConfiguredInfoProfile.FREQ_TP = FrequencyType.Manual Or (lConfiguredInfoProfile.FREQ_TP = FrequencyType.Once And Not (AlreadyExist(aSampleId, lConfiguredInfoProfile.IP))) Then
                ' Skips a profile whose id and version pair is already in the result, so a profile
                ' configured twice is listed once.
                If lInfoProfilesHeaders.Where(Function(lInfoProfileHeader) lInfoProfileHeader.ID = lConfiguredInfoProfile.IP AndAlso lInfoProfileHeader.ObjectVersion = lConfiguredInfoProfile.VERSION)?.Any Then Continue For
                ' Resolves the info profile behind the configuration row. When it resolves to
                ' Nothing, no header is added.
                Dim lInfoProfile = New NavigableRndvStIp(Me.Session, lConfiguredInfoProfile, True).RndvIp
                If lInfoProfile IsNot Nothing Then
                    Dim lNewHeader = New InfoProfileHeaderDTO
                    If lInfoProfile IsNot Nothing Then
                        CustomMapper.Map(lInfoProfile, lNewHeader)
                    End If
                    lInfoProfilesHeaders.Add(lNewHeader)
                End If
            End If
        Next
        ' Returns an empty list when nothing qualifies.
        Return lInfoProfilesHeaders
    End Function

    Public Function AddInfoCards(aInfoProfiles As List(Of GenericDTOKeys), aSampleId As Decimal, Optional aVersion As Decimal = 0) As AssignInfoCardResponseDTO Implements ISample.AddInfoCards
        Dim lInitiazliser = New RnD.BusinessLayer.EF.Stubs.InitializerStub
        Dim lSample = Me.Session.Context.RndvSc.FindFast(Me.Session.Context, aSampleId)
        If lSample Is Nothing Then
            Throw New BusinessException(GetTranslatedException("SampleNotFound"))
        End If
        ' The stub carries the sample id and description that CreateInfoCards uses to build the
        ' cards for this sample.
        lInitiazliser.SampleId = aSampleId
        lInitiazliser.ShortDescription = lSample.DESCRIPTION
        Return InfoCards.CreateInfoCards(aInfoProfiles, lInitiazliser)
    End Function

    Public Sub DeleteInfoCard(aInfoCard As InfoCardHeaderDTO) Implements ISample.DeleteInfoCard
        InfoCards.DeleteInfoCard(aInfoCard)
    End Sub

    ''' <summary>
    ''' This method is assigning samples for the current one.
    ''' </summary>
    <PostSharp.Patterns.Diagnostics.Log>
    Public Function AssignSamples(aSampleId As Decimal, aSampleTypes As IEnumerable(Of AssignedSampleTypeDTO)) As List(Of SampleFullDTO) Implements ISample.AssignSamples
        Dim lParentSample = Me.Session.Context.RndvSc.FindFast(Me.Session.Context, aSampleId)
        If lParentSample Is Nothing Then
            Throw New BusinessException(String.Format(Constants.CustomConstants.Culture, "Sample {0} does not exist!", aSampleId), BusinessError.NoObject)
        End If
        ' The handler is kept on the instance and holds the parent sample for the rest of this
        ' call: it hands out session sequences, collects the tasks and saves.
        SampleSubSampleHandler = New SampleSubSampleHandler(Session, lParentSample)

        Dim lSubSamples As List(Of SampleFullDTO)


        ' One timestamp is taken so that every sub-sample created in this call shares the same
        ' creation time.
        Dim lNow = TimeZone.ClientTimeZoneNow
        Dim lTasks = New List(Of Task(Of SubSampleCreationResult))
        ' A ConcurrentBag is used because the sessions are added from tasks that may run in
        ' parallel.
        Dim lTaskSessions = New ConcurrentBag(Of OrderedSession)
        Dim lAdditionalContexts As List(Of ContextKeyDTO) = ContextKeys.GetContextDetails(lParentSample)
        ' May return Nothing, and then the commit and rollback below are skipped and the caller's
        ' transaction handling applies.
        Dim lCurrentOpenedTransaction As DbContextTransaction = TransactionUtils.TryEnlistConnectionInTransaction(Session.Context)
        Try
            For Each lSampleType In aSampleTypes
                Dim lNewSampleTypeInformation = New SampleTypeInformation(Session, lSampleType.ID, lSampleType.Version, Nothing)
                ' Creates one task per requested copy. For example, types with Count 2 and 3 give
                ' five tasks, each with its own next session sequence. A Count below 1 creates
                ' none for that type.
                For i As Integer = 1 To lSampleType.Count
                    Dim lTask = CreateSubSampleInTask(lParentSample.ST.Value, lParentSample.ST_VERSION.Value, lParentSample, lNewSampleTypeInformation,
                                            lNow, SampleSubSampleHandler.GetNextSessionSequence(), lTaskSessions, ConcurrentTaskFactory.GetTaskFactory(Nothing), lAdditionalContexts, Nothing)
                    lTasks.Add(lTask)
                Next
            Next
            If lTasks.Count > 0 Then
                ' Registers the pending tasks and their sessions under the parent's SC before they
                ' are awaited.
                SampleSubSampleHandler.InsertSubSamplesCollection(lParentSample.SC, lTasks, lTaskSessions)
            End If


            If SampleSubSampleHandler IsNot Nothing Then
                ' Waits for the tasks, saves the results and returns the new sub-samples as DTOs.
                lSubSamples = SampleSubSampleHandler.InitTasksWaitAndSave(lParentSample)
            End If

            If lCurrentOpenedTransaction IsNot Nothing Then
                lCurrentOpenedTransaction.Commit()
                lCurrentOpenedTransaction.Dispose()
            End If
        Catch ex As Exception
            ' Rolls back and disposes before the bare Throw, which rethrows the original exception
            ' with its stack trace intact.
            If lCurrentOpenedTransaction IsNot Nothing Then
                lCurrentOpenedTransaction.Rollback()
                lCurrentOpenedTransaction.Dispose()
            End If
            Throw
        End Try
        Return lSubSamples
    End Function

    ''' <summary>
    ''' This function return the list of sample types that can be added as subsamples for the current sample,
    ''' together with the count of the existing subsamples by sample type
    ''' </summary>
    <PostSharp.Patterns.Diagnostics.Log>
    Public Function GetAssignableSamples(aId As Decimal) As IQueryable(Of AssignableSampleTypeDTO) Implements ISample.GetAssignableSamples

        Dim lCurrentSampleInfo = Me.Session.Context.RndvSc.FindFast(Me.Session.Context, aId)
        If lCurrentSampleInfo Is Nothing Then
            Throw New BusinessException(GetTranslatedException("SampleNotFound"))
        End If
        Dim lSamples = Me.Samples.GetChildSamplesHeaders(aId)
        ' Holds the template id and version of each existing child, which are used below to count
        ' children per sample type.
        Dim lExistingSamples = (From lSc In lSamples Select Template = lSc.TemplateId, TemplateVersion = lSc.TemplateVersion).ToList
        ' Keeps distinct, active sample types allowed under the parent's type, and when the parent
        ' has a CONTEXT, only types with that context. Nullable.Equals treats two nulls as equal.
        ' For example, existing templates (5,1), (5,1) and (7,2) give type 5 version 1 an
        ' ExistingSamples count of 2.
        Dim lSampletypesCollection = (From lSt In (From lSampleType In SampleTypes.GetSampleHeaders(lCurrentSampleInfo.ST, lCurrentSampleInfo.ST_VERSION) Distinct
                                                   Where lSampleType.Active = 1 AndAlso (Not lCurrentSampleInfo.CONTEXT.HasValue OrElse lSampleType.SampleTypeContext = lCurrentSampleInfo.CONTEXT)
                                                   Select lSampleType.ID, lSampleType.ObjectVersion, lSampleType.Description, lSampleType.PlannedSamples, lSampleType.ShortDescription, lSampleType.Sequence).ToList
                                      Let lCount = lExistingSamples.AsEnumerable().Count(Function(lExisting) Nullable.Equals(lExisting.Template, lSt.ID) AndAlso Nullable.Equals(lExisting.TemplateVersion, lSt.ObjectVersion))
                                      Select New AssignableSampleTypeDTO With {.ID = lSt.ID.Value, .Version = lSt.ObjectVersion.Value, .Description = lSt.Description, .PlannedSamples = lSt.PlannedSamples,
                                                                               .ExistingSamples = lCount, .ShortDescription = lSt.ShortDescription, .Sequence = lSt.Sequence}).OrderBy(Function(x) x.Sequence).ToList.AsQueryable

        ' The list is sorted by Sequence and built in memory, so AsQueryable runs any further
        ' query against this list rather than the database.
        Return lSampletypesCollection
    End Function

End Class
End Namespace
