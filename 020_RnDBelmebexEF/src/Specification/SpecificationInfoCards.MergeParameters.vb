' Helpers for merging specification parameter rows, each paired with its list of cells, on a
' target info card. MergeParams folds a source row into a target row by taking over its unit and
' order number and appending merged cells. The other two methods adjust sequences and order
' numbers across a whole list, writing each new value to a row and to every one of its cells so
' they stay aligned.
Imports PostSharp.Patterns.Diagnostics
Imports RND.Belmebex.EF.Core
Imports RND.CommonLib
Imports RND.Belmebex.EF.Finders
Imports RND.Belmebex.EF.ParameterSpecSet
Imports RND.Belmebex.EF.ParameterSpecSet.EF.Repository
Imports System.Data.Entity
Imports System.Data.SqlClient
Imports RND.Belmebex.EF.Common
Imports RND.Belmebex.EF.Common.Caching
Imports RND.Belmebex.EF.Applicability
Imports RND.Common
Imports RND.Common.Enums
Imports RND.Common.Constants
Imports RND.Belmebex.EF.Scopes
Imports RND.Belmebex.EF.Translators
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Namespace Specification
Partial Public Class SpecificationInfoCards
    Inherits RnD.BusinessLayer.EF.Base.InfoCardBase
    Implements RnD.BusinessLayer.Interfaces.Belmebex.Specifications.ISpecificationInfoCards

    Private Sub FixManualSequences(aParamterList As List(Of KeyValuePair(Of RndvSpIiPpsgRow, List(Of RndvSpIiPpsgCell))))
        ' The ToList snapshot lets the loop change PR_SEQ values while it iterates.
        For Each lParameter In aParamterList.Where(Function(x) x.Key.FREQ_TP = Enums.FrequencyType.FreeValue).ToList()
            If aParamterList.Any(Function(p) p.Key.PR_SEQ = lParameter.Key.PR_SEQ) Then
                ' The maximum is recomputed on each pass, so free-value rows get consecutive new
                ' sequences: with sequences 1, 2 and 5 and free-value rows at 1 and 2, those rows
                ' become 6 and 7.
                Dim lMaxIndex = aParamterList.Max(Function(x) x.Key.PR_SEQ) + 1
                lParameter.Key.PR_SEQ = lMaxIndex
                lParameter.Value.ForEach(Sub(x) x.PR_SEQ = lMaxIndex)
            End If
        Next
    End Sub

    Private Sub MergeParams(aSourceParam As KeyValuePair(Of RndvSpIiPpsgRow, List(Of RndvSpIiPpsgCell)), aTaretParam As KeyValuePair(Of RndvSpIiPpsgRow, List(Of RndvSpIiPpsgCell)), aTargetInfoFieldEntity As SpecificationInfoItemRecord, aTargetInfoCardEntity As SpecificationInfoCardRecord, aLayoutFields As List(Of PPSGLayoutColumnDTO))
        Dim lSelectedParameter = aTaretParam
        ' A non-empty source unit replaces the target's unit, and an empty one leaves it as it is.
        If Not String.IsNullOrEmpty(aSourceParam.Key.UNIT) Then
            lSelectedParameter.Key.UNIT = aSourceParam.Key.UNIT
        End If
        ' The unit is kept only if it is one of the units listed for this parameter in the target
        ' item's version; otherwise it is cleared.
        If Not InfoFieldPPSG.GetSpecificationParameterUnits(aTargetInfoFieldEntity.II, aTargetInfoFieldEntity.IE_VERSION.Value, lSelectedParameter.Key.PR).Any(Function(x) x = lSelectedParameter.Key.UNIT) Then
            lSelectedParameter.Key.UNIT = Nothing
        End If

        lSelectedParameter.Key.ORDER_NUMBER = aSourceParam.Key.ORDER_NUMBER
        Dim lNewCells = PPSG.MergeSpecSetCellValues(lSelectedParameter.Key, aSourceParam.Value, lSelectedParameter.Value, aLayoutFields, aTargetInfoFieldEntity, aTargetInfoCardEntity)
        lSelectedParameter.Value.AddRange(lNewCells)
    End Sub

    Private Sub UpdateParametersOrderNumber(aParamterList As List(Of KeyValuePair(Of RndvSpIiPpsgRow, List(Of RndvSpIiPpsgCell))))
        ' Order numbers restart at 1 and follow list position, and ForEach runs at once, so each
        ' row's cells get that row's number.
        Dim lCount = 1
        For Each lPR In aParamterList
            lPR.Key.ORDER_NUMBER = lCount
            lPR.Value.ForEach(Sub(x) x.ORDER_NUMBER = lCount)
            lCount += 1
        Next
    End Sub

End Class
End Namespace
