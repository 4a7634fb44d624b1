Imports System.Text
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods.ExtensionMethods

Namespace Common
    Partial Public Class DynamicQueryHelper

#Region "Create Where Clause"

        Private Function BuildWhereExpressionWithFilter(lWhereExpressionWithFilter As StringBuilder, taskFilter As TaskFilterDTO, lQueryHelper As QueryHelper, lValue As Value, lIsDecimalValue As Boolean, lOperator As String, lJoinedPathForWhereExpression As String, Optional ByVal aIsPartialExpression As Boolean = False) As StringBuilder
            If lValue.DateValue IsNot Nothing Then
                Dim lStartDate As Date = Date.Parse(lValue.DateValue.ToString())
                Dim lEndDate As Date = lStartDate.AddDays(1)
                lWhereExpressionWithFilter = lWhereExpressionWithFilter.AppendWhereClauseForDate(lJoinedPathForWhereExpression, taskFilter.ColumnID, lOperator, lQueryHelper.CreateObjectParameter(lValue), taskFilter.Logic, lQueryHelper.CreateObjectParameter(New Value() With {.DateValue = lEndDate}), aIsPartialExpression)
            Else
                lWhereExpressionWithFilter = lWhereExpressionWithFilter.AppendWhereClause(lJoinedPathForWhereExpression, taskFilter.ColumnID, lOperator, lQueryHelper.CreateObjectParameter(lValue), lIsDecimalValue, taskFilter.Logic, aIsPartialExpression)
            End If
            Return lWhereExpressionWithFilter
        End Function

        Friend Sub FilterOnChildObjects(taskFilter As TaskFilterDTO, lQueryHelper As QueryHelper, lValue As Value, lColumnId As String, lIsDecimalValue As Boolean, lOperator As String, lEntityTypeName As String, ByRef lWhere As StringBuilder, Optional ByVal aIsPartialExpression As Boolean = False)
            Dim lChildFilter As New StringBuilder
            Dim lEntityId As DynamicQueryHelper.PropertyNamesForFiltering = GetChildObjectPropertyNames(taskFilter.ColumnType)
            Dim lColumnIdSplit As String() = taskFilter.ColumnID.Split(".")
            Dim lIsMainValue As Boolean = False

            If lColumnIdSplit.Length > 1 AndAlso lColumnIdSplit.LastOrDefault.ToUpper = "MAIN" Then
                lIsMainValue = True
                taskFilter.ColumnID = lColumnIdSplit.First()
                lColumnId = taskFilter.ColumnID
            End If

            If lValue.DateValue IsNot Nothing Then
                Dim lCastPrefix = "CAST("
                Dim lCastSufix = " AS System.DateTimeOffSet)"

                If lOperator = "=" Then

                    ' Cam date between lValue and lValue + 1 day
                    lChildFilter = lChildFilter.AppendWhereClauseForDate(lCastPrefix + NavigationAlias, lEntityId.GetEntityValueName(mSession, lIsMainValue) + lCastSufix, lOperator, lQueryHelper.CreateObjectParameter(lValue), taskFilter.Logic, lQueryHelper.CreateObjectParameter(New Value() With {.DateValue = Date.Parse(lValue.DateValue.ToString()).AddDays(1)}))
                    lChildFilter = lChildFilter.AppendWhereClause(NavigationAlias, lEntityId.EntityIdName, "=", lQueryHelper.CreateObjectParameter(Decimal.Parse(lColumnId)), lIsDecimalValue, "AND")
                    'build exists clause on childfilter
                    lChildFilter = BuildExistsClause(taskFilter, lEntityTypeName, lChildFilter, True)

                ElseIf lQueryHelper.ObjectParameters.Any AndAlso lWhere.ToString().Trim.EndsWith(lQueryHelper.ObjectParameters.LastOrDefault.Name) Then
                    lWhere = lWhere.AppendWhereClauseForDate(lCastPrefix + NavigationAlias, lEntityId.GetEntityValueName(mSession, lIsMainValue) + lCastSufix, lOperator, lQueryHelper.CreateObjectParameter(lValue), taskFilter.Logic, If(String.Equals(lOperator, "="), lQueryHelper.CreateObjectParameter(New Value() With {.DateValue = Date.Parse(lValue.DateValue.ToString()).AddDays(1)}), Nothing))
                    lWhere = lWhere.AppendWhereClause(NavigationAlias, lEntityId.EntityIdName, "=", lQueryHelper.CreateObjectParameter(Decimal.Parse(lColumnId)), lIsDecimalValue, "AND")
                    lWhere.Append(")")
                    Exit Sub
                Else
                    lChildFilter = lChildFilter.AppendWhereClauseForDate(lCastPrefix + NavigationAlias, lEntityId.GetEntityValueName(mSession, lIsMainValue) + lCastSufix, lOperator, lQueryHelper.CreateObjectParameter(lValue), taskFilter.Logic)
                    lChildFilter = lChildFilter.AppendWhereClause(NavigationAlias, lEntityId.EntityIdName, "=", lQueryHelper.CreateObjectParameter(Decimal.Parse(lColumnId)), lIsDecimalValue, "AND")
                    lChildFilter = BuildExistsClause(taskFilter, lEntityTypeName, lChildFilter, True)
                End If
            Else
                lChildFilter = lChildFilter.AppendWhereClause(NavigationAlias, lEntityId.EntityIdName, "=", lQueryHelper.CreateObjectParameter(Decimal.Parse(lColumnId)), lIsDecimalValue, "AND")
                lChildFilter = lChildFilter.AppendWhereClause(NavigationAlias, lEntityId.GetEntityValueName(mSession, lIsMainValue), lOperator, lQueryHelper.CreateObjectParameter(lValue.StringValue), lIsDecimalValue, taskFilter.Logic)
                lChildFilter = BuildExistsClause(taskFilter, lEntityTypeName, lChildFilter, True)
            End If

            If lWhere.Length = 0 Then
                If aIsPartialExpression Then
                    lWhere.AppendFormat("{0} ", lChildFilter.ToString())
                Else
                    lWhere.AppendFormat(" WHERE {0} ", lChildFilter.ToString())
                End If
            Else
                lWhere.AppendFormat(" AND {0} ", lChildFilter.ToString())
            End If
        End Sub

        Private Function BuildExistsClause(ByVal taskFilter As TaskFilterDTO, ByVal lEntityTypeName As String, ByVal aChildFilter As StringBuilder, ByVal closeExists As Boolean) As StringBuilder
            Dim lBuiltExistsClause As New StringBuilder
            Dim lUnprefixedColumnType As String = taskFilter.ColumnType.Substring(0, taskFilter.ColumnType.Length - 2)

            If String.Equals(lUnprefixedColumnType.ToUpper(), lEntityTypeName.ToUpper()) Then
                lBuiltExistsClause.AppendFormat(" EXISTS(SELECT {0} FROM {1}.{2} AS {0} {3} ", NavigationAlias, EntityName, taskFilter.ColumnType, aChildFilter)
            ElseIf GetType(RndvSp).Name.ToUpper.Equals(lEntityTypeName.ToUpper) AndAlso GetType(RndvSpIiCompAu).Name.ToUpper.Equals(taskFilter.ColumnType.ToUpper) Then
                lBuiltExistsClause.AppendFormat(" EXISTS(SELECT {0} FROM {1}.{2} AS {0} {3} ", NavigationAlias, EntityName, taskFilter.ColumnType, aChildFilter)
            ElseIf GetType(RndvSp).Name.ToUpper.Equals(lEntityTypeName.ToUpper) AndAlso GetType(RndvMaterialAu).Name.ToUpper.Equals(taskFilter.ColumnType.ToUpper) Then
                lBuiltExistsClause.AppendFormat(" EXISTS(SELECT {0} FROM {1}.{2}.{3}.{4} AS {0} {5} ", NavigationAlias, EntityName, GetType(RndvSpContext).Name, lUnprefixedColumnType, taskFilter.ColumnType, aChildFilter)
            Else
                lBuiltExistsClause.AppendFormat(" EXISTS(SELECT {0} FROM {1}.{2}.{3} AS {0} {4} ", NavigationAlias, EntityName, lUnprefixedColumnType, taskFilter.ColumnType, aChildFilter)
            End If

            If closeExists Then lBuiltExistsClause.Append(")")
            Return lBuiltExistsClause
        End Function

#End Region

#Region "GRAPH"

        ''' <summary>
        ''' Adjacency List (distinct entities)
        ''' </summary>
        Private Shared ReadOnly Property DistinctEntities As List(Of String)
            Get
                If mDistinctEntities Is Nothing Then
                    'define list of vertices (unique node names don't repeat)
                    Dim lEntities As List(Of String) = EntityMapping.Select(Function(t) t.Item1).ToList()
                    lEntities.AddRange(EntityMapping.Select(Function(t) t.Item2).ToList())
                    mDistinctEntities = lEntities.Distinct().ToList()
                End If
                Return mDistinctEntities
            End Get
        End Property

        ''' <summary>
        ''' ____Adjacency Matrix____
        ''' </summary>
        Private Shared ReadOnly Property DistinctEntitiesGraph As Integer(,)
            Get
                If mDistinctEntitiesGraph Is Nothing Then
                    mDistinctEntitiesGraph = DefineGraph(EntityMapping, DistinctEntities)
                End If

                Return mDistinctEntitiesGraph
            End Get
        End Property

#End Region

#Region "Help Methods"

        Private Function PrepareSorting(aOrderBy As String, aParentEntityType As String) As List(Of OrderByInfo)
            Dim lSortList As String() = aOrderBy.Split(",")
            Dim lOrderByList As New List(Of OrderByInfo)

            For Each lSortElement As String In lSortList
                Dim lOrderByInfo As New OrderByInfo
                Dim lSortElementValues As String() = lSortElement.Split(" ")

                If lSortElementValues.Length = 2 Then
                    lOrderByInfo.Direction = SortDirection.Descending
                    SetSortingProperties(lSortElementValues, aParentEntityType, lOrderByInfo)
                Else
                    lOrderByInfo.Direction = SortDirection.Ascending
                    SetSortingProperties(lSortElementValues, aParentEntityType, lOrderByInfo)
                End If

                lOrderByList.Add(lOrderByInfo)
            Next

            Return lOrderByList
        End Function

        Private Sub SetSortingProperties(ByVal aSortElement As String(), ByVal aParentEntityType As String, ByRef sortElement As OrderByInfo)
            If aSortElement(0).Contains("@") Then
                Dim lData As String() = aSortElement(0).Split("@")

                If lData(0).Contains("-") Then
                    'Relationship between two properties: e.g InstagramAccount-WebsiteAccount@SP
                    Dim lAdditionalPropertyData As String() = lData(0).Split("-")
                    sortElement.PropertyName = lAdditionalPropertyData(0)
                    sortElement.AdditionalPropertyName = lAdditionalPropertyData(1)
                Else
                    sortElement.PropertyName = lData(0)
                End If

                sortElement.ColumnType = lData(1)
            Else
                'Sort direct property: e.g. DateFrom, ascending
                sortElement.PropertyName = aSortElement(0)
                'if column type is not defined, take parent entity type: e.g. OBJ_Tasks
                sortElement.ColumnType = aParentEntityType
            End If
        End Sub

        ''' <summary>
        ''' Returns the shortest path between source and destination
        ''' Dijkstra algorithm :
        ''' 	 DIJKSTRA (Graph, SOURCE, DESTINATION)
        '''  	1  for each vertex v in Graph       // Initializations
        ''' 	 	2      dist[v] ← infinity       // Unknown distance function from source to v
        ''' 	 	3      prev[v] ← undefined      // Previous node in optimal path from source
        '''    4  dist[SOURCE] ← 0                 // Distance from source to source
        '''    5  Q ← the set of all nodes in Graph // All nodes in the graph are unoptimized - thus are in Q
        '''    6  while Q is not empty:            // The main loop
        '''    7      u ← node in Q with smallest dist[ ]
        '''    8      if u = DESTINATION:          // Stop searching if destination node is found
        '''    9          return dist[DESTINATION]
        '''		   10      remove u from Q
        '''	   11      for each neighbor v of u:           // where v has not yet been removed from Q.
        '''    12          alt ← dist[u] + dist_between(u, v)
        '''		   13          if alt < dist[v]                // A shorter path to v has been found
        '''    14              dist[v] ← alt
        '''    15              prev[v] ← u
        '''    16  return dist[ ], prev[ ]
        ''' </summary>
        ''' <returns>null if there is no connection between two nodes</returns>
        ''' <remarks>Added first check according to official Dijkstra algorithm (check if path exists) and if no path, return null</remarks>
        Private Function GetPathFromGraph(ByVal graph As Integer(,), ByVal sourceNode As Integer, ByVal destinationNode As Integer) As List(Of Integer)
            'create unexplored list and fill it with MaxValue
            Dim dimension As Integer = graph.GetLength(0)
            Dim distance = New Integer(dimension - 1) {}

            For i = 0 To dimension - 1
                distance(i) = Integer.MaxValue
            Next

            'Add source node to the path
            distance(sourceNode) = 0
            'mark all nodes as unvisited
            Dim visited = New Boolean(dimension - 1) {}
            Dim parents = New Integer?(dimension - 1) {}

            While True
                'find out the nearest node from the current point
                Dim min As Integer = Integer.MaxValue, minPosition = 0

                For v = 0 To dimension - 1

                    If visited(v) = False AndAlso min > distance(v) Then
                        min = distance(v)
                        minPosition = v
                    End If
                Next

                'it means that nodes are disconnected because the nearest one has max-value
                If min = Integer.MaxValue Then
                    Exit While
                End If

                'mark current node as visited
                visited(minPosition) = True

                'recalculate distance to every node from marked as visited and add recalculated value to minimum distance from the point
                For v = 0 To dimension - 1
                    'if there is a connection from marked point (u) to v point
                    If graph(minPosition, v) > 0 Then
                        Dim distToV As Integer = distance(minPosition) + graph(minPosition, v)

                        If distToV < distance(v) Then
                            distance(v) = distToV
                            parents(v) = minPosition
                        End If
                    End If
                Next
            End While

            If distance(destinationNode) = Integer.MaxValue Then
                'Destination node is not attainable from source node
                ' (Destination node distance has not been updated from the default value.)
                Return Nothing
            End If

            'create list for the path
            Dim result As New LinkedList(Of Integer)()
            Dim crawl? As Integer = destinationNode

            While crawl.HasValue
                result.AddFirst(crawl.Value)
                crawl = parents(crawl.Value)
            End While

            Return result.ToList()
        End Function

        ''' <summary>
        ''' Create all nodes for graph starting from entity mapping
        ''' </summary>
        Private Shared Function DefineGraph(ByVal entityMapping As List(Of Tuple(Of String, String, String, String)), ByVal distinct As List(Of String)) As Integer(,)
            Dim graph As Integer(,) = New Integer(distinct.Count - 1, distinct.Count - 1) {}

            'create nodes for graph (fill the graph)
            For i = 0 To distinct.Count - 1

                For j = 0 To distinct.Count - 1
                    graph(i, j) = IsRelationBetweenNodes(distinct(i), distinct(j), entityMapping)
                Next
            Next

            Return graph
        End Function

        ''' <summary>
        ''' Find out if the source and destination nodes are connected and return 1 if they are
        ''' </summary>
        Private Shared Function IsRelationBetweenNodes(ByVal source As String, ByVal destination As String, ByVal entityMapping As List(Of Tuple(Of String, String, String, String))) As Integer
            Const zeroDistance As Integer = 0
            Const oneOrHigherDistance As Integer = 1

            If entityMapping.Find(Function(e) e.Item1 = source AndAlso e.Item2 = destination) IsNot Nothing Then
                Return oneOrHigherDistance
            End If

            'Return default value
            Return zeroDistance
        End Function

#End Region
        Public Class PropertyNamesForFiltering
            ''' <summary>
            ''' The task key column type (child entity) these names belong to.
            ''' </summary>
            Public Property ColumnType As String
            Public Property EntityTypeNames As List(Of String)
            Public Property EntityIdName As String
            Public Property EntityValueMainName As String
            Public Property EntityValueComputedName As String
            Public Property EntitySequenceName As String

            Public Function GetEntityValueName(aSession As ISession(Of RnDConnection)) As String
                If aSession.LanguageId = 1 Then
                    Return EntityValueMainName
                End If

                Return EntityValueComputedName
            End Function

            Public Function GetEntityValueName(aSession As ISession(Of RnDConnection), lUseDefaultLanguage As Boolean) As String
                If aSession.LanguageId = 1 Or lUseDefaultLanguage Then
                    Return EntityValueMainName
                End If

                Return EntityValueComputedName
            End Function
        End Class

        Partial Private Class BarcodeScanOrderComparer
            Implements IComparer(Of Decimal)

            Private ReadOnly customOrder As List(Of Decimal)

        End Class

    End Class
End Namespace
