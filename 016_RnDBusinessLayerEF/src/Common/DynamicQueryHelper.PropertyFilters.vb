' Turns one TaskFilterDTO into text for the WHERE part of an Entity SQL query, with a separate
' routine for plain properties, price descriptions, properties reached through a chain of
' navigation properties, and user or executor names. Each routine takes the WHERE builder by
' reference and appends to it. Where the joining is written here, it follows one rule: on an empty
' builder it writes the bare expression when aIsPartialExpression is set and otherwise prefixes
' WHERE, and on a non-empty builder it prefixes a connective. Filter values enter the text only as
' parameter names from QueryHelper.CreateObjectParameter. Computed properties nest EXISTS
' subqueries, one per collection on the path. Price descriptions also hand back a UNION subquery
' through aAdditionalSubQuery, which the caller must place in the query's FROM part.
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Common
Imports RnD.Common.Exceptions
Imports RnD.Model.EF

Namespace Common
  Partial Public Class DynamicQueryHelper

    ''' <summary>
    ''' Appends a condition on a column of the queried entity. A value that carries a date goes
    ''' through the date variant, which receives both the given day and the following day as
    ''' parameters.
    ''' </summary>
    Private Shared Sub FilterOnStandardProperty(Of T)(ByVal taskFilter As TaskFilterDTO, ByVal lQueryHelper As QueryHelper, lValue As Value, lColumnId As String, lIsDecimalValue As Boolean, lOperator As String, lEntityTypeName As String, ByRef lWhere As Text.StringBuilder, Optional ByVal aIsPartialExpression As Boolean = False)
      ' Except when T is RndvRqSc or RndvRqRq, the filter's ColumnType must equal the entity type
      ' name, ignoring case. Otherwise a BusinessException is thrown before any text is written.
      If (Not (GetType(T) Is GetType(RndvRqSc) OrElse GetType(T) Is GetType(RndvRqRq))) AndAlso lEntityTypeName.ToUpper().CompareTo(taskFilter.ColumnType.ToUpper()) <> 0 Then Throw New BusinessException($"Task key for '{lEntityTypeName}' cannot contain '{taskFilter.ColumnType}' filter type!")

      Dim lDate As DateTimeOffset? = lValue.DateValue
      If lDate.HasValue Then

        ' The DateTimeOffset is formatted and parsed back into a Date so that AddDays can produce
        ' the next-day value. For a value on day D, the parameters hold D and D plus one.
        Dim lDateTime As Date = Date.Parse(lDate.ToString())
        Dim lDateNextDay As Date = lDateTime.AddDays(1)
        lWhere = lWhere.AppendWhereClauseForDate(EntityName, lColumnId, lOperator, lQueryHelper.CreateObjectParameter(lValue), taskFilter.Logic, lQueryHelper.CreateObjectParameter(New Value() With {.DateValue = lDateNextDay}), aIsPartialExpression)
      Else
        lWhere = lWhere.AppendWhereClause(EntityName, lColumnId, lOperator, lQueryHelper.CreateObjectParameter(lValue), lIsDecimalValue, taskFilter.Logic, aIsPartialExpression)
      End If

    End Sub

    ''' <summary>
    ''' Maps each priced entity type name to a tuple of its id column, short description column and
    ''' long description column. The dictionary is shared state and is filled on the first call.
    ''' </summary>
    Private Function GetPricedObjectInformations() As Dictionary(Of String, Tuple(Of String, String, String))

      ' The dictionary is filled only while it is empty, so later calls return the same seven
      ' entries without adding duplicate keys.
      If Not _mPricedObjectInformations.Any() Then
        _mPricedObjectInformations.Add(GetType(SampleTypeRecord).Name, New Tuple(Of String, String, String)(Utils.GetPropertyName(Of SampleTypeRecord, Decimal)(Function(x) x.UNIQUE_ID), "SHORT_DESC_COMPUTED", "DESCRIPTION_COMPUTED"))
        _mPricedObjectInformations.Add(GetType(RequestTemplateRecord).Name, New Tuple(Of String, String, String)(Utils.GetPropertyName(Of RequestTemplateRecord, Decimal)(Function(x) x.UNIQUE_ID), "SHORT_DESC_COMPUTED", "DESCRIPTION_COMPUTED"))
        _mPricedObjectInformations.Add(GetType(RndvPp).Name, New Tuple(Of String, String, String)(Utils.GetPropertyName(Of RndvPp, Decimal)(Function(x) x.UNIQUE_ID), "SHORT_DESC_COMPUTED", "DESCRIPTION_COMPUTED"))
        _mPricedObjectInformations.Add(GetType(RndvPr).Name, New Tuple(Of String, String, String)(Utils.GetPropertyName(Of RndvPr, Decimal)(Function(x) x.UNIQUE_ID), "SHORT_DESC_COMPUTED", "DESCRIPTION_COMPUTED"))
        _mPricedObjectInformations.Add(GetType(RndvMt).Name, New Tuple(Of String, String, String)(Utils.GetPropertyName(Of RndvMt, Decimal)(Function(x) x.UNIQUE_ID), "SHORT_DESC_COMPUTED", "DESCRIPTION_COMPUTED"))
        ' RndvMaterial is matched through its MA property and MA_VALUE instead of UNIQUE_ID and
        ' SHORT_DESC_COMPUTED.
        _mPricedObjectInformations.Add(GetType(RndvMaterial).Name, New Tuple(Of String, String, String)(Utils.GetPropertyName(Of RndvMaterial, Decimal)(Function(x) x.MA), "MA_VALUE", "DESCRIPTION_COMPUTED"))
        _mPricedObjectInformations.Add(GetType(RndvPcGo).Name, New Tuple(Of String, String, String)(Utils.GetPropertyName(Of RndvPcGo, Decimal)(Function(x) x.ID), "SHORT_DESCRIPTION", "DESCRIPTION"))
      End If

      Return _mPricedObjectInformations
    End Function

    ''' <summary>
    ''' Builds a UNION over every priced entity type and selects the id and type name of the rows
    ''' whose description passes the filter. That UNION goes to aAdditionalSubQuery, and lWhere gets
    ''' the join that ties the queried entity's OBJ_UNIQUE_ID and OBJECT_TYPE to the subquery's
    ''' rows.
    ''' </summary>
    Private Sub FilterOnPriceDescriptionProperty(taskFilter As TaskFilterDTO, lQueryHelper As QueryHelper, lValue As Value, lIsDecimalValue As Boolean, ByVal lOperator As String, lEntityTypeName As String, ByRef lWhere As Text.StringBuilder, ByRef aAdditionalSubQuery As Text.StringBuilder, Optional aIsPartialExpression As Boolean = False)
      Dim lPricedObjectInformations = GetPricedObjectInformations()
      Dim lObjUniqueIdColumn As String = Utils.GetPropertyName(Of RndvPc, Decimal?)(Function(x) x.OBJ_UNIQUE_ID)
      Dim lObjectTypeColumn As String = Utils.GetPropertyName(Of RndvPc, String)(Function(x) x.OBJECT_TYPE)
      Dim lPriceIdColumn As String = "ID"

      Dim lSubQuery As New Text.StringBuilder()
      Dim lCount As Integer = 0
      For Each lPricedObjectInformation As KeyValuePair(Of String, Tuple(Of String, String, String)) In lPricedObjectInformations
        Dim lPricedObjectType As String = lPricedObjectInformation.Key
        Dim lPricedObjectUniqueIdColumn As String = lPricedObjectInformation.Value.Item1
        Dim lPricedObjectShortDescColumn As String = lPricedObjectInformation.Value.Item2
        Dim lPricedObjectLongDescColumn As String = lPricedObjectInformation.Value.Item3

        ' A ColumnID of exactly "PC_OBJ_DESCRIPTION" selects the long description column. Any
        ' other ColumnID selects the short one.
        Dim lPricedObjectColumn As String = If(taskFilter.ColumnID = "PC_OBJ_DESCRIPTION", lPricedObjectLongDescColumn, lPricedObjectShortDescColumn)
        ' lCount numbers the aliases SubQueryTable0, SubQueryTable1 and so on, so that each UNION
        ' branch has its own alias.
        Dim lSubQueryTableAlias As String = $"SubQueryTable{lCount.ToString()}"
        Dim lSubQueryObjectType As String = $"'{lPricedObjectType}'"

        'create additional where clause
        Dim lAdditionalWhere As New Text.StringBuilder()
        ' A new parameter is created on each pass, so the seven branches carry seven parameters
        ' that all hold the same value.
        lAdditionalWhere.AppendWhereClause(lSubQueryTableAlias, lPricedObjectColumn, lOperator, lQueryHelper.CreateObjectParameter(lValue), lIsDecimalValue, taskFilter.Logic, False)

        ' For RndvPcGo this yields "SELECT SubQueryTableN.<ID column> as ID, 'RndvPcGo' as
        ' OBJECT_TYPE FROM RnDConnection.RndvPcGo as SubQueryTableN" followed by the description
        ' condition. The type name is written as a string literal, so it can be compared with
        ' OBJECT_TYPE.
        Dim lQuery As String = $"SELECT {lSubQueryTableAlias}.{lPricedObjectUniqueIdColumn} as {lPriceIdColumn}, {lSubQueryObjectType} as OBJECT_TYPE FROM RnDConnection.{lPricedObjectType} as {lSubQueryTableAlias} {lAdditionalWhere.ToString()} "

        ' The first branch is written bare and every later branch gets a UNION prefix. With seven
        ' types this gives six UNIONs.
        If lSubQuery.Length = 0 Then
          lSubQuery.Append($"({lQuery})")
        Else
          lSubQuery.Append($" UNION ({lQuery})")
        End If

        lCount += 1
      Next

      Dim lFromSubQuery = $"({lSubQuery.ToString}) as {"SubQueryAlias"}"

      ' Any earlier content is discarded, so only the subquery from the latest price filter
      ' survives in aAdditionalSubQuery.
      aAdditionalSubQuery.Clear()
      aAdditionalSubQuery.Append(lFromSubQuery)

      'add filter
      Dim lFilter As String = "{0}.{2} = {1}.{3} and {0}.{4} = {1}.{5}"
      ' Placeholders 0 to 5 become EntityName, SubQueryAlias, the OBJ_UNIQUE_ID column name, ID,
      ' the OBJECT_TYPE column name and OBJECT_TYPE. Both the id and the type must match.
      lFilter = String.Format(lFilter, EntityName, "SubQueryAlias", lObjUniqueIdColumn, lPriceIdColumn, lObjectTypeColumn, "OBJECT_TYPE")

      If lWhere.Length = 0 Then
        If aIsPartialExpression Then
          lWhere.AppendFormat("{0} ", lFilter.ToString)
        Else
          lWhere.AppendFormat(" WHERE {0} ", lFilter.ToString)
        End If
      Else
        ' The join condition is always attached with AND. The filter's Logic is not used here.
        lWhere.AppendFormat(" AND {0} ", lFilter.ToString)
      End If
    End Sub
    ''' <summary>
    ''' Filters on a property of another entity by finding a path from the queried entity's type to
    ''' the filter's ColumnType in DistinctEntitiesGraph. A path with no collection becomes one
    ''' dotted navigation expression, and a path with collections becomes nested EXISTS subqueries.
    ''' </summary>
    Private Sub FilterOnComputedProperty(taskFilter As TaskFilterDTO, lQueryHelper As QueryHelper, lValue As Value, lIsDecimalValue As Boolean, lOperator As String, lEntityTypeName As String, ByRef lWhere As Text.StringBuilder, Optional aIsPartialExpression As Boolean = False)

      ' The localized name is written back into the caller's TaskFilterDTO, so the change is still
      ' visible after this method returns.
      taskFilter.ColumnID = Utils.GetLocalizedPropertyName(taskFilter.ColumnType, taskFilter.ColumnID)

      Dim lIndexEntityKey As Integer = DistinctEntities.FindIndex(Function(dt) dt.Equals(lEntityTypeName))
      Dim lIndexColumnType As Integer = DistinctEntities.FindIndex(Function(dt) dt.Equals(taskFilter.ColumnType))

      ' If either type is not in DistinctEntities, the method leaves without adding any condition
      ' and without raising an error.
      If lIndexEntityKey = -1 OrElse lIndexColumnType = -1 Then
        Exit Sub
      End If

      ' fullPath holds indexes into DistinctEntities and runs from the entity key to the column
      ' type. Below, these indexes are turned into entity names.
      Dim fullPath As List(Of Integer) = GetPathFromGraph(DistinctEntitiesGraph, lIndexEntityKey, lIndexColumnType)

      'Build Path List
      'Create Navigation properties path between EntityKey and ColumnType
      Dim path As List(Of String) = New List(Of String)()

      For i As Integer = 0 To fullPath.Count - 1
        path.Add(DistinctEntities(fullPath(i)))
      Next

      'Get all collections from path 
      Dim collections As List(Of String) = New List(Of String)
      Dim lEnumerableType As Type = GetType(IEnumerable)

      ' Each step from path(i) to path(i+1) is checked. When the navigation property between them
      ' has a type that can be assigned to IEnumerable, the target entity's name is recorded as a
      ' collection.
      For i As Integer = 0 To path.Count - 2
        Dim lTypeOfProperty As Type = lQueryHelper.GetTypeOfProperty(path(i), path(i + 1), "")
        If lEnumerableType.IsAssignableFrom(lTypeOfProperty) Then
          collections.Add(path(i + 1))
        End If
      Next

      'There is a collection
      If collections.Count > 0 Then
        Dim lWhereComputed As New System.Text.StringBuilder
        ' Recursion starts at collection index 0. The result carries the full filter and, for a
        ' single collection, the FROM path and inner condition that InjectWhereFilter needs.
        Dim result As FilterObject = BuildWhereForComputed(lWhereComputed, path, collections, 0, taskFilter, lQueryHelper, lValue, lIsDecimalValue, lOperator)

        If lWhere.Length = 0 Then
          If aIsPartialExpression Then
            lWhere.AppendFormat("{0} ", result.Filter.ToString)
          Else
            lWhere.AppendFormat(" WHERE {0} ", result.Filter.ToString)
          End If
        Else
          ' If lWhere already holds a subquery over the same FROM path, the new condition is added
          ' inside that subquery instead of creating a second EXISTS. Filters with more than one
          ' collection leave ComputedFromClause unset and are always appended with AND.
          If Not String.IsNullOrEmpty(result.ComputedFromClause) AndAlso lWhere.ToString.Contains(result.ComputedFromClause) Then
            InjectWhereFilter(lWhere, result)
          Else
            lWhere.AppendFormat(" AND {0} ", result.Filter.ToString)
          End If
        End If
      Else 'No collection

        'Create expression using navigation properties  
        Dim lPath As String = BuildNavigationPropertiesExpression(path, EntityName, 1, path.Count - 1)

        'Add filter to Where clause
        lWhere = BuildWhereExpressionWithFilter(lWhere, taskFilter, lQueryHelper, lValue, lIsDecimalValue, lOperator, lPath, aIsPartialExpression)
      End If
    End Sub

    ''' <summary>
    ''' Matches rows whose user's USERNAME, contact FIRST_NAME or contact LAST_NAME starts with the
    ''' value, ignoring case. All three tests share one parameter.
    ''' </summary>
    Private Sub FilterOnUsernameProperty(taskFilter As TaskFilterDTO, aQueryHelper As QueryHelper, aValue As Value, ByRef aWhere As Text.StringBuilder, Optional aIsPartialExpression As Boolean = False)
      Dim lParamName As String = aQueryHelper.CreateObjectParameter(aValue)
      ' A blank Logic falls back to AND when this condition is joined to earlier ones.
      Dim lLogic As String = If(String.IsNullOrWhiteSpace(taskFilter.Logic), "AND", taskFilter.Logic)

      ' The opening parenthesis is closed after LAST_NAME, so the three ORs stay grouped when a
      ' connective is placed before them. The root is the fixed alias EntityObject, not
      ' EntityName.
      Dim lExpression As String = $"(StartsWith(ToUpper(EntityObject.RndvUs.USERNAME),ToUpper({lParamName})) OR "

      lExpression = lExpression & $"StartsWith(ToUpper(EntityObject.RndvUs.RndvContact.FIRST_NAME),ToUpper({lParamName})) OR "

      lExpression = lExpression & $"StartsWith(ToUpper(EntityObject.RndvUs.RndvContact.LAST_NAME),ToUpper({lParamName})))"

      If aWhere.Length = 0 Then
        If aIsPartialExpression Then
          aWhere.AppendFormat("{0} ", lExpression)
        Else
          aWhere.AppendFormat(" WHERE {0} ", lExpression)
        End If
      Else
        ' The doubled braces survive interpolation as {0}, so AppendFormat still receives a
        ' placeholder after the connective has been inserted.
        aWhere.AppendFormat($" {lLogic} {{0}} ", lExpression)
      End If
    End Sub

    Private Sub FilterOnExecutorProperty(taskFilter As TaskFilterDTO, aQueryHelper As QueryHelper, aValue As Value, ByRef aWhere As Text.StringBuilder, Optional aIsPartialExpression As Boolean = False)
      ' A ColumnID of "USERNAME-Executor", compared ignoring case, searches the actual executor.
      ' Every other ColumnID searches the planned executor.
      Dim lPlannedExecutor As String = If(taskFilter.ColumnID.Equals("USERNAME-Executor", StringComparison.OrdinalIgnoreCase), "RndvUsExecutor", "RndvUsPlannedExecutor")
      Dim lParamName As String = aQueryHelper.CreateObjectParameter(aValue)
      Dim lLogic As String = If(String.IsNullOrWhiteSpace(taskFilter.Logic), "AND", taskFilter.Logic)
      Dim lExpression As String = $"(StartsWith(ToUpper(EntityObject.{lPlannedExecutor}.USERNAME),ToUpper({lParamName})) OR "
      lExpression = lExpression & $"StartsWith(ToUpper(EntityObject.{lPlannedExecutor}.RndvContact.FIRST_NAME),ToUpper({lParamName})) OR "
      lExpression = lExpression & $"StartsWith(ToUpper(EntityObject.{lPlannedExecutor}.RndvContact.LAST_NAME),ToUpper({lParamName})))"

      If aWhere.Length = 0 Then
        If aIsPartialExpression Then
          aWhere.AppendFormat("{0} ", lExpression)
        Else
          aWhere.AppendFormat(" WHERE {0} ", lExpression)
        End If
      Else
        aWhere.AppendFormat($" {lLogic} {{0}} ", lExpression)
      End If
    End Sub
    ''' <summary>
    ''' Adds a new condition inside the last closing parenthesis of the existing clause, which is
    ''' the end of the most recently appended EXISTS subquery. It requires that the clause contains
    ''' a ")"; with none, LastIndexOf returns -1 and Insert throws.
    ''' </summary>
    Private Sub InjectWhereFilter(aWhere As Text.StringBuilder, aNewFilterClause As FilterObject)
      Dim lWhereClause As String = aWhere.ToString()
      Dim lIndexOfInsert As Integer = lWhereClause.LastIndexOf(")")
      Dim lWherePartToInject = RemoveFirstOccurrence(aNewFilterClause.WhereFilter.ToString(), "WHERE")
      ' For example, "...as c  WHERE c.P = @p0)" with a new WhereFilter of " WHERE c.Q = @p1"
      ' becomes "...as c  WHERE c.P = @p0 AND c.Q = @p1)".
      Dim lNewWhereClause As String = lWhereClause.Insert(lIndexOfInsert, " AND" & lWherePartToInject)

      aWhere.Clear().Append(lNewWhereClause)
    End Sub
    Private Function RemoveFirstOccurrence(ByVal text As String, ByVal oldValue As String) As String
      ' The VB Replace call starts at position 1 and replaces at most one match, case-sensitively.
      ' Only the leading WHERE keyword is dropped.
      Return Replace(text, oldValue, "", 1, 1)
    End Function
#Region "Computed where clause"
    ''' <summary>
    ''' Builds the EXISTS chain recursively, one level for each entry in collections. Each level's
    ''' alias ranges over the segment of path between the previous collection and the current one.
    ''' Positions come from path.IndexOf, so each name is matched at its first occurrence in path.
    ''' </summary>
    Private Function BuildWhereForComputed(lWhereComputed As Text.StringBuilder, path As List(Of String), collections As List(Of String), index As Integer, taskFilter As TaskFilterDTO, lQueryHelper As QueryHelper, lValue As Value, lIsDecimalValue As Boolean, lOperator As String) As FilterObject

      Dim lResult As New FilterObject With {.Filter = New Text.StringBuilder()}

      ' Once index passes the last collection, an empty Filter is returned.
      If index < collections.Count Then

        'first -> last 
        If index = 0 AndAlso collections.Count = 1 Then
          ' With a single collection, FROM walks from EntityName to that collection. For path [R,
          ' A, B] with collection A, FROM is EntityName.A (start 1, count 1).
          Dim lComputedFrom As String = BuildNavigationPropertiesExpression(path, EntityName, 1, path.IndexOf(collections(index)))
          ' The rest of the path after the collection is read from the alias. In the same example
          ' this gives ComputedAlias.B (start 2, count 3-1-1=1).
          Dim lComputedSelect As String = BuildNavigationPropertiesExpression(path, ComputedAlias, path.IndexOf(collections(index)) + 1, path.Count - path.IndexOf(collections(index)) - 1)
          Dim lAdditionlWhere As New System.Text.StringBuilder()

          ' "<>" and "notcontains" are flipped to "=" and "contains" inside NOT EXISTS. This makes
          ' the filter mean that no element of the collection matches, rather than that some
          ' element does not match.
          If taskFilter.Operator = "<>" Then
            lOperator = "="
            'Create Additional Where clause
            lAdditionlWhere = BuildWhereExpressionWithFilter(lAdditionlWhere, taskFilter, lQueryHelper, lValue, lIsDecimalValue, lOperator, lComputedSelect, False)
            lWhereComputed.AppendFormat(" NOT EXISTS ( SELECT VALUE {0} from {1} as {0}  {2})", ComputedAlias, lComputedFrom, lAdditionlWhere.ToString())
          ElseIf taskFilter.Operator = "notcontains" Then
            lOperator = "contains"
            'Create Additional Where clause
            lAdditionlWhere = BuildWhereExpressionWithFilter(lAdditionlWhere, taskFilter, lQueryHelper, lValue, lIsDecimalValue, lOperator, lComputedSelect, False)
            lWhereComputed.AppendFormat(" NOT EXISTS ( SELECT VALUE {0} from {1} as {0}  {2})", ComputedAlias, lComputedFrom, lAdditionlWhere.ToString())
          Else
            'Create Additional Where clause
            lAdditionlWhere = BuildWhereExpressionWithFilter(lAdditionlWhere, taskFilter, lQueryHelper, lValue, lIsDecimalValue, lOperator, lComputedSelect, False)

            lWhereComputed.AppendFormat(" EXISTS ( SELECT VALUE {0} from {1} as {0}  {2})", ComputedAlias, lComputedFrom, lAdditionlWhere.ToString())
          End If
          ' These two values let FilterOnComputedProperty merge a later filter over the same
          ' collection into this subquery.
          lResult.ComputedFromClause = lComputedFrom
          lResult.WhereFilter = lAdditionlWhere.ToString()
          lResult.Filter = lWhereComputed

          'first
        ElseIf index = 0 Then
          'Get the From clause path
          Dim lFrom As String = BuildNavigationPropertiesExpression(path, EntityName, 1, path.IndexOf(collections(index)))

          ' The outermost level uses ComputedAlias0, and its condition is the next level's Filter,
          ' which begins with WHERE EXISTS. Path [R, A, B, C, D] with collections [A, C] gives
          ' "EXISTS (SELECT VALUE CA0 from E.A as CA0 WHERE EXISTS (SELECT VALUE CA1 from CA0.B.C
          ' as CA1 ...))".
          lWhereComputed.AppendFormat(" EXISTS ( SELECT VALUE {0} from {1} as {0} {2})", ComputedAlias & index.ToString(), lFrom, BuildWhereForComputed(New Text.StringBuilder(), path, collections, index + 1, taskFilter, lQueryHelper, lValue, lIsDecimalValue, lOperator).Filter)
          lResult.Filter = lWhereComputed

          'last
        ElseIf index = collections.Count - 1 Then
          'Get the From clause path
          Dim lFrom As String = BuildNavigationPropertiesExpression(path, ComputedAlias & (index - 1).ToString(), path.IndexOf(collections(index - 1)) + 1, path.IndexOf(collections(index)) - path.IndexOf(collections(index - 1)))

          'Get the select clause path
          Dim lSelect As String = BuildNavigationPropertiesExpression(path, ComputedAlias & index.ToString(), path.IndexOf(collections(index)) + 1, path.Count - path.IndexOf(collections(index)) - 1)
          ' Only the innermost level carries the value condition, applied to the property reached
          ' from its alias. In the example, that property is CA1.D.
          Dim lAdditionlWhere As New Text.StringBuilder()
          'Create Additional Where clause
          lAdditionlWhere = BuildWhereExpressionWithFilter(lAdditionlWhere, taskFilter, lQueryHelper, lValue, lIsDecimalValue, lOperator, lSelect, False)

          lWhereComputed.AppendFormat(" WHERE EXISTS ( SELECT VALUE {0} from {1} as {0}  {2})", ComputedAlias & index.ToString(), lFrom, lAdditionlWhere.ToString())
          ' These values are set only on this inner result. The outermost caller returns its own
          ' FilterObject, so they do not reach FilterOnComputedProperty.
          lResult.ComputedFromClause = lFrom
          lResult.WhereFilter = lAdditionlWhere.ToString()
          lResult.Filter = lWhereComputed
          'middle
        Else
          'Get the From clause path
          Dim lFrom As String = BuildNavigationPropertiesExpression(path, ComputedAlias & (index - 1).ToString(), path.IndexOf(collections(index - 1)) + 1, path.IndexOf(collections(index)) - path.IndexOf(collections(index - 1)))

          ' Middle levels nest the next level in the same way and have no value condition of their
          ' own.
          lWhereComputed.AppendFormat(" WHERE EXISTS ( SELECT VALUE {0} from {1} as {0} {2})", ComputedAlias & index.ToString(), lFrom, BuildWhereForComputed(New Text.StringBuilder(), path, collections, index + 1, taskFilter, lQueryHelper, lValue, lIsDecimalValue, lOperator).Filter)
          lResult.Filter = lWhereComputed
        End If
      End If

      Return lResult
    End Function

    ''' <summary>
    ''' Joins firstElement and a slice of path with dots. The last argument is passed to GetRange as
    ''' a count, not as an end index. For path [A, B, C, D] with arguments 1 and 3, the result is
    ''' "firstElement.B.C.D".
    ''' </summary>
    Private Function BuildNavigationPropertiesExpression(path As List(Of String), ByVal firstElement As String, startIndex As Integer, endIndex As Integer) As String
      ' GetRange throws if startIndex plus the count goes past the end of path.
      Dim tail As List(Of String) = path.GetRange(startIndex, endIndex)

      'Build userMaterial.Material.Parent
      Dim names As IEnumerable(Of String) = {firstElement}.Concat(tail)

      'This part is returning the path userMaterial.Material.Parent
      Return String.Join(".", names)
    End Function
#End Region

  End Class
End Namespace
