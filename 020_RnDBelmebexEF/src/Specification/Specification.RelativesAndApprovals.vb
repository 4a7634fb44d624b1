' Serves queries on how specifications relate to requests and to other specifications, and on
' their approval state. GetChildSpecifications builds a projection from layout fields and loads a
' request's regular child specs. It then appends phantom specs, enriches each DTO according to the
' requested layout columns and sorts the result. The parent lookups return deferred database
' queries. The approval methods pass the shared Session to DynamicQueryHelper or
' SpecificationApprover.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Approver
Imports RnD.BusinessLayer.EF.Layout
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Model.EF
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF

Namespace Specification
Partial Public Class Specification
    Inherits BusinessObject
    Implements ISpecification

#Region "Members"
#End Region

#Region "Public"

    Public Function GetChildSpecifications(aRequestId As Decimal?, aLayoutFields As List(Of String)) As IQueryable(Of SpecificationFullDTO) Implements ISpecification.GetChildSpecifications
        ' The Map calls below receive this projection before it is used in the queries, so the
        ' layout-specific mapping has to run first.
        Dim rndvSpDto As Expression(Of Func(Of RndvSp, SpecificationFullDTO)) = SpecificationAssembler.RndvSp_FullDto

        ' Splits the requested layout fields into attribute ids and info-field ids for the two
        ' mappings that follow.
        Dim mappingResult = LayoutHelpers.AdditionalMappingFields(aLayoutFields)

        MapAttributesFromLayout(mappingResult.AttributeIds, rndvSpDto)
        MapInfoFieldsFromLayout(mappingResult.InfoFieldIds, rndvSpDto)
        MapPlantsFromLayout(rndvSpDto)

        ' Links with SP_VERSION -1 are phantom links handled below. The links are materialised
        ' first, so the navigation to RndvSp and the projection run in memory. A Nothing
        ' aRequestId throws here.
        Dim specifications = Session.Context.RndvRqSp _
                                    .Where(Function(x) x.RQ = aRequestId.Value AndAlso x.SP_VERSION <> -1) _
                                    .ToList().Select(Function(aX) aX.RndvSp).AsQueryable().Select(rndvSpDto).ToList()

        'Add phantom child Specs
        For Each child In Session.Context.RndvRqSp.Where(Function(x) x.RQ = aRequestId.Value AndAlso x.SP_VERSION = -1).ToList()
            ' Each phantom link is resolved to a concrete spec id and version; links that resolve
            ' to Nothing are skipped.
            Dim phantomHeader = ResolvePhantomSpec(child.RQ, child.SP)
            If phantomHeader IsNot Nothing Then
                ' This projection runs in the database; if no spec matches that id and version,
                ' nothing is added.
                Dim phantomSpec = Session.Context.RndvSp.Where(Function(x) x.SP = phantomHeader.ID AndAlso x.SP_VERSION = phantomHeader.Version).Select(rndvSpDto).FirstOrDefault()
                If phantomSpec IsNot Nothing Then
                    ' Marks the DTO so callers can tell phantom specs from regular children in the
                    ' merged list.
                    phantomSpec.IsPhantom = True
                    specifications.Add(phantomSpec)
                End If
            End If
        Next

        'load special fields


        Dim lIsCreatorUserNameNeeded = LayoutHelpers.IsCreatorUserNameRequired(aLayoutFields)
        ' One loader is created and reused for every spec in the loop.
        Dim creatorLoader As New UserNameLoader(Session)

        ' The pre-active and PED work below runs only when the layout asks for the EFFECTIVE_FROM
        ' column.
        Dim lIsEffectiveFromNeeded = LayoutHelpers.ContainsProperty(aLayoutFields, EFFECTIVE_FROM, LayoutColumnType.LayoutColumn)

        For Each spec In specifications

            If spec.InfoFields IsNot Nothing Then
                ' Fills the value lists of the info fields attached by the layout mapping.
                SpecificationInfoCards.FillValueList(spec.InfoFields.ToList())
            End If

            If spec.Attributes IsNot Nothing Then
                ' The attribute list is replaced by its formatted version.
                spec.Attributes = SpecificationAttributes.FormatAttributeValues(spec.Attributes.ToList())
            End If

            If lIsCreatorUserNameNeeded Then
                creatorLoader.Load(spec)
            End If

            If lIsEffectiveFromNeeded Then
                ' When the column is not requested, PreActiveStatus keeps its default value.
                spec.PreActiveStatus = IsPreActiveStatus(spec.LifeCycle, spec.LifeCycleVersion, spec.Status)

                If spec.PreActiveStatus Then
                    ' PED limits are set only for pre-active specs.
                    SetPEDLimits(spec)
                End If
            End If

        Next

        ' The sort runs in memory after phantom specs are merged, so regular and phantom specs are
        ' interleaved by Description. Further operators on the result also run in memory.
        Return specifications.OrderBy(Function(x) x.Description).AsQueryable()
    End Function

    ''' <summary>
    ''' Get parent specifications of specific spec
    ''' </summary>
    ''' <param name="aSpecId">Child Specification Id</param>
    ''' <param name="aVersion">Child Specification Version</param>
    ''' <returns>List of specs</returns>
    Public Function GetParentSpecifications(aSpecId As Decimal, aVersion As Decimal) As IQueryable(Of SpecificationFullDTO) Implements ISpecification.GetParentSpecifications
        ' Collects distinct parent specifications of any link whose CHILD_SP matches the id.
        Dim parentSpecs = (
                                From spsp In Session.Context.RndvSpSp
                                Where spsp.CHILD_SP = aSpecId
                                Select spsp.Specification
                            ).Distinct()

        ' Drops links whose Specification navigation is empty; the projection stays deferred until
        ' the caller enumerates.
        Return (From sp In parentSpecs
                Where (sp IsNot Nothing)
                Select sp).Select(SpecificationAssembler.RndvSp_FullDto)
    End Function

    ''' <summary>
    ''' Get parent requests of specific spec
    ''' </summary>
    ''' <param name="aSpecId">Child Specification Id</param>
    ''' <param name="aVersion">Child Specification Version</param>
    ''' <returns>List of requests</returns>
    Public Function GetParentRequests(aSpecId As Decimal, aVersion As Decimal) As IQueryable(Of RequestFullDTO) Implements ISpecification.GetParentRequests
        ' Collects distinct requests linked to the spec id through RndvRqSp.
        Dim parentRequests = (
                                From rqsp In Session.Context.RndvRqSp
                                Where rqsp.SP = aSpecId
                                Select rqsp.RndvRq
                            ).Distinct()
        ' Requests that do not resolve are filtered out before mapping; the query remains
        ' deferred.
        Return (From sp In parentRequests
                Where (sp IsNot Nothing)
                Select sp).Select(CustomMapper.RndvRq_FullDto)
    End Function

    Public Function GetSpecificationsToApprove(
                aTaskFilters As List(Of TaskFilterDTO),
                aOrderBy As String,
                aSkip As Integer,
                aTake As Integer,
                Optional aFilterExpression As String = Nothing,
                Optional aWorkspaceId As Decimal? = Nothing
            ) As ODataWrapper(Of SpecificationHeaderDTO) Implements ISpecification.GetSpecificationsToApprove

        ' Filtering, ordering, paging and workspace scoping are delegated, with RndvSp_ToApprove
        ' restricting rows to specs awaiting approval.
        Return DynamicQueryHelper.GetHeaders(
                    Of RndvSp, SpecificationHeaderDTO
                )(aTaskFilters, SpecificationAssembler.RndvSp_HeaderDto, aOrderBy, aSkip, aTake, RndvSp_ToApprove, False, aFilterExpression, aWorkspaceId)
    End Function

    Public Function GetUsersThatApprovedSpec(aId As Decimal, aVersion As Decimal) As IQueryable(Of UserStatusApproval) Implements ISpecification.GetUsersThatApprovedSpec
        ' Wraps the approver's in-memory result as an IQueryable to satisfy the interface.
        Return (From user In SpecificationApprover.GetUsersThatApproved(Session, aId, aVersion)).AsQueryable()
    End Function

    Public Function GetSpecificationPendingApprovals(aId As Decimal, aVersion As Decimal) As ApprovalInfo Implements ISpecification.GetSpecificationPendingApprovals
        ' The pending approval info comes directly from SpecificationApprover, using this object's
        ' Session.
        Return SpecificationApprover.GetPendingApprovals(Session, aId, aVersion)
    End Function

#End Region

End Class

End Namespace
