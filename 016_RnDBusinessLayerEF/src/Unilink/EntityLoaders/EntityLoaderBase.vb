' Builds and runs an Entity SQL query that loads at most one TEntity. GetEntity first resets the
' FROM text to the main entity set. It then either applies the first available unique key filter,
' or passes each property filter and then each attribute filter to its handler list. The handlers
' call back into AppendWhereClause, EnsureEntitySet and the Handle*Parameter methods, which build
' up the WHERE text, the parameter list and the joins on this instance. ExecuteEntityQuery joins
' FROM, WHERE, ORDER BY and skip text and takes the first row. Derived classes supply the entity
' set selector, object name and ordering, and register the handlers.
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports System.Text
Imports RnD.Common
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Unilink.EntityLoaders.Filters
Imports RnD.BusinessLayer.EF.Unilink.EntityLoaders.Filters.UniqueKey
Imports RnD.Common.Exceptions
Imports PostSharp.Patterns.Diagnostics

Namespace Unilink.EntityLoaders

  ''' <summary>
  ''' This is base implementation. All entity type related loader classes have to derive from it either directly or via a derived class inheriting from this one.
  ''' </summary>
  Partial Friend MustInherit Class EntityLoaderBase(Of TEntity As {Class, IEntity})
    Implements IEntityLoaderWithLoaders

    Private ReadOnly _mObjectContext As ObjectContext

#Region "Object, Main Entity And Main Entity Set"

#Region "Main Entity Set"
    Private _mMainEntity As String = Nothing
    Private ReadOnly Property MainEntity As String
      Get
        ' The set name is read from the selector expression once and cached. It becomes the source
        ' of the FROM clause.
        If _mMainEntity Is Nothing Then
          _mMainEntity = GetPropertyName(MainEntitySelectorExpression)
        End If
        Return _mMainEntity
      End Get
    End Property
    Protected MustOverride ReadOnly Property MainEntitySelectorFunc As Func(Of RnDConnection, DbSet(Of TEntity))
    Protected MustOverride ReadOnly Property MainEntitySelectorExpression As Expressions.Expression(Of Func(Of RnDConnection, DbSet(Of TEntity)))

#End Region

    ''' <summary>
    ''' The value used in Error messages for the Generic Load Entry from the specific derived class
    ''' </summary>
    Protected MustOverride ReadOnly Property ObjectName As String

    ''' <summary>
    ''' Entity SQL ordering over the alias entity, without the ORDER BY keywords. Empty or
    ''' whitespace means no ordering, as OrderByClausePrepared shows.
    ''' </summary>
    Protected MustOverride ReadOnly Property OrderByClause As String

    Friend Class JoinCondition
      Public Property JoinColumnFromMainEntitySet As String
      Public Property JoinColumnFromJoinedEntitySet As String
    End Class
    ''' <summary>
    ''' Holds the FROM text: the main set from InitializeFromClause plus one INNER JOIN for each
    ''' distinct set that EnsureEntitySet adds.
    ''' </summary>
    Private mFromClause As String = ""

    ''' <summary>
    ''' Maps each joined entity set name to its alias, so a set requested by several filters is
    ''' joined only once.
    ''' </summary>
    Private mIncludedEntitySets As New Dictionary(Of String, String)
#End Region

#Region "Protected Members"
    Protected ReadOnly PropertyFilters As Dictionary(Of String, String)
    Protected ReadOnly AttributeFilters As Dictionary(Of String, String)
    Protected ReadOnly UniqueKeyFilterHandlers As New List(Of UniqueKeyFilterBase(Of TEntity))
    Protected ReadOnly PropertyFilterHandlers As New List(Of IFilter(Of TEntity))
    Protected ReadOnly AttributeFilterHandlers As New List(Of IFilter(Of TEntity))

    Friend Property WhereClause As String = ""
    ''' <summary>
    ''' Currently only used if a Top on a specified entry is taken
    ''' </summary>
    Friend Property SkipClause As String = ""
    Friend Property ObjectParameters As List(Of ObjectParameter) = New List(Of ObjectParameter)

    Friend ReadOnly Property FromClause As String
      Get
        Return mFromClause
      End Get
    End Property
#End Region

    Public Sub New(aObjectContext As ObjectContext,
                   aPropertyFilters As Dictionary(Of String, String),
                   aAttributeFilters As Dictionary(Of String, String))
      _mObjectContext = aObjectContext
      PropertyFilters = aPropertyFilters
      AttributeFilters = aAttributeFilters
    End Sub

    <Log(AttributeExclude:=True)>
    Friend Overridable Function GetEntity() As TEntity
      ' This is the main load method, which checks if a unique key filter exits, or one needs to check
      InitializeFromClause()
      ' An available unique key filter decides the whole query. Property and attribute filters are
      ' then not applied at all.
      If Not ProcessUniqueKeyFilters() Then
        ProcessPropertyFilters()
        ProcessAttributeFilters()
      End If
      Return ExecuteEntityQuery()
    End Function

    <Log(AttributeExclude:=True)>
    Friend Sub AppendWhereClause(aWhereClause As String)
      ' The first condition opens the clause and later ones are joined with AND. For example,
      ' conditions a then b give " WHERE a AND b".
      If String.IsNullOrWhiteSpace(WhereClause) Then
        WhereClause = $" WHERE {aWhereClause}"
      Else
        WhereClause &= $" AND {aWhereClause}"
      End If
    End Sub

    Friend Function EnsureEntitySet(aEntitySetName As String, aJoinConditions As List(Of JoinCondition)) As String
      ' Get the alias of the entity set in the join for later use
      Dim aEntitySetNameAlias As String
      ' A set that is already joined returns its existing alias, and the join conditions passed
      ' this time are ignored.
      If mIncludedEntitySets.ContainsKey(aEntitySetName) Then
        aEntitySetNameAlias = mIncludedEntitySets.Item(aEntitySetName)
      Else
        ' Aliases follow join order: the first joined set is entity0, the second entity1.
        aEntitySetNameAlias = $"entity{mIncludedEntitySets.Count}"
        mIncludedEntitySets.Add(aEntitySetName, aEntitySetNameAlias)
        ' Build the join clause if the alias is not found in the list of already included entity sets
        Dim lJoinString As New StringBuilder($" INNER JOIN {aEntitySetName} As {aEntitySetNameAlias}")
        Dim lAnyEncoundered As Boolean = False
        Dim lOnClause = "ON"
        For Each lJoinCondition In aJoinConditions
          ' The left side is always the main alias entity. With two conditions the text is " INNER
          ' JOIN S As entity0 ON entity.A = entity0.B AND entity.C = entity0.D".
          lJoinString.AppendFormat(" {0} {1}.{2} = {3}.{4}", lOnClause, "entity", lJoinCondition.JoinColumnFromMainEntitySet, aEntitySetNameAlias, lJoinCondition.JoinColumnFromJoinedEntitySet)
          If Not lAnyEncoundered Then
            lOnClause = "AND"
            lAnyEncoundered = True
          End If
        Next
        mFromClause &= lJoinString.ToString
      End If
      Return aEntitySetNameAlias
    End Function

#Region "Filter parameters"

    ' Each handler adds one condition on a column of the main entity (or of a joined set, by its
    ' alias) to the WHERE clause, with its value as a query parameter.

    Private Shared Function GetPropertyName(aSelector As Expressions.Expression(Of Func(Of RnDConnection, Data.Entity.DbSet(Of TEntity)))) As String
      Return Utils.GetPropertyName(aSelector)
    End Function

    ''' <summary>
    ''' Adds "alias.column = @p" with the value as parameter, or "alias.column IS NULL" when the
    ''' value is Nothing.
    ''' </summary>
    Private Sub AppendParameterCondition(aEntityAlias As String, aColumnName As String, aParameterValue As Object)
      ' Nothing cannot be compared with =, so the condition becomes IS NULL and no parameter is
      ' bound.
      If aParameterValue Is Nothing Then
        AppendWhereClause($"{aEntityAlias}.{aColumnName} IS NULL")
      Else
        ' Names follow the count. With two parameters already bound, this one is p2.
        Dim lParameterName = $"p{ObjectParameters.Count}"
        ObjectParameters.Add(New ObjectParameter(lParameterName, aParameterValue))
        AppendWhereClause($"{aEntityAlias}.{aColumnName} = @{lParameterName}")
      End If
    End Sub

    Public Sub HandleContextKeyParameter(aColumnName As String, aParameterValue As Object) Implements IEntityLoaderWithLoaders.HandleContextKeyParameter
      ' Any value is compared as its text. Nothing stays Nothing and so becomes an IS NULL
      ' condition.
      AppendParameterCondition(EntityLoaderConstants.MainEntitySetAlias, aColumnName, If(aParameterValue Is Nothing, Nothing, aParameterValue.ToString()))
    End Sub

    Public Sub HandleStringParameter(aColumnName As String, aParameterValue As Object) Implements IEntityLoaderWithLoaders.HandleStringParameter
      HandleStringParameter(EntityLoaderConstants.MainEntitySetAlias, aColumnName, aParameterValue)
    End Sub

    ''' <summary>
    ''' An empty text filters on an empty column, the same as Nothing.
    ''' </summary>
    Public Sub HandleStringParameter(aEntityAlias As String, aColumnName As String, aParameterValue As Object) Implements IEntityLoaderWithLoaders.HandleStringParameter
      Dim lValue As String = If(aParameterValue Is Nothing, Nothing, aParameterValue.ToString())
      AppendParameterCondition(aEntityAlias, aColumnName, If(String.IsNullOrEmpty(lValue), Nothing, lValue))
    End Sub

    Public Sub HandleDateParameter(aColumnName As String, aParameterValue As DateTimeOffset) Implements IEntityLoaderWithLoaders.HandleDateParameter
      ' A DateTimeOffset is never Nothing, so this always binds a parameter.
      AppendParameterCondition(EntityLoaderConstants.MainEntitySetAlias, aColumnName, aParameterValue)
    End Sub

    Public Sub HandleDecimalParameter(aColumnName As String, aParameterValue As Decimal?) Implements IEntityLoaderWithLoaders.HandleDecimalParameter
      ' CObj keeps the If result typed as Object. Without it the result would be Decimal, and an
      ' empty value would become 0 instead of IS NULL.
      AppendParameterCondition(EntityLoaderConstants.MainEntitySetAlias, aColumnName, If(aParameterValue.HasValue, CObj(aParameterValue.Value), Nothing))
    End Sub

    ''' <summary>
    ''' The text names a member of TEnum (case ignored); the column holds the member's stored code.
    ''' </summary>
    Public Sub HandleEnumParameter(Of TEnum As Structure)(aColumnName As String, aParameterValue As String) Implements IEntityLoaderWithLoaders.HandleEnumParameter
      ' Parse ignores case but throws when the text names no member, so an unknown value fails the
      ' load instead of being skipped.
      Dim lValue As [Enum] = CType([Enum].Parse(GetType(TEnum), aParameterValue, True), [Enum])
      AppendParameterCondition(EntityLoaderConstants.MainEntitySetAlias, aColumnName, RnD.Common.Enums.EnumExtensions.GetDescription(lValue))
    End Sub

#End Region

#Region "Get Entity"

    Private Function ProcessUniqueKeyFilters() As Boolean
      If UniqueKeyFilterHandlers IsNot Nothing AndAlso UniqueKeyFilterHandlers.Count > 0 Then
        ' Handlers are tried in registration order, and only the first available one is applied.
        For Each lUniquekeyFilter In UniqueKeyFilterHandlers
          If lUniquekeyFilter.IsAvailable Then
            lUniquekeyFilter.Apply(Me)
            Return True
          End If
        Next
      End If
      Return False
    End Function

    Private Sub ProcessPropertyFilters()
      ' When either the filter dictionary or the handler list is empty, this does nothing and no
      ' filter key is checked.
      If PropertyFilters IsNot Nothing AndAlso PropertyFilters.Count > 0 Then
        If PropertyFilterHandlers IsNot Nothing AndAlso PropertyFilterHandlers.Count > 0 Then
          For Each lPropertyFilter In PropertyFilters
            Dim lFilterApplied As Boolean = False
            For Each lFilterHandler As IFilter(Of TEntity) In PropertyFilterHandlers
              ' The first handler that returns True takes the key. A key that no handler accepts
              ' raises a BusinessException naming the key and ObjectName.
              If lFilterHandler.Apply(Me, lPropertyFilter.Key, lPropertyFilter.Value) Then
                lFilterApplied = True
                Exit For
              End If
            Next
            If Not lFilterApplied Then
              Throw New BusinessException($"Property Filter {lPropertyFilter.Key} on object {ObjectName} is not supported")
            End If
          Next
        End If
      End If
    End Sub

    Private Sub ProcessAttributeFilters()
      If AttributeFilters IsNot Nothing AndAlso AttributeFilters.Count > 0 Then
        If AttributeFilterHandlers IsNot Nothing AndAlso AttributeFilterHandlers.Count > 0 Then
          For Each lAttributeFilter In AttributeFilters
            Dim lFilterApplied As Boolean = False
            For Each lFilterHandler As IFilter(Of TEntity) In AttributeFilterHandlers
              ' Same matching rule as for property filters, checked against the attribute handler
              ' list instead.
              If lFilterHandler.Apply(Me, lAttributeFilter.Key, lAttributeFilter.Value) Then
                lFilterApplied = True
                Exit For
              End If
            Next
            If Not lFilterApplied Then
              Throw New BusinessException($"Attribute Filter {lAttributeFilter.Key} on object {ObjectName} is not supported")
            End If
          Next
        End If
      End If
    End Sub

    <Log(AttributeExclude:=True)>
    Private Function ExecuteEntityQuery() As TEntity
      ' The parts carry their own leading spaces or are empty, so the doubled spaces that result
      ' do not change the query.
      Dim lQuery = $"SELECT VALUE entity FROM {FromClause} {WhereClause} {OrderByClausePrepared} {SkipClause}"
      ' Top 1 followed by FirstOrDefault gives Nothing when no row matches; otherwise it gives the
      ' first row in ORDER BY order, after any skip.
      Return _mObjectContext.CreateQuery(Of TEntity)(lQuery, ObjectParameters.ToArray). _
        Top("1"). _
        FirstOrDefault
    End Function

    Private Sub InitializeFromClause()
      ' This alias entity is the one used by SELECT VALUE, by the join conditions and by the
      ' ordering in derived classes.
      mFromClause = $" {MainEntity} AS entity"
    End Sub

    Protected ReadOnly Property OrderByClausePrepared As String
      Get
        If Not String.IsNullOrWhiteSpace(OrderByClause) Then
          Return $" ORDER BY {OrderByClause}"
        End If
        Return ""
      End Get
    End Property

#End Region

  End Class
End Namespace
