' Turns task filters into the text of a WHERE clause for a dynamic query over entity type T. A
' filter tree (an Expression of Groups, KeySequences and Keys) is optimized and walked
' recursively. Each leaf key is copied into a TaskFilterDTO and sent to the list overload, which
' works out a type-safe value, an operator and a column name, then hands the key to one FilterOn
' helper chosen by entity kind and column. BuildFinalWhereClause joins the resulting partial
' expression with an optional workspace restriction. The StringBuilders are shared by reference,
' so text appended inside helpers is visible to the callers that passed them in.
Imports System.Text
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Common.Exceptions
Imports RnD.Common.Extensions
Imports RnD.Common.Interfaces
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Task.Expression
Imports RnD.BusinessLayer.EF.Model.Common
Imports RnD.BusinessLayer.EF.ModelDTO
Imports RnD.Common.MetaData
Imports RnD.Common.Caching
Imports RnD.Model.EF.MetaData

Namespace Common
Partial Public Class DynamicQueryHelper

    'will hold the joins if any are necessary for the task keys 

    Private Function BuildWhereClauseForFiltering(Of T)(aTaskFilters As IEnumerable(Of TaskFilterDTO), lQueryHelper As QueryHelper, ByVal lWhere As StringBuilder, ByRef aAdditionalSubQuery As StringBuilder, Optional ByVal aIsPartialExpression As Boolean = False) As StringBuilder
        ' Filters whose Value is null or empty are dropped entirely and produce no clause. The
        ' rest are sorted by ColumnType, so clauses for the same entity type end up next to each
        ' other.
        Dim lFilteredTaskKeys = (From x In aTaskFilters
                                 Where (Not String.IsNullOrEmpty(x.Value))).ToList.OrderBy(Function(x) x.ColumnType).ToList()

        ' Both where-used helpers get the filtered list and the builder before the loop runs, so
        ' anything they append comes before the per-key clauses.
        WhereUsedParameter.CreateWhereUsedParameterFilters(lFilteredTaskKeys, lWhere, lQueryHelper, aIsPartialExpression)

        WhereUsedComponent.CreateWhereUsedComponentFilters(lFilteredTaskKeys, lWhere, lQueryHelper, aIsPartialExpression, Me)

        'parse each filter and make the appropriate WHERE clause
        For Each lTaskKey As TaskFilterDTO In lFilteredTaskKeys
            Dim lValueList = New List(Of Value)
            Dim lIsDecimalValue As Boolean
            Dim lOperator As String
            Dim lColumnName As String
            Dim lValue As Value
            ' Any ColumnType containing this material marker is rewritten to the plain
            ' RndvMaterialAu type before the metadata lookup and dispatch below.
            If (lTaskKey.ColumnType.Contains("MA_RndvMaterial_RndvMaterialAu")) Then
                lTaskKey.ColumnType = "RndvMaterialAu"
            End If

            'in case we have an eq operator with an OR condition changes them to IN
            If lTaskKey.Operator = "eq" And lTaskKey.Value.Contains(",") OrElse mJoinStatementsForTaskKey.Any(Function(x) x.FilterProperties.Contains(lTaskKey.ColumnID)) Then
                ' lValue is left holding the last split value, and that value is what the IsEnum
                ' check and the single-value helpers below see.
                Dim lArray() As String = lTaskKey.Value.Split(","c)
                For Each lForOneValue As String In lArray
                    lValue = lQueryHelper.GetTypeSafeValue(lTaskKey.ColumnType, lTaskKey.ColumnID, lForOneValue)
                    lValueList.Add(lValue)
                Next

                lOperator = "IN"

                If lTaskKey.Operator = "<>" OrElse lTaskKey.Operator = "doesnotcontain" Then
                    lOperator = "NOT " & lOperator
                End If

                ' The list path always marks the filter as decimal, whatever types
                ' GetTypeSafeValue returned for the items.
                lIsDecimalValue = True
            Else
                lValue = lQueryHelper.GetTypeSafeValue(lTaskKey.ColumnType, lTaskKey.ColumnID, lTaskKey.Value)
                lOperator = lQueryHelper.GetOperator(lTaskKey.ColumnType, lValue, lTaskKey.Operator)
                ' On the single-value path, the decimal flag is set only when the typed value
                ' carries a decimal or a double.
                lIsDecimalValue = lValue.DecimalValue.HasValue OrElse lValue.DoubleValue.HasValue
            End If

            ' Enum values are compared against the "_str" companion column, for example ColumnID
            ' "STATUS" becomes "STATUS_str". Other values use the localized property name.
            If lValue.IsEnum Then
                lColumnName = String.Concat(lTaskKey.ColumnID, "_str")
            Else
                lColumnName = Global.RnD.Common.Utils.GetLocalizedPropertyName(lTaskKey.ColumnType, lTaskKey.ColumnID)
            End If

            Dim lEntityMetaData = ReflectionHelper.GetEntityMetaData(lTaskKey.ColumnType)
            ' A ColumnType with no entity metadata is logged and skipped, so one bad key does not
            ' stop the remaining filters.
            If lEntityMetaData Is Nothing Then
                Log.ErrorFormat("Bad configuration of Task Key. ColumnType '{0}' is not a valid entity.", lTaskKey.ColumnType)
                Continue For
            End If

            ' The simple type name of T, for example "RndvPc". The checks below compare ColumnType
            ' against it.
            Dim lEntityName As String = GetType(T).Name


            'If the entity implements IFilterable interface then 
            'use the extender method filter
            If GetType(IFilterableEntity).IsAssignableFrom(lEntityMetaData.Type) Then
                FilterOnChildObjects(lTaskKey, lQueryHelper, lValue, lColumnName, lIsDecimalValue, lOperator, lEntityName, lWhere, aIsPartialExpression)
                Continue For
            End If

            'get the attribute 'USERNAME' of the entity user.
            If lTaskKey.ColumnType.Equals("RndvUs", StringComparison.OrdinalIgnoreCase) AndAlso lColumnName.Equals("USERNAME", StringComparison.OrdinalIgnoreCase) Then
                FilterOnUsernameProperty(lTaskKey, lQueryHelper, lValue, lWhere, aIsPartialExpression)
                Continue For
            End If

            'username for executor and planned_executor
            If lTaskKey.ColumnType.Equals("RndvUs", StringComparison.OrdinalIgnoreCase) AndAlso (lColumnName.Equals("USERNAME-Executor", StringComparison.OrdinalIgnoreCase) OrElse lColumnName.Equals("USERNAME-PlannedExecutor", StringComparison.OrdinalIgnoreCase)) Then
                FilterOnExecutorProperty(lTaskKey, lQueryHelper, lValue, lWhere, aIsPartialExpression)
                Continue For
            End If

            'compare the ColumnType in upper case so that it works also if it is written as is in the db 'RNDVSP'
            If String.Equals(lTaskKey.ColumnType.ToUpper, lEntityName.ToUpper) = False Then
                FilterOnComputedProperty(lTaskKey, lQueryHelper, lValue, lIsDecimalValue, lOperator, lEntityName, lWhere, aIsPartialExpression)
                Continue For
            End If

            ' The column name is matched without regard to case, but the entity name must be
            ' exactly "RndvPc". Only this helper receives aAdditionalSubQuery.
            If lEntityName = "RndvPc" AndAlso lColumnName.ToLower.Equals("PC_OBJ_DESCRIPTION".ToLower) Then
                FilterOnPriceDescriptionProperty(lTaskKey, lQueryHelper, lValue, lIsDecimalValue, lOperator, lEntityName, lWhere, aAdditionalSubQuery, aIsPartialExpression)
                Continue For
            End If

            'compare the ColumnType in upper case so that it works also if it is written as is in the db 'RNDVSP'
            If String.Equals(lTaskKey.ColumnType.ToUpper, lEntityName.ToUpper) Then
                ' Only "IN" and "NOT IN" use the list overload; every other operator passes the
                ' single value.
                If lOperator.Equals("IN") OrElse lOperator.Equals("NOT IN") Then
                    ' The list overload passes every split value as one object parameter.
                    FilterOnStandardProperty(lTaskKey, lQueryHelper, lValueList, lColumnName, lIsDecimalValue, lOperator, lWhere, aIsPartialExpression)
                    Continue For
                End If

                ' At this point ColumnType always equals T's name, because a mismatch has already
                ' continued the loop above.
                FilterOnStandardProperty(Of T)(lTaskKey, lQueryHelper, lValue, lColumnName, lIsDecimalValue, lOperator, lEntityName, lWhere, aIsPartialExpression)
                Continue For
            End If
        Next

        Return lWhere
    End Function

    ''' <summary>
    ''' With no workspace and an empty partial expression, aWhere is returned untouched. With no
    ''' workspace, only the partial expression is appended after WHERE. Otherwise the query is also
    ''' restricted to workspace content.
    ''' </summary>
    Private Function BuildFinalWhereClause(Of T)(ByRef aWhere As StringBuilder, aPartialWhereExpression As StringBuilder, Optional aWorkspaceId As Decimal? = Nothing) As StringBuilder
        If aWorkspaceId Is Nothing AndAlso aPartialWhereExpression.Length = 0 Then
            Return aWhere
        ElseIf aWorkspaceId Is Nothing Then
            aWhere.Append(String.Format(" WHERE {0} ", aPartialWhereExpression.ToString))
            Return aWhere
        End If

        Dim lWorkspaceId As Decimal = aWorkspaceId.Value
        Dim lWpContent = "RndvWpContent"
        Dim lToWsAlias = "WP"
        Dim lObjectType = "OBJECT_TYPE"
        Dim lUniqueId = "UNIQUE_ID"
        Dim lEntityName As String = GetType(T).Name
        Dim lObjectTypeVal = String.Format("'{0}'", lEntityName)
        Dim lFromColumn As String
        ' Picks the column of T that is compared against the workspace content's UNIQUE_ID. Entity
        ' types without an entry here cause a BusinessException.
        Select Case lEntityName
            Case "RndvSc"
                lFromColumn = "SC"
            Case "RndvRq"
                lFromColumn = "RQ"
            Case "RndvSp"
                lFromColumn = "UNIQUE_ID"
            Case Else
                Throw New BusinessException(String.Format("Search in Workspace is not supported for '{0}'!", lEntityName))
        End Select

        ' Example: T = RndvSc and workspace 5 give "{EntityName}.SC IN (SELECT VALUE
        ' {WorkspaceName}.UNIQUE_ID FROM RnDConnection.RndvWpContent AS {WorkspaceName} WHERE
        ' {WorkspaceName}.WP = 5 AND {WorkspaceName}.OBJECT_TYPE = 'RndvSc')".
        Dim lLinqToSearchInWorkspace As String = String.Format("{0}.{1} IN (SELECT VALUE {4}.{2} FROM RnDConnection.{3} AS {4} WHERE {4}.{5} = {6} AND {4}.{7} = {8})", EntityName, lFromColumn, lUniqueId, lWpContent, WorkspaceName, lToWsAlias, lWorkspaceId.ToString, lObjectType, lObjectTypeVal)

        If aPartialWhereExpression.Length = 0 Then
            aWhere.AppendFormat(" WHERE {0} ", lLinqToSearchInWorkspace)
        Else
            ' The partial expression is wrapped in parentheses, so an OR inside it cannot escape
            ' the workspace AND.
            aWhere.AppendFormat(" WHERE {0} AND ({1}) ", lLinqToSearchInWorkspace, aPartialWhereExpression.ToString)
        End If
        Return aWhere
    End Function

    Private Function BuildWhereClauseForFiltering(Of T)(aTaskFilters As Expression, aQueryHelper As QueryHelper, ByVal aWhere As StringBuilder, ByRef aAdditionalSubQuery As StringBuilder, Optional aWorkspaceId As Decimal? = Nothing) As StringBuilder
        Dim lPartialWhereExpression = New StringBuilder
        ' Only a non-empty optimized tree is turned into text. Otherwise the final clause is built
        ' from an empty partial expression.
        Dim lSimplifiedExpression = aTaskFilters.Optimize

        If lSimplifiedExpression.Any Then
            lPartialWhereExpression = BuildWhereClauseForFiltering(Of T)(lSimplifiedExpression, aQueryHelper, aAdditionalSubQuery)
        End If

        Return BuildFinalWhereClause(Of T)(aWhere, lPartialWhereExpression, aWorkspaceId)
    End Function

    ''' <summary>
    ''' Builds text for one group level: each item after the first is prefixed with its own Logic,
    ''' nested groups recurse inside parentheses, and keys are rendered by the list overload.
    ''' </summary>
    Private Function BuildWhereClauseForFiltering(Of T)(aGroup As Group, aQueryHelper As QueryHelper, ByRef aAdditionalSubQuery As StringBuilder) As StringBuilder
        Dim lStringBuilder As New StringBuilder()
        For Each lItem As IExpressionItem In aGroup
            ' This is a reference comparison with the group's first item, which decides whether
            ' the Logic separator is written.
            If lItem IsNot aGroup.First Then
                lStringBuilder.Append(String.Format(" {0} ", lItem.Logic))
            End If

            If TypeOf lItem Is Group Then
                Dim lPartialWhereExpression As StringBuilder = BuildWhereClauseForFiltering(Of T)(DirectCast(lItem, Group), aQueryHelper, aAdditionalSubQuery)
                lStringBuilder.AppendFormat("({0})", lPartialWhereExpression)
            ElseIf TypeOf lItem Is KeySequence Then
                Dim lKeysList As New List(Of TaskFilterDTO)
                For Each lKey As TaskFilterDTO In (From k In CType(lItem, KeySequence) Select k.TaskKey).ToList()
                    ' Each key is mapped into a new DTO, so setting Logic to "And" changes only
                    ' the copy. Keys within one sequence then carry And, while the sequence as a
                    ' whole is joined by its own Logic.
                    Dim lTaskFilter = New TaskFilterDTO
                    CustomMapper.Map(lKey, lTaskFilter)
                    lTaskFilter.Logic = "And"
                    lKeysList.Add(lTaskFilter)
                Next

                ' A fresh builder is used with the partial flag set, so only this sequence's
                ' clauses are appended here.
                lStringBuilder.Append(BuildWhereClauseForFiltering(Of T)(lKeysList, aQueryHelper, New System.Text.StringBuilder, aAdditionalSubQuery, True).ToString)
            ElseIf TypeOf lItem Is Key Then
                Dim lKey = CType(lItem, Key).TaskKey
                Dim lTaskFilter = New TaskFilterDTO
                CustomMapper.Map(lKey, lTaskFilter)
                lTaskFilter.Logic = "And"
                Dim lPartialWhereExpression As String = BuildWhereClauseForFiltering(Of T)({lTaskFilter}.ToList(), aQueryHelper, New System.Text.StringBuilder, aAdditionalSubQuery, True).ToString
                lStringBuilder.Append(lPartialWhereExpression)
            End If
        Next
        Return lStringBuilder
    End Function

    ''' <summary>
    ''' This list overload is shared. It appends one clause whose parameter is built from all values
    ''' in lValueList, and assigns the builder returned by AppendWhereClause back to lWhere.
    ''' </summary>
    Private Shared Sub FilterOnStandardProperty(ByVal taskFilter As TaskFilterDTO, lQueryHelper As QueryHelper, lValueList As List(Of Value), ByVal lColumnId As String, ByVal lIsDecimalValue As Boolean, ByVal lOperator As String, ByRef lWhere As Text.StringBuilder, Optional aIsPartialExpression As Boolean = False)
        lWhere = lWhere.AppendWhereClause(EntityName, lColumnId, lOperator, lQueryHelper.CreateObjectParameter(lValueList), lIsDecimalValue, taskFilter.Logic, aIsPartialExpression)
    End Sub

End Class
End Namespace
