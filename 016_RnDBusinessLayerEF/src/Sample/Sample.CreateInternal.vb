' Creates a new sample from a template and builds its sub-samples, attributes, locations, info
' cards and parameter groups, all inside one database transaction. CreateInternal rejects an
' existing sample ID or a missing template, builds the record through GetSampleRecord, logs a
' creation event and adds the record to the context. CreateInternalSubSamples opens the
' transaction and queues one task per planned sub-sample through CreateSubSampleInTask, passing
' them to SampleSubSampleHandler. CreateInternal then waits for the handler to save and commits,
' or rolls back on any exception. The shared InfoCards and ParameterGroups helpers need a context
' resolver set before InitializeDetails, and the SampleSubSampleHandler field must exist before
' sub-samples are created.
Imports System.Collections.Concurrent
Imports System.Data.Entity
Imports System.Security.Principal
Imports Microsoft.Win32.SafeHandles
Imports RnD.BusinessLayer.EF.AssignmentFrequency
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Session
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.DeepCopy
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Model
Imports RnD.Common.Utilities
Imports RnD.Common.Utils
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Sample
    Partial Public Class Sample
        Inherits BusinessObject
        Implements ISample

#Region "Sample Creation"

#Region "CreateInternal"

        ''' <summary>
        ''' This function is used by the event processor service, because the session is not initialized there, and no interface is used.
        ''' </summary>
        ''' <returns></returns>
        Friend Function CreateInternal(aParams As InitializerStub, aExtendedParameters As List(Of ExtendedParameter), Optional aContext As List(Of ContextKeyDTO) = Nothing, Optional aSampleCreationUserPreference As ScCreatePg = Nothing, Optional aInfoCards As ICollection(Of InfoCardStub) = Nothing,
                                        Optional aParameterGroups As ICollection(Of ParameterGroupStub) = Nothing, Optional aConfigurationalLinkObject As RndvRtSt = Nothing) As SampleFullDTO
            Dim lResult As New SampleFullDTO
            Dim lInfoCardStubs As ICollection(Of InfoCardStub)
            Dim lParameterGroupStubs As ICollection(Of ParameterGroupStub)
            ' The argument falls back to the member preference when it equals Nothing. For a value
            ' type that means its default value, so passing the default explicitly also falls
            ' back.
            Dim lSampleCreationUserPreference = If(aSampleCreationUserPreference <> Nothing, aSampleCreationUserPreference, SampleCreationUserPreference)
            Dim lSampleType = Session.Context.RndvSt.FindFast(Session.Context, aParams.Template, aParams.TemplateVersion)
            Dim lSample = Session.Context.RndvSc.FindFast(Session.Context, aParams.SampleId)

            ' The duplicate check runs before the template lookup. The log entry names the ID,
            ' while the user-facing message shows the short description.
            If lSample IsNot Nothing Then
                Dim lErrMsg = $"Sample with ID '{aParams.SampleId}' already exists in the database!"
                Log.ErrorFormat(lErrMsg)
                Throw New BusinessException(String.Format(GetTranslatedException("SampleExists"), aParams.ShortDescription))
            End If

            If lSampleType Is Nothing Then
                Throw New BusinessException(GetTranslatedException("SampleTemplateNotFound"))
            End If

            ' GetSampleRecord generates the final sample code, and the next lines copy it back
            ' into aParams. Later InitializeDetails calls and the returned DTO therefore see the
            ' generated code, not the one requested.
            lSample = GetSampleRecord(aParams, lSampleType, lSampleCreationUserPreference)
            lSample.RndvSt = lSampleType
            aParams.ShortDescription = lSample.SC_VALUE

            ' The name match ignores case, but the value must be exactly "True" under an ordinal,
            ' case-sensitive comparison. A value of "true" therefore takes the ordinary
            ' SampleCreated branch.
            If aExtendedParameters.Any(Function(aParameter) aParameter.ParameterName.Equals("PlanSample", StringComparison.OrdinalIgnoreCase) AndAlso aParameter.ParameterValue.Equals("True")) Then
                InsertEvent(lSample, EventType.SampleCreatedInSamplePlan, New CustomKeyValuePair(Of String, Object)("ST_VERSION", lSample.ST_VERSION))
                lSample.WHAT = What.SampleCreatedInSamplePlan.GetDescription
            Else
                InsertEvent(lSample, EventType.SampleCreated, New CustomKeyValuePair(Of String, Object)("ST_VERSION", lSample.ST_VERSION))
                lSample.WHAT = What.SampleCreated.GetDescription
            End If
            Session.Context.RndvSc.AddFast(Session.Context, lSample)

            CustomMapper.Map(lSample, lResult)
            ' The result always reports Write access, whatever the caller's actual rights.
            lResult.AccessRight = Global.RnD.Common.Enums.AccessRight.Write

            'retrieving default access rights from the allowed actions at state model 
            lResult.AccessRights = AccessRights.GetDefaultAccessRights().ToList()

            ' The handler is created lazily. An existing handler is kept, so it stays bound to the
            ' sample it was constructed with, although InitTasksWaitAndSave still receives this
            ' sample.
            If SampleSubSampleHandler Is Nothing Then
                SampleSubSampleHandler = New SampleSubSampleHandler(Session, lSample)
            End If
            ' From here on this method owns the transaction opened by CreateInternalSubSamples.
            ' The transaction may be Nothing, and then the commit and rollback steps are skipped.
            Dim lTransactionWrapper As DbContextTransaction = CreateInternalSubSamples(lSample, aParams.ReferenceDate)
            Try

                ' Attributes and locations are filled in before the assignment-frequency context
                ' is built, because that context uses lResult as its source object. Frequency
                ' rules can therefore resolve against them.
                lResult.Attributes = Attributes.AddAttributes(lSample, lSampleType, aConfigurationalLinkObject, aContext)
                lResult.LocationTypes = Locations.AddSampleLocations(lSample, lSampleType, aContext)

                Dim lAfCustomContext = New CustomAssignmentFrequencyContext(Of SampleFullDTO, SampleFullDTO, Global.RnD.Model.ISample)(Session, True)

                lAfCustomContext.SetMapper(Sub(lSrc, dst) Global.RnD.BusinessLayer.Interfaces.DeepCopy.Copy(lSrc, dst)).SetContextSourceObject(lResult)

                ' Info cards supplied by the caller are used as they are, which skips both
                ' initialization and the context resolver.
                If aInfoCards Is Nothing Then
                    InfoCards.SetContextResolver(lAfCustomContext.ContextResolver)
                    lInfoCardStubs = InfoCards.InitializeDetails(aParams, ModifyFlag.Insert)
                Else
                    lInfoCardStubs = aInfoCards
                End If

                lResult.InfoCards = InfoCards.CreateDetails(lInfoCardStubs).AsQueryable

                ' AndAlso binds tighter than OrElse. Parameter groups are therefore built always
                ' for OnSampleCreation, but for WhenInfoAvailable only when no info field is
                ' mandatory. For example, WhenInfoAvailable with one mandatory field yields an
                ' empty list.
                If lSampleCreationUserPreference = ScCreatePg.OnSampleCreation OrElse lSampleCreationUserPreference = ScCreatePg.WhenInfoAvailable AndAlso Not HasMandatoryInfoFields(lResult) Then

                    If aParameterGroups Is Nothing Then
                        ParameterGroups.SetContextResolver(lAfCustomContext.ContextResolver)
                        lParameterGroupStubs = ParameterGroups.InitializeDetails(aParams, ModifyFlag.Insert, aContext)
                    Else
                        lParameterGroupStubs = aParameterGroups
                    End If

                    Log.Info("Creating details for parameterGroups.")
                    lResult.ParameterGroups = ParameterGroups.CreateDetails(lParameterGroupStubs)

                    ' The ID is checked before .Value is read for the primary key of the details
                    ' event.
                    CheckNullable(lResult.ID)
                    Dim lKeys = New List(Of PrimaryKey) From {New PrimaryKey With {.Name = "SC", .Value = lResult.ID.Value}}
                    ' The template and template version are read through .Value, so both must be
                    ' set on aParams at this point.
                    InsertEvent(lKeys, ObjectType.Sample, aParams.SampleId, EventType.SampleDetailsCreated, New CustomKeyValuePair(Of String, Object) With {.Key = "ST", .Value = aParams.Template.Value}, New CustomKeyValuePair(Of String, Object) With {.Key = "ST_VERSION", .Value = aParams.TemplateVersion.Value})

                Else
                    lResult.ParameterGroups = New List(Of ParameterGroupFullDTO)
                End If

                lAfCustomContext.Dispose()
                ' Sub-sample tasks are awaited and saved before the commit, so their inserts are
                ' part of the same transaction.
                SampleSubSampleHandler?.InitTasksWaitAndSave(lSample)
                If lTransactionWrapper IsNot Nothing Then
                    lTransactionWrapper.Commit()
                    lTransactionWrapper.Dispose()
                End If
            Catch lEx As Exception
                If lTransactionWrapper IsNot Nothing Then
                    lTransactionWrapper.Rollback()
                    lTransactionWrapper.Dispose()
                End If
                Throw
            End Try

            Return lResult

        End Function

        ''' <summary>
        ''' Queues creation tasks for every sub-sample the parent's template plans, and returns the
        ''' still-open transaction for the caller to commit. If queuing fails, it rolls back and
        ''' disposes the transaction itself.
        ''' </summary>
        Private Function CreateInternalSubSamples(aParentSample As RndvSc, aReferenceDate As DateTimeOffset?) As DbContextTransaction
            Dim lSubSamplingTasks = New List(Of Task(Of SubSampleCreationResult))
            Dim lSessions As New ConcurrentBag(Of OrderedSession)
            ' One reference date is used for the parent's sampling details and for every
            ' sub-sample. It defaults to the current time in the client time zone.
            If Not aReferenceDate.HasValue Then
                aReferenceDate = TimeZone.ClientTimeZoneNow
            End If

            ' The context keys are read once and shared by every call below. Each
            ' CreateSubSampleInTask call overwrites the SampleType key before initializing its
            ' stubs.
            Dim lContextKeyDtos = ContextKeys.GetContextDetails(aParentSample)

            ' The transaction is opened before any task is queued, so the handler's inserts can
            ' enlist in it. It may be Nothing when no transaction could be enlisted.
            Dim lTransactionWrapper = TransactionUtils.TryEnlistConnectionInTransaction(Session.Context)
            Try

                For Each lSubSample In Samples.InitSamplingDetails(aParentSample.ST.Value, aParentSample.ST_VERSION.Value, aReferenceDate, aParentSample.SC, aParentSample.SC_VALUE)
                    Dim lSubSampleTypeInformation = New SampleTypeInformation(Session, lSubSample.SampleType, lSubSample.SampleTypeVersion, lSubSample.Sequence)
                    ' The loop runs from 1 to NumberOfPlannedSamples inclusive. A count of 3
                    ' queues three tasks, and a count of 0 queues none.
                    For lPlannedSampleIndex As Decimal = 1 To lSubSample.NumberOfPlannedSamples
                        ' GetNextSessionSequence is evaluated on this thread once per task, before
                        ' that task starts, so each task receives its own sequence value.
                        Dim lTask = CreateSubSampleInTask(aParentSample.ST.Value, aParentSample.ST_VERSION.Value, aParentSample, lSubSampleTypeInformation, aReferenceDate.Value, SampleSubSampleHandler.GetNextSessionSequence, lSessions, ConcurrentTaskFactory.GetTaskFactory(), lContextKeyDtos)
                        lSubSamplingTasks.Add(lTask)
                    Next
                Next

                ' The handler is called only when at least one task exists.
                If lSubSamplingTasks.Count > 0 Then
                    SampleSubSampleHandler.InsertSubSamplesCollection(aParentSample.SC, lSubSamplingTasks, lSessions)
                End If
                ' Assigning to the function name sets the return value, and the transaction is
                ' left open.
                CreateInternalSubSamples = lTransactionWrapper
            Catch lEx As Exception

                If lTransactionWrapper IsNot Nothing Then
                    lTransactionWrapper.Rollback()
                    lTransactionWrapper.Dispose()
                End If

                Throw
            End Try
        End Function

#Region "sub sample creation in thread"
#Region "thread create sub sample"
        ''' <summary>
        ''' Everything that reads Session.Context, generates IDs or initializes stubs runs
        ''' synchronously on the calling thread. Only SampleSubSampleHandler.CreateChildSample runs
        ''' inside the started task.
        ''' </summary>
        Private Function CreateSubSampleInTask(aParentSampleTemplate As Decimal, aParentSampleTemplateVersion As Decimal, aParentSample As RndvSc, aChildSampleTypeInformation As SampleTypeInformation, aReferenceDate As DateTimeOffset, aSequenceNumber As Decimal, aSessions As ConcurrentBag(Of OrderedSession), aTaskFactory As TaskFactory, aContext As List(Of ContextKeyDTO), Optional aParentSampleFullDTO As SampleFullDTO = Nothing) As Task(Of SubSampleCreationResult)
            Dim lChildSampleId As Decimal,
                lChildSampleIdValue As String
            Dim lChildSampleParameters As InitializerStub
            Dim lExecutionIdentity As SafeAccessTokenHandle

            Dim lSampleTypeRecord As RndvSt = Session.Context.RndvSt.FindFast(Session.Context, aParentSampleTemplate, aParentSampleTemplateVersion)
            If lSampleTypeRecord Is Nothing Then
                Throw (New BusinessException(GetTranslatedException("SampleTemplateNotFound")))
            End If
            Dim lChildSampleTypeRecord As RndvSt = Session.Context.RndvSt.FindFast(Session.Context, aChildSampleTypeInformation.SampleType, aChildSampleTypeInformation.SampleTypeVersion)
            If lChildSampleTypeRecord Is Nothing Then
                Throw (New BusinessException(String.Format(GetTranslatedException("SampleTypeNotFoundAtCreation"), aChildSampleTypeInformation.SampleType)))
            End If

            ' This writes into the caller's shared list. The SampleType key therefore holds this
            ' child's template description while its parameter groups are initialized.
            Dim lContextKeyDto = aContext.FirstOrDefault(Function(x) x.KeyType = ContextKeyType.SampleType)
            If lContextKeyDto IsNot Nothing Then
                lContextKeyDto.Value = lChildSampleTypeRecord.SHORT_DESC
            End If
            ' When no parent DTO is passed, the header is loaded by GetHeader.
            ' CreateInternalSubSamples never passes one, so the header is loaded once per child.
            Dim lParentSampleFullDto = If(aParentSampleFullDTO, GetHeader(aParentSample.SC))

            lChildSampleId = SequenceGenerator.GetSequence(Of RndvSc)()
            lChildSampleParameters = New InitializerStub With {.SampleId = lChildSampleId, .ReferenceDate = aReferenceDate, .Template = aChildSampleTypeInformation.SampleType, .TemplateVersion = aChildSampleTypeInformation.SampleTypeVersion}
            ' The child code is built from the parent header, the parent template record, a stub
            ' DTO carrying the new child ID and template, and the reference date.
            lChildSampleIdValue = SampleChildElementCodeGenerator.Generate(lParentSampleFullDto, lSampleTypeRecord, New SampleFullDTO With {.ID = lChildSampleId, .TemplateId = aChildSampleTypeInformation.SampleType, .TemplateVersion = aChildSampleTypeInformation.SampleTypeVersion}, lChildSampleTypeRecord, aReferenceDate)

            lChildSampleParameters.ShortDescription = lChildSampleIdValue

            ' The resolver is set on the shared InfoCards and ParameterGroups helpers just before
            ' initialization. The context is disposed right after, because the stubs are already
            ' built.
            Dim lAfCustomContext = New CustomAssignmentFrequencyContext(Of SampleFullDTO, SampleFullDTO, Global.RnD.Model.ISample)(Session, True)
            lAfCustomContext.SetMapper(AddressOf Map)
            InfoCards.SetContextResolver(lAfCustomContext.ContextResolver)
            ParameterGroups.SetContextResolver(lAfCustomContext.ContextResolver)
            Dim lInfoCards = InfoCards.InitializeDetails(lChildSampleParameters, ModifyFlag.Insert)
            Dim lParameterGroups = ParameterGroups.InitializeDetails(lChildSampleParameters, ModifyFlag.Insert, aContext)
            lAfCustomContext.Dispose()

            ' GetCurrent(True) returns Nothing unless the thread is impersonating. In that case no
            ' token is captured, and the task runs under the thread's own identity.
            Dim lCurrentIdentity = WindowsIdentity.GetCurrent(True)
            lExecutionIdentity = lCurrentIdentity?.AccessToken  'clone the access token of the user in order to use it in the thread

            Dim lTask = aTaskFactory.StartNew(
                Function()

                    '' creates the child sample
                    Dim lCreate As Func(Of SubSampleCreationResult) = Function() SampleSubSampleHandler.CreateChildSample(aParentSample, aChildSampleTypeInformation, lChildSampleParameters, aReferenceDate, aSequenceNumber, aSessions, lInfoCards, lParameterGroups)
                    ' The token and identity are disposed on the task thread once the child is
                    ' created, so the task owns these handles.
                    Try
                        If lExecutionIdentity Is Nothing Then
                            Return lCreate()
                        End If
                        Return WindowsIdentity.RunImpersonated(lExecutionIdentity, lCreate)
                    Finally
                        lExecutionIdentity?.Dispose()
                        lCurrentIdentity?.Dispose()
                    End Try

                End Function)

            Return lTask
        End Function
#End Region

#End Region

        ''' <summary>
        ''' Returns True when any info field on any card is marked mandatory Yes. Cards that are
        ''' Nothing give False.
        ''' </summary>
        Private Shared Function HasMandatoryInfoFields(aSample As SampleFullDTO) As Boolean
            If aSample.InfoCards Is Nothing Then
                Return False
            Else
                Return (From lIc In aSample.InfoCards
                        From lIi In lIc.InfoFields
                        Where lIi.IsMandatory = ThreeState.Yes).Any
            End If
        End Function

#End Region

        ''' <summary>
        ''' Builds an unsaved sample record whose defaults are copied from the template and whose ID
        ''' and code come from aParams.
        ''' </summary>
        Private Function GetSampleRecord(aParams As InitializerStub, aSampleType As RndvSt, aSampleCreationUserPreference As ScCreatePg) As RndvSc
            Dim lResult = New RndvSc
            Dim lCreatedDate = TimeZone.ClientTimeZoneNow
            lResult.SC = aParams.SampleId
            lResult.SC_VALUE = aParams.ShortDescription
            lResult.ST = aSampleType.ST
            lResult.ST_VERSION = aSampleType.VERSION
            lResult.ST_SHORT_DESC = aSampleType.SHORT_DESC
            lResult.DESCRIPTION = aSampleType.DESCRIPTION
            lResult.LC = aSampleType.SC_LC
            lResult.CREATED_BY = Session.User.UserId
            lResult.CREATION_DATE = lCreatedDate

            'From the sampling date we should not do any conversion, because it is used for labeling purposes. 
            'We imagine the label being printed at the customer where this time needs to be same as possibly written on the label.
            'Converting the user time to UTC is responsability of accessing layers.

            lResult.SAMPLING_DATE = If(aParams.ReferenceDate, lCreatedDate)
            lResult.PRIORITY = aSampleType.PRIORITY
            lResult.LABEL_FORMAT = aSampleType.LABEL_FORMAT
            lResult.DESCR_DOC = aSampleType.DESCR_DOC
            lResult.DESCR_DOC_VERSION = aSampleType.DESCR_DOC_VERSION
            lResult.SHELF_LIFE_VAL = aSampleType.SHELF_LIFE_VAL
            lResult.SHELF_LIFE_UNIT = aSampleType.SHELF_LIFE_UNIT
            lResult.ALLOW_ANY_PP = aSampleType.ALLOW_ANY_PP
            lResult.ALLOW_ANY_IP = aSampleType.ALLOW_ANY_IP
            lResult.CONTEXT = aSampleType.CONTEXT
            lResult.RndvContext = aSampleType.RndvContext

            ' SingleOrDefault throws if more than one active lifecycle matches. When none matches,
            ' the navigation is left unset and only the LC code is kept.
            Dim lSampleLc = Session.Context.RndvLc.Where(Function(lLc) lLc.LC = aSampleType.SC_LC AndAlso lLc.ACTIVE = NullableBool.True).SingleOrDefault()

            If lSampleLc IsNot Nothing Then lResult.RndvLc = lSampleLc

            ' Defaults are applied after the template copy but before the class and code, so the
            ' two assignments below take precedence over them.
            SetSampleDefaultValues(lResult)

            ' WhenInfoAvailable forces class "1". Every other preference takes the template's
            ' ST_CLASS.
            Select Case aSampleCreationUserPreference
                Case ScCreatePg.WhenInfoAvailable
                    lResult.SC_CLASS = "1"
                Case Else
                    If aSampleType IsNot Nothing Then
                        lResult.SC_CLASS = aSampleType.ST_CLASS
                    Else
                        lResult.SC_CLASS = Nothing
                    End If
            End Select

            ' The code is generated last so the generator sees the fully populated record. Without
            ' a reference date it uses a fresh current time rather than lCreatedDate.
            lResult.SC_VALUE = GenerateSampleCode(lResult, aSampleType, aParams.RequestId, If(aParams.ReferenceDate, TimeZone.ClientTimeZoneNow))

            ' A description from the caller replaces the template's description only when it is
            ' non-empty.
            If Not String.IsNullOrEmpty(aParams.Description) Then
                lResult.DESCRIPTION = aParams.Description
            End If

            Return lResult
        End Function

#End Region

    End Class

End Namespace
