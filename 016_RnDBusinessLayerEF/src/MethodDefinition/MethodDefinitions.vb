' Answers method-definition questions from the entity context: header and cell listings for
' layouts and OData queries, and which active methods suit a set of samples. GetFilteredHeaders
' walks each sample's chain from sample to packages (PP) to PRs to methods through the link
' tables. It asks VerifySample, VerifyPps and VerifyPrs in that order, and the first allow-any
' flag set to true ends the call with every active method. Otherwise the per-sample method ID
' queries are intersected and handed to GetCommonMethodsForWells. Every member reads through the
' shared Session.Context, and none of them writes to the database.
Imports System.Data.Entity
Imports System.Web.Http.OData.Query
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace MethodDefinition

    ''' <summary>
    ''' Instances are created only through the Friend constructor, so callers outside the assembly
    ''' reach it through IMethodDefinitions.
    ''' </summary>
    Public Class MethodDefinitions
        Inherits BusinessObject
        Implements IMethodDefinitions

#Region " Get "

        Friend Sub New(aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' The cells of the active method definitions, once per cell name and type, one column each
        ''' in the layouts that show method cells.
        ''' </summary>
        Friend Function GetHeadersForLayout() As IQueryable(Of MethodCellHeaderDTO) Implements IMethodDefinitions.GetHeadersForLayout
            ' This is only a deferred query, and it is composed into the join below, so the active
            ' filter runs in the database.
            Dim lActiveMethods = Session.Context.RndvMt.Where(Function(x) x.ACTIVE = NullableBool.True)
            ' Matching on both MT and VERSION keeps cells of inactive versions of an otherwise
            ' active method out. Distinct over name and type yields one header when several
            ' methods share a cell.
            Dim lCells = (From lCell In Session.Context.RndvMtCell
                          Join lMethod In lActiveMethods On lCell.MT Equals lMethod.MT And lCell.VERSION Equals lMethod.VERSION
                          Select lCell.CELL_SHORT_DESC, lCell.CELL_TP).Distinct().ToList()
            ' The rows are already materialised, so AsQueryable wraps an in-memory list and any
            ' further query operators run in memory.
            Return lCells.Select(Function(x) New MethodCellHeaderDTO With {.Cell = x.CELL_SHORT_DESC, .CellType = x.CELL_TP}).AsQueryable()
        End Function

        Friend Function GetAllHeaders(aOqo As ODataQueryOptions(Of MethodDefinitionFullDTO)) As IQueryable(Of MethodDefinitionFullDTO) Implements IMethodDefinitions.GetAllHeaders

            ' The projection stays a database query, so OData options applied later are translated
            ' into SQL.
            Dim result = Session.Context.RndvMt.Select(Common.CustomMapper.RndvMt_FullDto)

            ' Without OData options, the caller gets the unfiltered, tracked projection.
            If aOqo Is Nothing Then
                Return result
            End If

            ' ApplyTo adds the request's filter, ordering and paging to the query, and
            ' AsNoTracking stops the context from tracking the returned rows.
            Return aOqo.ApplyTo(result).AsNoTracking.AsQueryable

        End Function

        Friend Function GetActiveHeaders(aOqo As ODataQueryOptions(Of MethodDefinitionFullDTO)) As IQueryable(Of MethodDefinitionFullDTO) Implements IMethodDefinitions.GetActiveHeaders

            ' Only active methods are returned, pre-sorted by SHORT_DESC, and OData ordering, if
            ' any, is applied on top.
            Dim result = Session.Context.RndvMt.Where(Function(x) x.ACTIVE = NullableBool.True).OrderBy(Function(x) x.SHORT_DESC).Select(Common.CustomMapper.RndvMt_FullDto)

            If aOqo Is Nothing Then
                Return result
            End If

            Return aOqo.ApplyTo(result).AsNoTracking.AsQueryable

        End Function

        ''' <summary>
        ''' Example: sample A reaches methods {1,2,3} and sample B reaches {2,3,4}, so the result is
        ''' methods 2 and 3. An empty list skips the loop, leaves the ID query Nothing, and yields
        ''' all active methods. A Nothing entry returns an empty list at once.
        ''' </summary>
        Friend Function GetFilteredHeaders(aSamples As List(Of Decimal?)) As List(Of MethodDefinitionFullDTO) Implements IMethodDefinitions.GetFilteredHeaders

            ' Get new filtered methods
            Dim lNewFilteredMethodIds As IQueryable(Of Decimal)
            ' The counter is used only to tell the first sample, which seeds the intersection,
            ' from the later ones.
            Dim lCounter = 0D
            Dim lOutput As New List(Of MethodDefinitionFullDTO)

            ' The allow-any checks below return for the whole call, so one permissive sample
            ' overrides the restrictions of all the others.
            For Each lSample In aSamples

                ' Verify if Sample has any Pp allow any
                Dim lSamplesWithAllowAny = Me.VerifySample(lSample)
                ' A non-Nothing result is either all active methods (ALLOW_ANY_PP) or an empty
                ' list (sample without value), and both end the call.
                If lSamplesWithAllowAny Is Nothing = False Then
                    Return lSamplesWithAllowAny
                End If

                ' Verify first Method Package which should have Allow any
                Dim lActivePpIds As IQueryable(Of Decimal)
                ' VerifyPps must follow VerifySample, because it reads aSample.Value and
                ' VerifySample has already returned for a sample without a value. It also fills
                ' lActivePpIds for the PR level.
                Dim lPpsWithAllowAny = Me.VerifyPps(lSample, lActivePpIds)
                If lPpsWithAllowAny Is Nothing = False Then
                    Return lPpsWithAllowAny
                End If

                ' Verify next level which is Prs with allow any
                Dim lActivePrIds As IQueryable(Of Decimal)
                ' This is fed by the PP IDs that VerifyPps set through ByRef, and it sets
                ' lActivePrIds for the method lookup below.
                Dim lPrsWithAllowAny = Me.VerifyPrs(lActivePpIds, lActivePrIds)
                If lPrsWithAllowAny Is Nothing = False Then
                    Return lPrsWithAllowAny
                End If

                ' Select related methods of both lists
                Dim lCurrentSampleMtIds = From x In Session.Context.RndvPrMt
                                          Where lActivePrIds.Contains(x.PR)
                                          Select x.MT
                ' The PR-to-method links are limited to methods whose MT has an active row.
                ' Everything is still deferred, so nothing is fetched per sample here.
                Dim lCurrentSampleFullMtIds = From x In Session.Context.RndvMt
                                              Where lCurrentSampleMtIds.Contains(x.MT) _
                                              AndAlso x.ACTIVE = NullableBool.True
                                              Select x.MT

                ' Intersact all methods of all samples
                If lCounter = 0 Then
                    ' Each iteration only composes the query. The combined Intersect runs when
                    ' GetCommonMethodsForWells enumerates it.
                    lNewFilteredMethodIds = lCurrentSampleFullMtIds
                Else
                    lNewFilteredMethodIds = lNewFilteredMethodIds.Intersect(lCurrentSampleFullMtIds)
                End If
                lCounter += 1
            Next

            ' Select and return new methoddefinitions
            Return GetCommonMethodsForWells(lNewFilteredMethodIds)

        End Function

#Region " Get Method Heder Attribute "
        ''' <summary>
        ''' Get All Methods Definitions
        ''' </summary>
        ''' <returns></returns>
        Friend Function GetMethodDefinitionHeaderAttribute() As IQueryable(Of MethodDefinitionFullDTO) Implements IMethodDefinitions.GetMethodDefinitionHeaderAttribute

            ' The Include loads each method's RndvMtAu collection in the same query. ToList is
            ' needed because the loop below changes the loaded entities in memory before mapping.
            Dim lResult = Session.Context.RndvMt.Include(String.Format("{0}", Utils.GetPropertyName(Of RndvMt, ICollection(Of RndvMtAu))(Function(x) x.RndvMtAu))).Select(Function(lUvmt) lUvmt).ToList

            For Each lMt In lResult
                For Each lMtAu In lMt.RndvMtAu

                    ' Only links whose AU_VERSION is -1 are re-pointed, to the active RndvAu row
                    ' with the same AU. Other links keep the navigation that was loaded.
                    If lMtAu.AU_VERSION = -1 Then
                        ' The context's Local cache is searched first so that AUs already loaded
                        ' cost no extra query. SingleOrDefault throws if more than one active row
                        ' shares the AU.
                        Dim lLocalAtAu = Session.Context.RndvAu.Local.SingleOrDefault(Function(x) x.AU = lMtAu.AU AndAlso x.ACTIVE = NullableBool.True)
                        If lLocalAtAu Is Nothing Then
                            ' The database is queried only on a cache miss. The row it returns is
                            ' then tracked, so later links to the same AU find it in Local.
                            lLocalAtAu = Session.Context.RndvAu.SingleOrDefault(Function(x) x.AU = lMtAu.AU AndAlso x.ACTIVE = NullableBool.True)
                        End If
                        lMtAu.RndvAu = lLocalAtAu
                    End If
                Next
            Next

            ' The compiled mapper runs over the in-memory list, so the re-pointed RndvAu values
            ' are what get mapped.
            Return lResult.Select(Common.CustomMapper.RndvMt_FullDtoCompiled).AsQueryable

        End Function
#End Region

        ''' <summary>
        ''' Get Method Definitions containing still cells and plate cells
        ''' </summary>
        ''' <remarks></remarks>
        Friend Function GetMethodCells(aMethodId As Decimal, aVersion As Decimal) As List(Of MethodCellInformationDTO) Implements IMethodDefinitions.GetMethodCells

            ' The plate cell types become an IN filter on CELL_TP, so other cell types are left
            ' out.
            Dim lCellTypesForPlate = Me.GetConfigurableCellTypesForPlate
            ' Only cells of the exact method and version are listed, with ID, title and sequence.
            ' The list is not ordered by Sequence.
            Return (From cell In Session.Context.RndvMtCell
                    Where cell.MT = aMethodId _
                    AndAlso cell.VERSION = aVersion _
                    AndAlso lCellTypesForPlate.Contains(cell.CELL_TP)
                    Select New MethodCellInformationDTO With {
                        .ShortDescription = cell.CELL_SHORT_DESC,
                        .ID = cell.CELL,
                        .DisplayTitle = cell.DSP_TITLE,
                        .Sequence = cell.SEQ}).ToList

        End Function

        ''' <summary>
        ''' This overload ignores methods, versions and cell types and lists each distinct cell
        ''' short description once, with only ShortDescription filled.
        ''' </summary>
        Friend Function GetMethodCells() As List(Of MethodCellInformationDTO) Implements IMethodDefinitions.GetMethodCells

            ' Distinct runs in the database, and the DTO projection then wraps each name.
            Return (From cell In Session.Context.RndvMtCell
                    Select cell.CELL_SHORT_DESC Distinct).
              Select(Function(shortDesc) New MethodCellInformationDTO With {
                  .ShortDescription = shortDesc}).ToList

        End Function

        ''' <summary>
        ''' This returns the same distinct names as the overload above, as bare strings.
        ''' </summary>
        Friend Function GetMethodCellsShortDesc() As List(Of String) Implements IMethodDefinitions.GetMethodCellsShortDesc

            Return (From cell In Session.Context.RndvMtCell
                      Select cell.CELL_SHORT_DESC Distinct).
               ToList

        End Function

        ''' <summary>
        ''' Nothing means no filter was built (no samples), while an empty intersection gives an
        ''' empty list.
        ''' </summary>
        Private Function GetCommonMethodsForWells(aMethods As IQueryable(Of Decimal)) As List(Of MethodDefinitionFullDTO)

            Dim lResult As New List(Of MethodDefinitionFullDTO)
            ' Enumerating aMethods runs the intersected ID query once, then one query per ID
            ' follows.
            If aMethods Is Nothing = False Then
                For Each lCurMethod In aMethods
                    ' Re-checking ACTIVE and taking FirstOrDefault means a missing or inactive
                    ' method yields Nothing and is skipped.
                    Dim lResultItem = (From x In Session.Context.RndvMt
                            Where x.MT = lCurMethod _
                            And x.ACTIVE = NullableBool.True
                            Select x).Select(Common.CustomMapper.RndvMt_FullDtoCompiled).FirstOrDefault
                    If lResultItem Is Nothing = False Then
                        lResult.Add(lResultItem)
                    End If
                Next
            Else
                'In case of no samples passed the method gives back all activated methods
                lResult = GetActiveMethodDefinitions()
            End If

            Return lResult

        End Function

        ''' <summary>
        ''' The full active list is the shared fallback for every allow-any case and for a call with
        ''' no samples.
        ''' </summary>
        Private Function GetActiveMethodDefinitions() As List(Of MethodDefinitionFullDTO)

            Dim lAllMethods = New List(Of MethodDefinitionFullDTO)

            ' The database sort by SHORT_DESC is followed by Nothing mappings being dropped and a
            ' second sort on the mapped ShortDescription.
            Dim lResult = (Session.Context.RndvMt.Where(Function(x) x.ACTIVE = NullableBool.True).OrderBy(Function(x) x.SHORT_DESC).Select(Common.CustomMapper.RndvMt_FullDtoCompiled)).ToList

            For Each lRes In lResult

                If lRes Is Nothing = False Then
                    lAllMethods.Add(lRes)
                End If

            Next

            Return lAllMethods.OrderBy(Function(x) x.ShortDescription).ToList

        End Function


        ''' <summary>
        ''' The first flag set to true stops the loop and returns all active methods, and Nothing
        ''' means the caller continues to the next level. Iterating runs the query, and the caller's
        ''' later ID selection runs it again.
        ''' </summary>
        Private Function AllowAnyObject(lActiveParent As IQueryable(Of EntityWithAllowAny)) As List(Of MethodDefinitionFullDTO)
            For Each lActive In lActiveParent
                If lActive.AllowAny = NullableBool.True Then
                    Return GetActiveMethodDefinitions()
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' The PP IDs are still a deferred query, so the link lookup and the active-PR filter
        ''' become one database query.
        ''' </summary>
        Private Function GetActivePrs(lActivePps As IQueryable(Of Decimal)) As IQueryable(Of EntityWithAllowAny)
            Dim lActivePrIds = (From x In Session.Context.RndvPpPr
                               Where lActivePps.Contains(x.PP)
                               Select x.PR
                               )
            ' For a PR, the relevant flag is ALLOW_ANY_MT, which lets any method be used.
            Dim lAllowAnyList = (From x In Session.Context.RndvPr
                  Where lActivePrIds.Contains(x.PR) AndAlso x.ACTIVE = NullableBool.True
                  Select New EntityWithAllowAny With {
                      .ID = x.PR,
                      .AllowAny = x.ALLOW_ANY_MT}
                          )

            Return lAllowAnyList
        End Function
        ''' <summary>
        ''' A single projection shape serves both levels: ID holds a PP or PR key and AllowAny the
        ''' matching flag.
        ''' </summary>
        Private Class EntityWithAllowAny
            Public Property ID As Decimal
            Public Property AllowAny As NullableBool
        End Class

        ''' <summary>
        ''' Three results are possible: an empty list for no value, all active methods when the
        ''' sample's ALLOW_ANY_PP is true, and Nothing to continue. An unknown sample ID also
        ''' continues.
        ''' </summary>
        Private Function VerifySample(aSample As Decimal?) As List(Of MethodDefinitionFullDTO)
            Dim lEmptyList As New List(Of MethodDefinitionFullDTO)
            If Not aSample.HasValue Then
                Return lEmptyList
            End If
            ' The sample is matched on ST, and FirstOrDefault tolerates a sample with no row.
            Dim lSample = Session.Context.RndvSt.Where(Function(x) x.ST = aSample.Value).FirstOrDefault
            If lSample IsNot Nothing AndAlso lSample.ALLOW_ANY_PP = NullableBool.True Then
                Return GetActiveMethodDefinitions()
            End If
            Return Nothing
        End Function
        ''' <param name="aSample">Sample</param>
        ''' <param name="lActivePpIds">Active PP, will be Modified Inside</param>
        ''' <returns></returns>
        Private Function VerifyPps(aSample As Decimal?, ByRef lActivePpIds As IQueryable(Of Decimal)) As List(Of MethodDefinitionFullDTO)

            Dim lActivePpsAllowAny As IQueryable(Of EntityWithAllowAny)
            ' Passing aSample.Value is only valid because VerifySample has already rejected
            ' samples without a value.
            lActivePpsAllowAny = GetActivePps(aSample.Value)

            Dim lAllowAny = AllowAnyObject(lActivePpsAllowAny)
            ' The ByRef output is set even when an allow-any result is returned, though the caller
            ' then stops.
            lActivePpIds = lActivePpsAllowAny.Select(Function(lpp) lpp.ID)
            Return lAllowAny
        End Function
        Private Function VerifyPrs(lActivePpIds As IQueryable(Of Decimal), ByRef lActivePrIds As IQueryable(Of Decimal)) As List(Of MethodDefinitionFullDTO)

            Dim lActivePrsAllowAny As IQueryable(Of EntityWithAllowAny)
            ' The PR query depends on the PP ID query that VerifyPps produced, so this call must
            ' follow it.
            lActivePrsAllowAny = GetActivePrs(lActivePpIds)
            Dim lAllowAny = AllowAnyObject(lActivePrsAllowAny)
            ' The PR IDs passed back drive the caller's method lookup through RndvPrMt.
            lActivePrIds = lActivePrsAllowAny.Select(Function(lpp) lpp.ID)
            Return lAllowAny
        End Function

        Private Function GetActivePps(aSample As Decimal) As IQueryable(Of EntityWithAllowAny)
            ' The sample's packages come from the RndvStPp link table, and only active PPs are
            ' kept below.
            Dim lActivePpIds = (From x In Session.Context.RndvStPp
                              Where x.ST = aSample
                              Select x.PP
                              )

            ' For a package, the flag read is ALLOW_ANY_PR.
            Dim lAllowAnyList = From x In Session.Context.RndvPp
                             Where lActivePpIds.Contains(x.PP) AndAlso x.ACTIVE = NullableBool.True
                             Select New EntityWithAllowAny With {
                                    .ID = x.PP,
                                    .AllowAny = x.ALLOW_ANY_PR}
            Return lAllowAnyList
        End Function

#End Region

        ''' <summary>
        ''' Returns the celltypes that should be on plate, for the moment it's still hardcoded
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetConfigurableCellTypesForPlate() As IEnumerable(Of CellType)

            ' Only these eight types count as plate cells for GetMethodCells(aMethodId, aVersion).
            ' A type added to the CellType enum is left out unless it is listed here.
            Return New List(Of CellType) _
          From {CellType.Center_Control,
                CellType.Edge_Control,
                CellType.Anchor_Control,
                CellType.No_Well,
                CellType.Center_Blank,
                CellType.Analytical_Blank,
                CellType.Enzyme_Blank,
                CellType.Analytical_Defined}
        End Function


    End Class

End Namespace
