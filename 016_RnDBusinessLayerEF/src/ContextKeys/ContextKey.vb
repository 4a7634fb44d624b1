' Turns the context definition in the session's context-detail table into ordered lists of
' context-key values, checks mandatory keys, and narrows parameter-profile rows to those whose
' five context keys best match a set of filters. The filtering runs in a fixed order.
' ApplyContextKeyFilters splits rows per profile, GetFilteredPp keeps rows of the sample type's
' context, and GetSource scores them with GetExactFilteredSource and GetPartialFilteredSource.
' GetFilteredPp then keeps only the top-scoring rows. The GetContextDetails overloads all build
' DTOs through GetContextDetail. They differ in where each key's value comes from: task filters, a
' dictionary, a sample sequence, or a request.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Context
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces


Namespace ContextKeys
    ''' <summary>
    ''' Every query goes through the session passed to the base class; the class keeps no state of
    ''' its own apart from the two comparison delegates.
    ''' </summary>
    Public Class ContextKey
        Inherits BusinessObject
        Implements IContextKey


        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Pairs one parameter-profile row with the score it collects over all filters; GetSource
        ''' returns a list of these.
        ''' </summary>
        Private Class ScoreHelper
            Public Property Score As Double

            Public Property RndvStPp As RndvStPp

            Public Sub New(aScore As Double, aEntity As RndvStPp)
                Me.Score = aScore
                Me.RndvStPp = aEntity
            End Sub
        End Class

        ''' <summary>
        ''' Treats two rows as the same row when CONTEXT, all five context keys and SEQ are equal,
        ''' so a row can be found again without relying on object identity.
        ''' </summary>
        Private ReadOnly ParameterProfileFunc As Func(Of RndvStPp, RndvStPp, Boolean) = Function(x, aRndvStPp) x.CONTEXT = aRndvStPp.CONTEXT AndAlso x.CONTEXT_KEY1 = aRndvStPp.CONTEXT_KEY1 AndAlso x.CONTEXT_KEY2 = aRndvStPp.CONTEXT_KEY2 AndAlso x.CONTEXT_KEY3 = aRndvStPp.CONTEXT_KEY3 AndAlso x.CONTEXT_KEY4 = aRndvStPp.CONTEXT_KEY4 AndAlso x.CONTEXT_KEY5 = aRndvStPp.CONTEXT_KEY5 AndAlso x.SEQ = aRndvStPp.SEQ

        ''' <summary>
        ''' Same comparison as ParameterProfileFunc, applied to the row inside a ScoreHelper; used
        ''' to find a row's existing score entry.
        ''' </summary>
        Private ReadOnly ParameterProfileFuncWithScore As Func(Of ScoreHelper, RndvStPp, Boolean) = Function(x, aRndvStPp) x.RndvStPp.CONTEXT = aRndvStPp.CONTEXT AndAlso x.RndvStPp.CONTEXT_KEY1 = aRndvStPp.CONTEXT_KEY1 AndAlso x.RndvStPp.CONTEXT_KEY2 = aRndvStPp.CONTEXT_KEY2 AndAlso x.RndvStPp.CONTEXT_KEY3 = aRndvStPp.CONTEXT_KEY3 AndAlso x.RndvStPp.CONTEXT_KEY4 = aRndvStPp.CONTEXT_KEY4 AndAlso x.RndvStPp.CONTEXT_KEY5 = aRndvStPp.CONTEXT_KEY5 AndAlso x.RndvStPp.SEQ = aRndvStPp.SEQ


        ''' <summary>
        ''' A null filter list returns the input list itself. Any other list, even an empty one,
        ''' yields a new list that holds only the best-matching rows of each profile.
        ''' </summary>
        Public Function ApplyContextKeyFilters(ByRef aSource As List(Of RndvStPp), aRndvSt As SampleTypeRecord, aFilters As List(Of ContextKeyDTO)) As List(Of RndvStPp) Implements IContextKey.ApplyContextKeyFilters
            If aFilters Is Nothing Then Return aSource

            Dim lSourceList = New List(Of IConfigurationalEntityWithContext)()

            ' Each distinct PP value is filtered on its own, so every profile keeps its own best
            ' rows instead of competing with other profiles; results are appended in
            ' first-appearance order of PP.
            For Each lPP In aSource.Select(Function(x) x.PP).Distinct()
                Dim lModifiedClosure As Decimal = lPP
                Dim lSourceListForPp = aSource.Where(Function(x) x.PP = lModifiedClosure).Cast(Of IConfigurationalEntityWithContext).ToList()
                Dim lFilteredSource = GetFilteredPp(aFilters, lSourceListForPp, aRndvSt)
                If lFilteredSource IsNot Nothing Then
                    lSourceList.AddRange(lFilteredSource)
                End If
            Next

            Return lSourceList.Cast(Of RndvStPp).ToList()
        End Function


        ''' <summary>
        ''' Follows the same per-profile flow as the RndvStPp overload, grouping on
        ''' ParameterProfileId; that value must be set, since .Value is read on both sides of the
        ''' comparison.
        ''' </summary>
        Public Function ApplyContextKeyFilters(ByRef aSource As List(Of MixedParameterGroupDTO), aRndvSt As SampleTypeRecord, aFilters As List(Of ContextKeyDTO)) As List(Of MixedParameterGroupDTO) Implements IContextKey.ApplyContextKeyFilters
            If aFilters Is Nothing Then Return aSource

            Dim lSourceList = New List(Of IConfigurationalEntityWithContext)()

            For Each lMpg In aSource.Select(Function(x) x.ParameterProfileId).Distinct()
                Dim lModifiedClosure As Decimal? = lMpg
                Dim lSourceListForPp = aSource.Where(Function(x) x.ParameterProfileId.Value = lModifiedClosure.Value).Cast(Of IConfigurationalEntityWithContext).ToList()
                Dim lFilteredSource = GetFilteredPp(aFilters, lSourceListForPp, aRndvSt)
                If lFilteredSource IsNot Nothing Then
                    lSourceList.AddRange(lFilteredSource)
                End If
            Next

            Return lSourceList.Cast(Of MixedParameterGroupDTO).ToList()
        End Function

        ''' <summary>
        ''' A null source or a context without a value gives an empty list. Otherwise every detail
        ''' row of the context becomes a DTO, and the list is sorted by Sequence.
        ''' </summary>
        Public Function GetContextDetails(aSource As List(Of TaskFilterDTO), aContext As Decimal?, aRootEntity As IConfigurationalEntityWithVersioning) As List(Of ContextKeyDTO) Implements IContextKey.GetContextDetails
            If aSource Is Nothing OrElse Not aContext.HasValue Then Return New List(Of ContextKeyDTO)()

            Dim lSt As SampleTypeRecord = Nothing
            Dim lRt As RequestTemplateRecord = Nothing

            ' Only a sample type or a request template is used as the fallback source; any other
            ' root leaves both variables Nothing, so SetContextDetailValue returns Nothing.
            If TypeOf aRootEntity Is SampleTypeRecord Then
                lSt = TryCast(aRootEntity, SampleTypeRecord)
            ElseIf TypeOf aRootEntity Is RequestTemplateRecord Then
                lRt = TryCast(aRootEntity, RequestTemplateRecord)
            End If

            Dim lResult = New List(Of ContextKeyDTO)()
            Dim lStContext = Session.Context.RndvContextDetails.Where(Function(x) x.CONTEXT = aContext.Value).ToList()
            For Each lEntry In lStContext.[Where](Function(x) x.KEY_TP <> ContextKeyType.SampleType)
                Dim lDtoData = GetContextDetail(lEntry)
                ' A filter matches when its TaskKeyObjectId equals the key id, with missing ids on
                ' either side treated as 0. Its Field must end in "Au" for attribute keys and in
                ' "Lo" for every other key type.
                Dim lFilterData = aSource.FirstOrDefault(Function(x) If(x.TaskKeyObjectId, 0) = If(lEntry.KEY_ID, 0) AndAlso If(lEntry.KEY_TP = ContextKeyType.Attribute, x.Field.EndsWith("Au"), x.Field.EndsWith("Lo")))
                If lFilterData IsNot Nothing AndAlso lFilterData.Value IsNot Nothing Then
                    lDtoData.Value = lFilterData.Value
                Else
                    ' No filter, or a filter without a value, falls back to the attribute or
                    ' location stored on the root entity.
                    lDtoData.Value = SetContextDetailValue(lEntry, lRt, lSt)
                End If

                lResult.Add(lDtoData)
            Next

            ' The sample-type key is handled after the loop because its value is the sample type's
            ' short description and not an attribute or location.
            Dim lStDetail = lStContext.FirstOrDefault(Function(x) x.KEY_TP = ContextKeyType.SampleType)
            If lStDetail IsNot Nothing Then
                Dim lFilter = aSource.FirstOrDefault(Function(x) x.Field = "SHORT_DESC@RndvSt")
                ' Starts as an empty string, so with no "SHORT_DESC@RndvSt" filter and no sample
                ' type the key gets "" rather than Nothing.
                Dim lRef = String.Empty
                If lFilter IsNot Nothing Then
                    lRef = lFilter.Value
                End If

                Dim lShortDesc As String = Nothing
                If lSt IsNot Nothing Then
                    lShortDesc = lSt.SHORT_DESC
                Else
                    lShortDesc = lRef
                End If

                Dim lLcData = GetContextDetail(lStDetail)
                lLcData.Value = lShortDesc
                lResult.Add(lLcData)
            End If

            ' Sorting is needed because the sample-type entry is appended last whatever its
            ' Sequence.
            Return lResult.OrderBy(Function(x) x.Sequence).ToList()
        End Function


        ''' <summary>
        ''' Values are looked up in the dictionary by each detail's DESCRIPTION. A key with no entry
        ''' keeps the Value that GetContextDetail leaves, which it never sets.
        ''' </summary>
        Public Function GetContextDetails(aSource As Dictionary(Of String, String), aContext As Decimal?, Optional aRndvSt As SampleTypeRecord = Nothing) As List(Of ContextKeyDTO) Implements IContextKey.GetContextDetails
            If Not aContext.HasValue Then Return New List(Of ContextKeyDTO)()

            Dim lResult = New List(Of ContextKeyDTO)()
            Dim lStContext = Session.Context.RndvContextDetails.Where(Function(x) x.CONTEXT = aContext.Value).ToList()
            For Each lEntry In lStContext.[Where](Function(x) x.KEY_TP <> ContextKeyType.SampleType)
                Dim lDtoData = GetContextDetail(lEntry)
                If aSource.ContainsKey(lEntry.DESCRIPTION) Then
                    lDtoData.Value = aSource(lEntry.DESCRIPTION)
                End If

                lResult.Add(lDtoData)
            Next

            Dim lContext = lStContext.FirstOrDefault(Function(x) x.KEY_TP = ContextKeyType.SampleType)
            If lContext IsNot Nothing Then
                Dim lShortDesc As String = Nothing

                If aRndvSt IsNot Nothing Then
                    lShortDesc = aRndvSt.SHORT_DESC
                Else
                    ' An explicit sample type wins over the dictionary; without either the
                    ' sample-type key's value is Nothing.
                    lShortDesc = If(aSource.ContainsKey(lContext.DESCRIPTION), aSource(lContext.DESCRIPTION), Nothing)
                End If

                Dim lLcData = GetContextDetail(lContext)
                lLcData.Value = lShortDesc
                lResult.Add(lLcData)
            End If

            Return lResult.OrderBy(Function(x) x.Sequence).ToList()
        End Function

        ''' <summary>
        ''' Returns an empty list when the sample sequence has no context. Otherwise the DTOs come
        ''' out in SEQ order straight from the loop, so no sort is needed afterwards.
        ''' </summary>
        Public Function GetContextDetails(aRndvSc As SampleSequenceRecord) As List(Of ContextKeyDTO) Implements IContextKey.GetContextDetails
            Dim lResult = New List(Of ContextKeyDTO)()
            If aRndvSc.CONTEXT.HasValue Then
                Dim lContext = Session.Context.RndvContext.FindFast(Session.Context, aRndvSc.CONTEXT.Value)
                For Each lCon In lContext.RndvContextDetails.OrderBy(Function(x) x.SEQ)
                    Dim lCdto = GetContextDetail(lCon)
                    If lCon.KEY_TP = ContextKeyType.Attribute AndAlso lCon.KEY_ID.HasValue Then
                        ' When the same attribute occurs more than once, ordering by AUSEQ makes
                        ' the one with the lowest AUSEQ supply the value.
                        Dim lAu = aRndvSc.RndvScAu.OrderBy(Function(x) x.AUSEQ).FirstOrDefault(Function(x) x.AU = lCon.KEY_ID.Value)
                        If lAu IsNot Nothing Then
                            lCdto.Value = lAu.VALUE
                        End If
                    ElseIf lCon.KEY_TP = ContextKeyType.Location AndAlso lCon.KEY_ID.HasValue Then
                        ' Only a location row whose LO is set gives a value, and the value is the
                        ' location's short description, not its id.
                        Dim lLo = aRndvSc.RndvScLo.FirstOrDefault(Function(x) x.LO_TYPE = lCon.KEY_ID.Value)
                        If lLo IsNot Nothing AndAlso lLo.LO.HasValue Then
                            lCdto.Value = lLo.RndvLo.SHORT_DESC.ToString()
                        End If
                    ElseIf lCon.KEY_TP = ContextKeyType.SampleType Then
                        lCdto.Value = aRndvSc.ST_SHORT_DESC
                    End If

                    lResult.Add(lCdto)
                Next
            End If

            Return lResult
        End Function

        ''' <summary>
        ''' Like the sample-sequence overload, but values come from the request's attributes and its
        ''' template's locations. There is no sample-type branch, so that key's Value stays as
        ''' GetContextDetail leaves it.
        ''' </summary>
        Public Function GetContextDetails(aRndvRq As RequestRecord) As List(Of ContextKeyDTO) Implements IContextKey.GetContextDetails
            Dim lResult = New List(Of ContextKeyDTO)()
            If aRndvRq.CONTEXT.HasValue Then
                Dim lContext = Session.Context.RndvContext.FindFast(Session.Context, aRndvRq.CONTEXT.Value)
                For Each lCon In lContext.RndvContextDetails.OrderBy(Function(x) x.SEQ)
                    Dim lCdto = GetContextDetail(lCon)
                    If lCon.KEY_TP = ContextKeyType.Attribute AndAlso lCon.KEY_ID.HasValue Then
                        ' SingleOrDefault throws InvalidOperationException if the request holds
                        ' two attributes with the same AU.
                        Dim lAu = aRndvRq.RndvRqAu.SingleOrDefault(Function(x) x.AU = lCon.KEY_ID.Value)
                        If lAu IsNot Nothing Then
                            lCdto.Value = lAu.VALUE
                        End If
                    ElseIf lCon.KEY_TP = ContextKeyType.Location AndAlso lCon.KEY_ID.HasValue Then
                        Dim lLo = aRndvRq.RndvRt.RndvRtLo.SingleOrDefault(Function(x) x.LO_TYPE = lCon.KEY_ID.Value)
                        If lLo IsNot Nothing Then
                            ' Here the location id itself is returned as text, unlike the
                            ' sample-sequence overload, which returns the location's short
                            ' description.
                            lCdto.Value = lLo.LO.ToString()
                        End If
                    End If

                    lResult.Add(lCdto)
                Next
            End If

            Return lResult
        End Function

        ''' <summary>
        ''' Checks the DTO's five context keys against the detail rows of the given context. All
        ''' blank mandatory keys are gathered first and then reported together in one
        ''' BusinessException. The returned list is always empty; failures surface only through the
        ''' exception.
        ''' </summary>
        Public Function MandatoryContextKeyCheck(aContext As Decimal?, aDto As IHasContextKeys) As List(Of String) Implements IContextKey.MandatoryContextKeyCheck
            Dim lResult As List(Of String) = New List(Of String)()
            Dim lContext = Session.Context.RndvContextDetails.Where(Function(cd) cd.CONTEXT = aContext).ToList()

            Dim lCk As List(Of String) = New List(Of String)
            lCk.Add(aDto.CONTEXT_KEY1)
            lCk.Add(aDto.CONTEXT_KEY2)
            lCk.Add(aDto.CONTEXT_KEY3)
            lCk.Add(aDto.CONTEXT_KEY4)
            lCk.Add(aDto.CONTEXT_KEY5)

            Dim lMissingKeys = New List(Of String)()

            ' CONTEXT_KEY1 to CONTEXT_KEY5 map to detail SEQ 1 to 5 in order, so lSeq is advanced
            ' once per key, including keys that have no detail row.
            Dim lSeq As Decimal = 1
            For Each lKey In lCk

                Dim lContextDetail = lContext.Where(Function(lCon) lCon.SEQ = lSeq).FirstOrDefault()
                ' A key counts as missing when it is Nothing, empty or whitespace and its detail
                ' has IS_MANDATORY set to True; keys without a detail row are never reported.
                If lContextDetail IsNot Nothing AndAlso lContextDetail.IS_MANDATORY = NullableBool.True AndAlso String.IsNullOrWhiteSpace(lKey) Then
                    lMissingKeys.Add(lContextDetail.DESCRIPTION)
                End If

                lSeq += 1
            Next

            If lMissingKeys.Any() Then
                ' The translated "MandatoryContextKeys" text gets the missing descriptions joined
                ' with ", " as its first format argument, e.g. "Site, Line".
                Throw New BusinessException(String.Format(GetTranslatedException("MandatoryContextKeys"), String.Join(", ", lMissingKeys)))
            End If

            Return lResult
        End Function

        ''' <summary>
        ''' Returns Nothing when no row of the sample type's context survives the filters. Otherwise
        ''' it returns the rows that share the highest nonzero score, which can be an empty list
        ''' when every survivor scored 0.
        ''' </summary>
        Private Function GetFilteredPp(aFilters As IEnumerable(Of ContextKeyDTO), lSource As IEnumerable(Of IConfigurationalEntityWithContext), aRndvSt As SampleTypeRecord) As IEnumerable(Of IConfigurationalEntityWithContext)
            ' A sample type without a CONTEXT compares rows against 0. The rows are copied into a
            ' new list, so GetSource's removals never touch the caller's list.
            Dim lSource2 = GetSource(aFilters, lSource.Where(Function(x) x.CONTEXT = If(aRndvSt.CONTEXT, 0)).Cast(Of RndvStPp).ToList())

            If Not lSource2.Any() Then
                Return Nothing
            End If

            Dim lMaxScore = lSource2.Max(Function(x) x.Score)

            ' Scores are compared with a tolerance, so rows tying at the maximum are all kept;
            ' rows matching only through blank keys score 0 and are dropped.
            Dim lExactPps = lSource2.Where(Function(x) Math.Abs(x.Score - lMaxScore) < 0.000000001 AndAlso Not x.Score = 0)
            If lExactPps IsNot Nothing Then
                Return lExactPps.Select(Function(x) x.RndvStPp).ToList()
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' With an empty filter list every row scores 1, so all rows of the context survive
        ''' GetFilteredPp as a tie. Otherwise the filters run in Sequence order and each one narrows
        ''' aSource for the next.
        ''' </summary>
        Private Function GetSource(aFilters As IEnumerable(Of ContextKeyDTO), aSource As List(Of RndvStPp)) As List(Of ScoreHelper)
            If aFilters.Count() = 0 Then
                Return aSource.Select(Function(x) New ScoreHelper(1D, x)).ToList()
            Else
                Dim lTempScoreList = New List(Of ScoreHelper)()

                For Each lFilter In aFilters.OrderBy(Function(x) x.Sequence)
                    ' Starts as a copy of the rows still in play; after exact and partial matches
                    ' are taken out, what remains are the rows that fail this filter.
                    Dim lRemovePouchItemList = New List(Of RndvStPp)()
                    lRemovePouchItemList.AddRange(aSource)

                    ' Exact must run before partial. Exact adds this filter's weight to matching
                    ' rows, while partial only makes sure blank-key rows have a score entry,
                    ' starting at 0.
                    Dim lExactPps = GetExactFilteredSource(lFilter, aSource, lTempScoreList)
                    Dim lPartialPps = GetPartialFilteredSource(lFilter, aSource, lTempScoreList)

                    Dim lReAdded = New List(Of RndvStPp)()
                    lReAdded.AddRange(lExactPps)
                    lReAdded.AddRange(lPartialPps)

                    For Each lReAddedEntry In lReAdded
                        Dim lModifiedClosure = lReAddedEntry

                        ' Takes a matched row out of the removal list; a row matched both as exact
                        ' and as partial is simply removed once.
                        Dim lRemovedPp = lRemovePouchItemList.FirstOrDefault(Function(x) ParameterProfileFunc.Invoke(x, lModifiedClosure))
                        If lRemovedPp IsNot Nothing Then
                            lRemovePouchItemList.Remove(lReAddedEntry)
                        End If
                    Next

                    ' Rows that fit neither the filter value nor a blank key lose their score
                    ' entry, so they cannot be picked in GetFilteredPp.
                    For Each lRemovedEntry In lRemovePouchItemList
                        Dim lModifiedClosure = lRemovedEntry
                        Dim lEntryToRemove = lTempScoreList.FirstOrDefault(Function(x) ParameterProfileFuncWithScore.Invoke(x, lModifiedClosure))
                        If lEntryToRemove IsNot Nothing Then
                            lTempScoreList.Remove(lEntryToRemove)
                        End If
                    Next

                    ' Dropping these rows from aSource means later filters only score rows that
                    ' passed every earlier filter.
                    For Each lRemoved In lRemovePouchItemList
                        aSource.Remove(lRemoved)
                    Next
                Next

                Return lTempScoreList
            End If
        End Function


        ''' <summary>
        ''' Matches rows whose key at the filter's sequence is blank. VB string equality treats
        ''' Nothing and "" as equal, so both count. Such rows get a zero-score entry if they have
        ''' none, which keeps them alive without raising their score.
        ''' </summary>
        Private Function GetPartialFilteredSource(aContext As ContextKeyDTO, aSource As IEnumerable(Of RndvStPp), aFilteringScores As List(Of ScoreHelper)) As IEnumerable(Of RndvStPp)
            Dim lFilterFunc As Func(Of RndvStPp, Boolean) = Function(ix) True
            lFilterFunc = GetFilterFunction(aContext, "", lFilterFunc)

            Dim lResult = aSource.Where(lFilterFunc).ToList()
            For Each lPp In lResult
                Dim lModifiedClosurePp = lPp
                Dim lscore = aFilteringScores.FirstOrDefault(Function(x) ParameterProfileFuncWithScore.Invoke(x, lModifiedClosurePp))
                If lscore IsNot Nothing Then
                    lscore.Score = lscore.Score
                Else
                    aFilteringScores.Add(New ScoreHelper(0 + 0, lModifiedClosurePp))
                End If
            Next

            Return lResult
        End Function


        Private Function GetExactFilteredSource(aContext As ContextKeyDTO, aSource As IEnumerable(Of RndvStPp), lFilteringScores As List(Of ScoreHelper)) As IEnumerable(Of RndvStPp)
            ' A Nothing or empty filter value becomes "". Rows with a blank key then count as
            ' exact matches and receive the full weight.
            Dim lModifiedClosure As String = If(String.IsNullOrEmpty(aContext.Value), "", aContext.Value)
            Dim lFilterFunc As Func(Of RndvStPp, Boolean) = Function(ix) True
            lFilterFunc = GetFilterFunction(aContext, lModifiedClosure, lFilterFunc)

            Dim lResult = aSource.Where(lFilterFunc).ToList()
            For Each lPp In lResult
                Dim lPpModifiedClosure = lPp
                Dim lscore = lFilteringScores.FirstOrDefault(Function(x) ParameterProfileFuncWithScore.Invoke(x, lPpModifiedClosure))
                If lscore IsNot Nothing Then
                    ' The weight is 2^(5 - Sequence): 16, 8, 4, 2, 1 for keys 1 to 5. So a key-1
                    ' match (16) outweighs matches on keys 2 to 5 together (15). Example: filters
                    ' "A" at 1 and "B" at 2 give row ("A","B") 24, ("A",blank) 16 and (blank,"B")
                    ' 8; only the first is kept.
                    lscore.Score = lscore.Score + 2 ^ (5 - aContext.Sequence)
                Else
                    lFilteringScores.Add(New ScoreHelper(0 + 2 ^ (5 - aContext.Sequence), lPpModifiedClosure))
                End If
            Next

            Return lResult
        End Function

        ''' <summary>
        ''' Builds the predicate comparing the key column selected by the filter's Sequence with the
        ''' given value.
        ''' </summary>
        Private Function GetFilterFunction(lContext As ContextKeyDTO, lModifiedClosure As String, lFilterFunc As Func(Of RndvStPp, Boolean)) As Func(Of RndvStPp, Boolean)
            Select Case lContext.Sequence
                Case 1D
                    Return Function(ix) ix.CONTEXT_KEY1 = lModifiedClosure
                Case 2D
                    Return Function(ix) ix.CONTEXT_KEY2 = lModifiedClosure
                Case 3D
                    Return Function(ix) ix.CONTEXT_KEY3 = lModifiedClosure
                Case 4D
                    Return Function(ix) ix.CONTEXT_KEY4 = lModifiedClosure
                Case 5D
                    Return Function(ix) ix.CONTEXT_KEY5 = lModifiedClosure
                ' For a Sequence outside 1 to 5 the passed-in predicate is returned, which is
                ' always true here, so the filter keeps every row. The exact pass still adds 2^(5
                ' - Sequence), e.g. 0.5 for Sequence 6.
                Case Else
                    Return lFilterFunc
            End Select
        End Function

        ''' <summary>
        ''' Copies id, description, sequence, type, context and mandatory flag; Value is left for
        ''' the caller. KEY_TP must have a value, since reading .Value on an empty nullable throws.
        ''' </summary>
        Private Function GetContextDetail(lStContext As RndvContextDetails) As ContextKeyDTO
            Return New ContextKeyDTO() With {.Key = lStContext.KEY_ID, .Description = lStContext.DESCRIPTION, .Sequence = lStContext.SEQ, .KeyType = CType(Convert.ToInt32(lStContext.KEY_TP.Value), ContextKeyType), .Context = lStContext.CONTEXT, .Mandatory = lStContext.IS_MANDATORY}
        End Function

        ''' <summary>
        ''' Reads a key's stored value from the root entity's attribute or location rows for its
        ''' exact ST or RT and VERSION. A sample type is used in preference to a request template.
        ''' Nothing is returned for other key types, missing roots, or keys found zero or several
        ''' times.
        ''' </summary>
        Private Function SetContextDetailValue(lContextDetail As RndvContextDetails, aRndvRt As RequestTemplateRecord, aRndvSt As SampleTypeRecord) As String
            If lContextDetail.KEY_TP = ContextKeyType.Attribute Then
                If aRndvSt IsNot Nothing Then
                    Dim lAu = Session.Context.RndvStAu.Where(Function(x) x.ST = aRndvSt.ST AndAlso x.VERSION = aRndvSt.VERSION).ToList()
                    ' Counting first means duplicate rows for one attribute give Nothing instead
                    ' of letting Single throw; KEY_ID must have a value here.
                    If lAu.Where(Function(x) x.AU = lContextDetail.KEY_ID.Value).Count() = 1 Then
                        Return lAu.Single(Function(x) x.AU = lContextDetail.KEY_ID.Value).VALUE
                    End If
                ElseIf aRndvRt IsNot Nothing Then
                    Dim lAu = Session.Context.RndvRtAu.Where(Function(x) x.RT = aRndvRt.RT AndAlso x.VERSION = aRndvRt.VERSION).ToList()
                    If lAu.Where(Function(x) x.AU = lContextDetail.KEY_ID.Value).Count() = 1 Then
                        Return lAu.Single(Function(x) x.AU = lContextDetail.KEY_ID.Value).VALUE
                    End If
                End If
            ElseIf lContextDetail.KEY_TP = ContextKeyType.Location Then
                If aRndvSt IsNot Nothing Then
                    Dim lLo = Session.Context.RndvStLo.Where(Function(x) x.ST = aRndvSt.ST AndAlso x.VERSION = aRndvSt.VERSION).ToList()
                    If lLo.Where(Function(x) x.LO_TYPE = lContextDetail.KEY_ID.Value).Count() = 1 Then
                        ' For locations the stored LO id is returned as text, not a description.
                        Dim lLoValue = lLo.Single(Function(x) x.LO_TYPE = lContextDetail.KEY_ID.Value).LO
                        Return lLoValue.ToString()
                    End If
                ElseIf aRndvRt IsNot Nothing Then
                    Dim lLo = Session.Context.RndvRtLo.Where(Function(x) x.RT = aRndvRt.RT AndAlso x.VERSION = aRndvRt.VERSION).ToList()
                    If lLo.Where(Function(x) x.LO_TYPE = lContextDetail.KEY_ID.Value).Count() = 1 Then
                        Dim lLoValue = lLo.Single(Function(x) x.LO_TYPE = lContextDetail.KEY_ID.Value).LO
                        Return lLoValue.ToString()
                    End If
                End If
            End If

            Return Nothing
        End Function

    End Class

End Namespace
