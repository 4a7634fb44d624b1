' Pulls where-used component filters out of a task filter list and turns them into one Entity SQL
' EXISTS subquery over the main entity's component collection, then appends that to the caller's
' WHERE text. The public method removes those filters from the caller's list. Two private builders
' then take them one at a time from a working list, each building a text fragment. A placeholder
' token marks where the next condition is spliced in, and it is blanked once the text is complete.
Imports RnD.Common
Imports RndModel = RnD.Model
Imports RF = RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports System.Text

Namespace Common
    Public Class WhereUsedComponentQueryHelper

        Private ReadOnly mSpIiComp As String = GetType(RndModel.EF.RndvSpIiComp).Name
        Private ReadOnly mSpIiCompAu As String = GetType(RndModel.EF.RndvSpIiCompAu).Name
        ''' <summary>
        ''' Alias of the outer query row. Attribute conditions written against it are rewritten to
        ''' use the subquery alias.
        ''' </summary>
        Private Const mMainQueryAlias As String = "EntityObject"
        Private ReadOnly mCompAlias As String = "ComputedComp"
        Private ReadOnly mInjectPlaceholder As String = "_placeholder_"
        ''' <summary>
        ''' A filter counts as where-used when its ColumnType is one of these two entity type names.
        ''' </summary>
        Public ReadOnly WhereUsedColumnTypes As New List(Of String)({GetType(RndModel.EF.RndvSpIiComp).Name, GetType(RndModel.EF.RndvSpIiCompAu).Name})
        Public Sub CreateWhereUsedComponentFilters(ByRef aFilters As List(Of RF.Model.TaskFilterDTO), aWhere As StringBuilder, aQueryHelper As QueryHelper, Optional aIsPartialExpression As Boolean = False, Optional aDynamicQueryHelper As DynamicQueryHelper = Nothing)
            ' Only filters with a non-empty value are taken. They are removed from the ByRef list
            ' so the caller does not process them again.
            Dim lWhereUsedFilters = aFilters.Where(Function(x) Not String.IsNullOrEmpty(x.Value) AndAlso WhereUsedColumnTypes.Contains(x.ColumnType)).ToList()
            If lWhereUsedFilters.Any Then
                For Each lFilter In lWhereUsedFilters
                    aFilters.Remove(lFilter)
                Next

                Dim lMainFilter = $"EXISTS (SELECT VALUE {mCompAlias} FROM {mMainQueryAlias}.{mSpIiComp} as {mCompAlias} {mInjectPlaceholder})"

                ' Both builders take items out of lWhereUsedFilters, and component filters are
                ' built first.
                Dim compFilters = CreateMainComponentFilter(lWhereUsedFilters, aQueryHelper)
                Dim attributeFilter = CreateAttributeFilter(lWhereUsedFilters, aQueryHelper, aDynamicQueryHelper)
                ' When only attribute conditions exist, a WHERE is added for them. When only
                ' component conditions exist, or neither, the component text is used as it is.
                ' When both exist, they are joined with AND.
                If String.IsNullOrEmpty(compFilters) AndAlso Not String.IsNullOrEmpty(attributeFilter) Then
                    lMainFilter = Replace(lMainFilter, mInjectPlaceholder, $"WHERE {attributeFilter}")
                ElseIf String.IsNullOrEmpty(attributeFilter) Then
                    lMainFilter = Replace(lMainFilter, mInjectPlaceholder, compFilters)
                Else
                    lMainFilter = Replace(lMainFilter, mInjectPlaceholder, $" {compFilters} AND {attributeFilter}")
                End If
                lMainFilter = Replace(lMainFilter, mInjectPlaceholder, "")

                ' An empty builder starts with WHERE, unless the caller is composing a partial
                ' expression. Otherwise the subquery is ANDed onto the existing conditions.
                If aWhere.Length = 0 Then
                    If aIsPartialExpression Then
                        aWhere.AppendFormat("{0} ", lMainFilter)
                    Else
                        aWhere.AppendFormat(" WHERE {0} ", lMainFilter)
                    End If
                Else
                    aWhere.AppendFormat(" AND {0} ", lMainFilter)
                End If
            End If
        End Sub

        Private Function CreateAttributeFilter(aWhereUsedTaskKeys As List(Of RF.Model.TaskFilterDTO), aQueryHelper As QueryHelper, aDynamicQueryHelper As DynamicQueryHelper) As String
            Dim lFilter As String = ""
            ' Each pass removes one attribute filter, so the loop ends once none are left.
            While aWhereUsedTaskKeys.Any(Function(x) x.ColumnType = mSpIiCompAu)
                Dim lfirstFilter = GetFirstOrDefaultTaskKey(aWhereUsedTaskKeys, mSpIiCompAu)
                If lfirstFilter Is Nothing Then Exit While

                Dim lLocalizedPropertyName = GetLocalizedPropertyName(lfirstFilter.ColumnType, lfirstFilter.ColumnID)
                If String.IsNullOrEmpty(lLocalizedPropertyName) Then
                    lLocalizedPropertyName = RnD.Common.Utils.GetLocalizedPropertyName(lfirstFilter.ColumnType, lfirstFilter.ColumnID)
                End If
                Dim lWhereClauseComputed As New StringBuilder
                Dim lWhereclauseAU As StringBuilder = New StringBuilder
                Dim lValue = aQueryHelper.GetTypeSafeValue(lfirstFilter.ColumnType, lfirstFilter.ColumnID, lfirstFilter.Value)
                Dim lOperator = aQueryHelper.GetOperator(lfirstFilter.ColumnType, lValue, lfirstFilter.Operator)
                ' The value counts as numeric when the type-safe conversion produced a decimal or
                ' a double.
                Dim lIsNumericColumn = (lValue.DecimalValue IsNot Nothing OrElse lValue.DoubleValue IsNot Nothing)

                ' The dynamic helper writes the condition for this filter into lWhereclauseAU.
                aDynamicQueryHelper.FilterOnChildObjects(lfirstFilter, aQueryHelper, lValue, lfirstFilter.ColumnID, lIsNumericColumn, lOperator, "RndvSp", lWhereclauseAU, True)

                ' Each new condition goes in front of the placeholder. After two filters the text
                ' reads "c1  AND c2 _placeholder_".
                If String.IsNullOrEmpty(lFilter) Then
                    lFilter = $"{lWhereclauseAU.ToString()} {mInjectPlaceholder}"
                Else
                    lFilter = Replace(lFilter, mInjectPlaceholder, $" AND {lWhereclauseAU.ToString()} {mInjectPlaceholder}")
                End If
            End While

            lFilter = Replace(lFilter, mInjectPlaceholder, "")
            ' Conditions are produced against the outer alias and must refer to the subquery row
            ' instead.
            lFilter = Replace(lFilter, mMainQueryAlias, mCompAlias)
            Return lFilter
        End Function

        Private Function CreateMainComponentFilter(aWhereUsedTaskKeys As List(Of RF.Model.TaskFilterDTO), aQueryHelper As QueryHelper) As String
            Dim lFilter As String = ""
            ' Each pass removes one component filter, so Continue While further down cannot loop
            ' forever.
            While aWhereUsedTaskKeys.Any(Function(x) x.ColumnType = mSpIiComp)
                Dim lfirstFilter = GetFirstOrDefaultTaskKey(aWhereUsedTaskKeys, mSpIiComp)
                If lfirstFilter Is Nothing Then Exit While

                Dim lValue = aQueryHelper.GetTypeSafeValue(lfirstFilter.ColumnType, lfirstFilter.ColumnID, lfirstFilter.Value)
                Dim lOperator = aQueryHelper.GetOperator(lfirstFilter.ColumnType, lValue, lfirstFilter.Operator)
                Dim lIsNumericColumn = (lValue.DecimalValue IsNot Nothing OrElse lValue.DoubleValue IsNot Nothing)
                Dim lLocalizedPropertyName = GetLocalizedPropertyName(lfirstFilter.ColumnType, lfirstFilter.ColumnID)
                If String.IsNullOrEmpty(lLocalizedPropertyName) Then
                    ' Enum-valued filters compare against the ColumnID plus "_str" column instead
                    ' of the raw value.
                    lLocalizedPropertyName = If(lValue.IsEnum, $"{lfirstFilter.ColumnID}_str", RnD.Common.Utils.GetLocalizedPropertyName(lfirstFilter.ColumnType, lfirstFilter.ColumnID))
                End If

                Dim lWhereClauseComputed As New StringBuilder

                ' Only SHORT_DESC, DESCRIPTION and QUANTITY produce conditions. Other component
                ' columns are dropped, since they were already taken from the list.
                If Not lfirstFilter.ColumnID = RnD.Common.Utils.GetPropertyName(Of RndModel.EF.RndvSpIiComp, String)(Function(x) x.SHORT_DESC) AndAlso
                    Not lfirstFilter.ColumnID = RnD.Common.Utils.GetPropertyName(Of RndModel.EF.RndvSpIiComp, String)(Function(x) x.DESCRIPTION) AndAlso
                    Not lfirstFilter.ColumnID = RnD.Common.Utils.GetPropertyName(Of RndModel.EF.RndvSpIiComp, Decimal?)(Function(x) x.QUANTITY) Then
                    Continue While

                End If

                lWhereClauseComputed = lWhereClauseComputed.AppendWhereClause(mCompAlias, lLocalizedPropertyName, lOperator, aQueryHelper.CreateObjectParameter(lValue), lIsNumericColumn, "AND", False)

                If String.IsNullOrEmpty(lFilter) Then
                    lFilter = lWhereClauseComputed.ToString()
                Else
                    ' Later fragments have their WHERE turned into AND so they chain onto the
                    ' first one.
                    lFilter &= lWhereClauseComputed.ToString().Replace("WHERE", " AND ")
                End If
            End While
            Return lFilter
        End Function

        Private Function GetLocalizedPropertyName(aType As String, aProperty As String) As String
            ' For either where-used type, SHORT_DESC becomes SHORT_DESC_COMPUTED and DESCRIPTION
            ' becomes DESCRIPTION_COMPUTED. Anything else returns Nothing, so callers fall back to
            ' the shared lookup.
            If aProperty = "SHORT_DESC" OrElse aProperty = "DESCRIPTION" Then
                If WhereUsedColumnTypes.Contains(aType) Then
                    Return $"{aProperty}_COMPUTED"
                End If
            End If
            Return Nothing
        End Function

        Private Function GetFirstOrDefaultTaskKey(aTaskKeys As List(Of RF.Model.TaskFilterDTO), aColumnType As String) As RF.Model.TaskFilterDTO
            ' Removing the match means repeated calls walk through the filters of one type in list
            ' order.
            Dim lResult = aTaskKeys.FirstOrDefault(Function(x) x.ColumnType = aColumnType)
            If lResult IsNot Nothing Then
                aTaskKeys.Remove(lResult)
            End If
            Return lResult
        End Function
    End Class
End Namespace
