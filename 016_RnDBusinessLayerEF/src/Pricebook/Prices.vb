' Serves price headers, dropdown choices and price types to callers of IPrices by building Entity
' Framework queries against the session's context. Header queries go through a DynamicQueryHelper
' that applies task filters, ordering and paging to a projection from RndvPc to PriceHeaderDTO.
' The open-wizard path first extends that projection with layout attributes and then enriches each
' returned header through a Price helper. The helper objects are created lazily on first use and
' then reused for the life of this instance, all sharing the same Session.
Imports System.Data.Entity
Imports System.Data.Entity.SqlServer
Imports System.Linq.Expressions
Imports System.Web.Http.OData
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Pricebook
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.ModelAssemblers
Imports RnD.BusinessLayer.EF.Layout
Imports LorriVio.Logger
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF

Namespace Pricebook
    ''' <summary>
    ''' Class with business logic and database operations for price header
    ''' </summary>
    Public Class Prices : Inherits Base.BusinessObject : Implements IPrices


#Region "Variables"
        ''' <summary>
        ''' View model (backing store) used for dynamic sort/select/filter/count helper
        ''' </summary>
        Private mDynamicQuery As Common.DynamicQueryHelper

        ''' <summary>
        ''' Created lazily by the Price property below and used only to enrich headers in
        ''' GetHeadersForOpenWizard.
        ''' </summary>
        Private mPrice As Price

        ''' <summary>
        ''' Backing field for the lazily created PriceAttributes property, used to format attribute
        ''' values of returned headers.
        ''' </summary>
        Private mPriceAttributes As PriceAttributes
#End Region



#Region "Properties"

        ''' <summary>
        ''' Gets the business units price attributes
        ''' </summary>
        ''' <value>The business units attributes.</value>
        Private ReadOnly Property PriceAttributes() As PriceAttributes
            Get
                ' Built on first access with the same Session as this object, then reused for
                ' every later call on this instance.
                If mPriceAttributes Is Nothing Then mPriceAttributes = New PriceAttributes(Session)
                Return mPriceAttributes
            End Get
        End Property
#End Region


#Region "Methods"


#Region "Constructors"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="Prices" /> class.
        ''' </summary>
        ''' <param name="aSession">The session.</param>
        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            ' The session passed here is the one every helper and every Session.Context query in
            ' this class uses.
            MyBase.New(aSession)
        End Sub
#End Region


#Region "Get"

        ''' <summary>
        ''' Gets all prices by the given task filters
        ''' </summary>
        ''' <param name="aTaskFilters">Collection of task filters</param>
        ''' <param name="aSkip">Starting index of ODataWrapper.value.</param>
        ''' <param name="aTake">Maximum amount of entities to be returned in ODataWrapper.value.</param>
        ''' <returns>ODataWrapper.Value contains queryable collection of prices, ODataWrapper.Count contains total count of filtered WIs</returns>
        Public Function GetHeaders(ByVal aTaskFilters As List(Of TaskFilterDTO), ByVal aOrderBy As String, ByVal aSkip As Integer, _
                                 ByVal aTake As Integer) As ODataWrapper(Of PriceHeaderDTO) Implements IPrices.GetHeaders

            ' Passes the plain header mapping together with paging and ordering, so the wrapper's
            ' count reflects the filtered total while its value holds only the requested page.
            Return DynamicQueryHelper.GetHeaders(Of RndvPc, PriceHeaderDTO)(aTaskFilters, ModelAssemblers.PriceAssembler.RndvPc_HeaderDto, aOrderBy, aSkip, aTake)
        End Function

        ''' <summary>
        ''' Gets prices headers by the given filter criteria
        ''' </summary>
        ''' <param name="aTaskFilters">Collection of task filters</param>
        Public Function GetHeaders(ByVal aTaskFilters As List(Of TaskFilterDTO)) As IQueryable(Of PriceHeaderDTO) Implements IPrices.GetHeaders
            ' Same header projection as the paged overload but with no ordering or paging, so the
            ' caller gets a query it can still compose further.
            Return DynamicQueryHelper.GetHeaders(Of RndvPc, PriceHeaderDTO)(aTaskFilters, ModelAssemblers.PriceAssembler.RndvPc_HeaderDto)
        End Function


        ''' <summary>
        ''' Gets pricing headers by the given filter criteria and columns specified in a layout
        ''' </summary>
        ''' <param name="aTaskFilters">Collection of task filters</param>
        ''' <param name="aLayoutFields">List of fields of a layout</param>
        ''' <param name="aOrderBy">Order by expression</param>
        ''' <param name="aSkip">Amount of entities to skip.</param>
        ''' <param name="aTake">Maximum amount of entities to be returned in ODataWrapper.value.</param>
        ''' <param name="aFilterExpression">Additional filter expression</param>
        ''' <returns>ODataWrapper.Value contains queryable collection of pricing headers, ODataWrapper.Count contains total count of filtered pricing headers</returns>
        Public Function GetHeadersForOpenWizard(aTaskFilters As List(Of TaskFilterDTO),
                                                aLayoutFields As List(Of String),
                                                aOrderBy As String,
                                                aSkip As Integer,
                                                aTake As Integer,
                                                Optional aFilterExpression As String = Nothing) As ODataWrapper(Of PriceHeaderDTO) Implements IPrices.GetHeadersForOpenWizard

            ' The mapping is held in a local because MapAttributesFromLayout takes it ByRef and
            ' may replace it with an extended expression.
            Dim lPriceMapping As Expression(Of Func(Of RndvPc, PriceHeaderDTO)) = ModelAssemblers.PriceAssembler.RndvPc_HeaderDto
            ' Splits the layout fields into extra mappings; only its AttributeIds are used here.
            Dim lLayoutMapping = LayoutHelpers.AdditionalMappingFields(aLayoutFields)
            ' Must run before the query is built, because the projection is fixed when it is
            ' passed to GetHeaders. With no attribute ids the mapping is left unchanged.
            MapAttributesFromLayout(lLayoutMapping.AttributeIds, lPriceMapping)

            ' The optional filter expression is passed by name so that it reaches the right
            ' parameter whatever other optional parameters GetHeaders has.
            Dim lResult As ODataWrapper(Of PriceHeaderDTO) = DynamicQueryHelper.GetHeaders(Of RndvPc, PriceHeaderDTO)(aTaskFilters, _
                               lPriceMapping, aOrderBy, aSkip, aTake, aFilterExpression:=aFilterExpression)

            ' Enrichment runs only over the returned page, after paging, so its cost grows with
            ' aTake and not with the full count.
            For Each lPrice In lResult.value
                Price.PopulatePriceableDescription(lPrice)
                Price.FillContextDescriptions(lPrice)
                Price.MapObjectTypes(lPrice)
                ' Called once for each header in the page, using the ID the projection has already
                ' filled in.
                lPrice.PriceDetails = Price.GetPriceDetails(lPrice.ID)
                ' Attributes are only present when layout attribute ids were mapped; otherwise
                ' they stay Nothing and formatting is skipped.
                If Not lPrice.Attributes Is Nothing Then lPrice.Attributes = PriceAttributes.FormatAttributeValues(lPrice.Attributes.ToList)
            Next

            Return lResult
        End Function

        Public Function GetCount(ByVal aTaskFilters As List(Of TaskFilterDTO), _
                        ByVal aOrderBy As String, _
Optional aFilterExpression As String = Nothing) As Integer Implements IPrices.GetCount
            ' Counts through the full DTO mapping rather than the header mapping, with the same
            ' task filters and optional filter expression as the header queries, so the total can
            ' be matched to a page from GetHeadersForOpenWizard.
            Return DynamicQueryHelper.GetCount(Of RndvPc, PriceFullDTO)(aTaskFilters, ModelAssemblers.PriceAssembler.RndvPc_FullDto, aOrderBy, Nothing, aFilterExpression)
        End Function

        ''' <summary>
        ''' Gets PriceDropdownInfoDTO objects for the given price type name
        ''' </summary>
        ''' <returns>ODataWrapper.Value contains queryable collection of PriceDropdownInfoDTO objects, ODataWrapper.Count contains total count</returns>
        Public Function GetPriceDropdownInfo(aType As String, _
                                             aDescription As String, _
                                             aSkip As Integer, _
                                             aTake As Integer) As ODataWrapper(Of PriceDropdownInfoDTO) Implements IPrices.GetPriceDropdownInfo

            ' An empty or Nothing description disables text filtering in every branch below.
            Dim lContains As String = aDescription
            Dim lReturn As IQueryable(Of PriceDropdownInfoDTO)
            Dim lCount As Integer = 0

            ' aType is compared with the short type name of the entity class, for example
            ' "RndvPp", so callers must send exactly that name.
            Select Case aType
                Case GetType(SampleTypeRecord).Name
                    ' Matches case-insensitively on either the description or the short
                    ' description by lowering both sides inside the query.
                    Dim lFilteredData = Session.Context.RndvSt.Where(Function(x As SampleTypeRecord) (String.IsNullOrEmpty(lContains) OrElse ((x.DESCRIPTION.ToLower.Contains(lContains.ToLower)) OrElse (x.SHORT_DESC.ToLower.Contains(lContains.ToLower)))))

                    ' Reduces each ST key to one version: the first active version if any exists,
                    ' otherwise the highest VERSION. For example, versions 1, 2 and 3 with only 2
                    ' active give 2; with none active they give 3.
                    Dim lGrouped = lFilteredData.GroupBy(Function(x) x.ST).Select(Of SampleTypeRecord)(Function(x) If(x.Any(Function(y) y.ACTIVE = NullableBool.True), x.FirstOrDefault(Function(y) y.ACTIVE = NullableBool.True), x.OrderByDescending(Function(y) y.VERSION).FirstOrDefault))

                    ' Sorting by description before Skip/Take keeps paging stable between calls;
                    ' the ID sent back is the chosen version's UNIQUE_ID.
                    lReturn = lGrouped.Select(Function(x) New PriceDropdownInfoDTO() With {.Description = x.DESCRIPTION,
                                                                                       .ShortDescription = x.SHORT_DESC,
                                                                                       .ID = x.UNIQUE_ID}).OrderBy(Function(x) x.Description).Skip(aSkip).Take(aTake)

                    ' Counts the groups before paging, so the count is the number of distinct keys
                    ' that match and not the number of rows returned.
                    lCount = lGrouped.Count()
                Case GetType(RequestTemplateRecord).Name
                    Dim lFilteredData = Session.Context.RndvRt.Where(Function(x As RequestTemplateRecord) (String.IsNullOrEmpty(lContains) OrElse ((x.DESCRIPTION.ToLower.Contains(lContains.ToLower)) OrElse (x.SHORT_DESC.ToLower.Contains(lContains.ToLower)))))

                    ' Same one-version-per-key rule as the sample type branch, grouped on RT.
                    Dim lGrouped = lFilteredData.GroupBy(Function(x) x.RT).Select(Of RequestTemplateRecord)(Function(x) If(x.Any(Function(y) y.ACTIVE = NullableBool.True), x.FirstOrDefault(Function(y) y.ACTIVE = NullableBool.True), x.OrderByDescending(Function(y) y.VERSION).FirstOrDefault))

                    lReturn = lGrouped.Select(Function(x) New PriceDropdownInfoDTO() With {.Description = x.DESCRIPTION,
                                                                                       .ShortDescription = x.SHORT_DESC,
                                                                                       .ID = x.UNIQUE_ID}).OrderBy(Function(x) x.Description).Skip(aSkip).Take(aTake)

                    lCount = lGrouped.Count()
                Case GetType(RndvPp).Name
                    Dim lFilteredData = Session.Context.RndvPp.Where(Function(x As RndvPp) (String.IsNullOrEmpty(lContains) OrElse ((x.DESCRIPTION.ToLower.Contains(lContains.ToLower)) OrElse (x.SHORT_DESC.ToLower.Contains(lContains.ToLower)))))

                    ' Same one-version-per-key rule, grouped on PP.
                    Dim lGrouped = lFilteredData.GroupBy(Function(x) x.PP).Select(Of RndvPp)(Function(x) If(x.Any(Function(y) y.ACTIVE = NullableBool.True), x.FirstOrDefault(Function(y) y.ACTIVE = NullableBool.True), x.OrderByDescending(Function(y) y.VERSION).FirstOrDefault))

                    lReturn = lGrouped.Select(Function(x) New PriceDropdownInfoDTO() With {.Description = x.DESCRIPTION,
                                                                                       .ShortDescription = x.SHORT_DESC,
                                                                                       .ID = x.UNIQUE_ID}).OrderBy(Function(x) x.Description).Skip(aSkip).Take(aTake)

                    lCount = lGrouped.Count()
                Case GetType(RndvPr).Name
                    Dim lFilteredData = Session.Context.RndvPr.Where(Function(x As RndvPr) (String.IsNullOrEmpty(lContains) OrElse ((x.DESCRIPTION.ToLower.Contains(lContains.ToLower)) OrElse (x.SHORT_DESC.ToLower.Contains(lContains.ToLower)))))

                    ' Same one-version-per-key rule, grouped on PR.
                    Dim lGrouped = lFilteredData.GroupBy(Function(x) x.PR).Select(Of RndvPr)(Function(x) If(x.Any(Function(y) y.ACTIVE = NullableBool.True), x.FirstOrDefault(Function(y) y.ACTIVE = NullableBool.True), x.OrderByDescending(Function(y) y.VERSION).FirstOrDefault))

                    lReturn = lGrouped.Select(Function(x) New PriceDropdownInfoDTO() With {.Description = x.DESCRIPTION,
                                                                                       .ShortDescription = x.SHORT_DESC,
                                                                                       .ID = x.UNIQUE_ID}).OrderBy(Function(x) x.Description).Skip(aSkip).Take(aTake)

                    lCount = lGrouped.Count()
                Case GetType(RndvMt).Name
                    Dim lFilteredData = Session.Context.RndvMt.Where(Function(x As RndvMt) (String.IsNullOrEmpty(lContains) OrElse ((x.DESCRIPTION.ToLower.Contains(lContains.ToLower)) OrElse (x.SHORT_DESC.ToLower.Contains(lContains.ToLower)))))

                    ' Same one-version-per-key rule, grouped on MT.
                    Dim lGrouped = lFilteredData.GroupBy(Function(x) x.MT).Select(Of RndvMt)(Function(x) If(x.Any(Function(y) y.ACTIVE = NullableBool.True), x.FirstOrDefault(Function(y) y.ACTIVE = NullableBool.True), x.OrderByDescending(Function(y) y.VERSION).FirstOrDefault))

                    lReturn = lGrouped.Select(Function(x) New PriceDropdownInfoDTO() With {.Description = x.DESCRIPTION,
                                                                                       .ShortDescription = x.SHORT_DESC,
                                                                                       .ID = x.UNIQUE_ID}).OrderBy(Function(x) x.Description).Skip(aSkip).Take(aTake)

                    lCount = lGrouped.Count()
                Case GetType(RndvMaterial).Name
                    ' Materials are not grouped by version. The text match is in parentheses, so
                    ' ACTIVE must be true whether or not a description is given; an empty
                    ' description returns all active materials.
                    Dim lFilteredData = Session.Context.RndvMaterial.Where(Function(x As RndvMaterial) (String.IsNullOrEmpty(lContains) OrElse x.DESCRIPTION.ToLower.Contains(lContains.ToLower) OrElse x.MA_VALUE.ToLower.Contains(lContains.ToLower)) AndAlso (x.ACTIVE = NullableBool.True))

                    ' MA_VALUE takes the short description slot and MA becomes the ID, since this
                    ' entity is mapped from different columns than the other branches.
                    lReturn = lFilteredData.Select(Function(x) New PriceDropdownInfoDTO() With {.Description = x.DESCRIPTION,
                                                                                   .ShortDescription = x.MA_VALUE,
                                                                                   .ID = x.MA}).OrderBy(Function(x) x.Description).Skip(aSkip).Take(aTake)

                    lCount = lFilteredData.Count()
                Case GetType(RndvPcGo).Name
                    ' Price groups match on DESCRIPTION only and have no ACTIVE or version filter.
                    Dim lFilteredData = Session.Context.RndvPcGo.Where(Function(x As RndvPcGo) (String.IsNullOrEmpty(lContains) OrElse (x.DESCRIPTION.ToLower.Contains(lContains.ToLower))))

                    lReturn = lFilteredData.Select(Function(x) New PriceDropdownInfoDTO() With {.Description = x.DESCRIPTION,
                                                                                   .ShortDescription = x.SHORT_DESC,
                                                                                   .ID = x.ID}).OrderBy(Function(x) x.Description).Skip(aSkip).Take(aTake)

                    ' Counts with the same predicate as the filter above, straight on the set, so
                    ' the total covers all matches before paging.
                    lCount = Session.Context.RndvPcGo.Count(Function(x As RndvPcGo) (String.IsNullOrEmpty(lContains) OrElse (x.DESCRIPTION.ToLower.Contains(lContains.ToLower))))
            End Select

            ' ToList runs the paged query here; the count was already fetched by its own query in
            ' the chosen branch.
            Return New ODataWrapper(Of PriceDropdownInfoDTO)() With {.count = lCount,
                            .value = lReturn.ToList()
                       }

        End Function

        ''' <summary>
        ''' Gets PriceTypeDTO objects for the PROC_ENV_VAL price type
        ''' </summary>
        ''' <param name="aStandardOnly"> flag that decides whether to get all types or only standards</param>
        ''' <returns>ODataWrapper.Value contains queryable collection of PriceTypeDTO objects, ODataWrapper.Count contains total count</returns>
        Public Function GetPriceTypes(aStandardOnly As Boolean) As ODataWrapper(Of PriceTypeDTO) Implements IPrices.GetPriceTypes
            ' Projects every price type through the assembler, so the Standard check below acts on
            ' the DTO's Behaviour value.
            Dim lReturn As IQueryable(Of PriceTypeDTO) = Session.Context.RndvPcTypes.Select(ModelAssemblers.PriceAssembler.RndvPcTypes_TypeDto)
            If aStandardOnly Then
                ' Narrowing is applied before both Count and ToList below, so the count and the
                ' list always agree.
                lReturn = lReturn.Where(Function(x) x.Behaviour = PriceBehaviour.Standard)
            End If
            ' Count and ToList each run a query of their own against the same filtered source.
            Return New ODataWrapper(Of PriceTypeDTO)() With {.count = lReturn.Count(), _
                                      .value = lReturn.ToList()
                                 }
        End Function

#End Region

#End Region


#Region "Private Methods"

        ''' <summary>
        ''' Gets the dynamic query helper object.
        ''' </summary>
        ''' <value>The dynamic helper for select/sort/filter/count.</value>
        Private ReadOnly Property DynamicQueryHelper() As Common.DynamicQueryHelper
            Get
                ' Created on first use and cached, so every header and count call on this instance
                ' goes through one helper bound to Session.
                If mDynamicQuery Is Nothing Then mDynamicQuery = New Common.DynamicQueryHelper(Session)
                Return mDynamicQuery
            End Get
        End Property

        ''' <summary>
        ''' Gets the Pricing backing object
        ''' </summary>
        ''' <value>The Price backing object.</value>
        Private ReadOnly Property Price() As Price
            Get
                ' Lazily created and reused for the enrichment loop in GetHeadersForOpenWizard, so
                ' it is not rebuilt for each header.
                If mPrice Is Nothing Then mPrice = New Price(Session)

                Return mPrice
            End Get
        End Property

        ''' <summary>
        ''' Adds attributes mapping to price layout to price mapping expression
        ''' </summary>
        ''' <param name="attributeIds">Attribute ids from layout</param>
        ''' <param name="priceMapping">PriceMapping expression</param>
        Private Sub MapAttributesFromLayout(attributeIds As ICollection(Of Decimal), ByRef priceMapping As Expression(Of Func(Of RndvPc, PriceHeaderDTO)))
            ' With an empty id collection the mapping is left as it is, so headers then carry no
            ' Attributes and formatting is skipped later.
            If attributeIds.Count > 0 Then
                Dim lAttributesMapping As Expression(Of Func(Of RndvPc, PriceHeaderDTO)) =
                    Function(aSource) New PriceHeaderDTO() With {
                        .Attributes = aSource.RndvPcAu.Where(Function(lAu) attributeIds.Contains(lAu.AU)).OrderBy(Function(lAu) lAu.VALUE).Select(Function(lAu) New AttributeDTO() With {
                            .ParentId = aSource.PC,
                            .ID = lAu.AU,
                            .ObjectVersion = lAu.AU_VERSION,
                            .Value = lAu.VALUE,
                            .Format = If(lAu.RndvAu Is Nothing, Nothing, lAu.RndvAu.FORMAT),
                            .Description = If(lAu.RndvAu Is Nothing, String.Empty, lAu.RndvAu.DESCRIPTION),
                            .IsProtected = If(lAu.RndvAu Is Nothing, ThreeState.Undefined, lAu.RndvAu.IS_PROTECTED),
                            .IsSingleValued = If(lAu.RndvAu Is Nothing, NullableBool.Undefined, lAu.RndvAu.SINGLE_VALUED),
                            .AllowsNewValues = If(lAu.RndvAu Is Nothing, NullableBool.False, lAu.RndvAu.NEW_VAL_ALLOWED),
                            .IsStoredInDb = If(lAu.RndvAu Is Nothing, "0", lAu.RndvAu.STORE_DB),
                            .ValueListType = If(lAu.RndvAu Is Nothing, ValueListType.None, lAu.RndvAu.VALUE_LIST_TP),
                            .RunMode = If(lAu.RndvAu Is Nothing, "H", lAu.RndvAu.RUN_MODE),
                            .Service = If(lAu.RndvAu Is Nothing, Nothing, lAu.RndvAu.SERVICE),
                            .CfValue = If(lAu.RndvAu Is Nothing, Nothing, lAu.RndvAu.CF_VALUE),
                            .Sequence = lAu.AUSEQ,
                            .ShortDescription = lAu.RndvAu.SHORT_DESC,
                            .CommentRequired = lAu.RndvAu.COMMENT_REQUIRED
                        })
                    }
                ' Hands the original and the attribute mapping to CombineExpressions and writes
                ' the result back through ByRef, so the caller's local now holds the combined
                ' projection.
                priceMapping = CombineExpressions(New Expression(Of Func(Of RndvPc, PriceHeaderDTO))() {priceMapping, lAttributesMapping})
            End If
        End Sub
#End Region

    End Class
End Namespace
