Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports System.Linq.Expressions
Imports System.Reflection
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Exceptions
Imports RnD.Common.MetaData
Imports RnD.Common.Model
Imports RnD.Model.EF.MetaData

Namespace ExtensionMethods

    ''' <summary>
    ''' Erweiterungsmethoden: EF <--> RnD
    ''' </summary>
    Public Module ExtensionMethods

        ''' <summary>
        ''' Überladung Find für das deaktivieren der Änderungserkennung
        ''' </summary>
        ''' <typeparam name="TEntity"></typeparam>
        ''' <param name="aDbSet"></param>
        ''' <param name="aContext"></param>
        ''' <param name="aKeyValues"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        Public Function FindFast(Of TEntity As {Class, IEntity})(aDbSet As DbSet(Of TEntity), aContext As RnDConnection, ParamArray aKeyValues() As Object) As TEntity
            ' The caller's setting is saved first and restored in Finally, so the context keeps it
            ' even when Find throws.
            Dim lAutoDetectChangesVal As Boolean = aContext.Configuration.AutoDetectChangesEnabled
            Try
                ' With automatic detection off, Find skips the DetectChanges scan over all tracked
                ' entities before it checks the local cache and the database.
                aContext.Configuration.AutoDetectChangesEnabled = False
                ' Key values must be given in the entity's key order. If no entity matches, the
                ' result is Nothing.
                Return aDbSet.Find(aKeyValues)
            Finally
                aContext.Configuration.AutoDetectChangesEnabled = lAutoDetectChangesVal
            End Try
        End Function

        ''' <summary>
        ''' Gibt den Primärschlüssel einer Entity als Liste mit Namen und Werten
        ''' </summary>
        ''' <param name="aEntity"> </param>
        ''' <returns></returns>
        <Runtime.CompilerServices.Extension()>
        Public Function GetPrimaryKey(aEntity As IEntity) As List(Of PrimaryKey)
            ' GetObjectType maps an EF proxy type to its entity type, so the metadata lookup finds
            ' the mapped class. A null entity fails here.
            Dim lEntityMetadata = EntityMetaData.GetMetadata(ObjectContext.GetObjectType(aEntity.GetType))
            If lEntityMetadata Is Nothing Then
                Throw New BusinessException("Entity metadata not found!")
            End If

            ' For example, a key of OrderId = 5 and LineNo = 2 yields two entries, in the order of
            ' lEntityMetadata.Keys.
            Dim lKeys = From lKey As PropertyMetaData In lEntityMetadata.Keys
                        Select lKey, lValue = lKey.GetValue(aEntity)

            Return (From lKey In lKeys
                    Select New PrimaryKey With {
                        .Name = lKey.lKey.PropertyName,
                        .Value = lKey.lValue
                    }).ToList()

        End Function

        ''' <summary>
        ''' Gibt die Primärschlüsselwerte einer Entity als Array zurück
        ''' </summary>
        ''' <param name="aEntity"></param>
        ''' <returns></returns>
        <Runtime.CompilerServices.Extension()>
        Public Function GetPrimaryIds(aEntity As IEntity) As Object()
            Dim lEntityMetadata = EntityMetaData.GetMetadata(ObjectContext.GetObjectType(aEntity.GetType))
            If lEntityMetadata Is Nothing Then
                Throw New BusinessException("Entity metadata not found!")
            End If

            ' These are the same values as GetPrimaryKey without the names, e.g. {5, 2}, in the
            ' order of lEntityMetadata.Keys.
            Dim lKeys = From lKey As PropertyMetaData In lEntityMetadata.Keys
                        Select lKey, lValue = lKey.GetValue(aEntity)

            Return (From lKey In lKeys
                    Select lKey.lValue).ToArray()
        End Function

        ''' <summary>
        ''' Find für "lazy loading" kurzfristig aktivieren
        ''' </summary>
        ''' <typeparam name="TEntity"></typeparam>
        ''' <param name="aDbSet"></param>
        ''' <param name="aContext"></param>
        ''' <param name="aKeyValues"></param>
        ''' <returns></returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function FindFastLazy(Of TEntity As Class)(aDbSet As DbSet(Of TEntity), aContext As RnDConnection, ParamArray aKeyValues() As Object) As TEntity
            Dim lAutoDetectChangesVal As Boolean = aContext.Configuration.AutoDetectChangesEnabled
            Dim lLazyLoadingVal As Boolean = aContext.Configuration.LazyLoadingEnabled
            Try
                aContext.Configuration.AutoDetectChangesEnabled = False
                ' Lazy loading is on only for the duration of Find. It is set back before the
                ' entity reaches the caller.
                aContext.Configuration.LazyLoadingEnabled = True
                Return aDbSet.Find(aKeyValues)
            Finally
                aContext.Configuration.AutoDetectChangesEnabled = lAutoDetectChangesVal
                aContext.Configuration.LazyLoadingEnabled = lLazyLoadingVal
            End Try
        End Function

        ''' <summary>
        ''' Löscht ohne änderungserkennung
        ''' </summary>
        ''' <typeparam name="TEntity"></typeparam>
        ''' <param name="aDbSet"></param>
        ''' <param name="aContext"></param>
        ''' <param name="aEntity"></param>
        <Runtime.CompilerServices.Extension()>
        Public Sub RemoveFast(Of TEntity As Class)(aDbSet As DbSet(Of TEntity), aContext As RnDConnection, aEntity As TEntity)
            Dim lAutoDetectChangesVal As Boolean = aContext.Configuration.AutoDetectChangesEnabled
            Try
                lAutoDetectChangesVal = aContext.Configuration.AutoDetectChangesEnabled
                ' Otherwise Remove runs DetectChanges first. The entity must be tracked by this
                ' context.
                aContext.Configuration.AutoDetectChangesEnabled = False
                aDbSet.Remove(aEntity)
            Finally
                aContext.Configuration.AutoDetectChangesEnabled = lAutoDetectChangesVal
            End Try
        End Sub

        ''' <summary>
        ''' Speichert ohne änderungserkennung
        ''' </summary>
        ''' <typeparam name="TEntity"></typeparam>
        ''' <param name="aDbSet"></param>
        ''' <param name="aContext"></param>
        ''' <param name="aEntity"></param>
        ''' <returns></returns>
        <Runtime.CompilerServices.Extension()>
        Public Function AddFast(Of TEntity As Class)(aDbSet As DbSet(Of TEntity), aContext As RnDConnection, aEntity As TEntity) As TEntity
            Dim lAutoDetectChangesVal As Boolean = aContext.Configuration.AutoDetectChangesEnabled
            Try
                ' Otherwise Add runs DetectChanges first. The returned entity is the one passed
                ' in, now in the Added state.
                aContext.Configuration.AutoDetectChangesEnabled = False
                Return aDbSet.Add(aEntity)
            Finally
                aContext.Configuration.AutoDetectChangesEnabled = lAutoDetectChangesVal
            End Try
        End Function

        ''' <summary>
        ''' Parse the Order By into Proprty and Sort
        ''' </summary>
        ''' <param name="aOrderBy">Complex String order By (ex. FirstName, LastName ASC)</param>
        Private Function ParseOrderBy(aOrderBy As String) As IEnumerable(Of OrderByInfo)
            ' Null or empty input returns Nothing, and OrderByMultiple then returns the query
            ' unchanged.
            If Not String.IsNullOrEmpty(aOrderBy) Then
                ' For example, "CompanyName, LastName DESC" gives CompanyName ascending (Initial)
                ' and then LastName descending.
                Dim orderSplit As String() = aOrderBy.Split(New Char() {","c})
                Dim isInitial As Boolean = True
                Dim list As New List(Of OrderByInfo)()
                For Each orderClause In orderSplit
                    ' Split on " "
                    Dim orderBySplit As String() = orderClause.Trim().Split(New Char() {" "c})
                    If orderBySplit.Length > 2 Then
                        Throw New ArgumentException(String.Format("Invalid OrderBy string '{0}'. Order By Format: Property, Property2 ASC, Property2 DESC", orderClause))
                    End If
                    Dim orderByProperty As String = orderBySplit(0).Trim()
                    ' An empty clause is rejected here, such as the one left by a trailing comma
                    ' in "Name,".
                    If String.IsNullOrEmpty(orderByProperty) Then
                        Throw New ArgumentException("Invalid Property. Order By Format: Property, Property2 ASC, Property2 DESC")
                    End If
                    Dim direction As SortDirection = SortDirection.Ascending
                    If orderBySplit.Length = 2 Then
                        ' Only "desc" in any case sorts descending. "ASC" or any other word sorts
                        ' ascending.
                        direction = If("desc".Equals(orderBySplit(1).Trim(), StringComparison.OrdinalIgnoreCase), SortDirection.Descending, SortDirection.Ascending)
                    End If
                    list.Add(New OrderByInfo() With {
                        .PropertyName = orderByProperty,
                        .Direction = direction,
                        .Initial = isInitial
                    })
                    ' Only the first clause is Initial, so every later clause becomes a ThenBy.
                    isInitial = False
                Next

                Return list
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Apply the given Sort Order that can be Multi-Column (ex. CompanyName Asc, LastName Desc)
        ''' </summary>
        ''' <param name="collection">Collection to apply the ordering on</param>
        ''' <param name="aOrderByInfo"> Complex String order By (ex. FirstName, LastName ASC)</param>
        Private Function ApplyOrderBy(Of T)(collection As IQueryable(Of T), aOrderByInfo As OrderByInfo) As IQueryable(Of T)
            Dim queryType As Type = GetType(T)

            ' Split property name in case we want to sort on a property of a related entity
            Dim props As String() = aOrderByInfo.PropertyName.Split("."c)
            ' For example, "Customer.Name" walks from T to Customer and then to Name. The key type
            ' becomes the type of the last property.
            Dim propertyType As Type = GetType(T)

            ' We need to build a Lambda Expression from scratch
            ' Lambda param - x
            Dim arg As ParameterExpression = Expression.Parameter(propertyType, "x")
            Dim expr As Expression = arg

            ' Build nested property expression if needed
            For Each prop In props
                ' use reflection (not ComponentModel) to mirror LINQ
                Dim pi As PropertyInfo = propertyType.GetProperty(prop)
                ' GetProperty matches the exact, case-sensitive name. An unknown segment leaves pi
                ' as Nothing, and this call throws.
                expr = Expression.[Property](expr, pi)
                propertyType = pi.PropertyType
            Next

            ' This generates Func<TSource, TKey>
            Dim delegateType As Type = GetType(Func(Of ,)).MakeGenericType(queryType, propertyType)

            ' Generate the Lambda Expression
            Dim lambda As LambdaExpression = Expression.Lambda(delegateType, expr, arg)

            ' Determine the sort method
            Dim sortMethod As String = String.Empty

            ' Determine if this is the Initial (first) OrderBy or ThenBy clause
            If Not aOrderByInfo.Initial AndAlso TypeOf collection Is IOrderedQueryable(Of T) Then

                ' ThenBy needs an IOrderedQueryable. A non-initial clause on an unordered source
                ' falls back to OrderBy and starts a new ordering. The method lookup keeps only
                ' overloads with two type arguments and two parameters, which excludes the ones
                ' taking an IComparer.
                sortMethod = If(aOrderByInfo.Direction = SortDirection.Ascending, "ThenBy", "ThenByDescending")
            Else
                sortMethod = If(aOrderByInfo.Direction = SortDirection.Ascending, "OrderBy", "OrderByDescending")
            End If
            ' Ex: MyResultSet = myResultSet.OrderBy(Function(x)... )
            Return CType(GetType(Queryable).GetMethods().[Single](Function(method) method.Name = sortMethod AndAlso method.IsGenericMethodDefinition AndAlso method.GetGenericArguments().Length = 2 AndAlso method.GetParameters().Length = 2).MakeGenericMethod(New Type() {queryType, propertyType}).Invoke(Nothing, New Object() {collection, lambda}), IOrderedQueryable(Of T))
        End Function

        ''' <summary>
        ''' OrderBy the given Complex Order By with Multi-Column Ordering (ex. CompanyName, FirstName ASC, LastName DESC)
        ''' </summary>
        ''' <param name="collection">Collection to apply the ordering on</param>
        ''' <param name="orderBy__1">Complex String order By (ex. CompanyName Asc, LastName Desc)</param>
        <System.Runtime.CompilerServices.Extension()>
        Public Function OrderByMultiple(Of T)(collection As IQueryable(Of T), orderBy__1 As String) As IQueryable(Of T)
            Dim lOrderByInfos As IEnumerable(Of OrderByInfo) = ParseOrderBy(orderBy__1)
            ' Clauses are applied in order, so the first one stays the primary sort key.
            If lOrderByInfos Is Nothing Then Return collection

            For Each lOrderByInfo As OrderByInfo In lOrderByInfos
                collection = ApplyOrderBy(Of T)(collection, lOrderByInfo)
            Next

            Return collection
        End Function

        ''' <summary>
        ''' Sortiert nach Sortierungsname von​ Client
        ''' </summary>
        ''' <typeparam name="T">Entität</typeparam>
        ''' <param name="aSource"></param>
        ''' <param name="aSortExpression">Sortierungsname​​ (Property) / Richtung (asc || desc)</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' <example>FirstName asc</example>
        <Runtime.CompilerServices.Extension()>
        Public Function OrderBy(Of T)(aSource As IQueryable(Of T), aSortExpression As String) As IQueryable(Of T)
            ' Only one clause and only a direct property of T are supported here. A null
            ' expression fails on Split.
            Dim lSortArr As String() = aSortExpression.Split(" "c)
            Dim lIsDescending As Boolean = False
            Dim lPropertyName As String
            Dim lStartType = GetType(T)

            ' An empty string gives one empty element, so the source is returned unsorted.
            If lSortArr.Length > 0 AndAlso lSortArr(0) <> "" Then

                ' Any second word containing "esc" in any case sorts descending, e.g. "desc" or
                ' "DESC". "asc" does not contain it and sorts ascending.
                lPropertyName = lSortArr(0)

                ' Sicherstellen, dass sortiert wird (desc || esc)
                If lSortArr.Length > 1 Then lIsDescending = lSortArr(1).ToLower.Contains("esc")

                ' The name is matched exactly and case-sensitively. Dotted paths are not followed
                ' here.
                Dim lProperty As PropertyInfo = lStartType.GetProperty(lPropertyName)
                If lProperty Is Nothing Then Throw New ArgumentException($"No property '{lPropertyName}' on type '{lStartType.Name}'")

                Dim lFuncType As Type = GetType(Func(Of ,)).MakeGenericType(lStartType, lProperty.PropertyType)

                Dim lExpressionMethod As MethodInfo = GetType(Expression).GetMethods().First(Function(x As MethodInfo)
                                                                                                 Return x.Name = "Lambda" AndAlso x.ContainsGenericParameters AndAlso x.GetParameters().Length = 2
                                                                                             End Function).MakeGenericMethod(New Type() {lFuncType})

                Dim lParam As ParameterExpression = Expression.Parameter(lStartType)
                Dim lPropertyAccessExpression As MemberExpression = Expression.[Property](lParam, lProperty)

                ' This builds the typed lambda that Queryable.OrderBy expects, e.g. x =>
                ' x.FirstName with a String key.
                Dim lSortLambda As Object = lExpressionMethod.Invoke(Nothing, New Object() {lPropertyAccessExpression, New ParameterExpression() {lParam}})

                ' The two-parameter overloads of OrderBy and OrderByDescending are the ones
                ' without an IComparer.
                Dim lOrderByMethodInfo As MethodInfo = GetType(Queryable).GetMethods().FirstOrDefault(Function(x)
                                                                                                           Return x.Name = If(lIsDescending, "OrderByDescending", "OrderBy") AndAlso x.GetParameters().Length = 2
                                                                                                       End Function)

                Dim lResult As IQueryable(Of T) = CType(lOrderByMethodInfo.MakeGenericMethod(New Type() {lStartType, lProperty.PropertyType}).Invoke(Nothing, New Object() {aSource, lSortLambda}), IQueryable(Of T))

                OrderBy = lResult
            Else
                OrderBy = aSource
            End If

            Return OrderBy
        End Function

        ''' <summary>
        ''' Klasse für die Abkürzung von ThnenBy und OrderBy
        ''' </summary>
        Public Class OrderByInfo
            ''' <summary>
            ''' This may be a dotted path into related entities, e.g. "Customer.Name".
            ''' </summary>
            Public Property PropertyName As String
            Public Property AdditionalPropertyName As String
            ''' <summary>
            ''' The entity type of the additional property, the fourth item of an entity mapping.
            ''' </summary>
            Public Property AdditionalType As String
            Public Property ColumnType As String
            Public Property Direction As SortDirection
            ''' <summary>
            ''' This is True only for the first parsed clause. It decides between OrderBy and
            ''' ThenBy.
            ''' </summary>
            Public Property Initial As Boolean
        End Class

        Public Enum SortDirection
            ''' <summary>
            ''' Ascending is 0, so an OrderByInfo without an explicit Direction sorts ascending.
            ''' </summary>
            Ascending = 0
            Descending = 1
        End Enum

    End Module
End Namespace
