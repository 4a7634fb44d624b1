' Builds lists of parameter definitions (RndvPr rows) for sample types. Some lists follow one
' parameter profile (RndvPp) through its RndvPpPr links; others cover every definition and are
' exposed as OData, in-memory or paged queries. Profiles are looked up by id, version, context and
' five context keys through FindFast, and a missing profile raises a BusinessException. Both
' assignable-definition entry points meet in GetAllMixedParameterDTO. Its lists may start with the
' "/" entry from GetInitialParameterDefinitions. The method-definition and dynamic-query helpers
' are created lazily and share this object's Session.
Imports System.Web.Http.OData.Query
Imports System.Data.Entity
Imports RnD.Model.EF
Imports AutoMapper
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.Model.EF.ExtensionMethods
Imports System.Linq.Dynamic
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.SampleType
Imports RnD.Customizations.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Exceptions
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Configuration

Namespace SampleType
Public Class SampleTypeParameterDefinitions
    Inherits BusinessObject
    Implements ISampleTypeParameterDefinitions

    ''' <summary>
    ''' Shared by all instances; used only to record profile links whose parameter definition cannot
    ''' be resolved.
    ''' </summary>
    Private Shared ReadOnly mLogger As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(SampleTypeParameterDefinitions))
    ''' <summary>
    ''' Null until the MethodDefinition property first creates it; read only through that property.
    ''' </summary>
    Private mMethodDefinition As SampleTypeMethodDefinitions
    ''' <summary>
    ''' Null until the DynamicQueryHelper property first creates it; read only through that
    ''' property.
    ''' </summary>
    Private mDynamicQueryHelper As DynamicQueryHelper


    ''' <summary>
    ''' Friend constructor; the session passed here is also handed to the lazily built helpers.
    ''' </summary>
    Friend Sub New(aSession As Interfaces.ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' Resolves the profile, then turns each RndvPpPr link into a full DTO, in the order the links
    ''' enumerate. A single unresolvable link aborts the whole call with an InconsistencyException,
    ''' whereas GetAllMixedParameterDTO only logs such a link. The full DTO is mapped from an
    ''' intermediate header DTO, not directly from the entity.
    ''' </summary>
    Friend Function GetAll(ByVal aParameterProfileId As Decimal,
                           ByVal aVersion As Decimal,
                           ByVal aContext As Decimal?,
                           ByVal aKey1 As String,
                           ByVal aKey2 As String,
                           ByVal aKey3 As String,
                           ByVal aKey4 As String,
                           ByVal aKey5 As String) As IEnumerable(Of ParameterDefinitionFullDTO) Implements ISampleTypeParameterDefinitions.GetAll

        ' A missing context is passed on as 0, so a null and an explicit 0 find the same profile.
        Dim lUvpp As RndvPp = GetParameterProfile(aParameterProfileId, aVersion, If(aContext.HasValue, aContext.Value, 0), aKey1, aKey2, aKey3, aKey4, aKey5)
        Dim lResult As New List(Of ParameterDefinitionFullDTO)

        For Each lLink As RndvPpPr In lUvpp.RndvPpPr
            ' Passes False as the third argument; GetAllMixedParameterDTO passes True for the same
            ' kind of lookup.
            Dim lUvpr As RndvPr = New NavigableRndvPpPr(Session, lLink, False).RndvPr
            If lUvpr Is Nothing Then
                Throw New InconsistencyException(GetTranslatedException("ParameterDefIDNotFound"))
            End If

            Dim lHeader As New ParameterDefinitionHeaderDTO
            CustomMapper.Map(lUvpr, lHeader)
            Dim lResultDto As ParameterDefinitionFullDTO = AutoMapper.Mapper.Map(Of ParameterDefinitionHeaderDTO, ParameterDefinitionFullDTO)(lHeader)

            lResult.Add(lResultDto)

        Next

        Return lResult
    End Function

    ''' <summary>
    ''' The projection CustomMapper.RndvPr_Dto stays inside the query, so filters, ordering and
    ''' paging from the options are translated to the database. With no options the unfiltered base
    ''' query is returned, and AsNoTracking is applied only on the options branch.
    ''' </summary>
    Friend Function GetHeaders(aOqo As ODataQueryOptions(Of ParameterDefinitionFullDTO)) As IQueryable(Of ParameterDefinitionFullDTO) Implements ISampleTypeParameterDefinitions.GetHeaders
        Dim lResult As IQueryable(Of ParameterDefinitionFullDTO)
        Dim lBaseQuery As IQueryable(Of ParameterDefinitionFullDTO) = Session.Context.RndvPr.Select(CustomMapper.RndvPr_Dto)

        If aOqo Is Nothing Then
            lResult = lBaseQuery
        Else
            lResult = aOqo.ApplyTo(lBaseQuery).AsNoTracking.AsQueryable()
        End If

        Return lResult
    End Function

    ''' <summary>
    ''' Loads every RndvPr with its RndvPrAu links eagerly and materializes them. Links whose
    ''' AU_VERSION is -1 are then pointed at the active RndvAu row for that AU. Because the list is
    ''' already in memory, AsQueryable yields LINQ-to-objects, so later Where clauses run in memory.
    ''' </summary>
    Public Function GetParameterDefinitionHeaderAttribute() As IQueryable(Of ParameterDefinitionFullDTO) Implements ISampleTypeParameterDefinitions.GetParameterDefinitionHeaderAttribute
        Dim lResult = (From lUvpr In Session.Context.RndvPr.Include(Function(x) x.RndvPrAu)
                      Select lUvpr).ToList

        For Each lUvpr In lResult
            For Each lLink In lUvpr.RndvPrAu
                ' Links with any other AU_VERSION keep whatever RndvAu navigation was loaded; only
                ' -1 links are reassigned.
                If lLink.AU_VERSION = -1 Then
                    ' Checks entities already tracked by the context first, so repeated AU values
                    ' avoid a database round trip. SingleOrDefault throws if more than one active
                    ' row with that AU is tracked.
                    Dim lUvau = Session.Context.RndvAu.Local.SingleOrDefault(Function(x) x.AU = lLink.AU AndAlso x.ACTIVE = NullableBool.True)
                    If lUvau Is Nothing Then
                        ' Fallback query when the row is not tracked yet; it also throws on more
                        ' than one active match and yields Nothing when none exists.
                        lUvau = (From lLocalUvau In Session.Context.RndvAu
                                 Where lLocalUvau.AU = lLink.AU AndAlso lLocalUvau.ACTIVE = NullableBool.True).SingleOrDefault
                    End If
                    ' Sets the navigation before mapping so RndvPr_FullDtoCompiled sees the
                    ' resolved active row; it may be Nothing.
                    lLink.RndvAu = lUvau
                End If

            Next
        Next

        Return (From lUvpr In lResult
                Select CustomMapper.RndvPr_FullDtoCompiled(lUvpr)).AsQueryable
    End Function


    ''' <summary>
    ''' Finds the sample's parameter group by sample, group and node, failing with a
    ''' BusinessException when absent. A group whose PG is -6 gets every active definition with
    ''' ConfirmAssign 1. Otherwise the group's own PG, PP_VERSION and context values select the
    ''' profile, and the group is passed on so its CONFIRM_ASSIGN applies.
    ''' </summary>
    Public Function GetAssignableParameterDefinitions(ByVal aSampleId As Decimal, ByVal aParameterGroup As Decimal, ByVal aParameterGroupNode As Decimal) As IEnumerable(Of MixedParameterDTO) Implements ISampleTypeParameterDefinitions.GetAssignableParameterDefinitions
        Dim lUvscpg As RndvScPg = Session.Context.RndvScPg.FindFast(Session.Context, aSampleId, aParameterGroup, aParameterGroupNode)
        If lUvscpg Is Nothing Then
            Throw New BusinessException(GetTranslatedException("NoParameterGroup"))
        End If

        If lUvscpg.PG = -6 Then
            Return GetAllPossibleMixedParameterDefinitions(1)
        Else
            Dim lUvpp As RndvPp = GetParameterProfile(lUvscpg.PG, lUvscpg.PP_VERSION, lUvscpg.CONTEXT, lUvscpg.CONTEXT_KEY1, lUvscpg.CONTEXT_KEY2, lUvscpg.CONTEXT_KEY3, lUvscpg.CONTEXT_KEY4, lUvscpg.CONTEXT_KEY5)
            Return GetAllMixedParameterDTO(lUvpp, lUvscpg)
        End If
    End Function

    ''' <summary>
    ''' aUvscpg may be Nothing (the profile-key overload passes Nothing); lConfirmAssign then keeps
    ''' NullableBool's default value.
    ''' </summary>
    Private Function GetAllMixedParameterDTO(lUvpp As RndvPp, aUvscpg As RndvScPg) As IEnumerable(Of MixedParameterDTO)
        Dim lConfirmAssign As NullableBool
        If aUvscpg IsNot Nothing Then
            lConfirmAssign = aUvscpg.CONFIRM_ASSIGN
        End If

        ' With ALLOW_ANY_PR True, the result is every active definition, and the profile links
        ' only add sequence numbers to it.
        If lUvpp.ALLOW_ANY_PR = NullableBool.True Then
            Dim lResult = GetAllPossibleMixedParameterDefinitions(lConfirmAssign)
            For Each lLink As RndvPpPr In lUvpp.RndvPpPr
                ' Only entries still without a sequence match, so two links for the same PR fill
                ' two entries. For example, links PR 10 with SEQ 1 and PR 10 with SEQ 2 against
                ' two active versions of PR 10 give the first version 1 and the second 2. A link
                ' whose PR is not active leaves the list unchanged.
                Dim lUvpr = lResult.FirstOrDefault(Function(x) x.ParameterDefinition = lLink.PR AndAlso x.ParameterDefinitionSequence Is Nothing)
                If lUvpr IsNot Nothing Then
                    lUvpr.ParameterDefinitionSequence = lLink.SEQ
                End If
            Next

            Return lResult

        Else
            ' Otherwise only the linked definitions are returned, after the optional "/" entry.
            Dim lResult = GetInitialParameterDefinitions()
            For Each lLink As RndvPpPr In lUvpp.RndvPpPr
                Dim lUvpr As RndvPr = Nothing
                ' A positive PR_VERSION uses the link's own RndvPr navigation; zero or negative
                ' versions are resolved through NavigableRndvPpPr instead.
                If lLink.PR_VERSION > 0 Then
                    lUvpr = lLink.RndvPr
                Else
                    lUvpr = New NavigableRndvPpPr(Session, lLink, True).RndvPr
                End If
                ' Unresolved definitions are logged and skipped, so the call still returns the
                ' rest.
                If lUvpr Is Nothing Then
                    mLogger.Error($"Parameter definition with ID '{lLink.PR}' and version '{lLink.PR_VERSION}' was not found!")
                Else
                    Dim lDto As New MixedParameterDTO
                    CustomMapper.Map(lUvpr, lDto)
                    lDto.ConfirmAssign = lConfirmAssign
                    lDto.StatusAllowModify = AllowModify.Modify
                    lDto.ParameterDefinitionSequence = lLink.SEQ

                    lResult.Add(lDto)
                End If
            Next

            ' The "/" entry is sorted together with the others by its Description rather than kept
            ' first.
            Return lResult.OrderBy(Function(x) x.Description)
        End If
    End Function

    ''' <summary>
    ''' Same result as the parameter-group overload, but the profile is named directly by its keys.
    ''' Id -6 returns every active definition with ConfirmAssign 1. Otherwise no group is passed, so
    ''' ConfirmAssign stays at NullableBool's default.
    ''' </summary>
    Public Function GetAssignableParameterDefinitions(
                        ByVal aParameterProfileId As Decimal,
                        ByVal aParameterProfileVersion As Decimal,
                        ByVal aContext As Decimal,
                        ByVal aKey1 As String,
                        ByVal aKey2 As String,
                        ByVal aKey3 As String,
                        ByVal aKey4 As String,
                        ByVal aKey5 As String) As IEnumerable(Of MixedParameterDTO) Implements ISampleTypeParameterDefinitions.GetAssignableParameterDefinitions

        If aParameterProfileId = -6 Then
            Return GetAllPossibleMixedParameterDefinitions(1)
        Else
            ' The keys are read back from this DTO through IHasContextKeys before the lookup, so
            ' whatever its key properties apply reaches FindFast.
            Dim lContext As IHasContextKeys = New ParameterProfileHeaderDTO With {
                                                        .CONTEXT_KEY1 = aKey1,
                                                        .CONTEXT_KEY2 = aKey2,
                                                        .CONTEXT_KEY3 = aKey3,
                                                        .CONTEXT_KEY4 = aKey4,
                                                        .CONTEXT_KEY5 = aKey5
                                                        }
            Dim lUvpp As RndvPp = Session.Context.RndvPp.FindFast(Session.Context, aParameterProfileId, aParameterProfileVersion, aContext, lContext.CONTEXT_KEY1, lContext.CONTEXT_KEY2, lContext.CONTEXT_KEY3, lContext.CONTEXT_KEY4, lContext.CONTEXT_KEY5)

            If lUvpp Is Nothing Then
                Throw New BusinessException(GetTranslatedException("NoParameterProfile"))
            End If

            Return GetAllMixedParameterDTO(lUvpp, Nothing)
        End If

    End Function

    ''' <summary>
    ''' Filters the materialized list in memory; it keeps only entries whose Active equals 1.
    ''' </summary>
    Public Function GetActiveParameterDefinitionHeaderAttribute() As IQueryable(Of ParameterDefinitionFullDTO) Implements ISampleTypeParameterDefinitions.GetActiveParameterDefinitionHeaderAttribute
        Return GetParameterDefinitionHeaderAttribute().Where(Function(p) p.Active = 1)
    End Function

    ''' <summary>
    ''' A null id or one of -1, -2 or -6 returns every active definition as headers. Any other id
    ''' collects every active RndvPp row with that PP, across all versions and contexts, and lists
    ''' the active definitions each of their links points to.
    ''' </summary>
    Friend Function GetHeaders(aParameterProfileId As Decimal?) As IEnumerable(Of ParameterDefinitionHeaderDTO) Implements ISampleTypeParameterDefinitions.GetHeaders
        If Not aParameterProfileId.HasValue OrElse aParameterProfileId = -1 OrElse aParameterProfileId = -2 OrElse aParameterProfileId = -6 Then
            Return GetAllPossibleParameterDefinitions()
        End If

        Dim lUvpp As List(Of RndvPp) = (From lPp In Session.Context.RndvPp
                                        Where lPp.PP = aParameterProfileId AndAlso lPp.ACTIVE = NullableBool.True
                                        Select lPp).ToList

        Dim lResult = New List(Of ParameterDefinitionHeaderDTO)

        For Each lUvpp1 As RndvPp In lUvpp
            For Each lLink As RndvPpPr In lUvpp1.RndvPpPr
                ' Runs one query per link, and duplicates are kept. For example, two active
                ' profile rows that both link PR 5, with one active version of PR 5, put PR 5 in
                ' the result twice.
                Dim lUvpr As List(Of ParameterDefinitionHeaderDTO) = (From lPr In Session.Context.RndvPr
                                                                      Where lPr.PR = lLink.PR AndAlso lPr.ACTIVE = NullableBool.True
                                                                      Select New ParameterDefinitionHeaderDTO With {.Description = lPr.DESCRIPTION,
                                                                                                                    .ShortDescription = lPr.SHORT_DESC,
                                                                                                                    .Active = lPr.ACTIVE,
                                                                                                                    .ID = lPr.PR,
                                                                                                                    .ObjectVersion = lPr.VERSION}).ToList

                lResult.AddRange(lUvpr)
            Next
        Next

        Return lResult
    End Function

    ''' <summary>
    ''' Projects active definitions inside the database query, so only the five mapped fields are
    ''' read.
    ''' </summary>
    Private Function GetAllPossibleParameterDefinitions(Optional aWithChildren As Boolean = False) As IEnumerable(Of ParameterDefinitionFullDTO)
        Dim lResult = (From lUvpr In Session.Context.RndvPr
                      Where lUvpr.ACTIVE = NullableBool.True
                      Select New ParameterDefinitionFullDTO With {.Description = lUvpr.DESCRIPTION,
                                                                  .ShortDescription = lUvpr.SHORT_DESC,
                                                                  .Active = lUvpr.ACTIVE,
                                                                  .ID = lUvpr.PR,
                                                                  .ObjectVersion = lUvpr.VERSION}).ToList

        Return lResult
    End Function

    ''' <summary>
    ''' Starts from the optional "/" entry and appends every active definition with the given
    ''' ConfirmAssign. The query orders by description, and the final OrderBy re-sorts the whole
    ''' list so the "/" entry falls into description order too.
    ''' </summary>
    Private Function GetAllPossibleMixedParameterDefinitions(ByVal aConfirmAssign As NullableBool, Optional aWithChildren As Boolean = False) As IEnumerable(Of MixedParameterDTO)
        Dim lResult = GetInitialParameterDefinitions()
        lResult.AddRange((From lUvpr In Session.Context.RndvPr
                          Where lUvpr.ACTIVE = NullableBool.True
                          Order By lUvpr.DESCRIPTION
                          Select New MixedParameterDTO With {.Description = lUvpr.DESCRIPTION,
                                                             .ShortDescription = lUvpr.SHORT_DESC,
                                                             .ParameterDefinition = lUvpr.PR,
                                                             .ParameterDefinitionVersion = lUvpr.VERSION,
                                                             .ConfirmAssign = aConfirmAssign,
                                                             .StatusAllowModify = AllowModify.Modify}).ToList)

        ' When children are requested, method definitions are fetched once per entry, including
        ' the "/" entry with id -6 and version 0.
        If aWithChildren Then
            For Each lPr As MixedParameterDTO In lResult
                Dim lMethods = MethodDefinition.GetAll(lPr.ParameterDefinition, lPr.ParameterDefinitionVersion)
                Dim lItem As List(Of MixedMethodDTO) = New List(Of MixedMethodDTO)
                For Each lMethod In lMethods
                    Dim lMethodDto As New MixedMethodDTO
                    CustomMapper.Map(lMethod, lMethodDto)
                    lItem.Add(lMethodDto)
                Next
                lPr.Methods = lItem
            Next
        End If

        Return lResult.OrderBy(Function(x) x.Description)
    End Function

    ''' <summary>
    ''' Returns a fresh list on every call, because callers append to it. The list is empty when
    ''' ConfigurationSlashTypes.IsEnabled is false.
    ''' </summary>
    Private Function GetInitialParameterDefinitions() As List(Of MixedParameterDTO)
        Dim lItems As New List(Of MixedParameterDTO)
        If Not ConfigurationSlashTypes.IsEnabled Then
            Return lItems
        End If

        Dim lItem = New MixedParameterDTO With {.ParameterDefinition = -6,
                                   .ParameterDefinitionVersion = 0,
                                   .ConfirmAssign = 1,
                                   .StatusAllowModify = AllowModify.Modify,
                                   .Description = "/"}
        lItems.Add(lItem)
        Return lItems
    End Function

    ''' <summary>
    ''' Shared profile lookup for GetAll and the parameter-group overload. Throws a
    ''' BusinessException instead of returning Nothing, so callers can use the result directly.
    ''' </summary>
    Private Function GetParameterProfile(aParameterProfileId As Decimal, aVersion As Decimal, aContext As Decimal, aKey1 As String, aKey2 As String, aKey3 As String, aKey4 As String, aKey5 As String) As RndvPp
        Dim lContext As ParameterProfileHeaderDTO = New ParameterProfileHeaderDTO With {.ObjectId = aParameterProfileId,
                                                                              .ObjectVersion = aVersion,
                                                                              .Context = aContext,
                                                                              .CONTEXT_KEY1 = aKey1,
                                                                              .CONTEXT_KEY2 = aKey2,
                                                                              .CONTEXT_KEY3 = aKey3,
                                                                              .CONTEXT_KEY4 = aKey4,
                                                                              .CONTEXT_KEY5 = aKey5}

        ' ObjectVersion.Value cannot fail here because it was just set from the non-nullable
        ' aVersion.
        Dim lUvpp As RndvPp = Session.Context.RndvPp.FindFast(Session.Context, lContext.ObjectId, lContext.ObjectVersion.Value, lContext.Context, lContext.CONTEXT_KEY1, lContext.CONTEXT_KEY2, lContext.CONTEXT_KEY3, lContext.CONTEXT_KEY4, lContext.CONTEXT_KEY5)
        If lUvpp Is Nothing Then
            Throw New BusinessException(GetTranslatedException("NoParameterProfile"))
        End If
        Return lUvpp
    End Function


    ''' <summary>
    ''' Delegates filtering, ordering and skip/take to DynamicQueryHelper over RndvPr, projecting
    ''' with CustomMapper.RndvPr_FullDto; the last two arguments are passed as Nothing.
    ''' </summary>
    Friend Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer, Optional aScannedElements As Decimal() = Nothing) As ODataWrapper(Of ParameterDefinitionFullDTO) Implements ISampleTypeParameterDefinitions.GetHeaders
        Return DynamicQueryHelper.GetTemplateHeaders(Of RndvPr, ParameterDefinitionFullDTO)(aTaskFilters, CustomMapper.RndvPr_FullDto, aOrderBy, aSkip, aTake, Nothing, Nothing)
    End Function


    ''' <summary>
    ''' Created on first access with this object's session and reused for later calls on the same
    ''' instance.
    ''' </summary>
    Private ReadOnly Property MethodDefinition As SampleTypeMethodDefinitions
        Get
            If mMethodDefinition Is Nothing Then
                mMethodDefinition = New SampleTypeMethodDefinitions(Session)
            End If

            Return mMethodDefinition
        End Get
    End Property

    ''' <summary>
    ''' Created on first access with this object's session and reused by every later paged
    ''' GetHeaders call on this instance.
    ''' </summary>
    Private ReadOnly Property DynamicQueryHelper As DynamicQueryHelper
        Get
            If mDynamicQueryHelper Is Nothing Then
                mDynamicQueryHelper = New DynamicQueryHelper(Session)
            End If
            Return mDynamicQueryHelper
        End Get
    End Property

End Class
End Namespace
