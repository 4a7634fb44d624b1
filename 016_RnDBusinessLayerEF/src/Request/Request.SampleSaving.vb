' Part of the Request business object that lists the child request templates a request may still
' get and saves samples created for a request. GetAssignableRequests counts the request's existing
' child requests per template and version. SaveCreatedSamples first waits for the sample-creation
' tasks, then merges and commits the worker sessions in their Sequence order, and only then
' updates the request's sample counter, sampling date and WHAT text on the main session.
' SetCreatedSamples applies the same request update to samples that already exist.
' InitializeAdditionalParameterGroups builds insert-flagged parameter groups for a sample from
' parameter profiles.
Imports System.Threading
Imports PostSharp.Extensibility
Imports RnD.BusinessLayer.EF.Authorization
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Request
Imports RnD.BusinessLayer.EF.Sample
Imports RnD.BusinessLayer.EF.Service
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Request
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Model.EF.History

Namespace Request

  Partial Friend Class Request
    Inherits BusinessObject
    Implements RnD.BusinessLayer.Interfaces.Request.IRequest

    ''' <summary>
    ''' Returns the request template's child templates whose class RT_CL equals aRequestType,
    ''' ordered by the link SEQ. Each result counts the request's child requests already built on
    ''' that exact template and version. For example, two child requests on template X version 2
    ''' give ExistingRequests = 2 for X v2, and 0 for X v3. The list is built in memory, so the
    ''' returned IQueryable does not query the database again.
    ''' </summary>
    Friend Function GetAssignableRequests(aId As Decimal?, aRequestType As String) As IQueryable(Of AssignableRequestTemplateDTO) Implements RnD.BusinessLayer.Interfaces.Request.IRequest.GetAssignableRequests
      Dim requestEntity As RequestRecord = Session.Context.RndvRq.FindFast(Session.Context, aId)
      If requestEntity Is Nothing Then
        Throw New BusinessException(GetTranslatedException("RequestNotFound"))
      End If
      Dim childRequestTemplates = requestEntity.RndvRt.ChildRequestTemplates
      Dim childRequests = requestEntity.ChildRequests

      ' Child links whose ChildRequest is Nothing are left out, so they never add to a count.
      Dim existingRequests = (From lRq In childRequests
                              Where lRq.ChildRequest IsNot Nothing
                              Select New With {.Template = lRq.ChildRequest.RT,
                                               .TemplateVersion = lRq.ChildRequest.RT_VERSION})

      Dim result = (From lRt In childRequestTemplates
                    Let lChildRequest = NavigateRndvRtChild(lRt)
                    Where lChildRequest.RT_CL = aRequestType
                    Let lCount = Aggregate lExisting In existingRequests
                                 Where lExisting.Template = lChildRequest.RT AndAlso lExisting.TemplateVersion = lChildRequest.VERSION
                                 Into Count()
                    Order By lRt.SEQ
                    Select New AssignableRequestTemplateDTO With {.ID = lChildRequest.RT,
                                                                  .Version = lChildRequest.VERSION,
                                                                  .Description = lChildRequest.DESCRIPTION,
                                                                  .ExistingRequests = lCount,
                                                                  .ShortDescription = lChildRequest.SHORT_DESC}).ToList

      Return result.AsQueryable
    End Function

    ''' <summary>
    ''' The child template a template link leads to, at the version in force.
    ''' </summary>
    Private Function NavigateRndvRtChild(aLink As RequestTemplateRelation) As RequestTemplateRecord
      Return New Navigable.NavigableRndvRtRt(Session, aLink).RndvRtChild
    End Function

    ''' <summary>
    ''' Returns one more than the highest SEQ stored for the request's samples, or 1 when it has
    ''' none. For example, SEQ values 1, 2 and 5 give 6, so gaps are not refilled.
    ''' </summary>
    Private Function GetNextSampleSequenceNumber(aRequestId As Decimal) As Decimal
      Log.Info("Getting next sample sequence number.")
      Dim nextSampleSequenceNumber As Decimal = 1

      Dim sampleSequenceResults = (From lRqSc In Session.Context.RndvRqSc
                                      Where lRqSc.RQ = aRequestId).
                                        Select(Function(lRqSc) lRqSc.SEQ).ToList

      If sampleSequenceResults.Any Then
        nextSampleSequenceNumber = sampleSequenceResults.Max + 1
      End If

      Return nextSampleSequenceNumber
    End Function

    ''' <summary>
    ''' Every task must finish before any session is committed. If a task fails, WaitAll throws,
    ''' nothing is saved, and the catch block cleans up the sessions.
    ''' </summary>
    Private Function SaveCreatedSamples(aRequestId As Decimal, aTaskList As List(Of Task(Of SampleFullDTO)), aSessions As IEnumerable(Of OrderedSession)) As IEnumerable(Of SampleFullDTO)
      Log.Info("Save created request sample.")
      Dim timeout As New TimeSpan(0, 0, 0, 0, -1) 'infinite timeout
      Dim sampleResults As New List(Of SampleFullDTO)

      Try
        Global.System.Threading.Tasks.Task.WaitAll(aTaskList.ToArray, timeout)

        ' The worker sessions are committed in ascending Sequence order. The reassignment means
        ' the catch block also walks the sorted list if a later step fails.
        Dim sortedSessions = (From lSession In aSessions
                              Order By lSession.Sequence).ToList

        aSessions = sortedSessions

        ' Results keep the task order, not the session order.
        sampleResults.AddRange((From lTask In aTaskList
                                Select lTask.Result))

        For Each lSession In aSessions
          ' Each worker session's event tree and sample authorizations are moved into the main
          ' session before that worker saves its changes. ToDictionary throws if the same
          ' SampleStub appears in both caches.
          Session.EventTree.Insert(lSession, lSession.EventTree)
          DirectCast(Session, IBusinessLayerSession).Authorizer.SampleAuthorizationCache = DirectCast(Session, IBusinessLayerSession).Authorizer.SampleAuthorizationCache.Concat(lSession.Authorizer.SampleAuthorizationCache).ToDictionary(Of SampleStub, ObjectAuthorization)(Function(x) x.Key, Function(x) x.Value)
          lSession.SaveChanges("CreateRequestSample", False)
          lSession.CleanUp()
        Next

        ' The request is reloaded through the main session only after all worker sessions are
        ' saved. The changes below are tracked by that session, and this method does not save
        ' them.
        Dim rndvRq As RequestRecord = Session.Context.RndvRq.FindFast(Session.Context, aRequestId)

        If rndvRq Is Nothing Then
          Throw New BusinessException(BusinessError.NotFound)
        End If

        With rndvRq
          ' The counter grows by the number of created samples. For example, Nothing with 3 tasks
          ' gives 3, and 4 with 3 tasks gives 7.
          .SC_COUNTER = If(.SC_COUNTER Is Nothing, aTaskList.Count, .SC_COUNTER + aTaskList.Count)
          If .SAMPLING_DATE Is Nothing Then
            .SAMPLING_DATE = TimeZone.ClientTimeZoneNow
          End If
          If String.IsNullOrEmpty(.WHAT) Then
            .WHAT = What.SampleSet.GetDescription
          End If
        End With

      Catch ex As Exception
        For Each lSession In aSessions
          lSession.CleanUp()
        Next
        Log.ErrorFormat("An error occurred during saving the created request sample. {0}", ex)
        Throw
      End Try

      Return sampleResults
    End Function

    ''' <summary>
    ''' Applies the same counter, sampling date and WHAT update as SaveCreatedSamples, but for
    ''' samples that already exist. No tasks or sessions are involved. It returns a new list holding
    ''' the given samples.
    ''' </summary>
    Private Function SetCreatedSamples(aRequestId As Decimal, aSampleList As List(Of SampleFullDTO)) As IEnumerable(Of SampleFullDTO)
      Log.Info("Save created request sample.")
      Dim sampleResults As New List(Of SampleFullDTO)

      Try
        sampleResults.AddRange(aSampleList)

        Dim historyEntities As New List(Of HistoryObject)

        Dim rndvRq As RequestRecord = Session.Context.RndvRq.FindFast(Session.Context, aRequestId)

        If rndvRq Is Nothing Then
          Throw New BusinessException(BusinessError.NotFound)
        End If

        For Each lHistoryObject In historyEntities
          Session.Context.HistoryEntities.Add(lHistoryObject)
        Next

        With rndvRq
          ' For example, SC_COUNTER 4 with two samples gives 6.
          .SC_COUNTER = If(.SC_COUNTER Is Nothing, aSampleList.Count, .SC_COUNTER + aSampleList.Count)
          If .SAMPLING_DATE Is Nothing Then
            .SAMPLING_DATE = TimeZone.ClientTimeZoneNow
          End If
          If String.IsNullOrEmpty(.WHAT) Then
            .WHAT = What.SampleSet.GetDescription
          End If
        End With

      Catch ex As Exception

        Log.ErrorFormat("An error occurred during saving the created request sample. {0}", ex)
        Throw
      End Try

      Return sampleResults
    End Function

    ''' <summary>
    ''' Builds one parameter group per profile that resolves to a version of 0 or more. Profiles
    ''' whose resolved version is below 0 are skipped without error. Each group is tied to the
    ''' sample and its type and flagged for insert, and its parameters are initialised along with
    ''' it.
    ''' </summary>
    Private Function InitializeAdditionalParameterGroups(aSampleCode As Decimal, aSampleType As SampleTypeInformation, aParameterProfiles As IEnumerable(Of ParameterProfileStub)) As ICollection(Of ParameterGroupStub)
      Dim result As New List(Of ParameterGroupStub)
      Dim sampleParameters As New SampleParameters(Session)
      Dim parameterGroupContext As New AssignmentFrequency.CustomAssignmentFrequencyContext(Of ParameterGroupStub, ParameterGroupFullDTO, IParameterGroup)(Session, False)
      ' The mapper first maps src into a new object, then maps that object onto dst.
      parameterGroupContext.SetMapper(
        Sub(src, dst)
          CustomMapper.Map(
            CustomMapper.Map(src, Nothing), dst)
        End Sub)

      ' The parameter helper resolves contexts through the parameter group context, so both work
      ' on the same current group.
      sampleParameters.SetContextResolver(parameterGroupContext.ContextResolver)

      For Each lparameterProfile In aParameterProfiles
        Dim parameterProfileData As New ParameterProfileInformation(Session, lparameterProfile.ParameterProfile, lparameterProfile.ParameterProfileVersion, lparameterProfile.Context, lparameterProfile.ContextKey1, lparameterProfile.ContextKey2, lparameterProfile.ContextKey3, lparameterProfile.ContextKey4, lparameterProfile.ContextKey5)

        If parameterProfileData.ParameterProfileVersion >= 0 Then
          Dim sampleParameterGroups As New SampleParameterGroups(Session)
          Dim parameterGroup As ParameterGroupStub = sampleParameterGroups.InitParameterGroup(parameterProfileData)

          parameterGroup.SampleId = aSampleCode
          parameterGroup.Template = aSampleType.SampleType
          parameterGroup.TemplateVersion = aSampleType.SampleTypeVersion
          ' A missing delay becomes 0 and an undefined unit becomes Day, so each group leaves with
          ' a concrete schedule.
          If parameterGroup.Delay Is Nothing Then
            parameterGroup.Delay = 0D
          End If
          If parameterGroup.DelayUnit = DelayUnit.Undefined Then
            parameterGroup.DelayUnit = DelayUnit.Day
          End If
          parameterGroup.ManuallyAdded = NullableBool.True
          parameterGroup.ModifyFlag = ModifyFlag.Insert
          ' The group becomes the context source before its parameters are initialised, so the
          ' resolver set above sees this group while the parameters are built.
          parameterGroupContext.SetContextSourceObject(parameterGroup)
          parameterGroup.Parameters = sampleParameters.InitializeDetails(parameterGroup, ModifyFlag.Insert)
          result.Add(parameterGroup)
        End If
      Next
      ' The context is disposed only after every group is built.
      parameterGroupContext.Dispose()

      Return result
    End Function

  End Class

End Namespace
