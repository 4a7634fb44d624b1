' Builds filtered, ordered entity queries from task filter DTOs and counts their rows. It also has
' helpers that OR-combine per-element expressions, read entity key property names and reorder
' results to match barcode scan order. The constructor stores the session and then reads the
' upper-case search preference through it. The public query methods turn DTOs and an optional
' filter string into an Expression object and pass it to BuildDynamicQuery. An optional where
' expression is applied to that query afterwards.
#Region "Imports"

Imports System.Data.Entity
Imports System.Linq.Dynamic
Imports System.Linq.Expressions
Imports System.Reflection
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Task.Expression
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.ExtensionMethods.ExtensionMethods

#End Region


Namespace Common
    Partial Public Class DynamicQueryHelper

#Region "Fields"

        ''' <summary>
        ''' Preference name that SetTaskSearchCasePreference matches against PREF_NAME to find the
        ''' upper-case search setting.
        ''' </summary>
        Private mTaskSearchWithUpperCasePref As String = Enums.Preferences.taskSearchWithUpper.ToString
        ''' <summary>
        ''' Each instance builds its own list of these four filter objects, kept in the order
        ''' written here.
        ''' </summary>
        Private mJoinStatementsForTaskKey As List(Of IJoinStatementForTaskKey) = New List(Of IJoinStatementForTaskKey) _
            From {
                        New UserQueryTaskKeyFilter(),
                         New StatusQueryTaskKeyFilter(),
                         New SpecTypeQueryTaskKeyFilter(),
                         New BomItemsSpecQueryTaskKeyFilter()
                         }
        Private _mPricedObjectInformations As Dictionary(Of String, Tuple(Of String, String, String)) = New Dictionary(Of String, Tuple(Of String, String, String))

#Region "Parameter cache Fields"

        ''' <summary>
        ''' Shared by all instances. GetChildObjectPropertyNames reads it, so it must be assigned
        ''' before that call or the lookup throws.
        ''' </summary>
        Public Shared Property PropertiesOfEntities As List(Of PropertyNamesForFiltering)


        ''' <summary>
        ''' The helper is created on first access and reused after that. Creation is not
        ''' synchronized.
        ''' </summary>
        Private ReadOnly Property WhereUsedParameter As WhereUsedParameterQueryHelper
            Get
                If (mWhereUsedParameterQueryHelper Is Nothing) Then
                    mWhereUsedParameterQueryHelper = New WhereUsedParameterQueryHelper()
                End If
                Return mWhereUsedParameterQueryHelper
            End Get
        End Property

        Private ReadOnly Property WhereUsedComponent As WhereUsedComponentQueryHelper
            Get
                If (mWhereUsedComponentQueryHelper Is Nothing) Then
                    mWhereUsedComponentQueryHelper = New WhereUsedComponentQueryHelper()
                End If
                Return mWhereUsedComponentQueryHelper
            End Get
        End Property
#End Region


#End Region

        ''' <summary>
        ''' The session must be set before the preference is read, because
        ''' SetTaskSearchCasePreference queries through mSession.Context.
        ''' </summary>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            mSession = aSession
            SetTaskSearchCasePreference()
        End Sub

        ''' <summary>
        ''' Passes no workspace id, so the other overload receives Nothing for it.
        ''' </summary>
        Public Function BuildDynamcQueryIncludingWhere(Of TSource As IEntity)(aTaskFilterDtos As List(Of TaskFilterDTO),
                                                 aWhereExpression As Expression(Of Func(Of TSource, Boolean)), aOrderBy As String, Optional aFilterExpression As String = Nothing) As IQueryable(Of TSource)
            Dim lTaskFilters = New Task.Expression.Expression(aTaskFilterDtos, aFilterExpression)
            Return BuildDynamcQueryIncludingWhere(lTaskFilters, aWhereExpression, aOrderBy)
        End Function

        Public Function BuildDynamcQueryIncludingWhere(Of TSource As IEntity)(aTaskFilters As Task.Expression.Expression,
                                                 aWhereExpression As Expression(Of Func(Of TSource, Boolean)), aOrderBy As String, Optional aWorkspaceId As Decimal? = Nothing) As IQueryable(Of TSource)

            ' When a where expression is supplied, filters on this entity type whose column is the
            ' SS property of RndvSs have their values cleared first. This changes the filter
            ' objects held by the caller's Expression.
            If Not aWhereExpression Is Nothing Then
                Dim lTemp = (From x In aTaskFilters.Filters Where x.ColumnType = GetType(TSource).Name AndAlso x.ColumnID = GetPropertyName(Of RndvSs, Decimal)(Function(y) y.SS)).ToList
                For Each lItem In lTemp
                    lItem.Value = Nothing
                Next
                ' The where expression is applied on top of the dynamic query, so it narrows the
                ' rows and does not replace the other filters.
                Return BuildDynamicQuery(Of TSource)(aTaskFilters, aOrderBy, aWorkspaceId).Where(aWhereExpression).AsQueryable
            Else
                Return BuildDynamicQuery(Of TSource)(aTaskFilters, aOrderBy, aWorkspaceId).AsQueryable
            End If


        End Function

        Public Function GetCount(Of TSource As IEntity, TDestination As IHasId)(aTaskFilterDtos As List(Of TaskFilterDTO),
                                                           aRndvExpression As Expression(Of Func(Of TSource, TDestination)), aOrderBy As String,
                                                           Optional aWhereExpression As Expression(Of Func(Of TSource, Boolean)) = Nothing,
                                                           Optional aFilterExpression As String = Nothing,
                                                           Optional aWorkspaceId As Decimal? = Nothing) As Integer
            Dim lTaskFilters = New Task.Expression.Expression(aTaskFilterDtos, aFilterExpression)
            Dim lRowCount As Integer = 0
            ' Count runs inside the Using block, so the manager created on the same context is
            ' active while the query executes and is disposed right after.
            Using lOptionRecompileManager As New OptionRecompileManager(mSession.Context)
                lRowCount = BuildDynamcQueryIncludingWhere(lTaskFilters, aWhereExpression, aOrderBy, aWorkspaceId).Count()
            End Using
            Return lRowCount
        End Function

        ''' <summary>
        ''' Joins one expression per element with OrElse. For elements {5, 7} the result is e(5)
        ''' OrElse e(7). A Nothing or empty array returns Nothing, which callers must handle.
        ''' </summary>
        Friend Shared Function GetScanningExpression(Of T, TArgumentType)(aScannedElements As TArgumentType(), aExpression As FindSingleElementById(Of T, TArgumentType)) As Expression(Of Func(Of T, Boolean))
            Dim lExpressionResult As Expression(Of Func(Of T, Boolean)) = Nothing
            If Not aScannedElements Is Nothing Then
                For Each lScanned In aScannedElements
                    If Not lExpressionResult Is Nothing Then
                        lExpressionResult = lExpressionResult.OrElse(aExpression.Invoke(lScanned))
                    Else
                        lExpressionResult = aExpression.Invoke(lScanned)
                    End If
                Next
            End If
            Return lExpressionResult
        End Function

        Public Shared Function GetPropertyKeys(Of T)() As IEnumerable(Of String)
            Return GetPropertyKeys(GetType(T))
        End Function

        Public Shared Function GetPropertyKeys(type As Type) As IEnumerable(Of String)
            ' A property is included if it carries at least one EntityKeyAttribute. The OrderBy on
            ' Sequence only feeds Any, so names come back in GetProperties order and not in key
            ' sequence.
            Return (From aX In type.GetProperties() Where aX.GetCustomAttributes().OfType(Of EntityKeyAttribute)().OrderBy(Function(x) x.Sequence).Any Select aX.Name).ToList()
        End Function

        Public Shared Function GetChildObjectPropertyNames(ByVal aColumnTypeEntity As String) As PropertyNamesForFiltering
            ' Returns Nothing when no entry matches, and throws when more than one entry has the
            ' same column type.
            Return PropertiesOfEntities.SingleOrDefault(Function(i) i.ColumnType = aColumnTypeEntity)
        End Function

        Public Sub OrderScMeByBarcodeScanWhenNeeded(aOrderBy As String, aScannedElements As Decimal(), ByVal lResults As ODataWrapper(Of MethodFullDTO))
            Dim lMethodsList As List(Of MethodFullDTO)
            ' The list is reordered only when scanned elements exist and no explicit order was
            ' requested, so an explicit sort takes precedence. An item without a SampleId makes
            ' .Value throw.
            If Not aScannedElements Is Nothing AndAlso aScannedElements.Any AndAlso String.IsNullOrEmpty(aOrderBy) Then
                lMethodsList = lResults.value.OrderBy(Of Decimal)(Function(x) x.SampleId.Value, New BarcodeScanOrderComparer(aScannedElements.ToList)).ToList
                lResults.value = lMethodsList
            End If
        End Sub

        Private Function OrderByScannedElements(Of T As IHasId)(list As List(Of T), scannedElements As List(Of Decimal)) As List(Of T)
            ' Same scan-order comparer as above, but it orders by entity ID instead of sample id.
            Return list.OrderBy(Function(x) x.ID.Value, New BarcodeScanOrderComparer(scannedElements)).ToList()
        End Function

        Private Sub SetTaskSearchCasePreference()
            Dim lTaskSearchCasePreference As RndvPref = mSession.Context.RndvPref.FirstOrDefault(Function(x) x.PREF_NAME = mTaskSearchWithUpperCasePref)
            ' If the preference row is missing, upper-case search defaults to True. If PREF_VALUE
            ' cannot be converted by CBool, the constructor throws.
            If lTaskSearchCasePreference Is Nothing Then
                TaskSearchWithUpperCaseValueFlag = True
            Else
                TaskSearchWithUpperCaseValueFlag = CBool(lTaskSearchCasePreference.PREF_VALUE)
            End If
        End Sub

#Region "Order by"
        Private Shared Sub OrderByStandardProperty(ByRef lOrderBy As StringBuilderHelper, lSort As OrderByInfo)
            ' Replaces PropertyName on the passed OrderByInfo with the localized name, so the
            ' caller's object is changed too.
            lSort.PropertyName = GetLocalizedPropertyName(lSort.ColumnType, lSort.PropertyName)
            ' Each call appends a leading space and a trailing comma. For example, a descending
            ' sort on Name adds " EntityName.Name DESC,". The last comma is left for the caller to
            ' handle.
            lOrderBy.sb.AppendFormat(" {0}.{1}{2},", EntityName, lSort.PropertyName, If(lSort.Direction = SortDirection.Descending, " DESC", String.Empty))
        End Sub
#End Region

    End Class

End Namespace
