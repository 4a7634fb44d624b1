' Serves request data to the business layer: paged and filtered request headers, their counts,
' active requests, and the child and parent requests linked through RndvRqRq. Header queries start
' from CustomMapper.RndvRq_FullDto. The layout's attribute, info-field and location-type IDs can
' each extend that projection with a hand-built expression tree, so the extra collections are
' filled inside the same database query. After the query runs, each RequestFullDTO is enriched in
' memory with assignable request types, location lists, formatted attributes and a summary of its
' child request classes. The helpers for queries, info cards, locations and attributes are created
' lazily and share the session given to the constructor.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.EntityFramework.Extensions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Common.DynamicQueryHelper
Imports RnD.BusinessLayer.EF.EntityFramework
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Layout
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Request
Imports RnD.Common.Enums
Imports RnD.Model.EF


Namespace Request


    ''' <summary>
    ''' Inherits SessionObject, and every query here goes through its Session and Session.Context,
    ''' the Entity Framework context. Implements IRequests, so most of the public and Friend members
    ''' are interface entry points.
    ''' </summary>
    Public Class Requests
        Inherits SessionObject
        Implements IRequests

        ''' <summary>
        ''' Friend, so instances are created only inside this assembly. The session passed in is the
        ''' same one later handed to each lazily built helper below.
        ''' </summary>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Stays Nothing until the property below is first read.
        ''' </summary>
        Private mDynamicQuery As Common.DynamicQueryHelper
        ''' <summary>
        ''' Creates the DynamicQueryHelper on first access and returns that same instance
        ''' afterwards, so GetHeaders and GetCount on one Requests object share a single helper.
        ''' </summary>
        Private ReadOnly Property DynamicQueryHelper As Common.DynamicQueryHelper
            Get
                If Me.mDynamicQuery Is Nothing Then
                    Me.mDynamicQuery = New Common.DynamicQueryHelper(Session)
                End If
                Return mDynamicQuery
            End Get
        End Property

        Private mRqInfoCards As RequestInfoCards
        ''' <summary>
        ''' Lazily created on first use with this object's Session, then reused.
        ''' GetChildRequestHeaders uses it to fill info-field value lists.
        ''' </summary>
        Private ReadOnly Property RequestInfoCards As RequestInfoCards
            Get
                If Me.mRqInfoCards Is Nothing Then
                    Me.mRqInfoCards = New RequestInfoCards(Session)
                End If
                Return mRqInfoCards
            End Get
        End Property

        Private mLocation As Location.Locations
        ''' <summary>
        ''' Lazily created with the shared Session. GetHeaders and GetChildRequestHeaders use it to
        ''' load the selectable locations for each location type.
        ''' </summary>
        Private ReadOnly Property Location As Location.Locations
            Get
                If Me.mLocation Is Nothing Then
                    Me.mLocation = New Location.Locations(Session)
                End If
                Return mLocation
            End Get
        End Property

        Private mRequestAttributes As RequestAttributes
        ''' <summary>
        ''' Lazily created with the shared Session. GetHeaders uses it to format attribute values
        ''' after the header query.
        ''' </summary>
        Private ReadOnly Property RequestAttributes As RequestAttributes
            Get
                If Me.mRequestAttributes Is Nothing Then
                    Me.mRequestAttributes = New RequestAttributes(Session)
                End If
                Return mRequestAttributes
            End Get
        End Property

        ''' <summary>
        ''' Returns one page of request headers. It builds the filter expression, extends the
        ''' projection with layout-driven collections, runs the paged query through
        ''' DynamicQueryHelper, then enriches each returned row in memory. Barcode-scan ordering is
        ''' applied last. aSkip and aTake page the query, and aScannedElements is turned into the
        ''' scanning predicate that is passed along with it.
        ''' </summary>
        Public Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO), aLayoutFields As List(Of String), aOrderBy As String,
                                   aSkip As Integer, aTake As Integer, aScannedElements As Decimal(),
                                   Optional workspaceIds As List(Of Decimal) = Nothing, Optional aFilterExpression As String = Nothing,
                                   Optional aWorkspaceId As Decimal? = Nothing) As ODataWrapper(Of RequestFullDTO) _
            Implements IRequests.GetHeaders

            ' Workspace mode applies when at least one workspace ID is supplied. The caller's task
            ' filters, free filter expression and single workspace ID are all discarded and
            ' replaced. aTaskFilters is cleared in place, so the caller's own list changes too.
            ' Example: workspaceIds {5, 7} leaves exactly two filters, RQ = "5" and RQ = "7", each
            ' marked with Logic OR.
            If Not workspaceIds Is Nothing AndAlso workspaceIds.Count > 0 Then
                'when get header is applied to workspace, the filter is already applied in taskfilters
                'by workspaceIds
                aTaskFilters.Clear()
                aFilterExpression = Nothing
                aWorkspaceId = Nothing
                For Each workspaceId As Decimal In workspaceIds
                    ' The column is resolved from the lambda x.RQ through GetPropertyName, and the
                    ' column type is the RequestRecord type name. TaskId is 0, and Field and
                    ' ValueType are Nothing. The workspace ID is compared as text.
                    Dim taskfilter As New TaskFilterDTO With {.TaskId = 0,
                                                              .ColumnID = RnD.Common.Utils.GetPropertyName(Of RequestRecord, Decimal)(Function(x) x.RQ),
                                                              .ColumnType = GetType(RequestRecord).Name, .Operator = "=", .Logic = "OR",
                                                              .Value = workspaceId.ToString(), .Field = Nothing, .ValueType = Nothing}
                    aTaskFilters.Add(taskfilter)
                Next
            End If

            ' Combines the task filters with the optional free filter expression into one
            ' Expression object, which DynamicQueryHelper.GetHeaders consumes.
            Dim lExpression As Task.Expression.Expression = New Task.Expression.Expression(aTaskFilters, aFilterExpression)
            ' Wraps FindSingleElementByIdImplementation in the helper's delegate type. It is
            ' handed to GetScanningExpression together with the scanned IDs to produce a
            ' RequestRecord predicate.
            Dim findSingle = New Common.DynamicQueryHelper.FindSingleElementById(Of RequestRecord, Decimal)(AddressOf FindSingleElementByIdImplementation)
            Dim lScanningExpression As Expression(Of Func(Of RequestRecord, Boolean)) = GetScanningExpression(aScannedElements, findSingle)

            ' Starts from the standard RequestFullDTO projection. The three Map calls below may
            ' replace this variable through their ByRef parameter, each one only when its ID
            ' collection is non-empty.
            Dim requestMapping = CustomMapper.RndvRq_FullDto

            ' Splits the layout field names into attribute, info-field and location-type ID
            ' collections. When all three are empty, the base projection is used unchanged.
            Dim lAdditionalMappings = LayoutHelpers.AdditionalMappingFields(aLayoutFields)
            ' Attributes, then info fields, then locations are folded into requestMapping in turn.
            ' Each later call therefore combines with the result of the earlier ones.
            MapAttributesFromLayout(lAdditionalMappings.AttributeIds, requestMapping)
            MapInfoFieldsFromLayout(lAdditionalMappings.InfoFieldIds, requestMapping)
            MapLocationsFromLayout(lAdditionalMappings.LocationTypeIds, requestMapping)

            ' Runs the filtered, ordered and paged query with the extended projection. The
            ' wrapper's value holds the page of DTOs enriched below.
            Dim lRqHdrs = DynamicQueryHelper.GetHeaders(lExpression, requestMapping, aOrderBy, aSkip, aTake, lScanningExpression, False, aWorkspaceId)
            ' This is a deferred sequence over the page's template IDs. Used through Contains in
            ' the next Where, it lets Entity Framework load every RndvRt row whose RT appears on
            ' this page in a single query, whatever its version. The exact version is picked
            ' later, per row.
            Dim assignableRtIds = lRqHdrs.value.Select(Function(x) x.TemplateId)
            Dim lRequestTemplates = Session.Context.RndvRt.Where(Function(x) assignableRtIds.Contains(x.RT)).ToList()

            ' Enrichment runs after the page query and works on the already materialised DTOs. The
            ' child-request lookup inside the loop still runs one database query per row.
            For Each rq As RequestFullDTO In lRqHdrs.value
                ' Matches the row's template by both RT and version within the preloaded list, so
                ' no template query runs here.
                SetAssignableRequestTypes(rq, lRequestTemplates)

                If Not rq.InfoFields Is Nothing Then
                    For Each infoField As InfoFieldDTO In rq.InfoFields
                        ' Info fields in header rows get an empty ValueList rather than a filled
                        ' one. GetChildRequestHeaders fills them through RequestInfoCards instead.
                        infoField.ValueList = New ValueList(Of ValueListBaseDTO)
                    Next
                End If

                If Not rq.LocationTypes Is Nothing Then
                    For Each locationType As LocationTypeDTO In rq.LocationTypes
                        ' Each location type on the row gets its selectable locations from
                        ' Locations.GetLocations, keyed by the type ID that the location
                        ' projection copied from LO_TYPE.
                        locationType.Locations =
                            Me.Location.GetLocations(locationType.ID.Value).ToList()
                    Next
                End If

                If Not rq.Attributes Is Nothing Then
                    ' Attribute values are reformatted by RequestAttributes after the query, so
                    ' the formatter receives the raw VALUE produced by the projection.
                    rq.Attributes = RequestAttributes.FormatAttributeValues(rq.Attributes.ToList())
                End If

                ' Collects the RT_CL of every request linked as a child of this one through
                ' RndvRqRq, where RQ is the parent and RQ_CHILD the child.
                Dim childRequests = (From lRqRq In Session.Context.RndvRqRq Where lRqRq.RQ = rq.ID
                                     Join lRq In Session.Context.RndvRq On lRqRq.RQ_CHILD Equals lRq.RQ
                                     Select lRq.RT_CL).ToList()
                ' The list must be non-empty here, because SetChildInformationOnParentRequest
                ' reads First().
                If childRequests.Count > 0 Then
                    SetChildInformationOnParentRequest(rq, childRequests)
                End If
            Next

            ' Runs after enrichment. It receives the order string, the scanned IDs and the
            ' finished wrapper, so any reordering it does works on the enriched rows.
            DynamicQueryHelper.OrderByBarcodeScanWhenNeeded(aOrderBy, aScannedElements, lRqHdrs)

            Return lRqHdrs
        End Function
        ''' <summary>
        ''' Summarises a parent's child request classes on its DTO. If all children share one class,
        ''' that class goes into ChildRqClass. If the classes differ, HasDistinctChildRqClasses is
        ''' set and ChildRqClass is blanked. Example: {"A","A","B"} stops at "B", giving True and an
        ''' empty string, while {"A","A"} gives ChildRqClass "A". An empty list throws from First().
        ''' </summary>
        Public Sub SetChildInformationOnParentRequest(
                                                      ByVal aParentRq As RequestFullDTO,
                                                      ByVal aChildRqList As List(Of String))

            Dim firstChildRqClass As String = aChildRqList.First()

            ' Every entry is compared with the first one, and the loop leaves at the first
            ' mismatch, so later entries are not examined.
            For Each lStr As String In aChildRqList
                If lStr <> firstChildRqClass Then
                    aParentRq.HasDistinctChildRqClasses = True
                    aParentRq.ChildRqClass = String.Empty
                    'not needed to find another child request because there are at least two child requests and their class is not equal
                    Exit For
                End If
            Next

            ' The flag is read back from the DTO rather than from a local. A DTO whose flag was
            ' already True on entry therefore keeps its existing ChildRqClass.
            If Not aParentRq.HasDistinctChildRqClasses Then
                aParentRq.ChildRqClass = firstChildRqClass
            End If

        End Sub

        ''' <summary>
        ''' Counts the requests matching the task filters, filter expression, workspace ID and
        ''' scanning predicate, using the base RndvRq_FullDto projection with no layout extension.
        ''' Unlike GetHeaders, it does not rewrite the filters from a list of workspace IDs.
        ''' </summary>
        Public Function GetCount(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aScannedElements As Decimal(),
                                 Optional aFilterExpression As String = Nothing, Optional aWorkspaceId As Decimal? = Nothing) As Integer _
            Implements IRequests.GetCount

            Dim findSingle As New Common.DynamicQueryHelper.FindSingleElementById(Of RequestRecord, Decimal)(AddressOf FindSingleElementByIdImplementation)
            Dim lScanningExpression As Expression(Of Func(Of RequestRecord, Boolean)) = GetScanningExpression(aScannedElements, findSingle)
            Return DynamicQueryHelper.GetCount(Of RequestRecord, RequestFullDTO)(aTaskFilters, CustomMapper.RndvRq_FullDto, aOrderBy,
                                                                                lScanningExpression, aFilterExpression, aWorkspaceId)
        End Function

        ''' <summary>
        ''' Returns an unexecuted query of active rows only (ACTIVE equal to NullableBool.True),
        ''' ordered by RQ_VALUE and projected to RequestFullDTO. Operators that callers add are
        ''' still translated into the same database query.
        ''' </summary>
        Friend Function GetActiveRequests() As IQueryable(Of RequestFullDTO) Implements IRequests.GetActiveRequests
            Return Session.Context.RndvRq.Where(Function(x) x.ACTIVE = NullableBool.True).
                OrderBy(Function(x) x.RQ_VALUE).
                Select(CustomMapper.RndvRq_FullDto)
        End Function

        ''' <summary>
        ''' Loads the direct children of aRequestId with the layout-extended projection, then
        ''' enriches each child in memory. aRequestId must have a value, because .Value on Nothing
        ''' throws InvalidOperationException. The result is a materialised list wrapped by
        ''' AsQueryable, so any further operators run in memory rather than in the database.
        ''' </summary>
        Friend Function GetChildRequestHeaders(ByVal aRequestId As Decimal?, Optional ByVal aLayoutFields As List(Of String) = Nothing) As IQueryable(Of RequestFullDTO) _
       Implements IRequests.GetChildRequestHeaders

            Dim requestMapping = CustomMapper.RndvRq_FullDto

            Dim lAdditionalMappings = LayoutHelpers.AdditionalMappingFields(aLayoutFields)
            MapAttributesFromLayout(lAdditionalMappings.AttributeIds, requestMapping)
            MapInfoFieldsFromLayout(lAdditionalMappings.InfoFieldIds, requestMapping)
            MapLocationsFromLayout(lAdditionalMappings.LocationTypeIds, requestMapping)

            ' Joins the link table from parent RQ to child RQ_CHILD and applies the projection
            ' inside the database query. ToList then materialises the rows before the loop
            ' modifies the DTOs.
            Dim lChildRqs = (From lRqRq In Session.Context.RndvRqRq Where lRqRq.RQ = aRequestId.Value
                             Join lRq In Session.Context.RndvRq On lRqRq.RQ_CHILD Equals lRq.RQ
                             Select lRq).Select(requestMapping).ToList()

            ' Decided once for the whole list: creator user names are loaded per row only when the
            ' layout asks for them. A single loader instance serves every row.
            Dim loadUserName = LayoutHelpers.IsCreatorUserNameRequired(aLayoutFields)
            Dim userNameLoader As New Common.UserNameLoader(Session)

            For Each rq As RequestFullDTO In lChildRqs

                ' Holds the child request's own ID. The query below sets AssignableRequestTypes to
                ' the RT_CL values of that child's own children, rather than to template-derived
                ' types as in GetHeaders.
                Dim childRtId = rq.ID.Value
                rq.AssignableRequestTypes = (From lRqRq In Session.Context.RndvRqRq Where lRqRq.RQ = childRtId
                                             Join lRq In Session.Context.RndvRq On lRqRq.RQ_CHILD Equals lRq.RQ
                                             Select lRq.RT_CL).ToList()

                If Not rq.InfoFields Is Nothing Then
                    ' Unlike GetHeaders, the info fields here get their value lists filled through
                    ' RequestInfoCards.
                    RequestInfoCards.FillValueList(rq.InfoFields.ToList())
                End If

                If Not rq.LocationTypes Is Nothing Then
                    For Each locationType As LocationTypeDTO In rq.LocationTypes
                        locationType.Locations =
                             Me.Location.GetLocations(locationType.ID.Value).ToList()
                    Next
                End If

                If loadUserName Then
                    userNameLoader.Load(rq)
                End If

                ' The same child-class lookup as in GetHeaders. It feeds HasDistinctChildRqClasses
                ' and ChildRqClass for this child row.
                Dim childRequests = (From lRqRq In Session.Context.RndvRqRq Where lRqRq.RQ = rq.ID
                                     Join lRq In Session.Context.RndvRq On lRqRq.RQ_CHILD Equals lRq.RQ
                                     Select lRq.RT_CL).ToList()
                If childRequests.Count > 0 Then
                    SetChildInformationOnParentRequest(rq, childRequests)
                End If
            Next

            ' Wraps the in-memory list. Callers get the enriched DTOs, not a database query.
            Return lChildRqs.AsQueryable()
        End Function

        ''' <summary>
        ''' Finds every request that lists aRequestId as RQ_CHILD and skips links whose Request
        ''' navigation is Nothing. It projects to RequestFullDTO and materialises with ToList, so
        ''' the ordering by Description runs in memory on that list.
        ''' </summary>
        Friend Function GetParentRequestHeaders(ByVal aRequestId As Decimal) As IQueryable(Of RequestFullDTO) Implements IRequests.GetParentRequestHeaders

            Return (From lRqRq In Session.Context.RndvRqRq Where lRqRq.RQ_CHILD = aRequestId
                    Select lRqRq.Request).Where(Function(item) item IsNot Nothing).Select(CustomMapper.RndvRq_FullDto).ToList().AsQueryable().OrderBy(Function(x) x.Description)
        End Function

        ''' <summary>
        ''' Fills AssignableRequestTypes from a template list the caller has already loaded, so no
        ''' template query runs per request. Nothing is assigned when TemplateId or TemplateVersion
        ''' is Nothing, or when no loaded template matches both RT and VERSION; the existing value
        ''' is then kept. Example: TemplateId 10 with version 2 uses only the loaded row with RT 10
        ''' and VERSION 2.
        ''' </summary>
        Friend Sub SetAssignableRequestTypes(aRequest As RequestHeaderDTO, aLoadedRequestTemplates As IEnumerable(Of RequestTemplateRecord))
            Dim requestTemplateId As Decimal? = aRequest.TemplateId
            'only set assignable request types when the RT is loaded
            If Not requestTemplateId Is Nothing Then
                Dim rtVersion As Decimal? = aRequest.TemplateVersion
                If Not rtVersion Is Nothing Then
                    Dim lRt As RequestTemplateRecord =
                            aLoadedRequestTemplates.FirstOrDefault(
                                Function(x) x.RT = aRequest.TemplateId.Value AndAlso x.VERSION = aRequest.TemplateVersion.Value)

                    'only set assignable types if rt is in the list
                    If Not lRt Is Nothing Then
                        ' Takes the RT_CL of the matched template's non-null child templates, with
                        ' duplicates removed. The sequence is deferred, so it is evaluated
                        ' whenever the DTO property is enumerated, not here.
                        aRequest.AssignableRequestTypes =
                            (New RnD.BusinessLayer.EF.Navigable.NavigableRndvRt(Session, lRt)).ChildRequestTemplates(True).Where(
                                Function(x) x IsNot Nothing).Select(Function(x) x.RT_CL).Distinct()
                    End If
                End If
            End If
        End Sub

#Region "private methods"


        ''' <summary>
        ''' Builds by hand the expression aSource =&gt; New RequestFullDTO With {.Attributes =
        ''' aSource.RndvRqAu.Where(au =&gt; attributeIds.Contains(au.AU)).OrderBy(au =&gt;
        ''' au.VALUE).Select(au =&gt; New AttributeDTO With {...})}. It then merges this into
        ''' requestMapping through CombineExpressions. The ID collection is embedded as a constant,
        ''' so the filter becomes part of the projected query. With an empty collection the mapping
        ''' is left as it was.
        ''' </summary>
        Private Sub MapAttributesFromLayout(ByVal attributeIds As ICollection(Of Decimal),
                                            ByRef requestMapping As Expression(Of Func(Of RequestRecord, RequestFullDTO)))

            'Query all attributes from layout and add to request (if applicable)
            If attributeIds.Count > 0 Then
                ' aSource is the parameter for the request row and au the parameter for each
                ' attribute link row. The same ParameterExpression instances must be used
                ' everywhere in the tree, or the lambda cannot be compiled or translated.
                Dim aSource As ParameterExpression = Expression.Parameter(GetType(RequestRecord), "aSource")
                Dim au As ParameterExpression = Expression.Parameter(GetType(RndvRqAu), "au")
                ' Only the Attributes property is bound on this new RequestFullDTO in this partial
                ' projection.
                Dim newRequest As NewExpression = Expression.[New](GetType(RequestFullDTO))
                ' The navigation collection and the OrderBy result are converted to IEnumerable(Of
                ' RndvRqAu) to match the parameters of the generic Enumerable calls. ParentId and
                ' ParentVersion come from the request's RT and RT_VERSION, and ID, Version and
                ' Sequence are widened to Decimal?. Most RndvAu fields are guarded by a null test
                ' with a fallback: Nothing for Format, Description, Service and CfValue;
                ' ThreeState.NotSet for IsProtected; NullableBool.True for IsSingleValued;
                ' NullableBool.Undefined for AllowsNewValues; "0" for IsStoredInDb;
                ' ValueListType.Undefined; and "H" for RunMode.
                Dim expr As Expression(Of Func(Of RequestRecord, RequestFullDTO)) = Expression.Lambda(Of Func(Of RequestRecord, RequestFullDTO))(
                    Expression.MemberInit(newRequest,
                        New MemberBinding() {
                            Expression.Bind(GetType(RequestFullDTO).GetMethod("set_Attributes"),
                                Expression.Call(GetType(Enumerable), "Select", {GetType(RndvRqAu), GetType(AttributeDTO)},
                                    Expression.Convert(
                                        Expression.Call(GetType(Enumerable), "OrderBy", {GetType(RndvRqAu), GetType(String)},
                                            Expression.Call(GetType(Enumerable), "Where", {GetType(RndvRqAu)},
                                                Expression.Convert(
                                                    Expression.Property(aSource, GetType(RequestRecord).GetMethod("get_RndvRqAu")),
                                                    GetType(IEnumerable(Of RndvRqAu))),
                                                Expression.Lambda(Of Func(Of RndvRqAu, Boolean))(
                                                    Expression.Call(Expression.Constant(attributeIds),
                                                                    GetType(ICollection(Of Decimal)).GetMethod("Contains", New Type() {GetType(Decimal)}),
                                                                    Expression.Property(au, GetType(RndvRqAu).GetMethod("get_AU"))),
                                                    au)),
                                            Expression.Lambda(Of Func(Of RndvRqAu, String))(
                                                Expression.Property(au, GetType(RndvRqAu).GetMethod("get_VALUE")), au)),
                                        GetType(IEnumerable(Of RndvRqAu))),
                                    Expression.Lambda(Of Func(Of RndvRqAu, AttributeDTO))(
                                        Expression.MemberInit(
                                            Expression.[New](GetType(AttributeDTO)),
                                            New MemberBinding() {
                                                Expression.Bind(GetType(AttributeDTO).GetMethod("set_ParentId"),
                                                                Expression.Property(aSource, GetType(RequestRecord).GetMethod("get_RT"))),
                                                Expression.Bind(GetType(AttributeDTO).GetMethod("set_ParentVersion"),
                                                                Expression.Property(aSource, GetType(RequestRecord).GetMethod("get_RT_VERSION"))),
                                                Expression.Bind(GetType(AttributeDTO).GetMethod("set_ID"),
                                                                Expression.Convert(Expression.Property(au, GetType(RndvRqAu).GetMethod("get_AU")), GetType(Decimal?))),
                                                Expression.Bind(GetType(AttributeDTO).GetMethod("set_Version"),
                                                                Expression.Convert(Expression.Property(au, GetType(RndvRqAu).GetMethod("get_AU_VERSION")), GetType(Decimal?))),
                                                Expression.Bind(GetType(AttributeDTO).GetMethod("set_Value"),
                                                                Expression.Property(au, GetType(RndvRqAu).GetMethod("get_VALUE"))),
                                                Expression.Bind(GetType(AttributeDTO).GetMethod("set_Format"),
                                                                Expression.Condition(
                                                                    Expression.Equal(Expression.Convert(Expression.Property(au, GetType(RndvRqAu).GetMethod("get_RndvAu")), GetType(Object)),
                                                                                     Expression.Constant(Nothing, GetType(Object))),
                                                                    Expression.Constant(Nothing, GetType(String)),
                                                                    Expression.Property(Expression.Property(au, GetType(RndvRqAu).GetMethod("get_RndvAu")), GetType(RndvAu).GetMethod("get_FORMAT")))),
                                                Expression.Bind(GetType(AttributeDTO).GetMethod("set_Description"),
                                                                Expression.Condition(
                                                                    Expression.Equal(Expression.Convert(Expression.Property(au, GetType(RndvRqAu).GetMethod("get_RndvAu")), GetType(Object)),
                                                                                     Expression.Constant(Nothing, GetType(Object))),
                                                                    Expression.Constant(Nothing, GetType(String)),
                                                                    Expression.Property(Expression.Property(au, GetType(RndvRqAu).GetMethod("get_RndvAu")), GetType(RndvAu).GetMethod("get_DESCRIPTION")))),
                                                Expression.Bind(GetType(AttributeDTO).GetMethod("set_IsProtected"),
                                                                Expression.Condition(
                                                                    Expression.Equal(Expression.Convert(Expression.Property(au, GetType(RndvRqAu).GetMethod("get_RndvAu")), GetType(Object)),
                                                                                     Expression.Constant(Nothing, GetType(Object))),
                                                                    Expression.Constant(ThreeState.NotSet, GetType(ThreeState)),
                                                                    Expression.Property(Expression.Property(au, GetType(RndvRqAu).GetMethod("get_RndvAu")), GetType(RndvAu).GetMethod("get_IS_PROTECTED")))),
                                                Expression.Bind(GetType(AttributeDTO).GetMethod("set_IsSingleValued"),
                                                                Expression.Condition(
                                                                    Expression.Equal(Expression.Convert(Expression.Property(au, GetType(RndvRqAu).GetMethod("get_RndvAu")), GetType(Object)),
                                                                                     Expression.Constant(Nothing, GetType(Object))),
                                                                    Expression.Constant(NullableBool.[True], GetType(NullableBool)),
                                                                    Expression.Property(Expression.Property(au, GetType(RndvRqAu).GetMethod("get_RndvAu")), GetType(RndvAu).GetMethod("get_SINGLE_VALUED")))),
                                                Expression.Bind(GetType(AttributeDTO).GetMethod("set_AllowsNewValues"),
                                                                Expression.Condition(
                                                                    Expression.Equal(Expression.Convert(Expression.Property(au, GetType(RndvRqAu).GetMethod("get_RndvAu")), GetType(Object)),
                                                                                     Expression.Constant(Nothing, GetType(Object))),
                                                                    Expression.Constant(NullableBool.Undefined, GetType(NullableBool)),
                                                                    Expression.Property(Expression.Property(au, GetType(RndvRqAu).GetMethod("get_RndvAu")), GetType(RndvAu).GetMethod("get_NEW_VAL_ALLOWED")))),
                                                Expression.Bind(GetType(AttributeDTO).GetMethod("set_IsStoredInDb"),
                                                                Expression.Condition(
                                                                    Expression.Equal(Expression.Convert(Expression.Property(au, GetType(RndvRqAu).GetMethod("get_RndvAu")), GetType(Object)),
                                                                                     Expression.Constant(Nothing, GetType(Object))),
                                                                    Expression.Constant("0", GetType(String)),
                                                                    Expression.Property(Expression.Property(au, GetType(RndvRqAu).GetMethod("get_RndvAu")), GetType(RndvAu).GetMethod("get_STORE_DB")))),
                                                Expression.Bind(GetType(AttributeDTO).GetMethod("set_ValueListType"),
                                                                Expression.Condition(
                                                                    Expression.Equal(Expression.Convert(Expression.Property(au, GetType(RndvRqAu).GetMethod("get_RndvAu")), GetType(Object)),
                                                                                     Expression.Constant(Nothing, GetType(Object))),
                                                                    Expression.Constant(ValueListType.Undefined, GetType(ValueListType)),
                                                                    Expression.Property(Expression.Property(au, GetType(RndvRqAu).GetMethod("get_RndvAu")), GetType(RndvAu).GetMethod("get_VALUE_LIST_TP")))),
                                                Expression.Bind(GetType(AttributeDTO).GetMethod("set_RunMode"),
                                                                Expression.Condition(
                                                                    Expression.Equal(Expression.Convert(Expression.Property(au, GetType(RndvRqAu).GetMethod("get_RndvAu")), GetType(Object)),
                                                                                     Expression.Constant(Nothing, GetType(Object))),
                                                                    Expression.Constant("H", GetType(String)),
                                                                    Expression.Property(Expression.Property(au, GetType(RndvRqAu).GetMethod("get_RndvAu")), GetType(RndvAu).GetMethod("get_RUN_MODE")))),
                                                Expression.Bind(GetType(AttributeDTO).GetMethod("set_Service"),
                                                                Expression.Condition(
                                                                    Expression.Equal(Expression.Convert(Expression.Property(au, GetType(RndvRqAu).GetMethod("get_RndvAu")), GetType(Object)),
                                                                                     Expression.Constant(Nothing, GetType(Object))),
                                                                    Expression.Constant(Nothing, GetType(String)),
                                                                    Expression.Property(Expression.Property(au, GetType(RndvRqAu).GetMethod("get_RndvAu")), GetType(RndvAu).GetMethod("get_SERVICE")))),
                                                Expression.Bind(GetType(AttributeDTO).GetMethod("set_CfValue"),
                                                                Expression.Condition(
                                                                    Expression.Equal(Expression.Convert(Expression.Property(au, GetType(RndvRqAu).GetMethod("get_RndvAu")), GetType(Object)),
                                                                                     Expression.Constant(Nothing, GetType(Object))),
                                                                    Expression.Constant(Nothing, GetType(String)),
                                                                    Expression.Property(Expression.Property(au, GetType(RndvRqAu).GetMethod("get_RndvAu")), GetType(RndvAu).GetMethod("get_CF_VALUE")))),
                                                Expression.Bind(GetType(AttributeDTO).GetMethod("set_Sequence"),
                                                                Expression.Convert(
                                                                    Expression.Property(au, GetType(RndvRqAu).GetMethod("get_AUSEQ")),
                                                                    GetType(Decimal?))),
                                                Expression.Bind(GetType(AttributeDTO).GetMethod("set_ShortDescription"),
                                                                Expression.Property(Expression.Property(au, GetType(RndvRqAu).GetMethod("get_RndvAu")), GetType(RndvAu).GetMethod("get_SHORT_DESC")))
                                            }),
                                        au)))
                        }),
                    aSource)
                ' Through the ByRef parameter, the caller's mapping is replaced by the combination
                ' of its previous projection and this attribute projection.
                requestMapping = CombineExpressions(requestMapping, expr)
            End If
        End Sub

        ''' <summary>
        ''' Uses the same technique as MapAttributesFromLayout, applied to RndvRqLo rows. It keeps
        ''' rows whose LO_TYPE is in aLocationTypeIds, orders them by LO, and projects each to a
        ''' LocationTypeDTO whose ID is LO_TYPE as Decimal? and whose Sequence is copied from the
        ''' row. Description falls back to String.Empty when RndvLoType is Nothing, and
        ''' LocationDescription comes from RndvLo.SHORT_DESC.
        ''' </summary>
        Private Sub MapLocationsFromLayout(ByVal aLocationTypeIds As ICollection(Of Decimal),
                                         ByRef sampleMapping As Expression(Of Func(Of RequestRecord, RequestFullDTO)))

            'Query all locations from layout and add to request (if applicable)
            If aLocationTypeIds.Count > 0 Then

                ' These parameters must be reused as the same instances throughout the tree, just
                ' as in the attribute mapping.
                Dim aSource As ParameterExpression = Expression.Parameter(GetType(RequestRecord), "aSource")
                Dim lLo As ParameterExpression = Expression.Parameter(GetType(RndvRqLo), "lLo")
                Dim newRequest As NewExpression = Expression.[New](GetType(RequestFullDTO))
                ' Value is LO turned into text by String.Concat with an empty string, all inside
                ' the expression. For example, LO 12 gives "12".
                Dim expr As Expression(Of Func(Of RequestRecord, RequestFullDTO)) = Expression.Lambda(Of Func(Of RequestRecord, RequestFullDTO))(
                    Expression.MemberInit(newRequest,
                        New MemberBinding() {
                            Expression.Bind(GetType(RequestFullDTO).GetMethod("set_LocationTypes"),
                                Expression.Call(GetType(Enumerable), "Select", {GetType(RndvRqLo), GetType(LocationTypeDTO)},
                                    Expression.Convert(
                                        Expression.Call(GetType(Enumerable), "OrderBy", {GetType(RndvRqLo), GetType(Decimal?)},
                                            Expression.Call(GetType(Enumerable), "Where", {GetType(RndvRqLo)},
                                                Expression.Convert(
                                                    Expression.Property(aSource, GetType(RequestRecord).GetMethod("get_RndvRqLo")),
                                                    GetType(IEnumerable(Of RndvRqLo))),
                                                Expression.Lambda(Of Func(Of RndvRqLo, Boolean))(
                                                    Expression.Call(Expression.Constant(aLocationTypeIds),
                                                                    GetType(ICollection(Of Decimal)).GetMethod("Contains", New Type() {GetType(Decimal)}),
                                                                    Expression.Property(lLo, GetType(RndvRqLo).GetMethod("get_LO_TYPE"))),
                                                    lLo)),
                                            Expression.Lambda(Of Func(Of RndvRqLo, Decimal?))(
                                                Expression.Property(lLo, GetType(RndvRqLo).GetMethod("get_LO")), lLo)),
                                        GetType(IEnumerable(Of RndvRqLo))),
                                    Expression.Lambda(Of Func(Of RndvRqLo, LocationTypeDTO))(
                                        Expression.MemberInit(
                                            Expression.[New](GetType(LocationTypeDTO)),
                                            New MemberBinding() {
                                                Expression.Bind(GetType(LocationTypeDTO).GetMethod("set_ID"),
                                                                Expression.Convert(
                                                                    Expression.Property(lLo, GetType(RndvRqLo).GetMethod("get_LO_TYPE")),
                                                                    GetType(Decimal?))),
                                                Expression.Bind(GetType(LocationTypeDTO).GetMethod("set_Description"),
                                                                Expression.Condition(
                                                                    Expression.Equal(Expression.Convert(Expression.Property(lLo, GetType(RndvRqLo).GetMethod("get_RndvLoType")), GetType(Object)),
                                                                                     Expression.Constant(Nothing, GetType(Object))),
                                                                    Expression.Field(Nothing, GetType(String).GetField("Empty")),
                                                                    Expression.Property(Expression.Property(lLo, GetType(RndvRqLo).GetMethod("get_RndvLoType")), GetType(RndvLoType).GetMethod("get_DESCRIPTION")))),
                                                Expression.Bind(GetType(LocationTypeDTO).GetMethod("set_Sequence"),
                                                                Expression.Property(lLo, GetType(RndvRqLo).GetMethod("get_SEQUENCE"))),
                                                Expression.Bind(GetType(LocationTypeDTO).GetMethod("set_LocationDescription"),
                                                                Expression.Property(Expression.Property(lLo, GetType(RndvRqLo).GetMethod("get_RndvLo")), GetType(RndvLo).GetMethod("get_SHORT_DESC"))),
                                                Expression.Bind(GetType(LocationTypeDTO).GetMethod("set_Value"),
                                                                Expression.Call(GetType(String).GetMethod("Concat", {GetType(Object), GetType(Object)}),
                                                                                Expression.Convert(
                                                                                    Expression.Property(lLo, GetType(RndvRqLo).GetMethod("get_LO")),
                                                                                    GetType(Object)),
                                                                                Expression.Convert(
                                                                                    Expression.Constant("", GetType(String)),
                                                                                    GetType(Object))))
                                            }),
                                        lLo)))
                        }),
                    aSource)
                ' Hands the combined projection back to GetHeaders or GetChildRequestHeaders
                ' through the ByRef parameter.
                sampleMapping = CombineExpressions(sampleMapping, expr)
            End If
        End Sub

        ''' <summary>
        ''' Adds InfoFields to the projection from RndvRqIi rows whose II is in infoFieldIds,
        ''' ordered by IIVALUE as text. ParentId is the request's RQ, read by property name;
        ''' attributes instead take their ParentId from the request's RT. LookUpPtr, Format,
        ''' PostAction and ValidationCF come from the RndvIe navigation, and SqlValue from
        ''' RndvIe.RndvIeSql.SQLTEXT.
        ''' </summary>
        Private Sub MapInfoFieldsFromLayout(ByVal infoFieldIds As ICollection(Of Decimal),
                                            ByRef requestMapping As Expression(Of Func(Of RequestRecord, RequestFullDTO)))

            'Query all information cards from layout and add to request (if applicable)
            If infoFieldIds.Count > 0 Then
                Dim aSource As ParameterExpression = Expression.Parameter(GetType(RequestRecord), "aSource")
                ' ie is the per-row parameter of the Where, OrderBy and Select lambdas, and it
                ' must be the same instance in all three.
                Dim ie As ParameterExpression = Expression.Parameter(GetType(RndvRqIi), "ie")
                Dim newRequest As NewExpression = Expression.[New](GetType(RequestFullDTO))
                ' II, IINODE, ICNODE and IC are converted to Decimal? to fit the DTO properties.
                ' Version, IsProtected, DisplayType, the two value fields, Identifier and
                ' CalculationFormula are bound as they are.
                Dim expr As Expression(Of Func(Of RequestRecord, RequestFullDTO)) = Expression.Lambda(Of Func(Of RequestRecord, RequestFullDTO))(
                    Expression.MemberInit(newRequest,
                        New MemberBinding() {
                            Expression.Bind(GetType(RequestFullDTO).GetMethod("set_InfoFields"),
                                Expression.Call(GetType(Enumerable), "Select", {GetType(RndvRqIi), GetType(InfoFieldDTO)},
                                    Expression.Convert(
                                        Expression.Call(GetType(Enumerable), "OrderBy", {GetType(RndvRqIi), GetType(String)},
                                            Expression.Call(GetType(Enumerable), "Where", {GetType(RndvRqIi)},
                                                Expression.Convert(
                                                    Expression.Property(aSource, GetType(RequestRecord).GetMethod("get_RndvRqIi")),
                                                    GetType(IEnumerable(Of RndvRqIi))),
                                                Expression.Lambda(Of Func(Of RndvRqIi, Boolean))(
                                                    Expression.Call(Expression.Constant(infoFieldIds),
                                                                    GetType(ICollection(Of Decimal)).GetMethod("Contains", New Type() {GetType(Decimal)}),
                                                                    Expression.Property(ie, GetType(RndvRqIi).GetMethod("get_II"))),
                                                    ie)),
                                            Expression.Lambda(Of Func(Of RndvRqIi, String))(
                                                Expression.Property(ie, GetType(RndvRqIi).GetMethod("get_IIVALUE")), ie)),
                                        GetType(IEnumerable(Of RndvRqIi))),
                                    Expression.Lambda(Of Func(Of RndvRqIi, InfoFieldDTO))(
                                        Expression.MemberInit(
                                            Expression.[New](GetType(InfoFieldDTO)),
                                            New MemberBinding() {
                                                Expression.Bind(GetType(InfoFieldDTO).GetMethod("set_ParentId"),
                                                                Expression.Convert(Expression.Property(aSource, "RQ"), GetType(Decimal?))),
                                                Expression.Bind(GetType(InfoFieldDTO).GetMethod("set_ID"),
                                                                Expression.Convert(Expression.Property(ie, GetType(RndvRqIi).GetMethod("get_II")), GetType(Decimal?))),
                                                Expression.Bind(GetType(InfoFieldDTO).GetMethod("set_Version"),
                                                                Expression.Property(ie, GetType(RndvRqIi).GetMethod("get_IE_VERSION"))),
                                                Expression.Bind(GetType(InfoFieldDTO).GetMethod("set_ShortDescription"),
                                                                Expression.Property(ie, GetType(RndvRqIi).GetMethod("get_II_SHORT_DESC"))),
                                                Expression.Bind(GetType(InfoFieldDTO).GetMethod("set_IsProtected"),
                                                                Expression.Property(ie, GetType(RndvRqIi).GetMethod("get_IS_PROTECTED"))),
                                                Expression.Bind(GetType(InfoFieldDTO).GetMethod("set_DisplayType"),
                                                                Expression.Property(ie, GetType(RndvRqIi).GetMethod("get_DSP_TP"))),
                                                Expression.Bind(GetType(InfoFieldDTO).GetMethod("set_InfoFieldValue"),
                                                                Expression.Property(ie, GetType(RndvRqIi).GetMethod("get_IIVALUE"))),
                                                Expression.Bind(GetType(InfoFieldDTO).GetMethod("set_InfoFieldValueF"),
                                                                Expression.Property(ie, GetType(RndvRqIi).GetMethod("get_IIVALUEF"))),
                                                Expression.Bind(GetType(InfoFieldDTO).GetMethod("set_LookUpPtr"),
                                                                Expression.Property(Expression.Property(ie, GetType(RndvRqIi).GetMethod("get_RndvIe")), GetType(RndvIe).GetMethod("get_LOOK_UP_PTR_IE"))),
                                                Expression.Bind(GetType(InfoFieldDTO).GetMethod("set_Format"),
                                                                Expression.Property(Expression.Property(ie, GetType(RndvRqIi).GetMethod("get_RndvIe")), GetType(RndvIe).GetMethod("get_FORMAT"))),
                                                Expression.Bind(GetType(InfoFieldDTO).GetMethod("set_InfoFieldNodeNumber"),
                                                                Expression.Convert(
                                                                    Expression.Property(ie, GetType(RndvRqIi).GetMethod("get_IINODE")), GetType(Decimal?))),
                                                Expression.Bind(GetType(InfoFieldDTO).GetMethod("set_InfoCardNodeNumber"),
                                                                Expression.Convert(
                                                                    Expression.Property(ie, GetType(RndvRqIi).GetMethod("get_ICNODE")), GetType(Decimal?))),
                                                Expression.Bind(GetType(InfoFieldDTO).GetMethod("set_InfoCard"),
                                                                Expression.Convert(
                                                                    Expression.Property(ie, GetType(RndvRqIi).GetMethod("get_IC")), GetType(Decimal?))),
                                                Expression.Bind(GetType(InfoFieldDTO).GetMethod("set_Identifier"),
                                                                Expression.Property(ie, GetType(RndvRqIi).GetMethod("get_IDENTIFIER"))),
                                                Expression.Bind(GetType(InfoFieldDTO).GetMethod("set_CalculationFormula"),
                                                                Expression.Property(ie, GetType(RndvRqIi).GetMethod("get_CALC_FORMULA"))),
                                                Expression.Bind(GetType(InfoFieldDTO).GetMethod("set_PostAction"),
                                                                Expression.Property(Expression.Property(ie, GetType(RndvRqIi).GetMethod("get_RndvIe")), GetType(RndvIe).GetMethod("get_POSTACTION_CF"))),
                                                Expression.Bind(GetType(InfoFieldDTO).GetMethod("set_ValidationCF"),
                                                                Expression.Property(Expression.Property(ie, GetType(RndvRqIi).GetMethod("get_RndvIe")), GetType(RndvIe).GetMethod("get_VALID_CF"))),
                                                Expression.Bind(GetType(InfoFieldDTO).GetMethod("set_SqlValue"),
                                                                Expression.Property(
                                                                    Expression.Property(Expression.Property(ie, GetType(RndvRqIi).GetMethod("get_RndvIe")), GetType(RndvIe).GetMethod("get_RndvIeSql")),
                                                                    GetType(RndvIeSql).GetMethod("get_SQLTEXT")))
                                            }),
                                        ie)))
                        }),
                    aSource)
                ' Folds the info-field projection into the caller's mapping, which is passed back
                ' through ByRef.
                requestMapping = CombineExpressions(requestMapping, expr)
            End If
        End Sub

        ''' <summary>
        ''' Turns request template relations into child RT_CL values, adding one entry per relation
        ''' that resolves. Duplicates are kept, and relations whose active template cannot be found
        ''' add nothing.
        ''' </summary>
        Private Function GetAssignableRtTypes(aRtTypes As IEnumerable(Of RequestTemplateRelation)) As IEnumerable(Of String)
            Dim result As New List(Of String)

            For Each rtType As RequestTemplateRelation In aRtTypes
                ' The version -1 lookup uses SingleOrDefault. More than one active RndvRt row with
                ' the relation's RT throws, and none leaves the result unchanged.
                If rtType.RT_CHILD_VERSION = -1 Then
                    'RT_CHILD_VERSION = -1 means that the current version of the request template is used for the link
                    Dim currentVersionOfChildRt As RequestTemplateRecord = Session.Context.RndvRt.Where(
                        Function(lRt) lRt.RT = rtType.RT AndAlso lRt.ACTIVE = NullableBool.True).SingleOrDefault()
                    If Not currentVersionOfChildRt Is Nothing Then
                        result.Add(currentVersionOfChildRt.RT_CL)
                    End If
                Else
                    'RT_CHILD_VERSION is NOT -1 means that the link is to a specific version of the child request template
                    result.Add(rtType.ChildRequestTemplate.RT_CL)
                End If
            Next
            Return result
        End Function

#End Region

        ''' <summary>
        ''' Returns the predicate used for a scanned ID as an expression tree that captures
        ''' aScannedElement, so Entity Framework can translate x.RQ = value into the query. Example:
        ''' scanning 42 yields x =&gt; x.RQ = 42. It reaches GetScanningExpression through the
        ''' delegate created in GetHeaders and GetCount.
        ''' </summary>
        Friend Shared Function FindSingleElementByIdImplementation(aScannedElement As Decimal) As Expression(Of Func(Of RequestRecord, Boolean))
            Return Function(x) x.RQ = aScannedElement
        End Function
    End Class
End Namespace
