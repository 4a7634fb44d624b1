' Builds header lists from task filters and returns them as one sorted page of mapped rows, with
' an optional total count. The GetHeaders overloads turn a filter list and an optional
' filter-expression string into one Task.Expression.Expression, then build an IQueryable from it,
' project it to the DTO type and page it. BuildDynamicQuery composes the Entity SQL text from
' separate SELECT, FROM, WHERE and ORDER BY builders, which share one QueryHelper that collects
' the parameter values. The FROM text must be read only after the sorting clause is built. All
' database work goes through the shared session's context.
Imports System.Xml.Serialization
Imports KellermanSoftware.CompareNetObjects
Imports LorriVio.Logger
Imports RnD.AntlrFormulaParser
Imports RnD.BusinessLayer.EF.DynamicQueryBuilders
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.WorkFlow
Imports RnD.BusinessLayer.Interfaces.CustomTypes
Imports RnD.BusinessLayer.Interfaces.Enums
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.HeaderGrid
Imports RnD.BusinessLayer.Resources
Imports RnD.Common
Imports RnD.Common.Enumerables
Imports RnD.Customizations.Interfaces
Imports RnD.FormulaEvaluator.NCalc
Imports RnD.Model.EF
Imports RnD.SubstitutionSyntax
Imports RnD.SubstitutionSyntax.Interfaces
Imports LorriVio.SolverWrapper.Common
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.Entity.Core.Objects
Imports System.Data.Entity.Validation
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports RnD.BusinessLayer.EF.Common.Proxies
Imports RnD.Common.Helpers

Namespace Common
Partial Public Class DynamicQueryHelper

#Region "Fields"
    Private Const EntityName As String = "EntityObject"
    Friend Const NavigationAlias As String = "NavigationAlias"
    Private Const WorkspaceName As String = "Workspace"
    Private Const ComputedAlias As String = "ComputedAlias"
    Private Const SecondLevelComputedAlias As String = "SecondLevelComputedAlias"
    Private Const Executor As String = "Executor"
    Private Const PlannedExecutor As String = "PlannedExecutor"

    Private Shared ReadOnly RnDConnectionNameSpace As String

    Public Shared TaskSearchWithUpperCaseValueFlag As Boolean


    Private Shared EntityMappingWithAdditionalProperty As List(Of Tuple(Of String, String, String, String, String))

    Private Shared EntityMapping As List(Of Tuple(Of String, String, String, String))

    Private Shared mDistinctEntities As List(Of String)

    Private Shared mDistinctEntitiesGraph As Integer(,)

    Private Shared ReadOnly Log As ILog

    Private mWhereUsedParameterQueryHelper As WhereUsedParameterQueryHelper
    Private mWhereUsedComponentQueryHelper As WhereUsedComponentQueryHelper

    ''' <summary>
    ''' Session whose Context serves as the EF object context when queries are created, and which is
    ''' handed to OptionRecompileManager around each paged read.
    ''' </summary>
    Private ReadOnly mSession As ISession(Of RnDConnection)

#End Region

#Region "Headers"

    ''' <summary>
    ''' The entity query for the task filters: SELECT, FROM with its joins, WHERE and ORDER BY
    ''' built as Entity SQL, with the filter values as parameters.
    ''' </summary>
    Private Function BuildDynamicQuery(Of TSource As IEntity)(aTaskFilters As Task.Expression.Expression, aOrderBy As String, Optional aWorkspaceId As Decimal? = Nothing) As ObjectQuery(Of TSource)
        ' Shared by the WHERE and ORDER BY builders, so every filter value they turn into a
        ' parameter ends up in one ObjectParametersArray for CreateQuery.
        Dim lQueryHelper As New Utilities.QueryHelper()
        Dim lSelect As New Text.StringBuilder()
        Dim lWhere As New Text.StringBuilder()
        Dim lFrom As New Text.StringBuilder()
        Dim lAdditionalSubQuery As New Text.StringBuilder()
        ' Fills the SELECT, WHERE and FROM builders from the filters, limited to aWorkspaceId when
        ' one is given.
        BuildQueryWithoutSorting(Of TSource)(lSelect, aTaskFilters, lQueryHelper, lWhere, lFrom, lAdditionalSubQuery, aWorkspaceId)
        ' The sorting may join further sets to the FROM clause, so it is built before the FROM text is read.
        Dim lOrderBy As String = BuildSortingClause(Of TSource)(lQueryHelper, aOrderBy, lFrom)
        Dim lObjectContext = DirectCast(mSession.Context, Data.Entity.Infrastructure.IObjectContextAdapter).ObjectContext
        ' The parts are joined with no separator, so each builder must supply its own keyword and
        ' surrounding spaces. The result is a deferred ObjectQuery, and nothing runs until it is
        ' enumerated.
        Return lObjectContext.CreateQuery(Of TSource)(String.Concat(lSelect.ToString(), lFrom.ToString(), lWhere.ToString(), lOrderBy), lQueryHelper.ObjectParametersArray)
    End Function

    Private Shared Function GetEntityMetaData(aEntityTypeName As String) As RnD.Model.EF.MetaData.EntityMetaData
        Return ReflectionHelper.GetEntityMetaData(aEntityTypeName)
    End Function

    ''' <summary>
    ''' All entities that match the task filters, mapped to TDestination.
    ''' </summary>
    Public Function GetHeaders(Of TSource As IEntity, TDestination As RnD.Common.Interfaces.IBaseDTO)(aTaskFilters As List(Of TaskFilterDTO), aMapExpression As Linq.Expressions.Expression(Of Func(Of TSource, TDestination))) As IQueryable(Of TDestination)
        ' Passes no scanning expression and no sort, and applies no paging. The returned
        ' IQueryable is deferred, so the query runs only when the caller enumerates it.
        Return BuildDynamcQueryIncludingWhere(Of TSource)(aTaskFilters, Nothing, Nothing).Select(aMapExpression)
    End Function

    ''' <summary>
    ''' One page (aSkip, aTake) of the entities that match the task filters, the additional filter
    ''' expression and the scanned elements (aScanningExpression), sorted by aOrderBy and mapped to
    ''' TDestination; count holds the number of all matches when aIncludeCount is set, else the
    ''' number of the page's items.
    ''' </summary>
    Public Function GetHeaders(Of TSource As IEntity, TDestination As RnD.Common.Interfaces.IBaseDTO)(aTaskFilters As List(Of TaskFilterDTO), aMapExpression As Linq.Expressions.Expression(Of Func(Of TSource, TDestination)),
                                                                              aOrderBy As String, aSkip As Integer?, aTake As Integer?,
                                                                              Optional aScanningExpression As Linq.Expressions.Expression(Of Func(Of TSource, Boolean)) = Nothing,
                                                                              Optional aIncludeCount As Boolean = True,
                                                                              Optional aFilterExpression As String = Nothing,
                                                                              Optional aWorkspaceId As Decimal? = Nothing) As ODataWrapper(Of TDestination)
        ' Merges the filter list with the optional free-form filter expression into one expression
        ' object. The overload below then does all the work.
        Dim lTaskFilters = New Task.Expression.Expression(aTaskFilters, aFilterExpression)
        Return GetHeaders(lTaskFilters, aMapExpression, aOrderBy, aSkip, aTake, aScanningExpression, aIncludeCount, aWorkspaceId)
    End Function

    Public Function GetHeaders(Of TSource As IEntity, TDestination As RnD.Common.Interfaces.IBaseDTO)(aTaskFilters As Task.Expression.Expression, aMapExpression As Linq.Expressions.Expression(Of Func(Of TSource, TDestination)),
                                                                              aOrderBy As String, aSkip As Integer?, aTake As Integer?,
                                                                              Optional aScanningExpression As Linq.Expressions.Expression(Of Func(Of TSource, Boolean)) = Nothing,
                                                                              Optional aIncludeCount As Boolean = True,
                                                                              Optional aWorkspaceId As Decimal? = Nothing) As ODataWrapper(Of TDestination)
        Dim lResult As New ODataWrapper(Of TDestination)
        ' Both database round trips, the page read and the Count, happen inside this Using block,
        ' before the manager is disposed.
        Using lOptionRecompileManager As New OptionRecompileManager(mSession.Context)
            Dim lQuery As IQueryable(Of TSource) = BuildDynamcQueryIncludingWhere(aTaskFilters, aScanningExpression, aOrderBy, aWorkspaceId)
            ' The rows come sorted from the database; the page is cut while they are read.
            Dim lRows As IEnumerable(Of TDestination) = lQuery.Select(aMapExpression).AsEnumerable()
            ' A null or non-positive aSkip starts at the first row. With aSkip = 20 and aTake =
            ' 10, the page holds rows 21 through 30 of the sorted result.
            If aSkip.HasValue AndAlso aSkip.Value > 0 Then
                lRows = lRows.Skip(aSkip.Value)
            End If
            ' A null or zero aTake returns every row from the skip position to the end.
            If aTake.HasValue AndAlso aTake.Value > 0 Then
                lRows = lRows.Take(aTake.Value)
            End If
            ' Materialises the page, which runs the select query.
            lResult.value = lRows.ToList()
            ' When aIncludeCount is set, a second query counts every match and ignores paging.
            ' Otherwise the count is only the page size. For example, with 500 matches and aTake =
            ' 10, the count is 500 with the flag and 10 without it.
            lResult.count = If(aIncludeCount, lQuery.Count(), lResult.value.Count)
        End Using
        Return lResult
    End Function

    ''' <summary>
    ''' GetHeaders for the lists of templates (versioned configuration objects).
    ''' </summary>
    Public Function GetTemplateHeaders(Of TSource As IEntity, TDestination As RnD.Common.Interfaces.IBaseDTO)(aTaskFilters As List(Of TaskFilterDTO), aMapExpression As Linq.Expressions.Expression(Of Func(Of TSource, TDestination)),
                                                                                      aOrderBy As String, aSkip As Integer?, aTake As Integer?,
                                                                                      aScanningExpression As Linq.Expressions.Expression(Of Func(Of TSource, Boolean)),
                                                                                      aFilterExpression As String) As ODataWrapper(Of TDestination)
        ' Always asks for the total count and passes no workspace id.
        Return GetHeaders(aTaskFilters, aMapExpression, aOrderBy, aSkip, aTake, aScanningExpression, True, aFilterExpression)
    End Function

    ''' <summary>
    ''' With scanned elements and no explicit sort, the results follow the order of the scan.
    ''' </summary>
    Public Sub OrderByBarcodeScanWhenNeeded(Of T As RnD.Common.Interfaces.IHasId)(aOrderBy As String, aScannedElements As Decimal(), aResults As ODataWrapper(Of T))
        ' Applies only when at least one element was scanned and aOrderBy is null or empty, so an
        ' explicit sort always wins. Because aResults.value already holds the cut page, only the
        ' items on that page are reordered.
        If aScannedElements IsNot Nothing AndAlso aScannedElements.Any AndAlso String.IsNullOrEmpty(aOrderBy) Then
            aResults.value = OrderByScannedElements(aResults.value, aScannedElements.ToList())
        End If
    End Sub

#End Region

End Class
End Namespace
