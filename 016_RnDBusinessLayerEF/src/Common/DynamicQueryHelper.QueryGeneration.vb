' Builds the Entity SQL text for a dynamic query over entity type T: a SELECT VALUE head, a FROM
' clause with optional extra sources, a WHERE clause from task filters, and an ORDER BY clause.
' BuildSortingClause parses the sort string into OrderByInfo entries and sends each one to one of
' three emitters: OrderByChildObjects for filterable child entities, OrderByComputedProperty for
' columns of another entity, or OrderByStandardProperty. OrderByChildObjects appends a LEFT JOIN
' to the FROM builder, so the base FROM text must already be in that builder before sorting runs.
' Parameters are registered on the passed QueryHelper, so the generated text relies on that
' helper's parameters.
Imports System.Text
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Common.Enum
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Task.Expression
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.SearchGroup
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.MetaData
Imports RnD.Customizations.Interfaces
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Security
Imports System.Configuration
Imports RnD.BusinessLayer.EF.Common.Constants
Imports RnD.BusinessLayer.Interfaces.TaskViews
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Extensions


Namespace Common
    Partial Public Class DynamicQueryHelper

#Region "Constants"

#End Region

#Region "Variables"
#End Region

#Region "Query Generation"

        ''' <summary>
        ''' Each sort entry adds a comma-terminated fragment to lOrderBy, and the trailing comma is
        ''' cut off at the end; aFrom is passed through because child-object sorts need an extra
        ''' join.
        ''' </summary>
        Private Function BuildSortingClause(Of T)(lQueryHelper As QueryHelper, aOrderBy As String, aFrom As StringBuilder) As String
            Dim lType As Type = GetType(T)
            Dim lOrderBy As New StringBuilderHelper()
            lOrderBy.sb.Append(" ORDER BY ")
            ' With no sort requested, the first property key of T is used, so results still come
            ' back in a stable order.
            If String.IsNullOrWhiteSpace(aOrderBy) Then
                aOrderBy = GetPropertyKeys(lType).FirstOrDefault()
            End If
            Dim lSorts As List(Of OrderByInfo) = PrepareSorting(aOrderBy, lType.Name)
            For Each lSort As OrderByInfo In lSorts
                Dim tmpString As String = lSort.ColumnType
                Dim IsChildCustomizationEntity = False
                ' Sort columns carrying this material customization marker are redirected to
                ' RndvMaterialAu with property "MA". They are flagged so they skip the
                ' child-object branch even when that entity is filterable.
                If tmpString.Contains("MA_RndvMaterial_RndvMaterialAu") Then
                    lSort.ColumnType = "RndvMaterialAu"
                    lSort.PropertyName = "MA"
                    IsChildCustomizationEntity = True
                End If

                Dim EntityMetaData As EntityMetaData = GetEntityMetaData(lSort.ColumnType)

                ' An unknown column type is logged and skipped, so that key is left out of the
                ' ORDER BY rather than failing the query.
                If EntityMetaData Is Nothing Then
                    Log.ErrorFormat("Bad configuration of Task Key. ColumnType '{0}' is not a valid entity.", lSort.ColumnType)
                    Continue For
                End If

                ''If the TaskKey has the ColumnType which inherits from IFilterableEntity, then need to add the Aggregate join
                If GetType(IFilterableEntity).IsAssignableFrom(EntityMetaData.Type) AndAlso Not IsChildCustomizationEntity Then
                    ' Filterable entities are sorted through an aggregated join keyed on T's
                    ' property keys.
                    OrderByChildObjects(lOrderBy.sb, aFrom, lSort, GetPropertyKeys(lType), lQueryHelper)
                    Continue For
                End If

                ''If the TaskKey Column Type is not the same as the Entity on which query is run, then it is a ComputedProperty
                If Not String.Equals(lSort.ColumnType, lType.Name) Then
                    ' A column type different from the queried entity means the value lives on
                    ' another entity and must be reached through a mapping subquery.
                    OrderByComputedProperty(lOrderBy, lType.Name, lSort, lQueryHelper)
                    Continue For
                End If
                OrderByStandardProperty(lOrderBy, lSort)
            Next

            Return lOrderBy.GetStringUntilLastComma()
        End Function


        ''' <summary>
        ''' Builds the ObjectQuery Without any Sorting
        ''' </summary>
        ''' <typeparam name="T">Entity type</typeparam>
        ''' <param name="lSelect">Select</param>
        ''' <param name="aTaskFilters">Filters aplied by tasks.</param>
        ''' <param name="lQueryHelper">query helper</param>
        ''' <param name="lWhere">Where</param>
        ''' <param name="lFrom">From-Join</param>
        Private Sub BuildQueryWithoutSorting(Of T)(ByRef lSelect As StringBuilder, aTaskFilters As Task.Expression.Expression,
                                                   lQueryHelper As QueryHelper, ByRef lWhere As StringBuilder, ByRef lFrom As StringBuilder,
                                                   ByRef aAdditionalSubQuery As StringBuilder,
                                                   Optional aWorkspaceId? As Decimal = Nothing)
            ' The alias EntityName set here is also the alias used by the FROM clause and by every
            ' WHERE and ORDER BY fragment.
            lSelect.AppendFormat("SELECT VALUE {0}", EntityName)

            ''Build the where clause
            lWhere = BuildWhereClauseForFiltering(Of T)(aTaskFilters, lQueryHelper, lWhere, aAdditionalSubQuery, aWorkspaceId)

            ''Build the from Join Clause
            If aAdditionalSubQuery.Length > 0 Then
                ' Extra sources follow the main entity in a comma-separated source list.
                lFrom.AppendFormat(" FROM RnDConnection.{0} AS {1}, {2}", GetType(T).Name, EntityName, aAdditionalSubQuery.ToString())
            Else
                lFrom.AppendFormat(" FROM RnDConnection.{0} AS {1}", GetType(T).Name, EntityName)
            End If
        End Sub

        ''' <summary>
        ''' Same flow as the overload above, but for a list of TaskFilterDTO filters and without a
        ''' workspace id.
        ''' </summary>
        Private Sub BuildQueryWithoutSorting(Of T)(ByRef lSelect As StringBuilder, aTaskFilters As IEnumerable(Of TaskFilterDTO),
                                                   aQueryHelper As QueryHelper, ByRef aWhere As StringBuilder, ByRef aFrom As StringBuilder,
                                                   ByRef aAdditionalSubQuery As StringBuilder)
            lSelect.AppendFormat("SELECT VALUE {0}", EntityName)

            ''Build the where clause
            aWhere = BuildWhereClauseForFiltering(Of T)(aTaskFilters, aQueryHelper, aWhere, aAdditionalSubQuery)

            ''Build the from Join Clause
            If aAdditionalSubQuery.Length > 0 Then
                aFrom.AppendFormat(" FROM RnDConnection.{0} AS {1}, {2}", GetType(T).Name, EntityName,
                                   aAdditionalSubQuery.ToString())
            Else
                aFrom.AppendFormat(" FROM RnDConnection.{0} AS {1}", GetType(T).Name, EntityName)
            End If
        End Sub

        ''' <summary>
        ''' Emits an ORDER BY term for a property of another entity as a correlated ANYELEMENT
        ''' subquery. ANYELEMENT takes a single value from the DISTINCT set, so several matching
        ''' rows do not break the sort. Nothing is emitted when no mapping is found.
        ''' </summary>
        Private Sub OrderByComputedProperty(ByRef lOrderBy As StringBuilderHelper, lEntityTypeName As String, lSort As OrderByInfo, lQueryHelper As QueryHelper)

            Dim mappingTuple As Tuple(Of String, String, String, String) = Nothing

            ''This will find the first match and select that tuple
            lSort.PropertyName = GetLocalizedPropertyName(lSort.ColumnType, lSort.PropertyName)

            ''Check if there is anything in the additional property
            If lSort.AdditionalPropertyName IsNot Nothing Then
                ' With an additional property the five-part mapping must match; it is then reduced
                ' to the same four-part shape as a plain mapping.
                Dim tmpMapping = EntityMappingWithAdditionalProperty.Find(
                    Function(x) x.Item1 = lEntityTypeName AndAlso
                                x.Item2 = lSort.ColumnType AndAlso
                                x.Item3 = lSort.PropertyName AndAlso
                                x.Item4 = lSort.AdditionalType AndAlso
                                x.Item5 = lSort.AdditionalPropertyName)
                If tmpMapping IsNot Nothing Then
                    mappingTuple = Tuple.Create(tmpMapping.Item1, tmpMapping.Item2, tmpMapping.Item3, tmpMapping.Item4)
                End If
            Else
                mappingTuple = EntityMapping.Find(Function(x) x.Item1 = lEntityTypeName AndAlso
                                                              x.Item2 = lSort.ColumnType AndAlso
                                                              x.Item3 = lSort.PropertyName AndAlso
                                                              x.Item4 = lSort.AdditionalType)
            End If

            ''Empty values get a substitute value so that they are sorted after all other values.
            ''For strings a high text value is used, for decimals a large number; other types have
            ''none and are sorted as they are.
            Dim lNullSortValue As String = String.Empty
            ' The property's type picks the null substitute; types other than String and Decimal
            ' get none and are not wrapped in CASE.
            Dim lType As Type = lQueryHelper.GetTypeOfProperty(lSort.ColumnType, lSort.PropertyName)
            If lType = GetType(String) Then
                lNullSortValue = "'ZZZZZZZZZZZZZZZZZ'"
            ElseIf lType = GetType(Decimal) OrElse lType = GetType(Decimal?) Then
                lNullSortValue = "99999999999999999"
            End If


            If mappingTuple IsNot Nothing Then
                Dim lCompProp As String = mappingTuple.Item3
                Dim lCurrId As String = mappingTuple.Item4
                ' Item3 is used as the column on the queried entity and Item4 as the column on the
                ' other entity. With ColumnType Code, property Name, Item3 CodeId and Item4 Id
                ' this gives ANYELEMENT(SELECT VALUE DISTINCT a.Name FROM RnDConnection.Code AS a
                ' WHERE e.CodeId = a.Id), with a as ComputedAlias and e as EntityName.
                Dim lOrderByClause As String = String.Format(" ANYELEMENT(SELECT VALUE DISTINCT {0}.{1} FROM RnDConnection.{2} AS {0} " &
                                                           "WHERE {3}.{4} = {0}.{5}) ",
                                                           ComputedAlias, lSort.PropertyName, lSort.ColumnType, EntityName, lCompProp, lCurrId)
                ' Descending keys, and keys with no null substitute, emit the bare expression.
                ' Other ascending keys are wrapped in a CASE so that null is replaced by
                ' lNullSortValue and sorts after real values.
                If lSort.Direction = SortDirection.Descending OrElse lNullSortValue.Length = 0 Then
                    lOrderBy.sb.Append(lOrderByClause).Append(If(lSort.Direction = SortDirection.Descending, "DESC,", ","))
                Else
                    ' The subquery text appears twice, once for the null test and once for the
                    ' value, so the CASE term has a fallback for empty results.
                    lOrderBy.sb.Append(" (CASE WHEN ")
                    lOrderBy.sb.Append(lOrderByClause).AppendFormat(" IS NULL THEN {0} ELSE ", lNullSortValue)
                    lOrderBy.sb.Append(lOrderByClause).Append(" END), ")

                    lOrderBy.HasCase = True
                End If
            Else

                ''Scenarios where (property is child property of the 1st level join table in that case find the 2nd join table and perform (Ex., Code.Revision
                ''where Code.Requirement and CodeRevision has Requirement property and where Code and CodeRevision are 2 entities
                Dim tmp2ndLevelMapping = EntityMapping.Find(Function(x) x.Item1 = lEntityTypeName AndAlso
                                                                        x.Item2 = lSort.ColumnType AndAlso
                                                                        x.Item4 = lSort.AdditionalType)
                If tmp2ndLevelMapping IsNot Nothing Then
                    Dim EntityOfProperty As String = tmp2ndLevelMapping.Item2

                    Dim lCompProp As String = tmp2ndLevelMapping.Item3
                    Dim lCurrId As String = tmp2ndLevelMapping.Item4

                    ' A second mapping is looked up with the first mapping's target entity as its
                    ' source; it supplies the join column and id used in the nested subquery.
                    Dim tmp3rdLevelMapping = EntityMapping.Find(Function(x) x.Item1 = EntityOfProperty AndAlso
                                                                            x.Item2 = lSort.ColumnType)
                    ' If either mapping is missing, this sort key produces nothing.
                    If tmp3rdLevelMapping IsNot Nothing Then
                        Dim lJoinToEntity As String = tmp3rdLevelMapping.Item3
                        Dim lJoinToEntityId As String = tmp3rdLevelMapping.Item4

                        ' The inner query collects join values from EntityOfProperty rows tied to
                        ' the current entity. The outer query picks the sort property from rows of
                        ' ColumnType whose id is in that set.
                        Dim lOrderByClause As String = String.Format(
                            " ANYELEMENT(SELECT VALUE DISTINCT {0}.{1} FROM RnDConnection.{2} AS {0} " &
                            "WHERE {0}.{3} IN (SELECT VALUE DISTINCT {4}.{8} FROM RnDConnection.{5} AS {4} " &
                            "WHERE {4}.{9}={7}.{6})) ",
                            SecondLevelComputedAlias, lSort.PropertyName, lSort.ColumnType, lJoinToEntityId, ComputedAlias,
                            EntityOfProperty, lCompProp, EntityName, lJoinToEntity, lCurrId)

                        If lSort.Direction = SortDirection.Descending OrElse lNullSortValue.Length = 0 Then
                            lOrderBy.sb.Append(lOrderByClause).Append(If(lSort.Direction = SortDirection.Descending, "DESC,", ","))
                        Else
                            lOrderBy.sb.Append(" (CASE WHEN ")
                            lOrderBy.sb.Append(lOrderByClause).AppendFormat(" IS NULL THEN {0} ELSE ", lNullSortValue)
                            lOrderBy.sb.Append(lOrderByClause).Append(" END), ")

                            lOrderBy.HasCase = True
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Sorts by a child entity's display value: it adds a LEFT JOIN to a grouped subquery that
        ''' takes MIN of that value per key set, limited by HAVING to the child id given in
        ''' PropertyName. It then orders by the joined column.
        ''' </summary>
        Private Sub OrderByChildObjects(aOrderByBuilder As StringBuilder, aFromBuilder As StringBuilder, aSort As OrderByInfo,
                                        aJoinKeys As IEnumerable(Of String), aQueryHelper As QueryHelper)

            Dim lAggJoinBuilder As New StringBuilder()

            lAggJoinBuilder.AppendFormat("{0} ", " LEFT JOIN")
            lAggJoinBuilder.Append("(SELECT ")

            ' T's key columns are projected so the ON clause can match the subquery rows back to
            ' the outer entity.
            For Each lKey As String In aJoinKeys
                lAggJoinBuilder.AppendFormat("{0}.{1}, ", "AggregateAlias", lKey)
            Next
            Dim lSelectJoinPropertyNames As PropertyNamesForFiltering = GetChildObjectPropertyNames(aSort.ColumnType)
            ' The value name may be a dotted path; in that case its second segment becomes the
            ' column alias, so "Unit.Name" is projected AS Name.
            Dim lOrderByChildProp As String = lSelectJoinPropertyNames.GetEntityValueName(mSession)
            Dim lOrderByChildPropArray As String() = Nothing
            If lOrderByChildProp.Contains(".") Then
                lOrderByChildPropArray = lOrderByChildProp.Split(CType(".", Char))
                lAggJoinBuilder.AppendFormat("MIN({0}.{1}) AS {2} ", "AggregateAlias", lOrderByChildProp, lOrderByChildPropArray(1))
            Else
                lAggJoinBuilder.AppendFormat("MIN({0}.{1}) AS {1} ", "AggregateAlias", lOrderByChildProp)
            End If

            lAggJoinBuilder.AppendFormat("FROM RnDConnection.{0} AS {1} ", aSort.ColumnType, "AggregateAlias")

            'Join Keys
            lAggJoinBuilder.Append("GROUP BY ")

            ' Grouping by the key columns plus the child id makes MIN yield one value per outer
            ' row and child id.
            For Each lKey As String In aJoinKeys
                lAggJoinBuilder.AppendFormat("{0}.{1}, ", "AggregateAlias", lKey)
            Next
            lAggJoinBuilder.AppendFormat("{0}.{1} ", "AggregateAlias", lSelectJoinPropertyNames.EntityIdName)

            lAggJoinBuilder.Append("HAVING ")

            ' The alias includes the child id from PropertyName, so sorts on different child ids
            ' get separate joins.
            Dim lAlias As String = String.Format("{0}{1}", NavigationAlias, aSort.PropertyName)
            ' PropertyName must parse as a decimal; Decimal.Parse throws on any other text. The id
            ' is passed as an object parameter, not as literal text.
            lAggJoinBuilder.AppendFormat("{0}.{1} = {2}) AS {3} ON ", "AggregateAlias", lSelectJoinPropertyNames.EntityIdName,
                                         aQueryHelper.CreateObjectParameter(Decimal.Parse(aSort.PropertyName)), lAlias)


            ' Each key is equated between the outer entity and the joined alias, and each
            ' condition is followed by " AND ".
            For Each lKey As String In aJoinKeys
                lAggJoinBuilder.AppendFormat("{0}.{1} = {2}.{1}{3}", EntityName, lKey, lAlias, " AND ")
            Next

            ' Removes the separator after the last key condition, leaving a valid ON clause.
            lAggJoinBuilder.Remove(lAggJoinBuilder.ToString().LastIndexOf(" AND ", StringComparison.InvariantCulture), " AND ".Length)

            aFromBuilder.Append(lAggJoinBuilder.ToString())

            If lOrderByChildProp.Contains(".") Then
                ' Ascending sorts write an empty direction, giving "alias.column ,"; the caller
                ' trims the final comma.
                aOrderByBuilder.AppendFormat("{0}.{1} {2},", lAlias, lOrderByChildPropArray(1),
                                                 If(aSort.Direction = SortDirection.Descending, "DESC", String.Empty))
            Else
                aOrderByBuilder.AppendFormat("{0}.{1} {2},", lAlias, lOrderByChildProp,
                                                 If(aSort.Direction = SortDirection.Descending, "DESC", String.Empty))
            End If
        End Sub

#End Region
    End Class
End Namespace
