' Reads samples from the Entity Framework session context, turns them into SampleFullDTO objects,
' and builds planned child-sample stubs from template rows. The header queries all start from the
' base RndvSc_FullDto projection. The layout-aware ones widen it with attribute, info-field and
' location projections chosen from layout field names, then enrich each materialized DTO with
' locations, formatted attributes, value lists and creator user names. Both InitSamplingDetails
' overloads walk template-to-sample-type rows in POSITION order and skip sample types without an
' active version. For each remaining row they let AssignmentFrequency decide, for a reference
' date, whether a stub is produced. Helper objects are built lazily from the shared Session and
' reused for the life of the instance.
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Imports System.Linq.Expressions
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Layout
Imports RnD.BusinessLayer.EF.Location
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.AssignmentFrequency
Imports RnD.BusinessLayer.Interfaces.Sample

Namespace Sample

    Partial Public Class Samples
        Inherits BusinessObject
        Implements ISamples

        ''' <summary>
        ''' Shared across all instances and assigned once by the shared constructor, before any
        ''' instance member can run.
        ''' </summary>
        Private Shared Log As LorriVio.Logger.ILog
        Shared Sub New()
            Log = LogManager.GetLogger(GetType(Sample))
        End Sub

        ''' <summary>
        ''' Friend, so instances are only created inside this assembly; the session passed here is
        ''' used by every query and handed to each lazily built helper.
        ''' </summary>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Predicate matching a record whose SC equals one scanned value; it is wrapped in a
        ''' FindSingleElementById delegate so GetScanningExpression can build the match for each
        ''' scanned element.
        ''' </summary>
        Friend Shared Function FindSingleElementByIdImplementation(ByVal aScannedElement As Decimal) As Expression(Of Func(Of SampleSequenceRecord, Boolean))
            Return (Function(x) x.SC = aScannedElement)
        End Function

#Region "New"

        ''' <summary>
        ''' Deferred query: nothing runs until the caller enumerates. It goes from request-to-sample
        ''' link rows to their samples, and link rows with no sample are dropped before mapping.
        ''' </summary>
        Public Function GetHeaders(aRequestId As Decimal) As IQueryable(Of SampleFullDTO) Implements ISamples.GetHeaders
            Return (From lSample In CType(Session.Context.RndvRqSc, DbQuery(Of RndvRqSc)).Include("RndvSc").Include("RndvRq")
                    Where lSample.RQ = aRequestId
                    Select lSample.RndvSc).
                    Where(Function(item) item IsNot Nothing).Select(CustomMapper.RndvSc_FullDto)
        End Function

        ''' <summary>
        ''' Uses sample-to-sample link rows with SC as the parent id and ChildSample as the
        ''' navigation, so it returns the direct children of aSampleId.
        ''' </summary>
        Public Function GetChildSamplesHeaders(aSampleId As Decimal) As IQueryable(Of SampleFullDTO) Implements ISamples.GetChildSamplesHeaders
            Return (From lSample In CType(Session.Context.RndvScSc, DbQuery(Of RndvScSc)).Include("RndvSc")
                    Where lSample.SC = aSampleId
                    Select lSample.ChildSample).
                    Where(Function(x) x IsNot Nothing).Select(CustomMapper.RndvSc_FullDto)
        End Function

        ''' <summary>
        ''' Reverse of GetChildSamplesHeaders: it matches SC_CHILD and selects the parent Sample, so
        ''' a sample with several parents yields one DTO per link row.
        ''' </summary>
        Public Function GetParentSamplesHeaders(aSampleId As Decimal) As IQueryable(Of SampleFullDTO) Implements ISamples.GetParentSamplesHeaders
            Return (From x In Session.Context.RndvScSc
                    Where x.SC_CHILD = aSampleId
                    Select x.Sample).
                    Where(Function(x) x IsNot Nothing).Select(CustomMapper.RndvSc_FullDto)
        End Function

        ''' <summary>
        ''' Returns the requests that list this sample in their link rows, projected with the
        ''' request mapper instead of the sample mapper.
        ''' </summary>
        Public Function GetParentRequestsHeaders(aSampleId As Decimal) As IQueryable(Of RequestFullDTO) Implements ISamples.GetParentRequestsHeaders
            Return (From x In Session.Context.RndvRqSc
                    Where x.SC = aSampleId
                    Select x.RndvRq).
                    Where(Function(x) x IsNot Nothing).Select(CustomMapper.RndvRq_FullDto)
        End Function

        ''' <summary>
        ''' Unlike GetHeaders(aRequestId), this runs the query immediately and then enriches each
        ''' DTO in memory. aRequestId must have a value, because reading .Value on Nothing throws
        ''' InvalidOperationException once the query is evaluated.
        ''' </summary>
        Public Function GetChildSamples(ByVal aRequestId As Decimal?, ByVal aLayoutFields As List(Of String)) As IQueryable(Of SampleFullDTO) Implements ISamples.GetChildSamples
            Dim lResult = CustomMapper.RndvSc_FullDto
            ' AdditionalMappingFields splits the layout names into attribute, info-field and
            ' location-type id sets. Each Map call replaces lResult through ByRef only when its
            ' set is non-empty, so an empty layout keeps the base projection.
            Dim lLayoutResult = LayoutHelpers.AdditionalMappingFields(aLayoutFields)
            MapAttributesFromLayout(lLayoutResult.AttributeIds, lResult)
            MapInfoFieldsFromLayout(lLayoutResult.InfoFieldIds, lResult)
            MapLocationsFromLayout(lLayoutResult.LocationTypeIds, lResult)

            ' ToList executes the SQL here, so the loop below works on materialized DTOs. The
            ' returned AsQueryable runs over that list, and further operators on it do not reach
            ' the database.
            Dim result = (From lSample In Session.Context.RndvRqSc
                          Where lSample.RQ = aRequestId.Value
                          Select lSample.RndvSc).
                          Where(Function(item) item IsNot Nothing).Select(lResult).ToList()

            ' The creator user name is loaded only when the layout asks for it, with one Load call
            ' per sample.
            Dim lLoadCreatorUserName = LayoutHelpers.IsCreatorUserNameRequired(aLayoutFields)
            Dim lUserNameLoader = New UserNameLoader(Session)
            For Each lItem As SampleFullDTO In result
                If lItem.InfoFields IsNot Nothing Then
                    ' In this path info-field value lists are filled; the paged GetHeaders sets
                    ' empty value lists instead.
                    SampleInfoCard.FillValueList(lItem.InfoFields.ToList())
                End If
                If lItem.LocationTypes IsNot Nothing Then
                    For Each lLocationTypeDTO In lItem.LocationTypes
                        ' One GetLocations call per location type of each sample, so the call
                        ' count is samples times selected location types. ID must have a value
                        ' here.
                        lLocationTypeDTO.Locations = Location.GetLocations(lLocationTypeDTO.ID.Value).ToList()
                    Next
                End If

                If lItem.Attributes IsNot Nothing Then
                    ' The projected attribute list is replaced by the list FormatAttributeValues
                    ' returns.
                    lItem.Attributes = SampleAttributes.FormatAttributeValues(lItem.Attributes.ToList())
                End If

                If lLoadCreatorUserName Then
                    lUserNameLoader.Load(lItem)
                End If

            Next
            Return result.AsQueryable()
        End Function

        ''' <summary>
        ''' Same enrichment pipeline as GetChildSamples, but the rows come from sample-to-sample
        ''' links with aSampleId as the parent. Changes to one loop usually belong in the other too.
        ''' </summary>
        Public Function GetSubSamples(ByVal aSampleId As Decimal?, ByVal aLayoutFields As List(Of String)) As IQueryable(Of SampleFullDTO) Implements ISamples.GetSubSamples
            Dim lResult = CustomMapper.RndvSc_FullDto
            Dim lLayoutResult = LayoutHelpers.AdditionalMappingFields(aLayoutFields)
            MapAttributesFromLayout(lLayoutResult.AttributeIds, lResult)
            MapInfoFieldsFromLayout(lLayoutResult.InfoFieldIds, lResult)
            MapLocationsFromLayout(lLayoutResult.LocationTypeIds, lResult)

            ' aSampleId.Value throws InvalidOperationException when aSampleId is Nothing.
            Dim result = (From lSample In Session.Context.RndvScSc
                          Where lSample.SC = aSampleId.Value
                          Select lSample.ChildSample).
                          Where(Function(item) item IsNot Nothing).Select(lResult).ToList()

            Dim lLoadCreatorUserName = LayoutHelpers.IsCreatorUserNameRequired(aLayoutFields)
            Dim lUserNameLoader = New UserNameLoader(Session)
            For Each lItem As SampleFullDTO In result
                If lItem.InfoFields IsNot Nothing Then
                    SampleInfoCard.FillValueList(lItem.InfoFields.ToList())
                End If
                If lItem.LocationTypes IsNot Nothing Then
                    For Each lLocationTypeDTO In lItem.LocationTypes
                        lLocationTypeDTO.Locations = Location.GetLocations(lLocationTypeDTO.ID.Value).ToList()
                    Next
                End If

                If lItem.Attributes IsNot Nothing Then
                    lItem.Attributes = SampleAttributes.FormatAttributeValues(lItem.Attributes.ToList())
                End If

                If lLoadCreatorUserName Then
                    lUserNameLoader.Load(lItem)
                End If

            Next
            Return result.AsQueryable()
        End Function


        ''' <summary>
        ''' Paged, filtered, layout-aware headers wrapped for OData. When workspaceIds is non-empty,
        ''' the caller's filters, filter expression and workspace id are all discarded and replaced
        ''' by one OR filter per id on column SC. For example, ids {5, 7} give two filters, SC = "5"
        ''' OR and SC = "7" OR.
        ''' </summary>
        Public Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO), aLayoutFields As List(Of String), aOrderBy As String, aSkip As Integer, aTake As Integer, aScannedElements() As Decimal, Optional workspaceIds As List(Of Decimal) = Nothing, Optional aFilterExpression As String = Nothing, Optional aWorkspaceId As Decimal? = Nothing) As ODataWrapper(Of SampleFullDTO) Implements ISamples.GetHeaders
            If workspaceIds IsNot Nothing AndAlso workspaceIds.Count > 0 Then
                ' Clear empties the caller's own list, so the caller sees the replacement filters
                ' afterwards; aTaskFilters must not be Nothing in this branch.
                aTaskFilters.Clear()
                aFilterExpression = Nothing
                aWorkspaceId = Nothing
                For Each lWorkspaceId As Decimal In workspaceIds
                    ' ColumnID is the property name of SC taken from the lambda, and the id goes
                    ' in as text from Decimal.ToString in the current culture.
                    Dim lTaskFilter = New TaskFilterDTO() With {
                        .TaskId = 0,
                        .ColumnID = Utils.GetPropertyName(Of SampleSequenceRecord, Decimal)(Function(x) x.SC),
                        .ColumnType = GetType(SampleSequenceRecord).Name,
                        .[Operator] = "=",
                        .Logic = "OR",
                        .Value = lWorkspaceId.ToString(),
                        .Field = Nothing,
                        .ValueType = Nothing
                    }
                    aTaskFilters.Add(lTaskFilter)
                Next
            End If

            ' Combines the structured task filters with the optional free-text filter expression;
            ' both may have been reset by the workspace branch above.
            Dim lTaskFilterExpression = New RnD.BusinessLayer.EF.Task.Expression.Expression(aTaskFilters, aFilterExpression)
            Dim lFindSingleSampleById As New DynamicQueryHelper.FindSingleElementById(Of SampleSequenceRecord, Decimal)(AddressOf FindSingleElementByIdImplementation)
            ' Restricts the query to the scanned ids, using FindSingleElementByIdImplementation
            ' for each element.
            Dim lScanningExpression As Expression(Of Func(Of SampleSequenceRecord, Boolean)) = DynamicQueryHelper.GetScanningExpression(Of SampleSequenceRecord, Decimal)(aScannedElements, lFindSingleSampleById)
            Dim lResult = CustomMapper.RndvSc_FullDto
            Dim lLayoutResult = LayoutHelpers.AdditionalMappingFields(aLayoutFields)
            MapAttributesFromLayout(lLayoutResult.AttributeIds, lResult)
            MapInfoFieldsFromLayout(lLayoutResult.InfoFieldIds, lResult)
            MapLocationsFromLayout(lLayoutResult.LocationTypeIds, lResult)

            ' Filtering, ordering and paging through aSkip and aTake happen inside
            ' DynamicQueryHelper, so the loop below enriches only the rows of the returned page.
            Dim lHeaders As ODataWrapper(Of SampleFullDTO) = DynamicQueryHelper.GetHeaders(Of SampleSequenceRecord, SampleFullDTO)(lTaskFilterExpression, lResult, aOrderBy, aSkip, aTake, lScanningExpression, False, aWorkspaceId)
            For Each lItem As SampleFullDTO In lHeaders.value
                If lItem.LocationTypes IsNot Nothing Then
                    For Each lLocationTypeDTO In lItem.LocationTypes
                        lLocationTypeDTO.Locations = Location.GetLocations(lLocationTypeDTO.ID.Value).ToList()
                    Next
                End If

                If lItem.Attributes IsNot Nothing Then
                    lItem.Attributes = SampleAttributes.FormatAttributeValues(lItem.Attributes.ToList())
                End If

                ' Info fields get a new empty ValueList here instead of a filled one, unlike
                ' GetChildSamples and GetSubSamples.
                If lItem.InfoFields IsNot Nothing Then
                    For Each lInfoField In lItem.InfoFields
                        lInfoField.ValueList = New ValueList(Of ValueListBaseDTO)()
                    Next
                End If
            Next
            ' Runs after enrichment, passing the sort key, the scanned ids and the filled page to
            ' the barcode ordering helper.
            DynamicQueryHelper.OrderByBarcodeScanWhenNeeded(aOrderBy, aScannedElements, lHeaders)
            Return lHeaders
        End Function

        ''' <summary>
        ''' Count counterpart of the paged GetHeaders, using only the base projection because layout
        ''' columns do not change the count. It has no workspaceIds parameter, so the workspace
        ''' rewrite done in GetHeaders is not applied here.
        ''' </summary>
        Public Function GetCount(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aScannedElements() As Decimal, Optional aFilterExpression As String = Nothing, Optional aWorkspaceId As Decimal? = Nothing) As Integer Implements ISamples.GetCount
            Dim lFindSingleSampleById As New DynamicQueryHelper.FindSingleElementById(Of SampleSequenceRecord, Decimal)(AddressOf FindSingleElementByIdImplementation)
            Dim lScanningExpression As Expression(Of Func(Of SampleSequenceRecord, Boolean)) = DynamicQueryHelper.GetScanningExpression(Of SampleSequenceRecord, Decimal)(aScannedElements, lFindSingleSampleById)
            Dim lCount = DynamicQueryHelper.GetCount(Of SampleSequenceRecord, SampleFullDTO)(aTaskFilters, CustomMapper.RndvSc_FullDto, aOrderBy, lScanningExpression, aFilterExpression, aWorkspaceId)

            Return lCount
        End Function

        ''' <summary>
        ''' Filter-only overload: base projection, no paging, and it always loads creator user names
        ''' for every result before returning the in-memory list.
        ''' </summary>
        Public Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO)) As IQueryable(Of SampleFullDTO) Implements ISamples.GetHeaders
            Dim lSamples = DynamicQueryHelper.GetHeaders(Of SampleSequenceRecord, SampleFullDTO)(aTaskFilters, CustomMapper.RndvSc_FullDto).ToList()

            Dim lUserNameLoader = New UserNameLoader(Session)
            For Each lSample In lSamples
                lUserNameLoader.Load(lSample)
            Next
            Return lSamples.AsQueryable()
        End Function

        ''' <summary>
        ''' Builds planned child-sample stubs for a request from its request template's sample-type
        ''' rows. A row produces a stub only when its sample type has an active version and the
        ''' assignment-frequency check passes for the reference date.
        ''' </summary>
        Public Function InitSamplingDetails(aRequestTemplate As Decimal, aRequestTemplateVersion As Decimal, aRequest As Decimal, aReferenceDate As DateTimeOffset?, aParentShortDescription As String) As List(Of SampleStub)
            Log.Info("Initializing RequestSampling Details.")

            Dim lResult = New List(Of SampleStub)

            ' Ordering by POSITION fixes the order of the returned stubs; the rows are
            ' materialized before the loop, which queries the context again.
            Dim lRndvRtStCol = (From lRtst In Session.Context.RndvRtSt
                                Where lRtst.RT = aRequestTemplate AndAlso lRtst.VERSION = aRequestTemplateVersion
                                Order By lRtst.POSITION).ToList()

            ' With no reference date given, the request's SAMPLING_DATE is used, or the current
            ' client-time-zone time when that is empty. A missing request throws
            ' InconsistencyException only in this case.
            If Not aReferenceDate.HasValue Then
                Dim lRequest = Session.Context.RndvRq.FindFast(Session.Context, aRequest)
                If lRequest Is Nothing Then
                    Throw New InconsistencyException(String.Format(Constants.CustomConstants.Culture, "The request ""{0}"" does not exist!", aRequest))
                End If

                aReferenceDate = If(lRequest.SAMPLING_DATE.HasValue, lRequest.SAMPLING_DATE.Value, TimeZone.ClientTimeZoneNow())
            End If

            ' The mapper stamps the request id, reference date and template id and version onto
            ' the DTO the context resolver works with. The context is disposed in the Finally
            ' block below.
            Dim lContext = New CustomAssignmentFrequencyContext(Of RequestFullDTO, RequestFullDTO, IRequest)(Session, True)
            lContext.SetMapper(Sub(src, dst)
                                   'set basic columns
                                   dst.ID = aRequest
                                   dst.SamplingDate = aReferenceDate
                                   dst.TemplateId = aRequestTemplate
                                   dst.TemplateVersion = aRequestTemplateVersion

                               End Sub)

            Try
                For Each lRndvRtSt In lRndvRtStCol
                    ' ST_VERSION.Value throws when the row has no version. On success, the version
                    ' put into the stub is the one TryGetActiveVersion returns, not the stored
                    ' ST_VERSION.
                    Dim lVersion = VersionValidator.TryGetActiveVersion(Of SampleTypeRecord)(lRndvRtSt.ST, lRndvRtSt.ST_VERSION.Value)
                    Dim lStVersion = lRndvRtSt.ST_VERSION
                    If lVersion Is Nothing Then
                        ' The short description is looked up only for the log message and is
                        ' Nothing when the sample type row is absent.
                        Dim lShordDesc = (From lRndvSt In Session.Context.RndvSt
                                          Where lRndvSt.ST = lRndvRtSt.ST
                                          Select lRndvSt.SHORT_DESC).FirstOrDefault()
                        Log.[Error](String.Format(Constants.CustomConstants.Culture, "There is no active version for Sample Type {0}. Child Sample cannot be created for Request {1}.", lShordDesc, aParentShortDescription))
                        ' Missing or inactive versions are logged and skipped rather than thrown,
                        ' so one bad row does not stop the other stubs.
                        Continue For
                    ElseIf Not lVersion.IsActive Then
                        Dim lShordDesc = (From lRndvSt In Session.Context.RndvSt
                                          Where lRndvSt.ST = lRndvRtSt.ST
                                          Select lRndvSt.SHORT_DESC).FirstOrDefault()
                        Log.[Error](String.Format(Constants.CustomConstants.Culture, "Version {0} of Sample Type {1} is not active. Child Sample cannot be created for Request {2}.", lStVersion, lShordDesc, aParentShortDescription))
                        Continue For
                    Else
                        lStVersion = lVersion.Version
                    End If

                    ' The frequency check decides inclusion; its result is used directly as the
                    ' condition below.
                    Dim lResultProto = AssignmentFrequency.GetAssignmentResult(lRndvRtSt, ObjectType.Sampling, aReferenceDate, lContext.ContextResolver, True)
                    ' WHAT is assigned after the frequency check has run and whatever its outcome.
                    lRndvRtSt.WHAT = What.Sampling.GetDescription()
                    If lResultProto Then
                        Dim lRstubResult = New SampleStub()
                        lRstubResult.SampleType = lRndvRtSt.ST
                        lRstubResult.SampleTypeVersion = lStVersion
                        lRstubResult.Delay = lRndvRtSt.DELAY
                        lRstubResult.DelayUnit = lRndvRtSt.DELAY_UNIT
                        lRstubResult.InheritAttributes = lRndvRtSt.INHERIT_AU
                        lRstubResult.Sequence = lRndvRtSt.SEQ

                        ' Decimal assigned Nothing starts at 0. The planned count goes through
                        ' ToString and TryParse in the same culture, so 3 becomes 3D. A failed
                        ' parse leaves 0, as does a missing NR_PLANNED_SC.
                        Dim lNumberOfPlannedSamplesDec As Decimal = Nothing
                        If lRndvRtSt.NR_PLANNED_SC.HasValue Then
                            Decimal.TryParse(lRndvRtSt.NR_PLANNED_SC.Value.ToString(), lNumberOfPlannedSamplesDec)
                        Else
                            lNumberOfPlannedSamplesDec = 0
                        End If
                        lRstubResult.NumberOfPlannedSamples = lNumberOfPlannedSamplesDec
                        ' Request stubs carry RequestId and the request template id and version;
                        ' the sample overload sets SampleId instead.
                        lRstubResult.RequestId = aRequest
                        lRstubResult.RequestTemplate = aRequestTemplate
                        lRstubResult.RequestTemplateVersion = aRequestTemplateVersion
                        lResult.Add(lRstubResult)
                    End If
                Next
            Finally
                ' Disposal sits in Finally so the context is released even when a query or the
                ' frequency check throws.
                lContext.Dispose()
            End Try
            Return lResult
        End Function

        ''' <summary>
        ''' Sample-level counterpart of the request overload: it reads RndvStSt rows of the sample
        ''' template and produces stubs for their ST_CHILD types, using ObjectType.Subsampling.
        ''' </summary>
        Public Function InitSamplingDetails(aSampleTemplate As Decimal, aSampleTemplateVersion As Decimal, aReferenceDate As DateTimeOffset?, aSampleId As Decimal, aParentObjectShortDesc As String) As List(Of SampleStub)
            Log.Info("Initializing Sub-Sampling Details.")

            Dim lResult = New List(Of SampleStub)

            ' The fallback reference date is the sample's SAMPLING_DATE or the current client
            ' time; a missing sample throws only when no date was supplied.
            If Not aReferenceDate.HasValue OrElse Not aReferenceDate.HasValue Then
                Dim lSample = Session.Context.RndvSc.FindFast(Session.Context, aSampleId)
                If lSample Is Nothing Then
                    Throw New InconsistencyException($"The Sample {aSampleId} does not exist!")
                End If

                aReferenceDate = If(lSample.SAMPLING_DATE.HasValue, lSample.SAMPLING_DATE.Value, TimeZone.ClientTimeZoneNow())
            End If

            ' The mapper stamps the sample id, reference date and sample template id and version
            ' onto the resolver's DTO.
            Dim lContextStSt = New CustomAssignmentFrequencyContext(Of SampleFullDTO, SampleFullDTO, RnD.Model.ISample)(Session, True)
            lContextStSt.SetMapper(Sub(aSource, aDestination)
                                       'set basic columns
                                       aDestination.ID = aSampleId
                                       aDestination.SamplingDate = aReferenceDate
                                       aDestination.TemplateId = aSampleTemplate
                                       aDestination.TemplateVersion = aSampleTemplateVersion

                                   End Sub)

            ' Ordering by POSITION fixes the stub order, as in the request overload.
            Dim lRndvStStCol = (From lStSt In Session.Context.RndvStSt
                                Where lStSt.ST = aSampleTemplate AndAlso lStSt.VERSION = aSampleTemplateVersion
                                Order By lStSt.POSITION).ToList()

            Try
                For Each lRndvStSt In lRndvStStCol
                    ' ST_CHILD_VERSION.Value throws when the row has no child version; otherwise
                    ' the version returned by TryGetActiveVersion replaces the stored one in the
                    ' stub.
                    Dim version = VersionValidator.TryGetActiveVersion(Of SampleTypeRecord)(lRndvStSt.ST_CHILD, lRndvStSt.ST_CHILD_VERSION.Value)
                    Dim lStVersion = lRndvStSt.ST_CHILD_VERSION
                    If version Is Nothing Then
                        Dim chSt = (From lRndvSt In Session.Context.RndvSt
                                    Where lRndvSt.ST = (lRndvStSt.ST_CHILD)
                                    Select lRndvSt.SHORT_DESC).FirstOrDefault()
                        Log.[Error](String.Format(Constants.CustomConstants.Culture, "There is no active version for Sample Type {0}. Child Sample cannot be created for Sample {1}.", chSt, aParentObjectShortDesc))
                        Continue For
                    ElseIf Not version.IsActive Then
                        Dim chSt = (From lRndvSt In Session.Context.RndvSt
                                    Where lRndvSt.ST = (lRndvStSt.ST_CHILD)
                                    Select lRndvSt.SHORT_DESC).FirstOrDefault()
                        Log.[Error](String.Format(Constants.CustomConstants.Culture, "Version {0} of Sample Type {1} is not active. Child Sample cannot be created for Sample {2}.", lStVersion, chSt, aParentObjectShortDesc))
                        Continue For
                    Else
                        lStVersion = version.Version
                    End If

                    ' Uses ObjectType.Subsampling with the sample-based resolver; this loop does
                    ' not set WHAT on the row.
                    Dim lResultProto = AssignmentFrequency.GetAssignmentResult(lRndvStSt, ObjectType.Subsampling, aReferenceDate, lContextStSt.ContextResolver, True)
                    If lResultProto Then
                        Dim lRstubResult = New SampleStub()
                        lRstubResult.SampleId = aSampleId
                        lRstubResult.SampleType = lRndvStSt.ST_CHILD
                        lRstubResult.SampleTypeVersion = lStVersion
                        lRstubResult.Delay = lRndvStSt.DELAY
                        lRstubResult.DelayUnit = lRndvStSt.DELAY_UNIT
                        lRstubResult.InheritAttributes = lRndvStSt.INHERIT_AU
                        lRstubResult.Sequence = lRndvStSt.SEQ

                        ' Same planned-count conversion as above, read from NR_PLANNED_ST; a
                        ' missing value or failed parse gives 0.
                        Dim numberOfPlannedSubSamplesDec As Decimal = Nothing
                        If lRndvStSt.NR_PLANNED_ST.HasValue Then
                            Decimal.TryParse(lRndvStSt.NR_PLANNED_ST.Value.ToString(), numberOfPlannedSubSamplesDec)
                        Else
                            numberOfPlannedSubSamplesDec = 0
                        End If

                        lRstubResult.NumberOfPlannedSamples = numberOfPlannedSubSamplesDec
                        lResult.Add(lRstubResult)
                    End If

                Next
            Finally
                lContextStSt.Dispose()
            End Try

            Return lResult
        End Function

        ''' <summary>
        ''' Deferred query of samples whose ACTIVE flag is True, ordered by DESCRIPTION before
        ''' projection.
        ''' </summary>
        Friend Function GetActiveSamples() As IQueryable(Of SampleFullDTO) Implements ISamples.GetActiveSamples
            Return (From x In Session.Context.RndvSc
                    Where x.ACTIVE = NullableBool.True
                    Order By x.DESCRIPTION).
                    Select(CustomMapper.RndvSc_FullDto)
        End Function

        ''' <summary>
        ''' Widens the mapping with the sample's attribute rows whose AU is in the layout set,
        ''' ordered by VALUE. An empty set leaves the mapping untouched. When the RndvAu navigation
        ''' is missing, fixed defaults apply: an empty description, single-valued True, stored "0"
        ''' and run mode "H".
        ''' </summary>
        Private Sub MapAttributesFromLayout(ByVal attributeIds As ICollection(Of Decimal), ByRef sampleMapping As Expression(Of Func(Of SampleSequenceRecord, SampleFullDTO)))
            Dim lAttributeIds = attributeIds
            If lAttributeIds.Count > 0 Then
                ' The id collection is captured in the expression, so its Contains is translated
                ' into the SQL rather than run in memory.
                Dim lHeaderCreation As Expression(Of Func(Of SampleSequenceRecord, SampleFullDTO)) =
                        Function(aSource As SampleSequenceRecord) New SampleFullDTO() With {
                            .Attributes = (CType(aSource.RndvScAu, IEnumerable(Of RndvScAu))).
                                        Where(Function(lAu) lAttributeIds.Contains(lAu.AU)).
                                        OrderBy(Function(lAu) lAu.VALUE).Select(
                                        Function(lAu As RndvScAu) New AttributeDTO() With {
                                            .ParentId = aSource.SC,
                                            .ID = lAu.AU,
                                            .ObjectVersion = lAu.AU_VERSION,
                                            .Value = lAu.VALUE,
                                            .Format = If(lAu.RndvAu Is Nothing, Nothing, lAu.RndvAu.FORMAT),
                                            .Description = If(lAu.RndvAu Is Nothing, String.Empty, lAu.RndvAu.DESCRIPTION),
                                            .IsProtected = If(lAu.RndvAu Is Nothing, ThreeState.Undefined, lAu.RndvAu.IS_PROTECTED),
                                            .IsSingleValued = If(lAu.RndvAu Is Nothing, NullableBool.True, lAu.RndvAu.SINGLE_VALUED),
                                            .AllowsNewValues = If(lAu.RndvAu Is Nothing, NullableBool.Undefined, lAu.RndvAu.NEW_VAL_ALLOWED),
                                            .IsStoredInDb = If(lAu.RndvAu Is Nothing, "0", lAu.RndvAu.STORE_DB),
                                            .ValueListType = If(lAu.RndvAu Is Nothing, ValueListType.Undefined, lAu.RndvAu.VALUE_LIST_TP),
                                            .RunMode = If(lAu.RndvAu Is Nothing, "H", lAu.RndvAu.RUN_MODE),
                                            .Service = If(lAu.RndvAu Is Nothing, Nothing, lAu.RndvAu.SERVICE),
                                            .CfValue = If(lAu.RndvAu Is Nothing, Nothing, lAu.RndvAu.CF_VALUE),
                                            .Sequence = lAu.AUSEQ,
                                            .ShortDescription = lAu.RndvAu.SHORT_DESC,
                                            .CommentRequired = lAu.RndvAu.COMMENT_REQUIRED
                                            })
                }
                ' The combined expression replaces the caller's mapping variable through ByRef, so
                ' later Map calls build on it.
                sampleMapping = RnD.BusinessLayer.EF.ExtensionMethods.ExtensionMethods.CombineExpressions(sampleMapping, lHeaderCreation)
            End If
        End Sub

        ''' <summary>
        ''' Adds location types whose LO_TYPE is in the layout set, ordered by LO. Value is LO
        ''' converted to text with String.Concat, a form the query provider can translate. The
        ''' Locations lists are filled afterwards by the callers.
        ''' </summary>
        Private Sub MapLocationsFromLayout(ByVal aLocationTypeIds As ICollection(Of Decimal), ByRef sampleMapping As Expression(Of Func(Of SampleSequenceRecord, SampleFullDTO)))
            Dim lLocationTypeIds = aLocationTypeIds
            If lLocationTypeIds.Count > 0 Then
                Dim lHeaderCreation As Expression(Of Func(Of SampleSequenceRecord, SampleFullDTO)) =
                        Function(aSource As SampleSequenceRecord) New SampleFullDTO() With {
                            .LocationTypes = (CType(aSource.RndvScLo, IEnumerable(Of RndvScLo))).
                                        Where(Function(lLo) lLocationTypeIds.Contains(lLo.LO_TYPE)).
                                        OrderBy(Function(lLo) lLo.LO).Select(
                                        Function(lLo As RndvScLo) New LocationTypeDTO() With {
                                            .ID = lLo.LO_TYPE,
                                            .Description = If(lLo.RndvLoType Is Nothing, String.Empty, lLo.RndvLoType.DESCRIPTION),
                                            .Sequence = lLo.SEQUENCE,
                                            .LocationDescription = lLo.RndvLo.SHORT_DESC,
                                            .Value = String.Concat(lLo.LO, "")
                                            })
                }
                sampleMapping = RnD.BusinessLayer.EF.ExtensionMethods.ExtensionMethods.CombineExpressions(sampleMapping, lHeaderCreation)
            End If
        End Sub

        ''' <summary>
        ''' Adds info fields whose II is in the layout set, ordered by IIVALUE. Several columns come
        ''' through the RndvIe navigation, including the SQL text through RndvIeSql. Value lists are
        ''' set later by the callers.
        ''' </summary>
        Private Sub MapInfoFieldsFromLayout(ByVal infoFieldIds As ICollection(Of Decimal), ByRef sampleMapping As Expression(Of Func(Of SampleSequenceRecord, SampleFullDTO)))
            Dim lInfoFieldIds = infoFieldIds
            If lInfoFieldIds.Count > 0 Then
                Dim lHeaderCreation As Expression(Of Func(Of SampleSequenceRecord, SampleFullDTO)) =
                        Function(aSource As SampleSequenceRecord) New SampleFullDTO() With {
                            .InfoFields = (CType(aSource.RndvScIi, IEnumerable(Of RndvScIi))).
                                        Where(Function(lIe) lInfoFieldIds.Contains(lIe.II)).
                                        OrderBy(Function(lIe) lIe.IIVALUE).Select(
                                        Function(lIe As RndvScIi) New InfoFieldDTO() With {
                                            .ParentId = aSource.SC,
                                            .ID = lIe.II,
                                            .ObjectVersion = lIe.IE_VERSION,
                                            .ShortDescription = lIe.II_SHORT_DESC,
                                            .IsProtected = lIe.IS_PROTECTED,
                                            .DisplayType = lIe.DSP_TP,
                                            .InfoFieldValue = lIe.IIVALUE,
                                            .InfoFieldValueF = lIe.IIVALUEF,
                                            .LookUpPtr = lIe.RndvIe.LOOK_UP_PTR_IE,
                                            .Format = lIe.RndvIe.FORMAT,
                                            .InfoFieldNodeNumber = lIe.IINODE,
                                            .InfoCardNodeNumber = lIe.ICNODE,
                                            .InfoCard = lIe.IC,
                                            .Identifier = lIe.IDENTIFIER,
                                            .CalculationFormula = lIe.CALC_FORMULA,
                                            .PostAction = lIe.RndvIe.POSTACTION_CF,
                                            .ValidationCF = lIe.RndvIe.VALID_CF,
                                            .SqlValue = lIe.RndvIe.RndvIeSql.SQLTEXT,
                                            .IsMandatory = lIe.MANDATORY
                                            })
                }
                sampleMapping = RnD.BusinessLayer.EF.ExtensionMethods.ExtensionMethods.CombineExpressions(sampleMapping, lHeaderCreation)
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Backing fields for the lazily created helpers; each stays Nothing until its property is
        ''' first read.
        ''' </summary>
        Private mAssignmentFrequency As RnD.BusinessLayer.EF.AssignmentFrequency.AssignmentFrequency
        Private mTimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone
        Private mDynamicQuery As RnD.BusinessLayer.EF.Common.DynamicQueryHelper
        Private mSampleInfoCard As SampleInfoCards
        Private mLocation As RnD.BusinessLayer.EF.Location.Locations
        Private mSampleAttributes As SampleAttributes

        ''' <summary>
        ''' Created on first access with this instance's Session and reused afterwards; it supplies
        ''' the frequency decision in both InitSamplingDetails overloads.
        ''' </summary>
        Private ReadOnly Property AssignmentFrequency As RnD.BusinessLayer.EF.AssignmentFrequency.AssignmentFrequency
            Get
                If mAssignmentFrequency Is Nothing Then
                    mAssignmentFrequency = New RnD.BusinessLayer.EF.AssignmentFrequency.AssignmentFrequency(Session)
                End If
                Return mAssignmentFrequency
            End Get
        End Property

        ''' <summary>
        ''' Supplies ClientTimeZoneNow, the reference-date fallback when neither the caller nor the
        ''' stored record gives a sampling date.
        ''' </summary>
        Private ReadOnly Property TimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone
            Get
                If mTimeZone Is Nothing Then
                    mTimeZone = New RnD.BusinessLayer.EF.Timezone.TimeZone(Session)
                End If
                Return mTimeZone
            End Get
        End Property

        ''' <summary>
        ''' Shared by the paged GetHeaders, GetCount and the filter-only GetHeaders, so all three
        ''' build queries with the same helper and session.
        ''' </summary>
        Private ReadOnly Property DynamicQueryHelper As RnD.BusinessLayer.EF.Common.DynamicQueryHelper
            Get
                If mDynamicQuery Is Nothing Then
                    mDynamicQuery = New RnD.BusinessLayer.EF.Common.DynamicQueryHelper(Session)
                End If
                Return mDynamicQuery
            End Get
        End Property

        ''' <summary>
        ''' Used only to fill info-field value lists in GetChildSamples and GetSubSamples.
        ''' </summary>
        Private ReadOnly Property SampleInfoCard As SampleInfoCards
            Get
                If mSampleInfoCard Is Nothing Then
                    mSampleInfoCard = New SampleInfoCards(Session)
                End If
                Return mSampleInfoCard
            End Get
        End Property

        ''' <summary>
        ''' Loads location lists for each selected location type during header enrichment.
        ''' </summary>
        Private ReadOnly Property Location As RnD.BusinessLayer.EF.Location.Locations
            Get
                If mLocation Is Nothing Then
                    mLocation = New RnD.BusinessLayer.EF.Location.Locations(Session)
                End If
                Return mLocation
            End Get
        End Property

        ''' <summary>
        ''' Formats attribute values after projection in all three enriching header methods.
        ''' </summary>
        Private ReadOnly Property SampleAttributes As SampleAttributes
            Get
                If mSampleAttributes Is Nothing Then
                    mSampleAttributes = New SampleAttributes(Session)
                End If
                Return mSampleAttributes
            End Get
        End Property

    End Class
End Namespace
