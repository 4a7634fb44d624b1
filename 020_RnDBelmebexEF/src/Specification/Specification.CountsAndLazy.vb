' Part of the Specification business object that counts specification records, builds a lazily
' filled full specification and finds a specification for a BOM item. Both count methods call
' DynamicQueryHelper.GetCount with the RndvSp-to-header assembler, and they differ only in the
' element filter they pass. GetLazy starts from the header, maps it to the full DTO, leaves the
' heavy collections empty, and then fills material, plants and approval flags from the session
' context.
Imports AutoMapper
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports System.Linq.Expressions
Imports System.Web.Http.OData
Imports System.Web.Http.OData.Query
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Belmebex
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications

Namespace Specification

Partial Public Class Specification
    Inherits BusinessLayer.EF.Base.BusinessObject
    Implements ISpecification


#Region "GetQueryableWithoutCount"
    ''' <summary>
    ''' Rebuilds the OData options from the request URI with "inlinecount=allpages" replaced by
    ''' "inlinecount=none", so ApplyTo applies filtering, ordering and paging without computing an
    ''' inline total. The result is an untyped IQueryable.
    ''' </summary>
    Private Function GetQueryableWithoutCount(aQueryOptions As ODataQueryOptions(Of SpecificationDescribedKeysDTO), aQueryable As IQueryable(Of SpecificationDescribedKeysDTO)) As IQueryable
        Dim strongTypeQueryable As IQueryable
        Dim lQueryString As String = aQueryOptions.Request.RequestUri.AbsoluteUri.ToString.Replace("inlinecount=allpages", "inlinecount=none")
        ' The rewritten URI is sent as a new GET request message, and the original query context
        ' is reused for it.
        Dim odataQueryOptionsWithoutCount = New ODataQueryOptions(aQueryOptions.Context, New Net.Http.HttpRequestMessage(Net.Http.HttpMethod.Get, lQueryString))
        strongTypeQueryable = odataQueryOptionsWithoutCount.ApplyTo(aQueryable)
        Return strongTypeQueryable
    End Function
#End Region

    ''' <summary>
    ''' Get actual record counter of specification consider the security access right
    ''' <example>Use this function while fetching record and total count. 
    ''' Call this function after calling of DynamicQueryHelper.ApplyODataOptionSpecStatusFilter() to get answer consider the filter.</example>
    ''' </summary>
    <TxScope>
    Public Function GetCount(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aScannedElements() As Decimal, Optional ByVal aFilterExpression As String = Nothing, Optional ByVal aWorkspaceId As Decimal? = Nothing) As Integer Implements ISpecification.GetCount
        '-- Apply Scanning filter
        Dim spElementExpression As Expression(Of Func(Of RndvSp, Boolean)) = Nothing
        ' This delegate lets GetScanningExpression turn each scanned id into an RndvSp predicate.
        Dim spFindElement As DynamicQueryHelper.FindSingleElementById(Of RndvSp, Decimal) = AddressOf FindSingleElementByIdImplementation
        ' When no scanned ids are given, spElementExpression stays Nothing and is passed on as
        ' Nothing.
        If aScannedElements IsNot Nothing Then spElementExpression = DynamicQueryHelper.GetScanningExpression(aScannedElements, spFindElement)
        '-- Step 1 get count
        Return DynamicQueryHelper.GetCount(Of RndvSp, SpecificationHeaderDTO)(aTaskFilters, SpecificationAssembler.RndvSp_HeaderDto, aOrderBy, spElementExpression, aFilterExpression, aWorkspaceId)
    End Function

    ''' <summary>
    ''' Counts the same way as GetCount, but passes RndvSp_ToApprove as the element filter instead
    ''' of a scanning expression.
    ''' </summary>
    Public Function GetApprovalCount(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aScannedElements() As Decimal, Optional ByVal aFilterExpression As String = Nothing, Optional ByVal aWorkspaceId As Decimal? = Nothing) As Integer Implements ISpecification.GetApprovalCount
        Dim spFindElement As DynamicQueryHelper.FindSingleElementById(Of RndvSp, Decimal) = AddressOf FindSingleElementByIdImplementation
        Return DynamicQueryHelper.GetCount(Of RndvSp, SpecificationHeaderDTO)(aTaskFilters, SpecificationAssembler.RndvSp_HeaderDto, aOrderBy, RndvSp_ToApprove, aFilterExpression, aWorkspaceId)
    End Function

#Region "GetLazy"
    Public Function GetLazy(ByVal aId As Decimal, ByVal aVersion As Decimal) As SpecificationFullDTO Implements ISpecification.GetLazy
        Dim iSpec As SpecificationHeaderDTO = GetHeader(aId, aVersion)
        ' If GetHeader returns Nothing, AutoMapper maps it to Nothing, and the guard below then
        ' skips all enrichment.
        Dim iResultSpec As SpecificationFullDTO = Mapper.Map(Of SpecificationHeaderDTO, SpecificationFullDTO)(iSpec)
        If iResultSpec IsNot Nothing Then
            ' When PreActiveStatus is true, SetPEDLimits is called below to fill the limits.
            iResultSpec.PreActiveStatus = IsPreActiveStatus(iResultSpec.LifeCycle, iResultSpec.LifeCycleVersion, iResultSpec.Status)
            iResultSpec.Attributes = New List(Of AttributeDTO)      'Skipping attributes, will be loaded as default values at UI
            iResultSpec.InfoCards = New List(Of InfoCardFullDTO)    'Skipping info-cards, will be loaded on demand
            iResultSpec.AccessRights = New List(Of AccessRightDTO)  'Skipping access-rights, will be loaded on demand
            If iResultSpec.PreActiveStatus Then
                SetPEDLimits(iResultSpec)
            End If

            'Set material
            Dim iRndSpCtx As RndvSpContext = Session.Context.RndvSpContext.Where(Function(spcontext) spcontext.SP = aId AndAlso spcontext.SP_VERSION = aVersion AndAlso spcontext.CONTEXT = iSpec.Context).FirstOrDefault()
            If iRndSpCtx Is Nothing Then Throw New BusinessException(GetTranslatedException("SpecificationContext"))
            ' The material header and its plants both come from the matched context row.
            iResultSpec.Material = Material.GetHeader(iRndSpCtx.MA)
            iResultSpec.Plants = Material.GetMaterialPlants(iRndSpCtx.RndvMaterial, True)
            'Set lazy entities
            iResultSpec.IsPendingApproval = Session.Context.RndvSpApproval.Count(Function(x) x.SP = aId AndAlso x.SP_VERSION = aVersion AndAlso x.SS = iSpec.Status.Value) > 0
            ' CanEditApproval is computed only for AllowModify.Indirect and is False otherwise.
            iResultSpec.CanEditApproval = If(iSpec.AllowModify = AllowModify.Indirect, GetCustomCanEditApproval(aId, aVersion), False)
        End If
        Return iResultSpec
    End Function


#End Region

#Region "GetSpecFromBomItem"
    Public Function GetSpecFromBomItem(aId As Decimal) As SpecificationHeaderDTO Implements ISpecification.GetSpecFromBomItem

        ' The active version of the specification is preferred.
        Dim iSpecEntity As RndvSp = Session.Context.RndvSp.Where(Function(s) s.SP.Equals(aId) AndAlso s.ACTIVE = NullableBool.True).FirstOrDefault()
        If iSpecEntity Is Nothing Then
            ' If no version is active, the highest SP_VERSION is used; with no rows for aId at
            ' all, Max over the empty set throws.
            Dim iLastVersion As Decimal = Session.Context.RndvSp.Where(Function(sp) sp.SP = aId).Max(Function(spec) spec.SP_VERSION)
            ' The fallback entity is loaded by id and the highest version found above.
            iSpecEntity = Session.Context.RndvSp.FindFast(Session.Context, aId, iLastVersion)
        End If
        Return GetHeader(iSpecEntity)

    End Function

#End Region

End Class
End Namespace
