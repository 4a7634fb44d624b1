' Builds the text of a SELECT query over one main entity set, with optional inner joins, filters
' on key values and an extra filter. The constructor fixes the key property names. JoinEntitySet
' registers joined sets, and this must happen before any property is selected from a joined set,
' because alias lookup throws for sets not yet in the query. SelectByKeySet adds one row of key
' values per call. GetQueryString then builds the projection with keys first, the FROM clause with
' its joins, and a WHERE that ORs the key rows and ANDs the Filter onto them. The builder passes
' itself to the filter as IEntitySetAliasProvider so the filter can resolve aliases while it
' renders.
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.DataReader.EntityQueryFilters

Namespace DataReader
    Friend Class EntityQueryBuilder

        Implements IEntitySetAliasProvider

#Region "Private members"
        ''' <summary>
        ''' Alias of the main entity set; joined sets get this alias with a number appended, so
        ''' "entity1", "entity2" and so on, in join order.
        ''' </summary>
        Private EntityAlias As String = "entity"
        Private ReadOnly mProjectionMembers As List(Of ProjectedProperty)
        Private ReadOnly mEntitySetName As String
        ''' <summary>
        ''' Stores the key values column by column: each key name maps to its list of values, and
        ''' position i across all lists forms the i-th key row.
        ''' </summary>
        Private ReadOnly mKeySets As Dictionary(Of String, List(Of Decimal))
        ''' <summary>
        ''' Keys listed here still appear in the projection but are left out of the key conditions
        ''' in the WHERE clause.
        ''' </summary>
        Private ReadOnly mExcludedKeys As New List(Of String)()
        Private ReadOnly mJoinedEntitySets As List(Of JoinedEntitySet)
        ''' <summary>
        ''' Number of key rows added so far; it equals the length of every list in mKeySets.
        ''' </summary>
        Private mNumberOfKeySets As Integer = 0
#End Region

        Friend Property Filter As IEntityQueryFilter

        ''' <summary>
        ''' Returns bare property names without aliases, so a property selected from two entity sets
        ''' appears twice.
        ''' </summary>
        Friend ReadOnly Property ProjectedProperties As List(Of String)
            Get
                Return mProjectionMembers.Select(Function(x) x.PropertyName).ToList()
            End Get
        End Property

#Region "Constructor"
        ''' <summary>
        ''' Key names go into a Dictionary, so passing the same key name twice makes Add throw.
        ''' </summary>
        Public Sub New(aEntitySetName As String, ParamArray aKeyProperties() As String)
            mEntitySetName = aEntitySetName
            mProjectionMembers = New List(Of ProjectedProperty)
            mJoinedEntitySets = New List(Of JoinedEntitySet)
            mKeySets = New Dictionary(Of String, List(Of Decimal))
            For Each lKeyProperty In aKeyProperties
                mKeySets.Add(lKeyProperty, New List(Of Decimal))
            Next
        End Sub
#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Add properties to the select statement.
        ''' </summary>
        Public Sub SelectProperties(aProperties As List(Of String), Optional aEntitySet As String = Nothing)
            ' A null, empty or whitespace set name falls back to the main entity set.
            If String.IsNullOrWhiteSpace(aEntitySet) Then
                aEntitySet = mEntitySetName
            End If
            For Each lProperty In aProperties
                AddProjectionItem(lProperty, aEntitySet)
            Next
        End Sub

        ''' <summary>
        ''' Add property to the select statement.
        ''' </summary>
        Public Sub SelectProperty(aName As String, Optional aEntitySet As String = Nothing)
            If String.IsNullOrWhiteSpace(aEntitySet) Then
                aEntitySet = mEntitySetName
            End If
            AddProjectionItem(aName, aEntitySet)
        End Sub

        ''' <summary>
        ''' Adds key set to the select statement.
        ''' </summary>
        Public Sub SelectByKeySet(aKeySet As Dictionary(Of String, Decimal))
            ' Dictionary keys are unique, so matching counts plus every name being known means the
            ' row names exactly the defined keys.
            If aKeySet.Count <> mKeySets.Count Then
                Throw New BusinessException("Number of keys in the key set does not match the definition of key properties.")
            End If
            For Each lKeyValuePair As KeyValuePair(Of String, Decimal) In aKeySet
                If Not mKeySets.ContainsKey(lKeyValuePair.Key) Then
                    Throw New BusinessException(String.Format("The key name <{0}> is not supported in the current query.", lKeyValuePair.Key))
                Else
                    ' Inserting at mNumberOfKeySets appends, because each list currently holds
                    ' exactly that many values.
                    mKeySets(lKeyValuePair.Key).Insert(mNumberOfKeySets, lKeyValuePair.Value)
                End If
            Next
            mNumberOfKeySets += 1
        End Sub

        Public Function GetQueryString() As String
            If Not mProjectionMembers.Any Then
                Throw New BusinessException("There is no projected property specified. The query cannot be built.")
            End If
            ' Key columns come first, and Distinct drops a projected property equal to a key
            ' column. For example, keys Id with Name and Address.City projected gives "entity.Id,
            ' entity.Name, entity.Address.City AS [Address.City]".
            Dim lPropertiesToProject = mKeySets.Select(Function(x) $"{EntityAlias}.{x.Key}").Concat(mProjectionMembers.Select(Function(x) GenerateColumnAlias(x))).Distinct()
            Dim lProperties As String = String.Join(", ", lPropertiesToProject.ToArray)
            Dim lFrom As String = $"{mEntitySetName} AS {EntityAlias}{BuildAdditionalFromCaluse()}"
            Dim lWhere As String = BuildWhereClause()

            Return $"SELECT {lProperties} FROM {lFrom}{lWhere}"
        End Function

        Public Sub JoinEntitySet(aEntitySetName As String, aMainEntitySetName As String, aJoinCondition As Dictionary(Of String, String))
            ' Each entity set may appear only once, because aliases are resolved by set name.
            If mEntitySetName = aEntitySetName OrElse mJoinedEntitySets.Any(Function(x) x.EntitySet = aEntitySetName) Then
                Throw New BusinessException($"Entity set {aEntitySetName} is already part of query.")
            End If
            ' The set joined onto must be the main set or one joined earlier; otherwise
            ' GetEntitySetAlias throws.
            Dim lMainEntityAlias As String = GetEntitySetAlias(aMainEntitySetName)
            ' The alias number is the new set's position in the join list, starting at 1.
            mJoinedEntitySets.Add(New JoinedEntitySet With {
                .EntityAlias = $"{EntityAlias}{mJoinedEntitySets.Count + 1}",
                .EntitySet = aEntitySetName,
                .JoinProperties = aJoinCondition.Select(Function(x) New JoinedEntitySet.JoinProperty With {
                                                            .PropertyFromJoinerEntity = x.Key,
                                                            .PropertyFromMainEntity = x.Value}).ToList(),
                .MainEntitySetAlias = lMainEntityAlias
            })
        End Sub

        Public Sub ExcludeKey(aKey As String)
            If mExcludedKeys.IndexOf(aKey) = -1 Then
                mExcludedKeys.Add(aKey)
            End If
        End Sub

#End Region

#Region "Private Methods"

        Private Sub AddProjectionItem(aName As String, aEntitySetName As String)
            Dim lEntityAlias As String = GetEntitySetAlias(aEntitySetName)
            ' A property already selected from the same alias is ignored.
            If Not mProjectionMembers.Any(Function(x) x.PropertyName = aName AndAlso x.EntityAlias = lEntityAlias) Then
                mProjectionMembers.Add(New ProjectedProperty With {.EntityAlias = lEntityAlias,
                                       .PropertyName = aName})
            End If
        End Sub

        Private Function BuildWhereClause() As String
            Dim lWhere As String = BuildKeyFilters()
            ' With no key filter, the Filter opens the WHERE itself; otherwise it is ANDed after
            ' the key conditions.
            If Filter IsNot Nothing Then
                If String.IsNullOrWhiteSpace(lWhere) Then
                    lWhere = $" WHERE {Filter.BuildString(Me)}"
                Else
                    lWhere += $" AND {Filter.BuildString(Me)}"
                End If
            End If
            Return lWhere
        End Function

        Private Function BuildKeyFilters() As String
            ' Having no key properties, or no key rows added, gives no key conditions at all.
            If mKeySets.Count = 0 OrElse mNumberOfKeySets = 0 Then
                Return ""
            End If
            ' Doubled braces survive interpolation as the {0} and {1} placeholders, so one
            ' condition renders like "entity.Id=5 AND ".
            Dim lKeyFilter = $"{EntityAlias}.{{0}}={{1}} AND "
            Dim lKeyWherePart As New Text.StringBuilder(" WHERE ")

            ' With several rows, the outer parentheses group the ORed rows so that a following AND
            ' with the Filter applies to all of them.
            If mNumberOfKeySets > 1 Then lKeyWherePart.Append("(")
            Dim AddKeySetWherePart = Sub(aKeySetIndex As Integer)
                                         lKeyWherePart.Append("(")
                                         For Each lKeyProperty In (If(mExcludedKeys.Count = 0,
                                                                      mKeySets,
                                                                      mKeySets.Where(Function(x) mExcludedKeys.IndexOf(x.Key) = -1)))
                                             lKeyWherePart.AppendFormat(lKeyFilter, lKeyProperty.Key, lKeyProperty.Value(aKeySetIndex))
                                         Next
                                         ' Cuts the trailing " AND ", which is five characters
                                         ' long.
                                         lKeyWherePart.Remove(lKeyWherePart.Length - 5, 5) ' remove last AND
                                         lKeyWherePart.Append(")")
                                     End Sub
            ' For keys Id and Ver with rows (1,2) and (3,4), this produces " WHERE ((entity.Id=1
            ' AND entity.Ver=2) OR (entity.Id=3 AND entity.Ver=4))".
            AddKeySetWherePart(0)
            For i = 1 To mNumberOfKeySets - 1
                lKeyWherePart.Append(" OR ")
                AddKeySetWherePart(i)
            Next
            If mNumberOfKeySets > 1 Then lKeyWherePart.Append(")")

            Return lKeyWherePart.ToString()
        End Function

#End Region

#Region "Helpers"

        ''' <summary>
        ''' Used for projections and joins, and by the Filter through the interface.
        ''' </summary>
        Private Function GetEntitySetAlias(aEntitySetName As String) As String Implements IEntitySetAliasProvider.GetEntitySetAlias
            If mEntitySetName = aEntitySetName Then
                Return EntityAlias
            Else
                Dim lJoinedEntitySet As JoinedEntitySet = mJoinedEntitySets.FirstOrDefault(Function(x) x.EntitySet = aEntitySetName)
                If lJoinedEntitySet Is Nothing Then
                    Throw New BusinessException($"Entity set {aEntitySetName} is not part of query.")
                Else
                    Return lJoinedEntitySet.EntityAlias
                End If
            End If
        End Function

        Private Function GenerateColumnAlias(aProjectedProperty As ProjectedProperty) As String
            Dim lProjectedProperty As String = $"{aProjectedProperty.EntityAlias}.{aProjectedProperty.PropertyName}"
            ' A dotted property gets a bracketed column alias built from its first two segments.
            ' For example, "Address.City" becomes "entity.Address.City AS [Address.City]".
            If aProjectedProperty.PropertyName.Contains(".") Then
                'Generate column alias
                Return $"{lProjectedProperty} AS [{aProjectedProperty.PropertyName.Split("."c)(0)}.{aProjectedProperty.PropertyName.Split("."c)(1)}]"
            Else
                'No need for aliases
                Return lProjectedProperty
            End If
        End Function

        Private Function BuildAdditionalFromCaluse() As String
            If Not mJoinedEntitySets.Any Then
                Return ""
            Else
                ' Each joined set renders as "Set AS entityN ON entityN.a = parentAlias.b", with
                ' several join properties linked by AND.
                Dim lJoinConditions = mJoinedEntitySets.Select(Function(x) $"{x.EntitySet} AS {x.EntityAlias} ON {String.Join(" AND ", x.JoinProperties.Select(Function(y) $"{x.EntityAlias}.{y.PropertyFromJoinerEntity} = {x.MainEntitySetAlias}.{y.PropertyFromMainEntity}"))}")
                Dim lFromClauseAddition As String = String.Join(" INNER JOIN ", lJoinConditions)
                ' The leading INNER JOIN plus the separators give exactly one INNER JOIN before
                ' each joined set.
                Return $" INNER JOIN {lFromClauseAddition}"
            End If
        End Function

#End Region

#Region "Embedded Classes"
        ''' <summary>
        ''' Pairs a selected property with the alias of the set it comes from.
        ''' </summary>
        Private Class ProjectedProperty
            Friend Property EntityAlias As String
            Friend Property PropertyName As String
        End Class

        ''' <summary>
        ''' Describes one joined set and the alias of the set it is joined onto.
        ''' </summary>
        Private Class JoinedEntitySet
            Friend Property EntitySet As String
            Friend Property EntityAlias As String
            Friend Property MainEntitySetAlias As String
            ''' <summary>
            ''' PropertyFromJoinerEntity belongs to the joined set, and PropertyFromMainEntity
            ''' belongs to the set at MainEntitySetAlias.
            ''' </summary>
            Friend Property JoinProperties As List(Of JoinProperty)

            Friend Class JoinProperty
                Friend Property PropertyFromJoinerEntity As String
                Friend Property PropertyFromMainEntity As String
            End Class
        End Class
#End Region

    End Class
End Namespace
