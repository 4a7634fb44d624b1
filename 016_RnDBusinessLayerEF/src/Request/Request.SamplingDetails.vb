' Creates the samples of a request, either for explicit sample-type counts or for the samples the
' request template plans, and links child requests by ID. The task-based methods queue one
' CreateSampleInTask per sample and collect each session in a shared ConcurrentBag.
' SaveCreatedSamples then persists them inside a transaction scope that is committed or rolled
' back. The sequential methods call CreateSample one at a time and finish with SetCreatedSamples,
' with no scope. Every path loads the parameter profiles once before the loop and numbers samples
' from GetNextSampleSequenceNumber, adding one per sample in loop order.
Imports System.Collections.Concurrent
Imports System.Data.Entity
Imports AutoMapper
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.ContextKey
Imports RnD.BusinessLayer.EF.ParameterProfile
Imports RnD.BusinessLayer.EF.RequestTemplate
Imports RnD.BusinessLayer.EF.Result
Imports RnD.BusinessLayer.EF.Sample
Imports RnD.BusinessLayer.EF.Session
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Upstream
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Request
Imports RnD.BusinessLayer.Interfaces.Result
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Extensions
Imports RnD.Common.Utilities
Imports RnD.Common.Utils
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports EldaNex
Imports DF = RnD.Common.Formatting.DateFormatter
Imports PositionType = RnD.Model.EF.WorklistGroupSampleType.PositionTypeEnum

Namespace Request
Partial Class Request
    Inherits BusinessObject
    Implements IRequest

    ''' <summary>
    ''' Create additional samples in a request for the given sample types,
    ''' based on the Parameterprofiles of the request template.
    ''' </summary>
    <Time>
    Private Function CreateAdditionalSamplingDetails(ByVal aRequestId As Decimal,
                                                     ByVal aRequestTemplate As RequestTemplateInformation,
                                                     ByVal aReferenceDate As DateTimeOffset,
                                                     ByVal aSampleTypes As IEnumerable(Of AssignedSampleTypeDTO),
                                                     Optional ByVal aChildSampleShortDescription As String = "") As List(Of SampleFullDTO)

        ' The parameter profiles are resolved once for the whole request and the same list is
        ' handed to every sample that is created below.
        Dim lParameterProfiles As List(Of ParameterProfileStub)
        Try
            lParameterProfiles = ParameterProfiles.InitRqAnalysisDetails(aRequestTemplate.RequestTemplate,
                                                                         aRequestTemplate.RequestTemplateVersion,
                                                                         aRequestId, aReferenceDate)
        Catch lException As BusinessException
            ' Only a BusinessException is traced here, and Throw rethrows it with its original
            ' stack trace. Any other exception type escapes without a trace line.
            Trace.WriteLine(lException.Message)
            Throw
        End Try

        'Prepare for concurrent/parallel handling of Context Keys in this transaction
        Dim lSampProcessTasks = New List(Of Task(Of SampleFullDTO))()
        ' The bag is shared with every queued task. SaveCreatedSamples receives it together with
        ' the task list, so the bag is thread-safe in case the tasks run concurrently.
        Dim lSampleSessions = New ConcurrentBag(Of OrderedSession)()

        ' Each sample takes the current sequence, and the counter is then raised by one. For
        ' example, if the next number is 5 and two sample types ask for counts 2 and 1, the
        ' samples get 5, 6 and 7 in loop order.
        Dim lSequence As Decimal = GetNextSampleSequenceNumber(aRequestId)
        ' The request record is loaded only to derive its context keys, and that one context is
        ' passed to every task.
        Dim lRndvRq = Session.Context.RndvRq.FindFast(Session.Context, aRequestId)

        'Load ContextKeys for RQ
        Dim lContext = ContextKeys.GetContextDetails(lRndvRq)

        'Start new Transaction scope for requestcreation
        Dim lTransactionScope = TransactionUtils.TryEnlistConnectionInTransaction(Me.Session.Context)
        ' TryEnlistConnectionInTransaction can hand back Nothing, so every use of the scope below
        ' is guarded and the method still runs without a transaction.
        Try
            For Each lSampleType In aSampleTypes
                ' The sample type information is built once per assigned type and reused for each
                ' of its copies. No template sequence is given here.
                Dim lSampleTypeInfo = New SampleTypeInformation(Me.Session, lSampleType.ID, lSampleType.Version, Nothing)
                ' A Count of zero or less creates no sample for that type and leaves the sequence
                ' unchanged.
                For lCtr As Integer = 1 To lSampleType.Count
                    ' Creating the task does not save anything; persistence happens only later, in
                    ' SaveCreatedSamples. This call receives the current sequence value before the
                    ' loop increments it.
                    Dim lSampTask As Task(Of SampleFullDTO) = CreateSampleInTask(aRequestTemplate, aRequestId,
                                                                                 lSampleTypeInfo, aReferenceDate,
                                                                                 lParameterProfiles, lSequence,
                                                                                 lSampleSessions,
                                                                                 ConcurrentTaskFactory.GetTaskFactory(),
                                                                                 lContext,
                                                                                 Nothing,
                                                                                 aChildSampleShortDescription)
                    lSampProcessTasks.Add(lSampTask)
                    lSequence = lSequence + 1
                Next
            Next

            'Save created samples
            Try
                ' ToList materializes the saved samples before Commit. Any failure while producing
                ' them therefore still reaches the rollback branch instead of surfacing after the
                ' commit.
                Dim lCreatedSamples = SaveCreatedSamples(aRequestId, lSampProcessTasks, lSampleSessions).ToList

                If lTransactionScope IsNot Nothing Then
                    lTransactionScope.Commit()
                    lTransactionScope.Dispose()
                    ' Clearing the variable after commit stops the Finally block from rolling back
                    ' or disposing the same scope a second time.
                    lTransactionScope = Nothing
                End If

                Return lCreatedSamples
            Catch ex As Exception
                ' Rollback runs here for failures while saving; the scope is disposed on both the
                ' commit and rollback paths.
                If lTransactionScope IsNot Nothing Then
                    lTransactionScope.Rollback()
                    lTransactionScope.Dispose()
                    lTransactionScope = Nothing
                End If
                Throw
            End Try
        Finally
            ' The scope is still set here only when something failed outside the inner Try, such
            ' as during the creation loop. In that case the transaction is rolled back and
            ' disposed.
            If lTransactionScope IsNot Nothing Then
                lTransactionScope.Rollback()
                lTransactionScope.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same result as the task-based version, but samples are created one after another on the
    ''' calling thread, with no tasks, sessions bag or transaction scope of its own.
    ''' </summary>
    Private Function CreateAdditionalSamplingDetailsSequential(ByVal aRequestId As Decimal,
                               ByVal aRequestTemplate As RequestTemplateInformation,
                               ByVal aReferenceDate As DateTimeOffset,
                               ByVal aSampleTypes As IEnumerable(Of AssignedSampleTypeDTO),
                               Optional ByVal aChildSampleShortDescription As String = "") As IEnumerable(Of SampleFullDTO)

        Dim lParameterProfiles As List(Of ParameterProfileStub)

        Try
            lParameterProfiles = ParameterProfiles.InitRqAnalysisDetails(aRequestTemplate.RequestTemplate,
                         aRequestTemplate.RequestTemplateVersion,
                         aRequestId, aReferenceDate)
        Catch lException As BusinessException
            ' As above, only a BusinessException from profile initialisation is traced before
            ' being rethrown.
            Trace.WriteLine(lException.Message)
            Throw
        End Try

        Dim lRndvRq = Session.Context.RndvRq.FindFast(Session.Context, aRequestId)

        'Load ContextKeys for RQ
        Dim lContext = ContextKeys.GetContextDetails(lRndvRq)

        Dim lSamples As New List(Of SampleFullDTO)

        Dim lSequence As Decimal = GetNextSampleSequenceNumber(aRequestId)
        For Each lSampleType In aSampleTypes
            Dim lSampleTypeInfo = New SampleTypeInformation(Me.Session, lSampleType.ID, lSampleType.Version, Nothing)
            For lCtr As Integer = 1 To lSampleType.Count
                Dim lNewSample = CreateSample(aRequestTemplate, aRequestId,
                       lSampleTypeInfo, aReferenceDate,
                       lParameterProfiles, lSequence, lContext,
                       aChildSampleShortDescription)
                lSamples.Add(lNewSample)
                lSequence = lSequence + 1
            Next
        Next

        ' The return value of SetCreatedSamples is not used here; the caller gets the locally
        ' built list.
        SetCreatedSamples(aRequestId, lSamples)
        Return lSamples

    End Function

    ''' <summary>
    ''' Create all samples in a request, based on the information 
    ''' stored at the request, Parameterprofile and Samples in the parent request.
    ''' </summary>
    <Time>
    Public Function CreateSamplingDetails(ByVal aRequestId As Decimal?,
                                          ByVal aRequestTemplate As IRequestTemplateInformation,
                                          ByVal aParentRequestDTO As RequestFullDTO,
                                          ByVal aReferenceDate As DateTimeOffset,
                                          Optional ByVal aContext As List(Of ContextKeyDTO) = Nothing) As IEnumerable(Of SampleFullDTO) Implements IRequest.CreateSamplingDetails

        ' Converting the nullable ID to Decimal throws InvalidOperationException when no request
        ' ID is given, before any profile or sample work starts.
        Dim lRequestId As Decimal = aRequestId

        ' Unlike the additional-sample methods, a BusinessException from profile initialisation is
        ' not traced here and propagates directly.
        Dim lParameterProfiles As List(Of ParameterProfileStub) = ParameterProfiles.InitRqAnalysisDetails(aRequestTemplate.RequestTemplate,
                                                                                                           aRequestTemplate.RequestTemplateVersion,
                                                                                                           lRequestId, aReferenceDate)

        ' The planned samples come from the template version. aParentRequestDTO must not be
        ' Nothing, because its short description is read here and it is also passed on to each
        ' task.
        Dim lSamples As List(Of SampleStub) = Samples.InitSamplingDetails(aRequestTemplate.RequestTemplate,
                                                                          aRequestTemplate.RequestTemplateVersion,
                                                                          lRequestId, aReferenceDate, aParentRequestDTO.ShortDescription)

        'Prepare for concurrent/parallel handling of Context Keys in this transaction
        Dim lSampProcessTasks = New List(Of Task(Of SampleFullDTO))()
        Dim lSampleSessions = New ConcurrentBag(Of OrderedSession)()

        Dim lSequence As Decimal = GetNextSampleSequenceNumber(lRequestId)

        'Start new Transaction scope for requestcreation
        Dim lTransactionScope = TransactionUtils.TryEnlistConnectionInTransaction(Me.Session.Context)
        Try
            For Each lSampleStub In lSamples
                ' The stub's type and version are checked before they are used to build the sample
                ' type information.
                CheckNullable(lSampleStub.SampleType, lSampleStub.SampleTypeVersion)

                ' Only this path passes the stub's own Sequence into the sample type information;
                ' the other methods pass Nothing.
                Dim lSampleTypeInfo = New SampleTypeInformation(Me.Session,
                                                                lSampleStub.SampleType,
                                                                lSampleStub.SampleTypeVersion,
                                                                lSampleStub.Sequence)
                ' The Decimal counter follows NumberOfPlannedSamples. A planned count of 2.5 would
                ' run for 1 and 2, creating two samples.
                For lCtr As Decimal = 1 To lSampleStub.NumberOfPlannedSamples
                    ' The context keys here are the caller-supplied aContext, which defaults to
                    ' Nothing, rather than keys loaded from the request record.
                    Dim lSampTask As Task(Of SampleFullDTO) = CreateSampleInTask(aRequestTemplate, lRequestId,
                                                                                 lSampleTypeInfo, aReferenceDate,
                                                                                 lParameterProfiles, lSequence,
                                                                                 lSampleSessions,
                                                                                 ConcurrentTaskFactory.GetTaskFactory(),
                                                                                 aContext, aParentRequestDTO, "")
                    lSampProcessTasks.Add(lSampTask)
                    lSequence = lSequence + 1
                Next
            Next

            'Save created samples
            Try
                Dim lCreatedSamples = SaveCreatedSamples(lRequestId, lSampProcessTasks, lSampleSessions).ToList

                ' Same commit, rollback and dispose pattern as in CreateAdditionalSamplingDetails:
                ' a committed scope is cleared so that the Finally block leaves it alone.
                If lTransactionScope IsNot Nothing Then
                    lTransactionScope.Commit()
                    lTransactionScope.Dispose()
                    lTransactionScope = Nothing
                End If

                Return lCreatedSamples
            Catch ex As Exception
                If lTransactionScope IsNot Nothing Then
                    lTransactionScope.Rollback()
                    lTransactionScope.Dispose()
                    lTransactionScope = Nothing
                End If
                Throw
            End Try
        Finally
            ' This is reached with a live scope only when the loop over the planned samples failed
            ' before the save started.
            If lTransactionScope IsNot Nothing Then
                lTransactionScope.Rollback()
                lTransactionScope.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sequential template-based creation: context keys are loaded from the stored request, and no
    ''' transaction scope or tasks are used.
    ''' </summary>
    Public Function CreateSamplingDetailsSequential(ByVal aRequestId As Decimal?,
                                                    ByVal aRequestTemplate As IRequestTemplateInformation,
                                                    ByVal aReferenceDate As Date) As IEnumerable(Of SampleFullDTO) Implements IRequest.CreateSamplingDetailsSequential

        Dim lRequestId As Decimal = aRequestId
        Dim lRndvRq As RequestRecord = Session.Context.RndvRq.FindFast(Session.Context, lRequestId)

        'Load ContextKeys for RQ
        Dim lContext = ContextKeys.GetContextDetails(lRndvRq)

        Dim lParameterProfiles As List(Of ParameterProfileStub) = ParameterProfiles.InitRqAnalysisDetails(
                                                                        aRequestTemplate.RequestTemplate,
                                                                        aRequestTemplate.RequestTemplateVersion,
                                                                        lRequestId, aReferenceDate)

        ' The request's RQ_VALUE is passed where the task-based method passes the parent request's
        ' short description.
        Dim lSamples As List(Of SampleStub) = Samples.InitSamplingDetails(aRequestTemplate.RequestTemplate,
                                                                          aRequestTemplate.RequestTemplateVersion,
                                                                          lRequestId, aReferenceDate, lRndvRq.RQ_VALUE)
        Dim lCreatedSamples = New List(Of SampleFullDTO)

        Dim lSequence As Decimal = GetNextSampleSequenceNumber(lRequestId)
        For Each lSampleStub In lSamples
            ' Each stub's type and version are checked, as in the task-based path, before the
            ' sample type information is created.
            CheckNullable(lSampleStub.SampleType, lSampleStub.SampleTypeVersion)

            Dim lSampleTypeInfo = New SampleTypeInformation(Me.Session,
                                                            lSampleStub.SampleType,
                                                            lSampleStub.SampleTypeVersion,
                                                            Nothing)
            ' The sequence carries on across all stubs, so numbering continues from one sample
            ' type to the next.
            For lCnt As Decimal = 1 To lSampleStub.NumberOfPlannedSamples
                Dim lSample = CreateSample(aRequestTemplate, lRequestId,
                                           lSampleTypeInfo, aReferenceDate,
                                           lParameterProfiles, lSequence, lContext, "")
                lCreatedSamples.Add(lSample)
                lSequence = lSequence + 1
            Next
        Next

        ' Unlike the additional-sample sequential method, this returns whatever SetCreatedSamples
        ' returns for the created list.
        Return SetCreatedSamples(lRequestId, lCreatedSamples)
    End Function

    Public Function GetChildRequests(ByVal aRequestId As Decimal?) As IQueryable(Of Decimal) Implements IRequest.GetChildRequests

        ' The query is deferred, so it runs against the session context only when the caller
        ' enumerates it. A request ID of Nothing makes the Value access fail at that point.
        Return Session.Context.RndvRqRq.Where(Function(lRndvRqRq) lRndvRqRq.RQ = aRequestId.Value).Select(Function(x) x.RQ_CHILD)

    End Function

End Class
End Namespace
