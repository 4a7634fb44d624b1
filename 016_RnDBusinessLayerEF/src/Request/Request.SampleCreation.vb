' Creates samples under an existing request, and records request-level creation and update details
' with their events. CreateSample checks that the request template, the request and the sample
' type exist, draws a new sample id, and resolves the sample's short description. It then builds
' info cards and parameter groups through a temporary assignment-frequency context and passes them
' to RequestSample.Create. CreateSampleInTask does the same checks and preparation on the calling
' session, then runs CreateSample on a task from the supplied factory, in a session obtained with
' the shared bag, impersonating the Windows token captured from the caller. UpdateRequestRecord
' and CreateRequestInfoDetails write request data and log events through InsertEvent, and
' HasMandatoryInfoFields inspects the info fields of a request DTO.
Imports AutoMapper
Imports KellermanSoftware.CompareNetObjects
Imports Newtonsoft.Json
Imports RnD.BusinessLayer.EF.AssignmentFrequency
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Request
Imports RnD.BusinessLayer.EF.Sample
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Exceptions
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Request
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Extensions
Imports RnD.Common.Interfaces
Imports RnD.Common.Model
Imports RnD.Common.Utilities
Imports RnD.Common.Utils
Imports RnD.FormulaEvaluator.NCalc
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Model.EF.ModelObjects
Imports RnD.MultiTimezone.NodaTime
Imports RnD.Security
Imports RnsecurityT.Common
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Security.Principal
Imports System.Transactions
Imports RnD.Model.EF

Namespace Request
    Partial Friend Class Request
        Inherits RnD.BusinessLayer.EF.Base.BusinessObject
        Implements IRequest

        ''' <summary>
        ''' Builds and persists one sample for request aRequestId and returns its DTO. The template,
        ''' request and sample type are checked in that order, so the first missing one decides
        ''' which translated BusinessException is thrown. The caller's aContext list is changed in
        ''' place: its SampleType key takes the sample type's short description before parameter
        ''' groups are initialized.
        ''' </summary>
        Private Function CreateSample(ByVal aRequestTemplate As IRequestTemplateInformation,
                                      ByVal aRequestId As Decimal,
                                      ByVal aSampleTypeInformation As SampleTypeInformation,
                                      ByVal aReferenceDate As DateTimeOffset,
                                      ByVal aParameterProfiles As IEnumerable(Of ParameterProfileStub),
                                      ByVal aSequenceNumber As Decimal,
                                      ByVal aContext As List(Of ContextKeyDTO),
                                      Optional ByVal aChildSampleShortDescription As String = "") As SampleFullDTO

            Dim lSampleTypeInfo As SampleTypeInformation = aSampleTypeInformation
            Dim lReferenceDate As DateTimeOffset = aReferenceDate
            ' Looks up the template by both its id and its version, so a template whose id exists
            ' in another version still counts as not found.
            Dim lRequestTemplate As RequestTemplateRecord = Session.Context.RndvRt.FindFast(Session.Context, aRequestTemplate.RequestTemplate, aRequestTemplate.RequestTemplateVersion)
            If lRequestTemplate Is Nothing Then
                Throw New BusinessException(GetTranslatedException("RequestTemplateNotFound"))
            End If

            If Session.Context.RndvRq.FindFast(Session.Context, aRequestId) Is Nothing Then
                Throw New BusinessException(GetTranslatedException("RequestNotFound"))
            End If

            Dim lSampleType As SampleTypeRecord = Session.Context.RndvSt.FindFast(Session.Context, lSampleTypeInfo.SampleType, lSampleTypeInfo.SampleTypeVersion)
            If lSampleType Is Nothing Then
                Throw New BusinessException(GetTranslatedException("SampleTypeNotFound"))
            End If
            ' The header is mapped into a full DTO only because the code generator takes the
            ' parent request in that shape; only header fields are filled.
            Dim lParentRequestDto As RequestFullDTO = Mapper.Map(Of RequestHeaderDTO, RequestFullDTO)(GetHeader(aRequestId))

            ' Compute samples' ID and Short Description
            Dim lSampleId As Decimal = SequenceGenerator.GetSequence(Of SampleSequenceRecord)()

            Dim lChildSampleShortDescription As String
            ' Carries what the detail initializers need to attach rows to the new sample.
            ' ShortDescription is filled in once the description is resolved, before either
            ' InitializeDetails call receives this object.
            Dim lInitializer As New InitializerStub With {.SampleId = lSampleId, .RequestId = aRequestId,
                                                          .ReferenceDate = lReferenceDate, .Template = lSampleTypeInfo.SampleType,
                                                          .TemplateVersion = lSampleTypeInfo.SampleTypeVersion}
            ' A minimal sample DTO holding only id, template and version, so the code generator
            ' can derive a description before the real sample is created.
            Dim lFakeSample As New SampleFullDTO With {
                .ID = lSampleId,
                .TemplateId = lSampleTypeInfo.SampleType,
                .TemplateVersion = lSampleTypeInfo.SampleTypeVersion
            }
            ' A null or empty argument means the description is generated; any other value is kept
            ' as given. For example, "" leads to Generate, while "S-01" becomes the description
            ' unchanged.
            If String.IsNullOrEmpty(aChildSampleShortDescription) Then
                lChildSampleShortDescription = RequestChildElementCodeGenerator.Generate(lParentRequestDto,
                                                                                         lRequestTemplate,
                                                                                         lFakeSample,
                                                                                         lSampleType,
                                                                                         lReferenceDate)
            Else
                lChildSampleShortDescription = aChildSampleShortDescription
            End If
            lInitializer.ShortDescription = lChildSampleShortDescription

            ' Compute child' info cards
            Dim lInfocardContext As New CustomAssignmentFrequencyContext(Of SampleFullDTO, SampleFullDTO, RnD.Model.ISample)(Session,
                                                                                                                            True)
            ' Source objects are deep-copied into targets when the context maps samples.
            lInfocardContext.SetMapper(Sub(aSource, aTarget) DeepCopy.Copy(aSource, aTarget))
            ' Both detail collections get the same resolver. It has to be installed before their
            ' InitializeDetails calls, and it only works while the context is still undisposed.
            SampleInfoCards.SetContextResolver(lInfocardContext.ContextResolver)
            ParameterGroups.SetContextResolver(lInfocardContext.ContextResolver)
            ' The details of the new sample are initialized to be inserted with their children.
            Dim infoCards As ICollection(Of InfoCardStub) = SampleInfoCards.InitializeDetails(lInitializer,
                                                                                              ModifyFlag.Insert,
                                                                                              Nothing)
            ' Only the first SampleType key is changed. With no such key, the context stays as it
            ' was. Info cards above were initialized with Nothing as context, so only parameter
            ' groups see this value.
            Dim lSampleTypeKey As ContextKeyDTO = aContext.FirstOrDefault(Function(x) x.KeyType = ContextKeyType.SampleType)
            If lSampleTypeKey IsNot Nothing Then
                lSampleTypeKey.Value = lSampleType.SHORT_DESC
            End If

            ' Compute child' parameters
            Dim lParameterGroups As ICollection(Of ParameterGroupStub) = ParameterGroups.InitializeDetails(lInitializer,
                                                                                                           ModifyFlag.Insert,
                                                                                                           aContext)
            ' Disposed once both InitializeDetails calls have finished. The additional parameter
            ' groups below are built without the context.
            lInfocardContext.Dispose()
            ' Adds parameter groups that come from the supplied parameter profiles, keyed to the
            ' same new sample id.
            Dim additionalParameterGroups As ICollection(Of ParameterGroupStub) = InitializeAdditionalParameterGroups(lSampleId, lSampleTypeInfo, aParameterProfiles)

            ' RequestSample performs the actual creation. It gets a copy of the sample type
            ' information bound to this session, plus every collection prepared above.
            Dim lRequestSample As RequestSample = New RequestSample(Session, aRequestId, aRequestTemplate)
            Dim lSampleTypeInfoCopy As SampleTypeInformation = New SampleTypeInformation(Session, lSampleTypeInfo)
            Dim lResult As SampleFullDTO = lRequestSample.Create(lSampleId, lSampleTypeInfoCopy, lReferenceDate,
                                      infoCards, lParameterGroups, additionalParameterGroups,
                                      aSequenceNumber, lChildSampleShortDescription, lRequestTemplate, aContext)
            Return lResult
        End Function

        ''' <summary>
        ''' Returns an already started task that yields the created sample. Lookup failures are
        ''' thrown right away on the calling thread, not through the task. A missing sample type
        ''' here gives a message formatted with the sample type id.
        ''' </summary>
        Private Function CreateSampleInTask(ByVal aRequestTemplate As IRequestTemplateInformation,
                                            ByVal aRequestId As Decimal,
                                            ByVal aSampleTypeInformation As SampleTypeInformation,
                                            ByVal aReferenceDate As DateTimeOffset,
                                            ByVal aParameterProfiles As IEnumerable(Of ParameterProfileStub),
                                            ByVal aSequenceNumber As Decimal,
                                            ByVal aSessions As ConcurrentBag(Of OrderedSession),
                                            ByVal aTaskFactory As TaskFactory,
                                            ByVal aContext As List(Of ContextKeyDTO),
                                            Optional ByVal aParentRequestDto As RequestFullDTO = Nothing,
                                            Optional ByVal aChildSampleShortDescription As String = "") As Task(Of SampleFullDTO)
            Dim lSampleTypeInfo As SampleTypeInformation = aSampleTypeInformation
            Dim lReferenceDate As DateTimeOffset = aReferenceDate
            Dim lRequestTemplate As RequestTemplateRecord = Session.Context.RndvRt.FindFast(Session.Context, aRequestTemplate.RequestTemplate, aRequestTemplate.RequestTemplateVersion)
            If lRequestTemplate Is Nothing Then
                Throw New BusinessException(GetTranslatedException("RequestTemplateNotFound"))
            End If

            If Session.Context.RndvRq.FindFast(Session.Context, aRequestId) Is Nothing Then
                Throw New BusinessException(GetTranslatedException("RequestNotFound"))
            End If

            Dim lSampleType As SampleTypeRecord = Session.Context.RndvSt.FindFast(Session.Context, lSampleTypeInfo.SampleType, lSampleTypeInfo.SampleTypeVersion)
            If lSampleType Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("SampleTypeNotFoundAtCreation"), lSampleTypeInfo.SampleType))
            End If

            ' Here the SampleType key is set before any initialization, so the aContext captured
            ' by the task already holds the short description. CreateSample makes the same
            ' assignment again.
            Dim lSampleTypeKey As ContextKeyDTO = aContext.FirstOrDefault(Function(x) x.KeyType = ContextKeyType.SampleType)
            If lSampleTypeKey IsNot Nothing Then
                lSampleTypeKey.Value = lSampleType.SHORT_DESC
            End If

            ' A parent request supplied by the caller spares a GetHeader lookup. When it is
            ' Nothing, the header is read from the current session.
            Dim lParentRequestDto As RequestHeaderDTO = aParentRequestDto
            If aParentRequestDto Is Nothing Then
                lParentRequestDto = GetHeader(aRequestId)
            End If

            ' Compute samples' ID and Short Description
            Dim lSampleId As Decimal = SequenceGenerator.GetSequence(Of SampleSequenceRecord)()

            Dim lInitializer As New InitializerStub With {.SampleId = lSampleId, .RequestId = aRequestId,
                                                          .ReferenceDate = lReferenceDate, .Template = lSampleTypeInfo.SampleType,
                                                          .TemplateVersion = lSampleTypeInfo.SampleTypeVersion}
            Dim lFakeSample As New SampleFullDTO With {
                .ID = lSampleId,
                .TemplateId = lSampleTypeInfo.SampleType,
                .TemplateVersion = lSampleTypeInfo.SampleTypeVersion
            }

            Dim lChildSampleShortDescription As String
            If String.IsNullOrEmpty(aChildSampleShortDescription) Then
                ' The description is resolved on the calling session and passed into the task, so
                ' CreateSample uses it as given rather than generating one in the worker session.
                lChildSampleShortDescription = RequestChildElementCodeGenerator.Generate(lParentRequestDto,
                                                                                         lRequestTemplate,
                                                                                         lFakeSample,
                                                                                         lSampleType,
                                                                                         lReferenceDate)
            Else
                lChildSampleShortDescription = aChildSampleShortDescription
            End If
            lInitializer.ShortDescription = lChildSampleShortDescription

            ' Compute child' info cards
            Dim lInfocardContext As New CustomAssignmentFrequencyContext(Of SampleFullDTO, SampleFullDTO, RnD.Model.ISample)(Session,
                                                                                                                            True)
            lInfocardContext.SetMapper(Sub(aSource, aTarget) DeepCopy.Copy(aSource, aTarget))
            SampleInfoCards.SetContextResolver(lInfocardContext.ContextResolver)
            ParameterGroups.SetContextResolver(lInfocardContext.ContextResolver)
            ' Same resolver wiring and initialization order as in CreateSample, run on the calling
            ' session.
            Dim infoCards As ICollection(Of InfoCardStub) = SampleInfoCards.InitializeDetails(lInitializer,
                                                                                              ModifyFlag.Insert,
                                                                                              Nothing)

            ' Compute child' parameters
            Dim lParameterGroups As ICollection(Of ParameterGroupStub) = ParameterGroups.InitializeDetails(lInitializer,
                                                                                                           ModifyFlag.Insert,
                                                                                                           aContext)

            Dim additionalParameterGroups As ICollection(Of ParameterGroupStub) = InitializeAdditionalParameterGroups(lSampleId, lSampleTypeInfo, aParameterProfiles)
            ' Unlike in CreateSample, disposal here comes after the additional parameter groups
            ' are built.
            lInfocardContext.Dispose()

            Dim lRequest As RequestRecord = Session.Context.RndvRq.FindAsNoTracking(Session, aRequestId)

            ' Captured on the calling thread, because task threads do not inherit it. With
            ' ifImpersonating set to True, GetCurrent returns Nothing when the caller is not
            ' impersonating, so the token is then Nothing.
            Dim currentUserToken = WindowsIdentity.GetCurrent(True)?.AccessToken

            ' Runs on a thread chosen by the task factory. It captures the validated inputs and
            ' the resolved description from this method.
            Dim func As Func(Of SampleFullDTO) = Function()
                                                     'Below code is used to force the same Windows Context in all the threads
                                                     Dim lImpersonatedIdentity As WindowsImpersonationContext = WindowsIdentity.Impersonate(If(currentUserToken IsNot Nothing, currentUserToken.DangerousGetHandle(), IntPtr.Zero))
                                                     ' A new Request bound to a session from the shared
                                                     ' bag runs CreateSample, so each task does its
                                                     ' database work in its own session object rather
                                                     ' than this instance's session.
                                                     Dim lSampleDto = Sessions.CreateNewOrUseExistingForTask(Session, aSessions).InvokeMethodInSession(Function(lSession) New Request(lSession).CreateSample(aRequestTemplate, aRequestId, lSampleTypeInfo, lReferenceDate,
                                                                                                  aParameterProfiles, aSequenceNumber, aContext,
                                                                                                  lChildSampleShortDescription))
                                                     ' Restores the worker thread's previous identity
                                                     ' before the result is returned.
                                                     lImpersonatedIdentity.Undo()
                                                     Return lSampleDto
                                                 End Function
            ' Schedules the work with the factory's own scheduler and options; the caller observes
            ' completion or exceptions through the returned task.
            Return aTaskFactory.StartNew(Of SampleFullDTO)(func)
        End Function

        ''' <summary>
        ''' Applies only the differing values from aComparisonResult to a stored request, then logs
        ''' a RequestUpdated event. A missing request raises ArgumentException, not the
        ''' BusinessException used by the sample methods.
        ''' </summary>
        Private Sub UpdateRequestRecord(ByVal aRequestId As Decimal,
                                        ByVal aComparisonResult As ComparisonResult)
            Dim lRequest As RequestRecord = Session.Context.RndvRq.FindFast(Session.Context, aRequestId)
            If lRequest Is Nothing Then
                Throw New ArgumentException(String.Format(CustomConstants.Culture, "Request with id {0} was not found!", aRequestId))
            End If
            ' Set object new values
            Dim lRequestDto As New RequestHeaderDTO
            ' Round trip from entity to header DTO, overlay of the differences only, and back onto
            ' the same entity. Fields outside the comparison keep their stored values.
            RnD.BusinessLayer.EF.Common.CustomMapper.Map(lRequest, lRequestDto)
            aComparisonResult.SetObjectDifferenceOnly(lRequestDto)
            RnD.BusinessLayer.EF.Common.CustomMapper.Map(lRequestDto, lRequest)
            ' WHAT stores the description of three What flags combined into one value.
            lRequest.WHAT = EnumExtensions.GetDescription(What.InfoCardDeleted Or What.InfoCardAttached Or What.ParameterGroupAttached)

            ' The event carries the request's template version, read after the mapping back onto
            ' the entity.
            InsertEvent(lRequest, EventType.RequestUpdated,
                        New CustomKeyValuePair(Of String, Object)("RT_VERSION", lRequest.RT_VERSION))
        End Sub

        ''' <summary>
        ''' Add Request Info Cards, Attributes, location types
        ''' </summary>
        ''' <param name="aContext"></param>
        ''' <param name="aParams"></param>
        ''' <param name="lRequestTemplate"></param>
        ''' <param name="lResult"></param>
        ''' <param name="aParentRequestTemplate"></param>
        ''' <remarks></remarks>
        Private Sub CreateRequestInfoDetails(ByVal aContext As List(Of ContextKeyDTO), ByVal aParams As InitializerStub, ByVal lRequestTemplate As RequestTemplateRecord, ByVal lResult As RequestFullDTO, aParentRequestTemplate As RequestTemplateRelation)
            Log.Info("The retrieved RequestTemplate is not nothing, the Attributes and InfoCards will be assigned.")
            ' Add automatically attributes and locations
            lResult.Attributes = Attributes.InheritAttributes(aParams.RequestId.Value, lRequestTemplate, aParentRequestTemplate, aContext)
            ' Attributes and location types go onto lResult before the info card context is built,
            ' so the context's source object already holds them.
            lResult.LocationTypes = Locations.AddRequestLocations(aParams.RequestId.Value, lRequestTemplate, aContext)
            Dim lInfocardContext As New CustomAssignmentFrequencyContext(Of RequestFullDTO, RequestFullDTO, RnD.Model.IRequest)(Session,
                                                                                                                               True)
            ' lResult becomes the context source object, and the resolver is installed on
            ' InfoCards before InitializeDetails runs.
            lInfocardContext _
                .SetMapper(Sub(src, dst) DeepCopy.Copy(src, dst)) _
                .SetContextSourceObject(lResult)
            InfoCards.SetContextResolver(lInfocardContext.ContextResolver)
            Dim lInfoCards As ICollection(Of InfoCardStub) = InfoCards.InitializeDetails(aParams, ModifyFlag.Insert, Nothing)
            ' The initialized stubs are created through CreateDetails, and the result is exposed
            ' on the DTO as a queryable.
            lResult.InfoCards = InfoCards.CreateDetails(lInfoCards).AsQueryable
            lInfocardContext.Dispose()
            Dim lPrimaryKeyList As New List(Of PrimaryKey)
            ' Called on the id before its Value is read for the primary key and the event.
            CheckNullable(lResult.ID)
            ' The event's key list holds a single entry named "RQ" with the new request's id.
            lPrimaryKeyList.Add(New PrimaryKey With {.Name = "RQ", .Value = lResult.ID.Value})
            ' A RequestCreated event records which template and template version the request was
            ' created from.
            InsertEvent(lPrimaryKeyList, ObjectType.Request, lResult.ID.Value, EventType.RequestCreated,
                        New CustomKeyValuePair(Of String, Object)() With {
                             .Key = "RT",
                             .Value = lRequestTemplate.RT
                        },
                        New CustomKeyValuePair(Of String, Object)() With {
                             .Key = "RT_VERSION",
                             .Value = lRequestTemplate.VERSION
                        })
        End Sub

        ''' <summary>
        ''' Checks whether the current Request instance contains Mandatory Field Values in InfoCards
        ''' </summary>
        ''' <param name="aRequest">The request entity instance</param>
        ''' <returns>True whether the request contains at least one mandatory info field value</returns>
        Private Shared Function HasMandatoryInfoFields(aRequest As RequestFullDTO) As Boolean
            ' Returns False when InfoCards is Nothing. Otherwise it flattens every card's fields
            ' into card and field pairs and returns True as soon as one field has IsMandatory
            ' equal to ThreeState.Yes. Fields in any other state do not count.
            Return If(aRequest.InfoCards IsNot Nothing,
                      aRequest.InfoCards _
                        .SelectMany(Function(lIc) lIc.InfoFields, Function(lIc, lIi) New With {lIc, lIi}) _
                        .Where(Function(a) a.lIi.IsMandatory = ThreeState.Yes).Any(),
                      False)
        End Function

    End Class
End Namespace
